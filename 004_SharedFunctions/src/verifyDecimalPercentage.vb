' Accepts percentage text from 0 to 100 with at most four decimal places.
Imports System.Text.RegularExpressions
Public Class verifyDecimalPercentage
Public Shared Function valid(ByVal source As String) As Boolean
    If source = "" Then
        Return False
    End If
    Dim regexSingle As Regex
    Dim returnVal As Boolean = False
    ' Whole numbers get ".00" appended so they pass the dot pattern: "100" passes, while "100.5"
    ' fails the range check.
    If isInt(source) = True Then
        source = source & ".00"
    End If
    regexSingle = New Regex("^\d{0,}\.\d{0,4}$")
    ' A lone dot matches the pattern but is refused by the second test.
    If regexSingle.IsMatch(source) = True AndAlso source <> "." Then
        returnVal = True
    End If
    If returnVal = True Then
        If CDec(source) < 0.0 Or CDec(source) > 100.0 Then
            Return False
        End If
    End If
    Return returnVal
End Function
''' <summary>
''' The same per-character digit check as verifyDecimal.isInt; empty text returns true.
''' </summary>
Public Shared Function isInt(ByVal source As String) As Boolean
    Dim newChar As String
    Dim I As Integer
    For I = 0 To source.Length - 1
        newChar = source.Substring(I, 1)
        Dim integerRegex As New Regex("[0123456789]")
        If integerRegex.Match(newChar).Success = False Then
            Return False
        End If
    Next
    Return True
End Function
End Class
