Imports System.Text.RegularExpressions
Public Class verifyWhiteSpace
''' <summary>
''' True when the text has at least one character and none of them is white space, so "" fails
''' as well as "a b".
''' </summary>
Public Shared Function hasNoWhiteSpace(ByVal source As String) As Boolean
    Dim regexSingle As New Regex("^\S+$")
    Return regexSingle.IsMatch(source)
End Function
End Class
