''' <summary>
''' Turns every non-null cell of every row into an " And column = value" term and concatenates them
''' all into one flat string with no grouping by row; an empty table gives an empty string.
''' </summary>
Public Class DataTableTool
    Public Shared Function GetDataTableToSqlWhereSqlTxt(ByRef parDT As DataTable) As String
        Dim resultTxt As String = ""
        For Each dr As DataRow In parDT.Rows
            For Each dc As DataColumn In parDT.Columns
                If (Not IsDBNull(dr(dc.ColumnName))) Then
                    ' The four listed types go in unquoted with invariant formatting, so 2.5 stays
                    ' 2.5 in any culture. All other types are quoted through CStr with apostrophes
                    ' doubled.
                    If (dc.DataType Is DataColumnTool.DataColumnDataType.TypeDecimal OrElse
                        dc.DataType Is DataColumnTool.DataColumnDataType.TypeDouble OrElse
                        dc.DataType Is DataColumnTool.DataColumnDataType.TypeInt16 OrElse
                        dc.DataType Is DataColumnTool.DataColumnDataType.TypeInt32) Then

                        resultTxt = resultTxt & (" And " & dc.ColumnName & " = " & Convert.ToString(dr(dc.ColumnName), Globalization.CultureInfo.InvariantCulture))
                    Else
                        resultTxt = resultTxt & (" And " & dc.ColumnName & " = '" & CStr(dr(dc.ColumnName)).Replace("'", "''") & "'")
                    End If
                End If
            Next
        Next

        Return resultTxt
    End Function
End Class
