''' <summary>
''' Checks the WHERE fragment that GetDataTableToSqlWhereSqlTxt builds from every row, and checks
''' that its number format ignores the current culture.
''' </summary>
Public Class DataTableToolTests

    <Fact>
    Public Sub GetDataTableToSqlWhereSqlTxt_WritesNumbersBareTextQuotedAndSkipsNulls()
        Dim dt As New DataTable()
        dt.Columns.Add("Id", GetType(Integer))
        dt.Columns.Add("Price", GetType(Decimal))
        dt.Columns.Add("Name", GetType(String))
        dt.Rows.Add(1, 12D, "O'Brien")
        dt.Rows.Add(2, DBNull.Value, "x")
        ' Row 2's null Price is skipped, the decimal 12D prints as 12, and the quote in O'Brien is
        ' doubled.
        Assert.Equal(" And Id = 1 And Price = 12 And Name = 'O''Brien' And Id = 2 And Name = 'x'",
                     DataTableTool.GetDataTableToSqlWhereSqlTxt(dt))
        Assert.Equal("", DataTableTool.GetDataTableToSqlWhereSqlTxt(dt.Clone()))

        ' A culture with a comma decimal separator is swapped in, so the expected 2.5 proves
        ' numbers are written with a dot, and Finally restores the culture for later tests.
        Dim commaCulture = CType(Globalization.CultureInfo.InvariantCulture.Clone(), Globalization.CultureInfo)
        commaCulture.NumberFormat.NumberDecimalSeparator = ","
        Dim savedCulture = Globalization.CultureInfo.CurrentCulture
        Globalization.CultureInfo.CurrentCulture = commaCulture
        Try
            Dim prices As New DataTable()
            prices.Columns.Add("Price", GetType(Double))
            prices.Rows.Add(2.5)
            Assert.Equal(" And Price = 2.5", DataTableTool.GetDataTableToSqlWhereSqlTxt(prices))
        Finally
            Globalization.CultureInfo.CurrentCulture = savedCulture
        End Try
    End Sub

End Class
