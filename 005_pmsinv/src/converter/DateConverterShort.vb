' WPF binding converter that shows a value as a short date string and parses edited text back into
' a DateTime.
Imports System
Imports System.Windows.Data
Imports System.Globalization
Namespace converter
    Public Class DateConverterShort
        Implements IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert

            Return CDate(value).ToShortDateString()
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Dim strValue As String = value.ToString()
            Dim resultDateTime As DateTime

            ' TryParse reads the text with the current culture, not the binding's culture
            ' argument, and unparseable text goes back unchanged rather than as Nothing.
            If DateTime.TryParse(strValue, resultDateTime) Then
                Return resultDateTime
            End If

            Return value
        End Function
    End Class
End Namespace
