''' <summary>
''' Name returns the label for the saved UserType setting (4, 3 or 2), and RoleID turns combo
''' positions 0, 1 and 2 into ids 4, 3 and 2, sending any other position to 2.
''' </summary>
Public Class UserRole
    Public Shared Function Name(roleid As Integer) As String
        If My.Settings.UserType = 4 Then
            Return "Inventory"
        ElseIf My.Settings.UserType = 3 Then
            Return "Sales and Purchasing"
        ElseIf My.Settings.UserType = 2 Then
            Return "Administrator"
        End If
        Return "User Role Not Found"
    End Function

    Public Shared Function RoleID(comboIndex As Integer) As Integer
        '  translates between sequence and id
        If comboIndex = 0 Then
            Return 4
        ElseIf comboIndex = 1 Then
            Return 3
        ElseIf comboIndex = 2 Then
            Return 2
        End If
        Return 2
    End Function
End Class
