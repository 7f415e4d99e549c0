Imports System.Reflection

Public Class DataToolTests

    Private Shared Function Table(ByVal name As String, ByVal columns As String, ParamArray rows As Object()()) As DataTable
        Dim dt As New DataTable(name)
        For Each c As String In columns.Split(","c)
            Dim parts = c.Split(":"c)
            dt.Columns.Add(parts(0), If(parts.Length > 1, GetType(Integer), GetType(String)))
        Next
        For Each r In rows
            dt.Rows.Add(r)
        Next
        Return dt
    End Function

    <Fact>
    Public Sub Join_IsAnInnerJoinWithSecondNamesMarked()
        Dim a = Table("A", "Id:i,Name", New Object() {1, "one"}, New Object() {2, "two"}, New Object() {3, "three"})
        Dim b = Table("B", "Id:i,Qty:i", New Object() {2, 20}, New Object() {2, 22}, New Object() {1, 10})
        Dim r = New DataTableTool().Join(a, b, New DataColumn() {a.Columns("Id")}, New DataColumn() {b.Columns("Id")})
        Assert.Equal(New String() {"Id", "Name", "Id_Second", "Qty"}, r.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal(3, r.Rows.Count)
        Assert.Equal(New Object() {1, "one", 1, 10}, r.Rows(0).ItemArray)
        Assert.Equal(22, r.Rows(2)("Qty"))
    End Sub

    <Fact>
    Public Sub MergeDataTable_AddsSecondColumnsByKey()
        Dim a = Table("A", "Id:i,Name", New Object() {1, "one"}, New Object() {2, "two"})
        Dim b = Table("B", "Qty:i,Id:i", New Object() {10, 1}, New Object() {11, 1}, New Object() {30, 3})
        Dim r = New DataTableTool().MergeDataTable(a, b, "Id")
        Assert.Equal("A", r.TableName)
        Assert.Equal(New Object() {"1", "one", "11"}, r.Rows(0).ItemArray)
        Assert.Equal(DBNull.Value, r.Rows(1)("Qty"))
    End Sub

    <Fact>
    Public Sub DataSetToArrayList_TakesOneColumn()
        Dim a = Table("A", "Id:i,Name", New Object() {1, "one"}, New Object() {2, "two"})
        Assert.Equal(New Object() {"one", "two"}, New DataTableTool().DataSetToArrayList(1, a).ToArray())
    End Sub

    <Fact>
    Public Sub MyJoinMethod_UpdatesMatchesAndAppendsRightOnlyRows()
        Dim a = Table("A", "Id,Name", New Object() {"1", "one"}, New Object() {"o'k", "quote"})
        Dim b = Table("B", "Key,Qty", New Object() {"1", "10"}, New Object() {"o'k", "5"}, New Object() {"7", "70"})
        Dim r = New DataTableTool().myJoinMethod(a, b, "Id", "Key")
        Assert.Equal(New String() {"Id", "Name", "Qty"}, r.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal(New Object() {"1", "one", "10"}, r.Rows(0).ItemArray)
        Assert.Equal("5", r.Rows(1)("Qty"))
        Assert.Equal(New Object() {"7", DBNull.Value, "70"}, r.Rows(2).ItemArray)
        ' A right-only row keeps its key where neither key column comes first.
        r = New DataTableTool().myJoinMethod(Table("A", "Name,Id", New Object() {"one", "1"}), Table("B", "Qty,Key", New Object() {"70", "7"}), "Id", "Key")
        Assert.Equal(New Object() {DBNull.Value, "7", "70"}, r.Rows(1).ItemArray)
    End Sub

    Public Class Person
        Public Property Name As String
        Public Property Age As Integer
    End Class

    <Fact>
    Public Sub GetClassPropery_ListsReadableProperties()
        Dim dt As DataTable = ClassTool.GetClassPropery(New Person With {.Name = "Ann", .Age = 30})
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal("Ann", dt.Select("PropertyName='Name'")(0)("PropertyValue"))
        Assert.Equal("30", dt.Select("PropertyName='Age'")(0)("PropertyValue"))
        ' An indexed property such as a list's Item is passed over.
        dt = ClassTool.GetClassPropery(New List(Of Integer) From {1, 2})
        Assert.Equal("2", dt.Select("PropertyName='Count'")(0)("PropertyValue"))
        Assert.Empty(dt.Select("PropertyName='Item'"))
    End Sub

    <Fact>
    Public Sub ConvertModel_FillsATypedObjectFromARow()
        Dim dt = Table("P", "Name,Age", New Object() {"Bob", "41"})
        Dim p = ModelHelper(Of Person).ConvertModel(dt.Rows(0))
        Assert.Equal("Bob", p.Name)
        Assert.Equal(41, p.Age)
        Dim empty = ModelHelper(Of Person).ConvertModel(Table("P", "Name,Age:i", New Object() {DBNull.Value, DBNull.Value}).Rows(0))
        Assert.Null(empty.Name)
        Assert.Equal(0, empty.Age)
        Dim score = Table("S", "Score:i", New Object() {5}, New Object() {DBNull.Value})
        Assert.Equal(5, ModelHelper(Of Scored).ConvertModel(score.Rows(0)).Score)
        Assert.Null(ModelHelper(Of Scored).ConvertModel(score.Rows(1)).Score)
        Dim missing = Table("P", "Name", New Object() {"Bob"})
        Assert.Throws(Of ArgumentException)(Function() ModelHelper(Of Person).ConvertModel(missing.Rows(0)))
    End Sub

    Public Class Scored
        Public Property Score As Integer?
    End Class

    Public Class Named
        Public Property Name As String
    End Class

    <Fact>
    Public Sub SetProperties_CopiesByNameOrBySameProperty()
        Dim source As New Person With {.Name = "Cy", .Age = 5}
        Dim target As New Named
        PropertyHandler.SetProperties(GetType(Person).GetProperties(), GetType(Named).GetProperties(), source, target)
        Assert.Equal("Cy", target.Name)
        Dim copy As New Person
        PropertyHandler.SetProperties(GetType(Person).GetProperties(), source, copy)
        Assert.Equal(5, copy.Age)
        Assert.Throws(Of TargetException)(Sub() PropertyHandler.SetProperties(GetType(Person).GetProperties(), source, target))
    End Sub

    <Fact>
    Public Sub WriteTableDataToTxtFile_WritesInsertStatements()
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "mytools-ds-" & Guid.NewGuid().ToString("N"))
        Dim dt = Table("Items", "Name,Qty:i", New Object() {"it's", 2}, New Object() {DBNull.Value, DBNull.Value})
        dt.Columns.Add("At", GetType(Date))
        dt.Columns.Add("Ok", GetType(Boolean))
        dt.Rows(0)("At") = #3/5/2024 2:30:00 PM#
        dt.Rows(0)("Ok") = True
        DSTool.WriteTableDataToTxtFile(dt, "", "out", dir)
        Dim text As String = IO.File.ReadAllText(IO.Path.Combine(dir, "out.txt"))
        Assert.Equal(" Insert Into Items ( Name,Qty,At,Ok )  Values ( 'it''s',2,'2024-03-05T14:30:00.000',1 ) ;" & vbCrLf & " Insert Into Items ( Name,Qty,At,Ok )  Values ( Null,Null,Null,Null ) ", text)
        IO.Directory.Delete(dir, True)
    End Sub

End Class
