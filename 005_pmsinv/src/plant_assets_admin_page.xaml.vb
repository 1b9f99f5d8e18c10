' Lets an administrator browse, search, edit, print and export the plant equipment register, and
' manage each item's details, supplier and stored picture. Every read and write goes to remoting
' services reached through locationURI, always passing the user ID and the UserS value set by the
' host before the page loads. A grid bound to dtIndex acts as the index, and the selected row
' drives the update, image and new-reference tabs through loadPage. The lf flag stops selection
' handlers from re-entering while findItem or page load reshape the search history and tab state.
' The search history is read from a text file at load and rewritten on unload.
Imports rem_gen
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports System.Drawing.Printing
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing
Imports SharedFunctions
Imports pmsPrintFunctions

Partial Public Class plant_assets_admin_page
    ''' <summary>
    ''' Index rows returned by the server, bound to dgv1; new references are inserted here and
    ''' deleted rows are removed here.
    ''' </summary>
    Dim dtIndex As New DataTable
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + _
       My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/" + "SrvMgr"
    ''' <summary>
    ''' Session value passed alongside My.Settings.UserID on each server call; it stays empty unless
    ''' the UserS property is set.
    ''' </summary>
    Dim m_UserS As String
    ''' <summary>
    ''' Re-entry guard: while 0, cmbSearchIndex_SelectionChanged and TabControl1_SelectionChanged do
    ''' nothing. It starts at 0, so the history items added during load do not trigger a search.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' lp is the next grid row to print and pc the page count; both persist across PrintPage calls
    ''' and are reset in printGrid before each print job.
    ''' </summary>
    Dim lp As Integer, pc As Integer
    ''' <summary>
    ''' Lookup tables from loadAttributesOBLELIO; table 2 holds the work station types used by both
    ''' the new-type combo and the grid's Type column.
    ''' </summary>
    Dim dsAttributes As DataSet = New DataSet
    ''' <summary>
    ''' Single-row detail record for the selected equipment; its SupplierID is read on update and
    ''' may be changed locally by btnContractSupplier_Click.
    ''' </summary>
    Dim dtDetails As DataTable = New DataTable
    Dim dtImage As DataTable = New DataTable
    ''' <summary>
    ''' Raw bytes of the picture last shown or inserted, written unchanged by btnSaveAsFile_Click.
    ''' </summary>
    Dim imageBytes() As Byte

    ''' <summary>
    ''' Must be set before the page loads, since Page_Loaded already makes server calls with
    ''' m_UserS.
    ''' </summary>
    Public WriteOnly Property UserS As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    Public Sub New()
        'This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Order matters: loadWorkStationTypes fills dsAttributes before setdgvIndex_Style binds the
    ''' Type column to table 2, and loadindex must bind the grid before findItem can search it. The
    ''' first history entry, if any, is searched once lf is set to 1, and the details tab is then
    ''' filled for whichever row ends up selected.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        statBarSettings()
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        loadSearchHistory()
        Dim srchtext As String
        Try
            loadWorkStationTypes() 'work station equip type defaultdata
            setdgvIndex_Style()
            loadindex()
        Catch ex As Exception
        Finally
        End Try

        srchtext = ""
        If cmbSearchIndex.Items.Count > 0 Then
            srchtext = cmbSearchIndex.Items(0).ToString
        End If
        lf = 1
        ' VB string comparison: any non-empty text is greater than "", so this runs only when a
        ' history entry exists.
        If srchtext > "" Then findItem(srchtext)
        loadDetailsPage()
    End Sub

    Private Sub statBarSettings()
        Try
        Catch ex As Exception
            Dim msg As String = Me.Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the admin dialog modally; the result is not used, and the form is disposed afterwards
    ''' either way.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim frmade As New frmAdmin
        If frmade.ShowDialog = Forms.DialogResult.OK Then
        End If
        frmade.Dispose()

    End Sub

    ''' <summary>
    ''' Returns to the previous page when navigation history exists; otherwise navigates to
    ''' HomePage.xaml.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                NavigationService.GoBack()
                Exit Sub
            End If
            Dim ns As System.Windows.Navigation.NavigationService
            ns = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim frmab As New frmAbout
        frmab.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    ''' <summary>
    ''' Opens the manual URL from settings in the navigation service hosting this page; a bad or
    ''' missing URL is caught and logged.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim ns As System.Windows.Navigation.NavigationService
            ns = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ns.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same close behaviour as mnuClose_Click: go back if possible, else go home.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                NavigationService.GoBack()
                Exit Sub
            End If
            Dim ns As System.Windows.Navigation.NavigationService
            ns = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error  - unable to close company details "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Sends whatever the grid is currently bound to, normally dtIndex, to the Excel export helper.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim xlsData As New ExcelPrintData
        xlsData.CopyToExcel(dgv1.DataSource, "")
    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        printGrid()
    End Sub

    Private Sub printGrid()
        Dim printDoc As New PrintDocument()
        If chkAddIndex.IsChecked Then
            printDoc.DefaultPageSettings.Landscape = True
        Else
            printDoc.DefaultPageSettings.Landscape = False
        End If
        printDoc.DocumentName = Me.Title
        AddHandler printDoc.PrintPage, AddressOf printDoc_PrintPage
        Dim ob As New System.Windows.Forms.PrintDialog
        ob.Document = printDoc
        Dim l1 As DialogResult = ob.ShowDialog

        If l1 = System.Windows.Forms.DialogResult.OK Then
            ' Reset before Print because the PrintPage handler continues from lp and numbers pages
            ' from pc.
            lp = 0
            pc = 0
            printDoc.Print()
        End If
    End Sub
    '--------------------------------------------printDoc_PrintPage-------------------------------------------
    Private Sub printDoc_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Called once per page by PrintDocument. It draws a header, then as many double-spaced
        ' grid rows as fit starting at row lp, and sets HasMorePages so the next call carries on
        ' from where this one stopped.
        Try

            Dim titleFont As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim font8 As New Font("Arial", 10)
            Dim f10Font As New Font("Arial", 7)
            Dim left As Single, top As Single, rowHeight As Single, height8 As Single
            left = e.MarginBounds.Left
            top = e.MarginBounds.Top
            rowHeight = f10Font.GetHeight(e.Graphics)
            height8 = font8.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, titleFont, Brushes.Black, left, top)
            top = top + height8
            top = top + height8
            e.Graphics.DrawString(Me.Title, font8, Brushes.Black, left, top)
            top = top + height8
            top = top + rowHeight
            Dim p1 As New System.Drawing.Point(e.MarginBounds.Left, top)
            Dim p2 As New System.Drawing.Point(e.MarginBounds.Right, top)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)
            top = top + rowHeight

            ' Visible columns share the margin width equally.
            Dim cCount As Integer = 0, rCount As Integer, colWidth As Integer
            For rCount = 0 To Me.dgv1.Columns.Count - 1
                If dgv1.Columns(rCount).Visible Then
                    cCount = cCount + 1
                End If
            Next
            ' Integer assignment rounds the quotient, for example a 650 wide margin with 6 visible
            ' columns gives 108.33, stored as 108.
            colWidth = e.MarginBounds.Right - e.MarginBounds.Left
            colWidth = colWidth / cCount
            For cCount = 0 To Me.dgv1.Columns.Count - 1
                If dgv1.Columns(cCount).Visible Then
                    e.Graphics.DrawString(dgv1.Columns(cCount).HeaderText.ToString, f10Font, Brushes.Black, left, top)
                    left = left + colWidth
                End If
            Next
            top = top + height8
            left = e.MarginBounds.Left
            Dim SF As New StringFormat()
            ' Rows fit in the space above a 25 unit footer band, at two row heights each. For
            ' example, bottom 1050, top 200 and row height 11 give 850 - 25 = 825, and 825 / 22 =
            ' 37.5, which CInt rounds to 38.
            Dim linecount As Single = CInt((e.MarginBounds.Bottom - 25 - top) / (rowHeight + rowHeight))
            rCount = 0
            While rCount < linecount
                ' Stops mid-page once every grid row has been printed.
                If lp = dgv1.Rows.Count Then
                    Exit While
                End If
                For cCount = 0 To Me.dgv1.Columns.Count - 1
                    If dgv1.Columns(cCount).Visible Then
                        Dim myRecF As New RectangleF(left, top, colWidth, rowHeight)
                        ' Cells are cut with an ellipsis to fit their rectangle, except when the
                        ' column index is the grid's last column.
                        If cCount < dgv1.Columns.Count - 1 Then
                            SF.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            SF.Trimming = StringTrimming.None
                        End If
                        ' Date cells with a value are printed as a short date instead of the full
                        ' formatted date and time.
                        If dgv1.Rows(lp).Cells(cCount).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(cCount).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgv1.Rows(lp).Cells(cCount).FormattedValue.ToString).ToShortDateString, f10Font, Brushes.Black, myRecF, SF)
                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(cCount).FormattedValue.ToString, f10Font, Brushes.Black, myRecF, SF)
                        End If
                        left = left + colWidth
                    End If
                Next
                ' Each printed row advances by two row heights, which leaves a blank line between
                ' rows.
                top = top + rowHeight
                top = top + rowHeight
                left = e.MarginBounds.Left
                rCount = rCount + 1
                lp = lp + 1
            End While
            ' Setting HasMorePages to True makes PrintDocument raise PrintPage again for another
            ' page.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' Footer rule, page number and print stamp are drawn at and just below the bottom
            ' margin, outside the row area.
            Dim p3 As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim p4 As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p3, p4)
            pc = pc + 1
            e.Graphics.DrawString("Page: " + (pc).ToString, f10Font, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " + Now() + "  Printed by: " + My.Settings.UserName, f10Font, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            SF.Dispose()
            titleFont.Dispose()
            font8.Dispose()
            f10Font.Dispose()
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    '---------------------------------------------------------------------------
    Private Function loadSearchHistory() As Boolean
        'load parts from file
        Try
            ' One search entry per line, from a file named after this page and kept in the
            ' application folder; saveIndex writes the same file. If the file is missing or
            ' unreadable, the error is logged and False is returned.
            Dim sr As StreamReader = New StreamReader(My.Application.Info.DirectoryPath + "\" + Me.Name + "index99" + ".txt", True)
            Do While sr.Peek() <> -1
                cmbSearchIndex.Items.Add(sr.ReadLine())
            Loop
            sr.Close()
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Return False
        End Try
        Return True
    End Function
    '------------------------------------------------------------------
    Private Sub loadWorkStationTypes()
        Try
            ' Activator.GetObject only builds a proxy. The server is first contacted when
            ' loadAttributesOBLELIO runs.
            Dim txi As IadministrationOBLELIO = CType(Activator.GetObject(GetType(IadministrationOBLELIO), locationURI), IadministrationOBLELIO)
            ' Returns a DataSet of attribute tables; only table 2 is used on this page.
            dsAttributes = txi.loadAttributesOBLELIO(My.Settings.UserID, m_UserS) 'Dimensional attributes equip type and relative humidity
            cmbNewEquipType.DisplayMemberPath = "WorkStationType"
            cmbNewEquipType.SelectedValuePath = "WorkStationTypeID"
            ' Combo shows the type name while SelectedValue yields WorkStationTypeID, which
            ' btnNewEquipRef_Click sends to the server.
            cmbNewEquipType.ItemsSource = dsAttributes.Tables(2).DefaultView
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error - unable to load attributes"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        Finally
        End Try
    End Sub
    '-------------------------------------------------------------------------------------------
    Private Sub setdgvIndex_Style()
        ' Applies grid appearance and, unless the index checkbox is ticked, builds the fixed
        ' columns. The checkbox handler clears existing columns before calling this again, so
        ' columns are never added twice.
        With dgv1
            .EditMode = DataGridViewEditMode.EditOnEnter
            .TopLeftHeaderCell.Value = "Index"
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            If Not chkAddIndex.IsChecked Then
                .AutoGenerateColumns = False
            Else
                .AutoGenerateColumns = True
            End If
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver
            ' Column Names must match the names used across the page (TagNo, TagName, EquipTypeID,
            ' InputRange, OutputRange, EquipID) for cell lookups and validation.
            If Not chkAddIndex.IsChecked Then 'load data columns
                Dim txtc As New DataGridViewTextBoxColumn
                txtc.DataPropertyName = "TagNo"
                txtc.Name = "TagNo"
                txtc.HeaderText = "TagNo"
                ' Fill weights divide the width in proportion; the visible weights total 820, so
                ' TagName gets about 260/820, roughly 32 percent.
                txtc.FillWeight = 95
                .Columns.Add(txtc)
                Dim txtc1 As New DataGridViewTextBoxColumn
                txtc1.DataPropertyName = "TagName"
                txtc1.Name = "TagName"
                txtc1.HeaderText = "TagName"
                txtc1.FillWeight = 260
                .Columns.Add(txtc1)

                ' Combo column stores the EquipTypeID value but displays the matching type name
                ' from the attribute table loaded earlier.
                Dim Wtcbo As New DataGridViewComboBoxColumn
                Wtcbo.Name = "EquipTypeID"
                Wtcbo.HeaderText = "Type"
                Wtcbo.FillWeight = 125
                Wtcbo.ValueMember = "WorkStationTypeID"
                Wtcbo.DisplayMember = "WorkStationType"
                Wtcbo.DataSource = dsAttributes.Tables(2)
                Wtcbo.DataPropertyName = "EquipTypeID"
                .Columns.Add(Wtcbo)

                Dim txtc2 As New DataGridViewTextBoxColumn
                txtc2.DataPropertyName = "InputRange"
                txtc2.Name = "InputRange"
                txtc2.HeaderText = "InputRange"
                txtc2.FillWeight = 170
                .Columns.Add(txtc2)

                Dim txtc3 As New DataGridViewTextBoxColumn
                txtc3.DataPropertyName = "OutputRange"
                txtc3.Name = "OutputRange"
                txtc3.HeaderText = "OutputRange"
                txtc3.FillWeight = 170
                .Columns.Add(txtc3)

                ' Kept hidden because the server calls need EquipID, not the tag number.
                Dim txtc4 As New DataGridViewTextBoxColumn
                txtc4.DataPropertyName = "EquipID" 'hidden
                txtc4.Name = "EquipID"
                txtc4.Visible = False
                .Columns.Add(txtc4)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Clicking or re-sorting the grid refreshes whichever tab is showing, for the newly selected
    ''' row.
    ''' </summary>
    Private Sub DataGrid1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.Click
        Dim ti As TabItem = TabControl1.SelectedItem
        loadPage(ti.Name.ToString)
    End Sub

    Private Sub DataGrid1_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.Sorted
        Dim ti As TabItem = TabControl1.SelectedItem
        loadPage(ti.Name.ToString)
    End Sub

    ''' <summary>
    ''' Rebuilds columns for the new mode and reloads the index, since the server returns a
    ''' different row set for each mode.
    ''' </summary>
    Private Sub chkAddIndex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAddIndex.Click
        dgv1.Columns.Clear()
        setdgvIndex_Style()
        loadindex()
    End Sub
    '----------------------------------------------------------------------------------------------------
    Private Function loadindex() As Boolean
        ' Mode flag sent to the server: 1 when the full index is requested, 0 otherwise.
        Dim lexpr As Integer
        Try
            If chkAddIndex.IsChecked = True Then
                lexpr = 1
            Else
                lexpr = 0
            End If
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim txi As IPlantEquip = CType(Activator.GetObject(GetType(IPlantEquip), locationURI), IPlantEquip) 'keep in this form
            ' Copy keeps a local table that can be edited, inserted into and deleted from without
            ' touching the returned object.
            dtIndex = txi.PlantEquipIndexload(lexpr, My.Settings.UserID, m_UserS).Copy
            ' Ensures these ID columns are ordinary element columns, so the grid can bind to them
            ' and cell lookups by name find them.
            dtIndex.Columns("EquipID").ColumnMapping = MappingType.Element
            dtIndex.Columns("EquipTypeID").ColumnMapping = MappingType.Element
            dgv1.DataSource = dtIndex
            System.Windows.Forms.Cursor.Current = Cursors.Default
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error - Unable to load index  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    '--------------------------------------------------------------------------------------------
    Private Function setIndexBindings() As Boolean

        ' Updates the row position label and the selected tag label. With no selection the label
        ' reads "Row 0 of n", and the function returns False through Exit Function.
        Try
            Dim rowV As Integer = -1
            If dgv1.SelectedRows.Count > 0 Then rowV = dgv1.SelectedRows(0).Index
            lblRowCount.Text = "Row " + (rowV + 1).ToString + " of " + dtIndex.Rows.Count.ToString
            If rowV < 0 Then Exit Function
            lblSelectedItem.Text = "Tag No: " + dgv1.SelectedRows(0).Cells("TagNo").Value
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error - unable to bind index details  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    '-----------------------------------------
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows(0).Index < dgv1.Rows.Count - 1 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex + 1).Cells(0)
                'xfr only if on update or image pages
                Dim ti As TabItem = TabControl1.SelectedItem
                loadPage(ti.Name.ToString)
            End If
        End If
    End Sub
    '---------
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows(0).Index > 0 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex - 1).Cells(0)
                Dim ti As TabItem = TabControl1.SelectedItem
                loadPage(ti.Name.ToString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks the event handled so it goes no further along the routed event path.
    ''' </summary>
    Private Sub cmbNewEquipType_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub cmbSearchIndex_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' Ignored while findItem is rewriting the history list, so removing and inserting items
        ' does not start a nested search.
        If lf = 0 Then Exit Sub
        If e.AddedItems.Count > 0 Then
            findItem(e.AddedItems(0).ToString)
        End If
    End Sub

    Private Sub cmbIndexFilter_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        findItem(cmbSearchIndex.Text)
    End Sub
    ''' <summary>
    ''' Escape or Enter in the search box runs the search on the typed text.
    ''' </summary>
    Private Sub cmbSearchIndex_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Input.Key.Escape Or e.Key = Input.Key.Escape Or e.Key = Input.Key.Enter Then
            findItem(cmbSearchIndex.Text)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Searches the column picked in cmbIndexFilter: index 0 is TagNo, index 1 is TagName. On a hit
    ''' it selects the row, moves the search text to the front of the history (so [A, B, C] searched
    ''' for B becomes [B, A, C]), and refreshes the open tab. lf is held at 0 meanwhile so the
    ''' history edits and tab refresh do not re-enter.
    ''' </summary>
    Private Sub findItem(ByVal itemno As String)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim i As Integer
        If cmbIndexFilter.SelectedIndex = 0 Then
            i = indexSearch(itemno, "TagNo")
        ElseIf cmbIndexFilter.SelectedIndex = 1 Then
            i = indexSearch(itemno, "TagName")
        End If
        If i >= 0 Then
            dgv1.CurrentCell = dgv1.Rows(i).Cells(0)
            lf = 0
            If itemno > "" Then
                If cmbSearchIndex.Items.Contains(itemno) Then
                    cmbSearchIndex.Items.Remove(itemno)
                End If
                cmbSearchIndex.Items.Insert(0, itemno)
            End If
            'pick up tab item then apply
            Dim ti As TabItem = TabControl1.SelectedItem
            loadPage(ti.Name.ToString)
            lf = 1
        End If
    End Sub
    '-------------------------------------------------------------------
    Private Function indexSearch(ByVal str As String, ByVal colName As String) As Integer
        ' Case-insensitive prefix match in the grid's current row order, returning the first hit.
        ' For example, "pt1" matches "PT105" because its first three characters are "PT1". Empty
        ' input or no match shows a message and returns -1.
        Dim indexval As String, lexpr As Integer = -1
        If str = "" Then
            MsgBox("Enter a Search Value.", MsgBoxStyle.Exclamation, "Find")
            Return -1
        End If
        Dim l As Integer = str.Length
        For lexpr = 0 To dgv1.Rows.Count - 1
            indexval = Convert.ToString(dgv1.Rows(lexpr).Cells(colName).Value)
            ' Length check first, so Substring is never asked for more characters than the value
            ' has.
            If l <= indexval.Length AndAlso String.Compare(str, indexval.Substring(0, l), True) = 0 Then
                Return lexpr
            End If
        Next
        lexpr = -1
        MsgBox("Record not found ", MsgBoxStyle.Exclamation, "Find")
        Return lexpr
    End Function
    '---------------------------------------------------------------------------------
    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        Dim ti As TabItem = TabControl1.SelectedItem
        loadPage(ti.Name.ToString)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Updates the row labels, then loads data only for the tab being shown, so a server call is
    ''' made only for the visible page.
    ''' </summary>
    Private Sub loadPage(ByVal tabname As String)
        setIndexBindings()
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If tabname = "TabPageUpdate" Then 'details
            loadDetailsPage()
            txtCaptionText.Text = "Update"
        ElseIf tabname = "TabPageImage" Then 'image
            loadImagePage()
        ElseIf tabname = "TabPageNew" Then
            txtCaptionText.Text = "New"
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub
    '--------------------------------------------------------------------------------------------------------
    Private Sub btnDeleteReference_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim response As String
        response = CInt(System.Windows.Forms.MessageBox.Show("Delete equipment reference?", Me.Title, MessageBoxButtons.OKCancel, _
                     MessageBoxIcon.Question))
        If response = 1 Then    ' User chose OK.
            If dgv1.SelectedRows.Count = 0 Then
                Exit Sub
            End If
            Try
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                Dim refd As String = dgv1.SelectedRows(0).Cells("TagNo").Value
                Dim txa As IPlantEquip = CType(Activator.GetObject(GetType(IPlantEquip), locationURI), IPlantEquip)
                ' Server delete with mode "ref" for the selected EquipID; the local grid row is
                ' removed only if this call succeeds.
                txa.PlantEquipRefDelete(dgv1.SelectedRows(0).Cells("EquipID").Value, "ref", My.Settings.UserID, m_UserS)
                ' Removing a bound grid row deletes the underlying DataRow; AcceptChanges then
                ' drops it from dtIndex.
                dgv1.Rows.RemoveAt(dgv1.SelectedRows(0).Index)
                dtIndex.AcceptChanges()
                txtCaptionText.Text = refd + " deleted"
                System.Windows.Forms.Cursor.Current = Cursors.Default
            Catch ex As Exception
                Dim msg As String = Me.Title + " , Error - unable to delete reference  "
                ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            End Try

        End If 'response
    End Sub
    '-----------------------------------------------------------------------------------------------------------
    Private Sub loadDetailsPage()   'loads details values for selected equipment ref
        Try
            If dgv1.SelectedRows.Count = 0 Then Exit Try
            dtDetails.Clear()
            Dim txa As IPlantEquip = CType(Activator.GetObject(GetType(IPlantEquip), locationURI), IPlantEquip)
            dtDetails = txa.loadEquipmentRefDetails(dgv1.SelectedRows(0).Cells("EquipID").Value, My.Settings.UserID, m_UserS).Copy
            If dtDetails.Rows.Count = 0 Then Exit Try
            txtManf.Text = dtDetails.Rows(0)("Manufacturer")
            txtSupplier.Text = dtDetails.Rows(0)("Supplier")
            txtAdditionalDetails.Text = dtDetails.Rows(0)("AddDetails")
            txtElapsedTime.Text = dtDetails.Rows(0)("ElapsedHrs")
            wfDatePicker.Value = dtDetails.Rows(0)("DateInstalled")
            txtInstallCost.Text = dtDetails.Rows(0)("InstallCost")
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error - unable to read details "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    '----------------------------------------------------------------------------------
    Private Sub txtAdditionalDetails_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        txtAdditionalDetails.Background = Media.Brushes.White
        If txtAdditionalDetails.Text.Length > 999 Then
            txtAdditionalDetails.ToolTip = "Exceed 1000 characters."
            txtAdditionalDetails.Background = Media.Brushes.Yellow
        End If
    End Sub
    ''' <summary>
    ''' Marks edits to TagName, type and range cells with "modified" error text, so unsaved changes
    ''' show in the grid until btnUpdateDetails_Click clears them. The grid raises this event
    ''' whenever such a cell is validated, not only when its value differs.
    ''' </summary>
    Private Sub DataGridView1_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgv1.CellValidating
        If dgv1.Columns(e.ColumnIndex).Name = "TagNo" Then 'start
            'use selectedrow
        ElseIf dgv1.Columns(e.ColumnIndex).Name = "TagName" Then
            dgv1.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = "modified"
        ElseIf dgv1.Columns(e.ColumnIndex).Name = "EquipTypeID" Then
            dgv1.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = "modified"
        ElseIf dgv1.Columns(e.ColumnIndex).Name = "InputRange" Then
            dgv1.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = "modified"
        ElseIf dgv1.Columns(e.ColumnIndex).Name = "OutputRange" Then
            dgv1.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = "modified"
        End If
    End Sub
    '--------------------------------------------------
    Private Sub btnUpdateDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        txtElapsedTime.Background = Media.Brushes.White
        txtInstallCost.Background = Media.Brushes.White
        ' "0" is accepted as it stands; any other elapsed time must pass the whole-number check.
        If txtElapsedTime.Text <> "0" Then
            If Not SharedFunctions.WholeNumber.valid(txtElapsedTime.Text) Then
                txtElapsedTime.ToolTip = " Value must be a whole number"
                txtElapsedTime.Background = Media.Brushes.Yellow
                Exit Sub
            End If
        End If
        If Not SharedFunctions.verifyDecimal.valid(txtInstallCost.Text) Then
            txtInstallCost.ToolTip = "Install value must be in a ##.00 format"
            txtInstallCost.Background = Media.Brushes.Yellow
            Exit Sub
        End If
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' The generic transaction record's slots carry the equipment fields: intEntity is
            ' EquipID, intEntity2 elapsed hours, intEntity3 type ID, decVAT install cost, and
            ' Notes the additional details.
            Dim txdata As New glExtTransactionsdata
            txdata.intEntity = dgv1.SelectedRows(0).Cells("EquipID").Value
            txdata.strEntity = dgv1.SelectedRows(0).Cells("TagNo").Value
            txdata.strEntity2 = dgv1.SelectedRows(0).Cells("TagName").Value
            txdata.strEntity3 = txtManf.Text
            txdata.strEntity4 = txtSupplier.Text
            txdata.AccountID = dtDetails.Rows(0)("SupplierID")
            txdata.Date1 = wfDatePicker.Value
            txdata.intEntity2 = txtElapsedTime.Text
            txdata.strEntity5 = dgv1.SelectedRows(0).Cells("InputRange").Value
            txdata.strEntity6 = dgv1.SelectedRows(0).Cells("OutputRange").Value
            txdata.Notes = txtAdditionalDetails.Text
            txdata.decVAT = txtInstallCost.Text
            txdata.intEntity3 = dgv1.SelectedRows(0).Cells("EquipTypeID").Value

            Dim txa As IPlantEquip = CType(Activator.GetObject(GetType(IPlantEquip), locationURI), IPlantEquip)
            txa.PlantEquipDetailsupdate(txdata, My.Settings.UserID, m_UserS)
            ' Clears the "modified" marks that DataGridView1_CellValidating placed on each edited
            ' column.
            dgv1.SelectedRows(0).Cells("TagNo").ErrorText = "-"
            dgv1.SelectedRows(0).Cells("TagNo").ErrorText = ""
            dgv1.SelectedRows(0).Cells("TagName").ErrorText = "-"
            dgv1.SelectedRows(0).Cells("TagName").ErrorText = ""
            dgv1.SelectedRows(0).Cells("InputRange").ErrorText = "-"
            dgv1.SelectedRows(0).Cells("InputRange").ErrorText = ""
            dgv1.SelectedRows(0).Cells("OutputRange").ErrorText = "-"
            dgv1.SelectedRows(0).Cells("OutputRange").ErrorText = ""
            dgv1.SelectedRows(0).Cells("EquipTypeID").ErrorText = "-"
            dgv1.SelectedRows(0).Cells("EquipTypeID").ErrorText = ""
            setIndexBindings()
            txtCaptionText.Text = "Updated"
            System.Windows.Forms.Cursor.Current = Cursors.Default
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error - unable to update details.  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the address dialog for the current supplier, with EntityType 2 meaning supplier. It
    ''' needs both an index and a loaded detail row.
    ''' </summary>
    Private Sub btnSupplierAddress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        If dtDetails.Rows.Count = 0 Then Exit Sub
        Dim frm As New frmAdrDetailsDLG
        frm.UserID = My.Settings.UserID
        frm.UserS = m_UserS
        frm.AccountID = dtDetails.Rows(0)("SupplierID")
        frm.AccountName = dtDetails.Rows(0)("Supplier")
        frm.EntityType = 2 'cust=1 supp=2
        frm.ShowDialog()
        If frm.DialogResult = Forms.DialogResult.OK Then
        End If
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Replaces the supplier in the local detail row only; nothing reaches the server until the
    ''' details are updated.
    ''' </summary>
    Private Sub btnContractSupplier_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        If dtDetails.Rows.Count = 0 Then Exit Sub

        Using frm As New frmSelectSuppGLAccountDialog
        frm.UserID = My.Settings.UserID
        frm.UserS = m_UserS
        frm.ShowDialog()

        If frm.DialogResult = Forms.DialogResult.OK Then
            ' The dialog may return OK but still report cancel; in that case dtDetails is left
            ' unchanged.
            If frm.cancel Then Exit Sub
            dtDetails.Rows(0)("SupplierID") = frm.AccountID
            dtDetails.Rows(0)("Supplier") = frm.AccountName
            dtDetails.AcceptChanges()
        End If
        End Using
    End Sub
    '--------------------------------------------------------------------------------------------------------
    '   image 
    '--------------------------------------------------------------------------------------------------------
    Private Sub loadImagePage()   'loads image for selected equipment ref
        Try
            If dgv1.SelectedRows.Count = 0 Then Exit Try
            Dim txa As IPlantEquip = CType(Activator.GetObject(GetType(IPlantEquip), locationURI), IPlantEquip)
            dtImage = txa.PlantEquipAttributeDetails(dgv1.SelectedRows(0).Cells("EquipID").Value, "equip_image", My.Settings.UserID, m_UserS).Copy
            ' Cleared first, so a row without an image shows an empty box instead of the previous
            ' picture.
            wfImage.Image = Nothing
            If dtImage.Rows.Count = 0 Then Exit Try
            If IsDBNull(dtImage.Rows(0)("EquipImage")) = False Then
                Dim Data() As Byte = dtImage.Rows(0)("EquipImage")
                Dim ms As New MemoryStream
                ms.Write(Data, 0, Data.Length)
                Dim imageCopy As Bitmap
                ' A GDI+ Bitmap needs its source stream kept open; copying it into a new Bitmap
                ' lets the MemoryStream be closed safely.
                Using src As New Bitmap(ms)
                    imageCopy = New Bitmap(src)
                End Using
                ms.Close()
                wfImage.SizeMode = PictureBoxSizeMode.CenterImage
                wfImage.Image = imageCopy
                imageBytes = Data
            End If
            lblImageID.Text = ""
            If IsDBNull(dtImage.Rows(0)("ImageID")) = False Then
                lblImageID.Text = dtImage.Rows(0)("ImageID")
            End If
            txtCaptionText.Text = "Image Reference:  " + lblImageID.Text
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error - unable to get image."
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    '----------------------------------------------------------------------------------------------
    Private Sub btnImageDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        Dim response As String
        response = MsgBox("Delete Image?", MsgBoxStyle.OkCancel, Me.Title)
        If response = 1 Then    ' User chose OK.
            Try
                Dim txa As IPlantEquip = CType(Activator.GetObject(GetType(IPlantEquip), locationURI), IPlantEquip)
                txa.PlantEquipRefDelete(dgv1.SelectedRows(0).Cells("EquipID").Value, "image", My.Settings.UserID, m_UserS)
                wfImage.Image = Nothing
                txtCaptionText.Text = "Image deleted"
            Catch ex As Exception
                Dim msg As String = Me.Title + " , Error - unable to delete image  "
                ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            End Try
        End If 'response
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Confirms an overwrite when a picture is already shown (Cancel returns 2), then reads a
    ''' chosen file, stores it on the server, and displays it from the same bytes.
    ''' </summary>
    Private Sub btnImageInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        If Not wfImage.Image Is Nothing Then
            'response
            Dim response As String
            response = System.Windows.Forms.MessageBox.Show("Overwrite existing image?", Me.Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If response = 2 Then Exit Sub
        End If
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        Dim ImageName As String = ""
        ' file
        Dim OpenFileDialog1 As New OpenFileDialog()   ' Open dialog to pick picture

        With OpenFileDialog1
            .Filter = "Images (*.BMP;*.JPG;*.GIF)|*.BMP;*.JPG;*.GIF|All files (*.*)|*.*"
            ' FilterIndex is 1-based, so 2 preselects "All files".
            .FilterIndex = 2
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then  ' If file selected
                Try

                    ImageName = extractFileName.strip(.FileName)
                    Using inFile As New System.IO.FileStream(.FileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    Dim Data(inFile.Length - 1) As Byte
                    inFile.Read(Data, 0, inFile.Length)
                    Dim response As String = 1
                    ' Files over 50000 bytes need a second confirmation; response keeps 1, the OK
                    ' value, for smaller files.
                    If inFile.Length > 50000 Then
                        response = System.Windows.Forms.MessageBox.Show("Picture exceeds max. recommended size (50 kb)", Me.Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
                    End If
                    If response = 1 Then
                        Dim txa As IPlantEquip = CType(Activator.GetObject(GetType(IPlantEquip), locationURI), IPlantEquip)
                        Dim txdata As New oblelioImageData
                        txdata.intEntity = dgv1.SelectedRows(0).Cells("EquipID").Value
                        txdata.ItemImage = Data
                        ' Stored name is the chosen file name as returned by
                        ' extractFileName.strip; it is also shown as the image reference.
                        txdata.fileSize = inFile.Length
                        txdata.strEntity = ImageName
                        txa.PlantEquipImageinsert(txdata, My.Settings.UserID, m_UserS)
                        'load picture
                        Dim Data1() As Byte = Data
                        Dim ms As New MemoryStream
                        ms.Write(Data1, 0, Data1.Length)
                        Dim imageCopy As Bitmap
                        Using src As New Bitmap(ms)
                            imageCopy = New Bitmap(src)
                        End Using
                        ms.Close()
                        wfImage.Image = imageCopy
                        imageBytes = Data
                        'end load picture
                        lblImageID.Text = ImageName
                        txtCaptionText.Text = "Image saved to database"
                    End If
                    End Using
                Catch ex As Exception
                    Dim msg As String = Me.Title + " , Error - unable to load new  image "
                    ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
                End Try
            End If
        End With
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub
    '------------------------------------------------------------------------------------------
    Private Sub btnSaveAsFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Does nothing when no picture is displayed; the suggested file name is the image
        ' reference label.
        If wfImage.Image Is Nothing Then Exit Sub
        Dim dlg1 As New Microsoft.Win32.SaveFileDialog
        Try
            With dlg1
                .Title = ""
                .FilterIndex = 2
                .OverwritePrompt = True
                .FileName = lblImageID.Text
                If .ShowDialog() = True Then
                    ' Writes the bytes of the picture last loaded or inserted as they are, not a
                    ' re-encoding of the displayed bitmap.
                    Dim Data() As Byte = imageBytes
                    Dim outFile As System.IO.FileStream = New System.IO.FileStream(dlg1.FileName, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                    outFile.Write(Data, 0, Data.Length)
                    outFile.Close()
                End If
            End With
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error  - unable to save image as file "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    '-------------------------------------------------------------------------------------------------------
    '   new work station equip type
    '------------------------------------------------------------------------------------------
    Private Sub btnNewEquipRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        txtNewTagNo.Background = Media.Brushes.White
        txtNewTagName.Background = Media.Brushes.White
        cmbNewEquipType.Background = Media.Brushes.White
        For lexpr As Integer = 0 To dtIndex.Rows.Count - 1
            If String.Compare(txtNewTagNo.Text, dtIndex.Rows(lexpr)("TagNo"), True) = 0 Then
                txtNewTagNo.ToolTip = "TagNo exists"
                txtNewTagNo.Background = Media.Brushes.Yellow
                Exit Sub
            End If
        Next
        If txtNewTagNo.Text = "" Then
            txtNewTagNo.ToolTip = "Tag No must be entered"
            txtNewTagNo.Background = Media.Brushes.Yellow
            Exit Sub
        End If
        If cmbNewEquipType.SelectedIndex < 0 Then
            cmbNewEquipType.ToolTip = "Equipment type must be specified"
            cmbNewEquipType.Background = Media.Brushes.Yellow
            Exit Sub
        End If
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim txa As IPlantEquip = CType(Activator.GetObject(GetType(IPlantEquip), locationURI), IPlantEquip)
            Dim lEquipID As Integer = txa.PlantEquipNewRefInsert(txtNewTagNo.Text, txtNewTagName.Text, cmbNewEquipType.SelectedValue, My.Settings.UserID, m_UserS)
            Dim dr As DataRow
            dr = dtIndex.NewRow()
            dr("EquipID") = lEquipID
            dr("TagNo") = txtNewTagNo.Text
            dr("TagName") = txtNewTagName.Text
            dr("EquipTypeID") = cmbNewEquipType.SelectedValue
            dr("InputRange") = ""
            dr("OutputRange") = ""
            ' Inserted at position 0 of the table, but the grid may be sorted, so the bound grid
            ' row is found by reference below instead of assuming it is the first row.
            dtIndex.Rows.InsertAt(dr, 0)
            dtIndex.AcceptChanges()
            For Each gr As DataGridViewRow In dgv1.Rows
                If CType(gr.DataBoundItem, DataRowView).Row Is dr Then
                    dgv1.CurrentCell = gr.Cells(0)
                    Exit For
                End If
            Next
            setIndexBindings()
            txtCaptionText.Text = "New reference saved"
            System.Windows.Forms.Cursor.Current = Cursors.Default
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error - unable to load new tag no "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Saves the search history as the page unloads.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        saveIndex()
    End Sub
    ''' <summary>
    ''' Moves the selected tag number to the front of the history, then writes the first 25 history
    ''' items back to the file that loadSearchHistory reads. Empty entries count toward the 25 but
    ''' are not written, and any error is ignored.
    ''' </summary>
    Private Sub saveIndex()
        Try
            Dim lexpr As Integer
            Dim indexs As String = ""
            If dgv1.SelectedRows.Count > 0 Then 'get last account searched for
                indexs = dgv1.SelectedRows(0).Cells("TagNo").Value
                If cmbSearchIndex.Items.Contains(indexs) Then
                    cmbSearchIndex.Items.Remove(indexs)
                End If
                cmbSearchIndex.Items.Insert(0, indexs)
            End If
            lexpr = 0
            If cmbSearchIndex.Items.Count > 0 Then 'get last account searched for
                Dim sline As String
                ' Same file that loadSearchHistory reads. It is named after the page, kept beside the
                ' executable and rewritten in full each time.
                Dim sw As StreamWriter = New StreamWriter(My.Application.Info.DirectoryPath + "\" + Me.Name + "index99" + ".txt", False)
                For Each sline In cmbSearchIndex.Items
                    If sline > "" Then
                        sw.WriteLine(sline)
                    End If
                    lexpr = lexpr + 1
                    If lexpr = 25 Then 'keep at most 25 entries
                        Exit For
                    End If
                Next
                sw.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Marks Backspace as handled so the key goes no further up the routed event path.
    ''' </summary>
    Private Sub BackKey_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Input.Key.Back Then
            e.Handled = True
        End If
    End Sub

End Class
