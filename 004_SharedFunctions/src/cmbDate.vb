''' <summary>
''' Builds a DateTime from the date part of finddate and a time written as digits, with seconds
''' always zero. An empty time shows an error box but still returns midnight.
''' </summary>
Public Class cmbDate
Public Shared Function InPutValues(ByVal finddate As Date, ByVal hhmm As String) As Date
    If hhmm = "" Then
        MsgBox("Error - time must be specified.", MsgBoxStyle.Critical)
    End If
    Dim year1 As Integer
    Dim month1 As Integer
    Dim day1 As Integer
    Dim hour1 As Integer
    Dim min1 As Integer

    ' Length 4 is read as hhmm and 3 as hmm, so "930" gives 9:30; any other length leaves hour and
    ' minute at 0.
    Select Case hhmm.Length
        Case 4
            hour1 = hhmm.Substring(0, 2)
            min1 = hhmm.Substring(2, 2)
        Case 3
            hour1 = hhmm.Substring(0, 1)
            min1 = hhmm.Substring(1, 2)
    End Select

    year1 = finddate.Year
    month1 = finddate.Month
    day1 = finddate.Day

    Return New DateTime(year1, month1, day1, hour1, min1, 0)
End Function
End Class
