''' <summary>
''' Compares two DataTables by column and by row. GetSameSchemaDT and GetDifferentSchemaDT build
''' row-less tables holding either the columns both inputs share or the columns only one has.
''' RemoveColumns and its wrappers copy a table and drop columns measured against such a schema
''' table. GetDifferentRecordsDT and GetSameRecordsDT match rows on every column value through
''' paired DataRelations and append the results to a container the caller passes in, which is also
''' returned. The row methods pair columns by position, so both inputs need equal column counts with
''' matching types at each position.
''' </summary>
Public Class DataTableCompareTool

    ''' <summary>
    ''' 获取相同Schema的DataTable，使用前请先用<see cref="GetDifferentSchemaDT">GetDifferentSchemaDT</see> 。
    ''' </summary>
    ''' <param name="parDS">一个包含两个DataTable的DataSet实例。</param>
    Public Shared Function GetSameSchemaDT(ByRef parDS As DataSet) As DataTable
        ' Returns Nothing unless the set holds exactly two tables; the first acts as the data
        ' table and the second as the schema table.
        Dim resultDT As DataTable = Nothing
        If (parDS.Tables.Count = 2) Then
            resultDT = DataTableCompareTool.GetSameSchemaDT(parDS.Tables(0), parDS.Tables(1))
        End If
        Return resultDT
    End Function


    ''' <summary>
    ''' 获取不同Schema的DataTable。
    ''' </summary>
    ''' <param name="parDS">一个包含两个DataTable的DataSet实例。</param>
    Public Shared Function GetDifferentSchemaDT(ByRef parDS As DataSet) As DataTable
        ' Returns Nothing unless the set holds exactly two tables.
        Dim resultDT As DataTable = Nothing
        If (parDS.Tables.Count = 2) Then
            resultDT = DataTableCompareTool.GetDifferentSchemaDT(parDS.Tables(0), parDS.Tables(1))
        End If
        Return resultDT
    End Function

    ''' <summary>
    ''' 获取相同Schema的DataTable，使用前请先用<see cref="GetDifferentSchemaDT">GetDifferentSchemaDT</see> 。
    ''' </summary>
    ''' <param name="parDataDT">具有相同Schema的DataTable，其Schema与ParSchemaDT相同。</param>
    ''' <param name="parSchemaDT">具有相同Schema的DataTable,用作GetSameSchemaDT返回的DataTable的Schema。</param>
    ''' <returns>返回一个具有相同Schema的DataTable。</returns>
    Public Shared Function GetSameSchemaDT(ByRef parDataDT As DataTable, ByRef parSchemaDT As DataTable) As DataTable
        ' Only names present in both tables become columns, in parDataDT's order and with
        ' parDataDT's types; the result has no rows.
        Dim resultDT As New DataTable()
        Dim PKsDataDTArr() As DataColumn = Nothing
        Dim PKsResultDTArr() As DataColumn = Nothing
        Dim PkLen As Integer = -1
        For Each col As DataColumn In parDataDT.Columns
            Dim fExists As Boolean = parSchemaDT.Columns.Contains(col.ColumnName)
            If (fExists) Then
                resultDT.Columns.Add(col.ColumnName, col.DataType)
                ' A shared column counts as key if either table has it in its primary key, so the
                ' result's key is the union: data key {Id} and schema key {Id, Code}, both shared,
                ' give {Id, Code}.
                Dim fIsPK As Boolean = (parSchemaDT.PrimaryKey.Contains(parSchemaDT.Columns(col.ColumnName)) OrElse parDataDT.PrimaryKey.Contains(col))
                If (fIsPK) Then
                    ' PkLen starts at -1, so the first key column lands at index 0 and both arrays
                    ' grow in step, keeping each data column paired with its result column.
                    PkLen = PkLen + 1
                    ReDim Preserve PKsDataDTArr(PkLen)
                    ReDim Preserve PKsResultDTArr(PkLen)
                    PKsDataDTArr(PkLen) = parDataDT.Columns(col.ColumnName)
                    PKsResultDTArr(PkLen) = resultDT.Columns(col.ColumnName)

                End If
            End If
        Next

        If PKsDataDTArr IsNot Nothing AndAlso PKsDataDTArr.Count > 0 Then
            resultDT.PrimaryKey = PKsResultDTArr
            ' The caller's parDataDT gets the merged key too; this assignment throws if its rows
            ' hold duplicate or null values in those columns.
            parDataDT.PrimaryKey = PKsDataDTArr
        End If
        ' The result keeps its default name when the schema table has none.
        If (parSchemaDT.TableName <> "") Then
            resultDT.TableName = parSchemaDT.TableName
        End If
        Return resultDT
    End Function

    ''' <summary>
    ''' 获取不同Schema的DataTable。
    ''' </summary>
    ''' <param name="parDT1">跟parDT2字段定义不同的DataTable。</param>
    ''' <param name="parDT2">跟parDT1字段定义不同的DataTable。</param>
    ''' <returns>返回一个DataTable，其Schema与parDT1，parDT2中不同Schema相同。</returns>
    Public Shared Function GetDifferentSchemaDT(ByRef parDT1 As DataTable, ByRef parDT2 As DataTable) As DataTable
        ' Columns of parDT1 missing from parDT2 come first, then those of parDT2 missing from
        ' parDT1, each with its owning table's type: {A, B} and {B, C} give {A, C}. A name added
        ' in the first pass is absent from parDT2, so it cannot be added twice.
        Dim resultDT As New DataTable()
        For Each col As DataColumn In parDT1.Columns
            Dim fExists As Boolean = parDT2.Columns.Contains(col.ColumnName)
            If (Not fExists) Then
                resultDT.Columns.Add(col.ColumnName, col.DataType)
            End If
        Next

        For Each col As DataColumn In parDT2.Columns
            Dim fExists As Boolean = parDT1.Columns.Contains(col.ColumnName)
            If (Not fExists) Then
                resultDT.Columns.Add(col.ColumnName, col.DataType)
            End If
        Next

        Return resultDT
    End Function


    ''' <summary>
    ''' 移除列
    ''' </summary>
    ''' <param name="parSourDT">要移除列的DataTable。</param>
    ''' <param name="parSameSchemaDT">具有相同Schema的DataTable。</param>
    ''' <param name="parRemoveColFlag">要移除的列标记，默认为ColumnsDiff，可取值为ColumnsDiff，ColumsSame。</param>
    Public Shared Function RemoveColumns(parSourDT As DataTable, ByRef parSameSchemaDT As DataTable, Optional ByVal parRemoveColFlag As RemoveColFlag = RemoveColFlag.ColumnsDiff) As DataTable

        ' Works on a copy with the rows carried over, so parSourDT keeps all its columns.
        Dim resultDT As DataTable = parSourDT.Copy()
        Select Case parRemoveColFlag
            Case RemoveColFlag.ColumnsDiff
                ' Walks backwards so that RemoveAt does not shift the indexes still to be visited.
                ' ColumnsDiff keeps only names found in parSameSchemaDT; ColumsSame keeps only
                ' names it lacks.
                For i As Integer = resultDT.Columns.Count - 1 To 0 Step -1
                    If (parSameSchemaDT.Columns.Contains(resultDT.Columns(i).ColumnName) = False) Then
                        resultDT.Columns.RemoveAt(i)
                    End If
                Next
            Case RemoveColFlag.ColumsSame
                For i As Integer = resultDT.Columns.Count - 1 To 0 Step -1
                    If (parSameSchemaDT.Columns.Contains(resultDT.Columns(i).ColumnName) = True) Then
                        resultDT.Columns.RemoveAt(i)
                    End If
                Next
        End Select
        ' Marks every row of the copy as Unchanged, so the result carries no pending edits.
        resultDT.AcceptChanges()
        Return resultDT
    End Function

    ''' <summary>
    ''' 移除不同Schema的列。
    ''' </summary>
    ''' <param name="parDS">一个包含两个DataTable的DataSet对象实例。</param>
    ''' <param name="parSameSchemaDT">一个具有相同Schema的DataTable。</param>
    Public Shared Function RemoveDifferentColumns(ByRef parDS As DataSet, ByRef parSameSchemaDT As DataTable) As DataSet
        ' Each table is trimmed on its own and the copies are gathered in a new set, leaving parDS
        ' as it was.
        Dim resultDS As New DataSet()
        For Each useDT As DataTable In parDS.Tables
            resultDS.Tables.Add(RemoveColumns(useDT, parSameSchemaDT, RemoveColFlag.ColumnsDiff))
        Next
        Return resultDS
    End Function

    ''' <summary>
    ''' 移除不同Schema的列。
    ''' </summary>
    ''' <param name="parSourDT">要移除列的DataTable。</param>
    ''' <param name="parSameSchemaDT">具有相同Schema的DataTable。</param>
    Public Shared Function RemoveDifferentColumns(ByRef parSourDT As DataTable, ByRef parSameSchemaDT As DataTable) As DataTable
        Return RemoveColumns(parSourDT, parSameSchemaDT, RemoveColFlag.ColumnsDiff)
    End Function

    ''' <summary>
    ''' 移除相同Schema的列
    ''' </summary>
    ''' <param name="parDS">一个包含两个DataTable的DataSet对象实例。</param>
    ''' <param name="parSameSchemaDT">一个具有相同Schema的DataTable。</param>
    Public Shared Function RemoveSameColumns(ByRef parDS As DataSet, ByRef parSameSchemaDT As DataTable) As DataSet
        Dim resultDS As New DataSet()
        For Each useDT As DataTable In parDS.Tables
            resultDS.Tables.Add(RemoveColumns(useDT, parSameSchemaDT, RemoveColFlag.ColumsSame))
        Next
        Return resultDS
    End Function

    ''' <summary>
    ''' 移除相同Schema的列
    ''' </summary>
    ''' <param name="parSourDT">要移除列的DataTable。</param>
    ''' <param name="parSameSchemaDT">具有相同Schema的DataTable。</param>
    Public Shared Function RemoveSameColumns(ByRef parSourDT As DataTable, ByRef parSameSchemaDT As DataTable) As DataTable
        Return RemoveColumns(parSourDT, parSameSchemaDT, RemoveColFlag.ColumsSame)
    End Function

    ''' <summary>
    ''' 获取不同记录的DataTable
    ''' </summary>
    ''' <param name="parDT1">一个跟parDT2相同Schema的DataTable，其字段集为parSchemaDT的子集。</param>
    ''' <param name="parDT2">一个跟parDT1相同Schema的DataTable，其字段集为parSchemaDT的子集。</param>
    ''' <param name="parSameSchemaDT">一个相同Schema的DataTable。</param>
    Public Shared Function GetDifferentRecordsDT(ByRef parDT1 As DataTable, ByRef parDT2 As DataTable, ByRef parSameSchemaDT As DataTable) As DataTable
        ' Copies go into a private DataSet so the relations never touch the caller's tables; the
        ' set is disposed on exit while parSameSchemaDT keeps the appended rows.
        Using ds As New DataSet()
            ds.Tables.Add(parDT1.Copy())
            ds.Tables.Add(parDT2.Copy())

            Dim dc1s(ds.Tables(0).Columns.Count - 1) As DataColumn
            Dim dc2s(ds.Tables(1).Columns.Count - 1) As DataColumn
            Dim i As Integer = -1
            For Each dc As DataColumn In ds.Tables(0).Columns
                i += 1
                dc1s(i) = ds.Tables(0).Columns(dc.ColumnName)
            Next

            i = -1
            For Each dc As DataColumn In ds.Tables(1).Columns
                i += 1
                dc2s(i) = ds.Tables(1).Columns(dc.ColumnName)
            Next

            ' Column i of the first copy is paired with column i of the second, so the relation
            ' cannot be built unless types match per position. With createConstraints False no
            ' keys are added; each relation only serves for lookups, one per direction.
            Dim sRelationDT1 As New DataRelation(String.Empty, dc1s, dc2s, False)
            ds.Relations.Add(sRelationDT1)
            Dim sRelationDT2 As New DataRelation(String.Empty, dc2s, dc1s, False)
            ds.Relations.Add(sRelationDT2)

            ' BeginLoadData suspends constraint checks and index upkeep during the appends.
            ' EndLoadData restores them and throws if the appended rows break a constraint such as
            ' a duplicate key.
            parSameSchemaDT.BeginLoadData()
            For Each dr As DataRow In ds.Tables(0).Rows
                ' No child rows means no row in the other table equals this one in every paired
                ' column. DT1 rows (1,'a'),(2,'b') against DT2 rows (2,'b'),(3,'c') append (1,'a')
                ' here and (3,'c') in the second loop.
                Dim childDRs() As DataRow = dr.GetChildRows(sRelationDT1)
                If childDRs Is Nothing OrElse childDRs.Length = 0 Then
                    Dim resultNewDR As DataRow = parSameSchemaDT.NewRow()
                    For Each col As DataColumn In parSameSchemaDT.Columns
                        ' Values are copied by name. Container columns absent from the source stay
                        ' at their defaults or DBNull, and source columns the container lacks are
                        ' dropped.
                        If (dr.Table.Columns.Contains(col.ColumnName)) Then
                            resultNewDR(col.ColumnName) = dr(col.ColumnName)
                        End If
                    Next
                    parSameSchemaDT.Rows.Add(resultNewDR)
                End If
            Next

            For Each dr As DataRow In ds.Tables(1).Rows
                Dim childDRs() As DataRow = dr.GetChildRows(sRelationDT2)
                ' An unmatched row that occurs twice is appended twice, and rows already in the
                ' container are kept.
                If childDRs Is Nothing OrElse childDRs.Length = 0 Then
                    Dim resultNewDR As DataRow = parSameSchemaDT.NewRow()
                    For Each col As DataColumn In parSameSchemaDT.Columns
                        If (dr.Table.Columns.Contains(col.ColumnName)) Then
                            resultNewDR(col.ColumnName) = dr(col.ColumnName)
                        End If
                    Next
                    parSameSchemaDT.Rows.Add(resultNewDR)
                End If
            Next
            parSameSchemaDT.EndLoadData()
        End Using
        Return parSameSchemaDT
    End Function
    ''' <summary>
    ''' 获取DT1与DT2的相同记录。
    ''' </summary>
    ''' <param name="parDT1">一个跟parDT2相同Schema的DataTable。</param>
    ''' <param name="parDT2">一个跟parDT1相同Schema的DataTable。</param>
    ''' <param name="parSameSchemaDT">一个具有相同Schema的DataTable，用作存放相同记录的容器。</param>
    Public Shared Function GetSameRecordsDT(ByRef parDT1 As DataTable, ByRef parDT2 As DataTable, ByRef parSameSchemaDT As DataTable) As DataTable

        Using ds As New DataSet()
            ds.Tables.Add(parDT1.Copy())
            ds.Tables.Add(parDT2.Copy())

            Dim dc1s(ds.Tables(0).Columns.Count - 1) As DataColumn
            Dim dc2s(ds.Tables(1).Columns.Count - 1) As DataColumn
            Dim i As Integer = -1
            For Each dc As DataColumn In ds.Tables(0).Columns
                i += 1
                dc1s(i) = ds.Tables(0).Columns(dc.ColumnName)
            Next

            i = -1
            For Each dc As DataColumn In ds.Tables(1).Columns
                i += 1
                dc2s(i) = ds.Tables(1).Columns(dc.ColumnName)
            Next

            Dim sRelationDT1 As New DataRelation(String.Empty, dc1s, dc2s, False)
            ds.Relations.Add(sRelationDT1)
            Dim sRelationDT2 As New DataRelation(String.Empty, dc2s, dc1s, False)
            ds.Relations.Add(sRelationDT2)

            parSameSchemaDT.BeginLoadData()
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim childDRs() As DataRow = dr.GetChildRows(sRelationDT1)
                ' Only rows of parDT1 with an equal row in parDT2 are kept: (1,'a'),(2,'b')
                ' against (2,'b'),(3,'c') yields (2,'b').
                If childDRs IsNot Nothing AndAlso childDRs.Length > 0 Then
                    ' LoadDataRow assigns ItemArray by position, so the container's columns must
                    ' follow parDT1's order. With True the row is accepted, and if the container
                    ' has a primary key, a row with the same key is updated instead of a new one
                    ' being added.
                    parSameSchemaDT.LoadDataRow(dr.ItemArray, True)
                End If
            Next
            parSameSchemaDT.EndLoadData()
        End Using
        Return parSameSchemaDT
    End Function

    ''' <summary>
    ''' Chooses which columns RemoveColumns keeps: ColumnsDiff keeps shared names and ColumsSame
    ''' keeps names the schema table lacks.
    ''' </summary>
    Public Enum RemoveColFlag
        ColumnsDiff = 1
        ColumsSame = 2
    End Enum

End Class
