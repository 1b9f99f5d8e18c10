' A page with tabs that pulls supplier payments, received invoices or sent documents from a
' remoting server for one day or one month and shows them in a read-only WinForms grid. The load
' path starts at loadPage, which any of three user events can trigger: a change of date, of the
' month box or of tab. loadPage works out the date range, binds the server result to dgv1 and then
' calls readDataset to write the caption totals. Printing steps through the grid across pages
' using the shared row index lp and page counter pc, which printGrid resets before each print.
' Sent documents are opened only after documentFullPath keeps the file name inside its stored
' folder.
Imports System.IO
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports System.Drawing
Imports System.Security
Imports System.Web

Imports System.Windows.Forms
Imports rem_gen

Partial Public Class acc_pl_main_page
    ''' <summary>
    ''' Session string set by the caller through UserS and passed unchanged, with
    ''' My.Settings.UserID, to every server call in loadPage; it stays Nothing if the property is
    ''' never set.
    ''' </summary>
    Private m_UserS As String
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            Me.m_UserS = value
        End Set
    End Property

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString() + "://" + _
                      My.Settings.ConnectServer.ToString() + ":" + _
                      My.Settings.ConnectPort.ToString() + _
                      ("/SrvMgr")

    ''' <summary>
    ''' Load gate: while it is 0, loadPage and the date, month-box and tab handlers return at once,
    ''' so events raised while the page initialises fetch nothing; Page_Loaded sets it to 1.
    ''' </summary>
    Private lf As Integer
    ''' <summary>
    ''' Index of the next grid row to print; it persists between PrintPage calls so each page
    ''' continues where the last one stopped.
    ''' </summary>
    Private lp As Integer
    ''' <summary>
    ''' Count of pages printed so far, used for the page number in each footer.
    ''' </summary>
    Private pc As Integer
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            statBarSettings()
            gridStyle()
            ' The gate must open before loadPage, which otherwise exits after only setting the
            ' caption to "Status".
            lf = 1
            Dim I As TabItem = TabControl1.SelectedItem
            ' Tabs are told apart by their Name, which loadPage matches against fixed strings.
            loadPage(I.Name.ToString)

        Catch er As Exception
            Dim ms As String
            ms = Me.Title + " , Error  - unable to load "
            ErrorMsgWrite.WriteMsg(ms, er.Message, True) 'write to file 
        End Try

    End Sub

    Private Sub statBarSettings()
        Try
        Catch er As Exception
            Dim ms As String
            ms = Me.Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(ms, er.Message, True) 'write to file 

        End Try
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim th As New frmAdmin
        ' The admin dialog is shown modally; an OK result takes no further action here, and the
        ' form is disposed afterwards in either case.
        Dim dlgResult = th.ShowDialog

        If dlgResult = DialogResult.OK Then


        End If
        th.Dispose()
    End Sub


    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Returns to the previous page when there is navigation history, otherwise goes to
            ' HomePage.xaml; btnOK_Click uses the same logic.
            If NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else

                'load home menu
                Dim nav As NavigationService
                nav = NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub


    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmHelp As New frmHelpDLG

        frmHelp.Show()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmAboutDLG As New frmAbout

        frmAboutDLG.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    Private Sub getHelpFile()
        Try

            Dim nav As NavigationService
            nav = NavigationService.GetNavigationService(Me)
            ' New Uri with a single string needs an absolute URI, so a relative or malformed
            ' manualURL setting throws here and is logged by the Catch; the final True argument
            ' asks WPF to sandbox the external content.
            nav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch er As Exception
            Dim ms As String = Me.Title
            ms = ms + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(ms, er.Message, True) 'write to file                                        
        End Try
    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            If NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else

                'load home menu
                Dim nav As NavigationService
                nav = NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch er As Exception
            Dim ms As String
            ms = Me.Title + " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(ms, er.Message, True) 'write to file 

        End Try
    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim xlPrint As New pmsPrintFunctions.ExcelPrintData

        ' Passes the grid's current binding source, whatever object loadPage bound, to the Excel
        ' export.
        xlPrint.CopyToExcel(dgv1.DataSource, "")

    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        printGrid()
    End Sub


    Private Sub printGrid()

        Dim doc As New Drawing.Printing.PrintDocument
        ' Pages print in landscape, so the usable width for the evenly split columns is the long
        ' side of the paper.
        doc.DefaultPageSettings.Landscape = True
        doc.DocumentName = Me.Title

        ' PrintPage is raised once per page until the handler sets HasMorePages to False.
        AddHandler doc.PrintPage, AddressOf printDoc_PrintPage

        Dim print As New Windows.Forms.PrintDialog
        print.Document = doc
        Dim printresult = print.ShowDialog()

        ' lp and pc are reset only after the user confirms, so every print starts at row 0 and
        ' page 1 even after an earlier print moved them.
        If printresult = Windows.Forms.DialogResult.OK Then
            'print this doc
            lp = 0
            pc = 0
            doc.Print()
        Else

        End If

    End Sub

    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Fonts are created on every page and disposed in the Finally block, including when
        ' drawing fails.
        Dim titleFont As New Font("Times New Roman", 14, FontStyle.Bold)
        Dim subtitleFont As New Font("Arial", 10)
        Dim rowFont As New Font("Arial", 7)
        Try

            Dim counter As Integer
            Dim ColPerPage As Integer
            Dim ColCount As Integer
            Dim i As Integer
            Dim rowsParPage As Single
            Dim yPos As Single = 0
            Dim rowHeight As Single
            Dim rowSubtitleHeight As Single

            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top

            ' Calculate the number of rows per page.
            rowHeight = rowFont.GetHeight(e.Graphics)
            ' The header block moves down by these two font heights: the account name, title plus
            ' tab header, caption text and a rule each take one or two steps before the column
            ' headers.
            rowSubtitleHeight = subtitleFont.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, titleFont, Brushes.Black, leftMargin, topMargin)
            topMargin += rowSubtitleHeight
            topMargin += rowSubtitleHeight

            Dim xt As TabItem
            xt = TabControl1.SelectedItem
            e.Graphics.DrawString(Me.Title + " - " + xt.Header.ToString, subtitleFont, Brushes.Black, leftMargin, topMargin)
            topMargin += rowSubtitleHeight
            topMargin += rowHeight
            e.Graphics.DrawString(txtCaptionText.Text, rowFont, Brushes.Black, leftMargin, topMargin)
            topMargin += rowSubtitleHeight
            ' Drawing.Point takes integers, so the Single topMargin is converted here; the rule
            ' spans the full margin width under the caption.
            Dim pt1 As New Point(e.MarginBounds.Left, topMargin)
            Dim pt2 As New Point(e.MarginBounds.Right, topMargin)
            e.Graphics.DrawLine(Pens.Black, pt1, pt2)
            topMargin += rowHeight


            'work out number of columns visable
            For counter = 0 To dgv1.Columns.Count - 1
                ' Only columns that are visible are counted, so the hidden ID columns set in
                ' loadPage and readDataset take no page width.
                If dgv1.Columns(counter).Visible Then
                    ColCount += 1
                End If
            Next

            ColPerPage = e.MarginBounds.Right - e.MarginBounds.Left
            ' ColPerPage is an Integer, so the quotient is rounded: 900 units over 7 visible
            ' columns gives 128.57, stored as 129.
            ColPerPage = ColPerPage / ColCount 'adjust column width based on number of columns
            Dim format As New StringFormat()
            ' One StringFormat serves both headers and cells; its Trimming is changed per cell in
            ' the row loop below.
            format.Trimming = StringTrimming.EllipsisCharacter

            'Draw the column header.
            For counter = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(counter).Visible Then 'print only visible col
                    Dim rectHdr As New RectangleF(leftMargin, topMargin, ColPerPage, rowHeight)
                    e.Graphics.DrawString(dgv1.Columns(counter).HeaderText.ToString(), rowFont, Brushes.Black, rectHdr, format)
                    leftMargin += ColPerPage
                End If
            Next
            topMargin += rowSubtitleHeight
            leftMargin = e.MarginBounds.Left


            ' Each printed row advances topMargin by two row heights, so the space left above a
            ' 25-unit footer band is divided by 2 × rowHeight: 500 units with rowHeight 10 gives
            ' 25 rows.
            rowsParPage = CInt((e.MarginBounds.Bottom - 25 - topMargin) / (rowHeight + rowHeight))

            'Print rows.
            i = 0
            While i < rowsParPage

                ' Stops early once every grid row has printed, leaving the rest of the last page
                ' empty.
                If lp = dgv1.Rows.Count Then
                    Exit While
                End If
                'print for every column
                For counter = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns(counter).Visible Then 'print only visible col
                        Dim rectBody As New RectangleF(leftMargin, topMargin, ColPerPage, rowHeight)
                        ' Every column except the grid's last one by index is cut with an
                        ' ellipsis; the last one is drawn untrimmed.
                        If counter < dgv1.Columns.Count - 1 Then
                            format.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            format.Trimming = StringTrimming.None
                        End If

                        ' Date cells with text are parsed back from their formatted text and
                        ' printed as short dates; empty date cells and all other types print their
                        ' formatted value as shown on screen.
                        If dgv1.Rows(lp).Cells(counter).ValueType.ToString = "System.DateTime" AndAlso dgv1.Rows(lp).Cells(counter).FormattedValue.ToString <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgv1.Rows(lp).Cells(counter).FormattedValue.ToString).ToShortDateString, rowFont, Brushes.Black, rectBody, format)

                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(counter).FormattedValue.ToString, rowFont, Brushes.Black, rectBody, format)

                        End If

                        leftMargin += rectBody.Width

                    End If
                Next
                ' Two row heights per row leave a blank line between printed rows, matching the
                ' divisor used for rowsParPage.
                topMargin += rowHeight
                topMargin += rowHeight
                leftMargin = e.MarginBounds.Left
                i += 1
                lp += 1
            End While

            ' Asks for another page while unprinted rows remain; lp keeps its value, so the next
            ' PrintPage call starts at that row.
            If (lp < dgv1.Rows.Count) Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' The footer rule sits 15 units above the bottom margin, inside the 25-unit band
            ' reserved in the rows-per-page calculation.
            Dim pt4 As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim pt5 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, pt4, pt5)

            ' pc is incremented before it is drawn, so the first page shows "Page: 1".
            pc += 1

            e.Graphics.DrawString("Page: " + pc.ToString, rowFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " + Now + "  Printed by: " + My.Settings.UserName, rowFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            format.Dispose()

        Catch er As Exception

            Dim ms As String
            ms = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(ms, er.Message, True) 'write to file 

        Finally
            titleFont.Dispose()
            subtitleFont.Dispose()
            rowFont.Dispose()
        End Try
    End Sub

    Private Sub gridStyle()
        With dgv1
            ' Gives dgv1 its fixed look and behaviour: read-only, full-row selection, no user adds
            ' or deletes, fill-width columns and alternating row colours. AutoGenerateColumns is
            ' needed because loadPage clears the columns and rebinds each time.
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            'disable add and delete
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both 'both scrollbar
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window 'form clolor          
            .BorderStyle = BorderStyle.None 'no  border            
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            'row headers
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue

            'col headers
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

        End With
    End Sub


    Private Sub wfdateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wfdateTimePicker.ValueChanged
        ' Fires for any change to the picker value, including those made by btnPrevious and
        ' btnNext, and reloads the current tab.
        If lf = 0 Then Exit Sub
        Dim I As TabItem = TabControl1.SelectedItem
        loadPage(I.Name.ToString)

    End Sub
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Moves the picker back one day, and its ValueChanged handler then reloads. In month mode
        ' a step inside the same month reloads the same month's data.
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(-1)
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(+1)

    End Sub

    Private Sub ChkMonth_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' A click on the month box reloads with the new range; e.Handled stops the routed click
        ' from going further up the tree.
        If lf = 0 Then Exit Sub
        Dim I As TabItem = TabControl1.SelectedItem
        loadPage(I.Name.ToString)
        e.Handled = True
    End Sub

    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The tab name chosen here is passed to loadPage; the gate keeps selection changes during
        ' initialisation from loading data.
        If lf = 0 Then Exit Sub
        Dim I As TabItem = TabControl1.SelectedItem
        loadPage(I.Name.ToString)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Fetches data for the named tab over the chosen date range, binds it to dgv1 and hands off to
    ''' readDataset for totals. Any failure, including a hidden column name missing from the result,
    ''' is logged, and the cursor is reset in Finally.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        txtCaptionText.Text = "Status"
        If lf = 0 Then Exit Sub
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try

        Dim i As Integer
        Dim d1, d2 As Date
        Dim yr, mt, st As Integer
        Dim daysInMon As Integer
        '** in mony full month period
        If ChkMonth.IsChecked = False Then 'accounts all data
            ' Single-day mode: the range runs from 00:00:00 to 23:59:59 of the picker's date,
            ' whatever time the picker holds.
            d1 = wfdateTimePicker.Value
            d1 = New Date(d1.Year, d1.Month, d1.Day, 0, 0, 0)
            d2 = wfdateTimePicker.Value
            d2 = New Date(d2.Year, d2.Month, d2.Day, 23, 59, 59) 'end of day
        Else
            ' Month mode: the range covers the whole month of the picker's date. For a 30-day
            ' month, d1 is day 1 at 00:00:00 and d2 is day 30 at 23:59:59.
            yr = wfdateTimePicker.Value.Year
            mt = wfdateTimePicker.Value.Month
            daysInMon = Date.DaysInMonth(yr, mt)
            d1 = New Date(yr, mt, 1, 0, 0, 0)
            d2 = New Date(yr, mt, daysInMon, 23, 59, 59) 'end of day
        End If

        dgv1.Columns.Clear()
        ' The open-document button and its separator show only on the documents tab, which turns
        ' them back on below.
        btnPDFOpen.Visibility = System.Windows.Visibility.Hidden
        sep2.Visibility = System.Windows.Visibility.Hidden

        If tabName = "TabPageSupplierPayments" Then
            ' Each load gets a new remoting proxy at locationURI; this call takes the first table
            ' of the returned DataSet, while the other two tabs bind the returned object directly.
            Dim srv As rem_gen.Iaccounts_rpt = Activator.GetObject(GetType(rem_gen.Iaccounts_rpt), locationURI)
            Dim oTransData As New rem_gen.glExtTransactionsdata
            oTransData.fromDate = d1
            oTransData.tillDate = d2
            oTransData.strEntity = "pl"
            ' Only this tab sets strEntity, here to "pl"; the other requests carry just the date
            ' range, plus intEntity2 on the documents tab.
            dgv1.DataSource = srv.cjTransLoad(oTransData, My.Settings.UserID, Me.m_UserS).Tables(0)
            dgv1.Columns("ConversionRate").Visible = False
            dgv1.Columns("AccountID").Visible = False
        ElseIf tabName = "TabPageInvoicesReceived" Then
            ' Invoice rows also carry ConversionRate, Posted, JournalNo and TransactionID, which
            ' readDataset hides after binding.
            Dim srv As rem_gen.Ipj = Activator.GetObject(GetType(rem_gen.Ipj), locationURI)
            Dim oTransData As New rem_gen.glExtTransactionsdata
            oTransData.fromDate = d1
            oTransData.tillDate = d2
            dgv1.DataSource = srv.InvoiceTrns(oTransData, My.Settings.UserID, Me.m_UserS)
            dgv1.Columns("AccountID").Visible = False

            'load docs sent
        ElseIf tabName = "TabPageDocuments" Then
            btnPDFOpen.Visibility = System.Windows.Visibility.Visible
            sep2.Visibility = System.Windows.Visibility.Visible
            ' The documents result must include FilePath and DocumentName columns, which
            ' btnPDFOpen_Click reads from the selected row.
            Dim SrvBse As rem_gen.IBse = Activator.GetObject(GetType(rem_gen.IBse), locationURI)
            Dim oTransData As New rem_gen.glExtTransactionsdata
            oTransData.fromDate = d1
            oTransData.tillDate = d2
            oTransData.intEntity2 = 6
            dgv1.DataSource = SrvBse.loadDocsSent(oTransData, My.Settings.UserID, Me.m_UserS)
            dgv1.Columns("Date").Visible = False

        End If

        'format datetime
        For i = 0 To dgv1.Columns.Count - 1
            ' Date columns use the "d" short-date format on screen; printing applies its own
            ' short-date conversion.
            If dgv1.Columns(i).ValueType.ToString = "System.DateTime" Then
                dgv1.Columns(i).DefaultCellStyle.Format = "d"
            End If
        Next
        ' Runs after binding so the row count and totals in the caption come from the rows just
        ' loaded.
        readDataset()
        Catch er As Exception
            Dim ms As String
            ms = Me.Title + " , Error  - unable to load "
            ErrorMsgWrite.WriteMsg(ms, er.Message, True) 'write to file 
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub readDataset()
        Dim selTab As TabItem = TabControl1.SelectedItem

        Try
            Dim i As Integer
            If ChkMonth.IsChecked = False Then
                ' The caption starts with the long date, or the month name and year in month mode,
                ' followed by the row count; readDataset then adds the tab's totals.
                txtCaptionText.Text = wfdateTimePicker.Value.ToLongDateString + "   Transactions: " + dgv1.Rows.Count.ToString
            Else
                txtCaptionText.Text = SharedFunctions.glPeriods.returnMonthName(wfdateTimePicker.Value.Month) + " " + wfdateTimePicker.Value.Year.ToString + "   Transactions: " + dgv1.Rows.Count.ToString

            End If
            If selTab.Name = "TabPageSupplierPayments" Then
                ' Payments total: each Dr amount is subtracted and each Cr amount added, when the
                ' cell value compares greater than "0", so a row with Dr 100 and Cr 0 moves the
                ' total by -100.
                Dim tDr As Decimal = Nothing
                For i = 0 To dgv1.Rows.Count - 1
                    If dgv1.Rows(i).Cells("Dr").Value > "0" Then
                        tDr = tDr - CDec(dgv1.Rows(i).Cells("Dr").Value)
                    End If
                    If dgv1.Rows(i).Cells("Cr").Value > "0" Then
                        tDr = tDr + CDec(dgv1.Rows(i).Cells("Cr").Value)
                    End If

                    ' Zero amounts are blanked only after they have been summed, so the totals are
                    ' unaffected and the grid shows empty cells instead of 0.0000.
                    If dgv1.Rows(i).Cells("Dr").Value = "0.0000" Then
                        dgv1.Rows(i).Cells("Dr").Value = ""

                    End If
                    If dgv1.Rows(i).Cells("Cr").Value = "0.0000" Then
                        dgv1.Rows(i).Cells("Cr").Value = ""

                    End If


                Next

                txtCaptionText.Text = txtCaptionText.Text + "   Total Payments: " + My.Settings.CurrencySymbol + " " + tDr.ToString("N2")

            ElseIf selTab.Name = "TabPageInvoicesReceived" Then
                dgv1.Columns("ConversionRate").Visible = False
                dgv1.Columns("Posted").Visible = False
                dgv1.Columns("JournalNo").Visible = False
                dgv1.Columns("TransactionID").Visible = False

                Dim nett, tax, ship As Decimal
                ' Net, Tax and Shipping are summed from the unrounded values before each cell is
                ' rounded to 2 places, so the caption totals can differ from the sum of the shown
                ' cells.
                For i = 0 To dgv1.Rows.Count - 1
                    nett = nett + dgv1.Rows(i).Cells("Net").Value
                    tax = tax + dgv1.Rows(i).Cells("Tax").Value
                    ship = ship + dgv1.Rows(i).Cells("Shipping").Value

                    ' Decimal.Round with no mode rounds halves to even: two Net values of 10.005
                    ' each display as 10.00, while the caption total reads 20.01.
                    dgv1.Rows(i).Cells("Tax").Value = Decimal.Round(dgv1.Rows(i).Cells("Tax").Value, 2)
                    dgv1.Rows(i).Cells("Net").Value = Decimal.Round(dgv1.Rows(i).Cells("Net").Value, 2)
                    dgv1.Rows(i).Cells("Shipping").Value = Decimal.Round(dgv1.Rows(i).Cells("Shipping").Value, 2)
                    dgv1.Rows(i).Cells("Gross").Value = Decimal.Round(dgv1.Rows(i).Cells("Gross").Value, 2)
                    dgv1.Rows(i).Cells("Remaining").Value = Decimal.Round(dgv1.Rows(i).Cells("Remaining").Value, 2)
                Next
                ' The total in the caption is Net + Tax + Shipping from the running sums; the
                ' Gross column is not added up.
                txtCaptionText.Text = txtCaptionText.Text + "   Net: " + My.Settings.CurrencySymbol + " " + nett.ToString("N2") + _
                                                            "   Shipping: " + My.Settings.CurrencySymbol + " " + ship.ToString("N2") + _
                                                          "   Tax: " + My.Settings.CurrencySymbol + " " + tax.ToString("N2") + _
                                                          "   Total: " + My.Settings.CurrencySymbol + " " + (nett + tax + ship).ToString("N2")
            End If

        Catch er As Exception
            Dim ms As String = Me.Title + " , Error - Unable to read transactions - " + selTab.Header
            ErrorMsgWrite.WriteMsg(ms, er.Message, True) 'write to file  


        End Try

    End Sub

    '** open docu
    Private Sub btnPDFOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Acts only on the first selected row; with no selection nothing happens.
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        ' The stored FilePath must be an existing directory; otherwise the user is told and
        ' nothing opens.
        If My.Computer.FileSystem.DirectoryExists(dgv1.SelectedRows(0).Cells("FilePath").Value) = False Then
            System.Windows.Forms.MessageBox.Show("File path invalid", "File Open", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)

            Exit Sub
        End If

        Try
            ' Cells are converted with Convert.ToString, so a DBNull or Nothing cell becomes an
            ' empty string before the path check.
            Dim docPath As String = documentFullPath(Convert.ToString(dgv1.SelectedRows(0).Cells("FilePath").Value), _
                                                     Convert.ToString(dgv1.SelectedRows(0).Cells("DocumentName").Value))
            If docPath Is Nothing Then
                System.Windows.Forms.MessageBox.Show("File path invalid", "File Open", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Exit Sub
            End If

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' The process is started from the checked full path, so the system opens the document
            ' in the program set for its type; Using disposes only this Process object, not the
            ' started program.
            Using p1 As System.Diagnostics.Process = New System.Diagnostics.Process()
            Dim psi As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo(docPath)

            p1.StartInfo = psi
            p1.Start()
            End Using

        Catch er As Exception
            Dim mT As String
            mT = Me.Title + ",  Error - unable to open file "
            System.Windows.Forms.MessageBox.Show("Error - unable to open file" + er.Message.ToString, "File Open", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)

        End Try

    End Sub

    Private Function documentFullPath(ByVal folder As String, ByVal docName As String) As String
        ' Normalises the folder and ends it with exactly one separator, so "C:\Docs" and
        ' "C:\Docs\\" both become "C:\Docs\".
        Dim baseDir As String = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar
        Dim full As String = Path.GetFullPath(Path.Combine(baseDir, docName))
        ' The result must lie strictly below the folder, compared without case: "a.pdf" gives
        ' "C:\Docs\a.pdf" and is returned, while "..\a.pdf" becomes "C:\a.pdf" and an empty name
        ' gives "C:\Docs\", and both are rejected.
        If full.Length > baseDir.Length AndAlso full.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
            Return full
        End If
        ' Nothing tells btnPDFOpen_Click to show the invalid-path message and open nothing.
        Return Nothing
    End Function

    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)

    End Sub


    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub
    Private Sub saveIndexes()
    End Sub

End Class
