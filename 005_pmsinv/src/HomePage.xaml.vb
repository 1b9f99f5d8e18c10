Class HomePage

    ' The dialogs that no page opens are opened from here.
    Private Sub lnkCurrency_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim frm As New frmCurrency
        frm.UserID = My.Settings.UserID
        frm.ShowDialog()
    End Sub

    Private Sub lnkViewDeliveries_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim frm As New frmViewDeliveries
        frm.UserID = My.Settings.UserID
        frm.ShowDialog()
    End Sub

    Private Sub lnkViewShipments_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim frm As New frmViewShipments
        frm.UserID = My.Settings.UserID
        frm.ShowDialog()
    End Sub

End Class
