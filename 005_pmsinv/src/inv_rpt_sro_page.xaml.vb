' Shows an inventory reorder report in a grid, filtered either by item category or by bill of
' material level, and lets the user edit and save reorder figures one row at a time. On load, the
' page fills a local attribute cache from a schema-bearing XML file, or from the server when that
' file is missing or unreadable. Each tab switch refills the filter combo from that cache, and
' each filter change fetches report rows from a remoting service at locationURI. The lf flag stops
' the selection handlers from reloading while the combo is being refilled. The print path walks
' the grid rows across pages, keeping lp and pc between PrintPage calls.
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Navigation
Imports System.ComponentModel

Partial Public Class inv_rpt_sro_page
    Inherits Page

    ''' <summary>
    ''' Passed unchanged as the last argument of every server call, next to My.Settings.UserID; it
    ''' is only set through the UserS property.
    ''' </summary>
    Private m_UserS As String
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Gate for the selection-changed handlers: while it is 0 they return at once. It stays 0 until
    ''' Page_Loaded has built the grid and cache, and loadFilter drops it to 0 while it refills the
    ''' combo.
    ''' </summary>
    Private lf As Integer = 0
    ''' <summary>
    ''' Index of the next grid row to print; it carries over from one PrintPage call to the next so
    ''' each page resumes where the last one stopped.
    ''' </summary>
    Private lp As Integer
    ''' <summary>
    ''' Running page number for the print footer, incremented once per PrintPage call.
    ''' </summary>
    Private pc As Integer
    '
    'data tables for attributes, bill of material levels and cached locally
    Private dsAttributesCache As New DataSet
    '
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            ' Must be set before the page loads, because loading may already call the server with
            ' this value.
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' The order matters: the cache must be filled before loadFilter reads its tables, and the grid
    ''' columns must exist before loadPage binds data. lf is set to 1 first so later tab or filter
    ''' changes trigger reloads.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        '
        'apply settings
        statBarSettings()
        '
        'load value ranges from item attributes
        loadValueRanges()
        '
        'grid style
        gridStyle()
        '
        lf = 1
        '
        Dim tbl As TabItem = TabControl1.SelectedItem
        '
        loadFilter(tbl.Name.ToString)
        loadPage(tbl.Name.ToString)
    End Sub
    Private Sub statBarSettings()
        Try

            ' Starts in blue; the no-company branch below switches it to red as a warning.
            lblStatus.Foreground = Brushes.DarkBlue
            lblStatusUser.Text = "   User: " & My.Settings.UserName & " - " & UserRole.Name(My.Settings.UserType)
            lblStatusUser.ToolTip = "Last Login: " & My.Settings.UserLastLogin.ToString
            '
            If My.Settings.AccountName > "" Then
                ' The > "" comparison is true for any non-empty account name, so this branch shows
                ' the company and the branch below covers the empty name.
                lblStatus.Text = "Company: " & My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            ElseIf My.Settings.AccountName = "" Then
                lblStatus.Foreground = Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            End If

        Catch ex As Exception
            Dim strMessage As String = Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)

        End Try
    End Sub
    ''' <summary>
    ''' Opens the admin dialog modally and disposes it afterwards; neither dialog result leads to
    ''' any further action on this page.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '
        'load DB set up form
        Dim frm As New frmAdmin
        '
        If frm.ShowDialog() = Forms.DialogResult.OK Then
            '
        Else
            '
        End If
        frm.Dispose()
    End Sub
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Returns to the previous page when there is journal history, otherwise goes to the
            ' home page, so the close command always leaves this page.
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim parentNavigationService As NavigationService
                parentNavigationService = NavigationService.GetNavigationService(Me)
                parentNavigationService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub
    '
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frm As New frmAbout
        frm.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    Private Sub getHelpFile()
        Try

            Dim parentNavigationService As NavigationService
            parentNavigationService = NavigationService.GetNavigationService(Me)
            ' Navigates the hosting navigation service to the manual address held in settings; any
            ' failure, such as a malformed address, is logged instead of thrown.
            parentNavigationService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch ex As Exception
            Dim strMessage As String = Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)

        End Try
    End Sub
    ''' <summary>
    ''' Does the same as mnuClose_Click: goes back if possible, else to HomePage.xaml.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            '
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim parentNavigationService As NavigationService
                parentNavigationService = NavigationService.GetNavigationService(Me)
                parentNavigationService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
            '
        Catch ex As Exception
            '
            Dim strMessage As String = Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim exPrint As New pmsPrintFunctions.ExcelPrintData
        ' Hands the grid's current data source, the last report loaded, to the Excel export with
        ' an empty second argument.
        exPrint.CopyToExcel(dgv1.DataSource, "")
    End Sub
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        printGrid()
    End Sub
    ''' <summary>
    ''' Builds a landscape print document for the grid, wires up the page handler and shows the
    ''' print dialog; nothing prints unless the user confirms.
    ''' </summary>
    Private Sub printGrid()
        '
        Dim pdoc As New System.Drawing.Printing.PrintDocument()
        pdoc.DefaultPageSettings.Landscape = True
        '
        Dim objtabItem As TabItem = TabControl1.SelectedItem
        '
        pdoc.DocumentName = Title
        '
        AddHandler pdoc.PrintPage, AddressOf printDoc_PrintPage
        '
        Dim dlg As New Forms.PrintDialog
        dlg.Document = pdoc
        '
        Dim result As Windows.Forms.DialogResult = dlg.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            ' Both counters are reset only on OK, so each print job starts at row 0 and page 1
            ' however far an earlier job got.
            lp = 0
            pc = 0
            pdoc.Print()
        End If
    End Sub
    ''' <summary>
    ''' Draws one page: the account name, the page title, the active tab and filter, a rule, the
    ''' column headers, then as many grid rows as fit, and finally a footer with page number, date
    ''' and user. Rows continue from lp, and HasMorePages makes the print document call this again
    ''' until every row is printed.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try

            '
            Dim fnt As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim courFont As New System.Drawing.Font("Arial", 10)
            Dim courFont7 As New System.Drawing.Font("Arial", 7)
            '
            Dim x1 As Single = e.MarginBounds.Left
            Dim y1 As Single = e.MarginBounds.Top
            '
            Dim courFonth As Single
            Dim courFonth8 As Single
            '
            courFonth = CSng(courFont7.GetHeight(e.Graphics))
            courFonth8 = CSng(courFont.GetHeight(e.Graphics))
            '
            e.Graphics.DrawString(My.Settings.AccountName, fnt, System.Drawing.Brushes.Black, x1, y1)
            '
            y1 += courFonth8
            y1 += courFonth8
            '
            e.Graphics.DrawString(Me.Title, courFont, System.Drawing.Brushes.Black, x1, y1)
            '
            y1 += courFonth8
            '
            y1 += courFonth
            '
            Dim objtabItem As TabItem = TabControl1.SelectedItem
            '
            e.Graphics.DrawString("filter: " & objtabItem.Header.ToString & " - " & cmbFilter.Text, courFont7, System.Drawing.Brushes.Black, x1, y1)
            '
            y1 += courFonth8
            '
            'draw line
            Dim p1 As New System.Drawing.Point(e.MarginBounds.Left, y1)
            Dim p2 As New System.Drawing.Point(e.MarginBounds.Right, y1)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)
            '
            y1 += courFonth
            '
            Dim intvalue As Integer
            Dim intColWidth As Integer
            intvalue = e.MarginBounds.Right - e.MarginBounds.Left
            ' Division binds before the subtraction, so this is the page width split evenly per
            ' column less one; for example, 1000 units over 8 columns gives 125 - 1 = 124 per
            ' column.
            intColWidth = CInt(intvalue / dgv1.Columns.Count - 1)
            '
            For j As Integer = 0 To dgv1.Columns.Count - 1 Step 1
                e.Graphics.DrawString(dgv1.Columns(j).HeaderText.ToString, courFont7, System.Drawing.Brushes.Black, x1, y1)
                x1 += intColWidth
            Next
            y1 += courFonth8
            x1 = e.MarginBounds.Left
            '
            Dim Fmt As New System.Drawing.StringFormat
            Dim no_rows As Single
            ' Each row takes two small-font line heights, so the count is the space left above a
            ' 25-unit footer margin divided by that pair; for example, 600 units left with a line
            ' height of 12 gives 600 / 24 = 25 rows.
            no_rows = CInt((e.MarginBounds.Bottom - 25 - y1) / (courFonth + courFonth))
            Dim i As Integer = 0
            '
            While i < no_rows
                '
                If lp = dgv1.Rows.Count Then
                    Exit While
                End If
                '
                For j As Integer = 0 To dgv1.Columns.Count - 1 Step 1
                    '
                    Dim rectfWord As New System.Drawing.RectangleF(x1, y1, intColWidth, courFonth)
                    ' Every column but the last is clipped to its cell width with an ellipsis; the
                    ' last column is drawn without trimming.
                    If j < dgv1.Columns.Count - 1 Then
                        Fmt.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                    Else
                        Fmt.Trimming = System.Drawing.StringTrimming.None
                    End If
                    ' Each value is drawn into a rectangle one column wide and one small line
                    ' tall, so longer text is cut at the cell edge.
                    e.Graphics.DrawString(dgv1.Rows(lp).Cells(j).Value.ToString, courFont7, System.Drawing.Brushes.Black, rectfWord, Fmt)
                    x1 += intColWidth
                    '
                Next
                '
                y1 += courFonth
                y1 += courFonth
                x1 = e.MarginBounds.Left
                i += 1
                lp += 1
            End While
            '
            If lp < dgv1.Rows.Count Then
                ' Asking for another page makes the print document raise PrintPage again, and that
                ' call resumes at row lp.
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            '
            Dim p3 As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim p4 As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p3, p4)
            '
            pc += 1
            '
            e.Graphics.DrawString("Page: " & pc.ToString, courFont7, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, courFont7, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            Fmt.Dispose()
            fnt.Dispose()
            courFont.Dispose()
            courFont7.Dispose()
            '  
        Catch ex As Exception
            Dim strMessage As String = Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Prefers the cached inv_attributes.xml in the application folder and goes to the server only
    ''' when that file is absent or fails to read. It returns False only if something outside that
    ''' inner attempt throws, so a failed server fallback still returns True.
    ''' </summary>
    Private Function loadValueRanges() As Boolean
        Try
            Forms.Cursor.Current = Forms.Cursors.WaitCursor
            Try
                ' Once this file exists, later loads never contact the server for attributes; a
                ' refresh needs the file to be removed or unreadable.
                If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\inv_attributes.xml") Then
                    dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml")
                Else
                    getItemValueRangesDB()
                End If
            Catch ex As Exception
                Dim strMessage As String = Title & " , Error  - unable to read attributes file  "
                ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
                ' A corrupt or unreadable cache file is logged and then replaced by fresh server
                ' data, which getItemValueRangesDB also writes back to the file.
                getItemValueRangesDB()
            End Try
            '
        Catch ex As Exception
            Dim strMessage As String = Title & " , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    Private Function getItemValueRangesDB() As Boolean
        Try
            '
            dsAttributesCache.Clear()
            '
            Dim objBOMReports As rem_gen.Iadministration = CType(Activator.GetObject(GetType(rem_gen.Iadministration), locationURI), rem_gen.Iadministration)
            ' Replaces the cache with a copy of the server's dataset. It is then written with its
            ' schema, so a later ReadXml restores the same tables and columns, including table 0
            ' (ItemType/ItemTypeID) and table 6 (Levels/LevelsID) used by the filters.
            dsAttributesCache = objBOMReports.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy
            '
            Try
                '
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml", XmlWriteMode.WriteSchema)
                '
            Catch ex As Exception
                ' A failure to write the file is only logged; the data already in memory is still
                ' used for this session.
                Dim strMessage As String = "Refresh , Error  - unable to save attributes locally  "
                ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
            End Try
            '
        Catch ex As Exception
            Dim strMessage As String = "Refresh , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Configures the grid once and adds eight bound text columns. Only ReOrderLevel and ReOrderQty
    ''' stay editable, matching the two values validated and saved below.
    ''' </summary>
    Private Sub gridStyle()
        '
        'set up grid
        With dgv1
            .EditMode = Forms.DataGridViewEditMode.EditOnEnter
            .SelectionMode = Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue()
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = Forms.BorderStyle.None
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            ' Only the columns added here are shown, each bound by DataPropertyName to a column of
            ' the report table the server returns; other columns in that data stay hidden.
            .AutoGenerateColumns = False
            ' In fill mode the FillWeight values below act as relative shares of the grid width,
            ' so Description (145) is about 2.2 times as wide as UnitQty (65).
            .AutoSizeColumnsMode = Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            '
            '
            Dim dtc3 As New Forms.DataGridViewTextBoxColumn
            Dim dtc4 As New Forms.DataGridViewTextBoxColumn
            Dim dtc5 As New Forms.DataGridViewTextBoxColumn
            Dim dtc6 As New Forms.DataGridViewTextBoxColumn
            Dim dtc7 As New Forms.DataGridViewTextBoxColumn
            Dim dtc8 As New Forms.DataGridViewTextBoxColumn
            Dim dtc9 As New Forms.DataGridViewTextBoxColumn
            Dim dtc10 As New Forms.DataGridViewTextBoxColumn
            '
            dtc3.DataPropertyName = "ItemNumber"
            dtc3.Name = "ItemNumber"
            dtc3.HeaderText = "ItemNumber"
            dtc3.FillWeight = 100
            dtc3.ReadOnly = True
            .Columns.Add(dtc3)
            '
            dtc4.DataPropertyName = "ItemDescription"
            dtc4.Name = "ItemDescription"
            dtc4.HeaderText = "Description"
            dtc4.FillWeight = 145
            dtc4.ReadOnly = True
            .Columns.Add(dtc4)
            '
            dtc5.DataPropertyName = "ReOrderLevel"
            dtc5.Name = "ReOrderLevel"
            dtc5.HeaderText = "ReOrder Stock @"
            dtc5.FillWeight = 115
            ' Not marked read-only, so users can edit the reorder level in place.
            .Columns.Add(dtc5)
            '
            dtc6.DataPropertyName = "ReOrderQty"
            dtc6.Name = "ReOrderQty"
            dtc6.HeaderText = "ReOrder Qty"
            dtc6.FillWeight = 105
            .Columns.Add(dtc6)
            '
            dtc7.DataPropertyName = "Unit"
            dtc7.Name = "Unit"
            dtc7.HeaderText = "UnitQty"
            dtc7.FillWeight = 65
            dtc7.ReadOnly = True
            .Columns.Add(dtc7)
            '
            dtc8.DataPropertyName = "UnitDesc"
            dtc8.Name = "UnitDesc"
            dtc8.HeaderText = "Unit Description"
            dtc8.FillWeight = 115
            dtc8.ReadOnly = True
            .Columns.Add(dtc8)
            '
            dtc9.DataPropertyName = "BuildBuy"
            dtc9.Name = "BuildBuy"
            dtc9.HeaderText = "BuildBuy"
            dtc9.FillWeight = 80
            dtc9.ReadOnly = True
            .Columns.Add(dtc9)
            '
            dtc10.DataPropertyName = "Bom"
            dtc10.Name = "Bom"
            dtc10.ReadOnly = True
            dtc10.HeaderText = "Bill of Material"
            dtc10.FillWeight = 115
            .Columns.Add(dtc10)
            '
        End With
        '
    End Sub
    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '
        If lf = 0 Then Exit Sub
        ' Refills the filter for the newly chosen tab, then loads its report using the first
        ' filter entry.
        Dim objTab As TabItem = TabControl1.SelectedItem
        '
        loadFilter(objTab.Name.ToString)
        loadPage(objTab.Name.ToString)
    End Sub
    Private Sub cmbFilter_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Ignored while lf is 0, so the combo changes made inside loadFilter do not each trigger a
        ' server call.
        If lf = 0 Then Exit Sub
        Dim objTab As TabItem = TabControl1.SelectedItem
        loadPage(objTab.Name.ToString)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Picks the report by the tab's element name; a tab with any other name loads nothing but
    ''' still refreshes the row caption.
    ''' </summary>
    Private Sub loadPage(ByVal tabname As String)
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        If tabname = "TabPageCat" Then
            LoadCategoryReport()
        ElseIf tabname = "TabPageBOM" Then
            LoadBMReport()
        End If
        setCaptionText()
        Forms.Cursor.Current = Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Fills the combo from the cache in row order, so a combo index is also the row index in the
    ''' matching cache table; the report loaders rely on this when they look up IDs by
    ''' SelectedIndex.
    ''' </summary>
    Private Sub loadFilter(ByVal tabname As String)
        '
        'load filter cmb
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        ' Suppresses the selection handler while items are cleared and the first one is selected;
        ' the caller then loads the report itself.
        lf = 0
        cmbFilter.Items.Clear()
        If tabname = "TabPageCat" Then
            If dsAttributesCache.Tables.Count > 0 Then
                For i As Integer = 0 To dsAttributesCache.Tables(0).Rows.Count - 1
                    ' Shows the category names from table 0; the matching ItemTypeID is read later
                    ' by position.
                    cmbFilter.Items.Add(dsAttributesCache.Tables(0).Rows(i).Item("ItemType"))
                Next
            End If
            cmbFilter.ToolTip = "filter by selected item category"
        ElseIf tabname = "TabPageBOM" Then
            ' The check is against more than 6 tables because the levels live in table 6; with
            ' fewer tables the combo stays empty.
            If dsAttributesCache.Tables.Count > 6 Then
                For i As Integer = 0 To dsAttributesCache.Tables(6).Rows.Count - 1
                    cmbFilter.Items.Add(dsAttributesCache.Tables(6).Rows(i).Item("Levels"))
                Next
            End If
            cmbFilter.ToolTip = "filter by selected bill of material level"
        End If
        If cmbFilter.Items.Count > 0 Then
            ' Selects the first entry so there is a valid index to query with; an empty combo
            ' leaves the index at -1.
            cmbFilter.SelectedIndex = 0
        End If
        ' Re-enables the handlers only once the combo is in its final state.
        lf = 1
        Forms.Cursor.Current = Forms.Cursors.Default
        '
    End Sub
    ''' <summary>
    ''' Looks up the ItemTypeID for the selected category and binds the server's reorder result
    ''' straight to the grid. If the combo is empty, the row lookup throws and the error is logged
    ''' instead.
    ''' </summary>
    Private Function LoadCategoryReport() As Boolean
        '
        'get category reorder data and load to grid
        Try
            '
            Dim rptSF As rem_gen.IinvReports = CType(Activator.GetObject(GetType(rem_gen.IinvReports), locationURI), rem_gen.IinvReports)
            ' Category reports pass the positive item type ID to reOrder.
            dgv1.DataSource = rptSF.reOrder(dsAttributesCache.Tables(0).Rows(cmbFilter.SelectedIndex).Item("ItemTypeID"), My.Settings.UserID, m_UserS)
            ' Shows 0 as the current row until a selection updates the caption.
            lblRow.Text = "0 of " & dgv1.Rows.Count.ToString
            '
            Return True
            '
        Catch ex As Exception
            '
            Dim strMessage As String = Title & " , Error  - unable to load reorder report by category "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
            Return False
        End Try
    End Function
    Private Function LoadBMReport() As Boolean
        '
        'get bill of material reorder data and load to grid
        Try
            '
            Dim rptSF As rem_gen.IinvReports = CType(Activator.GetObject(GetType(rem_gen.IinvReports), locationURI), rem_gen.IinvReports)
            ' The bill of material report calls the same reOrder method but negates the level ID,
            ' so a LevelsID of 3 is sent as -3; the sign is the only difference from the category
            ' call.
            dgv1.DataSource = rptSF.reOrder(-dsAttributesCache.Tables(6).Rows(cmbFilter.SelectedIndex).Item("LevelsID"), My.Settings.UserID, m_UserS)
            lblRow.Text = "0 of " & dgv1.Rows.Count.ToString
            '
            Return True
            '
        Catch ex As Exception
            '
            Dim strMessage As String = Title & " , Error  - unable to load reorder report by bom "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Only marks cells; it never cancels the edit. A negative or non-integer entry in the two
    ''' reorder columns gets an error mark, and a valid one is flagged as not saved until
    ''' btnSaveUpdates_Click clears it.
    ''' </summary>
    Private Sub dgvItems_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgv1.CellValidating
        '
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        '
        'trap validation details
        Dim intValue As Integer
        If dgv1.Columns(e.ColumnIndex).Name = "ReOrderLevel" Then
            ' For example, "-2" and "abc" both fail here, while "0" passes.
            If Not Integer.TryParse(e.FormattedValue.ToString, intValue) OrElse intValue < 0 Then
                dgv1.CurrentCell.ErrorText = "value must be a number"
            Else
                ' The error text also serves as a pending-change marker, showing the edited value
                ' has not yet been sent to the server.
                dgv1.CurrentCell.ErrorText = "not saved"
            End If
        ElseIf dgv1.Columns(e.ColumnIndex).Name = "ReOrderQty" Then
            If Not Integer.TryParse(e.FormattedValue.ToString, intValue) OrElse intValue < 0 Then
                dgv1.CurrentCell.ErrorText = "value must be a number"
            Else
                dgv1.CurrentCell.ErrorText = "not saved"
            End If
        End If
        '
    End Sub
    ''' <summary>
    ''' The text box holds a 1-based row number, so entering 5 scrolls to and selects grid index 4;
    ''' numbers above the row count are ignored.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '
        If SharedFunctions.WholeNumber.valid(txtCurrentRow.Text) Then
            Dim rownumber As Integer = CInt(txtCurrentRow.Text)
            ' Rejects numbers past the last row; the lower bound depends only on the
            ' WholeNumber.valid check.
            If rownumber <= dgv1.Rows.Count Then
                dgv1.FirstDisplayedScrollingRowIndex = rownumber - 1
                dgv1.CurrentCell = dgv1.Rows(rownumber - 1).Cells(0)
                setCaptionText()
            Else
                'outside range
            End If
        Else
            'enter a whole number
        End If
    End Sub
    Private Sub dgv1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.Click
        setCaptionText()
    End Sub
    ''' <summary>
    ''' The bound is checked on the selected row and the move made from the current cell; with
    ''' full-row selection both point to the same row.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '
        If dgv1.SelectedRows.Count > 0 Then
            ' At the last row nothing moves.
            If dgv1.SelectedRows.Item(0).Index < dgv1.Rows.Count - 1 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex + 1).Cells(0)
                setCaptionText()
            Else
                'already at last row
            End If
        End If
    End Sub
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows.Item(0).Index > 0 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex - 1).Cells(0)
                setCaptionText()
            Else
                'already at first row
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shows the selected row 1-based in both the text box and the label, for example "Row 3 of
    ''' 20"; with no selection the labels keep their earlier text.
    ''' </summary>
    Private Sub setCaptionText()
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        txtCurrentRow.Text = (dgv1.SelectedRows.Item(0).Index + 1).ToString
        lblRow.Text = "Row " & (dgv1.SelectedRows.Item(0).Index + 1).ToString & " of " & dgv1.Rows.Count.ToString
    End Sub
    ''' <summary>
    ''' Saves only the selected row: it sends the item number with its reorder level and quantity,
    ''' and fixed filler values for every other detail field.
    ''' </summary>
    Private Sub btnSaveUpdates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If dgv1.SelectedRows.Count = 0 Then Exit Sub
            Forms.Cursor.Current = Forms.Cursors.WaitCursor
            Dim objInvReports As rem_gen.IInventoryForm = CType(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)
            ' The literal arguments are fixed fillers, so this call changes only what the server
            ' takes from the three grid values.
            objInvReports.updateDetails(dgv1.SelectedRows.Item(0).Cells("ItemNumber").Value, "n.a.", "", 0, "", 0, dgv1.SelectedRows.Item(0).Cells("ReOrderLevel").Value, dgv1.SelectedRows.Item(0).Cells("ReOrderQty").Value, 0, 0, 0, 0, 0, My.Settings.UserID, m_UserS)
            Forms.Cursor.Current = Forms.Cursors.Default
            ' Marks the row as updated on its description cell, and leaves the two reorder cells
            ' with empty error text, removing the earlier "not saved" marks.
            dgv1.SelectedRows.Item(0).Cells("ItemDescription").ErrorText = "updated"
            dgv1.SelectedRows.Item(0).Cells("ReOrderLevel").ErrorText = "-"
            dgv1.SelectedRows.Item(0).Cells("ReOrderLevel").ErrorText = ""
            dgv1.SelectedRows.Item(0).Cells("ReOrderQty").ErrorText = "-"
            dgv1.SelectedRows.Item(0).Cells("ReOrderQty").ErrorText = ""
        Catch ex As Exception
            Dim strMessage As String = Title & " , Error  - unable to update item re-order details "
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Marks Backspace as handled so the key goes no further up the element tree from the control
    ''' this handler is attached to.
    ''' </summary>
    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Back Then
            e.Handled = True
        End If
    End Sub
    '
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
