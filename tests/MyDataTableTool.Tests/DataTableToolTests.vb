Public Class DataTableToolTests

    <Fact>
    Public Sub GetDataTableToSqlWhereSqlTxt_WritesNumbersBareTextQuotedAndSkipsNulls()
        Dim dt As New DataTable()
        dt.Columns.Add("Id", GetType(Integer))
        dt.Columns.Add("Price", GetType(Decimal))
        dt.Columns.Add("Name", GetType(String))
        dt.Rows.Add(1, 12D, "O'Brien")
        dt.Rows.Add(2, DBNull.Value, "x")
        Assert.Equal(" And Id = 1 And Price = 12 And Name = 'O''Brien' And Id = 2 And Name = 'x'",
                     DataTableTool.GetDataTableToSqlWhereSqlTxt(dt))
        Assert.Equal("", DataTableTool.GetDataTableToSqlWhereSqlTxt(dt.Clone()))
    End Sub

End Class
