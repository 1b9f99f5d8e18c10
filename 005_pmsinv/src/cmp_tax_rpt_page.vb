' Shows a month's purchase and sales tax report for the date in the picker. It gets the data from
' a server object reached through .NET remoting at locationURI, shows it in the WinForms grid
' dgv1, and can print it or export it to Excel. Page_Loaded styles the grid, fills the region list
' and sets lf to 1. It then calls loadPage for the selected tab, as do later changes to the date,
' tab, region or checkbox. loadPage binds a copy of the server's table to dgv1 and then calls
' readDataset, which totals the grid's Tax column into the caption. Printing walks dgv1 page by
' page, using the lp and pc fields to carry the position from one PrintPage call to the next.
Imports rem_gen
Imports SharedFunctions.glPeriods
Imports pmsPrintFunctions

Imports System.Data
Imports System.IO
Imports System.IO.Packaging
Imports System.Windows.Navigation
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Documents

Imports System.Windows.Markup
Imports System.Windows.Ink
Imports System.Drawing.Printing

Public Class cmp_tax_rpt_page

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString _
                               & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"

    ''' <summary>
    ''' lp is the index of the next grid row to print and pc is the number of pages printed so far.
    ''' Both persist between PrintPage events and are reset to 0 by printGrid before each print job.
    ''' </summary>
    Dim lp, pc As Integer
    ''' <summary>
    ''' Sent with My.Settings.UserID on every server call. It stays Nothing unless UserS is assigned
    ''' before the page loads.
    ''' </summary>
    Dim m_UserS As String
    Public WriteOnly Property UserS As String
        Set(value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' Reload guard. It is 0 until Page_Loaded finishes its setup, so selection and date events
    ''' raised while the controls are filled (such as cmbRegion.SelectedIndex = 0) leave without
    ''' calling loadPage.
    ''' </summary>
    Dim lf As Integer

    Dim rs As String = ""

    Public Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Styling and the region list must come before lf is set to 1, and the first report load comes
    ''' last, so the setup steps cannot trigger extra loads.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)

        statBarSettings()

        gridStyle()

        loadCustomerTypesStatusRegion()

        lf = 1

        'current company selected
        Dim itm As TabItem = CType(TabControlCompany.SelectedItem, TabItem)

        loadPage(itm.Name.ToString)

    End Sub

    Private Sub statBarSettings()
        'apply stats bar details
        Try
        Catch ex As Exception
            Dim strFrom As String = Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strFrom, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the admin form modally and disposes it once the dialog closes, whatever button closed
    ''' it.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs)


        Dim mnuConnect As New frmAdmin()
        Dim dlgResult As System.Windows.Forms.DialogResult = mnuConnect.ShowDialog
        If dlgResult = System.Windows.Forms.DialogResult.OK Then
        End If
        mnuConnect.Dispose()


    End Sub

    ''' <summary>
    ''' Goes back in the hosting frame's history when it can; otherwise it navigates to
    ''' HomePage.xaml so the user is never left without a page.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs)
        'close window
        Try
            If Me.NavigationService.CanGoBack = True Then
                Me.NavigationService.GoBack()
            Else
                Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub
    Private Sub mnuExit_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs)
        'exit the application
        System.Windows.Application.Current.Shutdown()

    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, _
                                   ByVal e As System.EventArgs)
        getHelpFile()

    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs)
        Dim mnuAdminAbout As New frmAbout
        mnuAdminAbout.Show()

    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Help comes from the address in My.Settings.manualURL, opened in the same navigation host as
    ''' this page.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
            ' The one-argument Uri constructor throws for a relative or malformed address, and the
            ' Catch below logs that. The final True asks the navigation service to sandbox
            ' external content.
            nav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strFrom As String = Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strFrom, ex.Message, True)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Same close logic as mnuClose_Click: step back in history, or go to HomePage.xaml when there
    ''' is no history.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'close window
        Try

            If Me.NavigationService.CanGoBack = True Then
                Me.NavigationService.GoBack()
            Else
                Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            Dim strFrom As String = Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strFrom, ex.Message, True)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Fills the region filter combo from the third table of the Attributes dataset, which must
    ''' have Region and RegionID columns.
    ''' </summary>
    Private Sub loadCustomerTypesStatusRegion()
        'load attributes:types,statuses, regions, salesreps, ge codes, public holidays
        Try
            Dim iSMgr As rem_gen.IadminCustomer = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
            Dim dtAccMgrs, dt1 As DataTable
            Dim dRw As DataRow
            dtAccMgrs = New DataTable

            ' Tables(2) throws if the dataset holds fewer than three tables; the Catch logs it and
            ' the combo stays empty.
            dtAccMgrs = iSMgr.Attributes(My.Settings.UserID, m_UserS).Tables(2).Copy
            dRw = dtAccMgrs.NewRow
            dRw.Item("Region") = "All Regions"
            dRw.Item("RegionID") = 0
            ' An "All Regions" row with RegionID 0 goes at position 0. Because SelectedIndex is
            ' set to 0 below, the detail reports send 0 as the region value until the user picks
            ' another.
            dtAccMgrs.Rows.InsertAt(dRw, 0)
            ' AcceptChanges marks the inserted row as unchanged, so the table has no pending edits
            ' when it is bound.
            dtAccMgrs.AcceptChanges()

            cmbRegion.SelectedValuePath = "RegionID"
            cmbRegion.DisplayMemberPath = "Region"
            cmbRegion.ItemsSource = dtAccMgrs.DefaultView
            cmbRegion.SelectedIndex = 0

        Catch ex As Exception
            Dim strFrom As String = Title & ",  Error - unable to read region defaults.   "
            ErrorMsgWrite.WriteMsg(strFrom, ex.Message, True)

            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The grid is read-only with full-row selection, and its columns are generated from whatever
    ''' table the server returns. readDataset depends on that table having columns named Tax and,
    ''' for the detail tabs, DebitCredit.
    ''' </summary>
    Private Sub gridStyle()
        'grid style
        With dgv1

            .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
            .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect

            .AllowUserToAddRows = False
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False

            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black

            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .ForeColor = System.Drawing.Color.Black

            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black

            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True

            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue


            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver


        End With

    End Sub

    ''' <summary>
    ''' Any date change, including those made by the Previous and Next buttons, reloads the tab that
    ''' is showing.
    ''' </summary>
    Private Sub wfdateTimePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wfdateTimePicker.ValueChanged
        'change of date

        If lf = 0 Then Exit Sub

        rs = ""
        'current company selected
        Dim itm As TabItem = CType(TabControlCompany.SelectedItem, TabItem)

        loadPage(itm.Name.ToString)
    End Sub

    ''' <summary>
    ''' Changing the picker value raises ValueChanged, which does the reload. AddMonths clamps the
    ''' day, so 31 March becomes the last day of February, but only the month and year are used
    ''' later.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs)
        'Previous month
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddMonths(-1)

    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs)
        'Next month
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddMonths(1)

    End Sub

    ''' <summary>
    ''' Shows the wait cursor before reloading the current tab's report.
    ''' </summary>
    Private Sub TabPageCategory(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs)

        If lf = 0 Then Exit Sub

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        'current company selected
        Dim itm As TabItem = CType(TabControlCompany.SelectedItem, TabItem)

        loadPage(itm.Name.ToString)

    End Sub
    Private Sub TabControlCompany_SelectionChanged(ByVal sender As System.Object, _
                                                   ByVal e As System.EventArgs)

        If lf = 0 Then Exit Sub

        'current company selected
        Dim itm As TabItem = CType(TabControlCompany.SelectedItem, TabItem)

        loadPage(itm.Name.ToString)

    End Sub

    ''' <summary>
    ''' Picks the report by the tab's Name. The region filter, its label and the invoice checkbox
    ''' are hidden first and shown again only for the two detail tabs. For an unknown tab name the
    ''' grid keeps its old data.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        'load dataset
        Try
            sepRegionFilter.Visibility = Windows.Visibility.Collapsed
            lblRegionFilter.Visibility = Windows.Visibility.Collapsed
            ChkSJViewInvoice.Visibility = Windows.Visibility.Collapsed
            cmbRegion.Visibility = Windows.Visibility.Collapsed

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            If tabName = "TabPageInputTax" Then

                Dim accountProfile As New glExtTransactionsdata()
                accountProfile.fromDate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, 1, 0, 0, 0)
                ' Covers the whole month of the picker date. For example, 15 February 2024 gives 1
                ' Feb 2024 00:00:00 through 29 Feb 2024 23:59:59, because DaysInMonth handles leap
                ' years.
                accountProfile.tillDate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, System.DateTime.DaysInMonth(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month), 23, 59, 59)
                accountProfile.intEntity = 0

                Dim iLedg_rpt As rem_gen.Iaccounts_rpt
                iLedg_rpt = CType(Activator.GetObject(GetType(rem_gen.Iaccounts_rpt), locationURI), rem_gen.Iaccounts_rpt)

                ' The returned table is copied, and the grid binds to the copy;
                ' btnExcelDatatable_Click later reads DataSource back as a DataTable.
                dgv1.DataSource = iLedg_rpt.rptTx(accountProfile, My.Settings.UserID, m_UserS).Copy

            ElseIf tabName = "TabPageOutputTax" Then

                Dim accountProfile As New glExtTransactionsdata()
                accountProfile.fromDate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, 1, 0, 0, 0)
                accountProfile.tillDate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, System.DateTime.DaysInMonth(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month), 23, 59, 59)
                ' Apart from this flag, the output summary is built the same way as the input
                ' summary above.
                accountProfile.intEntity = 1 '0 includes purchases, 1 sales

                Dim iLedg_rpt As rem_gen.Iaccounts_rpt
                iLedg_rpt = CType(Activator.GetObject(GetType(rem_gen.Iaccounts_rpt), locationURI), rem_gen.Iaccounts_rpt)

                dgv1.DataSource = iLedg_rpt.rptTx(accountProfile, My.Settings.UserID, m_UserS).Copy

            ElseIf tabName = "TabPageInputDetail" Then
                sepRegionFilter.Visibility = Windows.Visibility.Visible
                lblRegionFilter.Visibility = Windows.Visibility.Visible
                ChkSJViewInvoice.Visibility = Windows.Visibility.Visible
                cmbRegion.Visibility = Windows.Visibility.Visible

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                Dim accountProfile As New glExtTransactionsdata()
                accountProfile.fromDate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, 1, 0, 0, 0)
                accountProfile.tillDate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, System.DateTime.DaysInMonth(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month), 23, 59, 59)
                accountProfile.intEntity = 0
                ' IsChecked is a nullable Boolean, so both unchecked and indeterminate fall to the
                ' Else branch and send an empty strEntity.
                If ChkSJViewInvoice.IsChecked = True Then
                    accountProfile.strEntity = "pj"

                Else
                    accountProfile.strEntity = ""

                End If
                ' Sends the RegionID of the selected combo row, which is 0 for the All Regions
                ' row.
                accountProfile.intEntity2 = cmbRegion.SelectedValue

                Dim iLedg_rpt As rem_gen.Iaccounts_rpt
                iLedg_rpt = CType(Activator.GetObject(GetType(rem_gen.Iaccounts_rpt), locationURI), rem_gen.Iaccounts_rpt)

                dgv1.DataSource = iLedg_rpt.rptTxDetail(accountProfile, My.Settings.UserID, m_UserS).Copy

            ElseIf tabName = "TabPageOutputDetail" Then
                sepRegionFilter.Visibility = Windows.Visibility.Visible
                lblRegionFilter.Visibility = Windows.Visibility.Visible
                ChkSJViewInvoice.Visibility = Windows.Visibility.Visible
                cmbRegion.Visibility = Windows.Visibility.Visible

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                Dim accountProfile As New glExtTransactionsdata()
                accountProfile.fromDate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, 1, 0, 0, 0)
                accountProfile.tillDate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, System.DateTime.DaysInMonth(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month), 23, 59, 59)
                ' Mirrors the input detail branch, except that it uses the sales value 1 and "sj"
                ' in place of "pj".
                accountProfile.intEntity = 1
                If ChkSJViewInvoice.IsChecked = True Then
                    accountProfile.strEntity = "sj"

                Else
                    accountProfile.strEntity = ""

                End If
                accountProfile.intEntity2 = cmbRegion.SelectedValue

                Dim iLedg_rpt As rem_gen.Iaccounts_rpt
                iLedg_rpt = CType(Activator.GetObject(GetType(rem_gen.Iaccounts_rpt), locationURI), rem_gen.Iaccounts_rpt)

                dgv1.DataSource = iLedg_rpt.rptTxDetail(accountProfile, My.Settings.UserID, m_UserS).Copy
            End If

            ' Runs after the grid is rebound so the caption totals match the new rows. Any
            ' exception raised inside readDataset is handled by the Catch below, because
            ' readDataset has no handler of its own.
            readDataset()

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub

        Catch ex As Exception
            ' Restores the cursor on failure too, so a failed load does not leave the wait cursor
            ' showing.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Dim strFrom As String = Title & ",unable to load tax codes report"
            ErrorMsgWrite.WriteMsg(strFrom, ex.Message, True)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Builds the caption from the bound rows. The month name comes from returnMonthName, and each
    ''' total is formatted with "####.00", which has no thousands separator and no leading zero:
    ''' 1234.5 shows as 1234.50 and 0.5 as .50.
    ''' </summary>
    Private Sub readDataset()
        'read data in grid
        'get unique codes

        Dim accountProfile As New glExtTransactionsdata()
        accountProfile.fromDate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, 1, 0, 0, 0)
        accountProfile.tillDate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, System.DateTime.DaysInMonth(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month), 23, 59, 59)

        Dim strm As Integer = wfdateTimePicker.Value.Year
        Dim strM1 As Integer = wfdateTimePicker.Value.Month

        'current company selected
        Dim itm As TabItem = CType(TabControlCompany.SelectedItem, TabItem)

        Dim bl As String, b As String, i1, TotTax, TotDT, totCT As Decimal, i, i2 As Integer
        If itm.Name.ToString = "TabPageInputTax" Then
            TotTax = 0
            For i = 0 To dgv1.Rows.Count - 1
                ' A Tax cell that cannot be added to a Decimal throws here and stops the caption
                ' update.
                TotTax += dgv1.Rows.Item(i).Cells("Tax").Value
            Next
            lblCaptionText.Text = returnMonthName(strM1) & " " & strm.ToString & "   Purchase Tax: " & My.Settings.CurrencySymbol & " " & Format(TotTax, "####.00")

        ElseIf itm.Name.ToString = "TabPageOutputTax" Then
            TotTax = 0
            For i = 0 To dgv1.Rows.Count - 1
                TotTax += dgv1.Rows.Item(i).Cells("Tax").Value
            Next
            lblCaptionText.Text = returnMonthName(strM1) & " " & strm.ToString & "   Sales Tax: " & My.Settings.CurrencySymbol & " " & Format(TotTax, "####.00")

        ElseIf itm.Name.ToString = "TabPageInputDetail" Then
            ' Detail rows are split by their DebitCredit text. For example, Debit 10, Credit 4 and
            ' Debit 6 give a debit total of 16 and a credit total of 4. A row with any other value
            ' counts toward Transactions but toward neither total.
            totCT = 0
            TotDT = 0
            For i = 0 To dgv1.Rows.Count - 1
                If dgv1.Rows.Item(i).Cells("DebitCredit").Value = "Credit" Then
                    totCT += dgv1.Rows.Item(i).Cells("Tax").Value
                ElseIf dgv1.Rows.Item(i).Cells("DebitCredit").Value = "Debit" Then
                    TotDT += dgv1.Rows.Item(i).Cells("Tax").Value
                End If
            Next
            ' The Transactions count is the grid's row count, which matches the table's row count
            ' because AllowUserToAddRows is off and there is no new-row placeholder.
            lblCaptionText.Text = "Transactions: " & dgv1.Rows.Count.ToString & "  " & returnMonthName(strM1) & " " & strm.ToString & " Purchase Tax - Debit: " & My.Settings.CurrencySymbol & " " & Format(TotDT, "####.00") & "    Credit: " & My.Settings.CurrencySymbol & " " & Format(totCT, "####.00")
        ElseIf itm.Name.ToString = "TabPageOutputDetail" Then
            totCT = 0
            TotDT = 0
            For i = 0 To dgv1.Rows.Count - 1
                If dgv1.Rows.Item(i).Cells("DebitCredit").Value = "Credit" Then
                    totCT += dgv1.Rows.Item(i).Cells("Tax").Value
                ElseIf dgv1.Rows.Item(i).Cells("DebitCredit").Value = "Debit" Then
                    TotDT += dgv1.Rows.Item(i).Cells("Tax").Value
                End If
            Next
            lblCaptionText.Text = "Transactions: " & dgv1.Rows.Count.ToString & "  " & returnMonthName(strM1) & " " & strm.ToString & " Sales Tax - Debit: " & My.Settings.CurrencySymbol & " " & Format(TotDT, "####.00") & "    Credit: " & My.Settings.CurrencySymbol & " " & Format(totCT, "####.00")

        End If

    End Sub

    ''' <summary>
    ''' Reloads at once so the "pj"/"sj" filter takes effect. This handler does not check lf.
    ''' </summary>
    Private Sub ChkSJViewInvoice_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        'current company selected
        Dim itm As TabItem = CType(TabControlCompany.SelectedItem, TabItem)

        loadPage(itm.Name.ToString)
    End Sub

    ''' <summary>
    ''' The lf check matters here because the combo's first selection is set during Page_Loaded,
    ''' before lf becomes 1.
    ''' </summary>
    Private Sub cmbRegion_SelectionChanged(sender As System.Object, e As System.EventArgs)

        If lf = 0 Then Exit Sub

        'current company selected
        Dim itm As TabItem = CType(TabControlCompany.SelectedItem, TabItem)

        loadPage(itm.Name.ToString)
    End Sub


    ''' <summary>
    ''' Exports the table bound to the grid, which is the copy set by the most recent loadPage.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim xp As New ExcelPrintData
        xp.CopyToExcel(CType(dgv1.DataSource, DataTable), "")
    End Sub


    Private Sub btnPrintDatatable_Click(sender As System.Object, e As System.EventArgs)
        printGrid()

    End Sub

    ''' <summary>
    ''' A new PrintDocument is made for each job, so the PrintPage handler is attached only once.
    ''' Landscape gives more width to share among the columns.
    ''' </summary>
    Private Sub printGrid()
        Dim pdoc As New System.Drawing.Printing.PrintDocument
        pdoc.DefaultPageSettings.Landscape = True
        Dim itm As TabItem = CType(TabControlCompany.SelectedItem, TabItem)

        pdoc.DocumentName = Title
        AddHandler pdoc.PrintPage, AddressOf printDoc_PrintPage

        Dim dlg As New System.Windows.Forms.PrintDialog  'setup printDialog
        dlg.Document = pdoc

        Dim print_ok As System.Windows.Forms.DialogResult = dlg.ShowDialog   'show printDialog
        If print_ok = System.Windows.Forms.DialogResult.OK Then
            ' The row and page counters are reset only when the user confirms the dialog, so each
            ' job starts at row 0 and prints page 1 first.
            lp = 0
            pc = 0
            pdoc.Print()
        End If

    End Sub

    ''' <summary>
    ''' Runs once for each page. Every page repeats the header (account name, title, caption and
    ''' column names), then prints rows starting at lp until the page is full, then draws the
    ''' footer.
    ''' </summary>
    Private Sub printDoc_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Using printcaptionFont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold), _
                  printRegularFont As New System.Drawing.Font("Arial", 10), _
                  mySmallFont As New System.Drawing.Font("Arial", 7)

            Dim xpos As Single = e.MarginBounds.Left
            Dim ypos As Single = e.MarginBounds.Top
            Dim smallLineFeed As Single = mySmallFont.GetHeight(e.Graphics)
            Dim largeLineFeed As Single = printRegularFont.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, printcaptionFont, System.Drawing.Brushes.Black, xpos, ypos)
            ypos += largeLineFeed
            ypos += largeLineFeed

            e.Graphics.DrawString(Title, printRegularFont, System.Drawing.Brushes.Black, xpos, ypos)
            ypos += largeLineFeed
            ypos += smallLineFeed

            e.Graphics.DrawString("filter: " & lblCaptionText.Text, mySmallFont, System.Drawing.Brushes.Black, xpos, ypos)
            ypos += largeLineFeed

            Dim p1 As New System.Drawing.Point(e.MarginBounds.Left, ypos)
            Dim p2 As New System.Drawing.Point(e.MarginBounds.Right, ypos)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)

            ypos += smallLineFeed

            Dim colWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            ' By operator precedence this is (width / columns) - 1, not width / (columns - 1). A
            ' 1000-unit margin with 5 columns gives 199. With no columns the division gives
            ' infinity, the Integer conversion overflows, and the Catch logs it.
            colWidth = CType((colWidth / dgv1.Columns.Count - 1), Integer)
            'column names
            For i As Integer = 0 To dgv1.Columns.Count - 1
                e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString, mySmallFont, System.Drawing.Brushes.Black, xpos, ypos)
                xpos += colWidth
            Next

            ypos += largeLineFeed
            xpos = e.MarginBounds.Left

            'rows
            Dim myString As New System.Drawing.StringFormat()
            ' Each row moves down two small line heights, and 25 units are kept above the bottom
            ' margin for the footer. With a bottom of 800, ypos at 175 and a line height of 12,
            ' that gives (800 - 25 - 175) / 24 = 25 rows.
            Dim linesPerPage As Single = CType(((e.MarginBounds.Bottom - 25 - ypos) / (smallLineFeed + smallLineFeed)), Integer)
            Dim cnt As Integer = 0
            While cnt < linesPerPage

                ' Stops as soon as every row has printed, which can leave the last page partly
                ' empty.
                If lp = dgv1.Rows.Count Then
                    Exit While
                End If
                'Print Cells of current record
                For i As Integer = 0 To dgv1.Columns.Count - 1
                    Dim layoutRectangle As New System.Drawing.RectangleF(xpos, ypos, colWidth, smallLineFeed)

                    ' Text that is too long for its column ends in an ellipsis, except in the last
                    ' column, where it is cut off without one.
                    If i < dgv1.Columns.Count - 1 Then
                        myString.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                    Else
                        myString.Trimming = System.Drawing.StringTrimming.None
                    End If
                    ' A DBNull cell prints as an empty string because DBNull.ToString returns "".
                    e.Graphics.DrawString(dgv1.Rows(lp).Cells(i).Value.ToString, mySmallFont, System.Drawing.Brushes.Black, layoutRectangle, myString)
                    xpos += colWidth
                Next

                'paginate
                ypos += smallLineFeed
                ypos += smallLineFeed

                xpos = e.MarginBounds.Left

                cnt += 1
                lp += 1

            End While
            myString.Dispose()

            ' Setting HasMorePages to True makes PrintDocument raise PrintPage again, and lp
            ' carries the row position over to the next page.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' The footer rule sits 15 units above the bottom margin; the page number, date and
            ' user name are drawn on the margin line below it.
            Dim p3 As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim p4 As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p3, p4)
            'print date time footers

            pc += 1

            e.Graphics.DrawString("Page: " & pc.ToString, mySmallFont, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, mySmallFont, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            End Using


        Catch ex As Exception
            ' If printing fails, HasMorePages keeps its default of False, so the job ends after
            ' logging the error.
            Dim sFrom As String = Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(sFrom, ex.Message, True)
            Exit Sub
        End Try

    End Sub


End Class
