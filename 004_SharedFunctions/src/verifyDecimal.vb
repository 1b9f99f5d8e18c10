' Validates non-negative decimal text with at most four decimal places, with a variant that allows
' one leading minus.
Imports System.Text.RegularExpressions
Public Class verifyDecimal
Public Shared Function valid(ByVal source As String) As Boolean
    If source = "" Then
        Return False
    End If
    ' Pure digit strings such as "42" pass here, because the pattern below needs a dot; that
    ' pattern also accepts ".5", "5." and ".".
    If isInt(source) = True Then
        Return True
    End If
    Dim regexSingle As Regex
    regexSingle = New Regex("^\d{0,}\.\d{0,4}$")
    If regexSingle.IsMatch(source) = True Then
        Return True
    End If
    Return False
End Function
''' <summary>
''' True when every character is 0 to 9, so an empty string also returns true.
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
''' <summary>
''' Removes whitespace and drops one leading minus before applying the same pattern, which needs a
''' dot here: "-5.0" passes and "-5" fails.
''' </summary>
Public Shared Function validNegative(ByVal source As String) As Boolean
    source = StripWhiteSpace.stripped(source)
    Dim sourceLen As Integer = source.Length
    If sourceLen > 0 AndAlso source.Substring(0, 1) = "-" Then
        source = source.Substring(1, sourceLen - 1)

    End If
    Dim regexSingle As Regex
    regexSingle = New Regex("^\d{0,}\.\d{0,4}$")
    If regexSingle.IsMatch(source) = True Then
        Return True
    End If
    Return False
End Function
End Class
