Imports System.Configuration
Imports System.Data.SqlClient

Namespace ToolsFun
''' <summary>
''' SQL Server helpers over SqlClient. A call given no connection opens its own with NewConn("")
''' and closes it before returning; SqlException reaches the caller unchanged.
''' </summary>
Public Class MsDbFun

    ''' <summary>
    ''' Opens a connection from the program's configuration file. "" names the connection string
    ''' "Default".
    ''' </summary>
    Public Shared Function NewConn(ByVal parName As String) As SqlConnection
        If parName = "" Then parName = "Default"
        Dim conn As New SqlConnection(ConfigurationManager.ConnectionStrings(parName).ConnectionString)
        conn.Open()
        Return conn
    End Function

    Public Shared Sub CloseConn(ByVal parConn As SqlConnection)
        If parConn IsNot Nothing Then parConn.Close()
    End Sub

    ''' <summary>
    ''' First row as column name to value; an empty list when there is no row or no result set.
    ''' </summary>
    Public Shared Function GetDbRow(ByVal parSql As String, ByVal parParameters As SqlParameter(), ByVal parConn As SqlConnection, ByVal parTransaction As SqlTransaction) As SortedList
        Dim tmpRet As New SortedList
        RunCommand(parSql, parParameters, parConn, parTransaction,
            Sub(cmd)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If reader.FieldCount > 0 AndAlso reader.Read() Then
                        For i As Integer = 0 To reader.FieldCount - 1
                            tmpRet(reader.GetName(i)) = reader.GetValue(i)
                        Next
                    End If
                End Using
            End Sub)
        Return tmpRet
    End Function

    ''' <summary>
    ''' First column of the first row, or Nothing when the statement gives no row.
    ''' </summary>
    Public Shared Function GetDbVal(ByVal parSql As String, ByVal parParameters As SqlParameter(), ByVal parConn As SqlConnection, ByVal parTransaction As SqlTransaction) As Object
        Dim tmpRet As Object = Nothing
        RunCommand(parSql, parParameters, parConn, parTransaction, Sub(cmd) tmpRet = cmd.ExecuteScalar())
        Return tmpRet
    End Function

    Private Shared Sub RunCommand(ByVal parSql As String, ByVal parParameters As SqlParameter(), ByVal parConn As SqlConnection, ByVal parTransaction As SqlTransaction, ByVal parRun As Action(Of SqlCommand))
        Dim ownConn As Boolean = parConn Is Nothing
        If ownConn Then parConn = NewConn("")
        Try
            Using cmd As New SqlCommand(parSql, parConn, parTransaction)
                If parParameters IsNot Nothing Then cmd.Parameters.AddRange(parParameters)
                parRun(cmd)
            End Using
        Finally
            If ownConn Then CloseConn(parConn)
        End Try
    End Sub

End Class
End Namespace
