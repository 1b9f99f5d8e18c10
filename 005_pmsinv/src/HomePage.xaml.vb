Class HomePage

    ' The dialogs that no page opens are opened from here.
    Private Sub lnkCurrency_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim frm As New frmCurrency
        frm.UserID = My.Settings.UserID
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Sub lnkViewDeliveries_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim frm As New frmViewDeliveries
        frm.UserID = My.Settings.UserID
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Sub lnkViewShipments_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim frm As New frmViewShipments
        frm.UserID = My.Settings.UserID
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    ' The credit notes are posted through the debit notes' journal page, opened for them.
    Private Sub lnkCreditNotesJournal_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim pg As New acc_purchase_journal_dr_page
        pg.intEntity = 1
        pg.Ledger = "cn"
        pg.Title = "Sales Journal - Credit Notes"
        NavigationService.Navigate(pg)
    End Sub

End Class
