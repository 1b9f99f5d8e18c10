' Finds a supplier account through a remote index service, shows released purchase order lines for
' that supplier or for all suppliers, and lets the user edit, reassign, delete, print or export
' them. Page_Loaded restores the search history and search-by flag, builds the grid columns and
' runs findIndex, which fills dtIndex and cmbAccountIDs; choosing an account then calls
' indexBinding and rlines, and rlines loads the grid. Selecting a grid row calls LoadTextBoxes to
' fill the edit controls, their handlers write into the selected row and mark the cell "modified",
' and btnUpdate sends that row to the server. The lf flag is shared by most handlers to ignore
' events raised while the code itself fills controls, lp and pc carry print progress from page to
' page, and Page_UnLoaded saves the history file and search-by flag.
Imports Microsoft.Win32.RegistryKey
Imports System.IO
Imports System.Security.Permissions
Imports System.Data.DataTable
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Navigation
Imports pmsPrintFunctions
Imports rem_gen


Partial Public Class pur_released_update_page
    Inherits System.Windows.Controls.Page


    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & _
                My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Event guard: while lf is 0 the selection and edit handlers return at once, so filling combos
    ''' or edit controls from code does not start a search, reload the grid or flag a row as
    ''' modified; code sets it back to 1 once filling ends.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' Holds the AckDate value LoadTextBoxes last read from the selected row.
    ''' </summary>
    Dim ackDate As String = ""
    ''' <summary>
    ''' Passed with My.Settings.UserID on every remote call and handed to each dialog; the caller
    ''' sets it through UserS before using the page.
    ''' </summary>
    Private m_UserS As String
    Public WriteOnly Property UserS As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' Account rows from the index service, kept in the same order as cmbAccountIDs items so that
    ''' the combo's SelectedIndex is used directly as the row index; columns read here are
    ''' AccountID, AccountName, Row, Count, Prefix, CurrencySymbol and Bal.
    ''' </summary>
    Dim dtIndex As New DataTable
    ''' <summary>
    ''' Next grid row to print; PrintPage continues from it on each page, and it is reset to 0
    ''' before each print run.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Page number shown in the print footer, reset with lp.
    ''' </summary>
    Dim pc As Integer

    ''' <summary>
    ''' History is loaded before the first search so that its first item, the most recent entry,
    ''' seeds findIndex; with no history the text "0" is searched, and the columns are built before
    ''' rlines binds any data.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        statBarSettings()
        Try
            loadSearchHistory()
            setdgvPrint_style()
            Try
                Dim rKey As Microsoft.Win32.RegistryKey
                ' Reads the saved search-by flag, stored as "1" or "0" by saveIndexes; a missing
                ' key leaves the checkbox as it is, and any error is ignored so the page still
                ' loads.
                rKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, False)
                If rKey IsNot Nothing Then
                    Dim i As Integer = rKey.GetValue("filter", 0)
                    rKey.Close()
                    ' A nonzero value checks the box and 0 clears it.
                    chkSearchBy.IsChecked = i
                End If
            Catch ex As Exception
            End Try
            Dim searchString As String = "0"
            If cmbSearchIndex.Items.Count > 0 Then searchString = cmbSearchIndex.Items(0).ToString
            ' Keeps handlers enabled if findIndex returns before resetting lf itself, for example
            ' on non-numeric text in ID mode.
            lf = 1
            Call findIndex(searchString)
            ' dtIndex stays empty here only when the first search returned no rows or failed.
            If dtIndex.Rows.Count = 0 Then MessageBox.Show("No suppliers have been defined. Use Supplier Administration to create new Suppliers", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            Dim errorDetail As String = Me.Title & " , Error  - unable to load form "
            ErrorMsgWrite.WriteMsg(errorDetail, ex.Message, True)
        End Try

    End Sub
    Private Sub statBarSettings()
    End Sub

    ''' <summary>
    ''' The admin dialog is shown modally and disposed afterwards; its result is not used.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim frmAdmin As New frmAdmin
        If frmAdmin.ShowDialog = Windows.Forms.DialogResult.OK Then

        End If
        frmAdmin.Dispose()

    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Returns to the previous page when navigation history exists; otherwise goes to
            ' HomePage.xaml.
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
                Exit Sub
            Else
                Dim nav As NavigationService
                nav = NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmAbout As New frmAbout
        frmAbout.Show()
    End Sub


    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' The one-argument Uri constructor accepts only an absolute address, so a relative manualURL
    ''' throws and is reported through the catch block.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim nav As NavigationService
            nav = NavigationService.GetNavigationService(Me)
            nav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim errorDetail As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(errorDetail, ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
                Exit Sub
            Else
                Dim nav As NavigationService
                nav = NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim errorDetail As String = Me.Title & " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(errorDetail, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Exports whatever table rlines last bound to the grid.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim epd As New pmsPrintFunctions.ExcelPrintData
        epd.CopyToExcel(dgv1.DataSource, "")
    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        dgvOrderLinesToPrint()

    End Sub
    ''' <summary>
    ''' Prints in landscape; lp and pc are reset only after the user confirms the dialog, so each
    ''' run starts at grid row 0 and page 1.
    ''' </summary>
    Private Sub dgvOrderLinesToPrint()
        Dim prtReport As New PrintDocument
        prtReport.DefaultPageSettings.Landscape = True
        prtReport.DocumentName = Title
        AddHandler prtReport.PrintPage, AddressOf dgvOrderLinesToPrint_PrintPage
        ' Display the print dialog and store the result as the DialogResult.
        Dim printDialog1 As New PrintDialog
        printDialog1.Document = prtReport
        Dim dlgRes As DialogResult = printDialog1.ShowDialog()
        ' If the OK button has been clicked, print the file.
        If dlgRes = DialogResult.OK Then
            lp = 0
            pc = 0
            prtReport.Print()
        End If
    End Sub
    ''' <summary>
    ''' PrintDocument calls this once per page; each call draws the header block, the column
    ''' headers, as many rows from lp onward as fit and the footer, then sets HasMorePages while
    ''' rows remain, so the next call picks up at the row where this one stopped.
    ''' </summary>
    Private Sub dgvOrderLinesToPrint_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Try
            Dim fontTitle As New Drawing.Font("Times New Roman", 14, Drawing.FontStyle.Bold), fontBody As New Drawing.Font("Arial", 10), fontSmall As New Drawing.Font("Arial", 7)
            Dim heightSmall, heightBody As Single
            Dim col, temp As Integer
            Dim xmargin As Single = e.MarginBounds.Left, ymargin As Single = e.MarginBounds.Top
            heightSmall = fontSmall.GetHeight(e.Graphics)
            heightBody = fontBody.GetHeight(e.Graphics)
            'print the title
            e.Graphics.DrawString(My.Settings.AccountName, fontTitle, Brushes.Black, xmargin, ymargin)
            ymargin += heightBody
            ymargin += heightBody
            e.Graphics.DrawString(Title.ToString, fontBody, Brushes.Black, xmargin, ymargin)
            ymargin += heightBody
            ymargin += heightSmall
            If chkViewAllSuppliers.IsChecked Then
                e.Graphics.DrawString("account: All Suppliers", fontSmall, Brushes.Black, xmargin, ymargin)
            Else
                e.Graphics.DrawString("account:  " & cmbAccountIDs.Text, fontSmall, Brushes.Black, xmargin, ymargin)
            End If

            ymargin += heightBody
            e.Graphics.DrawString("status:  " & txtCaptionText.Text, fontSmall, Brushes.Black, xmargin, ymargin)
            ymargin += heightBody

            Dim topLeft As Point = New Point(e.MarginBounds.Left, ymargin)
            Dim topRight As Point = New Point(e.MarginBounds.Right, ymargin)

            e.Graphics.DrawLine(Pens.Black, topLeft, topRight)

            ymargin += heightSmall

            ' Counts visible columns so the printable width is shared equally among them; hidden
            ' columns such as Source and StatusID take no space.
            For col = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(col).Visible = True Then
                    temp += 1
                End If
            Next

            ' Example: a margin width of 1000 with 11 visible columns gives 90.9, which rounds to
            ' 91 when stored as Integer.
            Dim col_width As Integer = (e.MarginBounds.Right - e.MarginBounds.Left) / temp
            'print the column headers
            For col = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(col).Visible = True Then
                    e.Graphics.DrawString(dgv1.Columns(col).HeaderText.ToString, fontSmall, Brushes.Black, xmargin, ymargin)
                    xmargin += col_width
                End If
            Next

            ymargin += heightBody
            xmargin = e.MarginBounds.Left

            Dim str As StringFormat = New StringFormat()
            ' Each row moves down two small-font heights, so the rows that fit are the space left
            ' above a 25-unit footer gap divided by twice heightSmall; for example a bottom of
            ' 1000, y of 200 and heightSmall of 12 give 775 / 24 = 32.3, so 32 rows.
            Dim linesPerPage As Single = CType((e.MarginBounds.Bottom - 25 - ymargin) / (heightSmall + heightSmall), Integer)

            Dim count As Integer = 0
            Do While count < linesPerPage
                ' Stops once every grid row has been drawn, even if space remains on the page.
                If lp = dgv1.Rows.Count Then Exit Do
                For col = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns(col).Visible = True Then
                        Dim rectf As New RectangleF(xmargin, ymargin, col_width, heightSmall)
                        ' Cells are clipped to rectf; ellipsis trimming is used for every column
                        ' except the grid's last column index.
                        If col < dgv1.Columns.Count - 1 Then
                            str.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            str.Trimming = StringTrimming.None
                        End If
                        ' Date cells with text are parsed again and printed as a short date
                        ' without time; empty dates and all other types print their formatted
                        ' value as shown in the grid.
                        If dgv1.Rows(lp).Cells(col).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(col).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgv1.Rows(lp).Cells(col).FormattedValue.ToString).ToShortDateString, fontSmall, Brushes.Black, rectf, str)
                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(col).FormattedValue.ToString, fontSmall, Brushes.Black, rectf, str)
                        End If
                        xmargin += col_width
                    End If
                Next
                ymargin += heightSmall
                ymargin += heightSmall
                xmargin = e.MarginBounds.Left
                count += 1
                lp += 1

            Loop
            ' Another page is requested only while rows remain after this one.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            Dim bottomLeft As Point = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim bottomRight As Point = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)

            e.Graphics.DrawLine(Pens.Black, bottomLeft, bottomRight)

            ' Incremented before drawing, so the first page prints as 1.
            pc += 1

            e.Graphics.DrawString("Page: " & pc.ToString, fontSmall, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, fontSmall, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            str.Dispose()
            fontTitle.Dispose()
            fontBody.Dispose()
            fontSmall.Dispose()

        Catch ex As Exception
            Dim errorDetail As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(errorDetail, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Reads &lt;application folder&gt;\&lt;page Name&gt;index99.txt one entry per line into the
    ''' search history in file order, which saveIndexes writes newest first; a missing or unreadable
    ''' file is logged and the history stays empty.
    ''' </summary>
    Private Sub loadSearchHistory()
        Try
            Dim filename As String = My.Application.Info.DirectoryPath & "\" & Name & "index99.txt"
            ' The True argument lets the reader detect the file encoding from a byte order mark.
            Dim sr As New StreamReader(filename, True)
            While sr.Peek <> -1
                cmbSearchIndex.Items.Add(sr.ReadLine)
            End While
            sr.Close()
        Catch ex As Exception
            Dim errorDetail As String = Me.Title & " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(errorDetail, ex.Message, False)

        End Try
    End Sub

    ''' <summary>
    ''' Columns are defined here instead of generated, so only these fields show; each
    ''' DataPropertyName must match a column of the table from OrderLinesload, and each Name is the
    ''' key used by the Cells("...") lookups elsewhere on this page.
    ''' </summary>
    Private Sub setdgvPrint_style()
        With dgv1
            .EditMode = DataGridViewEditMode.EditOnEnter

            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            ' The grid itself is read-only; edits come from the quantity box, status combo and
            ' date picker, whose handlers write cell values in code.
            .ReadOnly = True
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = Color.Black

            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue

            .AutoGenerateColumns = False
            ' Fill mode shares the grid width by FillWeight, so Description at 105 is about twice
            ' as wide as OrderQty at 50.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue

            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            Dim col11 As New DataGridViewTextBoxColumn
            col11.DataPropertyName = "Supplier"
            col11.Name = "Supplier"
            col11.ReadOnly = True
            col11.HeaderText = "Supplier"
            col11.FillWeight = 100
            .Columns.Add(col11)

            Dim col0 As New DataGridViewTextBoxColumn
            col0.DataPropertyName = "PurchaseOrder"
            col0.Name = "PurchaseOrder"
            col0.ReadOnly = True
            col0.HeaderText = "Order No"
            col0.FillWeight = 75
            .Columns.Add(col0)

            ' Shown or hidden by rlines depending on whether any loaded line has a contract
            ' number.
            Dim col6x As New DataGridViewTextBoxColumn
            col6x.DataPropertyName = "ContractNo"
            col6x.Name = "ContractNo"
            col6x.HeaderText = "ContractNo"
            col6x.FillWeight = 70
            .Columns.Add(col6x)

            Dim col2 As New DataGridViewTextBoxColumn
            col2.DataPropertyName = "ItemNumber"
            col2.Name = "ItemNumber"
            col2.ReadOnly = True
            col2.HeaderText = "ItemNumber"
            col2.FillWeight = 90
            .Columns.Add(col2)

            Dim col3 As New DataGridViewTextBoxColumn
            col3.DataPropertyName = "Description"
            col3.Name = "Description"
            col3.ReadOnly = True
            col3.HeaderText = "Description"
            col3.FillWeight = 105
            .Columns.Add(col3)

            Dim col6 As New DataGridViewTextBoxColumn
            col6.DataPropertyName = "OrderQty"
            col6.Name = "OrderQty"
            col6.ReadOnly = True
            col6.HeaderText = "OrderQty"
            col6.FillWeight = 50
            .Columns.Add(col6)

            Dim col1 As New DataGridViewTextBoxColumn
            col1.DataPropertyName = "Status"
            col1.Name = "Status"
            col1.ReadOnly = True
            col1.HeaderText = "Status"
            col1.FillWeight = 60
            .Columns.Add(col1)

            Dim col4 As New DataGridViewTextBoxColumn
            col4.DataPropertyName = "UnitPrice"
            col4.Name = "UnitPrice"
            col4.ReadOnly = True
            col4.HeaderText = "UnitPrice"
            ' N2 shows two decimals with group separators.
            col4.DefaultCellStyle.Format = "N2"
            col4.FillWeight = 75
            .Columns.Add(col4)

            Dim col5 As New DataGridViewTextBoxColumn
            col5.DataPropertyName = "UnitQty"
            col5.ReadOnly = True
            col5.Name = "UnitQty"
            col5.HeaderText = "Unit"
            col5.FillWeight = 50
            .Columns.Add(col5)

            Dim col9 As New DataGridViewTextBoxColumn
            col9.DataPropertyName = "DateReq"
            col9.Name = "DateReq"
            col9.ReadOnly = True
            col9.HeaderText = "Required By"
            ' "d" is the short date pattern.
            col9.DefaultCellStyle.Format = "d"
            col9.FillWeight = 75
            .Columns.Add(col9)

            Dim col9a As New DataGridViewTextBoxColumn
            col9a.DataPropertyName = "AckDate"
            col9a.Name = "AckDate"
            col9a.ReadOnly = True
            col9a.HeaderText = "AckDate"
            col9a.FillWeight = 80
            .Columns.Add(col9a)

            ' Hidden supplier account ID of the line; btnAlternateSuppliers compares and replaces
            ' it, and btnUpdate sends it.
            Dim col8 As New DataGridViewTextBoxColumn
            col8.DataPropertyName = "Source"
            col8.Name = "Source"
            col8.Visible = False
            .Columns.Add(col8)

            ' Hidden status code written by cmbStatus_SelectionChanged and sent by btnUpdate.
            Dim col7 As New DataGridViewTextBoxColumn
            col7.DataPropertyName = "StatusID"
            col7.Name = "StatusID"
            col7.Visible = False
            .Columns.Add(col7)

        End With
    End Sub
    ''' <summary>
    ''' Shows the selected account's position and balance from dtIndex; with nothing selected it
    ''' clears the row text and returns the default False, and errors also return False, though
    ''' callers ignore the result.
    ''' </summary>
    Private Function indexBinding() As Boolean
        'Get account specific data from account index
        lblRowCount.Text = "Row 0 of 0"
        Dim i As Integer = cmbAccountIDs.SelectedIndex
        If i < 0 Then Exit Function
        Try
            lblRowCount.Text = "Row " & dtIndex.Rows(i)("Row").ToString & " of " & dtIndex.Rows(i)("Count").ToString
            ' Example: a Bal of 1234.5 shows as "1234.50", and 0.5 shows as ".50" because the #
            ' digits are optional.
            lblBalance.Text = "Balance: " + dtIndex.Rows(i)("Prefix") + " " + dtIndex.Rows(i)("CurrencySymbol") + " " + Format(dtIndex.Rows(i)("Bal"), "####.00")
        Catch ex As Exception
            Dim errorDetail As String = Title & " , Error  - unable to read account index  "
            ErrorMsgWrite.WriteMsg(errorDetail, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Pages the account index past the current list: dir 0 asks the service for the page before
    ''' the first item and dir 1 for the page after the last item, keyed by AccountID in ID mode or
    ''' AccountName in name mode; an empty answer leaves the current list untouched.
    ''' </summary>
    Private Function loadNext(ByVal dir As Integer) As Boolean
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim rec_ind As rem_gen.IadminSupplier = CType(Activator.GetObject(GetType(rem_gen.IadminSupplier), locationURI), rem_gen.IadminSupplier)
            Dim dt As New DataTable, i As Integer
            i = cmbAccountIDs.SelectedIndex
            ' With nothing selected the function returns the default False without calling the
            ' service.
            If i < 0 Then Exit Function
            If dir = 0 Then
                i = 0
            Else
                i = cmbAccountIDs.Items.Count - 1
            End If
            If chkSearchBy.IsChecked = False Then
                dt = rec_ind.indexNext(dtIndex.Rows(i)("AccountID"), dir, 0, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = True Then
                dt = rec_ind.indexNext(dtIndex.Rows(i)("AccountName"), dir, 1, My.Settings.UserID, m_UserS).Copy
            End If
            If dt.Rows.Count > 0 Then
                Dim row As DataRow, j As Integer
                lf = 0
                dtIndex.Clear()
                ' Clone copies only the schema; the loop then imports each row so dtIndex and the
                ' combo are filled in the same order.
                dtIndex = dt.Clone   'this updates the dtIndex used to read index values
                cmbAccountIDs.Items.Clear()
                For Each row In dt.Rows 'populate cmbAccountIDs
                    dtIndex.ImportRow(row)
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(j, row.Item("AccountID"), row.Item("AccountName"), ""))
                    j += 1
                Next
                ' lf is restored before SelectedIndex is set, so that selection change itself runs
                ' indexBinding and rlines for the new account.
                lf = 1
                ' After paging forward the first item is selected, and after paging back the last,
                ' so the selection stays next to the account the user moved from.
                If dir = 1 Then
                    cmbAccountIDs.SelectedIndex = 0
                ElseIf dir = 0 Then
                    cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1
                End If
                ' Marks the imported rows unchanged.
                dtIndex.AcceptChanges()
            End If

        Catch ex As Exception
            Dim errorDetail As String = Me.Title & " , Error  - unable to load index "
            ErrorMsgWrite.WriteMsg(errorDetail, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    Private Sub btnIndexFind_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        findIndex(cmbSearchIndex.Text)

    End Sub
    ''' <summary>
    ''' Enter or Escape runs a search with the typed text.
    ''' </summary>
    Private Sub cmbSearchIndex_Keydown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Enter Then
            findIndex(cmbSearchIndex.Text) : e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Picking a history entry searches it at once; ignored while lf is 0, such as when findIndex
    ''' inserts into the history.
    ''' </summary>
    Private Sub cmbSearchIndex_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If lf = 0 Then Exit Sub
        If e.AddedItems.Count > 0 Then
            findIndex(e.AddedItems(0).ToString)
        End If
        e.Handled = True
    End Sub
    ''' <summary>
    ''' A new account refreshes the balance labels and reloads its order lines.
    ''' </summary>
    Private Sub cmbAccountIDs_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        indexBinding()
        rlines()
        e.Handled = True
    End Sub

    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        findIndex(cmbAccountIDs.Text)
    End Sub
    Private Sub cmbAccountIDs_Keydown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Enter Then
            findIndex(cmbAccountIDs.Text) : e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Searches the account index: name mode accepts any text, while ID mode first requires
    ''' IsNumeric to pass and otherwise shows a message and returns; on a hit the term moves to the
    ''' front of the history, dtIndex and cmbAccountIDs are refilled with the first account
    ''' selected, and the labels and grid are refreshed, while on no rows a message is shown and the
    ''' previous list is kept.
    ''' </summary>
    Private Sub findIndex(ByVal FindString As String)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            Dim rec_ind As rem_gen.IadminSupplier = CType(Activator.GetObject(GetType(rem_gen.IadminSupplier), locationURI), rem_gen.IadminSupplier)
            Dim dt As New DataTable, i As Integer

            If chkSearchBy.IsChecked = True Then
                dt = rec_ind.indexFind(1, FindString, 1, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = False Then
                If IsNumeric(FindString) = False Then
                    MessageBox.Show("Value must be a whole number", "Index Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                dt = rec_ind.indexFind(0, FindString, 1, My.Settings.UserID, m_UserS).Copy
            End If
            If dt.Rows.Count > 0 Then
                dtIndex.Clear()
                dtIndex = dt.Copy
                ' Filling runs with lf at 0, so the combo events it raises do nothing, which is
                ' why indexBinding and rlines are called explicitly afterwards.
                lf = 0
                ' Example: with history "12","7", searching "7" leaves "7","12" with no duplicate.
                If cmbSearchIndex.Items.Contains(FindString) Then cmbSearchIndex.Items.Remove(FindString)  'remove duplicate
                cmbSearchIndex.Items.Insert(0, FindString)
                cmbSearchIndex.Text = ""
                cmbAccountIDs.Items.Clear()
                For i = 0 To dtIndex.Rows.Count - 1
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(i, dtIndex.Rows(i)("AccountID"), dtIndex.Rows(i)("AccountName"), "Index"))
                Next
                If cmbAccountIDs.Items.Count > 0 Then cmbAccountIDs.SelectedIndex = 0
                lf = 1
                indexBinding()
                rlines()
            Else
                MessageBox.Show("Account not found.", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            Dim errorDetail As String = Me.Title & " , Error  - unable to find value "
            ErrorMsgWrite.WriteMsg(errorDetail, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Moves up one account; at the first item it loads the previous page via loadNext(0), and with
    ''' nothing selected it does nothing.
    ''' </summary>
    Private Sub btnIndexPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cmbAccountIDs.SelectedIndex > 0 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex - 1
        ElseIf cmbAccountIDs.SelectedIndex = 0 Then
            loadNext(0)
        End If

    End Sub

    ''' <summary>
    ''' Moves down one account, or at the last item loads the next page; with an empty combo, -1
    ''' equals Count - 1, so loadNext(1) is called and returns because nothing is selected.
    ''' </summary>
    Private Sub btnIndexNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cmbAccountIDs.SelectedIndex < cmbAccountIDs.Items.Count - 1 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex + 1
        ElseIf cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1 Then
            loadNext(1)
        End If

    End Sub

    ''' <summary>
    ''' Opens the address dialog for the selected account with entity type 2; nothing happens
    ''' without an account, and the dialog result is not used.
    ''' </summary>
    Private Sub btnModifyAddresses_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim i As Integer = cmbAccountIDs.SelectedIndex
        If i < 0 Then Exit Sub
        Dim frmAdrDetailsDLG As New frmAdrDetailsDLG
        frmAdrDetailsDLG.UserID = My.Settings.UserID
        frmAdrDetailsDLG.UserS = m_UserS
        frmAdrDetailsDLG.AccountID = dtIndex.Rows(i)("AccountID")
        frmAdrDetailsDLG.AccountName = dtIndex.Rows(i)("AccountName")
        frmAdrDetailsDLG.EntityType = 2
        frmAdrDetailsDLG.ShowDialog()
        If frmAdrDetailsDLG.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        frmAdrDetailsDLG.Dispose()
    End Sub

    Private Sub bntModifyPurchasePrice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        editContracts("", "", 0, False)
    End Sub

    ''' <summary>
    ''' Opens the price and contract dialog for the selected account with its currency symbol;
    ''' doubleclick True hides the add-item and additional-search buttons and their separator, and
    ''' the one caller here passes an empty item, unit 0 and False.
    ''' </summary>
    Private Sub editContracts(ByVal newItem As String, ByVal itemDesc As String, ByVal Unit As Integer, ByVal doubleclick As Boolean)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim i As Integer = cmbAccountIDs.SelectedIndex
        If i < 0 Then Exit Sub
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim frmsuContracts As New frmsuContractsDLG
        frmsuContracts.UserID = My.Settings.UserID
        If doubleclick = True Then
            frmsuContracts.btnAddNewItem.Visible = False
            frmsuContracts.btnAdditionalSearch.Visible = False
            frmsuContracts.ToolStripSeparator4.Visible = False
        End If

        frmsuContracts.m_ItemNumber = newItem
        frmsuContracts.m_ItemDesc = itemDesc
        frmsuContracts.m_Unit = Unit
        frmsuContracts.UserS = m_UserS
        frmsuContracts.AccountID = dtIndex.Rows(i)("AccountID")
        frmsuContracts.Text = "Supplier Prices / Contracts: " + dtIndex.Rows(i)("AccountName")
        frmsuContracts.dgCurrentContracts.CaptionText = "Current Contracts"
        frmsuContracts.CurrencySymbol = dtIndex.Rows(i)("CurrencySymbol")

        If frmsuContracts.ShowDialog = DialogResult.OK Then
        End If
        frmsuContracts.Dispose()
    End Sub
#Region "print order lines"
    ''' <summary>
    ''' A click can change the selected row, so the edit controls are reloaded from it.
    ''' </summary>
    Private Sub dgvPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.Click
        LoadTextBoxes()
    End Sub

    ''' <summary>
    ''' Moves the current cell to column 1, PurchaseOrder, of the row above; with full-row selection
    ''' this also selects that row before the controls reload.
    ''' </summary>
    Private Sub btnPreviousPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows.Item(0).Index > 0 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex - 1).Cells(1)
                LoadTextBoxes()
            End If
        End If
    End Sub

    Private Sub btnNextPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        moveOrderItemNext()
    End Sub
    ''' <summary>
    ''' Moves to the next row the same way, stopping at the last row.
    ''' </summary>
    Private Sub moveOrderItemNext()
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows.Item(0).Index < dgv1.Rows.Count - 1 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex + 1).Cells(1)
                LoadTextBoxes()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sorting can put a different row under the selection, so the edit controls are reloaded.
    ''' </summary>
    Private Sub dgvPrint_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.Sorted
        LoadTextBoxes()
    End Sub
    Private Sub chkViewAllSuppliers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        rlines()
    End Sub
    ''' <summary>
    ''' Loads order lines into the grid, for all suppliers with account 0, the default currency and
    ''' the Supplier column shown, or otherwise for the selected account only; it then totals the
    ''' commitment, shows ContractNo only if some line has a contract and writes the caption used by
    ''' the print header; it needs a selected account and lf at 1 even in all-suppliers mode.
    ''' </summary>
    Private Sub rlines()
        Try
            Dim i As Integer = cmbAccountIDs.SelectedIndex
            'if account index = -1 can happen if do not load account index.
            If i < 0 Then Exit Sub
            If lf = 0 Then Exit Sub
            Dim pord As rem_gen.IpurchasingOrders = CType(Activator.GetObject(GetType(rem_gen.IpurchasingOrders), locationURI), rem_gen.IpurchasingOrders)
            Dim accountID As Integer, currencySymbol As String
            If chkViewAllSuppliers.IsChecked = True Then
                dgv1.Columns("Supplier").Visible = True
                currencySymbol = My.Settings.CurrencySymbol
                accountID = 0
            Else 'only the orders for this supplier
                dgv1.Columns("Supplier").Visible = False
                accountID = dtIndex.Rows(i)("AccountID")
                currencySymbol = dtIndex.Rows(i)("CurrencySymbol")
            End If
            dgv1.DataSource = pord.OrderLinesload(accountID, 1, My.Settings.UserID, m_UserS)
            Dim commitmentValue As Decimal, boolContract As Boolean = False
            For intRowCount As Integer = 0 To dgv1.Rows.Count - 1
                ' A string greater than "" is any non-empty contract number.
                If dgv1.Rows(intRowCount).Cells("ContractNo").Value > "" Then boolContract = True
                ' Example: lines of 10 x 2.50 and 4 x 1.25 give a commitment of 25 + 5 = 30.
                commitmentValue = commitmentValue + (dgv1.Rows(intRowCount).Cells("OrderQty").Value * dgv1.Rows(intRowCount).Cells("UnitPrice").Value)
            Next
            If boolContract = True Then
                dgv1.Columns("ContractNo").Visible = True
            Else
                dgv1.Columns("ContractNo").Visible = False
            End If
            ' The example above shows as "Commitment Value: <symbol> 30.00   Order Lines: 2".
            txtCaptionText.Text = "Commitment Value: " & currencySymbol & " " & commitmentValue.ToString("N2") & "   Order Lines: " & dgv1.Rows.Count.ToString
            LoadTextBoxes()
        Catch ex As Exception
            Dim errorDetail As String = Me.Title & " , Error  - unable to load order lines to print "
            ErrorMsgWrite.WriteMsg(errorDetail, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the quantity box, status combo and date picker from the selected row and shows "Row n
    ''' of m"; with no selection it shows "Row 0 of m" and leaves the controls as they were.
    ''' </summary>
    Private Sub LoadTextBoxes()
        Try
            Dim row As Integer = -1
            lblPrintRow.ToolTip = "Printed orders index"
            'CURRENTCELL DOES NOT HAVE TO BE CHANGED BY A KEYSTROKE.  CAN BE CHANGED BY CLICKING ON A CELL WHICH IS DIFFERENT TO SELECTED CELL NO CHANGE OF SELECT ROWS HAS OCCURRED
            'THIS WOULD LEAVE A DIFFERENCE BETWEEN ROW AND SELECTION
            If dgv1.SelectedRows.Count > 0 Then row = dgv1.SelectedRows.Item(0).Index
            lblPrintRow.Text = "Row " & (row + 1).ToString & " of " & dgv1.Rows.Count.ToString
            If row < 0 Then
                Exit Sub
            End If
            ' lf is 0 while the controls are filled, so their change handlers do not write the
            ' values back and flag the row as modified.
            lf = 0
            txtOrderQty.Text = dgv1.SelectedRows.Item(0).Cells.Item("OrderQty").Value
            lblPrintRow.ToolTip = "Selected order: " + dgv1.SelectedRows.Item(0).Cells.Item("PurchaseOrder").Value
            cmbStatus.Text = dgv1.SelectedRows.Item(0).Cells.Item("Status").Value
            ' An AckDate that cannot be converted leaves the picker at its previous date, and the
            ' error is ignored so the other fields stay loaded.
            Try
                ackDate = dgv1.SelectedRows.Item(0).Cells.Item("AckDate").Value
                wfDatePicker.Value = dgv1.SelectedRows.Item(0).Cells.Item("AckDate").Value
            Catch ex2 As Exception

            End Try
            lf = 1
        Catch ex As Exception
            Dim errorDetail As String = Title & " , Error  - unable to read order line.  "
                ErrorMsgWrite.WriteMsg(errorDetail, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the selected line on the server after confirmation; the row stays in the grid with
    ''' its order number marked, for example "1234" becoming "*1234*del".
    ''' </summary>
    Private Sub btnDeleteOrderLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        ' DialogResult.OK has the value 1, so only OK passes the test below.
        Dim response As String = CType(MessageBox.Show("Delete selected Order Line?", Me.Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question), String)
        If response = 1 Then
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Try
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                Dim pord As rem_gen.IpurchasingOrders = CType(Activator.GetObject(GetType(rem_gen.IpurchasingOrders), locationURI), rem_gen.IpurchasingOrders)
                pord.OrderLinedelete(dgv1.SelectedRows.Item(0).Cells.Item("PurchaseOrder").Value, My.Settings.UserID, m_UserS)
            Catch ex As Exception
                Dim errorDetail As String = Title & " , Error  -unable to delete selected Purchase Order Line.  "
                ErrorMsgWrite.WriteMsg(errorDetail, ex.Message, True)
                Exit Sub
            End Try
            dgv1.SelectedRows.Item(0).Cells.Item("PurchaseOrder").Value = "*" + dgv1.SelectedRows.Item(0).Cells.Item("PurchaseOrder").Value + "*del"
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' On each key release a text that passes the whole-number check is written into the OrderQty
    ''' cell and flagged "modified"; other text leaves the cell unchanged.
    ''' </summary>
    Private Sub txtOrderQty_KeyUp(ByVal sender As Object, ByVal e As System.EventArgs)
        If lf = 0 Then Exit Sub
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        If SharedFunctions.WholeNumber.valid(txtOrderQty.Text) = False Then Exit Sub
        dgv1.SelectedRows.Item(0).Cells.Item("OrderQty").Value = txtOrderQty.Text
        dgv1.SelectedRows.Item(0).Cells.Item("OrderQty").ErrorText = "modified"
    End Sub
    Private Sub cmbStatus_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        ' The status text is read after the ID lookup for the same combo index, and both cells are
        ' written so the hidden StatusID sent on update changes together with the shown Status.
        dgv1.SelectedRows.Item(0).Cells.Item("StatusID").Value = SharedFunctions.getStatusID.returnStatusID(cmbStatus.SelectedIndex)
        dgv1.SelectedRows.Item(0).Cells.Item("Status").Value = SharedFunctions.getStatusID.returnStatus
        dgv1.SelectedRows.Item(0).Cells.Item("Status").ErrorText = "modified"
        e.Handled = True
    End Sub
    Private Sub wfDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wfDatePicker.ValueChanged
        If lf = 0 Then Exit Sub
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        ' Stores the picked date as short date text and flags the cell.
        dgv1.SelectedRows.Item(0).Cells.Item("AckDate").Value = wfDatePicker.Value.ToShortDateString
        dgv1.SelectedRows.Item(0).Cells.Item("AckDate").ErrorText = "modified"

    End Sub
    ''' <summary>
    ''' Sends the selected row's current cell values, including the hidden Source and StatusID, to
    ''' the server; the quantity still to come goes with what was received added back, as the whole
    ''' order. The modified flags are cleared only if the call succeeds; on failure they stay set.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            Dim pord As rem_gen.IpurchasingOrders = CType(Activator.GetObject(GetType(rem_gen.IpurchasingOrders), locationURI), rem_gen.IpurchasingOrders)
            ' QtyReceived comes from the bound data row, not a grid column; for example 6 still to
            ' come and 4 received sends 10.
            pord.updatePrintedOrder(dgv1.SelectedRows.Item(0).Cells.Item("PurchaseOrder").Value _
                                    , dgv1.SelectedRows.Item(0).Cells.Item("OrderQty").Value + dgv1.SelectedRows.Item(0).DataBoundItem("QtyReceived") _
                                    , dgv1.SelectedRows.Item(0).Cells.Item("Source").Value _
                                    , dgv1.SelectedRows.Item(0).Cells.Item("StatusID").Value _
                                    , dgv1.SelectedRows.Item(0).Cells.Item("AckDate").Value _
                                    , dgv1.SelectedRows.Item(0).Cells.Item("ContractNo").Value _
                                    , My.Settings.UserID, m_UserS)

            'OK, update successful reset ErrorText flags
            dgv1.SelectedRows.Item(0).Cells.Item("OrderQty").ErrorText = "-" : dgv1.SelectedRows.Item(0).Cells.Item("OrderQty").ErrorText = ""
            dgv1.SelectedRows.Item(0).Cells.Item("Status").ErrorText = "-" : dgv1.SelectedRows.Item(0).Cells.Item("Status").ErrorText = ""
            dgv1.SelectedRows.Item(0).Cells.Item("AckDate").ErrorText = "-" : dgv1.SelectedRows.Item(0).Cells.Item("AckDate").ErrorText = ""
            dgv1.SelectedRows.Item(0).Cells.Item("ContractNo").ErrorText = "-" : dgv1.SelectedRows.Item(0).Cells.Item("ContractNo").ErrorText = ""

        Catch ex As Exception
            Dim errorDetail As String = Me.Title & " , Error  - unable to update order lines "
            ErrorMsgWrite.WriteMsg(errorDetail, ex.Message, True)
            Exit Sub
        End Try
        ' The cursor is reset only on success; the catch path leaves it for the caller's next
        ' action.
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Lets the user pick another supplier for the selected line, starting from its item,
    ''' description, current Source account and price; unless the dialog is cancelled, a different
    ''' account with an ID above 0 is confirmed and then written into price, contract, supplier name
    ''' and Source in the grid, and only btnUpdate sends Source and ContractNo to the server.
    ''' </summary>
    Private Sub btnAlternateSuppliers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        Dim suppliers As New frmInvAltSuppliersDLG
        Try
        suppliers.UserID = My.Settings.UserID
        suppliers.ItemNumber = dgv1.SelectedRows.Item(0).Cells.Item("ItemNumber").Value
        suppliers.ItemDesc = dgv1.SelectedRows.Item(0).Cells.Item("Description").Value

        Dim i As Integer = cmbAccountIDs.SelectedIndex
        ' Without a selected account it returns here, and Finally still disposes the dialog.
        If i < 0 Then Exit Sub
        suppliers.AccountID = dgv1.SelectedRows.Item(0).Cells.Item("Source").Value
        suppliers.UnitPrice = dgv1.SelectedRows.Item(0).Cells.Item("UnitPrice").Value
        suppliers.ShowDialog()

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        If suppliers.Cancel = True Then Exit Sub
        If suppliers.AccountID > 0 Then
            If dgv1.SelectedRows.Item(0).Cells.Item("Source").Value <> suppliers.AccountID Then
                ' MsgBox returns 1 for OK and 2 for Cancel; Cancel leaves the row unchanged.
                Dim response As String = CType(MsgBox("Supplier change - confirm cancellation with original supplier", MsgBoxStyle.OkCancel, Title), Integer)
                If response = 2 Then Exit Sub
                dgv1.SelectedRows.Item(0).Cells.Item("OrderQty").ErrorText = "-" : dgv1.SelectedRows.Item(0).Cells.Item("OrderQty").ErrorText = ""
                ' Example: an OrderQty of 5 against a MinQty of 10 leaves this warning on the
                ' quantity cell.
                If dgv1.SelectedRows.Item(0).Cells.Item("OrderQty").Value < suppliers.MinQty Then dgv1.SelectedRows.Item(0).Cells.Item("OrderQty").ErrorText = "Order Qty less than Min Order Qty"
                dgv1.SelectedRows.Item(0).Cells.Item("UnitPrice").Value = suppliers.UnitPrice : dgv1.SelectedRows.Item(0).Cells.Item("UnitPrice").ErrorText = "-" : dgv1.SelectedRows.Item(0).Cells.Item("UnitPrice").ErrorText = ""
                dgv1.SelectedRows.Item(0).Cells.Item("ContractNo").Value = suppliers.ContractNo
                If chkViewAllSuppliers.IsChecked = True Then
                    dgv1.SelectedRows.Item(0).Cells.Item("Supplier").Value = suppliers.AccountName : dgv1.SelectedRows.Item(0).Cells.Item("Supplier").ErrorText = "-" : dgv1.SelectedRows.Item(0).Cells.Item("Supplier").ErrorText = ""
                End If
                dgv1.SelectedRows.Item(0).Cells.Item("Source").Value = suppliers.AccountID
            End If
        End If
        Finally
            suppliers.Dispose()
        End Try
    End Sub

#End Region

    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
    End Sub

    ''' <summary>
    ''' Leaving the page saves the history and search-by flag for the next Page_Loaded.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub
    ''' <summary>
    ''' Puts the selected account's key, its AccountID or AccountName by search mode, at the front
    ''' of the history without a duplicate, overwrites the history file, and then stores the
    ''' search-by flag in the current user's registry; each part swallows its own errors, so a file
    ''' failure does not stop the registry write.
    ''' </summary>
    Private Sub saveIndexes()
        Try
            Dim indexArray As String, lineNumber As Integer = 0, indexItem As String
            indexArray = "0"
            lineNumber = cmbAccountIDs.SelectedIndex
            If lineNumber >= 0 Then
                If chkSearchBy.IsChecked = False Then
                    indexArray = dtIndex.Rows(lineNumber)("AccountID")
                ElseIf chkSearchBy.IsChecked = True Then
                    indexArray = dtIndex.Rows(lineNumber)("AccountName")
                End If
                If cmbSearchIndex.Items.Contains(indexArray) Then cmbSearchIndex.Items.Remove(indexArray)   'old version remove duplicate
                cmbSearchIndex.Items.Insert(0, indexArray)
            End If
            lineNumber = 0
            If cmbSearchIndex.Items.Count > 0 Then
                Dim myStream As StreamWriter
                myStream = New StreamWriter(My.Application.Info.DirectoryPath & "\" & Name & "index99.txt", False)
                ' lineNumber counts every item, empty ones included, so at most the first 25 are
                ' looked at and empty entries are skipped; with 30 items only the first 25 are
                ' considered.
                For Each indexItem In cmbSearchIndex.Items
                    If indexItem > "" Then
                        myStream.WriteLine(indexItem)
                    End If
                    lineNumber += 1
                    If lineNumber = 25 Then Exit For
                Next
                myStream.Close()
            End If
        Catch ex As Exception

        End Try
        Try
            ' CBool(True) is -1 as a number in Visual Basic, so the result is 1 for checked and 0
            ' for unchecked, stored as "1" or "0".
            Dim intBoundChkSearchBy As Integer = CBool(chkSearchBy.IsChecked) * -1
            Dim rKey As Microsoft.Win32.RegistryKey
            ' Opened for writing; when the key does not exist yet it is created below.
            rKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, True)

            If rKey IsNot Nothing Then
                rKey.SetValue("filter", intBoundChkSearchBy.ToString)
                rKey.Close()
            Else
                Dim rKeyM As Microsoft.Win32.RegistryKey
                Dim SofKey As Microsoft.Win32.RegistryKey, NewKey As Microsoft.Win32.RegistryKey
                ' CreateSubKey opens a subkey that already exists or creates it, so this path
                ' works whether the parent key is present or not.
                SofKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                rKeyM = SofKey.CreateSubKey("Beltevex")
                NewKey = rKeyM.CreateSubKey(Name)
                NewKey.SetValue("filter", intBoundChkSearchBy.ToString)
                NewKey.Close()
                rKeyM.Close()
                SofKey.Close()
            End If

        Catch ex As Exception

        End Try
    End Sub

End Class
