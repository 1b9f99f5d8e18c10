' Formats a bound value for display with a composite format string passed as the converter
' parameter. Edited values are converted back to the binding's target type through that type's
' TypeConverter.
Imports System
Imports System.Text
Imports System.Windows
Imports System.Windows.Data

Namespace converter
Public Class FormattingConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If Not (parameter = Nothing) Then
            Dim strParam As String = parameter.ToString()
            If Not String.IsNullOrEmpty(strParam) Then
                ' The parameter is a composite format string such as "{0:N2}". With a value of
                ' 1234.5 and an en-US culture, this gives "1,234.50". Without a usable parameter,
                ' the value's ToString is returned, or an empty string for Nothing.
                Return String.Format(culture, strParam, New Object() {value})
            End If
        End If
        Return If(value Is Nothing, String.Empty, value.ToString())
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Dim returnValue As Object
        Dim converter As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(targetType)
        returnValue = Nothing
        ' Returns Nothing when the target type's converter cannot read the source value's type,
        ' instead of raising an error.
        If converter.CanConvertFrom(value.GetType) Then
            returnValue = converter.ConvertFrom(Nothing, culture, value)
        End If
        Return returnValue
    End Function
End Class
End Namespace
