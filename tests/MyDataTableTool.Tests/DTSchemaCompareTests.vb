''' <summary>
''' Checks that SchemaEquals matches tables by column name and type, whatever the column order, and
''' rejects a changed type or an extra column.
''' </summary>
Public Class DTSchemaCompareTests

    Private Shared Function MakeTable(ParamArray columns As Object()) As DataTable
        Dim dt As New DataTable()
        ' Arguments come in name and type pairs, so an odd count would read past the end of the
        ' array.
        For i As Integer = 0 To columns.Length - 1 Step 2
            dt.Columns.Add(CStr(columns(i)), CType(columns(i + 1), Type))
        Next
        Return dt
    End Function

    <Fact>
    Public Sub SchemaEquals_ComparesNamesAndTypesInAnyOrder()
        Dim dt = MakeTable("A", GetType(Integer), "B", GetType(String))
        Assert.True(DTSchemaCompare.SchemaEquals(dt, MakeTable("B", GetType(String), "A", GetType(Integer))))
        Assert.False(DTSchemaCompare.SchemaEquals(dt, MakeTable("A", GetType(Long), "B", GetType(String))))
        Assert.False(DTSchemaCompare.SchemaEquals(dt, MakeTable("A", GetType(Integer), "B", GetType(String), "C", GetType(String))))
    End Sub

End Class
