Imports System.Text.RegularExpressions
Public Class verifyTime
''' <summary>
''' Accepts a time typed as four digits "hhmm" on the 24 hour clock, "0000" to "2359", the form
''' cmbDate.InPutValues splits into hours and minutes.
''' </summary>
Public Shared Function is24HrFormat(ByVal source As String) As Boolean
    Dim regexTime As New Regex("^([01]\d|2[0-3])[0-5]\d$")
    Return regexTime.IsMatch(source)
End Function
End Class
