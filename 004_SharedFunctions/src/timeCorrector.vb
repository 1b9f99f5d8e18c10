''' <summary>
''' Pads hour and minute strings into four-digit hhmm text: "7","5" gives "0705" and "","30" gives
''' "0030". Other combinations, such as two and two digits, are joined as given.
''' </summary>
Public Class timeCorrector
Public Shared Function hhmmComponent(ByVal hhInt As String, ByVal mmInt As String) As String
    Dim hh As String = hhInt
    Dim mm As String = mmInt
    Dim timeString As String
    If hh.Length = 1 And mm.Length = 1 Then
        timeString = "0" & hh & "0" & mm
    ElseIf hh.Length = 1 And mm.Length = 0 Then
        timeString = "0" & hh & "00"
    ElseIf hh.Length = 1 And mm.Length = 2 Then
        timeString = "0" & hh & mm
    ElseIf hh.Length = 2 And mm.Length = 0 Then
        timeString = hh & "00"
    ElseIf hh.Length = 2 And mm.Length = 1 Then
        timeString = hh & "0" & mm
    ElseIf hh.Length = 0 And mm.Length = 1 Then
        timeString = "000" & mm
    ElseIf hh.Length = 0 And mm.Length = 2 Then
        timeString = "00" & mm
    Else
        timeString = hh & mm
    End If
    ' An all-zero result is replaced with "1000".
    If timeString = "0000" Then
        timeString = "1000"
    End If
    Return timeString
End Function
End Class
