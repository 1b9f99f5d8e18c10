' Supports the stock transfer page: it prints the active tab's grid and loads reference data,
' either from local XML files or from remote services reached at locationURI. It also restores
' saved debit and credit previews, builds the debit and credit tables and binds them to their
' grids, and switches the page view by tab name. tableSchema gives dtDebits and dtCredits their
' columns and binds dgvDebit and dgvCredit, and the print handler later reads those grids back
' through DataSource. dsAttributesCache is shared: it is filled from inv_attributes.xml or the
' server, refreshed by the Refresh button, and copied into the item selection dialog. The field lf
' gates tab-change handling while the item-number combo is set from code, and lp and pc carry the
' row position and page count between PrintPage calls.
Imports System.IO
Imports System.Windows.Markup
Imports System.Xml
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.ComponentModel
Imports System.Web.HttpUtility
Imports rem_gen
Imports SharedFunctions
Imports System.Windows.Forms
Imports System.Data
Imports pms_inv.inputChecking
Imports rem_inventory.inventoryFunc
Imports System.Printing
Imports pmsPrintFunctions
Imports System.Drawing.Printing
Imports Fm = System.Windows.Forms

Partial Public Class stock_transfer_page
    Inherits System.Windows.Controls.Page

    ' print using datagridview
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Runs once per printed page: draws a header block, one line of visible column names, then
        ' as many rows as fit, and sets HasMorePages. lp is read and advanced but never zeroed in
        ' this handler, so each call resumes at the row where the previous page stopped; pc
        ' likewise counts pages across calls.
        Try
            ' extract datatable for active grid
            Dim tabChoice As TabItem = CType(Me.TabControl1.SelectedItem, TabItem)
            ' The selected tab's Name chooses which grid's data source is printed; any other tab,
            ' such as the create-branch tab, leaves dtR as the empty table created below.
            Dim tabName As String = tabChoice.Name.ToString

            Dim dtR As New DataTable
            If tabName = "TabPageCreateTransfer" Then
                dtR = dgvDebit.DataSource
            ElseIf tabName = "TabPageImportTransfer" Then
                dtR = dgvCredit.DataSource
            ElseIf tabName = "TabPageDebitsHistory" Then
                dtR = dgvDebitLog.DataSource
            End If

            ' The bold font is for the account name and the medium font for the tab header. The
            ' small font is used for the status, column titles, rows and footer. All three are
            ' disposed only when the pass finishes without an exception.
            Dim bFont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim mfont As New System.Drawing.Font("Arial", 10)
            Dim sfont As New System.Drawing.Font("Arial", 7)
            Dim cx, cy As Single, i, colcount As Integer
            cx = e.MarginBounds.Left
            cy = e.MarginBounds.Top
            ' printHeight (small font) and printHeight1 (medium font) are the vertical steps that
            ' move cy down after each header line.
            Dim printHeight As Single = sfont.GetHeight(e.Graphics)
            Dim printHeight1 As Single = mfont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, bFont, System.Drawing.Brushes.Black, cx, cy)
            cy = cy + printHeight1
            cy = cy + printHeight1
            e.Graphics.DrawString(tabChoice.Header.ToString, mfont, System.Drawing.Brushes.Black, cx, cy)
            cy = cy + printHeight1
            cy = cy + printHeight
            e.Graphics.DrawString("status: " & txtCaptionText.Text, sfont, System.Drawing.Brushes.Black, cx, cy)
            cy = cy + printHeight1
            Dim p1, p2 As System.Drawing.Point  'line start and stop
            ' The rule is drawn at the current cy, spanning the full width between the left and
            ' right margins.
            p1 = New System.Drawing.Point(e.MarginBounds.Left, cy)
            p2 = New System.Drawing.Point(e.MarginBounds.Right, cy)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)
            cy = cy + printHeight

            'grid
            Dim colwid As Integer
            ' Column width is the printable width shared equally among visible columns; for
            ' example 650 units over 7 visible columns gives 92.86, stored in the Integer as 93.
            colwid = e.MarginBounds.Right - e.MarginBounds.Left
            ' column header title
            For i = 0 To dtR.Columns.Count - 1
                If dtR.Columns(i).ColumnMapping <> MappingType.Hidden Then
                    colcount = colcount + 1
                End If
            Next
            ' Guards the division when the table has no visible columns; colwid then stays the
            ' full width.
            If colcount > 0 Then
                colwid = colwid / colcount
            End If
            For i = 0 To dtR.Columns.Count - 1
                If dtR.Columns(i).ColumnMapping <> MappingType.Hidden Then
                    e.Graphics.DrawString(dtR.Columns(i).ColumnName.ToString, sfont, System.Drawing.Brushes.Black, cx, cy)
                    cx = cx + colwid
                End If
            Next
            cy = cy + printHeight1

            ' print grid
            cx = e.MarginBounds.Left
            Dim rowperpage As Single
            ' Rows stop 25 units above the bottom margin, and each row takes two small-line
            ' heights. For example, with Bottom 1000, cy 200 and printHeight 11, (1000-25-200)/22
            ' = 35.2, and CInt gives 35 rows.
            rowperpage = (e.MarginBounds.Bottom - 25 - cy) / (printHeight + printHeight)
            rowperpage = CInt(rowperpage)
            Dim rowc As Integer
            Dim format1 As New System.Drawing.StringFormat()
            rowc = 0
            While rowc < rowperpage
                ' Leaves the loop as soon as the last row has been printed, even if the page has
                ' room for more.
                If lp = dtR.Rows.Count Then
                    Exit While
                End If

                For i = 0 To dtR.Columns.Count - 1
                    If dtR.Columns(i).ColumnMapping <> MappingType.Hidden Then
                        Dim rect As New System.Drawing.RectangleF(cx, cy, colwid, printHeight)
                        ' The index test counts hidden columns too. When the table's last column
                        ' is hidden, as in dtCredits, every visible column gets ellipsis trimming.
                        If i < dtR.Columns.Count - 1 Then
                            format1.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            format1.Trimming = System.Drawing.StringTrimming.None
                        End If
                        ' Drawing into a rectangle one column wide and one small line high clips
                        ' or trims long values instead of letting them run into the next column.
                        e.Graphics.DrawString(dtR.Rows(lp)(i).ToString, sfont, System.Drawing.Brushes.Black, rect, format1)
                        cx = cx + colwid
                    End If
                Next
                ' The two steps match the divisor used for rowperpage, so the row count and the
                ' actual spacing agree.
                cy = cy + printHeight
                cy = cy + printHeight
                cx = e.MarginBounds.Left
                rowc = rowc + 1
                lp = lp + 1
            End While
            ' Another page is requested only while rows remain after lp; the next call continues
            ' from lp.
            If lp < dtR.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            Dim p3, p4 As System.Drawing.Point  'line start and stop
            ' The footer rule sits 15 units above the bottom margin, inside the 25-unit gap left
            ' below the rows. The page number and print details are drawn at the margin edge
            ' itself, below the rule.
            p3 = New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            p4 = New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p3, p4)
            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, sfont, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & CStr(Now) & "  Printed by: " & My.Settings.UserName, sfont, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            format1.Dispose()
            bFont.Dispose()
            mfont.Dispose()
            sfont.Dispose()
        Catch ex As Exception
            Dim MsgString As String
            ' Any exception, including one from an unexpected data source type, ends this page and
            ' is reported through ErrorMsgWrite.
            MsgString = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(MsgString, ex.Message, True)
        End Try
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Throws away the attribute cache and fetches it again, which also rewrites
        ' inv_attributes.xml, then reloads the current tab's view.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        '  refreshes item attributes info in local file
        '  should be used after defining new item attributes
        dsAttributesCache.Clear()
        dsAttributesCache.Tables.Clear()
        getItemValueRangesDB()

        ' loadPage resets the caption and label visibility the same way a tab switch does.
        Dim tabChoice As TabItem = CType(Me.TabControl1.SelectedItem, TabItem)
        Dim tabname As String = tabChoice.Name.ToString
        loadPage(tabname)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub btnFilePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'user sets storage filepath for pdf documents
        Dim fpd As New FolderBrowserDialog
        ' Starts the dialog at the current folder only when it still exists; otherwise the
        ' dialog's default folder is shown.
        If My.Computer.FileSystem.DirectoryExists(filepath) Then
            fpd.SelectedPath = filepath
        End If
        ' Cancelling leaves filepath, the tooltip and the label unchanged.
        If fpd.ShowDialog = Fm.DialogResult.OK Then
            filepath = fpd.SelectedPath
            btnFilePath.ToolTip = "PDF Document Storage FilePath: " & filepath
            lblpdfFilepath.Text = filepath
        End If
    End Sub
    Private Sub btnPDFOpenReceipt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' An empty fullPath means no PDF has been saved for this transaction, so there is nothing
        ' to open.
        If fullPath = "" Then
            Fm.MessageBox.Show("Save transaction as PDF file", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim LoadforPrinting As New Process()
            ' Starting a file path opens it with the program associated with its file type. A
            ' failure is shown to the user.
            Dim LoadInfo As New ProcessStartInfo(fullPath)
            LoadforPrinting.StartInfo = LoadInfo
            LoadforPrinting.Start()
            ' Dispose releases only the Process component; the launched program keeps running.
            LoadforPrinting.Dispose()
        Catch ex As Exception
            Fm.MessageBox.Show("Unable to open " & fullPath & ": " & ex.Message, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the debit item-number combo from a text file in the application folder, one item per
    ''' line. It returns False when the file cannot be read.
    ''' </summary>
    Private Function loadTrs99() As Boolean
        Try
            ' read in only item-location values exist in inv_attributes
            ' this can be done at poerating system level
            Dim loadtxt As New StreamReader(My.Application.Info.DirectoryPath & "\" & Me.Name & "dr_index99.txt", True)
            Do While loadtxt.Peek <> -1
                ' Lines are appended without clearing the combo first, so calling this twice lists
                ' every item twice.
                cmbItemNoDebits.Items.Add(loadtxt.ReadLine)
            Loop
            loadtxt.Close()
        Catch ex As Exception
            Dim MsgString As String
            MsgString = Me.Title & " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(MsgString, ex.Message, False)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Same as loadTrs99, but for the import combo and the cr_index99 file.
    ''' </summary>
    Private Function loadTrs99Import() As Boolean
        Try
            Dim loadtxt As New StreamReader(My.Application.Info.DirectoryPath & "\" & Me.Name & "cr_index99.txt", True)
            Do While loadtxt.Peek <> -1
                cmbItemNoImport.Items.Add(loadtxt.ReadLine)
            Loop
            loadtxt.Close()
        Catch ex As Exception
            Dim MsgString As String
            MsgString = Me.Title & " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(MsgString, ex.Message, False)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Prefers the local attribute file and falls back to the server when the file is absent or
    ''' cannot be read.
    ''' </summary>
    Private Function loadValueRanges() As Boolean
        '   load from file if exists .xml or load from database
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Try
                If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\inv_attributes.xml") Then
                    dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml")
                Else
                    getItemValueRangesDB()
                End If
            Catch ex As Exception
                Dim MsgString As String
                MsgString = Me.Title & " , Error  - unable to read attributes file  "
                ErrorMsgWrite.WriteMsg(MsgString, ex.Message, True)
                ' A corrupt or unreadable local file is logged, then replaced by a server load,
                ' which rewrites the file.
                getItemValueRangesDB()
            End Try
        Catch ex As Exception
            Dim MsgString As String
            MsgString = Me.Title & " , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(MsgString, ex.Message, True)
            Return False
        End Try
        ' The Boolean from getItemValueRangesDB is not checked, so True is returned whenever no
        ' exception escapes to the outer Catch.
        Return True
    End Function

    Private Function getItemValueRangesDB() As Boolean
        Try
            ' Fetches item attribute data from the server into dsAttributesCache and saves it
            ' locally for later loadValueRanges calls. It returns False only when the server load
            ' fails.
            dsAttributesCache.Clear()
            Dim rst As Iadministration = _
                        CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            ' Copy gives the page its own DataSet, separate from the one returned through the
            ' proxy.
            dsAttributesCache = rst.loadItemTypeClass( _
                            My.Settings.UserID, m_UserS).Copy()
            Try   'save reloaded values
                ' Writing the schema with the data lets ReadXml restore the column types when the
                ' file is read back.
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                Dim MsgString As String
                ' A failed local save is only logged; the freshly loaded cache is still used and
                ' True is returned.
                MsgString = "Refresh , Error  - unable to save attributes locally  "
                ErrorMsgWrite.WriteMsg(MsgString, ex.Message, True)
            End Try
        Catch ex As Exception
            Dim MsgString As String
            MsgString = "Refresh , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(MsgString, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    Private Sub oeAttributesDB()
        ' if no records exist load from database
        If dsoeAttributesCache.Tables.Count = 0 Then
            Dim rst As Iadministration = _
                        CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            dsoeAttributesCache = rst.oeAttributesload( _
                        My.Settings.UserID, m_UserS).Copy()
        End If
    End Sub

    '  get list of branches
    Private Sub loadBRIndex()
        ' Loads the branch list from the server, puts a placeholder row first, and mirrors the
        ' names into both branch combos.
        Try
            dtBranchIndex.Clear()
            Dim rstr As IBse = CType(Activator.GetObject(GetType(IBse), locationURI), IBse)
            dtBranchIndex = rstr.loadBranchIndex(My.Settings.UserID, m_UserS).Copy

            ' The placeholder with AccountID 0 lets a user choose no branch; it always sits at
            ' index 0.
            Dim nRow As DataRow = dtBranchIndex.NewRow
            nRow("AccountID") = 0
            nRow("AccountName") = "Not Specified"
            nRow("LastUpdated") = Now
            dtBranchIndex.Rows.InsertAt(nRow, 0)
            ' AcceptChanges marks the inserted row as unchanged, so it does not show up as a
            ' pending addition in the table.
            dtBranchIndex.AcceptChanges()

            Dim rp As Integer
            ' Both combos are filled in table-row order, so a combo's SelectedIndex is also the
            ' row index in dtBranchIndex.
            cmbBranchName.Items.Clear()              ' fill all combo boxes
            cmbBranchIndexLog.Items.Clear()
            For rp = 0 To dtBranchIndex.Rows.Count - 1
                cmbBranchName.Items.Add(dtBranchIndex.Rows(rp)("AccountName"))
                cmbBranchIndexLog.Items.Add(dtBranchIndex.Rows(rp)("AccountName"))
            Next
            ' Index 0 selects the "Not Specified" placeholder by default.
            If cmbBranchName.Items.Count > 0 Then
                cmbBranchName.SelectedIndex = 0
            End If
            If cmbBranchIndexLog.Items.Count > 0 Then
                cmbBranchIndexLog.SelectedIndex = 0
            End If
        Catch ex As Exception
            Dim MsgString As String
            MsgString = Me.Title & " , Error  - unable to load branch index  "
            ErrorMsgWrite.WriteMsg(MsgString, ex.Message, True)
        End Try
    End Sub

    Private Function loadCompanyAddress() As Boolean
        ' load companies shipping address
        Try
            ' Loads the company addresses and stores the row index of the shipping address in
            ' shippingAdr. It returns False when no address or no shipping address exists.
            Dim adr As New Addresses
            dtcompanyLoc.Clear()
            dtcompanyLoc = adr.loadAddress( _
                     My.Settings.AccountID, 1, My.Settings.UserID, m_UserS).Copy()

            ' check if an address defined
            If dtcompanyLoc.Rows.Count = 0 Then
                ' With no rows at all, the user is told and False is returned before any search.
                Fm.MessageBox.Show("No company addresses have been defined", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)

                Return False
            End If

            '   setup search for addresses.
            Dim dv As New DataView(dtcompanyLoc)
            ' DataView.Find needs the view sorted on the column being searched, here AddressType.
            dv.Sort = "AddressType"
            shippingAdr = dv.Find("Shipping")
            ' Find returns -1 when no row has AddressType "Shipping". Exit Function then returns
            ' False, the Boolean default.
            If shippingAdr < 0 Then
                Fm.MessageBox.Show("Company shipping address not defined", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)

                Exit Function
            End If
            ' Find gives a position in the sorted view, and this converts it to a table position.
            ' For example, table rows Shipping(0) and Billing(1) sort to Billing(0) and
            ' Shipping(1); Find returns 1, and dv(1).Row is table row 0.
            shippingAdr = dtcompanyLoc.Rows.IndexOf(dv(shippingAdr).Row)
        Catch ex As Exception
            Dim MsgString As String
            MsgString = Me.Title & " , Error  - unable to get addresses  "
            ErrorMsgWrite.WriteMsg(MsgString, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ' reads any saved transactions
    Private Sub readData()

        Try
            ' Each file has its own Try, so a bad credits file does not stop the debits file from
            ' loading. A missing file is skipped silently.
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\stock_credits.xml") Then
                ' Rows are read into the table's existing columns, which tableSchema defines, and
                ' added to whatever rows the table already holds.
                dtCredits.ReadXml(My.Application.Info.DirectoryPath & "\stock_credits.xml")
                setTextPositionImport()
            End If
        Catch ex As Exception
            Dim MsgString As String
            MsgString = Me.Title & ", Error  - unable to read saved preview file - credits"
            ErrorMsgWrite.WriteMsg(MsgString, ex.Message, True)
        End Try

        Try
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\stock_debits.xml") Then
                dtDebits.ReadXml(My.Application.Info.DirectoryPath & "\stock_debits.xml")
                setTextPositionImport()
            End If
        Catch ex As Exception
            Dim MsgString As String
            MsgString = Me.Title & ", Error  - unable to read saved preview file - debits"
            ErrorMsgWrite.WriteMsg(MsgString, ex.Message, True)
        End Try

    End Sub

    'tables for import processing
    Private Sub tableSchema()
        ' debits
        dtDebits.Columns.Add("ItemNumber", GetType(System.String))
        ' Qty is kept as text in both tables, while UnitCost is Decimal and StockUnit is Int32.
        ' Parsing and checking quantities is left to code that reads these tables.
        dtDebits.Columns.Add("Description", GetType(System.String))
        dtDebits.Columns.Add("Description2", GetType(System.String))
        dtDebits.Columns.Add("Warehouse", GetType(System.String))
        dtDebits.Columns.Add("Location", GetType(System.String))
        dtDebits.Columns.Add("Qty", GetType(System.String))
        dtDebits.Columns.Add("LotReference", GetType(System.String))      ' user entered - not database driven 
        dtDebits.Columns.Add("UnitCost", GetType(System.Decimal))   'unit price 
        dtDebits.Columns.Add("StockUnit", GetType(System.Int32))       ' unit code 
        dtDebits.Columns.Add("UnitDescription", GetType(System.String))      ' unit

        With dgvDebit
            ' EditOnEnter starts editing as soon as a cell is entered. Rows cannot be added or
            ' deleted from the grid, so row changes go through the DataTable.
            .EditMode = DataGridViewEditMode.EditOnEnter
            .BorderStyle = BorderStyle.None
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            ' With auto-generation off, only the columns added below are shown; Description2 is in
            ' dtDebits but has no grid column.
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver

            '  create datagridview columns
            Dim ItemNumberCol As New DataGridViewTextBoxColumn()
            ItemNumberCol.DataPropertyName = "ItemNumber"
            ItemNumberCol.HeaderText = "ItemNumber"
            ItemNumberCol.Name = "ItemNumber"
            ' In the debit grid only Location, Qty and LotReference can be edited; all the other
            ' columns are read-only.
            ItemNumberCol.ReadOnly = True
            .Columns.Add(ItemNumberCol)

            Dim DescCol As New DataGridViewTextBoxColumn()
            DescCol.DataPropertyName = "Description"
            DescCol.HeaderText = "Description"
            DescCol.Name = "Description"
            DescCol.FillWeight = 200
            DescCol.ReadOnly = True
            .Columns.Add(DescCol)

            Dim WarehouseCol As New DataGridViewTextBoxColumn()
            WarehouseCol.DataPropertyName = "Warehouse"
            WarehouseCol.HeaderText = "Warehouse"
            WarehouseCol.Name = "Warehouse"
            WarehouseCol.ReadOnly = True
            .Columns.Add(WarehouseCol)

            Dim LocationCol As New DataGridViewTextBoxColumn()
            LocationCol.DataPropertyName = "Location"
            LocationCol.HeaderText = "Location"
            LocationCol.Name = "Location"
            .Columns.Add(LocationCol)

            Dim QcCol As New DataGridViewTextBoxColumn()
            QcCol.DataPropertyName = "Qty"
            QcCol.HeaderText = "Qty"
            QcCol.Name = "Qty"
            .Columns.Add(QcCol)

            Dim LotCol As New DataGridViewTextBoxColumn()
            ' This column and the three after it get no Name, so code must find them by index or
            ' DataPropertyName rather than by column name.
            LotCol.DataPropertyName = "LotReference"
            LotCol.HeaderText = "LotReference"
            .Columns.Add(LotCol)

            Dim UnitCostCol As New DataGridViewTextBoxColumn()
            UnitCostCol.DataPropertyName = "UnitCost"
            UnitCostCol.HeaderText = "UnitCost"
            UnitCostCol.ReadOnly = True

            ' N2 shows the Decimal cost with thousands separators and two decimal places.
            UnitCostCol.DefaultCellStyle.Format = "N2"
            .Columns.Add(UnitCostCol)

            Dim StockUnitCol As New DataGridViewTextBoxColumn()
            StockUnitCol.DataPropertyName = "StockUnit"
            StockUnitCol.HeaderText = "Stock Unit"
            StockUnitCol.ReadOnly = True
            .Columns.Add(StockUnitCol)
            Dim UnitDescriptionCol As New DataGridViewTextBoxColumn()
            UnitDescriptionCol.DataPropertyName = "UnitDescription"
            UnitDescriptionCol.HeaderText = "Unit Desc"
            UnitDescriptionCol.ReadOnly = True
            .Columns.Add(UnitDescriptionCol)
        End With
        ' Binding after the columns exist lets each column pick up its DataTable field through
        ' DataPropertyName.
        dgvDebit.DataSource = dtDebits
        '----------------------------------------------------------------------------------------- imports

        dtCredits.Columns.Add("ItemNumber", GetType(System.String))
        dtCredits.Columns.Add("Description", GetType(System.String))
        dtCredits.Columns.Add("Warehouse", GetType(System.String))
        dtCredits.Columns.Add("Location", GetType(System.String))
        dtCredits.Columns.Add("Qty", GetType(System.String))
        dtCredits.Columns.Add("UnitValue", GetType(System.String))     'average inv. value
        dtCredits.Columns.Add("SetOpeningValue", GetType(System.Int32))
        ' Hidden mapping keeps this flag out of the printed output, since the print handler skips
        ' hidden columns.
        dtCredits.Columns("SetOpeningValue").ColumnMapping = MappingType.Hidden
        ' New credit rows start with the flag at 0.
        dtCredits.Columns("SetOpeningValue").DefaultValue = 0

        With dgvCredit
            .EditMode = DataGridViewEditMode.EditOnEnter
            .BorderStyle = BorderStyle.None
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
        ' The credit grid starts from no columns, so only the columns added below are shown.
        dgvCredit.Columns.Clear()
        Dim ItemNumberCol As New DataGridViewTextBoxColumn()
        ItemNumberCol.DataPropertyName = "ItemNumber"
        ItemNumberCol.HeaderText = "ItemNumber"
        ItemNumberCol.Name = "ItemNumber"
        ItemNumberCol.ReadOnly = True
        dgvCredit.Columns.Add(ItemNumberCol)

        Dim DescCol As New DataGridViewTextBoxColumn()
        DescCol.DataPropertyName = "Description"
        DescCol.HeaderText = "Description"
        DescCol.Name = "Description"
        DescCol.FillWeight = 200
        DescCol.ReadOnly = True
        dgvCredit.Columns.Add(DescCol)

        Dim WarehouseCol As New DataGridViewTextBoxColumn()
        WarehouseCol.DataPropertyName = "Warehouse"
        WarehouseCol.HeaderText = "Warehouse"
        WarehouseCol.Name = "Warehouse"
        WarehouseCol.ReadOnly = True
        dgvCredit.Columns.Add(WarehouseCol)

        Dim LocationCol As New DataGridViewTextBoxColumn()
        LocationCol.DataPropertyName = "Location"
        LocationCol.HeaderText = "Location"
        LocationCol.Name = "Location"
        ' In the credit grid, Location, Qty and UnitValue are the editable cells, and their
        ' tooltips say so.
        LocationCol.ToolTipText = "edit - must be valid item-location pair"
        dgvCredit.Columns.Add(LocationCol)

        Dim QcCol As New DataGridViewTextBoxColumn()
        QcCol.DataPropertyName = "Qty"
        QcCol.HeaderText = "Qty"
        QcCol.Name = "Qty"
        QcCol.ToolTipText = "edit"
        dgvCredit.Columns.Add(QcCol)

        Dim UnitValueCol As New DataGridViewTextBoxColumn()
        UnitValueCol.DataPropertyName = "UnitValue"
        UnitValueCol.HeaderText = "UnitValue"

        UnitValueCol.DefaultCellStyle.Format = "N2"
        UnitValueCol.ToolTipText = "Updates item average inv. value."
        UnitValueCol.Name = "UnitValue"
        dgvCredit.Columns.Add(UnitValueCol)

        Dim ChgCol As New DataGridViewTextBoxColumn()
        ChgCol.DataPropertyName = "SetOpeningValue"
        ChgCol.HeaderText = "SetOpeningValue"
        ChgCol.Name = "SetOpeningValue"
        ' The flag is bound so its value travels with the row, but the column is not shown.
        ChgCol.Visible = False
        dgvCredit.Columns.Add(ChgCol)
        End With

        ' Binding after the columns exist lets each column pick up its DataTable field through
        ' DataPropertyName.
        dgvCredit.DataSource = dtCredits

        ' dtTemp gets only item number, description and quantity, and no grid is bound to it here.
        dtTemp.Columns.Add("ItemNumber", GetType(System.String))
        dtTemp.Columns.Add("Description", GetType(System.String))
        dtTemp.Columns.Add("Qty", GetType(System.String))
    End Sub

    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' While lf is 0, tab changes are ignored; the item dialogs below set lf to 0 while they
        ' set the combo text.
        If lf = 0 Then Exit Sub
        ' SelectionChanged is a routed event that also bubbles up from combos and lists inside the
        ' tabs; only the TabControl's own change reloads a page.
        If e.OriginalSource IsNot Me.TabControl1 Then Exit Sub
        Dim tabChoice As TabItem = CType(Me.TabControl1.SelectedItem, TabItem)
        Dim tabname As String = tabChoice.Name.ToString
        loadPage(tabname)
        ' Marking the event handled stops it from bubbling further up the page.
        e.Handled = True
    End Sub

    Private Sub loadPage(ByVal tabname As String)
        ' Every tab starts from the same defaults, and then the branches below hide the PDF labels
        ' where they do not apply.
        txtCaptionText.Text = "New Transaction"
        lblpdfFilepath.Visibility = Windows.Visibility.Visible
        lblPDFfilename.Visibility = Windows.Visibility.Visible

        ' The create and import tabs keep the defaults; only the history tab loads data.
        If tabname = "TabPageCreateTransfer" Then
        ElseIf tabname = "TabPageImportTransfer" Then
        ElseIf tabname = "TabPageDebitsHistory" Then
            lblpdfFilepath.Visibility = Windows.Visibility.Collapsed
            lblPDFfilename.Visibility = Windows.Visibility.Collapsed
            loadDebitsHistory()
        ElseIf tabname = "TabPageCreateBranch" Then    'create branch
            lblpdfFilepath.Visibility = Windows.Visibility.Collapsed
            lblPDFfilename.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub
    Private Sub btnGoCredits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Looks up the typed item number with no store or location preset.
        getItemImport(cmbItemNoImport.Text, "", "", False)
    End Sub

    Private Sub btnAddNewItemCredit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The Using block disposes the dialog on every path, including the Exit Sub below.
        Using finvac As New frmSelectItemIndexOEDialog
        finvac.UserID = My.Settings.UserID
        finvac.UserS = m_UserS
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' The dialog gets a copy of the attribute cache, so changes it makes do not reach the
        ' page's cache.
        finvac.dsAttributesCache = dsAttributesCache.Copy
        finvac.ShowDialog()
        If finvac.DialogResult = Fm.DialogResult.OK Then
            ' A dialog that returns OK but has cancel set is treated as no selection.
            If finvac.cancel = True Then
                Exit Sub
            End If
            ' lf is 0 while the combo text is set and back to 1 before the item is looked up with
            ' the chosen store and location.
            lf = 0
            cmbItemNoImport.Text = finvac.ItemNo
            lf = 1
            getItemImport(finvac.ItemNo, finvac.StoreName, finvac.StoreLocation, False)
        End If
        End Using

    End Sub

    Private Sub btnViewAdditionalSearchImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Same flow as the add-item dialog, but the search dialog supplies only an item number, so
        ' the store and location are passed blank.
        Using finvac As New frmInvSearch1
        finvac.UserID = My.Settings.UserID
        finvac.UserS = m_UserS
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        finvac.ShowDialog()
        If finvac.DialogResult = Fm.DialogResult.OK Then
            If finvac.Cancel = True Then
                Exit Sub
            End If
            ' lf is 0 while the combo text is set and back to 1 before the item is looked up.
            lf = 0
            cmbItemNoImport.Text = finvac.findItem
            lf = 1
            getItemImport(finvac.findItem, "", "", False)
        End If
        End Using
    End Sub
End Class
