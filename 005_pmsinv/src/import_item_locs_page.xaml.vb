' A WPF page that builds a grid of item, warehouse and location rows, checks each row against
' remote services, and submits the set as new item locations. Rows come from CSV or Excel files,
' from manual entry, or from a server list of items that have no location. All loaders fill the
' shared dtRecords table, which is bound through a BindingSource to dgv1; validate marks column
' errors on its rows, and setCaptionText recounts those errors and the current row. Remote lookups
' use proxies built from locationURI, and location types come from table 3 of an attributes
' DataSet cached in an XML file. On unload the grid goes to an XML file named after the page and
' the warehouse choice goes to the registry; both are read back on load.
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.IO
Imports SharedFunctions
Imports pmsPrintFunctions
Imports pms_inv.ErrorMsgWrite
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports System.Windows.Input
Imports System.Windows.Navigation
Partial Public Class import_item_locs_page
    Inherits System.Windows.Controls.Page

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Working table behind the grid. tableSchema creates its columns. btnNoLocations replaces it
    ''' with a server copy and rebinds it, so code that holds a reference to the old table does not
    ''' see the new rows.
    ''' </summary>
    Dim dtRecords As New DataTable("records")
    ''' <summary>
    ''' Cached attribute tables. Table index 3 must supply the location types, with "Combined" used
    ''' as display text and "LocationTypeID" as the stored id. selectfile refuses to import while
    ''' fewer than four tables are loaded.
    ''' </summary>
    Dim dsAttributesCache As New DataSet
    Dim categoryError As Integer
    Dim MatError As Integer
    Dim bmError As Integer
    Dim bbError As Integer
    Dim itemError As Integer
    ''' <summary>
    ''' Value passed with UserID on every remote call. The load-time calls in Page_Loaded send
    ''' whatever value it holds at that moment.
    ''' </summary>
    Dim m_UserS As String
    ''' <summary>
    ''' Sits between dtRecords and dgv1. validate calls EndEdit on it so that an edit still in
    ''' progress in the grid reaches the table before the rows are checked.
    ''' </summary>
    Dim binding As New BindingSource
    ''' <summary>
    ''' Warehouse index from the server. Its row order matches the order of the items in
    ''' cmbWarehouses, so a combo index selects the matching row in NewItemEntry and
    ''' DefaultValuesNeeded.
    ''' </summary>
    Dim dtWareHouse As New DataTable
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Order matters: tableSchema adds the columns that readData loads into, loadAttributes
        ' fills and selects in cmbLocationType, and the warehouse combo is
        ' filled before the saved index is applied below.
        statBarSettings()
        tableSchema()
        loadAttributes()
        readData()
        createPlantIndex()
        Try
            ' Per-user key holding the last warehouse selection, written by saveIndexes under the
            ' page's Name. When the key is missing, the first warehouse stays selected as set by
            ' createPlantIndex.
            Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\" & "Beltevex\" & Me.Name, True)
            If key IsNot Nothing Then
                Dim warehouseIndex As Object = key.GetValue("warehouse", 0)
                key.Close()
                ' The value is stored as a string and converts to an Integer on assignment. Any
                ' exception while reading or applying it is swallowed, which leaves the earlier
                ' selection in place.
                cmbWarehouses.SelectedIndex = warehouseIndex
            End If
        Catch ex As Exception
        End Try

    End Sub
    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim strMsg As String = Title & "  Error - unable to apply settngs  "
            WriteMsg(strMsg, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Shows the admin dialog modally. Nothing on this page changes with its result, and the form
    ''' is disposed afterwards.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frm As New frmAdmin
        If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        End If
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Goes back to the previous journal entry when there is one, otherwise to HomePage.xaml.
    ''' btnOK_Click follows the same route.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frm As New frmAbout
        frm.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' New Uri(String) treats the setting as an absolute address. A malformed or relative value
    ''' throws inside the Try and is reported through WriteMsg.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            'Open file
            Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
            ns.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to load help file url "
            WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to close"
            WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Sends the whole working table to ExcelPrintData with an empty second argument.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim xlPrint As New ExcelPrintData
        xlPrint.CopyToExcel(dtRecords, "")
    End Sub
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '= Find the print function
        If dtRecords.Rows.Count = 0 Then Exit Sub
        ' An empty table never opens the print dialog.
        printGrid()

    End Sub
    ''' <summary>
    ''' Print to paper
    ''' </summary>
    ''' <remarks></remarks>
    Dim lp As Integer
    ''' <summary>
    ''' Running page number for the footer.
    ''' </summary>
    Dim pc As Integer
    ''' <summary>
    ''' Builds a landscape document titled after the page and prints only when the dialog returns
    ''' OK. Both counters are reset just before Print, so every print job starts at row 0 and page
    ''' 1.
    ''' </summary>
    Private Sub printGrid()
        Dim doc As PrintDocument = New PrintDocument()
        doc.DefaultPageSettings.Landscape = True
        doc.DocumentName = Title
        ' PrintPage is raised once per page for as long as the handler sets HasMorePages to True.
        AddHandler doc.PrintPage, New PrintPageEventHandler(AddressOf printDoc_PrintPage)
        Dim dialog As PrintDialog = New PrintDialog
        dialog.Document = doc
        Dim result As DialogResult = dialog.ShowDialog
        If (result = DialogResult.OK) Then
            lp = 0
            pc = 0
            doc.Print()
        End If

    End Sub
    ''' <summary>
    ''' Draws one page: the account name, the page title, a rule, the names of the visible columns,
    ''' as many rows as fit, then a footer rule with the page number, print time and user. Column
    ''' width is the margin width shared equally among the columns whose ColumnMapping is not
    ''' Hidden.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim font As Font = New Font("Times New Roman", 14, FontStyle.Bold)
        Dim secondfont As Font = New Font("Arial", 10)
        Dim thirdfont As Font = New Font("Arial", 7)
        Dim stringFormat As StringFormat = New StringFormat
        Try
            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top
            ' Height of the 7-point font, used for row spacing, clip rectangles and small gaps.
            Dim stringheight As Single = thirdfont.GetHeight(e.Graphics)
            ' Height of the 10-point font, used for the gaps around the title lines and below the
            ' header row.
            Dim stringheight2 As Single = secondfont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, font, Brushes.Black, leftMargin, topMargin)
            ' Two medium line heights separate the account name from the page title.
            topMargin = topMargin + stringheight2
            topMargin = topMargin + stringheight2
            e.Graphics.DrawString(Me.Title, secondfont, Brushes.Black, leftMargin, topMargin)
            topMargin = topMargin + stringheight2
            topMargin = topMargin + stringheight
            '= Print column headers
            ' = set up column headers
            Dim point1 As Point = New Point(e.MarginBounds.Left, topMargin)
            Dim point2 As Point = New Point(e.MarginBounds.Right, topMargin)
            e.Graphics.DrawLine(Pens.Black, point1, point2)
            topMargin = topMargin + stringheight
            Dim linewidth As Integer = CInt((e.MarginBounds.Right) - (e.MarginBounds.Left))
            Dim noOflines As Integer = 0
            Dim colspacing As Integer = 0
            ' Counts the printable columns. With the tableSchema layout this gives six, because
            ' StoreID and LocationTypeID are hidden.
            For i As Integer = 0 To (dtRecords.Columns.Count - 1)
                If dtRecords.Columns.Item(i).ColumnMapping <> MappingType.Hidden Then
                    noOflines = noOflines + 1
                End If
            Next
            ' Equal share per column. Example: a margin width of 1000 and six visible columns give
            ' CInt(166.67) = 167. If no column were visible the division would give Infinity and
            ' CInt would throw, which lands in the Catch below.
            linewidth = CInt(linewidth / noOflines)

            For i As Integer = 0 To (dtRecords.Columns.Count - 1)
                If dtRecords.Columns.Item(i).ColumnMapping <> MappingType.Hidden Then
                    e.Graphics.DrawString(dtRecords.Columns.Item(i).ColumnName.ToString, thirdfont, Brushes.Black, leftMargin, topMargin)
                    leftMargin = leftMargin + linewidth
                End If
            Next
            topMargin = topMargin + stringheight2
            ' Resets the horizontal position so the rows start at the left margin.
            leftMargin = e.MarginBounds.Left
            '= Column headers - end  
            ' Rows that fit above the footer; each row takes two small-font line heights, and 25
            ' units are kept for the footer line at Bottom - 15 and the text at Bottom. Example:
            ' Bottom 800, topMargin 180 and a line height of 11 give (800 - 25 - 180) / 22 =
            ' 27.05, so 27 rows.
            Dim lpp As Single = CInt((((e.MarginBounds.Bottom) - 25 - topMargin) / (stringheight + stringheight)))
            Dim count As Integer = 0
            '= Print row items
            Do While count < lpp
                If lp = dtRecords.Rows.Count Then Exit Do
                For i As Integer = 0 To (dtRecords.Columns.Count - 1)
                    If dtRecords.Columns.Item(i).ColumnMapping <> MappingType.Hidden Then
                        ' Each cell is clipped to its column width and one small line height, so
                        ' long text cannot spill into the next column or row.
                        Dim rectangleF As RectangleF = New RectangleF(leftMargin, topMargin, linewidth, stringheight)
                        ' Every column except the table's last gets ellipsis trimming. With the
                        ' tableSchema layout the last column is the hidden LocationTypeID, so
                        ' every printed cell is trimmed this way.
                        If i < (dtRecords.Columns.Count - 1) Then
                            stringFormat.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            stringFormat.Trimming = StringTrimming.None
                        End If
                        ' Values are read by table column index, the same index the header loop
                        ' used, so each value sits under its own header.
                        e.Graphics.DrawString(dtRecords.Rows.Item(lp).Item(i).ToString, thirdfont, Brushes.Black, rectangleF, stringFormat)
                        leftMargin = leftMargin + linewidth
                    End If
                Next
                ' A row advances by two small line heights, the same row height that the lpp
                ' divisor assumes.
                topMargin = topMargin + stringheight
                topMargin = topMargin + stringheight
                leftMargin = e.MarginBounds.Left
                count = count + 1
                lp = lp + 1

            Loop
            ' More pages are requested while unprinted rows remain. Example: 60 rows at 27 rows
            ' per page print as pages of 27, 27 and 6.
            If lp < dtRecords.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            '= Print footer
            Dim point3 As Point = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim point4 As Point = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, point3, point4)
            ' Incremented once per page and reset to 0 by printGrid.
            pc = pc + 1
            ' The page number starts 50 units left of the right margin, on the bottom margin line
            ' below the footer rule at Bottom - 15.
            e.Graphics.DrawString("Page: " & pc.ToString, thirdfont, Brushes.Black, CInt((e.MarginBounds.Right) - 50), e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now & "  " & "Printed by: " & My.Settings.UserName, thirdfont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)

        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to print transactions  "
            WriteMsg(strMsg, ex.Message, True)
        Finally
            ' New fonts and a new StringFormat are created on every page call, so they are
            ' disposed here whether or not drawing succeeded.
            font.Dispose()
            secondfont.Dispose()
            thirdfont.Dispose()
            stringFormat.Dispose()
        End Try
    End Sub
#Region "Page"
    ''' <summary>
    ''' Creates the eight table columns and the six visible grid columns, then binds the grid. This
    ''' must run before readData, whose ReadXml fills these existing columns.
    ''' </summary>
    Private Sub tableSchema()
        Try
            dtRecords.Columns.Add("ItemNumber", GetType(System.String))
            dtRecords.Columns.Add("Description", GetType(System.String))
            dtRecords.Columns.Add("Warehouse", GetType(System.String))
            dtRecords.Columns.Add("Location", GetType(System.String))
            ' Quantity and value are kept as strings so that imported text stays exactly as read
            ' until validate checks it. Numeric zeros assigned elsewhere are stored as "0", the
            ' value validate skips.
            dtRecords.Columns.Add("CreditQty", GetType(System.String))
            dtRecords.Columns.Add("UnitValue", GetType(System.String))
            ' StoreID and LocationTypeID are filled by validate or NewItemEntry. Marking them
            ' Hidden keeps them out of the printout and the Excel template.
            dtRecords.Columns.Add("StoreID", GetType(System.Int32))
            dtRecords.Columns.Add("LocationTypeID", GetType(System.Int32))
            dtRecords.Columns("StoreID").ColumnMapping = MappingType.Hidden
            dtRecords.Columns("LocationTypeID").ColumnMapping = MappingType.Hidden

            With dgv1
                .EditMode = DataGridViewEditMode.EditOnEnter
                .BorderStyle = BorderStyle.None
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = True ' we need to adjust for spaces
                .ScrollBars = ScrollBars.Both
                .AllowUserToDeleteRows = False ''we need to adjust for spaces
                .RowsDefaultCellStyle.BackColor = Color.White
                .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
                .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
                .BackgroundColor = SystemColors.Window
                .ForeColor = Color.Black
                .DefaultCellStyle.SelectionForeColor = Color.Black
                .DefaultCellStyle.SelectionBackColor = Color.LightBlue
                ' The grid shows only the columns added below, so the hidden id columns never get
                ' a grid column.
                .AutoGenerateColumns = False
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                .ReadOnly = False
                .RowHeadersDefaultCellStyle.ForeColor = Color.Black
                .RowHeadersDefaultCellStyle.BackColor = Color.Silver
                .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
                .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
                .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver
                Dim dc0 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
                dc0.DataPropertyName = "ItemNumber"
                dc0.Name = "ItemNumber"
                dc0.HeaderText = "ItemNumber"
                dc0.Width = 135
                .Columns.Add(dc0)

                Dim dc1 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
                dc1.DataPropertyName = "Description"
                dc1.Name = "Description"
                dc1.HeaderText = "Description"
                dc1.Width = 230
                .Columns.Add(dc1)

                Dim dc4 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
                dc4.DataPropertyName = "Warehouse"
                dc4.Name = "Warehouse"
                dc4.HeaderText = "Warehouse"
                dc4.Width = 125
                .Columns.Add(dc4)

                Dim dc2 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
                dc2.DataPropertyName = "Location"
                dc2.Name = "Location"
                dc2.HeaderText = "Location"
                dc2.Width = 125
                .Columns.Add(dc2)
                Dim dc3 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
                dc3.DataPropertyName = "CreditQty"
                dc3.Name = "CreditQty"
                dc3.HeaderText = "Credit Qty"
                dc3.Width = 125
                .Columns.Add(dc3)
                Dim dc6 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
                dc6.DataPropertyName = "UnitValue"
                dc6.Name = "UnitValue"
                dc6.HeaderText = "Unit Value"
                dc6.Width = 95
                .Columns.Add(dc6)
            End With

            ' The grid binds to the BindingSource rather than the table directly; btnNoLocations
            ' swaps the table by changing only binding.DataSource.
            binding.DataSource = dtRecords
            dgv1.DataSource = binding
            setCaptionText()

        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to set table schema details."
            WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Fetches the warehouse index and fills the combo with PlantName in table row order, then
    ''' selects the first entry. On failure it shows a message and returns False; Page_Loaded does
    ''' not read the return value.
    ''' </summary>
    Private Function createPlantIndex() As Boolean
        Try
            Dim rem_sales As rem_gen.IPlant
            rem_sales = Activator.GetObject(GetType(rem_gen.IPlant), locationURI)
            ' Copy keeps a separate local table, independent of the table returned by the remote
            ' call.
            dtWareHouse = rem_sales.loadPlantIndex(My.Settings.UserID, m_UserS).Copy

            For i As Integer = 0 To dtWareHouse.Rows.Count - 1
                cmbWarehouses.Items.Add(dtWareHouse.Rows(i)("PlantName"))
            Next
            If cmbWarehouses.Items.Count > 0 Then cmbWarehouses.SelectedIndex = 0
        Catch ex As Exception
            MsgBox("Database error - unable to load warehouse index")
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Loads the attribute tables from the local cache file when it exists, otherwise from the
    ''' server; a read failure also falls back to the server. It then lists the location types from
    ''' table 3. If that table is missing, the exception is caught, the combo stays empty, and
    ''' validate and NewItemEntry then stop at "Location code not selected".
    ''' </summary>
    Private Sub loadAttributes()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        dsAttributesCache.Clear()
        ' Removing the tables, and not just their rows, lets ReadXml rebuild the schema saved in
        ' the file.
        dsAttributesCache.Tables.Clear()
        Try
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\inv_attributes.xml") Then
                dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml")
            Else
                getItemValueRangesDB()
            End If
        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to read attributes file  "
            WriteMsg(strMsg, ex.Message, True)
            getItemValueRangesDB()
        End Try

        cmbLocationType.Items.Clear()
        Try
            For i As Integer = 0 To dsAttributesCache.Tables(3).Rows.Count - 1
                cmbLocationType.Items.Add(dsAttributesCache.Tables(3).Rows(i).Item("Combined"))
            Next
            ' Index 0 of the combo matches row 0 of table 3, because items are added in table row
            ' order. validate and NewItemEntry rely on this match.
            If cmbLocationType.Items.Count > 0 Then cmbLocationType.SelectedIndex = 0
        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to set attributes"
            WriteMsg(strMsg, ex.Message, True)

        End Try


    End Sub
    ''' <summary>
    ''' Replaces the in-memory cache with a fresh server copy, then writes it to the cache file with
    ''' its schema so that a later ReadXml restores the same tables and column types. A failed write
    ''' is reported but keeps the fetched data in memory.
    ''' </summary>
    Private Sub getItemValueRangesDB()
        Try
            dsAttributesCache.Clear()
            Dim rem_inv As rem_gen.Iadministration
            rem_inv = Activator.GetObject(GetType(rem_gen.Iadministration), locationURI)
            dsAttributesCache = rem_inv.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy()
            '= Save new attributes to xml file
            Try
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                Dim strMsg As String = "Refresh , Error  - unable to save attributes locally  "
                WriteMsg(strMsg, ex.Message, True)
            End Try
        Catch ex As Exception
            Dim strMsg As String = "Refresh , Error  - unable to load attributes"
            WriteMsg(strMsg, ex.Message, True)

        End Try
    End Sub
    ''' <summary>
    ''' Restores the preview written by saveData into the columns that tableSchema has already
    ''' created. When no file exists the table stays empty.
    ''' </summary>
    Private Sub readData()
        Try
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\" & Me.Name & ".xml") Then
                dtRecords.ReadXml(My.Application.Info.DirectoryPath & "\" & Me.Name & ".xml")
                setCaptionText()
            End If
        Catch ex As Exception
            Dim strMsg As String = "Refresh , Error  - unable to read saved preview file"
            WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the cache file first, then loadAttributes reads it back. If the server call or the
    ''' write fails, loadAttributes reads the older file that is still on disk.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        '= Resets the value ranges in local file 
        '= by reading them again from the database
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        resetValueRangesDB()
        loadAttributes()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Fetches the attributes and writes only the cache file; dsAttributesCache is left untouched
    ''' here. It returns False when the fetch fails, and btnRefresh_Click ignores the result.
    ''' </summary>
    Private Function resetValueRangesDB() As Boolean
        Try
            Dim rem_inv As rem_gen.Iadministration
            rem_inv = Activator.GetObject(GetType(rem_gen.Iadministration), locationURI)
            Dim dsAttributesCachenew As New DataSet
            dsAttributesCachenew = rem_inv.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy()
            '= Save new attributes to xml file
            Try
                dsAttributesCachenew.WriteXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                Dim strMsg As String = "Refresh , Error  - unable to save attributes locally  "
                WriteMsg(strMsg, ex.Message, True)
            End Try
        Catch ex As Exception
            Dim strMsg As String = "Refresh , Error  - unable to load attributes"
            WriteMsg(strMsg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

#End Region
#Region "Actions Ribbon"
    ''' <summary>
    ''' Jumps to a 1-based row number typed in txtCurrentRow. Example: entering 3 scrolls to and
    ''' selects grid row index 2. Values below 1 or above the grid's row count, which includes the
    ''' new-row placeholder, are ignored.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If WholeNumber.valid(txtCurrentRow.Text) = False Then Exit Sub
        Dim nr As Integer = txtCurrentRow.Text
        If nr > 0 AndAlso nr <= dgv1.Rows.Count Then
            dgv1.FirstDisplayedScrollingRowIndex = nr - 1
            dgv1.CurrentCell = dgv1.Rows(nr - 1).Cells(0)
            setCaptionText()
        End If
    End Sub
    ''' <summary>
    ''' Refreshes the status line, the count of rows that carry errors, and the current position.
    ''' The position is 1-based and shows 0 when no row is selected; example: selected index 4 in a
    ''' 10-row table shows "Row 5 of 10".
    ''' </summary>
    Private Sub setCaptionText()
        Try
            lblEmailStatus.Text = "Status: New"
            '= Get the count of errors
            Dim errs As Integer = 0
            Dim count As Integer = 0
            For r As Integer = 0 To (dtRecords.Rows.Count - 1)
                If dtRecords.Rows(r).HasErrors = True Then errs = errs + 1
            Next
            txtCaptionErrors.Text = "Error lines: " & errs.ToString
            '= get current row
            count = -1
            If dgv1.SelectedRows.Count > 0 Then
                count = dgv1.SelectedRows.Item(0).Index
            End If
            lblRow.Text = "Row " & (count + 1).ToString & " of " & dtRecords.Rows.Count.ToString
            txtCurrentRow.Text = (count + 1).ToString
        Catch ex As Exception
            Dim strMsg As String = Title & "   Error - unable to read errors "
            WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Six-column CSV: ItemNumber, Description, Warehouse, Location, CreditQty, UnitValue.
    ''' </summary>
    Private Sub mnuFullTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        selectfile("csv")
    End Sub
    ''' <summary>
    ''' Five-column CSV without the unit value; UnitValue is loaded as 0.
    ''' </summary>
    Private Sub mnuImportItemNo_Desc_Loc_Qty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        selectfile("csvNoUnitVal")
    End Sub

    ''' <summary>
    ''' Four-column CSV with item, description, warehouse and location only; both numeric columns
    ''' are loaded as 0.
    ''' </summary>
    Private Sub mnuImportItemNo_Desc_Loc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        selectfile("csvLocOnly")
    End Sub
    Private Sub mnuImport_Excel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The Excel query addresses the sheet by this name, so it must be filled in before the
        ' file dialog opens.
        If txtWorkSheetName.Text = "" Then
            MessageBox.Show("Worksheet name must be specified", "Excel Import", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        selectfile("xls")
    End Sub

    ''' <summary>
    ''' Clears the table and loads one of four formats. The CSV branches read the whole file and
    ''' take each line that has exactly the expected number of comma-separated fields, so fields
    ''' cannot contain commas. Lines whose first field is exactly "ItemNumber" are skipped as
    ''' headers. AcceptChanges, validate and setCaptionText run afterwards in every case, including
    ''' a cancelled dialog.
    ''' </summary>
    Private Sub selectfile(ByVal filetype As String)
        ' Location types come from table 3, so at least four attribute tables must be loaded.
        If dsAttributesCache.Tables.Count < 4 Then
            MessageBox.Show("Location types must be specified'", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim myStream As StreamReader
        Dim data As String
        Dim myStream2 As StreamReader
        Dim myStream3 As StreamReader
        Try
            ' The table is cleared before the dialog opens, so cancelling the dialog leaves the
            ' grid empty.
            dtRecords.Clear()
            If filetype = "csv" Then
                Dim openFileDialogB As New OpenFileDialog
                openFileDialogB.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                openFileDialogB.FilterIndex = 2
                If openFileDialogB.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    myStream = New StreamReader(openFileDialogB.OpenFile)
                    If (myStream Is Nothing) Then
                        MessageBox.Show("No data loaded ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        Exit Sub
                    End If
                    data = myStream.ReadToEnd()
                    myStream.Close()
                    dtRecords.BeginLoadData()
                    ' With Multiline, ^ and $ match at each line, and $ matches before "\n" only.
                    ' With CRLF line endings the last field keeps a trailing "\r", which the
                    ' TrimEnd calls remove. Example: "A100,Bolt,Main,B-01,5,2.50" yields the six
                    ' fields in table column order.
                    Dim strRegex As String = "^([^,]*),([^,]*),([^,]*),([^,]*),([^,]*),([^,]*)$"
                    ' A file in which no line has exactly six fields is rejected before any row is
                    ' added.
                    If Regex.Matches(data, strRegex, RegexOptions.Multiline).Count = 0 Then
                        MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        dtRecords.EndLoadData()
                        Exit Sub
                    End If
                    For Each we As Match In Regex.Matches(data, strRegex, RegexOptions.Multiline)
                        ' Only the exact text "ItemNumber" is treated as the header line; a header
                        ' spelled any other way is loaded as a data row.
                        If we.Groups(1).Value.ToString <> "ItemNumber" Then
                            Dim values() As Object = {we.Groups(1).Value.ToString, we.Groups(2).Value.ToString.TrimEnd, we.Groups(3).Value.TrimEnd, we.Groups(4).Value.TrimEnd, we.Groups(5).Value.TrimEnd, we.Groups(6).Value.TrimEnd}
                            ' The table has no primary key, so every call appends a new row.
                            ' Values fill the first six columns in order, and StoreID and
                            ' LocationTypeID stay null until validate sets them.
                            dtRecords.LoadDataRow(values, False)
                        End If
                    Next
                    ' Any exception from EndLoadData is ignored, so the loaded rows still go on to
                    ' validation.
                    Try
                        dtRecords.EndLoadData()
                    Catch
                    End Try
                End If
            ElseIf filetype = "csvNoUnitVal" Then
                Dim openFileDialogB As New OpenFileDialog
                openFileDialogB.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                openFileDialogB.FilterIndex = 2
                If openFileDialogB.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    myStream2 = New StreamReader(openFileDialogB.OpenFile)
                    If (myStream2 Is Nothing) Then
                        MessageBox.Show("No data loaded", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        Exit Sub
                    End If
                    data = myStream2.ReadToEnd()
                    myStream2.Close()
                    dtRecords.BeginLoadData()
                    ' Same handling with five fields; the sixth value, UnitValue, is fixed at 0.
                    Dim strRegex As String = "^([^,]*),([^,]*),([^,]*),([^,]*),([^,]*)$"
                    If Regex.Matches(data, strRegex, RegexOptions.Multiline).Count = 0 Then
                        MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        dtRecords.EndLoadData()
                        Exit Sub
                    End If
                    For Each we As Match In Regex.Matches(data, strRegex, RegexOptions.Multiline)
                        If we.Groups(1).Value.ToString <> "ItemNumber" Then
                            Dim values() As Object = {we.Groups(1).Value.ToString, we.Groups(2).Value.ToString.TrimEnd, we.Groups(3).Value.TrimEnd, we.Groups(4).Value.TrimEnd, we.Groups(5).Value.TrimEnd, 0}
                            dtRecords.LoadDataRow(values, False)
                        End If
                    Next
                    Try
                        dtRecords.EndLoadData()
                    Catch
                    End Try
                End If

            ElseIf filetype = "csvLocOnly" Then
                Dim openFileDialogB As New OpenFileDialog
                openFileDialogB.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                openFileDialogB.FilterIndex = 2
                If openFileDialogB.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    myStream3 = New StreamReader(openFileDialogB.OpenFile)
                    If (myStream3 Is Nothing) Then
                        MessageBox.Show("No data loaded", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        Exit Sub
                    End If
                    data = myStream3.ReadToEnd()
                    myStream3.Close()
                    dtRecords.BeginLoadData()
                    ' Four fields; CreditQty and UnitValue are both fixed at 0.
                    Dim strRegex As String = "^([^,]*),([^,]*),([^,]*),([^,]*)$"
                    If Regex.Matches(data, strRegex, RegexOptions.Multiline).Count = 0 Then
                        MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        dtRecords.EndLoadData()
                        Exit Sub
                    End If
                    For Each we As Match In Regex.Matches(data, strRegex, RegexOptions.Multiline)
                        If we.Groups(1).Value.ToString <> "ItemNumber" Then
                            Dim values() As Object = {we.Groups(1).Value.ToString, we.Groups(2).Value.ToString.TrimEnd, we.Groups(3).Value.TrimEnd, we.Groups(4).Value.TrimEnd, 0, 0}
                            dtRecords.LoadDataRow(values, False)
                        End If
                    Next
                    Try
                        dtRecords.EndLoadData()
                    Catch
                    End Try
                End If
            ElseIf filetype = "xls" Then
                Dim openFileDialogB As New OpenFileDialog
                openFileDialogB.Filter = "All files (*.*)|*.*|Excel files (*.xls)|*.xls"
                openFileDialogB.FilterIndex = 2
                If openFileDialogB.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    ' Opens the workbook through Jet OLE DB in Excel 8.0 format. HDR=YES makes the
                    ' first sheet row the column names, and MAXSCANROWS=16 limits the rows scanned
                    ' to guess column types.
                    Dim strConnection As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & openFileDialogB.FileName & ";Extended Properties=""Excel 8.0;HDR=YES;MAXSCANROWS=16;"";"
                    Dim Conn As New System.Data.OleDb.OleDbConnection(strConnection)
                    ' "]" is stripped so the name cannot close the bracketed identifier early, and
                    ' "$" addresses the whole sheet. Fill matches sheet columns to table columns
                    ' by name, so the headers must match the table's column names.
                    Dim DataA As New System.Data.OleDb.OleDbDataAdapter("Select * from [" & txtWorkSheetName.Text.Replace("]", "") & "$]", strConnection)
                    Conn.Open()
                    Try
                        DataA.Fill(dtRecords)
                    Finally
                        Conn.Close()
                    End Try
                End If

            End If
        Catch ex As Exception

            ' The message is shown only when no row in the table carries errors.
            If dtRecords.HasErrors = False Then MsgBox("Unable to read file. Check if used by another application  - " & ex.Message.ToString)

        End Try
        ' Commits the loaded rows before validation.
        dtRecords.AcceptChanges()
        validate()
        setCaptionText()
    End Sub

    ''' <summary>
    ''' Re-checks every row against the current warehouse list and the current location type
    ''' selection.
    ''' </summary>
    Private Sub btnValidateAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '= CLICK Check all record. This seems very stupid excecp that 
        '= excess unit price in user records shuld be fixed
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        validate()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Checks every row against the server and the page's selections. It marks column errors for an
    ''' unknown item, an existing location, a quantity that fails WholeNumber.valid, a value that
    ''' fails verifyDecimal.valid, or an unknown warehouse, and fills LocationTypeID and StoreID. A
    ''' missing warehouse list or location type leaves through Exit Function, which returns the
    ''' Boolean default False, as does a thrown exception.
    ''' </summary>
    Private Function validate() As Boolean
        Try
            '= Return of false indicates serious error
            binding.EndEdit()
            If dtWareHouse.Rows.Count = 0 Then
                MessageBox.Show("Warehouse(s) must be specified", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            End If
            Dim loctype As Integer = cmbLocationType.SelectedIndex
            If loctype < 0 Then
                MessageBox.Show("Location code not selected", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            End If

            ' Sorting by PlantName lets Find locate a warehouse row by its name; Find returns -1
            ' when there is no match.
            Dim myview As New DataView(dtWareHouse)
            myview.Sort = "PlantName"

            ' The two proxies are created once and reused for every row in the loop.
            Dim rem_inv As rem_gen.IitemIndex = Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI)
            Dim rem_inv2 As rem_gen.IStores = Activator.GetObject(GetType(rem_gen.IStores), locationURI)
            Dim dtItemMaster As New DataTable
            Dim j As Integer = 0
            For Each r As DataRow In dtRecords.Rows
                ' Errors from an earlier pass are cleared so that only the current checks count.
                r.ClearErrors()
                ' Null cells from grid entry or Excel import get defaults. The "0" defaults skip
                ' the numeric checks further down.
                If IsDBNull(r.Item("ItemNumber")) Then r.Item("ItemNumber") = ""
                If IsDBNull(r.Item("Location")) Then r.Item("Location") = ""
                If IsDBNull(r.Item("CreditQty")) Then r.Item("CreditQty") = "0"
                If IsDBNull(r.Item("UnitValue")) Then r.Item("UnitValue") = "0"
                ' = GetItem details
                dtItemMaster = rem_inv.verifyItemNumber(CStr(r.Item("ItemNumber")), My.Settings.UserID, m_UserS).Copy
                If dtItemMaster.Rows.Count = 0 Then
                    r.SetColumnError("ItemNumber", "Invalid Item Number")
                Else
                    r.Item("ItemNumber") = dtItemMaster.Rows.Item(0).Item("ItemNumber")
                    r.Item("Description") = dtItemMaster.Rows.Item(0).Item("ItemDesc")
                End If
                ' = Validate Location get item id
                '  = if item number blank gets all item ids matching the location
                dtItemMaster.Clear()
                ' Unchecked, only the same item and location pair counts as a clash. Checked, the
                ' item number is sent empty, so a location already used by any item counts. Any
                ' returned row means the location exists.
                If chkLocationUnique.IsChecked = False Then
                    dtItemMaster = rem_inv2.verifyStoreLocation(CStr(r.Item("ItemNumber")), CStr(r.Item("Location")), My.Settings.UserID, m_UserS).Copy
                Else
                    dtItemMaster = rem_inv2.verifyStoreLocation("", CStr(r.Item("Location")), My.Settings.UserID, m_UserS).Copy
                End If

                If dtItemMaster.Rows.Count > 0 Then
                    r.SetColumnError("Location", "Location already exists")
                End If
                ' An exception while copying this row into the lookup result is also reported as a
                ' location clash.
                Try
                    dtItemMaster.ImportRow(r)
                Catch
                    r.SetColumnError("Location", "Location already exists")
                End Try

                ' Under late binding the cell is compared as a string, so only the exact text "0"
                ' skips the whole-number check.
                If Not r.Item("CreditQty") = "0" Then
                    If WholeNumber.valid(CStr(r.Item("CreditQty"))) = False Then
                        r.SetColumnError("CreditQty", "Credit Qty must be a whole number ")
                    End If
                End If
                r.Item("UnitValue") = r.Item("UnitValue")
                If Not r.Item("UnitValue") = "0" Then
                    If verifyDecimal.valid(CStr(r.Item("UnitValue"))) = False Then
                        r.SetColumnError("UnitValue", "Unit value must be in a ##.00 format ")
                    End If
                End If
                ' j counts loop passes, so Rows(j) is the same row as r. Every row receives the
                ' single location type selected in the combo, regardless of its contents.
                dtRecords.Rows(j).Item("LocationTypeID") = dsAttributesCache.Tables(3).Rows(loctype).Item("LocationTypeID")
                ' = Validate warehouse name, get warehouse ID
                If IsDBNull(r.Item("Warehouse")) Then r.Item("Warehouse") = ""
                ' Warehouse names from the file or grid must exactly match a PlantName in the
                ' server index to receive a StoreID.
                Dim pos As Integer = myview.Find(r.Item("Warehouse"))
                If pos < 0 Then
                    r.SetColumnError("Warehouse", "Invalid Warehouse ")
                Else
                    dtRecords.Rows(j).Item("StoreID") = myview(pos).Item("PlantID")
                End If
                j = j + 1
            Next
        Catch ex As Exception
            '= Modify msg to remove variable info ie userid
            Dim msg As String = "Unable to validate preview "
            WriteMsg(msg, ex.Message.ToString, True)
            Return False
        End Try
        dtRecords.AcceptChanges()
        setCaptionText()
        Return True
    End Function
    ''' <summary>
    ''' Opens warehouse setup. The combo and dtWareHouse are filled only on page load, so changes
    ''' made here appear the next time the page loads.
    ''' </summary>
    Private Sub btnModifyWarehouse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frm As New frmPlantSetUp
        If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        End If
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Builds an Excel template from the visible column names, which are the same names the Excel
    ''' import matches by.
    ''' </summary>
    Private Sub btnTemplateExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim xlPrint As New ExcelPrintData
        Dim arHeaders As New ArrayList
        For i As Integer = 0 To (dtRecords.Columns.Count - 1)
            If dtRecords.Columns.Item(i).ColumnMapping <> MappingType.Hidden Then
                arHeaders.Add(dtRecords.Columns.Item(i).ColumnName)
            End If
        Next
        xlPrint.ImportTemplate(arHeaders)

    End Sub

    Private Sub dgv1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgv1.Click
        setCaptionText()
    End Sub
    ''' <summary>
    ''' Moves the current cell down one row, stopping at the grid's last row, which can be the
    ''' new-row placeholder.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows.Item(0).Index < (dgv1.Rows.Count - 1) Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex + 1).Cells(0)
                setCaptionText()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Moves the current cell up one row, stopping at the first row.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows.Item(0).Index > 0 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex - 1).Cells(0)
                setCaptionText()
            End If
        End If

    End Sub
    Private Sub btnClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        dtRecords.Clear()
        setCaptionText()

    End Sub
    ''' <summary>
    ''' The new-row placeholder cannot be removed. Removing a bound grid row removes or deletes its
    ''' table row, and AcceptChanges then drops a deleted row from the table entirely.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        If dgv1.SelectedRows.Item(0).IsNewRow Then Exit Sub
        dgv1.Rows.RemoveAt(dgv1.SelectedRows.Item(0).Index)
        dtRecords.AcceptChanges()
        setCaptionText()
    End Sub

    '= New item std entry techniques

    Private Sub txtNewItem_Keydown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        ' Return or Escape submits the typed item. A known item number is added directly; an
        ' unknown one opens the search, and an empty search result adds nothing.
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Return Then
            Dim rem_inv As rem_gen.IitemIndex = Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI)
            Dim dtItemNo As New DataTable
            dtItemNo = rem_inv.verifyItemNumber(txtNewItem.Text, My.Settings.UserID, m_UserS).Copy
            If dtItemNo.Rows.Count = 0 Then
                txtNewItem.Text = findItem(txtNewItem.Text)
                If txtNewItem.Text = "" Then Exit Sub
            End If
            NewItemEntry(txtNewItem.Text, "")
            txtNewItem.Focus()
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Button form of the same entry path, with the verify call guarded so that a server error
    ''' stops the entry.
    ''' </summary>
    Private Sub btnGo_Click(sender As Object, e As System.EventArgs)
        Dim rem_inv As rem_gen.IitemIndex = Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI)
        Dim dtItemNo As New DataTable
        Try
            dtItemNo = rem_inv.verifyItemNumber(txtNewItem.Text, My.Settings.UserID, m_UserS).Copy
        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to verify item "
            WriteMsg(strMsg, ex.Message, True)
            Exit Sub
        End Try
        If dtItemNo.Rows.Count = 0 Then
            txtNewItem.Text = findItem(txtNewItem.Text)
            If txtNewItem.Text = "" Then Exit Sub
        End If
        NewItemEntry(txtNewItem.Text, "")
        txtNewItem.Focus()
    End Sub
    ''' <summary>
    ''' Runs a server item search on findString and lets the user choose a result in frmFindItem. It
    ''' returns the first column of the chosen row. An empty string comes back for no matches, a
    ''' cancelled dialog, no selection, or an error.
    ''' </summary>
    Public Function findItem(ByVal findString As String) As String
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim rem_inv As rem_gen.IitemIndex = Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI)
            Dim dt2 As New DataTable
            dt2 = rem_inv.loadItemIndex(My.Settings.UserID, m_UserS, findString, "", "", 0, 1, 0, 1).Copy
            If dt2.Rows.Count > 0 Then
                Using frm As New frmFindItem
                frm.DataGrid1.DataSource = dt2
                If frm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    Dim rowIndex As Integer = frm.DataGrid1.CurrentRowIndex
                    If rowIndex < 0 Then
                        Return ""
                    Else
                        ' The cell in column 0 of the selected row is returned as the item number,
                        ' converted to a String.
                        Return frm.DataGrid1.Item(rowIndex, 0)
                    End If
                End If
                End Using
            Else
                MessageBox.Show("Item not found.", "Inventory Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return ""
            End If
        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to find item "
            WriteMsg(strMsg, ex.Message, True)
            Return ""
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' The dialog receives a copy of the attribute cache, so anything it changes does not reach
    ''' this page's cache. A set cancel flag adds nothing.
    ''' </summary>
    Private Sub btnAddNewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim frm As New frmSelectItemIndexOEDialog
        frm.dsAttributesCache = dsAttributesCache.Copy
        frm.UserID = My.Settings.UserID
        frm.UserS = m_UserS
        frm.ShowDialog()
        If frm.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If frm.cancel = True Then frm.Dispose() : Exit Sub
            Try
                NewItemEntry(frm.ItemNo, frm.ItemDesc)
            Catch ex As Exception
                Dim strMsg As String = Title & " , Error  - unable to add item "
                WriteMsg(strMsg, ex.Message, True)
            End Try
        End If
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Same flow through the extended search form, which returns the item number in findItem.
    ''' </summary>
    Private Sub btnViewAdditionalSearch_Click(sender As Object, e As System.EventArgs)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim frm As New frmInvSearch1
        frm.UserID = My.Settings.UserID
        frm.UserS = m_UserS
        frm.ShowDialog()
        If frm.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If frm.Cancel = True Then frm.Dispose() : Exit Sub
            Try
                NewItemEntry(frm.findItem, frm.ItemDesc)
            Catch ex As Exception
                Dim strMsg As String = Title & " , Error  - unable to add item "
                WriteMsg(strMsg, ex.Message, True)
            End Try
        End If
        frm.Dispose()
    End Sub

    '= Updated entry and fill item details
    Private Sub NewItemEntry(ByVal itemno As String, ByVal itemdesc As String)
        ' Adds a row at the top with the selected warehouse name and id, the selected location
        ' type, an empty location to be typed in, and zeros for quantity and value. An empty item
        ' number or no warehouse selection adds nothing.
        Try
            If itemno = "" Then Exit Sub
            Dim index As Integer = cmbWarehouses.SelectedIndex
            If index < 0 Then Exit Sub

            Dim loctype As Integer = cmbLocationType.SelectedIndex
            If loctype < 0 Then
                MessageBox.Show("Location code not selected", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Dim dr As DataRow = dtRecords.NewRow
            dr("ItemNumber") = itemno
            dr("Description") = itemdesc
            dr("Location") = ""
            ' The combo index also indexes dtWareHouse, because the combo was filled in table row
            ' order.
            dr("StoreID") = dtWareHouse.Rows(index).Item("PlantID")
            dr("Warehouse") = dtWareHouse.Rows(index).Item("PlantName")
            dr("CreditQty") = 0
            dr("UnitValue") = 0
            dr("LocationTypeID") = dsAttributesCache.Tables(3).Rows(loctype).Item("LocationTypeID")
            ' Inserting at 0 puts the newest row first. AcceptChanges then leaves it Unchanged,
            ' and the current cell moves to grid row 0, which is this row while the grid is
            ' unsorted.
            dtRecords.Rows.InsertAt(dr, 0)
            dtRecords.AcceptChanges()
            dgv1.CurrentCell = dgv1.Rows(0).Cells(0)
            setCaptionText()
        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to load single item."
            WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Sorting changes which row is selected, so the position text is refreshed.
    ''' </summary>
    Private Sub dgv1_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.Sorted
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        setCaptionText()
    End Sub
    ''' <summary>
    ''' Prefills the grid's new row with zero quantity and value and the selected warehouse name.
    ''' StoreID is not set here; validate resolves it from the name.
    ''' </summary>
    Private Sub dataGridView1_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgv1.DefaultValuesNeeded
        Dim index As Integer = cmbWarehouses.SelectedIndex
        If index < 0 Then Exit Sub
        Dim row As DataGridViewRow = e.Row
        row.Cells("CreditQty").Value = 0
        row.Cells("UnitValue").Value = 0
        row.Cells("Warehouse").Value = dtWareHouse.Rows(index).Item("PlantName")
    End Sub
    ''' <summary>
    ''' Raised when the grid cannot write a cell value into its column; it marks the current cell
    ''' and shows a stop message.
    ''' </summary>
    Private Sub dgv1_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgv1.DataError
        dgv1.CurrentCell.ErrorText = "Input Error"
        MessageBox.Show("Data entry error ", Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
    End Sub
    ''' <summary>
    ''' Grid edits are never blocked here; all checking happens in validate.
    ''' </summary>
    Private Sub dgv1_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgv1.CellValidating
        e.Cancel = False
    End Sub

    ''' <summary>
    ''' Flags rows that have no StoreID, runs validate, and refuses to save while any row has
    ''' errors. After confirmation it sends the whole table with insertLoc. The status shows "Saved"
    ''' only when the insert call returns without throwing.
    ''' </summary>
    Private Sub btnImportSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtRecords.Rows.Count = 0 Then Exit Sub

        For i As Integer = 0 To dtRecords.Rows.Count - 1
            If IsDBNull(dtRecords.Rows(i).Item("StoreID")) Then
                dtRecords.Rows(i).SetColumnError("Warehouse", "Store name not specified")
            End If
        Next
        ' False means validate hit an exception or was missing a warehouse list or location type,
        ' so nothing is sent.
        If validate() = False Then
            Exit Sub
        End If
        If dtRecords.HasErrors = True Then
            MessageBox.Show("Error  lines must be removed before the items can be saved.", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Dim result As String = MessageBox.Show("Save new item-location details?", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If result = DialogResult.OK Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Try
                ' All rows are sent in the Unchanged state.
                dtRecords.AcceptChanges()
                If dtRecords.Rows.Count = 0 Then Exit Sub
                Dim rem_inv As rem_gen.IStores = Activator.GetObject(GetType(rem_gen.IStores), locationURI)
                rem_inv.insertLoc(dtRecords, 1, My.Settings.UserID, m_UserS)
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Catch ex As Exception
                Dim strMsg As String = Title & "   Error - unable to save new item records to database "
                WriteMsg(strMsg, ex.Message, True)
                Exit Sub
            End Try
            lblEmailStatus.Text = "Saved"
        End If
        setCaptionText()
    End Sub
#End Region
#Region "Cleanup"

    ''' <summary>
    ''' Runs on leaving the page: the preview is written first, then the warehouse selection.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        '= write out any stale dat
        saveData()
        saveIndexes()
    End Sub
    ''' <summary>
    ''' Saves the grid for the next visit. Cancel empties the table but still writes the file, so
    ''' the next load restores no rows. When the table is already empty the file is not touched, and
    ''' readData restores the earlier preview.
    ''' </summary>
    Private Sub saveData()
        '= Saves the table on close of form to enable edit later
        If dtRecords.Rows.Count > 0 Then
            Dim result As String = MessageBox.Show("Save preview?", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If result = DialogResult.Cancel Then
                dtRecords.Clear()
            End If
            dtRecords.WriteXml(My.Application.Info.DirectoryPath & "\" & Me.Name & ".xml", XmlWriteMode.WriteSchema)
        End If
    End Sub
    ''' <summary>
    ''' Stores the warehouse combo index as a string, which is -1 when nothing is selected. The key
    ''' path is created when missing, and every error is ignored.
    ''' </summary>
    Private Sub saveIndexes()
        Try
            Dim appKey As Microsoft.Win32.RegistryKey
            Dim check As Microsoft.Win32.RegistryKey
            Dim check2 As Microsoft.Win32.RegistryKey
            check = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\" & "Beltevex\" & Me.Name, True)
            If check IsNot Nothing Then
                check.SetValue("warehouse", cmbWarehouses.SelectedIndex.ToString)
                check.Close()
            Else
                Dim rkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                check2 = rkey.CreateSubKey("Beltevex")
                appKey = check2.CreateSubKey(Me.Name)
                appKey.SetValue("warehouse", cmbWarehouses.SelectedIndex.ToString)
                appKey.Close()
                check2.Close()
                rkey.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Marks Backspace as handled so that later routed handlers do not act on it.
    ''' </summary>
    Private Sub BackKey_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Back Then e.Handled = True
    End Sub
    ''' <summary>
    ''' Replaces the table with the server's list of items that have no stock location and rebinds
    ''' the grid. The returned table must have StoreID and LocationTypeID columns, or the Hidden
    ''' settings throw and land in the Catch. Every row is flagged, so saving is refused until
    ''' validate has been run again.
    ''' </summary>
    Private Sub btnNoLocations_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            '= Populates the itemmaster table not present in itemlocation table.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            dtRecords.Clear()
            Dim rem_store As rem_gen.IStores = Activator.GetObject(GetType(rem_gen.IStores), locationURI)
            dtRecords = rem_store.loadNoLocations(My.Settings.UserID, m_UserS).Copy
            dtRecords.Columns("StoreID").ColumnMapping = MappingType.Hidden
            dtRecords.Columns("LocationTypeID").ColumnMapping = MappingType.Hidden
            binding.DataSource = dtRecords
            For i As Integer = 0 To dtRecords.Rows.Count - 1
                dtRecords.Rows(i).SetColumnError("Location", "No stock location")
            Next
            setCaptionText()
        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to load data."
            WriteMsg(strMsg, ex.Message, True)
            Exit Sub
        End Try
    End Sub

    Private Sub cmbWarehouses_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cmbWarehouses.SelectionChanged

    End Sub
End Class
