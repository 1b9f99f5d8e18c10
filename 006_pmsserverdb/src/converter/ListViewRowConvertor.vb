' Chooses a row background for a ListViewItem from its position in its ListView. Even indexes get
' AliceBlue and odd indexes get White. The binding is one-way only, since ConvertBack throws
' NotSupportedException.
Namespace converter
Public Class ListViewRowConvertor
    Implements System.Windows.Data.IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' value must be the ListViewItem container itself; DirectCast throws for anything else.
        Dim li = DirectCast(value, System.Windows.Controls.ListViewItem)
        Dim lv = DirectCast(System.Windows.Controls.ItemsControl.ItemsControlFromItemContainer(li), System.Windows.Controls.ListView)
        ' IndexFromContainer gives the row's position, so index 0 is AliceBlue, index 1 White and
        ' index 2 AliceBlue again.
        Dim index As Integer = lv.ItemContainerGenerator.IndexFromContainer(li)
        If index Mod 2 = 0 Then
            Return System.Windows.Media.Brushes.AliceBlue
        Else
            Return System.Windows.Media.Brushes.White
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class

End Namespace
