Imports System.Text.RegularExpressions
Public Class EMail
Public Shared Function valid(ByVal source As String) As Boolean
    Dim regexSingle As Regex
    ' Needs at least two characters before the @, and a final part of two or more letters.
    regexSingle = New Regex("^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$")
    If regexSingle.IsMatch(source) = True Then
        Return True
    Else
        Return False
    End If
End Function
End Class
