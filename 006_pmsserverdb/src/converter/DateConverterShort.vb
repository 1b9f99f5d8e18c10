' Shows a bound date as its short date string and parses edited text back into a DateTime. When
' the text cannot be parsed, it hands the text back unchanged.
Imports System
Imports System.Text
Imports System.Windows
Imports System.Windows.Data

Namespace converter
Public Class DateConverterShort
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' ToShortDateString uses the current thread culture, not the culture argument.
        Return CDate(value).ToShortDateString()
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Dim returnDate As DateTime
        Dim strDate As String = value.ToString()
        ' TryParse also uses the current culture, so a string produced by Convert reads back as
        ' the same date.
        If (DateTime.TryParse(strDate, returnDate)) Then
            Return returnDate
        End If
        Return value
    End Function
End Class
End Namespace
