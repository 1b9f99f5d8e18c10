' Removes all whitespace by joining every \S* match, so " a b c " gives "abc".
Imports System.Text.RegularExpressions
Public Class StripWhiteSpace
Public Shared Function stripped(ByVal source As String) As String
    Dim stripString As String = ""
    Dim regexSingle As New Regex("\S*")
    For Each m As Match In regexSingle.Matches(source)
        stripString += m.ToString
    Next
    Return stripString
End Function
End Class
