Imports System.Windows.Controls
Imports rem_gen
Imports pmsPrintFunctions

''' <summary>
''' Code-behind for a page whose tab control switches one shared grid between new orders, current
''' orders and sent documents. The grid is filtered by a picked day or that day's whole month, and
''' the page also prints the grid, exports it to Excel and opens the selected document file.
''' </summary>
Public Class soe_main_page

#Region "Declarations"

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    ''' <summary>
    ''' Set only through UserS and passed unchanged as the last argument of each service load call
    ''' in loadPage; it stays Nothing if the caller never sets it.
    ''' </summary>
    Dim m_UserS As String
    ''' <summary>
    ''' lf is a loaded flag that starts at 0 until Page_Loaded sets it to 1; while it is 0, loadPage
    ''' and the date and month handlers return at once. lp is the index of the next grid row to
    ''' print and pc the number of pages printed; printGrid resets both and printDoc_PrintPage
    ''' advances them across its page calls.
    ''' </summary>
    Dim lf, lp, pc As Integer

#End Region

    ''' <summary>
    ''' Write-only, so whoever creates the page can hand the value in, but it cannot be read back
    ''' from outside.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property


#Region "File Settings"
    ''' <summary>
    ''' Fills the status bar, styles the grid, then raises the loaded flag before the first load. If
    ''' lf were set after loadPage, that call would return without fetching anything.
    ''' </summary>
    Private Sub Page_Loaded(sender As Object, e As System.EventArgs)

        '----------------------------------------------------------
        ' call initialisation routines
        '----------------------------------------------------------
        statBarSettings()

        gridStyle()
        lf = 1

        '------------------------------------------------------------
        ' screen filters
        '--------------------------------------------------------------
        Dim myTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        ' Loads data for whichever tab is selected when the page appears, passing the tab's Name,
        ' which loadPage matches against fixed strings.
        loadPage(myTab.Name.ToString)
        '======================================================================================

    End Sub

    ''' <summary>
    ''' Shows the user and role on one label with the last login as its tooltip, and the company
    ''' name on the status label, turned red when no company is set. A failure is reported through
    ''' ErrorMsgWrite rather than stopping the page load.
    ''' </summary>
    Private Sub statBarSettings()

        Try
            ' Set to dark blue first so that only the no-company branch ends up red.
            lblStatus.Foreground = System.Windows.Media.Brushes.DarkBlue
            lblStatusUser.Text = "   User: " & My.Settings.UserName & " - " & UserRole.Name(My.Settings.UserType)
            lblStatusUser.ToolTip = "Last Login: " & My.Settings.UserLastLogin.ToString
            '==================================================================================
            If My.Settings.AccountName > "" Then
                lblStatus.Text = "Company: " & My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB

            ElseIf My.Settings.AccountName = "" Then
                ' Reached when the name is empty; Visual Basic string comparison treats Nothing as
                ' "", so an unset name lands here too.
                lblStatus.Foreground = System.Windows.Media.Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            End If

        Catch ex As Exception
            Dim strErrMsg As String = Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strErrMsg, ex.Message, True)

        End Try
    End Sub
#End Region

#Region "Menu"
    Private Sub mnuConnect_Click(sender As Object, e As EventArgs)
        '------------------------------------
        'This function changes the application database source
        '--------------------------------------

        Dim dlg As New frmAdmin
        ' Modal Windows Forms dialog: the page waits here until it closes, and it is disposed
        ' afterwards.
        Dim result As System.Windows.Forms.DialogResult = dlg.ShowDialog()

        'NB process the user option if required
        If result = System.Windows.Forms.DialogResult.OK Then

        End If
        dlg.Dispose()

    End Sub

    Private Sub mnuClose_Click(sender As Object, e As EventArgs)
        Try

            ' Returns to the previous page in the navigation journal when there is one. Otherwise,
            ' for example when this page was the first one shown, it navigates to HomePage.xaml,
            ' so the menu leaves the page either way.
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim backNav As System.Windows.Navigation.NavigationService
                backNav = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                backNav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)

        End Try
    End Sub
    Private Sub mnuExit_Click(sender As Object, e As EventArgs)

        ' Ends the whole application, not just this page.
        System.Windows.Application.Current.Shutdown()

    End Sub

    Private Sub mnuAdminHelp_Click(sender As Object, e As EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(sender As Object, e As EventArgs)
        Dim dlg As frmAbout = New frmAbout

        ' Show rather than ShowDialog, so the About window is modeless and the page stays usable.
        dlg.Show()
    End Sub
#End Region

#Region "Page Button Function"

    Private Sub btnHelp_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        '-----------------------------------------------------------------
        'This function has a drop down listbox on sever the options may be
        'a. help file
        'b.toggle screen navigation to side menu
        'd. print screen ( as displayed) this may be used to essentially prepare user docs
        'etc.
        'The drop down will change according to the content displayed in that page of the tab 
        '-----------------------------------------------------------------
        Dim dlg As New frmHelpDLG
        ' Also opened modeless.
        dlg.Show()
    End Sub

    Private Sub getHelpFile()
        Try

            Dim helpNav As System.Windows.Navigation.NavigationService
            helpNav = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ' manualURL must hold an absolute URI; a relative or malformed value makes the Uri
            ' constructor throw, which the catch reports.
            helpNav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strErrMsg As String = Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strErrMsg, ex.Message, True)
        End Try
    End Sub


    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        Try

            ' Same back-or-home logic as the Close menu.
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim backNav As System.Windows.Navigation.NavigationService
                backNav = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                backNav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            Dim strErrMsg As String = Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strErrMsg, ex.Message, True)

        End Try
    End Sub


    Private Sub btnExcelDatatable_Click(sender As Object, e As EventArgs)
        'this function takes the grid content and opens a sheet and prints the displayed colums to sheet
        Dim xls As New ExcelPrintData
        ' Requires the grid's DataSource to be a DataTable. DirectCast does no conversion, so any
        ' other source type throws here, and this method has no handler for it.
        xls.CopyToExcel(DirectCast(dgv1.DataSource, DataTable), "")
        '=========================================================================================
    End Sub

    Private Sub btnPrintDatatable_Click(sender As Object, e As EventArgs)
        'This function prints the grid content
        If dgv1.Rows.Count = 0 Then
            ' With an empty grid, no print dialog is shown and nothing is printed.
            Exit Sub

        End If
        printGrid()

    End Sub

    ''' <summary>
    ''' Sets up a portrait document titled with the selected tab's header, wires the page handler
    ''' and lets the user choose a printer. The row and page counters are reset only after OK, just
    ''' before Print, because printDoc_PrintPage reads and advances them on every page.
    ''' </summary>
    Private Sub printGrid()


        Dim pd As New System.Drawing.Printing.PrintDocument()
        pd.DefaultPageSettings.Landscape = False

        Dim myTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        pd.DocumentName = myTab.Header.ToString

        ' PrintPage is raised once per page until the handler leaves HasMorePages False.
        AddHandler pd.PrintPage, AddressOf printDoc_PrintPage

        Dim pdialog As New System.Windows.Forms.PrintDialog
        pdialog.Document = pd

        Dim result As System.Windows.Forms.DialogResult = pdialog.ShowDialog
        If result = System.Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            pd.Print()
        End If

    End Sub

    ''' <summary>
    ''' Draws one page: a heading block, a column header row, as many data rows as fit starting at
    ''' row lp, then a footer rule, the page number and a print stamp.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        '-------------------------------------------------------------
        'This proc prints  highlighted row or entire recordset
        '-------------------------------------------------------------
        Dim font As System.Drawing.Font
        Dim FontH As System.Drawing.Font
        Dim FontT As System.Drawing.Font


        Dim X, k, i, iMargin As Integer
        Try

            FontH = New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            FontT = New System.Drawing.Font("Arial", 10)
            font = New System.Drawing.Font("Arial", 7)

            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top
            ' lineHeight, from the 7 pt font, spaces the data rows, and lineHeightT, from the 10
            ' pt font, spaces the heading lines; both are in the page's graphics units.
            Dim lineHeight As Single = font.GetHeight(e.Graphics)
            Dim lineHeightT As Single = FontT.GetHeight(e.Graphics)

            '--------------------------------------------------------
            ' Print Heading Details
            '--------------------------------------------------------
            '--------------------------------------------------------------------
            e.Graphics.DrawString(My.Settings.AccountName, FontH, System.Drawing.Brushes.Black, leftMargin, topMargin)
            ' Two title-font lines below the company name leave a blank line before the page
            ' title.
            topMargin += lineHeightT
            topMargin += lineHeightT

            Dim myTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
            e.Graphics.DrawString(Title & " - " & myTab.Header.ToString, FontT, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += lineHeightT

            topMargin += lineHeight
            ' Prints the caption shown above the grid, which loadPage builds from the period, the
            ' record count and any total.
            e.Graphics.DrawString(txtCaptionText.Text, font, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += lineHeightT

            'Draw a line under the header

            Dim p1 As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Left, topMargin)
            Dim p2 As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Right, topMargin)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)
            topMargin += lineHeight
            '----------------------------------------------------------------------------------------
            'Print table
            '-----------------------------------------------------------------------------------------------
            Dim count As Integer = 0
            ' Counts only visible columns so that the printable width is split among the columns
            ' that will actually be drawn.
            For X = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(X).Visible = True Then
                    count = count + 1
                End If
            Next

            '-----------------------------------------------------------------------------------------
            'Print table column heading
            '-----------------------------------------------------------------------------------------------

            iMargin = e.MarginBounds.Right - e.MarginBounds.Left
            ' Each visible column gets an equal share of the margin width; for example, 650 units
            ' with 5 visible columns gives 130. The / operator yields a Double and Convert.ToInt32
            ' rounds it, so 650 / 6 = 108.33 becomes 108. With no visible columns the quotient is
            ' infinite, the conversion throws, and control goes to the catch.
            iMargin = Convert.ToInt32((iMargin / count))

            Dim stringFormat As New System.Drawing.StringFormat
            ' Header text too long for its slot is cut with an ellipsis instead of running into
            ' the next column.
            stringFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
            For i = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(i).Visible = True Then

                    Dim rect As New System.Drawing.RectangleF(leftMargin, topMargin, iMargin, lineHeight)

                    e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString, font, System.Drawing.Brushes.Black, rect, stringFormat)

                    leftMargin += iMargin
                End If
            Next
            'NB print table values

            topMargin += lineHeightT
            leftMargin = e.MarginBounds.Left

            ' Each printed row takes two data line heights. The rows that fit are therefore the
            ' space above a 25-unit footer band divided by twice lineHeight. The assignment to
            ' Integer rounds, so (1050 - 25 - 200) / 22 = 37.5 becomes 38.
            Dim fitsProc As Integer = (e.MarginBounds.Bottom - 25 - topMargin) / (lineHeight + lineHeight)
            k = 0
            While k < fitsProc

                ' lp carries over between pages, so this ends the page once the last grid row has
                ' been drawn.
                If lp = dgv1.Rows.Count Then
                    Exit While
                End If
                For i = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns(i).Visible = True Then

                        Dim rect As New System.Drawing.RectangleF(leftMargin, topMargin, iMargin, lineHeight)


                        ' This compares the column index, not the visible position, so only the
                        ' grid's final column, if it is visible, is drawn without trimming.
                        If i < dgv1.Columns.Count - 1 Then
                            stringFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            stringFormat.Trimming = System.Drawing.StringTrimming.None
                        End If

                        ' Date cells are reparsed from their displayed text and printed as short
                        ' dates, dropping any time part; empty date cells take the plain branch.
                        If dgv1.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(i).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgv1.Rows(lp).Cells(i).FormattedValue.ToString).ToShortDateString, font, System.Drawing.Brushes.Black, rect, stringFormat)
                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(i).FormattedValue.ToString, font, System.Drawing.Brushes.Black, rect, stringFormat)
                        End If

                        ' rect.Width equals iMargin, so this steps to the next column slot.
                        leftMargin += rect.Width

                    End If
                Next
                topMargin += lineHeight
                topMargin += lineHeight
                leftMargin = e.MarginBounds.Left



                k += 1
                ' k counts rows on this page, while lp counts rows across the whole document.
                lp += 1

            End While
            ' Requesting another page makes the print system call this handler again, which
            ' redraws the heading and continues from row lp.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If


            ' The footer rule sits 15 units above the bottom margin, inside the band that fitsProc
            ' kept free below the last row.
            Dim p3 As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim p4 As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p3, p4)

            ' pc was reset to 0 in printGrid, so the first page is numbered 1. The page number and
            ' the date stamp below are drawn at the bottom margin line itself, in the page's
            ' margin area.
            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, font, System.Drawing.Brushes.Black, System.Convert.ToSingle(e.MarginBounds.Right - 50), System.Convert.ToSingle(e.MarginBounds.Bottom))

            '-------------------------------------------------------------------------
            'Print system details in footer
            '-------------------------------------------------------------------------
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, font, System.Drawing.Brushes.Black, System.Convert.ToSingle(e.MarginBounds.Left), System.Convert.ToSingle(e.MarginBounds.Bottom))
            stringFormat.Dispose()
            FontH.Dispose()
            FontT.Dispose()
            font.Dispose()

        Catch ex As Exception
            Dim strErrMsg As String = Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strErrMsg, ex.Message, True)
        End Try

    End Sub

#End Region

#Region "Grid setup"
    ''' <summary>
    ''' Applied once on load: read-only cells, whole-row selection, no rows added or deleted by the
    ''' user, alternating white and AliceBlue rows, and columns filling the grid width.
    ''' </summary>
    Private Sub gridStyle()
        '------------------------------------------------------------
        'This proc applies the grid display settings
        '-------------------------------------------------------------------
        With dgv1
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

            ' loadPage clears the columns before each load, so automatic generation is what
            ' rebuilds them from the new data source.
            .AutoGenerateColumns = True '--- Allows the grid to display the containing bound column
            .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True

            '--- Assign row header style
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            '--- Assign column header style
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            '------------------------------------------------------------------------------
        End With
    End Sub
#End Region

#Region "User Data Override"


    ''' <summary>
    ''' Fires on any date change, including those made by the previous and next buttons. Before
    ''' Page_Loaded sets lf, the picker can change without starting a load.
    ''' </summary>
    Private Sub wfdateTimePicker_ValueChanged(sender As Object, e As EventArgs) Handles wfdateTimePicker.ValueChanged

        If lf = 0 Then
            Exit Sub
        End If

        Dim myTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(myTab.Name.ToString)
    End Sub

    Private Sub btnPrevious_Click(sender As Object, e As EventArgs)
        ' Only moves the date back one day; the ValueChanged handler above does the reload.
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(-1)
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(1)
    End Sub

    Private Sub ChkMonth_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Switching between day and month mode reloads the current tab, and Handled stops the
        ' click from bubbling further.
        If lf = 0 Then
            Exit Sub
        End If
        Dim myTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(myTab.Name.ToString)
        e.Handled = True
    End Sub


    Private Sub TabControl1_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        'act as default tab action proc  
        Dim myTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        ' There is no lf check here because loadPage checks it itself.
        loadPage(myTab.Name.ToString)
        ' SelectionChanged is a routed event, so selection changes bubbling up from controls
        ' inside the tabs reach this handler too; marking it handled stops it from going further
        ' up.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Works out a date range from the picker and month box, calls the remote service chosen by the
    ''' tab name and binds the result to the grid. It then writes a caption with the period, the row
    ''' count and, for the order tabs, a value total. Any failure restores the cursor and shows a
    ''' message box.
    ''' </summary>
    Private Sub loadPage(tabName As String)

        Try
            'activate Form load
            '---------------------
            If lf = 0 Then
                Exit Sub
            End If

            txtCaptionText.Text = "Status"
            ' Old columns are removed before rebinding so that one tab's columns never linger
            ' under another tab's data.
            dgv1.Columns.Clear()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            '-----------------------------------------------------------------------------
            'calculate date range based on month status
            '-----------------------------------------------------------------------------
            Dim lstartDate As Date
            Dim lendDate As Date

            ' IsChecked is a nullable Boolean. An unchecked box takes the single-day branch, while
            ' a checked or indeterminate box falls to the month branch, because a Nothing
            ' condition counts as false.
            If Not ChkMonth.IsChecked = True Then
                lstartDate = New Date(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day)
                ' A single day runs from 00:00:00 to 23:59:59 of the picked date.
                lendDate = New Date(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 23, 59, 59)
            Else
                Dim lyear As Integer = wfdateTimePicker.Value.Year
                Dim lmonth As Integer = wfdateTimePicker.Value.Month
                lstartDate = New Date(lyear, lmonth, 1)              'calculate the 1st day of the month
                Dim t As Integer = Date.DaysInMonth(lyear, lmonth)      'calculate last day of month get month end day with days in month funct
                ' Month mode spans the 1st at midnight to the last day at 23:59:59; for example,
                ' month 2 of a leap year gives the 1st to the 29th.
                lendDate = New Date(lyear, lmonth, t, 23, 59, 59)
            End If

            '---------------------------------------------------------------------
            '-----------------------------------------------------------------------

            Dim lQry As String = ""
            If tabName = "TabPageNewOrders" Then
                '======================================================================================
                'set menus items visible
                btnPDFOpen.Visibility = Windows.Visibility.Hidden

                ' Activator.GetObject only creates a remoting proxy for the object at locationURI
                ' and does not contact it. A connection failure therefore surfaces at the load
                ' call and lands in the catch.
                Dim srv As IreportsPlanning = DirectCast(Activator.GetObject(GetType(IreportsPlanning), locationURI), IreportsPlanning)

                Dim itemP As New dtDSParameters

                itemP.Date1 = lstartDate
                itemP.Date2 = lendDate
                itemP.strEntity = "count"
                itemP.AccountID = 0

                ' Binds the first table of the returned DataSet.
                dgv1.DataSource = srv.PeriodOrdersReceivedload(itemP, My.Settings.UserID, m_UserS).Tables(0)


                Dim lDec As Decimal
                Dim i As Integer
                ' Sums the "Item Value" cell of every row; lDec starts at 0, so an empty result
                ' shows 0.00. That column must exist in the result, or the Cells lookup throws.
                For i = 0 To dgv1.Rows.Count - 1
                    '---------------------------------
                    lDec = lDec + dgv1.Rows(i).Cells("Item Value").Value

                Next
                '=============================

                lQry = "    Total Value: " & My.Settings.CurrencySymbol & " " & lDec.ToString("N2")

                '=========================================================================================
            ElseIf tabName = "TabPageCurrentOrder" Then

                Dim srv As IorderEntry = DirectCast(Activator.GetObject(GetType(IorderEntry), locationURI), IorderEntry)

                ' Binds the whole return value, unlike the Tables(0) of the new-orders tab. The
                ' open-document button's visibility is not touched here, so it stays as the
                ' previous tab left it.
                dgv1.DataSource = srv.oeAckOrdersload(0, "count", My.Settings.UserID, m_UserS)

                Dim lDec As Decimal
                Dim i As Integer
                For i = 0 To dgv1.Rows.Count - 1
                    '---------------------------------
                    lDec = lDec + dgv1.Rows(i).Cells("Item Value").Value

                Next
                '=============================

                lQry = "    Net Sales Value: " & My.Settings.CurrencySymbol & " " & lDec.ToString("N2")

            ElseIf tabName = "TabPageDocuments" Then
                ' Only this tab shows the open-document button, which reads FilePath and
                ' DocumentName from the selected row.
                btnPDFOpen.Visibility = Windows.Visibility.Visible

                Dim srv As IBse = DirectCast(Activator.GetObject(GetType(IBse), locationURI), IBse)

                Dim item As New glExtTransactionsdata

                item.fromDate = lstartDate
                item.tillDate = lendDate
                item.intEntity2 = 3
                dgv1.DataSource = srv.loadDocsSent(item, My.Settings.UserID, m_UserS)

                ' The result must contain a Date column; it stays in the data but is hidden from
                ' view.
                dgv1.Columns("Date").Visible = False

            End If

            Dim lQry2 As String = ""
            ' Tab names that match no branch above skip loading but still get a caption with the
            ' current row count.
            If tabName = "TabPageDocuments" Then
                lQry2 = "    Document Records Found: " & dgv1.Rows.Count.ToString
            Else
                lQry2 = "    Item Records Found: " & dgv1.Rows.Count.ToString
            End If
            ' Compares with = False, so an indeterminate box again gets the month caption,
            ' matching the month range chosen above.
            If ChkMonth.IsChecked = False Then

                txtCaptionText.Text = wfdateTimePicker.Value.ToLongDateString & lQry2 & lQry

            Else
                ' Month mode captions show the month name and year, followed by the count and any
                ' total.
                txtCaptionText.Text = SharedFunctions.glPeriods.returnMonthName(wfdateTimePicker.Value.Month) & " " & wfdateTimePicker.Value.Year.ToString & lQry2 & lQry
            End If

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Catch ex As Exception
            ' The wait cursor must be cleared here too, since a failed load skips the reset above.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Dim strErrMsg As String = Title & ",  Error - unable to open file "
            System.Windows.Forms.MessageBox.Show("Error - unable to open file" & ex.Message.ToString, "File Open", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)

        End Try
        '--------------------------------------------------------------------------------------------
    End Sub

    Private Sub btnPDFOpen_Click(sender As Object, e As EventArgs)
        ' Acts on the first selected row only; with no selection, nothing happens.
        If dgv1.SelectedRows.Count = 0 Then
            Exit Sub
        ElseIf My.Computer.FileSystem.DirectoryExists(CStr(dgv1.SelectedRows.Item(0).Cells.Item("FilePath").Value)) = False Then
            System.Windows.Forms.MessageBox.Show("File path invalid", "File Open", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        Else
            Try
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Dim myProcess As New Process
                ' Joins folder and name with a backslash. When the shell starts it, which is the
                ' default in .NET Framework, the document opens in the program associated with its
                ' file type.
                Dim myProcessStartInfo As New ProcessStartInfo(dgv1.SelectedRows.Item(0).Cells.Item("FilePath").Value + "\" + dgv1.SelectedRows.Item(0).Cells.Item("DocumentName").Value)
                myProcess.StartInfo = myProcessStartInfo
                myProcess.Start()
                ' Disposing only frees the Process component; the opened program keeps running.
                myProcess.Dispose()

            Catch ex As Exception
                Dim strErrMsg As String = Title & ",  Error - unable to open file "
                System.Windows.Forms.MessageBox.Show("Error - unable to open file" & ex.Message.ToString, "File Open", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)

            End Try
        End If
    End Sub
#End Region

End Class
