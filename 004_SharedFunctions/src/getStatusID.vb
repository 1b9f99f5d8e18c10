''' <summary>
''' Maps selected indexes 0 to 5 to status IDs 2, 3, 18, 1, 6 and 29, and stores the matching label
''' in returnStatus; any other index gives 0 and "n.a.".
''' </summary>
Public Class getStatusID
''' <summary>
''' One value is shared by all callers and overwritten by each call, so read it right after
''' returnStatusID.
''' </summary>
Public Shared returnStatus As String = ""
Public Shared Function returnStatusID(ByVal SelectedIndex As Integer) As Integer
    If SelectedIndex = 0 Then
        returnStatus = "Released"
        Return 2
    ElseIf SelectedIndex = 1 Then
        returnStatus = "Waiting"
        Return 3
    ElseIf SelectedIndex = 2 Then
        returnStatus = "OnHold"
        Return 18
    ElseIf SelectedIndex = 3 Then
        returnStatus = "New"
        Return 1
    ElseIf SelectedIndex = 4 Then
        returnStatus = "Ack"
        Return 6
    ElseIf SelectedIndex = 5 Then
        returnStatus = "Subcon"
        Return 29
    End If
    returnStatus = "n.a."
    Return 0
End Function
End Class
