Imports System.Reflection
Imports Microsoft.Win32

Namespace MyTools
Public Class ClassTool

    ''' <summary>
    ''' 取得類別資訊
    ''' </summary>
    ''' <param name="parObj">物件</param>
    Public Shared Function GetClassPropery(ByVal parObj As Object) As Object
        Dim dt As New DataTable()

        dt.Columns.Add(New DataColumn("PropertyName"))
        dt.Columns.Add(New DataColumn("PropertyValue"))
        ' Builds one row for each public property that has a getter and no index parameters. A
        ' getter that throws stops the whole listing.
        For Each p As PropertyInfo In _
        parObj.GetType.GetProperties()
            If p.CanRead = True AndAlso p.GetIndexParameters().Length = 0 Then
                Dim rw As DataRow = dt.NewRow()
                rw("PropertyName") = p.Name
                rw("PropertyValue") = p.GetValue(parObj, Nothing)
                dt.Rows.Add(rw)
            End If
        Next
        Return dt
    End Function


End Class
End Namespace
