' Holds shared helpers for accounting data. SetAccountDate clamps a date to the bounds of a given
' ROC year. GetDbTableYearInc hands out the next per-year sequence number, kept in a companion
' counter table that it keeps in step with the main table, and it may call itself once the counter
' row exists. GetSysVer pulls a bracketed version tag from a text file. GetDbTableYearInc opens
' and closes its own connection only when none is passed in.
Imports System.IO

Namespace MyTools
Public Class BaseTool
    ''' <summary>
    ''' 取得可計算的設定日期
    ''' </summary>
    ''' <param name="parYear">年度</param>
    ''' <param name="parDate">設定日期</param>
    ''' <param name="parShowCDate">是否回傳民國格式</param>
    ''' <remarks>
    ''' 是否為用在計算頭尾為範本
    ''' </remarks>
    Public Shared Function SetAccountDate(ByVal parYear As Integer, ByVal parDate As String, Optional ByVal parShowCDate As Boolean = True) As String
        Dim tmpRet As String = ""
        Dim tmpC_Year As String

        ' Comparing with Nothing is also true for an empty string, so empty or missing input
        ' returns "" and is not converted.
        If parDate <> Nothing Then
            ' Dashes and dots become slashes, so "2023-05-10" and "2023.05.10" parse like
            ' "2023/05/10".
            parDate = parDate.Replace("-", "/").Replace(".", "/")
            If parDate.IndexOf("/") > 0 Then
                ' Val reads the leading number of the year part; text that doesn't start with
                ' digits gives 0, which the next check turns into an empty result.
                tmpC_Year = CStr(Val((parDate.Split(CChar("/"))(0))))
                ' A four-digit Western year becomes an ROC year (2023 becomes 112); a year already
                ' in ROC form is kept.
                If tmpC_Year.Length > 3 AndAlso CDbl(tmpC_Year) > 1911 Then
                    tmpC_Year = CStr(CDbl(tmpC_Year) - 1911)
                End If
                ' Worked cases for parYear 112: "2023/05/10" gives "112/05/10", a 2024 date gives
                ' "112/12/31" and a 2022 date gives "112/01/01", so any nonempty result lies
                ' within parYear.
                If CDbl(tmpC_Year) = 0 Then
                    tmpRet = ""
                ElseIf CDbl(tmpC_Year) > parYear Then
                    tmpRet = CStr(parYear) & "/12/31"
                ElseIf CDbl(tmpC_Year) < parYear Then
                    tmpRet = CStr(parYear) & "/01/01"
                ElseIf CDbl(tmpC_Year) = parYear Then
                    ' The date keeps its month and day, under the ROC year.
                    tmpRet = tmpC_Year & parDate.Substring(parDate.IndexOf("/"))
                Else
                    tmpRet = ""
                End If
            Else
                tmpRet = ""
            End If
        End If
        ' With parShowCDate False, a nonempty result goes through DateTool.CDateToWDate with slash
        ' separators; an empty result stays empty.
        If parShowCDate = False Then
            If tmpRet <> "" Then
                tmpRet = DateTool.CDateToWDate(tmpRet, DateTool.DateSplitSymbol.Slash)
            End If
        End If
        Return tmpRet
    End Function

    ''' <summary>
    ''' 取得資料表年度自動號
    ''' </summary>
    ''' <param name="TableName">資料表名</param>
    ''' <param name="YearFieldName">年度欄位</param>
    ''' <param name="YearVal">年度值</param>
    ''' <param name="FieldName">自動號欄位</param>
    ''' <param name="InitVal">自動號起始值</param>
    ''' <param name="ReSetFlag">資料不存在時，是否搜尋主檔自動次加</param>
    ''' <param name="Conn">SqlConnection連結參數</param>
    ''' <param name="Transaction">SqlTransaction連結參數</param>
    ''' <remarks>
    ''' InitVal值為 -99 時，當傳入ReSetFlag為TRUE，年度自動號資料會設成NULL
    ''' 此狀況為自動號起始值需參考主檔
    ''' </remarks>
    Public Shared Function GetDbTableYearInc( _
        ByVal TableName As String, _
        ByVal YearFieldName As String, _
        ByVal YearVal As Integer, _
        ByVal FieldName As String, _
        Optional ByVal InitVal As Integer = 1, _
        Optional ByVal ReSetFlag As Boolean = False, _
        Optional ByRef Conn As SqlClient.SqlConnection = Nothing, _
        Optional ByRef Transaction As SqlClient.SqlTransaction = Nothing) _
    As Integer
        Dim ErrNum As Integer
        Dim nItem As Integer
        Dim IncTableName As String
        Dim tmpObj As Object
        Dim tmpObj2 As Object
        Dim NewConnFlag As Boolean

        Dim tmpRow As SortedList

        ' Conn is ByRef, so a new connection is also written back to the caller's variable;
        ' NewConnFlag marks it for closing before return.
        If Conn Is Nothing Then
            Conn = ToolsFun.MsDbFun.NewConn("")
            NewConnFlag = True
        Else
            NewConnFlag = False
        End If
        ' For TableName Orders, YearFieldName Yr and FieldName No the counter table is
        ' Orders_Yr_No_Inc, meant to hold one row per year.
        IncTableName = TableName & "_" & YearFieldName & "_" & FieldName & "_Inc"
        '建立資料表
        ErrNum = 0
        Try
            ' ErrNum records what the counter table needs: 0 when one row exists, 1 when the row
            ' must be inserted, 2 when the table could not be created.
            tmpRow = ToolsFun.MsDbFun.GetDbRow("SELECT Max(" & FieldName & ") as Val,count(*) as Cnt FROM " & IncTableName & " WHERE " & YearFieldName & "=" & YearVal, Nothing, Conn, Transaction)
            tmpObj = tmpRow.Item("Val")
            If tmpRow.Item("Cnt") = 0 Then
                ErrNum = 1  '年度不存在需新加
            ElseIf tmpRow.Item("Cnt") > 1 Then
                ' With more than one row for the year, all are deleted and the value is treated as
                ' NULL, so the number is rebuilt from the main table and a single row is inserted.
                ErrNum = 1  '資料重複需重新Reset
                tmpObj = System.DBNull.Value  '自動設定為-ReSetFlag則設為NULL
                ToolsFun.MsDbFun.GetDbRow("DELETE FROM " & IncTableName & " WHERE " & YearFieldName & "=" & YearVal, Nothing, Conn, Transaction)
            End If
        Catch objErr As SqlClient.SqlException
            ErrNum = 1
            Select Case objErr.Number
                ' SQL Server error 208 means the counter table doesn't exist, so it is created
                ' with a smallint year column and an int value column.
                Case 208 '無資料表
                    Try    '無資料表需新加
                        ToolsFun.MsDbFun.GetDbVal("CREATE TABLE " & IncTableName & " (" & YearFieldName & " smallint," & FieldName & " int) ", Nothing, Nothing, Nothing)
                    Catch objErr2 As Exception
                        ErrNum = 2
                    End Try
            End Select
            tmpObj = System.DBNull.Value  '自動設定為-ReSetFlag則設為NULL
        End Try

        ' Reset with InitVal -99 only clears the counter to NULL and returns its prior maximum, or
        ' -1 if there was none; a failed update returns -ErrNum - 2, e.g. -3 when ErrNum is 1.
        If ReSetFlag AndAlso InitVal = -99 Then
            Try
                ToolsFun.MsDbFun.GetDbVal("UPDATE " & IncTableName & " SET " & FieldName & "=NULL WHERE " & YearFieldName & "=" & YearVal, Nothing, Conn, Transaction)
            Catch objErr As Exception
                If NewConnFlag = True Then
                    ToolsFun.MsDbFun.CloseConn(Conn)
                End If
                Return (ErrNum * -1) - 2   '錯誤時加-2
            End Try
            If NewConnFlag = True Then
                ToolsFun.MsDbFun.CloseConn(Conn)
            End If
            If IsDBNull(tmpObj) Then
                Return -1
            Else
                Return CInt(tmpObj)
            End If
        End If

        ' A connection opened here is closed on every way out, errors included.
        Try
            ' When the counter is NULL or a reset is asked for, the number comes from the main
            ' table's maximum plus one, or InitVal if that year has no rows; otherwise it is the
            ' counter plus one, e.g. 41 gives 42.
            If IsDBNull(tmpObj) = True Or ReSetFlag = True Then
                tmpObj2 = ToolsFun.MsDbFun.GetDbVal("SELECT Max(" & FieldName & ") FROM " & TableName & " WHERE " & YearFieldName & "=" & YearVal, Nothing, Conn, Transaction)
                If IsDBNull(tmpObj2) Then
                    nItem = InitVal
                Else
                    nItem = NumTool.GetAllNumFrmString(CStr(tmpObj2)) + 1
                End If
            Else
                nItem = ToolsFun.StrFun.atoi(tmpObj) + 1
            End If

            '避免值小於初始值
            If nItem < InitVal Then
                nItem = InitVal
            End If

            If ErrNum <> 0 Then
                Try
                    tmpRow = ToolsFun.MsDbFun.GetDbRow("SELECT Max(" & FieldName & ") as Val,count(*) as Cnt FROM " & IncTableName & " WHERE " & YearFieldName & "=" & YearVal, Nothing, Conn, Transaction)
                Catch objErr As Exception
                    tmpRow = Nothing
                End Try
                ' If a counter row with a value appeared since the first read, the call restarts
                ' without reset and returns the number from that row. Otherwise a missing row is
                ' inserted with nItem, ignoring insert errors; if the table couldn't be created,
                ' nItem is returned unstored.
                If Not (tmpRow Is Nothing) AndAlso IsDBNull(tmpRow.Item("Val")) = False AndAlso IsDBNull(tmpRow.Item("Cnt")) = False AndAlso tmpRow.Item("Cnt") > 0 Then
                    nItem = GetDbTableYearInc(TableName, YearFieldName, YearVal, FieldName, InitVal, False, Conn, Transaction)
                ElseIf ErrNum = 1 Then
                    Try
                        ToolsFun.MsDbFun.GetDbVal("INSERT " & IncTableName & _
                                                " (" & YearFieldName & "," & FieldName & ") VALUES (" & _
                                                YearVal & "," & nItem & ")", Nothing, Conn, Transaction)
                    Catch objErr As Exception
                    End Try
                End If
            ElseIf ErrNum = 0 Then
                If ReSetFlag = True AndAlso IsDBNull(tmpObj) = False Then
                    Try
                        tmpObj2 = ToolsFun.MsDbFun.GetDbVal("SELECT Max(" & FieldName & ") " & _
                                                      "FROM " & IncTableName & _
                                                      " WHERE " & YearFieldName & "=" & YearVal, Nothing, Conn, Transaction)
                    Catch objErr As Exception
                        tmpObj2 = System.DBNull.Value
                    End Try

                    '當大於自動號中的資料時，不抓主檔自動號，解決不回寫自動號對應表
                    If IsDBNull(tmpObj2) = False AndAlso (tmpObj = tmpObj2 Or nItem > tmpObj2) Then
                        ToolsFun.MsDbFun.GetDbVal("UPDATE " & IncTableName & _
                                        " SET " & FieldName & "=" & nItem & _
                                        " WHERE " & YearFieldName & "=" & YearVal, Nothing, Conn, Transaction)
                    Else
                        nItem = GetDbTableYearInc(TableName, YearFieldName, YearVal, FieldName, InitVal, False, Conn, Transaction)

                    End If
                Else
                    ToolsFun.MsDbFun.GetDbVal("UPDATE " & IncTableName & _
                                        " SET " & FieldName & "=" & nItem & _
                                        " WHERE " & YearFieldName & "=" & YearVal, Nothing, Conn, Transaction)
                End If

            End If
        Finally
            If NewConnFlag = True Then
                ToolsFun.MsDbFun.CloseConn(Conn)
            End If
        End Try
        Return nItem

    End Function

    ''' <summary>
    ''' 取出系統版本
    ''' </summary>
    ''' <param name="FullPath">檔案路徑</param>
    ''' <param name="ErrInfo">錯誤訊息</param>
    ''' <remarks>
    ''' 系統版本格式以[] 
    ''' </remarks>
    Public Overloads Shared Function GetSysVer( _
        ByVal FullPath As String, _
        Optional ByRef ErrInfo As String = "") As String

        Dim tmpRet As String = ""
        Dim TextLine As String
        Dim RtnTxt As StreamReader

        ' The file is opened before the Try, so an open failure reaches the caller instead of
        ' ErrInfo.
        RtnTxt = File.OpenText(FullPath)
        Try
            Do
                TextLine = RtnTxt.ReadLine()
                ' Each line starting with "[" is cut at its first "]" and the last such line wins,
                ' so "[1.2.3] notes" yields "[1.2.3]"; a line without "]" changes nothing.
                If Mid(TextLine, 1, 1) = "[" Then
                    For nCount As Integer = 1 To TextLine.Length
                        If Mid(TextLine, nCount, 1) = "]" Then
                            tmpRet = Mid(TextLine, 1, nCount)
                            Exit For
                        End If
                    Next
                End If
            Loop Until TextLine Is Nothing
            RtnTxt.Close()
            Return tmpRet
        Catch err As Exception
            ErrInfo = err.Message
            RtnTxt.Close()
            Return ""
        End Try

    End Function

End Class
End Namespace
