Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.IO
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Navigation
Imports SharedFunctions

Partial Public Class acc_generaljournal_page
    ' local class level variables
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr" ' variable to store datasource location
    Private m_UserS As String 'variable to store user name
    Dim lf, lp, pc As Integer
    Dim fromDate, tillDate As Date
    Dim usePeriodDate As Boolean
    Dim dtAccountPeriods As New DataTable

    ' Class variables

    Public WriteOnly Property UserS() As String ' user name
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property


    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Columns are defined before the journal is bound, and periods are loaded before
            ' it so a period is selected. An error in any step skips the later steps and is
            ' logged.
            statBarSettings()
            ' Set the style of the dgvJournal 
            setdgvJournal_Style()
            ' load ledger periods
            loadLedgerPeriods()
            ' load transactions
            lf = 1
            loadJournalDetails()
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to load ", ex.Message, True)
        End Try
    End Sub

    Private Sub statBarSettings()
        Try
        Catch ex As Exception
            ' Error Msg
            ErrorMsgWrite.WriteMsg(Me.Title & "  Error - unable to apply settngs  ", ex.Message, True)
        End Try
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim frmAdmin As New frmAdmin
        If frmAdmin.ShowDialog = Windows.Forms.DialogResult.OK Then
        End If
        frmAdmin.Dispose()
    End Sub


    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' close only if a home page exists, else close application
            If NavigationService.CanGoBack Then
                ' Same as btnOK_Click, except errors are ignored without a message.
                NavigationService.GoBack()
            Else
                Dim target As NavigationService
                target = NavigationService.GetNavigationService(Me)
                target.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Ends the whole application, not only this page.
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' get help
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim frmAbout As New frmAbout
        frmAbout.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub


    Private Sub getHelpFile()
        Try
            Dim target As NavigationService
            target = NavigationService.GetNavigationService(Me)
            ' manualURL must be an absolute URI, or New Uri throws and the error is logged;
            ' the final True asks the navigation service to sandbox external content.
            target.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception

            ' Error Msg
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to load help file url ", ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' close only if a home page exists, else close application
            If NavigationService.CanGoBack Then
                ' With no back history the page navigates to HomePage.xaml instead.
                NavigationService.GoBack()
            Else
                Dim target As NavigationService
                target = NavigationService.GetNavigationService(Me)
                target.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ' Error Msg
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close ", ex.Message, True)
        End Try
    End Sub

    Private Sub setdgvJournal_Style()
        ' set the style of the datagridview
        With dgvJournal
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
            ' With auto-generation off, only the columns defined below are shown, each bound
            ' through DataPropertyName; other columns of the data source are not displayed.
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            ' set columns
            Dim colDate As New DataGridViewTextBoxColumn
            colDate.DataPropertyName = "DateRaised"
            colDate.HeaderText = "Date"
            colDate.DefaultCellStyle.Format = "d"
            ' In Fill mode widths follow FillWeight over the visible columns. The weights add
            ' up to 830, so Date gets 65 / 830, about 8% of the grid width.
            colDate.FillWeight = 65
            .Columns.Add(colDate)


            Dim colAccountID As New DataGridViewTextBoxColumn
            colAccountID.DataPropertyName = "AccountID"
            ' Name is set only on the columns read by name elsewhere: AccountID, Account and
            ' Ledger are looked up in the double-click handler.
            colAccountID.Name = "AccountID"
            colAccountID.HeaderText = "Account"
            colAccountID.FillWeight = 75
            .Columns.Add(colAccountID)

            Dim colAccountNne As New DataGridViewTextBoxColumn
            colAccountNne.DataPropertyName = "Account"
            colAccountNne.Name = "Account"
            colAccountNne.HeaderText = "Account Name"
            colAccountNne.FillWeight = 130
            .Columns.Add(colAccountNne)

            Dim colJournal As New DataGridViewTextBoxColumn
            colJournal.DataPropertyName = "JournalNo"
            colJournal.HeaderText = "Journal"
            colJournal.FillWeight = 60
            .Columns.Add(colJournal)

            Dim colRef As New DataGridViewTextBoxColumn
            colRef.DataPropertyName = "Reference"
            colRef.HeaderText = "Ref"
            colRef.FillWeight = 100
            .Columns.Add(colRef)

            Dim colDesc As New DataGridViewTextBoxColumn
            colDesc.DataPropertyName = "Description"
            colDesc.HeaderText = "Description"
            colDesc.FillWeight = 125
            .Columns.Add(colDesc)

            Dim colDr As New DataGridViewTextBoxColumn
            colDr.DataPropertyName = "Dr"
            colDr.HeaderText = "Dr"
            colDr.FillWeight = 80
            .Columns.Add(colDr)

            Dim colCr As New DataGridViewTextBoxColumn
            colCr.DataPropertyName = "Cr"
            colCr.HeaderText = "Cr"
            colCr.FillWeight = 80
            .Columns.Add(colCr)

            Dim colBalance As New DataGridViewTextBoxColumn
            colBalance.DataPropertyName = "Balance"
            colBalance.HeaderText = "Balance"
            colBalance.FillWeight = 115
            .Columns.Add(colBalance)

            Dim colLedger As New DataGridViewTextBoxColumn
            colLedger.DataPropertyName = "Ledger"
            colLedger.Name = "Ledger"
            colLedger.Visible = False
            .Columns.Add(colLedger)


        End With
    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Print journal

        If PrinterSettings.InstalledPrinters.Count <= 0 Then
            ' Checked before the print dialog opens, so no dialog is shown when no printer is
            ' installed.
            MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Title)
        Else

            ' print datatable
            stdprint()

        End If
    End Sub

    Private Sub stdprint()
        ' print screen
        setdgvJournal_Print()
    End Sub

    Private Sub setdgvJournal_Print()
        ' datagridview printing 
        Dim PrintDoc As New Printing.PrintDocument
        ' Landscape gives each of the nine visible columns more width.
        PrintDoc.DefaultPageSettings.Landscape = True
        PrintDoc.DocumentName = Me.Title
        AddHandler PrintDoc.PrintPage, AddressOf dgvJournal_Print

        Dim dialog As New PrintDialog
        dialog.Document = PrintDoc

        Dim result As DialogResult = dialog.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            ' Both counters must be reset before Print, because PrintPage is raised once per
            ' page and continues from their current values.
            lp = 0 ' set printed lines to zero
            pc = 0 ' set printed page count to zero
            PrintDoc.Print()
        End If

    End Sub

    Private Sub dgvJournal_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' print datagridview 
        Try
            ' Printing Parameters
            Using HeadersFont As New Font("Times New Roman", 14, FontStyle.Bold)
            Using captionFont As New Font("Arial", 10) ' font of column captions
            Using RowsFont As New Font("Arial", 7) ' font for data rows
            Dim XPosition As Single = e.MarginBounds.Left ' Initial position of X
            Dim YPosition As Single = e.MarginBounds.Top ' Initial position of Y
            Dim CurrentPrintingRows As Integer = 0
            Dim RowHeight, capHeight As Single
            Dim ColumnWidth As Integer
            capHeight = captionFont.GetHeight(e.Graphics)
            RowHeight = RowsFont.GetHeight(e.Graphics)


            ' print company
            e.Graphics.DrawString(My.Settings.AccountName, HeadersFont, Brushes.Black, XPosition, YPosition)

            ' increment print position
            YPosition += capHeight
            YPosition += capHeight
            e.Graphics.DrawString(Me.Title, captionFont, Brushes.Black, XPosition, YPosition)

            ' increment print position
            YPosition += capHeight
            YPosition += RowHeight
            Dim strFilter As String

            ' The printed filter line is whatever txtCaptionText shows at print time.
            strFilter = "filter: " & txtCaptionText.Text

            e.Graphics.DrawString(strFilter, RowsFont, Brushes.Black, XPosition, YPosition)


            ' increment print position
            YPosition += capHeight

            'The following line draw an underline for the column titles. 
            Dim FromPoint As New Point(e.MarginBounds.Left, YPosition) ' Line start position
            Dim ToPoint As New Point(e.MarginBounds.Right, YPosition) ' Line end position
            e.Graphics.DrawLine(Pens.Black, FromPoint, ToPoint) ' Draw the underline
            YPosition += RowHeight ' increment print position

            ' The following code calculate the x position for each column: "ColumnWidth"
            Dim columnsCount As Integer = 0
            For i = 0 To dgvJournal.Columns.Count - 1
                If dgvJournal.Columns(i).Visible = True Then
                    columnsCount += 1 ' find the total number of the columns in the grid
                End If
            Next
            ColumnWidth = e.MarginBounds.Right - e.MarginBounds.Left ' initial column Width = page width – left margin
            ' Width is split evenly over the visible columns only, so the hidden Ledger column
            ' takes no space. The Double result is rounded into the Integer, e.g. 950 / 9 =
            ' 105.6 gives 106.
            ColumnWidth = ColumnWidth / (columnsCount) ' column width = Page column print area height / total number of colomns

            Dim StringFormate As New StringFormat
            StringFormate.Trimming = StringTrimming.EllipsisCharacter

            For j As Integer = 0 To dgvJournal.Columns.Count - 1 ' For each column do
                If dgvJournal.Columns(j).Visible = True Then
                    ' create a rectangle for the column title 
                    Dim rec As New RectangleF(XPosition, YPosition, ColumnWidth, RowHeight)

                    e.Graphics.DrawString(dgvJournal.Columns(j).HeaderText.ToString, RowsFont, Brushes.Black, rec, StringFormate)
                    XPosition += ColumnWidth ' Increment the X position
                End If
            Next

            YPosition += capHeight ' increment the Y position

            ' Set back the X to the left margin
            XPosition = e.MarginBounds.Left

            ' number of rows printed with each page

            Dim printrowcount As Integer = CType(CType(e.MarginBounds.Bottom - 25 - YPosition, Single) / (RowHeight + RowHeight), Integer)

            Do While CurrentPrintingRows < printrowcount ' for each row in the datagridview
                ' lp carries over between PrintPage calls, so each page resumes at the first
                ' grid row not yet printed, and the loop stops early once the last row is
                ' done.
                If lp = dgvJournal.Rows.Count Then Exit Do ' if the rows count reach the printed rows count, exit the loop
                For j As Integer = 0 To dgvJournal.Columns.Count - 1
                    If dgvJournal.Columns(j).Visible = True Then ' if the column is visible

                        Dim rec As New RectangleF(XPosition, YPosition, ColumnWidth, RowHeight) ' create a rectangle 

                        If j < dgvJournal.Columns.Count - 1 Then ' avoid ... style for the last column
                            StringFormate.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            StringFormate.Trimming = StringTrimming.None
                        End If
                        ' Date cells are reparsed from their formatted text and printed as
                        ' short dates, matching the "d" format of the Date column.
                        If dgvJournal.Rows(lp).Cells(j).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvJournal.Rows(lp).Cells(j).FormattedValue) <> "" Then                       ' draw string in the rectangle
                            e.Graphics.DrawString(DateTime.Parse(dgvJournal.Rows(lp).Cells(j).FormattedValue.ToString).ToShortDateString, RowsFont, Brushes.Black, rec, StringFormate)
                        Else
                            e.Graphics.DrawString(dgvJournal.Rows(lp).Cells(j).FormattedValue.ToString, RowsFont, Brushes.Black, rec, StringFormate)
                        End If

                        XPosition += rec.Width ' increment column x position
                    End If
                Next
                YPosition += RowHeight ' increment row y position and leave a space before the next row
                YPosition += RowHeight
                XPosition = e.MarginBounds.Left
                CurrentPrintingRows += 1
                lp += 1 ' increment printed rows and total printed rows
            Loop

            If lp < dgvJournal.Rows.Count Then ' if printed rows are less than the total rows number print more pages
                ' Setting HasMorePages makes PrintDocument raise PrintPage again for the next
                ' page; an empty grid prints one page with headers only.
                e.HasMorePages = True
            Else ' else set HasMorePages to false
                e.HasMorePages = False
            End If

            ' print page footer
            ' The following line draw an underline for page footer and page number
            Dim FromPointS As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15) ' Line start position
            Dim ToPointS As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15) ' Line end position
            ' The footer line at Bottom - 15 and its text at Bottom lie inside the 25 units
            ' kept clear, so data rows never reach the footer.
            e.Graphics.DrawLine(Pens.Black, FromPointS, ToPointS) ' Draw the underline
            ' increment page count
            pc += 1 ' increment printed page count

            ' pc counts pages of this print job only, since it is reset together with lp
            ' before Print.
            e.Graphics.DrawString("Page: " & pc.ToString, RowsFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, RowsFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            StringFormate.Dispose()
            End Using
            End Using
            End Using
        Catch ex As Exception
            ' Error Msg
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to print transactions  ", ex.Message, True)


        End Try
    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Export to Excel
        stdexcel()
    End Sub

    Private Sub stdexcel()

        ' call to excel
        Dim xlPrint As New pmsPrintFunctions.ExcelPrintData
        ' CType fails unless the grid is bound to a DataTable or to nothing.
        xlPrint.CopyToExcel(CType(Me.dgvJournal.DataSource, DataTable), "")
    End Sub


    Private Sub cmbSelectedPeriod_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Reload dates
        usePeriodDate = True
        loadJournalDetails()
        ' Marks the routed event handled so it does not bubble up to parent elements.
        e.Handled = True
    End Sub

    Private Sub loadLedgerPeriods()
        ' Load ledger periods
        Try
            dtAccountPeriods.Clear()
            ' Copy gives a separate table, so the "This Day" row inserted below does not
            ' change the table returned by GLperiods.
            dtAccountPeriods = glPeriods.GLperiods(My.Settings.AccYrStart).Copy
            Dim newRow As DataRow = dtAccountPeriods.NewRow()
            newRow.Item("PeriodEnd") = "This Day"
            newRow.Item("PeriodStart") = Now()
            ' Row 0 is "This Day", starting now, and becomes the default selection. Combo
            ' items are added in row order, so a combo index is also a row index in
            ' dtAccountPeriods.
            dtAccountPeriods.Rows.InsertAt(newRow, 0)
            dtAccountPeriods.AcceptChanges()

            cmbSelectedPeriod.Items.Clear()
            For c As Integer = 0 To dtAccountPeriods.Rows.Count - 1
                cmbSelectedPeriod.Items.Add(dtAccountPeriods.Rows(c).Item("PeriodEnd"))
            Next
            If cmbSelectedPeriod.Items.Count > 0 Then
                ' Items.Clear leaves no selection, so setting index 0 always raises
                ' SelectionChanged, which sets usePeriodDate and loads the journal before
                ' Page_Loaded loads it again.
                cmbSelectedPeriod.SelectedIndex = 0
            End If
        Catch ex As Exception
            Dim strErrorMsg As String = Me.Title & ", Error - unable to load periods.  "
            ErrorMsgWrite.WriteMsg(strErrorMsg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the general journal of the chosen period, or of the dates picked with Select Dates.
    ''' </summary>
    Private Sub loadJournalDetails()
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If usePeriodDate = True Or fromDate = Nothing Then
                fromDate = CDate(dtAccountPeriods.Rows(cmbSelectedPeriod.SelectedIndex).Item("PeriodStart")).Date
                tillDate = glPeriods.periodEnd(fromDate, cmbSelectedPeriod.SelectedIndex = 0)
            End If
            Dim gj As rem_gen.IcJgJ = CType(Activator.GetObject(GetType(rem_gen.IcJgJ), locationURI), rem_gen.IcJgJ)
            Dim sAd As New rem_gen.glExtTransactionsdata
            sAd.fromDate = fromDate
            sAd.tillDate = tillDate
            Me.dgvJournal.DataSource = gj.gjTrnsLoad(sAd, My.Settings.UserID, m_UserS).Tables(0)
            txtCaptionText.Text = fromDate.ToShortDateString & " - " & tillDate.ToShortDateString
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to load journal ", ex.Message, True)
        End Try
    End Sub
    Private Sub btnSelectNewDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Using frmUseDates As New frmbcjrFromToDLG
        If fromDate >= frmUseDates.DateTimePicker1.MinDate Then frmUseDates.DateTimePicker1.Value = fromDate ' automatically set the date range to the date last loaded
        If tillDate >= frmUseDates.DateTimePicker2.MinDate Then frmUseDates.DateTimePicker2.Value = tillDate
        frmUseDates.ShowDialog()
        If frmUseDates.DialogResult = Windows.Forms.DialogResult.OK Then
            ' Use these dates
            If frmUseDates.cancel = True Then
                Exit Sub
            Else
                ' Switches to the custom range; a dialog with its cancel flag set exits before
                ' this, keeping the current dates and mode.
                usePeriodDate = False
                fromDate = frmUseDates.fromDate
                tillDate = frmUseDates.tillDate
                loadJournalDetails()
            End If
        End If
        End Using
    End Sub

    Private Sub dgvJournal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvJournal.Click


    End Sub

    Private Sub dgTransactions_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvJournal.DoubleClick
        ' Using the double click, the user can view a ledger account.
        If Me.dgvJournal.SelectedRows.Count = 0 Then ' if zero rows 
            Exit Sub
        End If

        ' The hidden Ledger column flags rows that can be opened; only a value of 1 opens the
        ' account dialog.
        If Me.dgvJournal.SelectedRows(0).Cells("Ledger").Value = 1 Then ' if ledger shows Ledger transaction
            ' open bookkeeping account edit form
            Dim frmOpenLedger As New GeneralLedgerWindow

            ' The user name given through the write-only UserS is passed on to the ledger
            ' dialog.
            frmOpenLedger.UserS = m_UserS
            ' AccountID and Account are read by column Name, which setdgvJournal_Style sets
            ' for these columns.
            frmOpenLedger.m_AccountID = CInt(Me.dgvJournal.SelectedRows(0).Cells("AccountID").Value) 'pas accountID
            frmOpenLedger.m_AccountName = Me.dgvJournal.SelectedRows(0).Cells("Account").Value

            frmOpenLedger.ShowDialog()
            If frmOpenLedger.DialogResult = True Then
            End If
        End If
    End Sub

    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
    End Sub


    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' save last index
        saveIndex()
    End Sub

    Private Sub saveIndex()
    End Sub
End Class
