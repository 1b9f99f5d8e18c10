' Shows inventory usage and surplus reports for a chosen day or month in a hosted WinForms grid,
' and lets the user export that grid to Excel or print it. Page load, tab changes, date-picker
' changes and the month checkbox all go through loadPage. loadPage works out the date range and
' tab mode, then loadUsage fetches a table from a remote report service at locationURI and binds
' it to dgv1. The lf flag keeps these handlers idle until Page_Loaded has styled the grid.
' Printing is paged: printGrid resets the row cursor lp and page counter pc, and
' printDoc_PrintPage advances them on each page it draws.
Imports System.Drawing.Printing
Imports rem_gen.dtDSParameters
Imports System.Data.SqlClient
Imports pmsPrintFunctions.ExcelPrintData
Imports System.Windows.Threading
Imports System.Windows.Controls

Public Class mas_main_page
    ''' <summary>
    ''' Remoting endpoint for the report services, built from the protocol, server and port settings
    ''' plus the fixed "/SrvMgr" path, so changing any of those settings changes where every report
    ''' call goes.
    ''' </summary>
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Value handed in through UserS and passed as the last argument of every remote report call.
    ''' </summary>
    Dim m_UserS As String
    ''' <summary>
    ''' lf stays 0 until Page_Loaded sets it to 1, and handlers that fire while the page is still
    ''' being built check it and return early. lp is the index of the next grid row to print and pc
    ''' the number of pages printed so far; both must survive between PrintPage calls.
    ''' </summary>
    Dim lf As Integer, valMethod As String, lp As Integer, pc As Integer
    ''' <summary>
    ''' Write-only, so the page can receive the value but never exposes it again.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        statBarSettings()
        gridStyle()
        ' lf must be set before loadPage, or loadPage would stop after updating control visibility
        ' and load no data.
        lf = 1
        Dim ti As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(ti.Name.ToString)
    End Sub
    Private Sub statBarSettings()
        Try
            lblStatus.Foreground = System.Windows.Media.Brushes.DarkBlue
            lblStatusUser.Text = "   User: " & My.Settings.UserName & " - " & UserRole.Name(My.Settings.UserType)
            lblStatusUser.ToolTip = "Last Login: " & My.Settings.UserLastLogin.ToString
            ' String comparison: any non-empty account name sorts above the empty string, so this
            ' branch shows the company and the ElseIf shows the red warning.
            If My.Settings.AccountName > "" Then
                lblStatus.Text = "Company: " & My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            ElseIf My.Settings.AccountName = "" Then
                lblStatus.Foreground = System.Windows.Media.Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            End If
        Catch ex As Exception
            Dim strError As String = Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The dialog result is not acted on; the form is disposed either way once it closes.
        Dim fa As New frmAdmin
        If fa.ShowDialog = Windows.Forms.DialogResult.OK Then

        End If
        fa.Dispose()
    End Sub
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Returns to the previous page when there is navigation history, otherwise falls back
            ' to the home page so the user is never left stranded.
            If Me.NavigationService.CanGoBack() = True Then
                Me.NavigationService.GoBack()
            Else
                Dim NavService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                NavService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim h As New frmHelpDLG
        h.Show()
    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ab As New frmAbout
        ab.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    Private Sub getHelpFile()
        Try
            Dim NavService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ' A malformed manualURL setting makes the Uri constructor throw, which is caught and
            ' reported below rather than crashing the page.
            NavService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Same close behaviour as the Close menu item: back when possible, otherwise the home
            ' page.
            If Me.NavigationService.CanGoBack() = True Then
                Me.NavigationService.GoBack()
            Else
                Dim NavService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                NavService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub gridStyle()
        With dgv1
            ' Full-row selection with user add and delete turned off, plus ReadOnly below, makes
            ' the grid a view only.
            .SelectionMode = Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = Windows.Forms.BorderStyle.None
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            ' Columns are generated from the bound table, so the "Stock" and "Back Orders" cells
            ' read in loadUsage depend on the column names the service returns.
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
        End With
    End Sub
    Private Sub wfdateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wfdateTimePicker.ValueChanged
        ' Ignore value changes made while the page initialises.
        If lf = 0 Then Exit Sub
        Dim ti As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(ti.Name.ToString)

    End Sub
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Changing Value raises ValueChanged, which reloads the current tab for the new day; the
        ' Next button works the same way.
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(-1)
    End Sub
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(1)
    End Sub
    Private Sub ChkMonth_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        Dim ti As TabItem
        ti = CType(TabControl1.SelectedItem, TabItem)
        loadPage(ti.Name.ToString)
        ' Marks the routed click as handled so it does not bubble further up the visual tree.
        e.Handled = True
    End Sub
    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If lf = 0 Then Exit Sub
        ' A wait cursor is set before the load; loadPage sets its own and restores the default
        ' when it finishes.
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Dim ti As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(ti.Name.ToString)
    End Sub
    ''' <summary>
    ''' Loads the report for the given tab. The surplus tab has no date range, so its date controls
    ''' are hidden and it passes "surplus" to the service; every other tab shows those controls and
    ''' passes an empty attribute.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        Dim strAtt As String = ""
        txtCaptionText.Text = "Status"
        ' Cleared before each load so the caption count reflects only the table just fetched.
        surplus = 0
        If tabName = "TabPageStockSurplus" Then
            wfDateHost.Visibility = Windows.Visibility.Hidden
            btnPrevious.Visibility = Windows.Visibility.Hidden
            btnNext.Visibility = Windows.Visibility.Hidden
            sep1.Visibility = Windows.Visibility.Hidden
            ChkMonth.Visibility = Windows.Visibility.Hidden
            strAtt = "surplus"
        Else
            wfDateHost.Visibility = Windows.Visibility.Visible
            btnPrevious.Visibility = Windows.Visibility.Visible
            btnNext.Visibility = Windows.Visibility.Visible
            sep1.Visibility = Windows.Visibility.Visible
            ChkMonth.Visibility = Windows.Visibility.Visible
        End If
        ' Visibility is updated even before the page has loaded, but data is fetched only once lf
        ' is set.
        If lf = 0 Then Exit Sub
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Dim dtd As DateTime, dtu As DateTime, yr As Integer, mh As Integer, days As Integer, y2 As Integer, m2 As Integer
        ' Day mode covers the picked day from 00:00:00 to 23:59:59. Month mode covers the whole
        ' calendar month: a picked value in a 30-day month gives the 1st at 00:00:00 to the 30th
        ' at 23:59:59.
        If Not ChkMonth.IsChecked = True Then
            dtd = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 0, 0, 0)
            dtu = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 23, 59, 59)
        Else
            yr = wfdateTimePicker.Value.Year
            mh = wfdateTimePicker.Value.Month
            dtd = New DateTime(yr, mh, 1, 0, 0, 0)
            y2 = wfdateTimePicker.Value.Year
            m2 = wfdateTimePicker.Value.Month
            ' DaysInMonth accounts for month length and leap years, so the range never names a day
            ' the month does not have.
            days = DateTime.DaysInMonth(y2, m2)
            dtu = New DateTime(y2, m2, days, 23, 59, 59)
        End If
        loadUsage(strAtt, dtd, dtu)
        If tabName = "TabPageStockSurplus" Then
            txtCaptionText.Text = "Surplus Items on Order: " & surplus.ToString
        End If
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Count of surplus rows found by the most recent load of the surplus tab, shown in the caption
    ''' by loadPage.
    ''' </summary>
    Dim surplus As Integer
    ''' <summary>
    ''' The date range and attribute are packed into a parameter object for the remote call, and the
    ''' result is bound to the grid. For the surplus tab, each row is then checked and flagged.
    ''' </summary>
    Private Sub loadUsage(ByVal attrib As String, ByVal fromdate As DateTime, ByVal tillDate As DateTime)
        Try
            Dim dt As rem_gen.dtDSParameters = New rem_gen.dtDSParameters
            dt.Date1 = fromdate
            dt.Date2 = tillDate
            dt.strEntity = attrib
            ' Activator.GetObject returns a remoting proxy for the URI without contacting the
            ' server; connection failures surface at the Usage call and are reported by the Catch
            ' below.
            Dim ur As rem_gen.IinvReports = Activator.GetObject(GetType(rem_gen.IinvReports), locationURI)
            ' The result is copied before binding, so the grid holds its own table instead of the
            ' one the service returned.
            dgv1.DataSource = ur.Usage(dt, attrib, My.Settings.UserID, m_UserS).Copy
            If attrib = "surplus" Then
                surplus = 0
                For i1 As Integer = 0 To dgv1.Rows.Count - 1
                    ' A row counts as surplus only when both Stock and Back Orders are above zero.
                    If dgv1.Rows(i1).Cells("Stock").Value > 0 And dgv1.Rows(i1).Cells("Back Orders").Value > 0 Then
                        surplus += 1
                        ' Stock minus back orders. For example, Stock 3 and Back Orders 5 give -2,
                        ' so the cell reads "Surplus order: 2". Stock 5 and Back Orders 2 give 3,
                        ' so it reads just "Surplus order".
                        Dim res As Integer = (dgv1.Rows(i1).Cells("Stock").Value - dgv1.Rows(i1).Cells("Back Orders").Value)
                        If res < 0 And Math.Abs(res) > 0 Then
                            ' ErrorText makes the grid show an error icon in the cell, with this
                            ' text as its tooltip.
                            dgv1.Rows(i1).Cells("Back Orders").ErrorText = "Surplus order" & ": " & Math.Abs(res).ToString
                        Else
                            dgv1.Rows(i1).Cells("Back Orders").ErrorText = "Surplus order"
                        End If

                    End If
                Next
            End If
        Catch ex As Exception
            Dim strErr As String = Title & ",unable to load item usage analysis report"
            ErrorMsgWrite.WriteMsg(strErr, ex.Message, True)
        End Try
    End Sub
    Private Sub loadDailyOrdersReceived(ByVal fromdate As DateTime, ByVal tillDate As DateTime)
        ' Same lf guard as the event handlers: nothing is fetched before the page has loaded.
        If lf = 0 Then Exit Sub
        Try
            Dim ii As rem_gen.IreportsPlanning = Activator.GetObject(GetType(rem_gen.IreportsPlanning), locationURI)
            Dim dt As rem_gen.dtDSParameters = New rem_gen.dtDSParameters
            dt.Date1 = fromdate
            dt.Date2 = tillDate
            dt.strEntity = "count"
            dt.AccountID = 0
            ' Binds the first table of the returned data set; AccountID 0 is sent with the "count"
            ' entity.
            dgv1.DataSource = ii.PeriodOrdersReceivedload(dt, My.Settings.UserID, m_UserS).Tables(0)

        Catch ex As Exception
            Dim strErr As String = Title & " , Error - Unable to load orders received report"
            ErrorMsgWrite.WriteMsg(strErr, ex.Message, True)
        End Try
    End Sub
    Private Sub loadDebitCredit(ByVal fromdate As DateTime, ByVal tillDate As DateTime)
        If lf = 0 Then Exit Sub
        Try
            Dim ii As rem_gen.IinvReports = Activator.GetObject(GetType(rem_gen.IinvReports), locationURI)
            Dim dt As rem_gen.dtDSParameters = New rem_gen.dtDSParameters
            dt.Date1 = fromdate
            dt.Date2 = tillDate
            dt.strEntity = "count"
            ' Binds whatever the service returns directly, without taking a copy.
            dgv1.DataSource = ii.loadDebitCredit(dt, My.Settings.UserID, m_UserS)
        Catch ex As Exception
            Dim strErr As String = Title & " , Error - Unable to load debit credits report"
            ErrorMsgWrite.WriteMsg(strErr, ex.Message, True)
        End Try
    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim xcopy As New pmsPrintFunctions.ExcelPrintData
        ' Exports whatever is currently bound to the grid, so it matches the last report loaded.
        xcopy.CopyToExcel(dgv1.DataSource, "")
    End Sub
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' An empty grid is not printed.
        If dgv1.Rows.Count = 0 Then Exit Sub
        printGrid()
    End Sub
    Private Sub printGrid()
        Dim dPage As New PrintDocument
        dPage.DefaultPageSettings.Landscape = False
        Dim ti As TabItem = CType(TabControl1.SelectedItem, TabItem)
        ' The selected tab's name becomes the print job name.
        dPage.DocumentName = ti.Name.ToString
        AddHandler dPage.PrintPage, AddressOf printDoc_PrintPage
        Dim hDlg As New Windows.Forms.PrintDialog
        hDlg.Document = dPage
        Dim hResult As Windows.Forms.DialogResult = hDlg.ShowDialog
        If hResult = Windows.Forms.DialogResult.OK Then
            ' Both counters persist across PrintPage calls, so they are reset here; without the
            ' reset, a second print would start after the last row and number its pages from where
            ' the earlier job stopped.
            lp = 0
            pc = 0
            dPage.Print()
        End If
    End Sub
    ''' <summary>
    ''' Draws one page: company name, tab header and status caption, a rule line, column headers,
    ''' then as many rows as fit starting at lp. It then sets HasMorePages from lp so the print
    ''' document calls it again for the rest, and ends with a footer showing page number, print time
    ''' and user.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As System.Object, ByVal e As PrintPageEventArgs)
        Dim i As Integer
        Dim colCount As Integer
        Try
            Dim headFont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim titleFont As New System.Drawing.Font("Arial", 10)
            Dim smallFont As New System.Drawing.Font("Arial", 7)
            Dim x As Single = e.MarginBounds.Left
            Dim y As Single = e.MarginBounds.Top
            Dim smallHeight As Single = smallFont.GetHeight(e.Graphics)
            Dim titleHeight As Single = titleFont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, headFont, System.Drawing.Brushes.Black, x, y)
            y += titleHeight
            y += smallHeight
            Dim ti As TabItem = CType(TabControl1.SelectedItem, TabItem)
            e.Graphics.DrawString(ti.Header.ToString, titleFont, System.Drawing.Brushes.Black, x, y)
            y += titleHeight
            y += smallHeight
            e.Graphics.DrawString("status: " & txtCaptionText.Text, smallFont, System.Drawing.Brushes.Black, x, y)
            y += titleHeight
            Dim lineStart As New System.Drawing.Point(e.MarginBounds.Left, CInt(y))
            Dim lineEnd As New System.Drawing.Point(e.MarginBounds.Right, CInt(y))
            e.Graphics.DrawLine(System.Drawing.Pens.Black, lineStart, lineEnd)
            y += smallHeight
            ' Every column gets an equal share of the margin width. For example, 650 units across
            ' 5 columns gives 130 each.
            Dim colWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            For i = 0 To dgv1.Columns.Count - 1
                colCount += 1
            Next
            ' colCount equals dgv1.Columns.Count, because the loop above adds one per column.
            colWidth = CInt(colWidth / colCount)
            For i = 0 To dgv1.Columns.Count - 1
                e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString, smallFont, System.Drawing.Brushes.Black, x, y)
                x += colWidth
            Next
            y += titleHeight
            x = e.MarginBounds.Left
            Dim sf As New System.Drawing.StringFormat
            ' Each printed row advances y by two small-font heights, so the space left above a
            ' 25-unit footer band is divided by that step. For example, 500 units left with a
            ' height of 11 gives 500 / 22 ≈ 22.7, which CInt rounds to 23 rows.
            Dim linesPerPage As Single = CInt((e.MarginBounds.Bottom - 25 - y) / (smallHeight + smallHeight))
            Dim lineCount As Integer = 0
            While lineCount < linesPerPage
                ' Stops early on the last page once every row has been printed.
                If lp = dgv1.Rows.Count Then Exit While
                For i = 0 To dgv1.Columns.Count - 1
                    Dim cellRect As New System.Drawing.RectangleF(x, y, colWidth, smallHeight)
                    ' Text in inner columns ends with an ellipsis when it overflows its cell,
                    ' while the last column is drawn without trimming.
                    If i < dgv1.Columns.Count - 1 Then
                        sf.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                    Else
                        sf.Trimming = System.Drawing.StringTrimming.None
                    End If
                    e.Graphics.DrawString(dgv1.Rows(lp).Cells(i).Value.ToString, smallFont, System.Drawing.Brushes.Black, cellRect, sf)
                    x += colWidth
                Next
                y += smallHeight
                y += smallHeight
                x = e.MarginBounds.Left
                lineCount += 1
                ' lp is a field, so the next page continues from the first row not yet printed.
                lp += 1
            End While
            ' HasMorePages makes the print document raise PrintPage again; it stays true while
            ' rows remain after this page.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            Dim footStart As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim footEnd As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, footStart, footEnd)
            pc += 1
            ' pc was incremented just above, so the first page prints as page 1.
            e.Graphics.DrawString("Page: " & pc.ToString, smallFont, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, smallFont, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' The drawing objects made for this page are released before the next page creates new
            ' ones.
            sf.Dispose()
            headFont.Dispose()
            titleFont.Dispose()
            smallFont.Dispose()
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

End Class
