' WPF converter that gives ListView rows alternating backgrounds. It is bound to a row's
' ListViewItem container and finds the owning ListView. It then asks that ListView's generator for
' the row's position and returns AliceBlue for even rows and White for odd ones.
Imports System.Windows.Data
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Globalization
Imports System.Windows

Namespace converter
Public Class ListViewRowConvertor
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, _
                       ByVal targetType As Type, _
                       ByVal parameter As Object, _
                       ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' The bound value must be the row container itself, because the index is looked up by
        ' container and the implicit cast fails for a plain data item.
        Dim item As ListViewItem = value
        Dim listView As ListView = ItemsControl.ItemsControlFromItemContainer(item)
        Dim index As Integer = listView.ItemContainerGenerator.IndexFromContainer(item)

        ' For example, the first row has index 0 and gets AliceBlue, while the second row has
        ' index 1 and gets White.
        If index Mod 2 = 0 Then
            Return Brushes.AliceBlue
        Else
            Return Brushes.White

        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, _
                                ByVal targetType As Type, _
                                ByVal parameter As Object, _
                                ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
End Namespace
