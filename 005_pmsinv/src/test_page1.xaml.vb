Imports System.Data.SqlClient

Class test_page1
    ''' <summary>
    ''' lf, lp and pc hold the paging state for printDoc_PrintPage; printGrid resets lp and pc
    ''' before each print run.
    ''' </summary>
    Private lf As Integer       'last line from datagrid (row index has been printed)
    Private lp As Integer       'last page printed
    Private pc As Integer       'current page

    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        printGrid()
        e.Handled = True
    End Sub
#Region "Print Grid"
    Private Sub printGrid()
        Dim printDoc As New Drawing.Printing.PrintDocument

        printDoc.DefaultPageSettings.Landscape = False
        printDoc.DocumentName = Me.Title
        ' Print raises PrintPage once for each page, so the handler has to be attached before
        ' Print is called.
        AddHandler printDoc.PrintPage, AddressOf printDoc_PrintPage      'press through to printdocument

        Dim printDlg As New Windows.Forms.PrintDialog
        printDlg.Document = printDoc
        ' A Windows Forms print dialog shown from the WPF page; only OK starts printing, and any
        ' other result disposes the document.
        Dim printAction As Windows.Forms.DialogResult = printDlg.ShowDialog()
        If printAction = Windows.Forms.DialogResult.OK Then
            ' Resetting here starts each run from page one, even if an earlier run stopped
            ' partway.
            lp = 0      'sets to start printing from first page
            pc = 0
            printDoc.Print()
        Else
            printDoc.Dispose()
        End If
    End Sub
    Private Sub printDoc_PrintPage(sender As Object, e As Drawing.Printing.PrintPageEventArgs)
        Try
        Catch ex As Exception
            ' Errors while drawing a page are logged with the page title instead of being thrown
            ' to the print loop.
            Dim sMsgB As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(sMsgB, ex.Message, True)
        End Try
    End Sub
#End Region
    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Marking the event handled stops the routed SelectionChanged event from bubbling up to
        ' parent elements.
        e.Handled = True
    End Sub

End Class
