' WPF binding converter for money amounts. When any non-empty parameter is given, it shows the
' configured currency symbol followed by the number with two decimals and group separators. On the
' way back it strips that symbol and the separators before converting the text to the target type.
' Without a parameter, both directions fall back to plain ToString and a direct TypeConverter
' conversion.
Imports System
Imports System.Windows.Data
Imports System.ComponentModel
Imports System.Globalization
Namespace converter
    Public Class FormattingConverterBaseCurrency
        Implements IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
            If Not parameter = Nothing Then
                Dim strParam As String = parameter.ToString()
                If Not String.IsNullOrEmpty(strParam) Then
                    ' Only the parameter's presence matters, not its text. CDec throws for values
                    ' it cannot turn into a decimal.
                    Return My.Settings.CurrencySymbol & "" & CDec(value).ToString("N2")
                End If
            End If

            Return If(value Is Nothing, String.Empty, value.ToString())
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Dim result As Object
            Dim converter As TypeConverter = TypeDescriptor.GetConverter(targetType)
            result = Nothing
            Dim strValue As String = TryCast(value, String)
            If strValue IsNot Nothing AndAlso parameter IsNot Nothing AndAlso Not String.IsNullOrEmpty(parameter.ToString()) Then
                strValue = strValue.Trim()
                Dim symbol As String = My.Settings.CurrencySymbol
                If Not String.IsNullOrEmpty(symbol) AndAlso strValue.StartsWith(symbol) Then
                    strValue = strValue.Substring(symbol.Length)
                End If
                ' For example, "$1,234.50" with symbol "$" under en-US becomes "1234.50", which
                ' the decimal converter can parse.
                value = strValue.Replace(CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator, "")
            End If
            If converter.CanConvertFrom(value.GetType()) Then
                result = converter.ConvertFrom(value)
            End If

            Return result
        End Function
    End Class
End Namespace
