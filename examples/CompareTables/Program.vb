''' <summary>
''' Builds two small tables that share Id and Name but end in different columns, runs each
''' comparison helper on them and prints every result through Show. GetSameSchemaDT must run first,
''' because its shared-column table is the column list for the Remove calls. Cloned empty, it is
''' also the target for both record comparisons.
''' </summary>
Module Program

    Private Function MakeTable(name As String, lastColumn As String, lastType As Type, ParamArray rows As Object()()) As DataTable
        Dim dt As New DataTable(name)
        dt.Columns.Add("Id", GetType(Integer))
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add(lastColumn, lastType)
        For Each row In rows
            ' Each row is an Object array, so Rows.Add takes its items as the values for Id, Name
            ' and the last column, in that order.
            dt.Rows.Add(row)
        Next
        Return dt
    End Function

    Private Sub Show(title As String, dt As DataTable)
        Console.WriteLine(title & ": [" & String.Join(",", dt.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName)) & "] " &
                          String.Join("; ", dt.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(",", r.ItemArray))))
    End Sub

    Sub Main()
        Dim left = MakeTable("Left", "Age", GetType(Integer), {1, "a", 30}, {2, "b", 40})
        Dim right = MakeTable("Right", "City", GetType(String), {1, "a", "Paris"}, {3, "c", "Rome"})
        Dim ds As New DataSet()
        ds.Tables.Add(left)
        ds.Tables.Add(right)

        Dim same = DataTableCompareTool.GetSameSchemaDT(ds)
        Show("GetSameSchemaDT", same)
        Show("GetDifferentSchemaDT", DataTableCompareTool.GetDifferentSchemaDT(left, right))
        Show("RemoveColumns", DataTableCompareTool.RemoveColumns(left, same))
        Dim sharedOnly = DataTableCompareTool.RemoveDifferentColumns(ds, same)
        Show("RemoveDifferentColumns(0)", sharedOnly.Tables(0))
        Show("RemoveDifferentColumns(1)", sharedOnly.Tables(1))
        Show("RemoveSameColumns", DataTableCompareTool.RemoveSameColumns(right, same))
        ' With both sides cut to Id and Name, left holds (1,a),(2,b) and right holds (1,a),(3,c).
        ' By the rule the tests check, this line prints 2,b;3,c and the next line prints 1,a.
        Show("GetDifferentRecordsDT", DataTableCompareTool.GetDifferentRecordsDT(sharedOnly.Tables(0), sharedOnly.Tables(1), same.Clone()))
        Show("GetSameRecordsDT", DataTableCompareTool.GetSameRecordsDT(sharedOnly.Tables(0), sharedOnly.Tables(1), same.Clone()))
        Console.WriteLine("SchemaEquals: " & DTSchemaCompare.SchemaEquals(left, right))
        Console.WriteLine("GetDataTableToSqlWhereSqlTxt:" & DataTableTool.GetDataTableToSqlWhereSqlTxt(left))
    End Sub

End Module
