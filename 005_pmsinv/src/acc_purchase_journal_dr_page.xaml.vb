' A WPF page that lists returns-journal entries from a remote server in a hosted Windows Forms
' grid, for either an accounting period or a custom date range, and lets the user total, page
' through, print, export and post them to the general ledger. Page_Loaded builds the grid columns,
' fills the period list and only then loads data, because setTotals and the posting check read
' cells by the column names created in setdgvJournal_Style. The fields fromDate, tillDate and
' usePeriodDate decide which range loadJournalDetails asks for, lf keeps period changes from
' reloading during setup, and lp and pc carry the print position from one printed page to the
' next.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Windows.Navigation
Imports SharedFunctions

Partial Public Class acc_purchase_journal_dr_page
    Inherits System.Windows.Controls.Page

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    Dim lf As Integer           'loading flag 
    Dim dtAccountPeriods As New DataTable

    ''' <summary>
    ''' Set through the write-only UserS property and passed on, unchanged, to the server load call
    ''' and to the posting dialog.
    ''' </summary>
    Private m_UserS As String

    Public WriteOnly Property UserS As String
        Set(value As String)
            m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' Index of the next grid row to print; it survives between PrintPage calls so each page
    ''' continues where the previous one stopped.
    ''' </summary>
    Dim lp As Integer
    Dim pc As Integer           'page number for printing
    ''' <summary>
    ''' Current query range; fromDate still holds the Date default (Nothing) until the first load,
    ''' which makes loadJournalDetails take the range from the selected period.
    ''' </summary>
    Dim fromDate As Date
    Dim tillDate As Date
    ''' <summary>
    ''' True after a period is picked and False after Select Dates, so a reload after posting keeps
    ''' whichever kind of range the user chose last.
    ''' </summary>
    Dim usePeriodDate As Boolean
    ' HomePage opens this page for the credit notes with 1 and "cn"; debit notes are 0 and "dn".
    Public intEntity As Integer = 0
    Public Ledger As String = "dn"

    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            statBarSettings()
            setdgvJournal_Style()
            loadLedgerPeriods()
            lf = 1
            loadJournalDetails()    'get initial values
        Catch ex As Exception
            Dim strTitle As String = Me.Title + " , Error  - unable to load "
            ErrorMsgWrite.WriteMsg(strTitle, ex.Message, True)
        End Try
    End Sub

    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim strTitle As String = Me.Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strTitle, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Shown as a modal dialog and disposed afterwards; its result is not used by this page.
        Dim conn = New frmAdmin
        If conn.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        End If
        conn.Dispose()
    End Sub

    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' With no back history, for example when the page was the first one shown, navigation
            ' falls back to HomePage.xaml.
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim objService As NavigationService = NavigationService.GetNavigationService(Me)
                objService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try

    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim aboutFrm = New frmAbout
        aboutFrm.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    Private Sub getHelpFile()
        Try
            Dim objService As NavigationService = NavigationService.GetNavigationService(Me)
            objService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strTitle As String = Me.Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strTitle, ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim objService As NavigationService = NavigationService.GetNavigationService(Me)
                objService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strTitle As String = Me.Title + " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(strTitle, ex.Message, True)
        End Try
    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'directly print datatable using inbuilt printing wizard
        If PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", 0, Me.Title)
            Exit Sub
        End If
        stdprint()
    End Sub

    Private Sub stdprint()
        setdgvJournal_Print()
    End Sub

    Private Sub setdgvJournal_Print()

        Dim prnDoc As New PrintDocument()

        prnDoc.DefaultPageSettings.Landscape = True
        prnDoc.DocumentName = Me.Title
        AddHandler prnDoc.PrintPage, AddressOf dgvJournal_Print

        Dim prnDlgSetting As New PrintDialog()
        prnDlgSetting.Document = prnDoc
        Dim resultDlg As DialogResult = prnDlgSetting.ShowDialog()

        If resultDlg = Windows.Forms.DialogResult.OK Then
            ' Resetting the row cursor and page counter before Print makes every print job start
            ' at row 0 and page 1, even after an earlier job on the same page.
            lp = 0
            pc = 0
            prnDoc.Print()
        End If
    End Sub

    Private Sub dgvJournal_Print(ByVal sender As Object, ByVal e As PrintPageEventArgs)

        Try
            Dim fontTitle As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim fontHd As New Font("Arial", 10)
            Dim fontHdFooter As New Font("Arial", 7)

            ' Despite its name, this holds the horizontal x position; it starts at the left margin
            ' and moves right by one column width for each visible column drawn.
            Dim topMargin As Single = e.MarginBounds.Left
            Dim yPos As Single = e.MarginBounds.Top
            Dim lineHeight As Single = fontHdFooter.GetHeight(e.Graphics)
            Dim lineHeightHead As Single = fontHd.GetHeight(e.Graphics)

            Dim rptHdr = My.Settings.AccountName
            e.Graphics.DrawString(rptHdr, fontTitle, System.Drawing.Brushes.Black, topMargin, yPos)
            yPos += lineHeightHead
            yPos += lineHeightHead

            Dim strTitle = Me.Title
            e.Graphics.DrawString(strTitle, fontHd, System.Drawing.Brushes.Black, topMargin, yPos)
            yPos += lineHeightHead
            yPos += lineHeightHead

            e.Graphics.DrawString("filter: " + txtCaptionText.Text, fontHdFooter, System.Drawing.Brushes.Black, topMargin, yPos)
            yPos += lineHeightHead

            'draw line
            Dim ptStart As Point = New Point(e.MarginBounds.Left, yPos)
            Dim ptEnd As Point = New Point(e.MarginBounds.Right, yPos)
            e.Graphics.DrawLine(Pens.Black, ptStart, ptEnd)
            yPos += lineHeight

            ' Only visible columns get space, so the printable width is split evenly among them
            ' rather than using the on-screen fill weights.
            Dim colTo As Integer = dgvJournal.Columns.Count - 1
            Dim colmvisible As Integer
            Dim i As Integer
            For i = 0 To colTo
                If dgvJournal.Columns(i).Visible = True Then colmvisible += 1
            Next

            'column width
            Dim colw = (e.MarginBounds.Right - e.MarginBounds.Left)
            ' With all nine columns visible and a printable width of 1000, each column gets about
            ' 111 units.
            colw = colw / colmvisible

            Dim stf As New StringFormat
            stf.Trimming = StringTrimming.EllipsisCharacter

            For i = 0 To colTo
                'adjust to columns invisible
                If dgvJournal.Columns(i).Visible Then
                    Dim rect As New RectangleF(topMargin, yPos, colw, lineHeight)
                    e.Graphics.DrawString(dgvJournal.Columns(i).HeaderText.ToString, fontHdFooter, Brushes.Black, rect, stf)
                    topMargin += colw
                End If
            Next

            yPos += lineHeightHead
            topMargin = e.MarginBounds.Left
            ' Each row takes two footer line heights, and 25 units are kept clear above the bottom
            ' margin for the footer; for example, bottom 800, yPos 200 and lineHeight 12 give (800
            ' - 25 - 200) / 24 = 23.96, which CInt rounds to 24 rows.
            Dim noRows As Single = CInt((e.MarginBounds.Bottom - 25 - yPos) / (lineHeight + lineHeight))
            Dim i2 As Integer
            For i2 = 0 To noRows - 1
                ' Stops early on the last page once every grid row has been drawn.
                If lp = dgvJournal.Rows.Count Then
                    Exit For
                End If

                For i = 0 To colTo
                    'adjust to columns invisible
                    If dgvJournal.Columns(i).Visible Then
                        Dim rect As New RectangleF(topMargin, yPos, colw, lineHeight)
                        'for last column, trimming is none to allow description to extend full length
                        If i < dgvJournal.Columns.Count - 1 Then
                            stf.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            stf.Trimming = StringTrimming.None
                        End If
                        'just print date part of datetime not the time part
                        If dgvJournal.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvJournal.Rows(lp).Cells(i).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvJournal.Rows(lp).Cells(i).FormattedValue.ToString).ToShortDateString, fontHdFooter, Brushes.Black, rect, stf)
                        Else
                            e.Graphics.DrawString(dgvJournal.Rows(lp).Cells(i).FormattedValue.ToString, fontHdFooter, Brushes.Black, rect, stf)
                        End If


                        topMargin += rect.Width
                    End If
                Next
                yPos += lineHeight
                yPos += lineHeight
                topMargin = e.MarginBounds.Left
                lp += 1
            Next

            ' PrintDocument raises PrintPage again while HasMorePages is True, so printing goes on
            ' until lp has passed the last row.
            If lp < dgvJournal.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            'draw line footer
            Dim ptStartF As Point = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim ptEndF As Point = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, ptStartF, ptEndF)

            pc += 1
            'add page number at bottom right before footer line
            e.Graphics.DrawString("Page: " + pc.ToString(), fontHdFooter, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)

            'add date to bottom left 
            e.Graphics.DrawString("Date Printed: " + Now() + "  Printed by: " + My.Settings.UserName, fontHdFooter, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)

            ' These fonts and the format are created anew for each page, so they are disposed at
            ' the end of each PrintPage call.
            stf.Dispose()
            fontTitle.Dispose()
            fontHd.Dispose()
            fontHdFooter.Dispose()

        Catch ex As Exception
            Dim strTitle As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strTitle, ex.Message, True)
        End Try


    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        stdexcel()
    End Sub

    Private Sub stdexcel()
        Dim excelApp As New pmsPrintFunctions.ExcelPrintData
        excelApp.CopyToExcel(dgvJournal.DataSource, "")
    End Sub

    Private Sub loadLedgerPeriods()
        Try
            dtAccountPeriods.Clear()
            ' The periods table is copied, so the inserted row below is added only to this page's
            ' copy.
            dtAccountPeriods = glPeriods.GLperiods(My.Settings.AccYrStart).Copy
            'listbox table doesnt update values until some event occurs, to trigger showdate event add a value for now which 
            'always updates. set as the first value

            'refresh selecteditem list
            Dim dRow As DataRow = dtAccountPeriods.NewRow()
            dRow("PeriodEnd") = "This Day"
            dRow("PeriodStart") = Now
            dtAccountPeriods.Rows.InsertAt(dRow, 0)
            dtAccountPeriods.AcceptChanges()
            cmbSelectedPeriod.Items.Clear()
            For i As Integer = 0 To dtAccountPeriods.Rows.Count - 1
                cmbSelectedPeriod.Items.Add(dtAccountPeriods.Rows(i).Item("PeriodEnd"))
            Next
            ' Selecting index 0 can raise SelectionChanged, but lf is still 0 here, so that
            ' handler returns early; Page_Loaded then sets lf and loads once.
            If cmbSelectedPeriod.Items.Count > 0 Then cmbSelectedPeriod.SelectedIndex = 0
        Catch ex As Exception
            Dim strTitle As String = Me.Title + ", Error - unable to load periods.  "
            ErrorMsgWrite.WriteMsg(strTitle, ex.Message, True)
        End Try
    End Sub

    Private Sub setdgvJournal_Style()
        Dim ds = dgvJournal

        With ds

            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False

            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black

            .BackgroundColor = SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = Color.Black

            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue

            ' Only the nine columns below are shown; DataPropertyName binds each one to a column
            ' of the server's result table, and Name is the key used by setTotals and the posting
            ' check.
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .ReadOnly = True

            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue


            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            ' In Fill mode, FillWeight shares out the width: the weights add up to 860, so
            ' Description gets 200/860, about 23 percent.
            Dim colDate As New DataGridViewTextBoxColumn()
            colDate.DataPropertyName = "Date"
            colDate.Name = "Date"
            colDate.HeaderText = "Date"
            ' The "d" format shows dates in the short date pattern of the current culture.
            colDate.DefaultCellStyle.Format = "d"
            colDate.FillWeight = 75
            .Columns.Add(colDate)

            Dim colAccount As New DataGridViewTextBoxColumn()
            colAccount.DataPropertyName = "Account"
            colAccount.Name = "AccountName"
            colAccount.HeaderText = "Account"
            colAccount.FillWeight = 125
            .Columns.Add(colAccount)

            Dim colRef As New DataGridViewTextBoxColumn()
            colRef.DataPropertyName = "Reference"
            colRef.Name = "Reference"
            colRef.HeaderText = "Reference"
            colRef.FillWeight = 125
            .Columns.Add(colRef)

            Dim colJournal As New DataGridViewTextBoxColumn()
            colJournal.DataPropertyName = "JournalNo"
            colJournal.Name = "JournalNo"
            colJournal.HeaderText = "Journal"
            colJournal.FillWeight = 55
            .Columns.Add(colJournal)

            Dim colNet As New DataGridViewTextBoxColumn()
            colNet.DataPropertyName = "Net"
            colNet.Name = "Net"
            colNet.HeaderText = "Net"
            colNet.FillWeight = 75
            .Columns.Add(colNet)

            Dim colTax As New DataGridViewTextBoxColumn()
            colTax.DataPropertyName = "Tax"
            colTax.Name = "Tax"
            colTax.HeaderText = "Tax"
            colTax.FillWeight = 75
            .Columns.Add(colTax)

            Dim colGross As New DataGridViewTextBoxColumn()
            colGross.DataPropertyName = "Gross"
            colGross.Name = "Gross"
            colGross.HeaderText = "Gross"
            colGross.FillWeight = 80
            .Columns.Add(colGross)

            ' Bound to the Posted flag; btnTransferToGeneralLedger_Click reads this cell by name
            ' to decide whether anything is left to post.
            Dim colPosted As New DataGridViewCheckBoxColumn()
            colPosted.DataPropertyName = "Posted"
            colPosted.Name = "Posted"
            colPosted.HeaderText = "Posted"
            colPosted.FillWeight = 50

            .Columns.Add(colPosted)

            Dim colDescription As New DataGridViewTextBoxColumn()
            colDescription.DataPropertyName = "Notes"
            colDescription.Name = "Notes"
            colDescription.HeaderText = "Description"
            colDescription.FillWeight = 200

            .Columns.Add(colDescription)


        End With
    End Sub

    Private Sub cmbSelectedPeriod_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Ignores the change made while the combo is filled during Page_Loaded.
        If lf = 0 Then Exit Sub
        usePeriodDate = True
        loadJournalDetails()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Loads the debit notes (purchase returns), or the credit notes, of the chosen period, or of
    ''' the dates picked with Select Dates, and shows the range with the totals.
    ''' </summary>
    Private Sub loadJournalDetails()
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' "Or" evaluates both sides; either a period choice or a first load with no custom
            ' dates recalculates the range from the selected period row.
            If usePeriodDate = True Or fromDate = Nothing Then
                fromDate = CDate(dtAccountPeriods.Rows(cmbSelectedPeriod.SelectedIndex).Item("PeriodStart")).Date
                ' The second argument is True only for the "This Day" row at index 0, so
                ' glPeriods.periodEnd can treat that row apart from real period ends.
                tillDate = glPeriods.periodEnd(fromDate, cmbSelectedPeriod.SelectedIndex = 0)
            End If
            ' Builds a proxy to the remote journal object; each load creates a new proxy and sends
            ' the range, entity and user details in one call.
            Dim rj As rem_gen.IreturnsJournal = CType(Activator.GetObject(GetType(rem_gen.IreturnsJournal), locationURI), rem_gen.IreturnsJournal)
            Dim sAd As New rem_gen.glExtTransactionsdata
            sAd.fromDate = fromDate
            sAd.tillDate = tillDate
            sAd.intEntity = intEntity   'debit notes: the server journals them (PJR) with DebitCredit 0, credit notes with 1
            dgvJournal.DataSource = rj.loadrjJournaldetails(sAd, My.Settings.UserID, m_UserS)
            ' setTotals reads the newly bound rows, so it has to run after the DataSource is set.
            txtCaptionText.Text = fromDate.ToShortDateString + " - " + tillDate.ToShortDateString + "    " + setTotals()
            journalCaptionText()
        Catch ex As Exception
            Dim strTitle As String = Me.Title + " , Error  - unable to load journal "
            ErrorMsgWrite.WriteMsg(strTitle, ex.Message, True)
        End Try
    End Sub
    Private Sub btnSelectNewDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Using dateFromTill = New frmbcjrFromToDLG
        ' A DateTimePicker rejects a Value below its MinDate, and fromDate still holds the Date
        ' default before the first load, so the old range is copied in only when it is in range.
        If fromDate >= dateFromTill.DateTimePicker1.MinDate Then dateFromTill.DateTimePicker1.Value = fromDate
        If tillDate >= dateFromTill.DateTimePicker2.MinDate Then dateFromTill.DateTimePicker2.Value = tillDate
        dateFromTill.ShowDialog()
        If dateFromTill.DialogResult = Windows.Forms.DialogResult.OK Then
            ' The dialog's own cancel flag stops the reload even when it returns OK.
            If dateFromTill.cancel Then Exit Sub
            usePeriodDate = False
            fromDate = dateFromTill.fromDate
            tillDate = dateFromTill.tillDate
            loadJournalDetails()
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Sums the Net and Tax cells of every row; v_gross stays 0, so the total shown is net plus
    ''' tax, e.g. net 100 and tax 20 give 120.00 in N2 format with thousands separators.
    ''' </summary>
    Private Function setTotals() As String
        Dim row As Integer
        Dim v_net, v_tax, v_gross As Decimal

        v_net = 0
        For row = 0 To dgvJournal.Rows.Count - 1
            v_net = v_net + dgvJournal.Rows(row).Cells("Net").Value
            v_tax = v_tax + dgvJournal.Rows(row).Cells("Tax").Value
        Next row
        setTotals = "Total Debit Notes: " + My.Settings.CurrencySymbol + " " + (v_net + v_tax + v_gross).ToString("N2") + "  Subtotals: " & _
         "  Net: " + My.Settings.CurrencySymbol + " " + v_net.ToString("N2") & "   Tax: " + My.Settings.CurrencySymbol + " " + v_tax.ToString("N2")

    End Function

    Private Sub btnGetRowJournal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If WholeNumber.valid(txtCurrentRowJournal.Text) Then
            ' Row numbers shown to the user start at 1, so the grid index used below is rowNo - 1.
            Dim rowNo As Integer = txtCurrentRowJournal.Text
            If rowNo <= dgvJournal.Rows.Count Then
                dgvJournal.FirstDisplayedScrollingRowIndex = rowNo - 1
                ' Under FullRowSelect, setting the current cell also selects that row, which
                ' journalCaptionText then reports.
                dgvJournal.CurrentCell = dgvJournal.Rows(rowNo - 1).Cells(0)
                journalCaptionText()
            End If
        End If
    End Sub

    Private Sub dgvJournal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvJournal.Click
        'set current row indicator
        journalCaptionText()
    End Sub

    Private Sub btnPreviousJournal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The bounds come from the selected row, but the move is relative to the current cell;
        ' under FullRowSelect these point to the same row.
        If dgvJournal.SelectedRows.Count > 0 AndAlso dgvJournal.SelectedRows(0).Index > 0 Then
            dgvJournal.CurrentCell = dgvJournal.Rows(dgvJournal.CurrentCell.RowIndex - 1).Cells(0)
            journalCaptionText()
        End If
    End Sub

    Private Sub btnNextJournal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvJournal.SelectedRows.Count > 0 AndAlso dgvJournal.SelectedRows(0).Index < dgvJournal.Rows.Count - 1 Then
            dgvJournal.CurrentCell = dgvJournal.Rows(dgvJournal.CurrentCell.RowIndex + 1).Cells(0)
            journalCaptionText()
        End If
    End Sub

    Private Sub journalCaptionText()
        'set current row indicator
        Dim intCurRow As Integer = -1
        ' With nothing selected the index stays -1, so the label reads "Row 0 of N".
        If dgvJournal.SelectedRows.Count > 0 Then intCurRow = dgvJournal.SelectedRows(0).Index
        lblRowJournal.Text = "Row " + (intCurRow + 1).ToString + " of " + dgvJournal.Rows.Count.ToString
        txtCurrentRowJournal.Text = (intCurRow + 1).ToString
    End Sub

    Private Sub btnTransferToGeneralLedger_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'transfer values to general ledger

        'check any entries selected
        Dim r As Integer
        Dim blnSel As Boolean = False
        For r = 0 To dgvJournal.Rows.Count - 1

            ' One unposted row is enough to open the posting dialog; rows that are already posted
            ' are left for the dialog to deal with.
            If dgvJournal.Rows(r).Cells("Posted").Value = False Then blnSel = True
        Next

        If Not blnSel Then
            MessageBox.Show("No transactions to be posted in this period", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Using setSale = New frmSIJglPostDLG
        setSale.Text = "Post to General Ledger"
        setSale.UserID = My.Settings.UserID
        setSale.Ledger = Ledger
        setSale.UserS = m_UserS
        ' The whole bound table is handed to the posting dialog, with ledger code "dn" or "cn".
        setSale.dtTransactions = dgvJournal.DataSource

        ' The DialogResult is tested as a Boolean, so any result other than None passes; the
        ' cancel flag then decides whether the journal is reloaded to show the new Posted values.
        If setSale.ShowDialog Then
            If setSale.cancel Then Exit Sub
            loadJournalDetails()
        End If
        End Using


    End Sub

    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
    End Sub

    Private Sub Page_UnLoaded(sender As Object, e As EventArgs)
        saveIndexes()
    End Sub
    Private Sub saveIndexes()
    End Sub

End Class
