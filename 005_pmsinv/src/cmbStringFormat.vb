''' <summary>
''' Formats an account as its ID, a spaced dash, then its name.
''' </summary>
Public Class cmbStringFormat


    Public Shared Function getItem(ByVal Index As Integer, ByVal AccountID As Integer, ByVal AccountName As String, ByVal prefix As String) As String
        Return AccountID.ToString() & "  -  " & AccountName
    End Function


End Class
