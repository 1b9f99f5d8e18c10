''' <summary>
''' Returns a new DataTable with the input's schema and its rows copied in sorted order. The sort
''' column is chosen by position among non-hidden columns, or by name. Both methods sort through
''' DataTable.Select, import the rows into a Clone and call AcceptChanges, so every returned row is
''' Unchanged.
''' </summary>
Public Class tableSort
Public Shared Function SortTable(ByVal dtIndexTable As System.Data.DataTable, ByVal SortCol As Integer, Optional ByVal asc As Boolean = True, Optional ByVal tableName As String = Nothing) As System.Data.DataTable
    ' An empty table or a negative column index returns the input table itself, not a copy.
    If dtIndexTable.Rows.Count = 0 Then
        Return dtIndexTable
    End If
    If SortCol < 0 Then
        Return dtIndexTable
    End If
    Dim sortingcolName As String = ""
    Dim I As Integer
    ' SortCol counts only columns whose ColumnMapping is not Hidden: with A hidden, then B and C,
    ' SortCol 1 picks C.
    For Each tableColumn As DataColumn In dtIndexTable.Columns
        If tableColumn.ColumnMapping <> MappingType.Hidden Then
            If I = SortCol Then
                sortingcolName = tableColumn.ColumnName
                Exit For
            Else
                I += 1
            End If
        End If
    Next
    Dim sortSelect As String
    If asc Then
        sortSelect = sortingcolName
    Else
        sortSelect = sortingcolName & " DESC"
    End If
    Dim dtSorted As DataTable = dtIndexTable.Clone

    Dim rows() As DataRow = dtIndexTable.Select("", sortSelect)
    Dim dr As DataRow
    For Each dr In rows
        dtSorted.ImportRow(dr)
    Next
    If tableName IsNot Nothing Then dtSorted.TableName = tableName
            dtSorted.AcceptChanges()
    Return dtSorted
End Function
''' <summary>
''' The same copy-and-sort as SortTable, but it takes the column name directly and has no
''' empty-table or index checks.
''' </summary>
Public Shared Function SortTableColName(ByVal dtIndexTable As System.Data.DataTable, ByVal SortColName As String, Optional ByVal asc As Boolean = True) As System.Data.DataTable
    Dim sortSelect As String
    If asc Then
        sortSelect = SortColName
    Else
        sortSelect = SortColName & " DESC"
    End If
    Dim dtSorted As DataTable = dtIndexTable.Clone
    Dim rows() As DataRow = dtIndexTable.Select("", sortSelect)
    Dim dr As DataRow
    For Each dr In rows
        dtSorted.ImportRow(dr)
    Next
    dtSorted.AcceptChanges()
    Return dtSorted
End Function
End Class
