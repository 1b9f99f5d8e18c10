Imports Microsoft.Win32
Imports System.IO
Imports System.ComponentModel
Imports System.Web
Imports System.Drawing
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Windows.Navigation
Imports rem_gen
Imports pms_inv.MainModule

''' <summary>
''' Interaction logic for pur_main_page.xaml
''' </summary>
Partial Public Class pur_main_page
    ''' <summary>
    ''' Address of the server object that every remote call in loadPage connects to; it is built
    ''' once in the constructor from the connection settings.
    ''' </summary>
    Dim locationURI As String
    ''' <summary>
    ''' Set only through the write-only UserS property and passed as the last argument to each
    ''' remote load call in loadPage, so a new value takes effect on the next reload.
    ''' </summary>
    Private m_UserS As String
    ''' <summary>
    ''' Stays 0 until Page_Loaded sets it to 1; loadPage, the date picker handler and ChkMonth_Click
    ''' return early while it is 0, so change events raised while the page is being built do not
    ''' start remote loads.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' lp is the index of the next grid row to print and pc is the number of pages printed so far;
    ''' both carry over from one PrintPage call to the next and are reset in printGrid before each
    ''' print job.
    ''' </summary>
    Dim lp, pc As Integer
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property
    Public Sub New()

        locationURI = My.Settings.ConnectProtocol.ToString & "://" & _
                    My.Settings.ConnectServer.ToString & ":" & _
                    My.Settings.ConnectPort.ToString & "/SrvMgr"
        InitializeComponent()

    End Sub
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The status bar and grid styling are applied before the load flag is set, so the first
        ' real load happens only on the last line, for whichever tab is selected at that moment.
        statBarSettings()
        gridStyle()
        lf = 1 ' page is loaded
        Dim tabI As TabItem = TabControl1.SelectedItem
        ' The tab's Name, not its Header, selects the branch in loadPage, so renaming a tab in
        ' XAML changes which data it loads.
        loadPage(tabI.Name.ToString)
    End Sub
    Private Sub statBarSettings()
        Try


            lblStatus.Foreground = System.Windows.Media.Brushes.DarkBlue
            lblStatusUser.Text = "   User: " + My.Settings.UserName + " - " + UserRole.Name(My.Settings.UserType)
            lblStatusUser.ToolTip = "Last Login: " + My.Settings.UserLastLogin.ToString

            ' Any non-empty name sorts after the empty string and shows the company; an empty
            ' name, and Nothing (which VB compares as equal to ""), shows the red warning instead.
            If My.Settings.AccountName > "" Then
                lblStatus.Text = "Company: " + My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " + My.Settings.CurrentDB
            ElseIf My.Settings.AccountName = "" Then
                lblStatus.Foreground = System.Windows.Media.Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " + My.Settings.CurrentDB
            End If

        Catch ex As Exception


            Dim strError As String = Me.Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Nothing depends on the dialog's result; the form is disposed whichever way it was
        ' closed.
        Dim frmAdmin As New frmAdmin
        If frmAdmin.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

        End If
        frmAdmin.Dispose()

    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Returns to the previous page in the navigation journal when there is one; otherwise
            ' it goes to the home page, so the page can close even when it was opened directly.
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim nsPage As NavigationService = NavigationService.GetNavigationService(Me)
                nsPage.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try

    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Ends the whole WPF application, not just this page.
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmH As New frmHelpDLG
        ' Opened without a dialog loop, so the page stays usable while help is shown.
        frmH.Show()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmA As New frmAbout
        frmA.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    Private Sub getHelpFile()
        Try
            Dim nsPage As NavigationService = NavigationService.GetNavigationService(Me)
            ' New Uri throws if the manual URL setting is not an absolute address; that error is
            ' caught and reported with the page title.
            nsPage.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception


            Dim strError As String = Me.Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else

                Dim nsPage As NavigationService = NavigationService.GetNavigationService(Me)
                nsPage.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception


            Dim strError As String = Me.Title + " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Exports whatever the grid is currently bound to, so the workbook matches the selected
        ' tab and period.
        Dim xls As New pmsPrintFunctions.ExcelPrintData
        xls.CopyToExcel(dgv1.DataSource, "")

    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' With no rows there is nothing to lay out, so the print dialog is not shown.
        If dgv1.Rows.Count = 0 Then Exit Sub

        printGrid()
    End Sub
    Private Sub printGrid()
        Dim pdoc As New System.Drawing.Printing.PrintDocument
        pdoc.DefaultPageSettings.Landscape = False
        Dim tabI As TabItem = TabControl1.SelectedItem
        pdoc.DocumentName = tabI.Header.ToString
        ' PrintDocument calls this handler once per page and keeps calling it while the handler
        ' sets HasMorePages to True.
        AddHandler pdoc.PrintPage, AddressOf Me.printDoc_PrintPage
        Dim dlgSettings As New System.Windows.Forms.PrintDialog()
        dlgSettings.Document = pdoc

        Dim result As DialogResult = dlgSettings.ShowDialog()
        If result = System.Windows.Forms.DialogResult.OK Then
            ' Resetting here makes a second print of the same grid start again from row 0 and page
            ' 1 instead of continuing from where the last job stopped.
            lp = 0 : pc = 0 ' 0 is the first line
            pdoc.Print()

        End If
    End Sub

    ''' <summary>
    ''' Draws one page: a header block, the column headings and as many grid rows as fit, followed
    ''' by a footer; the row to resume from is kept in lp between calls.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try


            Dim printFont = New Font("Times New Roman", 14, FontStyle.Bold)
            Dim printrptTitleFont = New Font("Arial", 10)
            Dim printsmlFont = New Font("Arial", 7)
            Dim leftPos As Single = e.MarginBounds.Left
            Dim topPos As Single = e.MarginBounds.Top
            ' strHeight, the small-font line height, sets data row spacing; LtrHeight, the
            ' title-font height, sets the spacing between header lines.
            Dim strHeight As Single = printsmlFont.GetHeight(e.Graphics)
            Dim LtrHeight As Single = printrptTitleFont.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, printFont, Brushes.Black, leftPos, topPos)
            topPos += LtrHeight
            topPos += LtrHeight

            Dim tabI As TabItem = TabControl1.SelectedItem
            e.Graphics.DrawString(Me.Title + " - " + tabI.Header.ToString, printrptTitleFont, Brushes.Black, leftPos, topPos)
            topPos += LtrHeight
            topPos += strHeight
            e.Graphics.DrawString(txtCaptionText.Text, printsmlFont, Brushes.Black, leftPos, topPos)
            topPos += LtrHeight
            'draw details column head line
            Dim lleftPos As New Point(e.MarginBounds.Left, topPos)
            Dim lrightPos As New Point(e.MarginBounds.Right, topPos)
            e.Graphics.DrawLine(Pens.Black, lleftPos, lrightPos)
            topPos += strHeight

            'get total column visible - so that it can adjust the width
            Dim col As Integer
            Dim visColumns As Integer = 0
            For col = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(col).Visible Then visColumns += 1
            Next
            ' The printable width is split evenly across the visible columns; for example a margin
            ' width of 650 with 5 visible columns gives 130 per column.
            Dim colWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            colWidth = CInt(colWidth / visColumns)

            Dim sf As New StringFormat
            ' Long column headings are cut with an ellipsis so they stay inside their fixed-width
            ' cell.
            sf.Trimming = StringTrimming.EllipsisCharacter

            For i As Integer = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(i).Visible Then
                    'rectangle for column name cell  - fixed height , column width
                    Dim rectColName As New RectangleF(leftPos, topPos, CSng(colWidth), strHeight)
                    e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString, _
                                          printsmlFont, Brushes.Black, rectColName, sf)
                    leftPos += colWidth
                End If
            Next
            topPos += LtrHeight
            leftPos = e.MarginBounds.Left

            Dim linesPerPage As New Single
            '25 buffer also for footer space
            linesPerPage = CInt((e.MarginBounds.Bottom - 25 - topPos) / (strHeight + strHeight))

            Dim column, row As Integer
            'print cell one by one with large loop
            For row = 0 To linesPerPage - 1
                ' Stops once the last grid row has been printed and leaves the rest of the page
                ' blank.
                If lp = dgv1.Rows.Count Then Exit For

                For column = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns(column).Visible Then
                        Dim rectSize As New RectangleF(leftPos, topPos, CSng(colWidth), strHeight)
                        ' Columns before the last index are trimmed with an ellipsis; the cell of
                        ' the final column is drawn untrimmed.
                        If column < dgv1.Columns.Count - 1 Then
                            sf.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            sf.Trimming = StringTrimming.None
                        End If
                        ' DateTime cells are re-parsed from their displayed text and printed as
                        ' short dates without the time; empty date cells take the plain-text
                        ' branch.
                        If dgv1.Rows(lp).Cells(column).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(column).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgv1.Rows(lp).Cells(column).FormattedValue.ToString).ToShortDateString, _
                                    printsmlFont, Brushes.Black, rectSize, sf)
                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(column).FormattedValue.ToString, _
                                    printsmlFont, Brushes.Black, rectSize, sf)
                        End If

                        leftPos += rectSize.Width
                    End If
                Next
                topPos += strHeight
                topPos += strHeight 'add empty line between transactions to separate transactions
                leftPos = e.MarginBounds.Left
                lp += 1
            Next row

            'continue to print on the next page?
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' The footer rule sits 15 units above the bottom margin, inside the 25-unit reserve,
            ' and the page number and print stamp are drawn starting at the margin bottom.
            Dim llfooterPos As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim lrfooterPos As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, llfooterPos, lrfooterPos)
            ' Counts pages across PrintPage calls, so the numbers continue through the whole job.
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, _
                               printsmlFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now & _
                                "  Printed by: " & My.Settings.UserName, _
                                    printsmlFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' Fonts and the string format are created anew for each page and disposed here, at the
            ' end of that page.
            sf.Dispose()
            printFont.Dispose()
            printrptTitleFont.Dispose()
            printsmlFont.Dispose()
        Catch ex As Exception

            Dim strError As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' Makes the grid read-only with full-row selection; AutoGenerateColumns must stay on because
    ''' loadPage clears the columns and rebinds a new source for each tab.
    ''' </summary>
    Private Sub gridStyle()

        With dgv1
            .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = BorderStyle.None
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

    Private Sub wfdateTimePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wfdateTimePicker.ValueChanged
        ' Ignores changes made before the page has loaded, such as the picker's initial value.
        If lf = 0 Then Exit Sub
        Dim tabI As TabItem = TabControl1.SelectedItem
        loadPage(tabI.Name.ToString)

    End Sub

    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Changing Value raises ValueChanged, which reloads the page, so the stepping buttons do
        ' not call loadPage themselves.
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(-1)
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(+1)
    End Sub

    Private Sub ChkMonth_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        If lf = 0 Then Exit Sub

        Dim tabI As TabItem = TabControl1.SelectedItem
        loadPage(tabI.Name.ToString)
        ' Marking the click handled stops it from bubbling on to parent elements.
        e.Handled = True


    End Sub

    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim tabI As TabItem = TabControl1.SelectedItem
        loadPage(tabI.Name.ToString)
        ' SelectionChanged is a bubbling routed event, so marking it handled keeps it from
        ' reaching ancestors.
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Binds dgv1 to the data for the named tab over the period taken from the date picker, then
    ''' writes a caption with the row count and, for the two order tabs, a total value.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        If lf = 0 Then Exit Sub
        txtCaptionText.Text = "Status"
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' Every load first shows the date controls again; only the back-orders branch hides them,
        ' so switching away from that tab restores them.
        lblDay.Visibility = Windows.Visibility.Visible
        hostdateTimePicker.Visibility = Windows.Visibility.Visible
        sep1.Visibility = Windows.Visibility.Visible
        btnPrevious.Visibility = Windows.Visibility.Visible
        btnNext.Visibility = Windows.Visibility.Visible
        sep2.Visibility = Windows.Visibility.Visible
        ChkMonth.Visibility = Windows.Visibility.Visible

        ' Clearing the old columns lets auto-generation build a fresh set that matches the new
        ' data source.
        dgv1.Columns.Clear()

        Dim firstDayCurrentPeriod, dtEnd As DateTime
        ' Comparing with True handles the nullable IsChecked: both unchecked and Nothing select a
        ' single day, from 00:00:00 to 23:59:59 on the picker's date.
        If Not ChkMonth.IsChecked = True Then
            firstDayCurrentPeriod = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 0, 0, 0)
            dtEnd = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 23, 59, 59)
        Else
            Dim intMonthDays As Integer
            'routine to calc start/end dates (period values)
            firstDayCurrentPeriod = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, 1, 0, 0, 0)
            ' DaysInMonth accounts for leap years, so the period ends at 23:59:59 on the last day;
            ' a 30-day month ends on day 30.
            intMonthDays = DateTime.DaysInMonth(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month)

            dtEnd = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, intMonthDays, 23, 59, 59)
        End If

        ' Stays empty except on the new-orders and back-orders tabs, which append a total to the
        ' caption.
        Dim strH As String = ""
        If tabName = "TabPageNewOrders" Then
            btnPDFOpen.Visibility = Visibility.Hidden
            Dim dOrderAmt As Decimal
            Dim inIreports As rem_gen.IreportsPlanning
            Dim ioDEN As Integer
            ' Activator.GetObject returns a .NET Remoting proxy for the interface at locationURI;
            ' the server is only contacted when a method is called on it.
            inIreports = CType(Activator.GetObject(GetType(rem_gen.IreportsPlanning), Me.locationURI), IreportsPlanning)

            Dim ioDtDSParams As rem_gen.dtDSParameters
            ioDtDSParams = New rem_gen.dtDSParameters
            ioDtDSParams.Date1 = firstDayCurrentPeriod
            ioDtDSParams.Date2 = dtEnd
            dgv1.DataSource = inIreports.PurchasingPeriodload(ioDtDSParams, 0, "countnew", My.Settings.UserID, m_UserS)
            ' Adds up the "Item Value" column of the returned rows, which must be present in the
            ' result; with no rows the total stays 0, shown as 0.00.
            For ioDEN = 0 To dgv1.Rows.Count - 1
                dOrderAmt += dgv1.Rows(ioDEN).Cells("Item Value").Value
            Next
            ' N2 gives two decimals with group separators for the current culture, for example
            ' 1234.5 becomes 1,234.50.
            strH = "    Total Value: " + My.Settings.CurrencySymbol + " " + dOrderAmt.ToString("N2")
        ElseIf tabName = "TabPageBackOrders" Then
            ' The date controls are hidden on this tab, but the period built above is still sent
            ' with the request.
            lblDay.Visibility = Windows.Visibility.Hidden
            hostdateTimePicker.Visibility = Windows.Visibility.Hidden
            sep1.Visibility = Windows.Visibility.Hidden
            btnPrevious.Visibility = Windows.Visibility.Hidden
            btnNext.Visibility = Windows.Visibility.Hidden
            sep2.Visibility = Windows.Visibility.Hidden
            ChkMonth.Visibility = Windows.Visibility.Hidden
            btnPDFOpen.Visibility = Visibility.Hidden
            Dim dBackOrderAmt As Decimal
            Dim inBI As rem_gen.IinvReports
            Dim iDEN As Integer
            Dim ioDtDSParams As New rem_gen.dtDSParameters
            ioDtDSParams.Date1 = firstDayCurrentPeriod
            ioDtDSParams.Date2 = dtEnd
            inBI = CType(Activator.GetObject(GetType(rem_gen.IinvReports), Me.locationURI), IinvReports)
            dgv1.DataSource = inBI.Usage(ioDtDSParams, "backordersbuy", My.Settings.UserID, m_UserS)
            For iDEN = 0 To dgv1.Rows.Count - 1
                dBackOrderAmt += dgv1.Rows(iDEN).Cells("Item Value").Value
            Next
            strH = "    Total Value: " + My.Settings.CurrencySymbol + " " + dBackOrderAmt.ToString("N2")

        ElseIf tabName = "TabPagePurchase" Then
            Dim inIrep As rem_gen.IinvReports
            Dim ioDtDSParams As New rem_gen.dtDSParameters
            ioDtDSParams.Date1 = firstDayCurrentPeriod
            ioDtDSParams.Date2 = dtEnd
            inIrep = CType(Activator.GetObject(GetType(rem_gen.IinvReports), Me.locationURI), IinvReports)
            ' No total is computed for this tab, so only the record count follows the date in the
            ' caption.
            dgv1.DataSource = inIrep.Usage(ioDtDSParams, "pur", My.Settings.UserID, m_UserS)

        ElseIf tabName = "TabPageDocuments" Then
            btnPDFOpen.Visibility = Visibility.Visible
            Dim inBse As rem_gen.IBse
            Dim InvD As rem_gen.glExtTransactionsdata
            inBse = CType(Activator.GetObject(GetType(rem_gen.IBse), Me.locationURI), IBse)
            InvD = New rem_gen.glExtTransactionsdata
            InvD.fromDate = firstDayCurrentPeriod
            InvD.tillDate = dtEnd
            InvD.intEntity2 = 6

            dgv1.DataSource = inBse.loadDocsSent(InvD, My.Settings.UserID, m_UserS)

            ' Applied after binding because the columns exist only once auto-generation has run;
            ' the returned data must include a "Date" column.
            dgv1.Columns("Date").Visible = False
        End If
        Dim strStatus As String = ""
        If tabName = "TabPageDocuments" Then
            strStatus = "    Document Records Found: " + dgv1.Rows.Count.ToString
        Else
            strStatus = "    Item Records Found: " + dgv1.Rows.Count.ToString

        End If
        ' The caption shows the full date of the selected day, or the month name and year when
        ' whole-month mode is checked.
        If ChkMonth.IsChecked = False Then
            txtCaptionText.Text = wfdateTimePicker.Value.ToLongDateString + strStatus + strH
        Else
            txtCaptionText.Text = SharedFunctions.glPeriods.returnMonthName(wfdateTimePicker.Value.Month) + " " + _
                            wfdateTimePicker.Value.Year.ToString + strStatus + strH
        End If
        ' Back orders overwrite the caption with only the count and total, because the date
        ' controls are hidden on this tab.
        If tabName = "TabPageBackOrders" Then
            txtCaptionText.Text = "Item Records Found: " + dgv1.Rows.Count.ToString + strH
        End If
        ' Restores the normal cursor once the grid is bound and the caption is written.
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub
    Private Sub btnPDFOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Acts only on the first selected row; with nothing selected the click does nothing.
        If dgv1.SelectedRows.Count = 0 Then Exit Sub

        ' Checks that the row's folder exists before the full path is built from it; a missing
        ' folder shows a message instead of starting a process.
        If My.Computer.FileSystem.DirectoryExists(dgv1.SelectedRows(0).Cells("FilePath").Value) = False Then
            MessageBox.Show("File path invalid", "File Open", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            'open the selected document with its associated program
            Dim myProcess As New Process()
            Dim myProcessStartInfo As _
            New ProcessStartInfo(dgv1.SelectedRows(0).Cells("FilePath").Value + "\" + dgv1.SelectedRows(0).Cells("DocumentName").Value)
            myProcess.StartInfo = myProcessStartInfo
            myProcess.Start()
        Catch ex As Exception

            Dim strError As String = Me.Title + ",  Error - unable to open file "

            MessageBox.Show("Error - unable to open file" + ex.Message.ToString, "File Open", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
