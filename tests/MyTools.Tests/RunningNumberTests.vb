Imports System.Data.SqlClient
Imports ToolsFun

''' <summary>
''' BaseTool.GetDbTableYearInc against the SQL Server stand-in that test.sh starts.
''' </summary>
Public Class RunningNumberTests

    ''' <summary>
    ''' A fresh table for each test instance, so counters from one test never reach another.
    ''' </summary>
    Private ReadOnly table As String = "T" & Guid.NewGuid().ToString("N")

    Public Sub New()
        ' The column names Yr and No are the ones NextNo passes. The counter side table is left
        ' for GetDbTableYearInc to create.
        MsDbFun.GetDbVal("CREATE TABLE " & table & " (Yr smallint, No int)", Nothing, Nothing, Nothing)
    End Sub

    Private Function NextNo(ByVal year As Integer, Optional ByVal initVal As Integer = 1, Optional ByVal reset As Boolean = False) As Integer
        Return BaseTool.GetDbTableYearInc(table, "Yr", year, "No", initVal, reset)
    End Function

    Private Function Counters(ByVal year As Integer) As SortedList
        ' Reads the side table table_Yr_No_Inc for one year, giving how many rows it has and its
        ' highest counter.
        Return MsDbFun.GetDbRow("SELECT count(*) AS Cnt, Max(No) AS Val FROM " & table & "_Yr_No_Inc WHERE Yr=" & year, Nothing, Nothing, Nothing)
    End Function

    <Fact>
    Public Sub CountsFromOneInEachYear_CreatingTheSideTable()
        ' Each year counts on its own, so 114 starting at 1 does not disturb 113, which continues
        ' at 4.
        Assert.Equal({1, 2, 3}, {NextNo(113), NextNo(113), NextNo(113)})
        Assert.Equal({1, 2}, {NextNo(114), NextNo(114)})
        Assert.Equal(4, NextNo(113))
        ' For a new year, initVal sets the first number, here 10 for year 115.
        Assert.Equal(10, NextNo(115, 10))
        Assert.Equal(4, Counters(113)("Val"))
    End Sub

    <Fact>
    Public Sub StartsFromTheMainTablesMaximum()
        MsDbFun.GetDbVal("INSERT " & table & " (Yr, No) VALUES (113, 41)", Nothing, Nothing, Nothing)
        ' With 41 already in the main table for 113, counting continues from that maximum. A year
        ' with no main-table rows, such as 112, still starts at 1.
        Assert.Equal(42, NextNo(113))
        Assert.Equal(43, NextNo(113))
        Assert.Equal(1, NextNo(112))
    End Sub

    <Fact>
    Public Sub ResetWithMinus99_ClearsTheCounterAndGivesThePreviousValue()
        NextNo(113) : NextNo(113)
        ' -99 with reset returns the last number given (2) and removes the counter, so the next
        ' call starts again at 1. A year with no counter gives -1.
        Assert.Equal(2, NextNo(113, -99, True))
        Assert.Equal(DBNull.Value, Counters(113)("Val"))
        Assert.Equal(1, NextNo(113))
        Assert.Equal(-1, NextNo(120, -99, True))
    End Sub

    <Fact>
    Public Sub DuplicatedYearRows_AreReplacedByOne()
        NextNo(113)
        ' Adds a second side-table row for 113 and a higher main-table value. The next number
        ' follows the main table (20 + 1 = 21), and only one side row remains.
        MsDbFun.GetDbVal("INSERT " & table & "_Yr_No_Inc (Yr, No) VALUES (113, 7)", Nothing, Nothing, Nothing)
        MsDbFun.GetDbVal("INSERT " & table & " (Yr, No) VALUES (113, 20)", Nothing, Nothing, Nothing)
        Assert.Equal(21, NextNo(113))
        Assert.Equal(1, Counters(113)("Cnt"))
        Assert.Equal(22, NextNo(113))
    End Sub

    <Fact>
    Public Sub RunsOnTheCallersConnectionAndTransaction()
        Dim conn As SqlConnection = MsDbFun.NewConn("")
        Dim tx As SqlTransaction = conn.BeginTransaction()
        ' Both calls run on the caller's open connection and transaction, and the connection stays
        ' open afterwards for the caller to close.
        Assert.Equal(1, BaseTool.GetDbTableYearInc(table, "Yr", 113, "No", 1, False, conn, tx))
        Assert.Equal(2, BaseTool.GetDbTableYearInc(table, "Yr", 113, "No", 1, False, conn, tx))
        tx.Commit()
        Assert.Equal(ConnectionState.Open, conn.State)
        MsDbFun.CloseConn(conn)
        ' After the commit, a call on its own connection sees the counter and continues at 3.
        Assert.Equal(3, NextNo(113))
    End Sub

    <Fact>
    Public Sub DbHelpers_GiveRowsValuesAndSqlErrors()
        ' A query with no rows and a statement with no result set both give an empty row list.
        Assert.Equal(0, MsDbFun.GetDbRow("SELECT No FROM " & table, Nothing, Nothing, Nothing).Count)
        Assert.Equal(0, MsDbFun.GetDbRow("DELETE FROM " & table, Nothing, Nothing, Nothing).Count)
        Assert.Null(MsDbFun.GetDbVal("SELECT No FROM " & table, Nothing, Nothing, Nothing))
        ' A query with no rows gives Nothing, while SQL errors surface as SqlException, whose
        ' number is checked for a missing table.
        Dim err = Assert.Throws(Of SqlException)(Function() MsDbFun.GetDbVal("SELECT 1 FROM " & table & "_none", Nothing, Nothing, Nothing))
        Assert.Equal(208, err.Number)
        ' atoi skips leading spaces, reads a signed integer up to the first non-digit, and gives 0
        ' for DBNull.
        Assert.Equal(12, StrFun.atoi(" 12abc"))
        Assert.Equal(-3, StrFun.atoi("-3"))
        Assert.Equal(0, StrFun.atoi(DBNull.Value))
    End Sub

End Class
