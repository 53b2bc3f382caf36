''' <summary>
''' Decides whether two DataTables have the same columns, matching each column by name and data type
''' in any order. SchemaEquals first compares column counts. It then uses the shared comparer
''' instance with Except to find source columns that have no counterpart in the target.
''' </summary>
Public Class DTSchemaCompare
    'private constructor, so this class can not be instantiated
    Private Sub New()
    End Sub

    Public Shared Function SchemaEquals(parSourDT As DataTable, parTargetDT As DataTable) As Boolean
        If parSourDT.Columns.Count <> parTargetDT.Columns.Count Then
            Return False
        End If
        Dim sourColumns = parSourDT.Columns.Cast(Of DataColumn)()
        Dim targetColumns = parTargetDT.Columns.Cast(Of DataColumn)()
        Dim missedColumns = sourColumns.Except(targetColumns, DataColumnEqualityComparer.Instance)
        Return missedColumns.Count = 0
    End Function

End Class

Public Class DataColumnEqualityComparer
    Implements IEqualityComparer(Of DataColumn)

    Public Shared Instance As New DataColumnEqualityComparer()

    Private Sub New()
    End Sub

    Public Overloads Function Equals(x As DataColumn, y As DataColumn) As Boolean Implements IEqualityComparer(Of DataColumn).Equals
        If x.ColumnName <> y.ColumnName Then
            Return False
        End If
        If x.DataType.ToString() <> y.DataType.ToString() Then
            Return False
        End If
        Return True
    End Function

    Public Overloads Function GetHashCode(obj As DataColumn) As Integer Implements IEqualityComparer(Of DataColumn).GetHashCode
        Dim hash As Integer = 17

        ' Multiplying in Long keeps each step from overflowing. Mod Integer.MaxValue brings the
        ' sum back into Integer range before CInt, so the conversion cannot throw.
        hash = CInt((hash * 31L + obj.ColumnName.GetHashCode) Mod Integer.MaxValue)
        hash = CInt((hash * 31L + obj.DataType.GetHashCode) Mod Integer.MaxValue)
        Return hash
    End Function
End Class
