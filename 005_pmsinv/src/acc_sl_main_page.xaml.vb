' Shows a tabbed report page that lists invoices made, customer receipts or sent documents for one
' day or one month, each loaded into the WinForms grid dgv1 from a remote server object reached at
' locationURI. Page_Loaded styles the grid, sets lf to 1 and loads the selected tab. After that,
' the date picker, the previous and next buttons, the month check box and a tab change all go
' through loadPage. loadPage builds the date range, binds the server result and then calls
' readDataset, which hides columns, rounds values and writes totals into the caption. Printing
' uses a PrintDocument whose PrintPage handler keeps its place across pages in lp and pc, which
' printGrid resets before each job. Other buttons export to Excel, open a selected document file
' or navigate away.
#Region " Imports "

Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Windows.Controls
Imports System.Windows.Navigation

Imports pms_inv.ErrorMsgWrite
Imports rem_gen
Imports SharedFunctions

Imports pmsPrintFunctions

#End Region

Partial Public Class acc_sl_main_page


    ''' <summary>
    ''' Set only through the write-only UserS property and passed unchanged as the third argument of
    ''' every server call in loadPage.
    ''' </summary>
    Private m_UserS As String
    Private locationURI As String = My.Settings.ConnectProtocol.ToString() & "://" & My.Settings.ConnectServer.ToString() & ":" & My.Settings.ConnectPort.ToString() & "/SrvMgr"

    ''' <summary>
    ''' lf starts at 0 and is set to 1 only in Page_Loaded, and loadPage and the change handlers do
    ''' nothing while it is 0. lp is the index of the next grid row to print and pc the number of
    ''' pages printed so far; both must survive between PrintPage calls, which is why they are
    ''' fields.
    ''' </summary>
    Private lf, lp, pc As Integer

    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

    ''' <summary>
    ''' Order matters here: the grid is styled first so AutoGenerateColumns is on before anything is
    ''' bound, and lf is set to 1 before loadPage because loadPage returns at once while lf is 0.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim tbl As TabItem

        Try
            statBarSettings()
            gridStyle()
            lf = 1
            ' The tab's Name, not its header text, selects which server query loadPage runs.
            tbl = TabControl1.SelectedItem
            loadPage(tbl.Name.ToString)

        Catch ex As Exception

            'log error
            Dim strError As String = Me.Title & " , Error  - unable to load "
            WriteMsg(strError, ex.Message, True)

        End Try

    End Sub

    Private Sub statBarSettings()

        Try


        Catch ex As Exception

            'log error
            Dim strError As String = Me.Title & "  Error - unable to apply settngs  "
            WriteMsg(strError, ex.Message, True)

        End Try
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
        ' explicitly after the dialog returns.
        Dim fGetInfo As New frmAdmin()
        If fGetInfo.ShowDialog() = System.Windows.Forms.DialogResult.OK Then


        End If
        fGetInfo.Dispose()

    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Uses the navigation journal when there is one; otherwise it navigates to HomePage.xaml
        ' so the user always lands somewhere. btnOK_Click follows the same rule.
        Try

            'go back to previous page
            If Me.NavigationService.CanGoBack = True Then
                Me.NavigationService.GoBack()
            Else
                'go to home page
                Dim mainNS As NavigationService = NavigationService.GetNavigationService(Me)
                mainNS.Navigate(New Uri("HomePage.xaml", UriKind.Relative))

            End If

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try

    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        'avoid using End since it abruptly terminates the program
        Windows.Application.Current.Shutdown()

    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim fd As New frmHelpDLG()
        fd.Show()

    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim fa As New frmAbout()
        fa.Show()

    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    Private Sub getHelpFile()

        Try

            'opens a web page displaying the manual online
            Dim helpNS As NavigationService = NavigationService.GetNavigationService(Me)
            ' Uses the Navigate overload that takes a navigation-state object and a sandbox flag,
            ' with True asking WPF to host the external page sandboxed. manualURL must be an
            ' absolute URI, or the Uri constructor throws and the error is logged below.
            helpNS.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch ex As Exception

            'log error
            Dim strError As String = Me.Title & " , Error  - unable to load help file url "
            WriteMsg(strError, ex.Message, True)

        End Try

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            'go back to previous page
            If Me.NavigationService.CanGoBack = True Then
                Me.NavigationService.GoBack()
            Else
                'go to home page
                Dim mainNS As NavigationService = NavigationService.GetNavigationService(Me)
                mainNS.Navigate(New Uri("HomePage.xaml", UriKind.Relative))

            End If

        Catch ex As Exception

            'log error
            Dim strError As String = Me.Title & " , Error  - unable to close "
            WriteMsg(strError, ex.Message, True)

        End Try

    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim xp As New ExcelPrintData
        ' Hands over the object bound in loadPage rather than the grid's rows, together with an
        ' empty string as the second argument.
        xp.CopyToExcel(dgv1.DataSource, "")
    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        printGrid()

    End Sub

    Private Sub printGrid()

        ' A new PrintDocument is made on each call, so the PrintPage handler is attached exactly
        ' once per document.
        Dim pRecord As New PrintDocument

        'add event handler for each page to be printed
        pRecord.DefaultPageSettings.Landscape = True
        pRecord.DocumentName = Me.Title
        AddHandler pRecord.PrintPage, AddressOf printDoc_PrintPage

        'add printdialog to form
        Dim dialog As System.Windows.Forms.PrintDialog = New System.Windows.Forms.PrintDialog()

        dialog.Document = pRecord

        'display dialog and allow for changes
        Dim result As DialogResult = dialog.ShowDialog()

        'print here if ok was clicked
        If result = Windows.Forms.DialogResult.OK Then
            ' Reset only when the user confirms the dialog, because Print raises PrintPage once
            ' per page and each call continues from lp and counts pages in pc.
            lp = 0
            pc = 0
            pRecord.Print()
        End If

    End Sub

    ''' <summary>
    ''' Draws one page: a header block, the column headings, and then as many rows as fit, starting
    ''' at row lp. Heights are named loosely: captionHeight is the line height of the 7 pt body font
    ''' and fFontHeight that of the 10 pt title font, and rows and headings step by captionHeight.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Try

            'set fonts and variables here
            Using captionFont As Font = New Font("Times New Roman", 14, FontStyle.Bold), titleFont As Font = New Font("Arial", 10), fPrintFont As Font = New System.Drawing.Font("Arial", 7)

            Dim xpos As Single
            xpos = e.MarginBounds.Left
            Dim ypos As Single
            ypos = e.MarginBounds.Top

            Dim captionHeight As Single
            Dim fFontHeight As Single
            captionHeight = fPrintFont.GetHeight(e.Graphics)
            fFontHeight = titleFont.GetHeight(e.Graphics)

            ' The account name is followed by two title-font lines of space, and then by the page
            ' title with the selected tab's header.
            e.Graphics.DrawString(My.Settings.AccountName, captionFont, Brushes.Black, xpos, ypos)
            ypos = ypos + fFontHeight
            ypos = ypos + fFontHeight
            Dim tbl As TabItem = TabControl1.SelectedItem
            e.Graphics.DrawString(Me.Title & " - " & tbl.Header.ToString, titleFont, Brushes.Black, xpos, ypos)
            ypos = ypos + fFontHeight
            ypos = ypos + captionHeight
            ' txtCaptionText holds the date, row count and totals written by readDataset, so the
            ' printout repeats the on-screen summary on every page.
            e.Graphics.DrawString(txtCaptionText.Text, fPrintFont, Brushes.Black, xpos, ypos)


            ypos = ypos + fFontHeight

            'draw line
            Dim p1 As Point = New Point(e.MarginBounds.Left, ypos)
            Dim p2 As Point = New Point(e.MarginBounds.Right, ypos)

            e.Graphics.DrawLine(Pens.Black, p1, p2)

            ypos = ypos + captionHeight

            Dim i As Integer
            Dim j As Integer = 0
            Dim twidth As Integer

            'count all visible columns
            For i = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(i).Visible = True Then

                    j = j + 1

                End If
            Next

            'column width will be
            twidth = e.MarginBounds.Right - e.MarginBounds.Left
            ' twidth is an Integer, so the quotient is rounded back: a width of 1000 over 3
            ' visible columns gives 333 per column.
            twidth = twidth / j

            'set alignment for headings
            Dim dgvLeft As New StringFormat

            'set style for headers
            dgvLeft.Trimming = StringTrimming.EllipsisCharacter

            'add headings
            For i = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(i).Visible = True Then

                    ' Each heading is clipped to a rectangle one body line high and ends in an
                    ' ellipsis if it is too wide.
                    Dim rf As New RectangleF(xpos, ypos, twidth, captionHeight)
                    e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString, fPrintFont, Brushes.Black, rf, dgvLeft)

                    'step right
                    xpos = xpos + twidth

                End If
            Next

            'step one down
            ypos = ypos + fFontHeight

            'reset x
            xpos = e.MarginBounds.Left

            'add items here
            Dim rowsPerPage As Single
            ' This is the free height above a 25-unit footer gap, divided by two body-line heights
            ' because every row advances ypos by captionHeight twice. For example, with bottom
            ' 1050, ypos 225 and a line height of 10, the result is 800 / 20 = 40 rows.
            rowsPerPage = CInt((e.MarginBounds.Bottom - 25 - ypos) / (captionHeight + captionHeight))

            Dim ctr As Integer = 0

            While ctr < rowsPerPage

                ' lp equals the row count once every row is printed, so the last page stops short
                ' of rowsPerPage.
                If lp = dgv1.Rows.Count Then
                    Exit While
                End If
                'columns
                For k = 0 To dgv1.Columns.Count - 1

                    If dgv1.Columns(k).Visible = True Then

                        Dim rc As New RectangleF(xpos, ypos, twidth, captionHeight)

                        ' Only the column with the highest index drops the ellipsis; every other
                        ' column is trimmed to its cell width.
                        If k < dgv1.Columns.Count - 1 Then
                            dgvLeft.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            dgvLeft.Trimming = StringTrimming.None
                        End If

                        ' DateTime cells are parsed again from their formatted text and printed as
                        ' short dates without the time. Empty values are drawn as they are, since
                        ' parsing an empty string would throw.
                        If dgv1.Rows(lp).Cells(k).ValueType.ToString = "System.DateTime" AndAlso dgv1.Rows(lp).Cells(k).FormattedValue.ToString <> "" Then

                            e.Graphics.DrawString(DateTime.Parse(dgv1.Rows(lp).Cells(k).FormattedValue.ToString).ToShortDateString, fPrintFont, Brushes.Black, rc, dgvLeft)

                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(k).FormattedValue.ToString, fPrintFont, Brushes.Black, rc, dgvLeft)

                        End If

                        'step right
                        xpos = xpos + rc.Width
                    End If

                Next

                'step down and reset x
                ypos = ypos + captionHeight
                ypos = ypos + captionHeight
                xpos = e.MarginBounds.Left
                ctr = ctr + 1
                lp = lp + 1
            End While

            ' HasMorePages makes the print system call this handler again; the next call resumes
            ' at lp and redraws the whole header block and the headings.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            'add a bottom line
            Dim pl1 As Point = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim pl2 As Point = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)

            e.Graphics.DrawLine(Pens.Black, pl1, pl2)

            ' pc is incremented before it is drawn, so the first page shows 1.
            pc = pc + 1
            'add a bottom
            e.Graphics.DrawString("Page: " + pc.ToString, fPrintFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            ' The footer is drawn at the bottom margin edge, below the area used for rows, and the
            ' print time is converted with the current culture.
            e.Graphics.DrawString("Date Printed: " + CType(Now(), String) + "  Printed by: " + My.Settings.UserName, fPrintFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            dgvLeft.Dispose()
            End Using

        Catch ex As Exception

            'log error
            Dim strError As String = Me.Title & " , Error  - unable to print transactions  "
            WriteMsg(strError, ex.Message, True)

        End Try

    End Sub

    Private Sub gridStyle()

        ' The grid is read-only, with full-row selection and no adding or deleting.
        ' AutoGenerateColumns must stay True, because loadPage clears all columns and relies on
        ' binding to rebuild them from each server result.
        With dgv1

            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Drawing.Color.White

            .AlternatingRowsDefaultCellStyle.BackColor = Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Drawing.Color.Black
            .BackgroundColor = Drawing.SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver

        End With
    End Sub

    ''' <summary>
    ''' ValueChanged also fires when btnPrevious_Click or btnNext_Click change Value, so those
    ''' buttons reload through this handler.
    ''' </summary>
    Private Sub wfdateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wfdateTimePicker.ValueChanged

        'check if date is ok
        'if lf = 0 exit
        If lf = 0 Then
            Exit Sub
        End If
        Dim tbl As TabItem = TabControl1.SelectedItem
        loadPage(tbl.Name.ToString)

    End Sub

    Private Sub btnPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Moves one day back. In month mode a step that stays inside the same month reloads the
        ' same range.
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(-1)
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(1)
    End Sub

    Private Sub ChkMonth_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        'this handles a click event
        'check if date is ok - preempt on lf
        'if lf = 0 exit

        If lf = 0 Then
            Exit Sub
        End If

        ' Clicking the month box switches loadPage between a single-day range and a whole-month
        ' range.
        Dim tbl As TabItem = TabControl1.SelectedItem
        loadPage(tbl.Name.ToString)
        e.Handled = True

    End Sub

    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        'check if date is ok
        'if lf = 0 exit
        If lf = 0 Then
            Exit Sub
        End If

        Dim tbl As TabItem = TabControl1.SelectedItem
        loadPage(tbl.Name.ToString)
        ' SelectionChanged is a bubbling routed event, and marking it handled stops it from
        ' travelling further up the tree.
        e.Handled = True

    End Sub

    Private Sub loadPage(ByVal tabName As String)


        'clears and appends new data
        txtCaptionText.Text = "Status"

        'make period changes here
        If lf = 0 Then
            Exit Sub
        End If

        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        Try

        Dim i As Integer

        'load data here
        Dim startDate As DateTime
        Dim endDate As DateTime

        If ChkMonth.IsChecked = False Then

            ' In day mode the range runs from 00:00:00 to 23:59:59 of the picked date.
            startDate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 0, 0, 0)
            endDate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 23, 59, 59)
        Else

            'set months
            Dim lcnt As Integer
            Dim lmonth As Integer
            Dim lyear As Integer

            lyear = wfdateTimePicker.Value.Year
            lmonth = wfdateTimePicker.Value.Month
            ' DaysInMonth gives the last day, so a February in a leap year gives 29 and the range
            ' ends on the 29th at 23:59:59.
            lcnt = DateTime.DaysInMonth(lyear, lmonth)

            startDate = New DateTime(lyear, lmonth, 1, 0, 0, 0)
            endDate = New DateTime(lyear, lmonth, lcnt, 23, 59, 59)

        End If

        'add loading data here
        dgv1.Columns.Clear()
        btnPDFOpen.Visibility = Windows.Visibility.Hidden
        sep2.Visibility = Windows.Visibility.Hidden

        Dim loSjActions As Isj
        Dim loDS As DataSet
        Dim loTransactions As IBse



        Dim loData As glExtTransactionsdata

        If tabName = "TabPageInvoicesMade" Then
            ' Activator.GetObject only builds a remoting proxy, so an unreachable server shows up
            ' when the method is called, and the catch below logs it.
            loSjActions = CType(Activator.GetObject(GetType(Isj), locationURI), Isj)
            loData = New glExtTransactionsdata()
            loData.fromDate = startDate
            loData.tillDate = endDate
            dgv1.DataSource = loSjActions.Invoices(loData, My.Settings.UserID, m_UserS)
            ' Columns are looked up by name, so the server result must contain each column hidden
            ' here. The lookup yields Nothing for a missing name, and the error is caught and logged below.
            dgv1.Columns("AccountID").Visible = False
        ElseIf tabName = "TabPageCustomerReceipts" Then
            Dim loJT As Iaccounts_rpt
            loJT = CType(Activator.GetObject(GetType(Iaccounts_rpt), locationURI), Iaccounts_rpt)
            Dim loData2 As glExtTransactionsdata
            loData2 = New glExtTransactionsdata()
            loData2.fromDate = startDate
            loData2.tillDate = endDate
            loData2.strEntity = "sl"
            ' Only the first table of the returned DataSet is bound.
            loDS = loJT.cjTransLoad(loData2, My.Settings.UserID, m_UserS)

            dgv1.DataSource = loDS.Tables(0)
            dgv1.Columns("ConversionRate").Visible = False
            dgv1.Columns("AccountID").Visible = False

        ElseIf tabName = "TabPageDocuments" Then
            btnPDFOpen.Visibility = Windows.Visibility.Visible
            sep2.Visibility = Windows.Visibility.Visible
            loTransactions = CType(Activator.GetObject(GetType(IBse), locationURI), IBse)
            Dim loData2 As glExtTransactionsdata
            loData2 = New glExtTransactionsdata()
            loData2.fromDate = startDate
            loData2.tillDate = endDate
            loData2.intEntity2 = 7

            dgv1.DataSource = loTransactions.loadDocsSent(loData2, My.Settings.UserID, m_UserS)
            dgv1.Columns("Date").Visible = False

        End If

        ' The "d" format shows DateTime columns as short dates in the grid only; the bound values
        ' keep their time.
        For i = 0 To dgv1.Columns.Count - 1

            If dgv1.Columns(i).ValueType.ToString = "System.DateTime" Then

                dgv1.Columns(i).DefaultCellStyle.Format = "d"

            End If

        Next

        ' readDataset runs after binding, so the caption totals reflect the rows just loaded.
        readDataset()

        Catch ex As Exception

            'log error
            Dim strError As String = Me.Title & " , Error  - unable to load "
            WriteMsg(strError, ex.Message, True)

        End Try

        ' The cursor is restored after the Try block, so a failed load does not leave the wait
        ' cursor showing.
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Builds the caption from the picked day or month and the row count, then adds totals for the
    ''' receipts or invoices tab. Any failure is logged with the tab header.
    ''' </summary>
    Private Sub readDataset()

        Dim tbl As TabItem = TabControl1.SelectedItem

        Dim i As Integer

        Try
            'sale and post iterate though and get totals
            If ChkMonth.IsChecked = False Then

                txtCaptionText.Text = wfdateTimePicker.Value.ToLongDateString & "   Transactions: " & dgv1.Rows.Count.ToString

            Else

                txtCaptionText.Text = glPeriods.returnMonthName(wfdateTimePicker.Value.Month) & " " & wfdateTimePicker.Value.Year.ToString & "   Transactions: " & dgv1.Rows.Count.ToString

            End If

            ' Dr adds and Cr subtracts: a row with Dr 100 and another with Cr 30 give a total of
            ' 70.00. Zero cells are blanked only after they are checked, in the same pass.
            If tbl.Name = "TabPageCustomerReceipts" Then

                Dim curAmount As Decimal = 0

                'set format
                For i = 0 To dgv1.Rows.Count - 1

                    If dgv1.Rows(i).Cells("Dr").Value > "0" Then
                        curAmount = curAmount + CDec(dgv1.Rows(i).Cells("Dr").Value)
                    End If
                    If dgv1.Rows(i).Cells("Cr").Value > "0" Then
                        curAmount = curAmount - CDec(dgv1.Rows(i).Cells("Cr").Value)
                    End If
                    If dgv1.Rows(i).Cells("Dr").Value = "0.0000" Then
                        dgv1.Rows(i).Cells("Dr").Value = ""
                    End If
                    If dgv1.Rows(i).Cells("Cr").Value = "0.0000" Then
                        dgv1.Rows(i).Cells("Cr").Value = ""
                    End If
                Next
                txtCaptionText.Text = txtCaptionText.Text + "   Total Receipts: " & My.Settings.CurrencySymbol & " " & curAmount.ToString("N2")

            ElseIf tbl.Name = "TabPageInvoicesMade" Then

                Dim curNet As Decimal = 0
                Dim curTotal As Decimal = 0
                Dim curShipping As Decimal = 0
                Dim curStotal As Decimal = 0

                'set format here
                For i = 0 To dgv1.Rows.Count - 1
                    curNet = dgv1.Rows(i).Cells("Net").Value + curNet
                    curStotal = dgv1.Rows(i).Cells("Tax").Value + curStotal
                    curShipping = dgv1.Rows(i).Cells("Shipping").Value + curShipping
                    dgv1.Rows(i).Cells("Tax").Value = Decimal.Round(dgv1.Rows(i).Cells("Tax").Value, 2)
                    dgv1.Rows(i).Cells("Net").Value = Decimal.Round(dgv1.Rows(i).Cells("Net").Value, 2)
                    dgv1.Rows(i).Cells("Shipping").Value = Decimal.Round(dgv1.Rows(i).Cells("Shipping").Value, 2)
                    dgv1.Rows(i).Cells("Gross").Value = Decimal.Round(dgv1.Rows(i).Cells("Gross").Value, 2)
                    dgv1.Rows(i).Cells("Remaining").Value = Decimal.Round(dgv1.Rows(i).Cells("Remaining").Value, 2)
                Next

                ' These columns are hidden only after binding, so each name must be present in the
                ' Invoices result, or the lookup fails and the error is logged.
                dgv1.Columns("Posted").Visible = False
                dgv1.Columns("JournalNo").Visible = False
                dgv1.Columns("TransactionID").Visible = False
                dgv1.Columns("ConversionRate").Visible = False

                ' The caption's Total is Net plus Tax plus Shipping from the sums above; the Gross
                ' column is not added up.
                txtCaptionText.Text = txtCaptionText.Text + "   Net:  " & My.Settings.CurrencySymbol & " " & curNet.ToString("N2") + _
                "   Shipping: " & My.Settings.CurrencySymbol & " " & curShipping.ToString("N2") + "   Tax: " & My.Settings.CurrencySymbol & " " & curStotal.ToString("N2") + _
                "   Total: " & My.Settings.CurrencySymbol & " " & (curNet + curStotal + curShipping).ToString("N2")

            End If

        Catch ex As Exception

            Dim strError As String = Me.Title & " , Error - Unable to read transactions - " + tbl.Header
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try

    End Sub

    Private Sub btnPDFOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Nothing happens without a selected row, and the row's FilePath must name an existing
        ' directory.
        If dgv1.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        If My.Computer.FileSystem.DirectoryExists(dgv1.SelectedRows(0).Cells("FilePath").Value) = False Then
            MessageBox.Show("File path invalid", "File Open", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Try

            Dim p As Process
            Dim lcCommand As String

            Dim folderPath As String = System.IO.Path.GetFullPath(Convert.ToString(dgv1.SelectedRows(0).Cells("FilePath").Value))
            Dim documentName As String = Convert.ToString(dgv1.SelectedRows(0).Cells("DocumentName").Value)
            lcCommand = System.IO.Path.GetFullPath(System.IO.Path.Combine(folderPath, documentName))

            ' The combined full path must start with the folder plus a separator and be longer
            ' than that prefix. A DocumentName such as ..\x.pdf resolves outside the folder and is
            ' refused, and an empty DocumentName resolves to the folder itself and is refused as
            ' well.
            Dim folderPrefix As String = folderPath.TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
            If Not lcCommand.StartsWith(folderPrefix, StringComparison.OrdinalIgnoreCase) OrElse lcCommand.Length = folderPrefix.Length Then
                MessageBox.Show("File path invalid", "File Open", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
            p = New Process()

            ' The document path is started directly, so the shell opens it with the program
            ' registered for its file type.
            Dim ps As New ProcessStartInfo(lcCommand)
            p.StartInfo = ps
            p.Start()
            ' Dispose only releases this Process object; the opened program keeps running.
            p.Dispose()

        Catch ex As Exception

            Dim strError As String = Me.Title & ",  Error - unable to open file "
            MessageBox.Show("Error - unable to open file" + ex.Message.ToString, "File Open", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Try

    End Sub

    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)

    End Sub

    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)

        'to be used to save indexes
        saveIndexes()

    End Sub

    Private Sub saveIndexes()

    End Sub

End Class
