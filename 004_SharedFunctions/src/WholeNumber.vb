Imports System.Text.RegularExpressions
Public Class WholeNumber
''' <summary>
''' Accepts digits only with a value above nought, such as "1" or "25" (callers that allow "0" test
''' for it first). An empty string, a sign, a space or a decimal point fails.
''' </summary>
Public Shared Function valid(ByVal source As String) As Boolean
    If source = "" Then
        Return False
    End If
    Dim regexWhole As New Regex("^\d+$")
    If regexWhole.IsMatch(source) = False Then
        Return False
    End If
    Return CDec(source) > 0
End Function
End Class
