' Keeps only the digits of source by joining every \d* match, so "a1b-23" gives "123".
Imports System.Text.RegularExpressions
Public Class StripNonDigits
Public Shared Function stripped(ByVal source As String) As String
    Dim stripString As String = ""
    Dim regexSingle As New Regex("\d*")
    For Each m As Match In regexSingle.Matches(source)
        stripString += m.ToString
    Next
    Return stripString
End Function
End Class
