''' <summary>
''' Returns the index of the first row whose MatchCol text starts with FindString, ignoring case. An
''' empty search returns OldPos and no match returns -1, each after a message box.
''' </summary>
Public Class IndexSearch
Public Shared Function indexSearch(ByVal FindString As String, ByVal dtIndexTable As System.Data.DataTable, ByVal OldPos As Integer, ByVal MatchCol As Integer) As Integer
    Dim findTableString As String
    If FindString = "" Then
        MsgBox("Enter a Search Value.", MsgBoxStyle.Exclamation, "Find")
        Return OldPos
    End If
    Dim LenFindString As Integer = FindString.Length
    For i As Integer = 0 To dtIndexTable.Rows.Count - 1
        ' Null cells are overwritten with 0 in the caller's table itself, so the conversion to
        ' String below has a value.
        If IsDBNull(dtIndexTable.Rows(i).Item(MatchCol)) Then dtIndexTable.Rows(i).Item(MatchCol) = 0
        findTableString = dtIndexTable.Rows(i).Item(MatchCol)
        ' Cells shorter than the search text are skipped, since Substring would throw on them.
        If LenFindString > findTableString.Length Then

        ElseIf String.Compare(FindString, findTableString.Substring(0, LenFindString), True) = 0 Then
            Return i
        End If
    Next
    MsgBox("Record not found ", MsgBoxStyle.Exclamation, "Find")
    Return -1
End Function
End Class
