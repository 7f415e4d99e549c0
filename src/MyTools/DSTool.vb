Imports ToolsFun.FileTool
Namespace MyTools
Public Class DSTool
    Public Shared Sub WriteTableDataToTxtFile(ByVal parDT As DataTable, ByVal parTableName As String, ByVal parFileName As String , Optional ByVal parPath As String = Nothing,Optional ByVal parMaxRecQty As Integer = 1000)
        Dim i As Integer
        Dim ColumnSection As String, valuesection As String
        Dim textLine As String = ""
        With parDT
            For j As Integer = 0 To .Rows.Count - 1
                ColumnSection = "" : valuesection = ""
                ' The semicolon goes only between statements, so the last one has none.
                If textLine <> "" Then textLine &= ";" & vbCrLf
                If parTableName = "" Then parTableName = parDT.TableName
                textLine &= " Insert Into " & parTableName & " ( "
                For i = 0 To .Columns.Count - 1
                    If ColumnSection <> "" Then ColumnSection &= ","
                    If valuesection <> "" Then valuesection &= ","
                    ColumnSection &= .Columns(i).ColumnName
                    Dim typeName As String = .Columns(i).DataType.Name
                    If typeName = "String" Then
                        ' DBNull and an empty string both become "" here, so either one is written
                        ' as SQL Null.
                        If .Rows(j)(i) & "" = "" Then  'DBNull.Value.ToString
                            valuesection &= "Null"
                        Else
                            ' Single quotes are doubled, so it's becomes 'it''s'.
                            valuesection &= "'" & Replace(.Rows(j)(i) & "", "'", "''") & "'"
                        End If
                    Else
                        If .Rows(j)(i) & "" = "" Then  'DBNull.Value.ToString
                            valuesection &= "Null"
                        ElseIf typeName = "DateTime" Then
                            ' Dates are quoted in ISO 8601, which SQL Server reads the same under any
                            ' language setting; Booleans are written as 1 and 0.
                            valuesection &= "'" & CDate(.Rows(j)(i)).ToString("yyyy-MM-dd'T'HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture) & "'"
                        ElseIf typeName = "Boolean" Then
                            valuesection &= IIf(.Rows(j)(i), "1", "0")
                        Else
                            valuesection &= .Rows(j)(i)
                        End If
                    End If
                Next i
                textLine &= ColumnSection & " ) "
                textLine &= " Values ( "
                textLine &= valuesection & " ) "

                ' The check comes after the row is added, so at most parMaxRecQty statements are
                ' written.
                If j + 1 >= parMaxRecQty Then Exit For  '如果记录数超过1000笔，退出
            Next j
        End With

        PCTool.WriteToFile(textLine, parFileName, parPath)

    End Sub
End Class
End Namespace
