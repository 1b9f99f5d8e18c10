' Lets a user review order lines in three grid tabs, restores the user's saved page settings from
' the registry, and prints or exports to Excel whichever tab is selected. Page_Loaded loads search
' history, reference attributes and grid styles first, then reads each saved value (filter flag,
' PDF file path, delivery time, notes, print position, copies) from the current user's key named
' after the page, and finally calls findIndex with the first search index. Printing uses a
' WinForms PrintDocument: a setup method shows the print dialog, resets the shared row and page
' counters, and the PrintPage handler draws one page per call until every grid row is out.
Imports System
Imports System.Windows
Imports System.IO
Imports System.IO.Path
Imports System.Web
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Navigation
Imports System.Windows.Shapes
Imports SharedFunctions
Imports Microsoft.Win32
Imports System.Data
Imports System.Data.SqlClient
Imports rem_gen_rfc


Partial Public Class pur_backorders_print_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Preview grid data; the table is given the name "order_lines".
    ''' </summary>
    Private dtPreview As New DataTable("order_lines")
    Private dtLoad As New DataTable
    Private locationURI As String = My.Settings.ConnectProtocol.ToString() + "://" + My.Settings.ConnectServer.ToString() + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    Private prFilename As String  'parameter passed by calling screen
    Private prPath As String    'parameter passed by calling screen
    ''' <summary>
    ''' Restored from the registry on load and shown in the file path label and tooltip; stays empty
    ''' when no value is saved.
    ''' </summary>
    Dim filepath As String = ""
    Dim fullPath As String = ""
    Private dsoeAttributesCache As New DataSet   'OEattributes table  - reference data
    Dim dtAddCodes As New DataTable
    Private dtIndex As New DataTable
    Dim semail As New purchaseEmail
    Private dtCurrent As New DataTable

    ''' <summary>
    ''' The value can only be set, not read back through this property; it is stored in m_UserS.
    ''' </summary>
    Public WriteOnly Property UserS() As String   'passed as parameter when calling page
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' The layout comes from pur_backorders_print_page.xaml, which InitializeComponent loads.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Load order matters: reference data and grid styles come before the registry reads, and
    ''' findIndex runs last so the restored settings are already on the controls. An exception from
    ''' any of the first four loads skips every later step and is reported instead.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Loaded

        statBarSettings()

        Try
            loadSearchHistory()
            loadoeAttributes()
            setdgvPrint_style()
            setdgvPreview_style()

            ' Each saved value is read in its own Try, so a bad or missing value leaves only that
            ' control at its default and the remaining reads still run.
            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                ' The key is opened read-only; when it does not exist OpenSubKey gives Nothing and
                ' the control keeps its current state.
                regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, False)
                If Not (regKey Is Nothing) Then
                    ' A missing "filter" value reads as 0.
                    Dim fValue As Integer = CType(regKey.GetValue("filter", 0), Integer)
                    regKey.Close()
                    chkSearchBy.IsChecked = fValue
                End If
            Catch ex As Exception
                'do nothing
            End Try

            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, False)
                If Not (regKey Is Nothing) Then
                    filepath = CType(regKey.GetValue("filepath", ""), String)
                    regKey.Close()
                End If
            Catch ex As Exception
                filepath = ""
            End Try
            lblpdfFilepath.Text = "filepath: " + filepath


            btnFilePath.ToolTip = "filepath: " + filepath
            ' "1000" survives only when the page's key is absent; if the key exists but has no
            ' DeliveryTime value, the default "0800" from GetValue replaces it.
            txtDeliveryTime.Text = "1000"

            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, False)
                If Not (regKey Is Nothing) Then
                    txtDeliveryTime.Text = CType(regKey.GetValue("DeliveryTime", "0800"), String)
                    regKey.Close()
                End If
            Catch ex As Exception
                txtDeliveryTime.Text = "0800"
            End Try

            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, False)
                If Not (regKey Is Nothing) Then
                    txtNotes.Text = CType(regKey.GetValue("Notes", ""), String)
                    regKey.Close()
                End If
            Catch ex As Exception
                txtNotes.Text = ""
            End Try


            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, False)
                If Not (regKey Is Nothing) Then
                    ' The saved position picks the index of cmbPrintAcrobat; a missing value gives
                    ' index 0.
                    Dim posValue As Object = regKey.GetValue("position", 0)
                    regKey.Close()
                    cmbPrintAcrobat.SelectedIndex = CType(posValue, Integer)
                End If
            Catch ex As Exception
                'do nothing
            End Try

            ' Set before the registry read so one copy is printed when the key is absent.
            NumericPrintCopies.Text = 1  ' default if blank from registry
            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, False)
                If Not (regKey Is Nothing) Then
                    NumericPrintCopies.Text = CType(regKey.GetValue("copies", 1), String)
                    regKey.Close()
                End If
            Catch ex As Exception
                NumericPrintCopies.Text = 1 ' default if blank from registry
            End Try

            ' Falls back to "0" when the search index combo has no entries; otherwise the first
            ' entry is used.
            Dim StartIndex As String = "0"
            If cmbSearchIndex.Items.Count > 0 Then    ' if no search default to 0
                StartIndex = cmbSearchIndex.Items.Item(0).ToString   ' first row in cmb oe attributes
            End If
            lf = 1   'set xml load flag = 1, includes sender name
            findIndex(StartIndex)

        Catch ex As Exception
            ' Any failure during loading is reported with the page title so the user knows which
            ' page failed.
            Dim sFormName As String = Me.Title + " , Error  - unable to load form "
            ErrorMsgWrite.WriteMsg(sFormName, ex.Message, True)

        End Try

    End Sub
    Private Sub statBarSettings()
        ' do NOT set status bar text here  if not set in xaml or code

    End Sub

    ''' <summary>
    ''' Shows the admin dialog modally; its result is not acted on here, and the dialog is disposed
    ''' after it closes.
    ''' </summary>
    Private Sub mnuConnect_Click(sender As Object, e As EventArgs)
        Dim AdminWin As New frmAdmin

        If AdminWin.ShowDialog = Forms.DialogResult.OK Then
            'data saved to registry keys - ignore, done in OK command
        End If
        AdminWin.Dispose()

    End Sub
    ''' <summary>
    ''' Returns to the previous page in the navigation history, or to HomePage.xaml when there is
    ''' none.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack() Then
                NavigationService.GoBack()
            Else
                Dim navigator As NavigationService = NavigationService.GetNavigationService(Me)
                navigator.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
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
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim AboutWin As New frmAbout
        AboutWin.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnHelp.Click
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Opens the manual address from settings as an absolute URI in this page's navigation service;
    ''' a bad or unreachable address is reported rather than thrown.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim navigator As NavigationService = NavigationService.GetNavigationService(Me)
            navigator.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim sFormName As String = Me.Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(sFormName, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Behaves the same as the Close menu item: back in history, else home page.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            If NavigationService.CanGoBack() Then
                NavigationService.GoBack()
            Else
                Dim navigator As NavigationService = NavigationService.GetNavigationService(Me)
                navigator.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim sFormName As String = Me.Title + " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(sFormName, ex.Message, True)
        End Try
    End Sub
    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExcelDatatable.Click
        ' The tab is found by its Name string, so renaming a tab in the XAML means
        ' these buttons quietly do nothing for it.
        Dim currentTab As TabItem = TabControl1.SelectedItem
        If currentTab.Name.ToString = "TabPageReleaseLines" Then
            Dim ep As New pmsPrintFunctions.ExcelPrintData
            ep.CopyToExcel(dgvPrint.DataSource, "")
        ElseIf currentTab.Name.ToString = "TabPagePreviewLines" Then
            Dim ep As New pmsPrintFunctions.ExcelPrintData
            ep.CopyToExcel(dgvPreview.DataSource, "")
        ElseIf currentTab.Name.ToString = "TabPagePrintedOrders" Then
            Dim ep As New pmsPrintFunctions.ExcelPrintData
            ep.CopyToExcel(dgvCurrent.DataSource, "")
        End If
    End Sub
    ''' <summary>
    ''' Chooses the print routine by the selected tab's Name, the same way the Excel button does.
    ''' </summary>
    Private Sub btnPrintDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrintDatatable.Click

        Dim currentTab As TabItem = TabControl1.SelectedItem
        If currentTab.Name.ToString = "TabPageReleaseLines" Then
            dgvOrderLinesToPrint()
        ElseIf currentTab.Name.ToString = "TabPagePreviewLines" Then
            dgvPreviewPrint()
        ElseIf currentTab.Name.ToString = "TabPagePrintedOrders" Then
            dgvCurrentPrint()
        End If
    End Sub
    ''' <summary>
    ''' Builds a landscape print job titled with the page title and prints it only when the user
    ''' confirms the print dialog.
    ''' </summary>
    Private Sub dgvOrderLinesToPrint()

        Dim printDoc As New System.Drawing.Printing.PrintDocument
        printDoc.DefaultPageSettings.Landscape = True
        Dim currentTab As TabItem = TabControl1.SelectedItem
        printDoc.DocumentName = Me.Title
        ' PrintDocument raises PrintPage once per page; the handler decides whether another page
        ' follows.
        AddHandler printDoc.PrintPage, AddressOf dgvOrderLinesToPrint_PrintPage

        Dim printDia As New System.Windows.Forms.PrintDialog
        printDia.Document = printDoc
        Dim result As System.Windows.Forms.DialogResult = printDia.ShowDialog()

        If (result = System.Windows.Forms.DialogResult.OK) Then
            ' Both counters must be reset before Print because the handler resumes from their
            ' values on each page, so a second print run would otherwise start past the last row.
            lp = 0    ' set global variable for print routine
            pc = 0
            printDoc.Print()
        End If

    End Sub
    ''' <summary>
    ''' Draws one page of the release lines grid: account name and page title, the tab header and
    ''' selected account, a rule, the visible column headers, then as many rows as fit, and a footer
    ''' with page number, time and user.
    ''' </summary>
    Private Sub dgvOrderLinesToPrint_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Try
            Dim font As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim fontValue As New System.Drawing.Font("Arial", 10)
            Dim fontHeader As New System.Drawing.Font("Arial", 7)

            Dim left As Single = e.MarginBounds.Left
            Dim top As Single = e.MarginBounds.Top


            Dim rowHeaderHeight As Single = fontHeader.GetHeight(e.Graphics)
            Dim rowValueHeight As Single = fontValue.GetHeight(e.Graphics)


            ' print report title
            e.Graphics.DrawString(My.Settings.AccountName, font, System.Drawing.Brushes.Black, left, top)
            top += rowValueHeight
            top += rowValueHeight

            ' now print header (column names)
            Dim currentTab As TabItem = TabControl1.SelectedItem
            e.Graphics.DrawString(Me.Title.ToString, fontValue, System.Drawing.Brushes.Black, left, top)
            top = top + rowValueHeight

            top += rowHeaderHeight
            e.Graphics.DrawString(currentTab.Header.ToString, fontHeader, System.Drawing.Brushes.Black, left, top)
            top += rowValueHeight
            ' Shows "All Suppliers" when the all-suppliers box is checked, otherwise the account
            ' chosen in the combo.
            If chkViewAllSuppliers.IsChecked Then
                e.Graphics.DrawString("account: All Suppliers", fontHeader, System.Drawing.Brushes.Black, left, top)
            Else
                e.Graphics.DrawString("account:  " + cmbAccountIDs.Text, fontHeader, System.Drawing.Brushes.Black, left, top)
            End If
            top += rowValueHeight

            Dim leadingPoint As New System.Drawing.Point(e.MarginBounds.Left, CInt(top))
            Dim trailingPoint As New System.Drawing.Point(e.MarginBounds.Right, CInt(top))
            ' start print rows
            e.Graphics.DrawLine(System.Drawing.Pens.Black, leadingPoint, trailingPoint)
            top += rowHeaderHeight

            'column headers - draw line
            Dim col As Integer  ' first need number of columns to print
            ' Only visible columns share the page width, so hidden grid columns take no space.
            Dim numCol As Integer = 0
            For col = 0 To dgvPrint.Columns.Count - 1
                If dgvPrint.Columns(col).Visible Then      'only count visible columns
                    numCol += 1
                End If
            Next
            Dim colWidth As Integer
            colWidth = e.MarginBounds.Right - e.MarginBounds.Left   'this seems to match total width of form
            ' The printable width is split evenly: a margin width of 1000 units with 5 visible
            ' columns gives 200 units per column.
            colWidth = CInt(colWidth / numCol)  ' find average column width in x-units

            For col = 0 To dgvPrint.Columns.Count - 1
                If dgvPrint.Columns(col).Visible Then      'only print visible columns
                    e.Graphics.DrawString(dgvPrint.Columns(col).HeaderText.ToString, fontHeader, System.Drawing.Brushes.Black, left, top)
                    left += colWidth
                End If
            Next
            top += rowValueHeight   ' have written out header
            left = e.MarginBounds.Left      ' reset to print new row of data

            'wrap text
            Dim stringFormat As New System.Drawing.StringFormat()

            'now write out data - row by row
            Dim cntOfRows As Single = CInt((e.MarginBounds.Bottom - 25 - top) / (rowHeaderHeight + rowHeaderHeight))  ' max num of lines to print in x-units has problem if datatype is single
            ' Rows per page come from the space left below the headers, less 25 units kept for the
            ' footer, divided by two header heights per row; with Bottom 800, top 300 and a header
            ' height of 12.5 this is 475 / 25 = 19 rows.
            Dim printCount As Integer = 0

            'loop row by row for each row in table   'reset global lp outside operation
            While printCount < cntOfRows
                ' Stops as soon as the last grid row has been drawn, even if the page still has
                ' room.
                If lp = dgvPrint.Rows.Count Then Exit While
                For col = 0 To dgvPrint.Columns.Count - 1
                    If dgvPrint.Columns(col).Visible Then
                        Dim NewRect As New System.Drawing.RectangleF(left, top, colWidth, rowHeaderHeight)

                        ' Cells are cut with an ellipsis when wider than their column, except
                        ' cells in the grid's last column, which are not trimmed.
                        If col < dgvPrint.Columns.Count - 1 Then
                            stringFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            stringFormat.Trimming = System.Drawing.StringTrimming.None
                        End If

                        'write out cell.value ensure format not underlying value formatting
                        ' ugly structures to fit type
                        If dgvPrint.Rows(lp).Cells(col).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPrint.Rows(lp).Cells(col).FormattedValue) <> "" Then
                            ' Date cells are parsed back from their displayed text and printed as
                            ' short dates; empty date cells fall through to the plain text branch.
                            e.Graphics.DrawString(DateTime.Parse(dgvPrint.Rows(lp).Cells(col).FormattedValue.ToString).ToShortDateString, fontHeader, System.Drawing.Brushes.Black, NewRect, stringFormat)
                        Else
                            e.Graphics.DrawString(dgvPrint.Rows(lp).Cells(col).FormattedValue.ToString, fontHeader, System.Drawing.Brushes.Black, NewRect, stringFormat)
                        End If

                        left += colWidth
                    End If
                Next
                ' go to next row in grid
                top = top + rowHeaderHeight
                ' Each row advances by two header heights, which matches the divisor used for the
                ' rows-per-page count.
                top = top + rowHeaderHeight    ' change from 1 line
                left = e.MarginBounds.Left
                printCount = printCount + 1
                lp = lp + 1
            End While


            ' When more lines to print, HasMorePages property set to true to generate a new page.
            If lp < dgvPrint.Rows.Count Then
                ' Setting HasMorePages makes PrintDocument call this handler again, and drawing
                ' continues from the row where this page stopped.
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            'line
            Dim lpoint As New System.Drawing.Point(e.MarginBounds.Left, (e.MarginBounds.Bottom - 15))
            ' Footer rule sits 15 units above the bottom margin, inside the 25 units reserved when
            ' counting rows.
            Dim rpoint As New System.Drawing.Point(e.MarginBounds.Right, (e.MarginBounds.Bottom - 15))
            e.Graphics.DrawLine(System.Drawing.Pens.Black, lpoint, rpoint)

            pc = pc + 1   ' print page count
            ' The page number is counted here per drawn page, so the first page shows "Page: 1"
            ' after the reset before Print.
            e.Graphics.DrawString("Page: " + pc.ToString, fontHeader, System.Drawing.Brushes.Black, (e.MarginBounds.Right - 50), (e.MarginBounds.Bottom))
            e.Graphics.DrawString(" Date Printed: " + Now + "  Printed by: " + My.Settings.UserName, fontHeader, System.Drawing.Brushes.Black, e.MarginBounds.Left, (e.MarginBounds.Bottom))
            ' Fonts and format created for this page are released once the page is drawn.
            stringFormat.Dispose()
            font.Dispose()
            fontValue.Dispose()
            fontHeader.Dispose()

        Catch ex As Exception
            Dim sFormName As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(sFormName, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Same set-up as the release lines print, but for the preview grid and its own PrintPage
    ''' handler, again resetting both counters only when the dialog is confirmed.
    ''' </summary>
    Private Sub dgvPreviewPrint()

        Dim printDoc As New System.Drawing.Printing.PrintDocument
        printDoc.DefaultPageSettings.Landscape = True
        printDoc.DocumentName = Me.Title
        AddHandler printDoc.PrintPage, AddressOf dgvPreviewPrint_PrintPage

        Dim printDia As New System.Windows.Forms.PrintDialog
        printDia.Document = printDoc
        Dim result As System.Windows.Forms.DialogResult = printDia.ShowDialog()

        If (result = System.Windows.Forms.DialogResult.OK) Then
            lp = 0    ' set global variable for print routine
            pc = 0
            printDoc.Print()
        End If

    End Sub
End Class
