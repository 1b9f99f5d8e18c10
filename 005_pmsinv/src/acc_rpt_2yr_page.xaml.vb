' Shows, for the account type picked in cmbFilter and the month picked in wfdateTimePicker, a
' status table that a remote service at locationURI returns, bound to the Windows Forms grid dgv1.
' Page_Loaded fills the type list from the remote GL service and styles the grid. It then sets lf
' to 1 and loads the first table. After that, every filter change, date change or Previous/Next
' click goes through loadPage, which rebuilds the month range, refetches the table and rewrites
' the caption. The grid can be copied to Excel, printed across several pages by
' printDoc_PrintPage, or opened row by row in a GeneralLedgerWindow dialog.
Imports rem_inv
Imports rem_gen
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Navigation
Imports System.Web
Imports System.IO
Imports System.Windows.Documents
Imports System.Data.SqlClient
Imports Drawing = System.Drawing
Partial Public Class acc_rpt_2yr_page
    Inherits Page
    Private locationURI As String
    ''' <summary>
    ''' Index of the next grid row to print; printGrid resets it to 0, and printDoc_PrintPage
    ''' advances it per row so a later page resumes where the previous one stopped.
    ''' </summary>
    Private lp As Integer
    ''' <summary>
    ''' Printed page number; reset by printGrid and increased once at the end of every PrintPage
    ''' call.
    ''' </summary>
    Private pc As Integer
    Private m_UserS As String
    ''' <summary>
    ''' Load gate: it stays 0 until Page_Loaded sets it to 1, and loadPage and both change handlers
    ''' return at once while it is 0, so events raised during setup do not query the service early.
    ''' </summary>
    Private lf As Integer
    Private currSymbol As String
    ''' <summary>
    ''' Rows come back in the same order they were added to cmbFilter, which lets loadPage find the
    ''' TypeID by the combo's SelectedIndex.
    ''' </summary>
    Private dtAccountType As New DataTable
   
    ''' <summary>
    ''' Passed to every remote call and to the ledger dialog, so it must be set before the page
    ''' raises Loaded.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    Sub New()
        locationURI = My.Settings.ConnectProtocol.ToString() + "://" + My.Settings.ConnectServer.ToString() + ":" + My.Settings.ConnectPort.ToString() + "/SrvMgr"
        currSymbol = My.Settings.CurrencySymbol
        ' This call is required by the Windows Form Designer.
        InitializeComponent()


    End Sub

    ''' <summary>
    ''' The order matters: the types must be loaded before loadPage, which indexes dtAccountType,
    ''' and lf is set only after cmbFilter.SelectedIndex = 0 has fired its event, so that event does
    ''' not trigger a load.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        statBarSettings()
        loadTypeandCurrency()
        gridStyle()
        lf = 1
        loadPage()
    End Sub
   
    Private Sub statBarSettings()
        Try


        Catch ex As Exception
            Dim strError As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try
    End Sub
    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim frm As New frmAdmin

        Dim ret As System.Windows.Forms.DialogResult
        ret = frm.ShowDialog()
        If ret = System.Windows.Forms.DialogResult.OK Then

        End If
        frm.Dispose()

    End Sub
    ''' <summary>
    ''' Returns to the previous page when there is history, otherwise to HomePage.xaml; btnOK_Click
    ''' follows the same route.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try


            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim objns As NavigationService = NavigationService.GetNavigationService(Me)
                objns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub
    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myfrmAbout As New frmAbout
        myfrmAbout.Show()

    End Sub
    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates this page's own frame to the absolute manualURL; a malformed setting makes the Uri
    ''' constructor throw, and the catch logs it.
    ''' </summary>
    Private Sub getHelpFile()
        Try


            Dim helpService As NavigationService = NavigationService.GetNavigationService(Me)
            Dim helpurl As New Uri(My.Settings.manualURL)


            helpService.Navigate(helpurl, UriKind.Absolute, True)
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try


            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim objns As NavigationService = NavigationService.GetNavigationService(Me)
                objns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' The cast relies on loadPage having bound a DataTable to dgv1.DataSource.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim prt As New pmsPrintFunctions.ExcelPrintData
        ' We'll print the dataset table 0 
        prt.CopyToExcel(CType(dgv1.DataSource, DataTable), "")

    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        printGrid()
    End Sub
    ''' <summary>
    ''' lp and pc are reset only when the dialog returns OK, so each confirmed run starts at row 0
    ''' and page 1; the handler is attached to a new document on every call.
    ''' </summary>
    Private Sub printGrid()
        Dim docprn As New Drawing.Printing.PrintDocument
        With docprn
            .DefaultPageSettings.Landscape = False

            .DocumentName = Me.Title

            AddHandler docprn.PrintPage, AddressOf printDoc_PrintPage

            Dim dlg As New System.Windows.Forms.PrintDialog
            dlg.Document = docprn
            Dim HDResult As System.Windows.Forms.DialogResult = dlg.ShowDialog()
            If HDResult = Windows.Forms.DialogResult.OK Then
                lp = 0
                pc = 0
                docprn.Print()
            End If
        End With
    End Sub

    ''' <summary>
    ''' PrintDocument calls this handler once per page. Each call draws a header block, then as many
    ''' rows as fit from index lp, then a footer. It sets HasMorePages while rows remain, so the
    ''' next call continues from the updated lp.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)


        Dim printFont1 As New Drawing.Font("Times New Roman", 14, Drawing.FontStyle.Bold)
        Dim printFont As New Drawing.Font("Arial", 10)
        Dim tFont As New Drawing.Font("Arial", 7)
        Try
            Dim tcolwidth As Integer
            Dim fcount As Integer
            Dim xpos As Single = e.MarginBounds.Left
            Dim ypos As Single = e.MarginBounds.Top
            Dim theight As Single = tFont.GetHeight(e.Graphics)
            Dim lnheight As Single = printFont.GetHeight(e.Graphics)
            Dim stringForPage As String
            e.Graphics.DrawString(My.Settings.AccountName, printFont1, Drawing.Brushes.Black, xpos, ypos)
            ypos = ypos + lnheight
            ypos = ypos + lnheight
            e.Graphics.DrawString(Me.Title, printFont, Drawing.Brushes.Black, xpos, ypos)
            ypos = ypos + lnheight
            ypos = ypos + theight
            e.Graphics.DrawString("filter:  " & txtCaptionText.Text, tFont, Drawing.Brushes.Black, xpos, ypos)
            ypos = ypos + lnheight
            Dim startPoint1 As New Drawing.Point(e.MarginBounds.Left, ypos)
            Dim endPoint1 As New Drawing.Point(e.MarginBounds.Right, ypos)
            e.Graphics.DrawLine(Drawing.Pens.Black, startPoint1, endPoint1)
            ypos = ypos + (theight)

            For j = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(j).Visible Then
                    fcount = fcount + 1
                End If
            Next
            ' The printable width is split evenly over the visible columns; for example, margins
            ' 650 units wide with 5 visible columns give 130 units per column.
            tcolwidth = (e.MarginBounds.Right - e.MarginBounds.Left)

            tcolwidth = tcolwidth / fcount


            Dim strFormat As New Drawing.StringFormat()
            strFormat.Trimming = Drawing.StringTrimming.EllipsisCharacter

            'Print Column Headers
            For i = 0 To dgv1.Columns.Count - 1

                If dgv1.Columns(i).Visible Then
                    Dim rect As New Drawing.RectangleF(xpos, ypos, tcolwidth, theight)

                    e.Graphics.DrawString(dgv1.Columns(i).HeaderText.ToString(), tFont, Drawing.Brushes.Black, rect, strFormat)
                    xpos += rect.Width
                End If
            Next

            ypos = ypos + lnheight
            xpos = e.MarginBounds.Left

            'Description Lines
            Dim numLines As Single = CInt((e.MarginBounds.Bottom - 25 - ypos) / (theight + theight))
            Dim cnt As Integer = 0
            While cnt < numLines

                ' Ends the page early once every grid row has been drawn.
                If (lp = dgv1.Rows.Count) Then
                    Exit While
                End If

                For g = 0 To dgv1.Columns.Count - 1

                    If dgv1.Columns(g).Visible Then
                        Dim rect As New Drawing.RectangleF(xpos, ypos, tcolwidth, theight)

                        ' Every column but the last is cut off with an ellipsis when too wide; the
                        ' last column is drawn without trimming.
                        If g < dgv1.Columns.Count - 1 Then
                            strFormat.Trimming = Drawing.StringTrimming.EllipsisCharacter
                        Else
                            strFormat.Trimming = Drawing.StringTrimming.None
                        End If
                        ' Date cells are parsed from their displayed text and reprinted as short
                        ' dates; empty date cells take the plain text path.
                        If dgv1.Rows(lp).Cells(g).ValueType.ToString = "System.DateTime" AndAlso dgv1.Rows(lp).Cells(g).FormattedValue.ToString <> "" Then

                            Dim dt1 As Date = Date.Parse(dgv1.Rows(lp).Cells(g).FormattedValue.ToString)
                            stringForPage = dt1.ToShortDateString
                            e.Graphics.DrawString(stringForPage, tFont, Drawing.Brushes.Black, rect, strFormat)
                        Else
                            stringForPage = dgv1.Rows(lp).Cells(g).FormattedValue.ToString()
                            e.Graphics.DrawString(stringForPage, tFont, Drawing.Brushes.Black, rect, strFormat)
                        End If
                        xpos += rect.Width

                    End If
                Next
                ypos += theight
                ypos += theight
                xpos = e.MarginBounds.Left
                cnt = cnt + 1
                lp = lp + 1
            End While
            ' Setting HasMorePages makes PrintDocument raise PrintPage again with the same lp, so
            ' the next page starts at the first unprinted row.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True

            Else
                e.HasMorePages = False
            End If

            'put at bottom of each page
            Dim startPoint As New Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim endPoint As New Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Drawing.Pens.Black, startPoint, endPoint)
            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, tFont, Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)

            e.Graphics.DrawString("Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, tFont, Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            strFormat.Dispose()
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        Finally
            printFont1.Dispose()
            printFont.Dispose()
            tFont.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Fetches the account types for this user and fills cmbFilter with their TypeDesc values in
    ''' row order.
    ''' </summary>
    Private Sub loadTypeandCurrency()
        Try
            Dim GLObj As IglAccountsform = CType(Activator.GetObject(GetType(IglAccountsform), locationURI), IglAccountsform)
            dtAccountType = GLObj.loadGLTypeandCurrency(My.Settings.UserID, m_UserS).Tables(0)


            For i As Integer = 0 To dtAccountType.Rows.Count - 1
                cmbFilter.Items.Add(dtAccountType.Rows(i)("TypeDesc"))
            Next
            ' Setting the index raises SelectionChanged, but lf is still 0 at this point, so no
            ' load happens.
            If cmbFilter.Items.Count > 0 Then cmbFilter.SelectedIndex = 0

        Catch ex As Exception
            Dim strError As String = Me.Title & ",  Error - unable to read GL attributes"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub gridStyle()
        With dgv1

            .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
            .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False

            .RowsDefaultCellStyle.BackColor = Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Drawing.Color.Black
            .BackgroundColor = Drawing.SystemColors.Window
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .ForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver

        End With

    End Sub

    ''' <summary>
    ''' Marks the routed event handled after the reload so it does not bubble on.
    ''' </summary>
    Private Sub cmbFilter_SelectionChanged(sender As Object, e As RoutedEventArgs)
        If lf = 0 Then Exit Sub
        loadPage()
        e.Handled = True
    End Sub

    Private Sub wfdateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wfdateTimePicker.ValueChanged
        If lf = 0 Then Exit Sub
        loadPage()
    End Sub

    ''' <summary>
    ''' Changing the picker raises ValueChanged, which reloads the grid; AddMonths clamps the day,
    ''' so 31 March becomes the last day of February.
    ''' </summary>
    Private Sub btnPrevious_Click(sender As Object, e As EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddMonths(-1)
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddMonths(1)
    End Sub
    ''' <summary>
    ''' Runs on load and on every filter or date change; the catch swallows failures, so the cursor
    ''' reset after it always runs.
    ''' </summary>
    Private Sub loadPage()
        If lf = 0 Then Exit Sub
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim mYr As Integer = wfdateTimePicker.Value.Year
            Dim mM As Integer = wfdateTimePicker.Value.Month
            ' The range covers the whole selected month: for February 2024, mD is 29, giving 1 Feb
            ' 00:00:00 to 29 Feb 23:59:59.
            Dim mD As Integer = Date.DaysInMonth(mYr, mM)
            Dim fromDate As New Date(mYr, mM, 1, 0, 0, 0)
            Dim tillDate As New Date(mYr, mM, mD, 23, 59, 59)
            Dim accountobj As Iaccounts_rpt = CType(Activator.GetObject(GetType(Iaccounts_rpt), locationURI), Iaccounts_rpt)
            Dim glExtTrans As New glExtTransactionsdata
            glExtTrans.fromDate = fromDate
            glExtTrans.tillDate = tillDate

            ' With no combo selection, SelectedIndex is -1 and Rows(-1) throws; the catch logs it
            ' and the grid keeps its old data.
            glExtTrans.intEntity = dtAccountType.Rows(cmbFilter.SelectedIndex)("TypeID")

            dgv1.DataSource = accountobj.glTypeStatus(glExtTrans, My.Settings.UserID, m_UserS).Tables(0)

            ' Only the caption changes here; the grid was already rebound above.
            readDataset(mM, mYr, mD)
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error - Unable to load transactions"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub readDataset(ByVal mm As Integer, ByVal yy As Integer, ByVal day As Integer)
        Try
            ' The caption runs from 1 January of the selected year to the last day of the selected
            ' month, so for May 2023 it spans January 1 to May 31 even though the query covered
            ' May only; the 01:01:01 time is not shown.
            Dim endMonth As New DateTime(yy, mm, day, 23, 59, 59)
            Dim startDate As New DateTime(endMonth.Year, 1, 1, 1, 1, 1)
            txtCaptionText.Text = "from: " & startDate.ToLongDateString & "  to  " & New DateTime(yy, mm, day, 23, 59, 59).ToLongDateString

        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error - Unable to read transactions"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub btnViewAccounts_Click(sender As Object, e As EventArgs)
        viewAccountTrans()
    End Sub

    Private Sub dgv1_DoubleClick(sender As Object, e As EventArgs) Handles dgv1.DoubleClick
        viewAccountTrans()
    End Sub
    ''' <summary>
    ''' Needs at least one selected row and reads its AccountID and Account cells; a missing column
    ''' throws and is logged. The dialog is modal, so the wait cursor stays set until it closes.
    ''' </summary>
    Private Sub viewAccountTrans()
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim frms As New GeneralLedgerWindow
            frms.UserS = m_UserS
            frms.m_AccountID = dgv1.SelectedRows(0).Cells("AccountID").Value
            frms.m_AccountName = dgv1.SelectedRows(0).Cells("Account").Value
            frms.ShowDialog()

            If frms.DialogResult = True Then

            End If
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error - unable to open account transactions"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
End Class
