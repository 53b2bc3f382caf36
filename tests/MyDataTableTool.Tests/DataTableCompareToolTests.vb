''' <summary>
''' Pins how DataTableCompareTool handles columns and rows on fixed tables. Left (Id, Name, Age) and
''' Right (Age, City, Name) share Name and Age in different orders, and MakeRecords gives two tables
''' of one schema that overlap in one row. Schema tests build the shared-column table first and pass
''' it to the Remove calls. They also check that the DataSet and two-table overloads agree and that
''' the inputs keep all their columns.
''' </summary>
Public Class DataTableCompareToolTests

    ' Left: Id, Name, Age. Right: Age, City, Name. Shared: Name, Age.
    Private Shared Function MakeLeft() As DataTable
        Dim dt As New DataTable("Left")
        dt.Columns.Add("Id", GetType(Integer))
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("Age", GetType(Integer))
        dt.Rows.Add(1, "a", 10)
        dt.Rows.Add(2, "b", 20)
        Return dt
    End Function

    Private Shared Function MakeRight() As DataTable
        Dim dt As New DataTable("Right")
        dt.Columns.Add("Age", GetType(Integer))
        dt.Columns.Add("City", GetType(String))
        dt.Columns.Add("Name", GetType(String))
        dt.Rows.Add(10, "x", "a")
        Return dt
    End Function

    Private Shared Function MakePair() As DataSet
        Dim ds As New DataSet()
        ds.Tables.Add(MakeLeft())
        ds.Tables.Add(MakeRight())
        Return ds
    End Function

    Private Shared Function Names(dt As DataTable) As String
        Return String.Join(",", dt.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
    End Function

    Private Shared Function Rows(dt As DataTable) As String
        Return String.Join(";", dt.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(",", r.ItemArray)))
    End Function

    <Fact>
    Public Sub GetSameSchemaDT_GivesSharedColumnsInFirstOrderNamedAfterSecondWithKeysOfEither()
        Dim ds = MakePair()
        ' Keys differ per table, Age on Left and Name on Right, so the expected key Name,Age shows
        ' that keys from either side are merged into the shared table.
        ds.Tables(0).PrimaryKey = {ds.Tables(0).Columns("Age")}
        ds.Tables(1).PrimaryKey = {ds.Tables(1).Columns("Name")}
        Dim keyed = DataTableCompareTool.GetSameSchemaDT(ds)
        ' The keyless two-table overload must give the same columns, types and table name as the
        ' keyed DataSet call.
        For Each same In {keyed, DataTableCompareTool.GetSameSchemaDT(MakeLeft(), MakeRight())}
            Assert.Equal("Name,Age", Names(same))
            Assert.Equal(GetType(String), same.Columns("Name").DataType)
            Assert.Equal(GetType(Integer), same.Columns("Age").DataType)
            ' Column order follows Left, but the table name comes from Right.
            Assert.Equal("Right", same.TableName)
        Next
        Assert.Equal("Name,Age", String.Join(",", keyed.PrimaryKey.Select(Function(c) c.ColumnName)))
    End Sub

    <Fact>
    Public Sub GetDifferentSchemaDT_GivesColumnsOfOneTableOnlyFirstTableFirst()
        ' Id is only in Left and City is only in Right, and Left's extra columns come first.
        Assert.Equal("Id,City", Names(DataTableCompareTool.GetDifferentSchemaDT(MakePair())))
        Assert.Equal("Id,City", Names(DataTableCompareTool.GetDifferentSchemaDT(MakeLeft(), MakeRight())))
    End Sub

    <Fact>
    Public Sub SchemaDataSetForms_GiveNothingUnlessTwoTables()
        Dim one As New DataSet()
        one.Tables.Add(MakeLeft())
        Dim three = MakePair()
        ' Even an empty third table makes the set give Nothing, so only a set of exactly two
        ' tables yields a result.
        three.Tables.Add(New DataTable("Third"))
        For Each ds In {one, three}
            Assert.Null(DataTableCompareTool.GetSameSchemaDT(ds))
            Assert.Null(DataTableCompareTool.GetDifferentSchemaDT(ds))
        Next
    End Sub

    <Fact>
    Public Sub RemoveDifferentColumns_KeepsSharedColumnsAndAllRows()
        Dim ds = MakePair()
        Dim same = DataTableCompareTool.GetSameSchemaDT(ds)
        Dim result = DataTableCompareTool.RemoveDifferentColumns(ds, same)
        Assert.Equal("Name,Age", Names(result.Tables(0)))
        Assert.Equal("a,10;b,20", Rows(result.Tables(0)))
        ' The second table keeps its own column order, Age before Name, rather than the order of
        ' the shared table.
        Assert.Equal("Age,Name", Names(result.Tables(1)))
        Assert.Equal("10,a", Rows(result.Tables(1)))
        Dim left = MakeLeft()
        Assert.Equal("a,10;b,20", Rows(DataTableCompareTool.RemoveDifferentColumns(left, same)))
        Assert.Equal("Name,Age", Names(DataTableCompareTool.RemoveColumns(left, same)))
        ' Left and ds.Tables(0) still list all three columns, so the results are new tables and
        ' the inputs are left as they were.
        Assert.Equal("Id,Name,Age", Names(left))
        Assert.Equal("Id,Name,Age", Names(ds.Tables(0)))
    End Sub

    <Fact>
    Public Sub RemoveSameColumns_KeepsColumnsTheOtherLacks()
        Dim ds = MakePair()
        ' The shared table here comes from a separate pair, so columns must be matched by name,
        ' not by object identity.
        Dim same = DataTableCompareTool.GetSameSchemaDT(MakeLeft(), MakeRight())
        Dim result = DataTableCompareTool.RemoveSameColumns(ds, same)
        Assert.Equal("Id", Names(result.Tables(0)))
        Assert.Equal("1;2", Rows(result.Tables(0)))
        Assert.Equal("City", Names(result.Tables(1)))
        Assert.Equal("City", Names(DataTableCompareTool.RemoveSameColumns(MakeRight(), same)))
        Dim left = MakeLeft()
        ' Passing ColumsSame to RemoveColumns gives the same Id-only result as RemoveSameColumns.
        Assert.Equal("Id", Names(DataTableCompareTool.RemoveColumns(left, same, DataTableCompareTool.RemoveColFlag.ColumsSame)))
        Assert.Equal("Id,Name,Age", Names(left))
    End Sub

    ' Two tables of one schema: (1,a),(2,b) and (1,a),(3,c).
    Private Shared Function MakeRecords(second As Boolean) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("Id", GetType(Integer))
        dt.Columns.Add("Name", GetType(String))
        dt.Rows.Add(1, "a")
        If second Then dt.Rows.Add(3, "c") Else dt.Rows.Add(2, "b")
        Return dt
    End Function

    <Fact>
    Public Sub GetDifferentRecordsDT_WritesRowsOfEitherTableWithoutEqualRow()
        ' Target is an empty clone, and Assert.Same checks that rows are written into it and that
        ' this same object is returned.
        Dim target = MakeRecords(False).Clone()
        Dim result = DataTableCompareTool.GetDifferentRecordsDT(MakeRecords(False), MakeRecords(True), target)
        Assert.Same(target, result)
        ' Row (1,a) is in both tables and is dropped, while (2,b) from the first table and (3,c)
        ' from the second remain, with the first table's rows listed first.
        Assert.Equal("2,b;3,c", Rows(result))
    End Sub

    <Fact>
    Public Sub GetSameRecordsDT_GivesFirstTableRowsWithEqualRow()
        Dim result = DataTableCompareTool.GetSameRecordsDT(MakeRecords(False), MakeRecords(True), MakeRecords(False).Clone())
        Assert.Equal("1,a", Rows(result))
    End Sub

End Class
