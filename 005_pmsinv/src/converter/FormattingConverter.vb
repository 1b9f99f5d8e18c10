' WPF binding converter that formats the bound value with a composite format string passed as the
' converter parameter and uses the binding culture. With no usable parameter it falls back to
' plain ToString. Edited text goes back through the TypeConverter registered for the target type.
Imports System
Imports System.Windows.Data
Imports System.ComponentModel
Imports System.Globalization
Namespace converter
    Public Class FormattingConverter
        Implements IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
            If Not parameter = Nothing Then
                Dim strParam As String = parameter.ToString()
                If Not String.IsNullOrEmpty(strParam) Then
                    ' For example, parameter "{0:N2}" with value 1234.5 gives "1,234.50" under
                    ' en-US; the pattern needs a {0} placeholder for the value to appear.
                    Return String.Format(culture, strParam, value)
                End If
            End If

            Return If(value Is Nothing, String.Empty, value.ToString())
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Dim result As Object
            Dim converter As TypeConverter = TypeDescriptor.GetConverter(targetType)
            result = Nothing
            ' Otherwise Nothing goes back to the source. ConvertFrom here uses the binding
            ' culture.
            If converter.CanConvertFrom(value.GetType()) Then
                result = converter.ConvertFrom(Nothing, culture, value)
            End If

            Return result
        End Function
    End Class
End Namespace
