' Shows one grid, dgv1, that lists either supplier index rows filtered by status or supplier
' addresses filtered by address type, depending on which tab is selected. On load it fills the
' status bar and fetches the status list and the address types through remote calls. It then sets
' lf to 1 and builds the grid for the current tab; until then loadPage, loadFullSalesList and
' loadAdrList exit at once. Tab and combo changes all route through loadPage, which switches the
' toolbar controls for the tab and rebuilds the grid's columns and data. The grid can be stepped
' through by row, exported, or printed page by page, with lp and pc carrying the print position
' between PrintPage calls.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Windows.Navigation


Class pur_list_full_page

    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    ''' <summary>
    ''' lp is the index of the next grid row to print and pc the number of pages printed so far.
    ''' printGrid resets both before Print, and printDoc_PrintPage advances them, so they carry
    ''' position across the pages of one job.
    ''' </summary>
    Dim lp, pc As Integer
    ''' <summary>
    ''' Passed with My.Settings.UserID to every remote load on this page; it is only set through the
    ''' write-only UserS property, so set it before the page loads.
    ''' </summary>
    Private m_UserS As String
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' Load gate: stays 0 (the Integer default) until Page_Loaded has filled both combos, so
    ''' selection events raised during setup load nothing.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' Cached attribute set; detailsSectionLoad fetches it only while it has no tables. Tables(1)
    ''' is the status list, which feeds cmbStatusList and the status caption in loadFullSalesList.
    ''' </summary>
    Private dsDetails As System.Data.DataSet = New DataSet
    ''' <summary>
    ''' Address types bound to cmbAddressType; loadAdrList reads the caption from the row at the
    ''' combo's SelectedIndex, which matches because the combo is bound to this table's unsorted
    ''' DefaultView.
    ''' </summary>
    Private dtAddressType As DataTable = New DataTable

    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' The combos are filled before lf is raised, so any selection-changed events fired while
    ''' binding them hit the lf = 0 guard; only then is the grid built for whichever tab is
    ''' selected.
    ''' </summary>
    Private Sub Page_Loaded(sender As Object, e As EventArgs)
        Call statBarSettings()
        Call detailsSectionLoad()
        Call loadAddressTypes()

        lf = 1
        ' The selected tab's Name, not its header, decides which list loadPage builds.
        Dim mtab As TabItem = TabControlCompany.SelectedItem
        Call loadPage(mtab.Name.ToString)
    End Sub


    Private Sub statBarSettings()
        Try
            lblCompanyName.Foreground = Windows.Media.Brushes.DarkBlue
            lblCurrentUser.Text = "   User: " + My.Settings.UserName + " - " + UserRole.Name(My.Settings.UserType)
            lblCurrentUser.ToolTip = "Last Login: " + My.Settings.UserLastLogin.ToString
            ' A non-empty account name is shown in dark blue; an empty one turns the label red
            ' with a warning. The database file name goes in the tooltip either way.
            If My.Settings.AccountName > "" Then
                lblCompanyName.Text = "Company: " + My.Settings.AccountName
                lblCompanyName.ToolTip = "Database file name: " + My.Settings.CurrentDB
            ElseIf My.Settings.AccountName = "" Then
                lblCompanyName.Foreground = Windows.Media.Brushes.Red
                lblCompanyName.Text = "Company: No Company has been defined"
                lblCompanyName.ToolTip = "Database file name: " + My.Settings.CurrentDB
            End If
        Catch ex As Exception
            Dim strError As String = Me.Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuConnect_Click(sender As Object, e As EventArgs)
        ' Opens the administration form modally and disposes it afterwards, whatever the user
        ' chose.
        Dim myOp As New frmAdmin
        If myOp.ShowDialog() = Windows.Forms.DialogResult.OK Then

        End If
        myOp.Dispose()
    End Sub

    ''' <summary>
    ''' Returns to the previous page when navigation history exists, otherwise navigates to
    ''' HomePage.xaml; btnOK_Click does the same.
    ''' </summary>
    Private Sub mnuClose_Click(sender As Object, e As EventArgs)
        Try
            If Me.NavigationService.CanGoBack = True Then
                Me.NavigationService.GoBack()
            Else
                Dim winShowHome As NavigationService = NavigationService.GetNavigationService(Me)
                winShowHome.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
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
        Dim newMsg As New frmAbout()
        newMsg.Show()
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    ''' <summary>
    ''' Navigates this page's navigation service to the absolute URL in My.Settings.manualURL, with
    ''' the final True asking for the external content to be sandboxed. A malformed URL string makes
    ''' the Uri constructor throw, which is caught and logged.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim winShowHelp As NavigationService = NavigationService.GetNavigationService(Me)
            winShowHelp.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch ex As Exception
            Dim strError As String = Me.Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        Try
            If Me.NavigationService.CanGoBack = True Then
                Me.NavigationService.GoBack()
            Else
                Dim winShowHome As NavigationService = NavigationService.GetNavigationService(Me)
                winShowHome.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            Dim strError As String = Me.Title + " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub


    Private Sub btnExcelDatatable_Click(sender As Object, e As EventArgs)
        ' Hands the grid's DataSource, which is the object last returned by loadFullSalesList or
        ' loadAdrList, to CopyToExcel with an empty second argument.
        Dim excel As New pmsPrintFunctions.ExcelPrintData
        excel.CopyToExcel(dgv1.DataSource, "")
    End Sub

    Private Sub btnPrintDatatable_Click(sender As Object, e As EventArgs)
        ' With no rows the print dialog is not shown at all.
        If dgv1.Rows.Count = 0 Then Exit Sub
        printGrid()
    End Sub

    Private Sub printGrid()
        Dim printDoc As New PrintDocument
        ' Landscape gives the wide supplier and address grids more horizontal room.
        printDoc.DefaultPageSettings.Landscape = True
        With printDoc
            Dim mtab As TabItem = TabControlCompany.SelectedItem
            .DocumentName = Me.Title
            AddHandler printDoc.PrintPage, AddressOf printDoc_PrintPage
            Dim printDlg As New System.Windows.Forms.PrintDialog
            printDlg.Document = printDoc
            Dim dlgResult As DialogResult = printDlg.ShowDialog
            If dlgResult = Windows.Forms.DialogResult.OK Then
                ' The counters are reset only when the user confirms, just before Print, so each
                ' job starts at grid row 0 and the first page is numbered 1.
                lp = 0 : pc = 0
                printDoc.Print()
            End If
        End With

    End Sub

    ''' <summary>
    ''' Raised by PrintDocument once per page. It draws the account name, the tab header, the filter
    ''' caption and a rule, then the visible column headers across equal widths, then rows starting
    ''' at lp until the page is full. Finally it sets HasMorePages and draws the footer.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Try
            Dim fHead As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim fHead1 As New Font("Arial", 10)
            Dim Font As New Font("Arial", 7)
            Dim iCol, cCnt As Integer
            Dim LeftMargin As Single = e.MarginBounds.Left
            Dim TopMargin As Single = e.MarginBounds.Top
            Dim reportwidth As Integer
            Dim fHeight As Single = Font.GetHeight(e.Graphics)
            Dim fHeight1 As Single = fHead1.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, fHead, Brushes.Black, LeftMargin, TopMargin)
            ' Vertical spacing below the title uses the height of the 10-point header font rather
            ' than that of the 14-point title font.
            TopMargin += fHeight1
            TopMargin += fHeight1
            Dim mtab As TabItem = TabControlCompany.SelectedItem
            e.Graphics.DrawString(mtab.Header.ToString, fHead1, Brushes.Black, LeftMargin, TopMargin)
            TopMargin += fHeight1
            TopMargin += fHeight
            e.Graphics.DrawString("filter: " + txtCaptionText.Text, Font, Brushes.Black, LeftMargin, TopMargin)
            TopMargin += fHeight1
            Dim pFrom As New Point(e.MarginBounds.Left, TopMargin)
            Dim pTo As New Point(e.MarginBounds.Right, TopMargin)
            e.Graphics.DrawLine(Pens.Black, pFrom, pTo)
            TopMargin += fHeight

            ' Counts visible columns; hidden columns are skipped in the headers and the cells
            ' alike, so they take no width.
            For iCol = 0 To (dgv1.Columns.Count - 1)
                If dgv1.Columns(iCol).Visible = True Then
                    cCnt += 1
                End If
            Next

            ' Each visible column gets an equal share of the margin width. For example, 1000 units
            ' across 8 visible columns gives 125 each; 1000 across 12 gives 83.33, which is stored
            ' as 83 because reportwidth is an Integer.
            reportwidth = e.MarginBounds.Right - e.MarginBounds.Left
            reportwidth = reportwidth / cCnt
            For iCol = 0 To (dgv1.Columns.Count - 1)
                If dgv1.Columns(iCol).Visible = True Then
                    e.Graphics.DrawString(dgv1.Columns(iCol).HeaderText.ToString, Font, Brushes.Black, LeftMargin, TopMargin)
                    LeftMargin += reportwidth
                End If
            Next
            TopMargin += fHeight1
            LeftMargin = e.MarginBounds.Left
            Dim myStringformat As New StringFormat
            ' Rows are double-spaced, two body-font heights each, and must end 25 units above the
            ' bottom margin. For example, bottom 800, top 200 and fHeight 11 give (775 - 200) / 22
            ' = 26.1, so 26 rows; CInt rounds to nearest, so 26.6 would give 27.
            Dim maxrows As Single = CInt(((e.MarginBounds.Bottom - 25) - TopMargin) / (fHeight + fHeight))
            Dim icnt As Integer
            Do While icnt < maxrows
                ' On the last page the loop stops when every grid row has been drawn, before the
                ' page is full.
                If lp = dgv1.Rows.Count Then Exit Do
                For iCol = 0 To (dgv1.Columns.Count - 1)
                    If dgv1.Columns(iCol).Visible = True Then
                        Dim rectProduct As New RectangleF(LeftMargin, TopMargin, reportwidth, fHeight)
                        ' Only the grid's final column by index is drawn untrimmed; every other
                        ' cell is cut with an ellipsis when its text overflows its one-line
                        ' rectangle.
                        If iCol < (dgv1.Columns.Count - 1) Then
                            myStringformat.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            myStringformat.Trimming = StringTrimming.None
                        End If
                        ' Date cells are re-parsed from their formatted text and printed as short
                        ' dates. Empty date cells fall through to the plain branch and print as
                        ' empty text.
                        If dgv1.Rows(lp).Cells(iCol).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(iCol).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgv1.Rows(lp).Cells(iCol).FormattedValue.ToString).ToShortDateString, Font, Brushes.Black, rectProduct, myStringformat)
                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(iCol).FormattedValue.ToString, Font, Brushes.Black, rectProduct, myStringformat)
                        End If
                        LeftMargin += reportwidth
                    End If
                Next
                TopMargin += fHeight
                TopMargin += fHeight
                LeftMargin = e.MarginBounds.Left
                icnt += 1
                ' lp is never reset inside this method, so the next PrintPage call continues from
                ' the first row not yet drawn.
                lp += 1
            Loop

            ' While rows remain, HasMorePages makes PrintDocument raise PrintPage again for
            ' another page.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' The footer rule sits 15 units above the bottom margin; the page number and the date
            ' and user line are drawn starting at the bottom margin itself, below that rule.
            Dim pFooterF As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim pFooterT As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, pFooterF, pFooterT)
            ' Incremented before drawing, so the first page reads "Page: 1".
            pc += 1
            e.Graphics.DrawString("Page: " + pc.ToString(), Font, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " + Now + "  Printed by: " + My.Settings.UserName, Font, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' The fonts and string format are created on each call, so each page disposes its own.
            fHead.Dispose()
            fHead1.Dispose()
            Font.Dispose()
            myStringformat.Dispose()

        Catch ex As Exception
            Dim strError As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' The text box holds a one-based row number. A whole number from 1 to Rows.Count scrolls to
    ''' that row and selects its first cell (typing 5 selects index 4); anything else is ignored.
    ''' </summary>
    Private Sub btnFind_Click(sender As Object, e As EventArgs)
        If SharedFunctions.WholeNumber.valid(txtCurrentRow.Text) Then
            Dim intRow As Integer = CType(txtCurrentRow.Text, Integer)
            If intRow > 0 AndAlso intRow <= dgv1.Rows.Count Then
                dgv1.FirstDisplayedScrollingRowIndex = intRow - 1
                dgv1.CurrentCell = dgv1.Rows(intRow - 1).Cells(0)
                Call setCaptionText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports the first selected row one-based; with 10 rows and index 2 selected it shows "Row 3
    ''' of 10" and puts 3 in the text box. With no selection intRow stays -1, so it shows "Row 0 of
    ''' N".
    ''' </summary>
    Private Sub setCaptionText()
        Try
            Dim intRow As Integer = -1
            If dgv1.SelectedRows.Count > 0 Then
                intRow = dgv1.SelectedRows(0).Index
            End If
            lblRow.Text = "Row " + (intRow + 1).ToString + " of " + dgv1.Rows.Count.ToString
            txtCurrentRow.Text = (intRow + 1).ToString
        Catch ex As Exception
            Dim strError As String = Me.Title + "   Error - unable to read errors "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking can move the selection, so the row caption is refreshed.
    ''' </summary>
    Private Sub dgvTotals_Click(sender As Object, e As EventArgs) Handles dgv1.Click
        Call setCaptionText()
    End Sub

    ''' <summary>
    ''' Sorting reorders the rows, so the selected row's position changes and the caption is
    ''' refreshed.
    ''' </summary>
    Private Sub dgv1_Sorted(sender As Object, e As EventArgs) Handles dgv1.Sorted
        Call setCaptionText()
    End Sub

    ''' <summary>
    ''' The guard checks the selected row's index, while the move goes from CurrentCell's row. With
    ''' FullRowSelect, setting CurrentCell also selects the new row.
    ''' </summary>
    Private Sub btnNext_Click(sender As Object, e As EventArgs)
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows(0).Index < dgv1.Rows.Count - 1 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex + 1).Cells(0)
                Call setCaptionText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors btnNext_Click: steps up one row unless the selected row is already the first.
    ''' </summary>
    Private Sub btnPrevious_Click(sender As Object, e As EventArgs)
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows(0).Index > 0 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex - 1).Cells(0)
                Call setCaptionText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fetches supplier attributes through a remote Iadministration proxy and keeps a local Copy.
    ''' The "All Status" row is added only when fetching, so later calls reuse the cached set
    ''' without adding it again.
    ''' </summary>
    Private Function detailsSectionLoad() As Boolean
        Try
            If dsDetails.Tables.Count = 0 Then
                Dim tran As rem_gen.Iadministration = CType(Activator.GetObject(GetType(rem_gen.Iadministration), locationURI), rem_gen.Iadministration)
                dsDetails = tran.loadSuppAttributes(My.Settings.UserID, m_UserS).Copy

                ' Appends an "All Status" entry with ID 0 as the last row, once with the fetch.
                Dim drNew As DataRow = dsDetails.Tables(1).NewRow
                drNew("SupplierStatus") = "All Status"
                drNew("SupplierStatusID") = 0
                dsDetails.Tables(1).Rows.Add(drNew)
                ' AcceptChanges marks the added row as unchanged, so it reads as ordinary data
                ' rather than a pending insert.
                dsDetails.AcceptChanges()
            End If

            ' The combo shows the status text, and its SelectedValue is the status ID that
            ' loadFullSalesList sends to indexFull; choosing "All Status" sends 0.
            cmbStatusList.DisplayMemberPath = "SupplierStatus"
            cmbStatusList.SelectedValuePath = "SupplierStatusID"
            cmbStatusList.ItemsSource = dsDetails.Tables(1).DefaultView

        Catch ex As Exception
            Dim strError As String = Me.Title + " , Error  - unable to load attributes "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Unlike the status list, address types are fetched again on every call through an Addresses
    ''' instance. It returns True on success and False after logging a failure.
    ''' </summary>
    Private Function loadAddressTypes() As Boolean
        Try
            Dim adrtyp As New Addresses
            cmbAddressType.SelectedValuePath = "AddressTypeID"
            cmbAddressType.DisplayMemberPath = "AddressType"
            dtAddressType = adrtyp.loadAddressTypes(My.Settings.UserID, m_UserS).Copy
            cmbAddressType.ItemsSource = dtAddressType.DefaultView

        Catch ex As Exception
            Dim strError As String = Me.Title + ",  Error - unable to load Address Types  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

#Region "Main work on page"
    ''' <summary>
    ''' A tab change rebuilds the grid for the new tab, but only after Page_Loaded has raised lf.
    ''' </summary>
    Private Sub TabControlCompany_SelectionChanged(sender As Object, e As EventArgs)
        If lf = 0 Then Exit Sub
        Dim mtab As TabItem = TabControlCompany.SelectedItem
        Call loadPage(mtab.Name.ToString)
    End Sub


    ''' <summary>
    ''' Starts from the status-tab layout, with the status combo shown and the address controls
    ''' collapsed, and swaps them for the address tab. A tab with any other name leaves the grid as
    ''' it was but still refreshes the row caption.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        If lf = 0 Then Exit Sub
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        btnPrintAddress.Visibility = System.Windows.Visibility.Collapsed
        btnAddressDetails.Visibility = Windows.Visibility.Collapsed
        sep3.Visibility = Windows.Visibility.Collapsed
        cmbAddressType.Visibility = Windows.Visibility.Collapsed
        lblAddressType.Visibility = Windows.Visibility.Collapsed
        cmbStatusList.Visibility = Windows.Visibility.Visible
        lblStatusList.Visibility = Windows.Visibility.Visible
        sepStatus.Visibility = Windows.Visibility.Visible
        If tabName = "TabPageList" Then
            Call loadFullSalesList()
        ElseIf tabName = "TabPageAdrList" Then
            sepStatus.Visibility = System.Windows.Visibility.Collapsed
            lblStatusList.Visibility = System.Windows.Visibility.Collapsed
            cmbStatusList.Visibility = System.Windows.Visibility.Collapsed
            btnPrintAddress.Visibility = System.Windows.Visibility.Visible
            btnAddressDetails.Visibility = Windows.Visibility.Visible
            sep3.Visibility = Windows.Visibility.Visible
            cmbAddressType.Visibility = Windows.Visibility.Visible
            lblAddressType.Visibility = Windows.Visibility.Visible
            Call loadAdrList()
        End If
        Call setCaptionText()
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub


    ''' <summary>
    ''' A status change reloads whichever tab is current. Marking the event handled stops it
    ''' bubbling further up the element tree, where an enclosing selector's SelectionChanged
    ''' handler, such as the tab control's, would otherwise also receive it.
    ''' </summary>
    Private Sub cmbStatusList_SelectionChanged(sender As Object, e As Windows.RoutedEventArgs)
        Dim mtab As TabItem = TabControlCompany.SelectedItem
        Call loadPage(mtab.Name.ToString)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Needs a status to be selected. It clears and rebuilds the columns each time;
    ''' AutoGenerateColumns is False, so only the columns added below appear, each bound to a result
    ''' field through DataPropertyName.
    ''' </summary>
    Private Sub loadFullSalesList()
        If lf = 0 Then Exit Sub
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            If cmbStatusList.SelectedIndex < 0 Then Exit Sub
            Dim tran As rem_gen.IsuppReports = CType(Activator.GetObject(GetType(rem_gen.IsuppReports), locationURI), rem_gen.IsuppReports)
            dgv1.Columns.Clear()
            With dgv1
                ' -----------------------------------grid properties
                .EditMode = DataGridViewEditMode.EditOnEnter
                .BorderStyle = BorderStyle.None
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                .ScrollBars = ScrollBars.Both
                .AllowUserToDeleteRows = False

                ' ''row style
                .RowsDefaultCellStyle.BackColor = Color.White
                .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
                .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
                .BackgroundColor = SystemColors.Window
                .ForeColor = Color.Black
                .DefaultCellStyle.SelectionForeColor = Color.Black
                .DefaultCellStyle.SelectionBackColor = Color.LightBlue

                ' ''grid
                .AutoGenerateColumns = False
                ' Fill mode stretches the columns to cover the grid's width.
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                .ReadOnly = False

                ' ''header
                .RowHeadersDefaultCellStyle.ForeColor = Color.Black
                .RowHeadersDefaultCellStyle.BackColor = Color.Silver
                .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
                .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
                .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

                ' -----------------------------------columns


                Dim supplierID As New DataGridViewTextBoxColumn
                ' Column names matter: cells are looked up by name elsewhere, as PrintAdr does on
                ' the address grid.
                supplierID.DataPropertyName = "AccountID"
                supplierID.Name = "AccountID"
                supplierID.HeaderText = "AccountID"
                supplierID.Width = 65
                .Columns.Add(supplierID)

                Dim supplierName As New DataGridViewTextBoxColumn
                supplierName.DataPropertyName = "AccountName"
                supplierName.Name = "AccountName"
                supplierName.HeaderText = "Name"
                supplierName.Width = 115
                .Columns.Add(supplierName)

                Dim Type As New DataGridViewTextBoxColumn
                Type.DataPropertyName = "Type"
                Type.Name = "Type"
                Type.HeaderText = "Type"
                Type.Width = 85
                .Columns.Add(Type)

                Dim Status As New DataGridViewTextBoxColumn
                Status.DataPropertyName = "Status"
                Status.Name = "Status"
                Status.HeaderText = "Status"
                Status.Width = 75
                .Columns.Add(Status)

                Dim regionID As New DataGridViewTextBoxColumn
                regionID.DataPropertyName = "Region"
                regionID.Name = "Region"
                regionID.HeaderText = "Region"
                regionID.Width = 85
                .Columns.Add(regionID)

                Dim shipmeth As New DataGridViewTextBoxColumn
                shipmeth.DataPropertyName = "ShipMethod"
                shipmeth.Name = "ShipMethod"
                shipmeth.HeaderText = "ShipMethod"

                shipmeth.Width = 90
                .Columns.Add(shipmeth)

                Dim creditLimit As New DataGridViewTextBoxColumn
                creditLimit.DataPropertyName = "CreditLimit"
                creditLimit.Name = "CreditLimit"
                creditLimit.HeaderText = "Credit Limit"
                ' N2 shows two decimals with group separators, so 12500 appears as 12,500.00 in an
                ' en-US culture.
                creditLimit.DefaultCellStyle.Format = "N2"
                creditLimit.Width = 90
                .Columns.Add(creditLimit)

                Dim balance As New DataGridViewTextBoxColumn
                balance.DataPropertyName = "Balance"

                balance.HeaderText = "Balance"
                balance.Width = 85
                .Columns.Add(balance)

                Dim curcy As New DataGridViewTextBoxColumn
                curcy.DataPropertyName = "Currency"
                curcy.Name = "Currency"
                curcy.HeaderText = "Currency"
                curcy.Width = 40
                .Columns.Add(curcy)

                Dim taxno As New DataGridViewTextBoxColumn
                taxno.DataPropertyName = "TaxNo"
                taxno.Name = "TaxNo"
                taxno.HeaderText = "TaxNo"
                taxno.Width = 50
                .Columns.Add(taxno)

                Dim taxCodeI As New DataGridViewTextBoxColumn
                taxCodeI.DataPropertyName = "TaxCode"
                taxCodeI.Name = "TaxCode"
                taxCodeI.HeaderText = "TaxCode"
                taxCodeI.Width = 70
                .Columns.Add(taxCodeI)

                Dim dateadded As New DataGridViewTextBoxColumn
                dateadded.DataPropertyName = "DateRaised"
                dateadded.HeaderText = "Created"
                ' "d" displays the date part only, in the current culture's short date pattern.
                dateadded.DefaultCellStyle.Format = "d"
                dateadded.Width = 75
                .Columns.Add(dateadded)
            End With

            ' -----------------------------------populate grid
            dgv1.DataSource = tran.indexFull(cmbStatusList.SelectedValue, My.Settings.UserID, m_UserS)
            txtCaptionText.Text = "Status: " + dsDetails.Tables(1).Rows(cmbStatusList.SelectedIndex).Item("SupplierStatus")


        Catch ex As Exception
            Dim strError As String = Me.Title + ",unable to load supplier index details."
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' An address type change reloads the current tab, and the event is marked handled as in
    ''' cmbStatusList_SelectionChanged.
    ''' </summary>
    Private Sub cmbAddressType_SelectionChanged(sender As Object, e As Windows.RoutedEventArgs)
        Dim mtab As TabItem = TabControlCompany.SelectedItem
        Call loadPage(mtab.Name.ToString)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Builds the address grid the same way as the supplier list, but read-only. Every column is
    ''' named, because PrintAdr and btnAddressDetails_Click read the selected row's cells by these
    ''' names.
    ''' </summary>
    Private Sub loadAdrList()
        If lf = 0 Then Exit Sub
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            If cmbAddressType.SelectedIndex < 0 Then Exit Sub
            Dim tran As rem_gen.Iaddresses = CType(Activator.GetObject(GetType(rem_gen.Iaddresses), locationURI), rem_gen.Iaddresses)

            With dgv1
                .Columns.Clear()
                ' -----------------------------------grid properties
                .EditMode = DataGridViewEditMode.EditOnEnter
                .BorderStyle = BorderStyle.None
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                .ScrollBars = ScrollBars.Both
                .AllowUserToDeleteRows = False

                ' ''row style
                .RowsDefaultCellStyle.BackColor = Color.White
                .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
                .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
                .BackgroundColor = SystemColors.Window
                .ForeColor = Color.Black
                .DefaultCellStyle.SelectionForeColor = Color.Black
                .DefaultCellStyle.SelectionBackColor = Color.LightBlue

                ' ''grid
                .AutoGenerateColumns = False
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                .ReadOnly = True

                ' ''header
                .RowHeadersDefaultCellStyle.ForeColor = Color.Black
                .RowHeadersDefaultCellStyle.BackColor = Color.Silver
                .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
                .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
                .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

                ' -----------------------------------columns


                Dim SupplierRef As New DataGridViewTextBoxColumn
                SupplierRef.DataPropertyName = "AccountID"
                SupplierRef.HeaderText = "AccountID"
                SupplierRef.Name = "AccountID"
                SupplierRef.Width = 65
                .Columns.Add(SupplierRef)

                Dim NameS As New DataGridViewTextBoxColumn
                NameS.DataPropertyName = "AccountName"
                NameS.Name = "AccountName"
                NameS.HeaderText = "Name"
                NameS.Width = 115
                .Columns.Add(NameS)

                Dim Line1S As New DataGridViewTextBoxColumn
                Line1S.DataPropertyName = "Street"
                Line1S.Name = "Street"
                Line1S.HeaderText = "Street"
                Line1S.Width = 95
                .Columns.Add(Line1S)

                Dim Line2S As New DataGridViewTextBoxColumn
                Line2S.DataPropertyName = "Line2"
                Line2S.Name = "Line2"
                Line2S.HeaderText = "Line2"
                Line2S.Width = 95
                .Columns.Add(Line2S)

                Dim Line3S As New DataGridViewTextBoxColumn
                Line3S.DataPropertyName = "Line3"
                Line3S.Name = "Line3"
                Line3S.HeaderText = "Line3"
                Line3S.Width = 95
                .Columns.Add(Line3S)

                Dim PostCodeS As New DataGridViewTextBoxColumn
                PostCodeS.DataPropertyName = "PostCode"
                PostCodeS.Name = "PostCode"
                PostCodeS.HeaderText = "Code"
                PostCodeS.Width = 90
                .Columns.Add(PostCodeS)

                Dim CountryS As New DataGridViewTextBoxColumn
                CountryS.DataPropertyName = "Country"
                CountryS.Name = "Country"
                CountryS.HeaderText = "Country"
                CountryS.Width = 50
                .Columns.Add(CountryS)

                Dim TelS As New DataGridViewTextBoxColumn
                TelS.DataPropertyName = "TelNo"
                TelS.Name = "TelNo"
                TelS.HeaderText = "TelNo"
                TelS.Width = 95
                .Columns.Add(TelS)

                Dim mailS As New DataGridViewTextBoxColumn
                mailS.DataPropertyName = "eMail"
                mailS.Name = "eMail"
                mailS.HeaderText = "eMail"
                mailS.Width = 105
                .Columns.Add(mailS)

                Dim FaxS As New DataGridViewTextBoxColumn
                FaxS.DataPropertyName = "FaxNo"
                FaxS.Name = "FaxNo"
                FaxS.HeaderText = "FaxNo"
                FaxS.Width = 85
                .Columns.Add(FaxS)

                Dim ContactS As New DataGridViewTextBoxColumn
                ContactS.DataPropertyName = "Contact"
                ContactS.Name = "Contact"
                ContactS.HeaderText = "Contact"
                ContactS.Width = 105
                .Columns.Add(ContactS)

            End With

            ' -----------------------------------populate grid
            dgv1.DataSource = tran.loadList(2, CType(cmbAddressType.SelectedValue, Integer), 0, My.Settings.UserID, m_UserS)
            ' The caption is taken from dtAddressType at the combo's SelectedIndex and also
            ' appears as the printout's filter line.
            txtCaptionText.Text = "Address Type: " + dtAddressType.Rows(cmbAddressType.SelectedIndex).Item("AddressType")

        Catch ex As Exception
            Dim strError As String = Me.Title + ",unable to load addresses"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub

    Private Sub btnPrintAddress_Click(sender As Object, e As EventArgs)
        PrintAdr()
    End Sub

    ''' <summary>
    ''' Copies the selected address row into frmAdrPrintDLG by column name, shows it modally and
    ''' disposes it. It relies on the column names set in loadAdrList, and its button is visible
    ''' only on the address tab.
    ''' </summary>
    Private Sub PrintAdr()
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        Dim adrdlg As New frmAdrPrintDLG
        adrdlg.AccountID = dgv1.SelectedRows(0).Cells("AccountID").Value
        adrdlg.AccountName = dgv1.SelectedRows(0).Cells("AccountName").Value
        adrdlg.Line1 = dgv1.SelectedRows(0).Cells("Street").Value
        adrdlg.Line2 = dgv1.SelectedRows(0).Cells("Line2").Value
        adrdlg.Line3 = dgv1.SelectedRows(0).Cells("Line3").Value
        adrdlg.Country = dgv1.SelectedRows(0).Cells("Country").Value
        adrdlg.PostCode = dgv1.SelectedRows(0).Cells("PostCode").Value
        adrdlg.Contact = dgv1.SelectedRows(0).Cells("Contact").Value
        adrdlg.ShowDialog()
        If adrdlg.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        adrdlg.Dispose()

    End Sub

    ''' <summary>
    ''' Passes the selected row's account ID and name with EntityType 2 to the address details
    ''' dialog, shows it modally and disposes it whatever the result.
    ''' </summary>
    Private Sub btnAddressDetails_Click(sender As Object, e As EventArgs)
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        Dim adrdlg As New frmAdrDetailsDLG
        adrdlg.AccountID = dgv1.SelectedRows(0).Cells("AccountID").Value
        adrdlg.AccountName = dgv1.SelectedRows(0).Cells("AccountName").Value
        adrdlg.EntityType = 2
        adrdlg.ShowDialog()
        If adrdlg.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        adrdlg.Dispose()
    End Sub


#End Region

End Class
