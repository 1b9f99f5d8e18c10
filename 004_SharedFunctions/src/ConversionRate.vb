' Accepts only digits, a dot, then digits, such as "1.25"; whole numbers like "2", or ".5", fail.
Imports System.text.RegularExpressions
Public Class ConversionRate
Public Shared Function valid(ByVal source As String) As Boolean
    Dim returnVal As Boolean = False
    Dim regexSingle As New Regex("^\d{1,}\.\d{1,}$")
    If regexSingle.IsMatch(source) = True Then
        returnVal = True
    End If
    Return returnVal
End Function
End Class
