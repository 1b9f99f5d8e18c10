' Shows and edits the child items of the assembly selected in DataGridView1. Table 1 of dsAssy
' holds the child rows, and row 0 of table 0 holds the assembly's own usage, discontinued flag and
' selling price. setStyle_dgvChildItems fills the summary fields and builds the grid columns on
' its first call. Add, remove and quantity changes each call a remote IBOM proxy at locationURI
' first, then change table 1 locally, call AcceptChanges and call AssyValue to refresh the cost
' total and row label. Printing, supplier and build-cost dialogs, and a length check on build
' details share the same selected row and cached datasets.
Imports System
Imports System.Web
Imports System.Windows
Imports System.Threading
Imports System.Drawing
Imports System.Reflection
Imports System.Drawing.Color
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Printing
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Windows.Media.Effects
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Windows.Forms


Imports pmsPrintFunctions
Imports sysDataRetrieval
Imports rem_gen
Imports pms_inv.SharedFunctions.printPreviewDLG
Imports System.Management
Imports Microsoft.Win32
Imports SharedFunctions
Imports System.Windows.Resources
Imports Neodynamic.WinControls.BarcodeProfessional
Imports Siberix.Utils.GenericPrintService

Partial Public Class inv_item_status_page
    Inherits System.Windows.Controls.Page

#Region " TCP/IP Definitions"

#End Region

#Region "Item Status"

    ''' <summary>
    ''' the material status of the item
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub setStyle_dgvChildItems()


        ' The summary fields are cleared before the row check, so an assembly with no row in table
        ' 0 leaves them blank rather than showing the previous item.
        txtUsage.Text = ""
        txtStandardSellingPrice.Text = ""
        chkDiscontinued.IsChecked = False

        If (dsAssy.Tables(0).Rows.Count = 0) Then
            Exit Sub
        End If

        Dim dcTextBox As DataGridViewTextBoxColumn

        ' A null UsageAg is replaced with 0 in the dataset itself, not just on screen, so later
        ' reads of that cell also see 0.
        If IsDBNull(dsAssy.Tables(0).Rows(0).Item("UsageAg")) Then dsAssy.Tables(0).Rows(0).Item("UsageAg") = 0
        txtUsage.Text = dsAssy.Tables(0).Rows(0).Item("UsageAg")

        chkDiscontinued.IsChecked = dsAssy.Tables(0).Rows(0).Item("Discontinued")

        ' CDec then "N2" gives two decimals with group separators, so 1234.5 shows as the currency
        ' symbol, a space and "1,234.50".
        txtStandardSellingPrice.Text = My.Settings.CurrencySymbol & " " & CDec(dsAssy.Tables(0).Rows(0).Item("StandardSellingPrice")).ToString("N2")


        'dsAssy Table 1 is the child items data set


        If (dgvChildItems.Columns.Count = 0) Then

            ' The grid is styled and given columns only when it has none, so calling this for
            ' every new assembly does not add a second set of columns.
            With dgvChildItems
                ' With EditOnEnter, the Qty cell enters edit mode as soon as it is selected, since
                ' it is the only editable column.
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

                ' AutoGenerateColumns is off, so only the eight columns below appear and each
                ' binds through its DataPropertyName.
                .AutoGenerateColumns = False
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                .ReadOnly = False

                .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
                .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue

                .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            End With

            ' Category, Bill of Material, Material, BuildBuy and Unit Value have no Name; other
            ' code finds cells only in the named ChildItem and Qty columns.
            dcTextBox = New DataGridViewTextBoxColumn()
            dcTextBox.DataPropertyName = "Category"
            dcTextBox.HeaderText = "Category"
            dcTextBox.ReadOnly = True
            dgvChildItems.Columns.Add(dcTextBox)

            dcTextBox = New DataGridViewTextBoxColumn()
            dcTextBox.DataPropertyName = "ChildItem"
            dcTextBox.HeaderText = "ChildItem"
            dcTextBox.Name = "ChildItem"
            dcTextBox.ReadOnly = True
            dgvChildItems.Columns.Add(dcTextBox)

            dcTextBox = New DataGridViewTextBoxColumn()
            dcTextBox.DataPropertyName = "Description"
            dcTextBox.HeaderText = "Description"
            ' In Fill mode, widths follow FillWeight against the default of 100. Six columns at
            ' 100 plus 200 and 50 total 850, so Description gets about 200/850, or 24%, of the
            ' width.
            dcTextBox.FillWeight = 200
            dcTextBox.ReadOnly = True
            dgvChildItems.Columns.Add(dcTextBox)

            dcTextBox = New DataGridViewTextBoxColumn
            dcTextBox.DataPropertyName = "Qty"
            dcTextBox.HeaderText = "Qty"
            dcTextBox.FillWeight = 50
            dcTextBox.Name = "Qty"
            ' Qty is the only column left writable. Edits to it are checked in CellValidating and
            ' sent to the server by btnChildQtyChange_Click.
            dcTextBox.ReadOnly = False
            dgvChildItems.Columns.Add(dcTextBox)

            dcTextBox = New DataGridViewTextBoxColumn
            dcTextBox.DataPropertyName = "Bom"
            dcTextBox.HeaderText = "Bill of Material"
            dcTextBox.ReadOnly = True
            dgvChildItems.Columns.Add(dcTextBox)

            dcTextBox = New DataGridViewTextBoxColumn
            dcTextBox.DataPropertyName = "Material"
            dcTextBox.HeaderText = "Material"
            dcTextBox.ReadOnly = True
            dgvChildItems.Columns.Add(dcTextBox)

            dcTextBox = New DataGridViewTextBoxColumn
            dcTextBox.DataPropertyName = "BuildBuy"
            dcTextBox.HeaderText = "BuildBuy"
            dcTextBox.ReadOnly = True
            dgvChildItems.Columns.Add(dcTextBox)

            dcTextBox = New DataGridViewTextBoxColumn
            dcTextBox.DataPropertyName = "UnitValue"
            dcTextBox.HeaderText = "Unit Value"
            ' The "N2" display format matches the two-place rounding AssyValue writes back into
            ' UnitValue.
            dcTextBox.DefaultCellStyle.Format = "N2"
            dcTextBox.ReadOnly = True
            dgvChildItems.Columns.Add(dcTextBox)

        End If


    End Sub

    ''' <summary>
    ''' calculates the value of the assembly
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AssyValue()

        Dim intf As Integer = 0
        Dim selectedRow As Integer
        Dim childItemsCost As Double

        ' Sums Qty times UnitValue over every child row. With no rows, the loop does not run and
        ' the total is 0.
        For intf = 0 To dsAssy.Tables(1).Rows.Count - 1
            ' Decimal.Round defaults to banker's rounding, so 2.345 becomes 2.34 and 2.355 becomes
            ' 2.36. The rounded value is stored back in the row, so the total uses the same figure
            ' as the grid.
            dsAssy.Tables(1).Rows(intf).Item("UnitValue") = Decimal.Round(CDec(dsAssy.Tables(1).Rows(intf).Item("UnitValue")), 2)
            ' Example: rows with Qty 2 at 3.456 and Qty 1 at 10 become 2 × 3.46 + 10 = 16.92.
            childItemsCost = childItemsCost + (dsAssy.Tables(1).Rows(intf).Item("Qty") * dsAssy.Tables(1).Rows(intf).Item("UnitValue"))
        Next

        selectedRow = -1
        If (dgvChildItems.SelectedRows.Count > 0) Then
            selectedRow = dgvChildItems.SelectedRows(0).Index()
        End If

        ' With no row selected, selectedRow stays -1 and the label reads "Row 0 of N".
        lblChildItemsIndex.Text = "Row " & (selectedRow + 1).ToString & " of " & dsAssy.Tables(1).Rows.Count.ToString

        ' The total is formatted with "N2" after the row sum, so 16.92 shows as the currency
        ' symbol, a space and "16.92".
        txtCaptionText.Text = "Child Items Cost: " & My.Settings.CurrencySymbol & " " & childItemsCost.ToString("N2")
    End Sub


    ''' <summary>
    ''' Writes the discontinued flag for the selected assembly to the server, along with
    ''' description, supplier, type and material values read from DataGridView1.
    ''' </summary>
    Private Sub btnSaveFormChangesStockAnalaysis_Click(sender As Object, e As EventArgs)

        Dim objIP As IInventoryForm
        Dim iii As Integer
        Dim dgRow As DataGridViewRow
        Dim strTitle As String

        ' Needs a loaded assembly and a selected row in DataGridView1, since every value sent
        ' comes from that row.
        If (dsAssy.Tables.Count = 0) Then Exit Sub
        If (dsAssy.Tables(0).Rows.Count = 0) Then Exit Sub
        If (DataGridView1.SelectedRows.Count = 0) Then Exit Sub

        Try

            Forms.Cursor.Current = Forms.Cursors.WaitCursor

            'Log on to remoting service and call diff objects   
            objIP = CType(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)

            ' The flag is written and committed in the local dataset before the remote call, so a
            ' failed call still leaves the dataset holding the new value.
            dsAssy.Tables(0).Rows(0).Item("Discontinued") = chkDiscontinued.IsChecked
            dsAssy.AcceptChanges()

            'True = 1, false =0
            iii = 0
            ' IsChecked is a nullable Boolean; an unset state evaluates as not true, so it sends 0
            ' like an unchecked box.
            If chkDiscontinued.IsChecked Then iii = 1

            dgRow = DataGridView1.SelectedRows(0)
            objIP.updateStockAnalysis(DataGridView1.SelectedRows(0).Cells("ItemNumber").Value,
                                      dgRow.Cells("ItemDesc").Value,
                                      dgRow.Cells("SupplierDesc").Value, 1,
                                      dgRow.Cells("ItemTypeID").Value,
                                      dgRow.Cells("ItemMaterialID").Value, iii,
                                      My.Settings.UserID, m_UserS)

            ' Setting each cell's ErrorText to a nonblank value and then to blank clears any error
            ' mark left on these cells by earlier edits.
            dgRow.Cells("ItemDesc").ErrorText = "-" : dgRow.Cells("ItemDesc").ErrorText = ""
            dgRow.Cells("SupplierDesc").ErrorText = "-" : dgRow.Cells("SupplierDesc").ErrorText = ""
            dgRow.Cells("BuildBuyID").ErrorText = "-" : dgRow.Cells("BuildBuyID").ErrorText = ""
            dgRow.Cells("LevelsID").ErrorText = "-" : dgRow.Cells("LevelsID").ErrorText = ""
            dgRow.Cells("ItemTypeID").ErrorText = "-" : dgRow.Cells("ItemTypeID").ErrorText = ""
            dgRow.Cells("ItemMaterialID").ErrorText = "-" : dgRow.Cells("ItemMaterialID").ErrorText = ""

        Catch ex As Exception
            ' Any failure, including the remote call, is reported through ErrorMsgWrite and leaves
            ' the grid cells unchanged.
            strTitle = Title & " , Error  - unable to update Inventory form changes "
            ErrorMsgWrite.WriteMsg(strTitle, ex.Message, True)
        End Try

    End Sub


    ''' <summary>
    ''' Opens an item picker for the selected assembly and, on OK without cancel, passes the chosen
    ''' item to loadChild. The Using block disposes the dialog on every path out.
    ''' </summary>
    Private Sub btnAddChildItem_Click(sender As Object, e As EventArgs)

        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        Using itemSlect As New frmSelectItemIndexDialogBM

        ' The picker is given the assembly number and its LevelsID, so it needs a selected row
        ' before anything is set.
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        itemSlect.ParentChildItem = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
        itemSlect.ParentChildIndex = False
        itemSlect.UserID = My.Settings.UserID
        itemSlect.UserS = m_UserS
        itemSlect.LevelsID = DataGridView1.SelectedRows(0).Cells("LevelsID").Value

        itemSlect.ShowDialog()

        If itemSlect.DialogResult = Forms.DialogResult.OK Then
            If itemSlect.cancel Then Exit Sub
            ' The row is read again after the modal dialog, so the parent passed is whatever row
            ' is selected once the dialog closes.
            loadChild(itemSlect.ItemNo, itemSlect.ItemDesc, 0, DataGridView1.SelectedRows(0).Cells("ItemNumber").Value, itemSlect.ProcessID)
        End If
        End Using

        Forms.Cursor.Current = Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Adds ItemNo under ParentItem. It rejects an item already in table 1, inserts the link on the
    ''' server with quantity 1, then adds a matching local row at the top and recomputes the cost.
    ''' </summary>
    Private Sub loadChild(ItemNo As String, ItemDesc As String, levelsID As Integer, ParentItem As String, ProcessID As String)

        Dim strTitle As String
        Dim objListNew As IBOM
        Dim ll As DataRow

        Forms.Cursor.Current = Forms.Cursors.WaitCursor

        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub

        'check that the item doesnt already exist
        For intf As Integer = 0 To dsAssy.Tables(1).Rows.Count - 1
            ' String.Compare without options is case-sensitive, so "ab1" and "AB1" count as
            ' different child items.
            If String.Compare(ItemNo, dsAssy.Tables(1).Rows(intf).Item("ChildItem")) = 0 Then
                Forms.MessageBox.Show("Child item assigned!", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        Next

        Try

            'Log on to remoting service and call diff objects
            objListNew = CType(Activator.GetObject(GetType(rem_gen.IBOM), locationURI), rem_gen.IBOM)
            ' The server insert comes before the local row is built, so if it throws, table 1 is
            ' left unchanged.
            objListNew.pcInsert(ParentItem, ItemNo, 1, My.Settings.UserID, m_UserS)

            ' Only the text fields, Qty and UnitValue are filled. Category, material and similar
            ' fields stay blank until the item's data is reloaded.
            ll = dsAssy.Tables(1).NewRow

            ll.Item("ChildItem") = ItemNo
            ll.Item("Description") = ItemDesc
            ll.Item("Material") = ""
            ll.Item("Category") = ""
            ll.Item("BuildBuy") = ""
            ll.Item("Bom") = ""
            ' Qty 1 matches the quantity passed to pcInsert. UnitValue 0 means the new child adds
            ' nothing to the total until real values are loaded.
            ll.Item("Qty") = 1
            ll.Item("UnitValue") = 0.0
            'Load new data
            dsAssy.Tables(1).Rows.InsertAt(ll, 0)

            'Update the changes
            dsAssy.Tables(1).AcceptChanges()

            ' Recomputes the cost, which also rounds every UnitValue and updates the row label for
            ' the new count.
            Call AssyValue()

        Catch ex As Exception
            strTitle = Title & " , Error - unable to assign an child item "
            ErrorMsgWrite.WriteMsg(strTitle, ex.Message, True)
            Exit Sub
        End Try

        Forms.Cursor.Current = Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Double-clicking a child item passes its number to findItem, unless chkStopSearch is checked.
    ''' </summary>
    Private Sub dgChildItems_DoubleClick(sender As Object, e As EventArgs) Handles dgvChildItems.DoubleClick
        Try

            If chkStopSearch.IsChecked Then Exit Sub
            If dgvChildItems.SelectedRows.Count = 0 Then Exit Sub

            ' lf is 0 while the search text is written and 1 after. The Catch also sets it back to
            ' 1, so a failure does not leave it at 0.
            lf = 0

            cmbSearchIndex.Text = dgvChildItems.SelectedRows(0).Cells("ChildItem").Value

            lf = 1

            ' The item filter is reset to its first entry before searching for the child number.
            cmbItemFilter.SelectedIndex = 0
            findItem(cmbSearchIndex.Text)

        Catch ex As Exception
            lf = 1
            ErrorMsgWrite.WriteMsg(Title & " , Error - unable to find the child item ", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' After an OK confirmation, deletes the link between the selected assembly and the selected
    ''' child on the server, then removes the grid row and recomputes the total.
    ''' </summary>
    Private Sub btnRemoveChildItem_Click(sender As Object, e As EventArgs)

        Dim vResult As String
        Dim strTitle As String
        Dim objListNew As IBOM


        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        If dgvChildItems.SelectedRows.Count = 0 Then Exit Sub

        ' Cancel, or closing the message box, skips the removal entirely.
        vResult = Forms.MessageBox.Show("Remove child item?", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If vResult = Forms.DialogResult.OK Then

            Try

                objListNew = CType(Activator.GetObject(GetType(rem_gen.IBOM), locationURI), rem_gen.IBOM)
                ' The server delete runs before the grid row is removed, so a failed call leaves
                ' the row on screen.
                objListNew.pcDelete(DataGridView1.SelectedRows(0).Cells("ItemNumber").Value, dgvChildItems.SelectedRows(0).Cells("ChildItem").Value, My.Settings.UserID, m_UserS)

                ' AcceptChanges then commits the effect of the removal on table 1, and AssyValue
                ' recounts rows and cost from that table.
                dgvChildItems.Rows.RemoveAt(dgvChildItems.SelectedRows(0).Index)
                dsAssy.Tables(1).AcceptChanges()
                AssyValue()

            Catch ex As Exception
                strTitle = Title & " , Error - unable to remove the Item from the BOM "
                ErrorMsgWrite.WriteMsg(strTitle, ex.Message, True)
                Exit Sub
            End Try

        End If

        Forms.Cursor.Current = Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Conversion errors from the grid put "Input Error" on the current cell and show a message.
    ''' Because e.ThrowException is not set, the grid's own exception dialog is not raised.
    ''' </summary>
    Private Sub dgvChildItems_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvChildItems.DataError
        dgvChildItems.CurrentCell.ErrorText = "Input Error"
        Forms.MessageBox.Show("Data entry error ", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' This is used to process the change ing of the child items qty
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnChildQtyChange_Click(sender As Object, e As EventArgs)

        Forms.Cursor.Current = Forms.Cursors.WaitCursor

        Dim dgRow As DataGridViewRow
        Dim strTitle As String

        Dim objListNew As IBOM


        ' Needs loaded child rows, a selected assembly and a selected child row. The Qty value
        ' comes from that child row's cell.
        If (dsAssy.Tables.Count = 0) Then Exit Sub
        If (dsAssy.Tables(1).Rows.Count = 0) Then Exit Sub
        If (DataGridView1.SelectedRows.Count = 0) Then Exit Sub

        If (dgvChildItems.SelectedRows.Count = 0) Then Exit Sub
        dgRow = dgvChildItems.SelectedRows(0)

        'check that the qty is a whole number 
        If WholeNumber.valid(dgRow.Cells("Qty").Value) = False Then
            ' WholeNumber.valid decides whether the value can be sent. A rejected value stays in
            ' the cell unsaved.
            Forms.MessageBox.Show("Qty relationship must be a whole number", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Try
            'Log on to remoting service and call diff objects
            objListNew = CType(Activator.GetObject(GetType(rem_gen.IBOM), locationURI), rem_gen.IBOM)
            ' Sends the parent number, child number and the cell's current Qty to the server in
            ' one call.
            objListNew.pcQtyUpdate(DataGridView1.SelectedRows(0).Cells("ItemNumber").Value, dgRow.Cells("ChildItem").Value, dgRow.Cells("Qty").Value, My.Settings.UserID, m_UserS)

            ' Clears the "not saved" mark CellValidating put on the current cell, then commits the
            ' dataset and refreshes the total with the new quantity.
            dgvChildItems.CurrentCell.ErrorText = "-" : dgvChildItems.CurrentCell.ErrorText = ""
            dsAssy.AcceptChanges()
            AssyValue()

        Catch ex As Exception
            strTitle = Title & " , Error - unable to update child qty  "
            ErrorMsgWrite.WriteMsg(strTitle, ex.Message, True)
            Exit Sub
        End Try

        Forms.Cursor.Current = Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Only the Qty column is checked. e.Cancel is never set, so any value leaves the cell and only
    ''' its ErrorText marks the result.
    ''' </summary>
    Private Sub dgvChildItems_CellValidating(sender As Object, e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvChildItems.CellValidating

        Forms.Cursor.Current = Forms.Cursors.WaitCursor

        'check the cell before the value is validated
        If (dgvChildItems.Columns(e.ColumnIndex).Name = "Qty") Then
            Dim crec As Integer
            ' TryParse rejects text such as "2.5" or "abc", and negative numbers fail the range
            ' check. Zero and positive whole numbers are accepted.
            If Not Integer.TryParse(e.FormattedValue.ToString(), crec) OrElse crec < 0 Then
                dgvChildItems.CurrentCell.ErrorText = "Qty must be a number"
            Else
                ' A valid value is marked "not saved" because this event only checks the input;
                ' the server is updated only by the quantity-change button.
                dgvChildItems.CurrentCell.ErrorText = "not saved"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Prints the child item table in landscape. The document is named after the selected tab's
    ''' header.
    ''' </summary>
    Private Sub AssemblyStatus()

        Dim pd As New PrintDocument
        pd.DefaultPageSettings.Landscape = True
        Dim ppvTabItem As TabItem = TabControl1.SelectedItem
        pd.DocumentName = ppvTabItem.Header.ToString
        AddHandler pd.PrintPage, AddressOf assyS_PrintPage
        Dim ppdd As New Forms.PrintDialog
        ppdd.Document = pd

        ' Printing starts only if the print dialog returns OK. The two fields reset here are read
        ' and advanced by assyS_PrintPage, so each job starts at the first row and page 1.
        If (ppdd.ShowDialog = DialogResult.OK) Then
            lp = 0
            pc = 0
            pd.Print()
        End If

    End Sub

    ''' <summary>
    ''' Runs once per printed page. It draws a header, visible column names, as many child rows as
    ''' fit, and a footer, and asks for another page while rows remain.
    ''' </summary>
    Private Sub assyS_PrintPage(sender As Object, e As PrintPageEventArgs)

        Dim f1 As Font
        Dim f2 As Font

        Dim i As Integer
        Dim x, y As Single
        Dim ltp As Single

        Dim p1, p2 As System.Drawing.Point
        Dim dt As DataTable
        Dim height As Integer
        Dim nc As Integer
        Dim f0 As Font
        Dim strTitle As String

        Try

            If (DataGridView1.SelectedRows.Count = 0) Then Exit Sub
            f0 = New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)

            f1 = New Font("Arial", 10)
            f2 = New Font("Arial", 7)
            ' All drawing is placed relative to the margin bounds, in the Graphics page units.
            x = e.MarginBounds.Left
            y = e.MarginBounds.Top

            'print page details

            'print the title - the process being printed
            e.Graphics.DrawString(My.Settings.AccountName, f0, System.Drawing.Brushes.Black, x, y)
            ' Two lines of f1 height follow the account name, leaving a blank line before the
            ' report title.
            y = y + f1.GetHeight(e.Graphics)
            y = y + f1.GetHeight(e.Graphics)

            'print the report description .. this is the imported form.
            e.Graphics.DrawString("Item Assembly", f1, System.Drawing.Brushes.Black, x, y)
            ' ltp, the f2 line height, is used as the spacing unit for table rows and gaps.
            ltp = f2.GetHeight(e.Graphics)
            y = y + f1.GetHeight(e.Graphics)
            y = y + ltp

            'print the assembly 
            e.Graphics.DrawString("Assembly No: " + DataGridView1.SelectedRows(0).Cells("ItemNumber").Value + " - " + DataGridView1.SelectedRows(0).Cells("ItemDesc").Value, f2, System.Drawing.Brushes.Black, x, y)
            y = y + f1.GetHeight(e.Graphics)

            'print a line under the headings
            p1 = New System.Drawing.Point(e.MarginBounds.Left, y)
            p2 = New System.Drawing.Point(e.MarginBounds.Right, y)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)
            y = y + ltp

            ' height is reused here as the column width: the full margin width, later divided
            ' among the visible columns.
            height = e.MarginBounds.Right - e.MarginBounds.Left

            'now print the column headings
            dt = New DataTable

            ' The rows come from a copy of table 1, so drawing reads a snapshot rather than the
            ' live table.
            dt = dsAssy.Tables(1).Copy

            ' Columns with Hidden mapping are skipped in the count, the headings and the data, so
            ' all three stay aligned.
            For i = 0 To dt.Columns.Count - 1
                If dt.Columns(i).ColumnMapping <> MappingType.Hidden Then
                    nc = nc + 1
                End If
            Next

            ' Assigning to an Integer rounds the quotient. A 1000-unit width over 8 visible
            ' columns gives 125; over 3 it gives 333.
            height = height / nc

            'draw the column headings
            For i = 0 To dt.Columns.Count - 1
                If dt.Columns(i).ColumnMapping <> MappingType.Hidden Then
                    e.Graphics.DrawString(dt.Columns(i).ColumnName.ToString, f2, System.Drawing.Brushes.Black, x, y)
                    x = x + height
                End If
            Next

            y = y + f1.GetHeight(e.Graphics)
            x = e.MarginBounds.Left

            ' Each row takes two ltp lines. Example: bottom 1050, y 200 and ltp 12 give (1050 - 25
            ' - 200) / 24 ≈ 34.4, so 34 rows fit on this page.
            Dim j As Single = CInt((e.MarginBounds.Bottom - 25 - y) / (ltp + ltp))
            Dim i1 As Integer = 0

            'print table data
            While i1 < j
                ' lp indexes the copied table and is not reset in this handler, so each page
                ' continues from where the previous page stopped.
                If lp = dt.Rows.Count Then
                    Exit While
                End If
                'for each column
                For i = 0 To dt.Columns.Count - 1
                    'select columns to be printed        
                    If dt.Columns(i).ColumnMapping <> MappingType.Hidden Then
                        e.Graphics.DrawString(dt.Rows(lp).Item(i).ToString, f2, System.Drawing.Brushes.Black, x, y)
                        x = x + height
                    End If
                Next

                'move to the next line
                y = y + ltp
                y = y + ltp
                x = e.MarginBounds.Left
                i1 = i1 + 1
                lp = lp + 1

            End While

            ' HasMorePages makes PrintDocument raise PrintPage again for the remaining rows.
            If lp < dt.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            'end off with the footer
            'print end of page stuff
            p1 = New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            p2 = New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)

            ' pc goes up once per page drawn, giving "Page: 1", "Page: 2" and so on.
            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, f2, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " + Now() + "  " + "Printed by: " + My.Settings.UserName, f2, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' The fonts are created on every page and disposed here. If an exception occurs first,
            ' they are not disposed by this code.
            f0.Dispose()
            f1.Dispose()
            f2.Dispose()

        Catch ex As Exception
            strTitle = Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strTitle, ex.Message, True)
        End Try

    End Sub


    ''' <summary>
    ''' Opens the supplier dialog with the cached supplier and price. On OK with a supplier chosen,
    ''' it copies the results into the text boxes and into row 0 of dsProdCache.
    ''' </summary>
    Private Sub lnkCurrentSupplierModify_Click(sender As Object, e As EventArgs)

        'here we are calling the form used to do the below tasks...
        'enter product data incl price and min ord qty

        If DataGridView1.SelectedRows.Count = 0 OrElse dsProdCache.Tables.Count = 0 OrElse dsProdCache.Tables(0).Rows.Count = 0 Then Exit Sub

        Forms.Cursor.Current = Forms.Cursors.WaitCursor

        Using dd As New frmInvAltSuppliersDLG
        dd.UserID = My.Settings.UserID
        dd.UserS = m_UserS
        dd.ItemNumber = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
        dd.ItemDesc = DataGridView1.SelectedRows(0).Cells("ItemDesc").Value
        ' The dialog starts from row 0 of table 0 in dsProdCache, so that row must exist, as
        ' checked above.
        dd.AccountID = dsProdCache.Tables(0).Rows(0).Item("AccountID")
        dd.UnitPrice = dsProdCache.Tables(0).Rows(0).Item("UnitPrice")
        ' The set-as-current command is hidden in the dialog.
        dd.cmdSetAsCurrent.Visible = False

        dd.ShowDialog()

        If dd.DialogResult = Forms.DialogResult.OK Then

            If dd.Cancel Then Exit Sub
            ' An AccountID of 0 or less is treated as no supplier chosen, and nothing is changed.
            If dd.AccountID > 0 Then

                txtSource.Text = dd.AccountName
                txtLeadTimePurch.Text = dd.LeadTimeBuy
                txtUnitPricePurch.Text = dd.CurrencySymbol & " " & dd.UnitPrice
                txtMinPurchQty.Text = dd.MinQty

                dsProdCache.Tables(0).Rows(0).Item("AccountID") = dd.AccountID
                dsProdCache.Tables(0).Rows(0).Item("AccountName") = dd.AccountName
                dsProdCache.Tables(0).Rows(0).Item("LeadTime") = dd.LeadTimeBuy
                dsProdCache.Tables(0).Rows(0).Item("UnitPrice") = dd.UnitPrice
                dsProdCache.Tables(0).Rows(0).Item("MinQty") = dd.MinQty
                ' Committing leaves dsProdCache with no pending changes after the new supplier
                ' values are stored.
                dsProdCache.AcceptChanges()
            End If

        End If

        End Using

    End Sub



    ''' <summary>
    ''' Opens the build-cost dialog for the selected item. On OK, it shows the returned fixed cost
    ''' and stores it in table 1 of dsProdCache.
    ''' </summary>
    Private Sub lnkItemBuildCostsModify_Click(sender As Object, e As EventArgs)

        If DataGridView1.SelectedRows.Count = 0 OrElse dsProdCache.Tables.Count = 0 OrElse dsProdCache.Tables(0).Rows.Count = 0 Then Exit Sub

        Forms.Cursor.Current = Forms.Cursors.WaitCursor

        Dim costs As New frmInvProCostsDLG
        costs.UserID = My.Settings.UserID
        costs.UserS = m_UserS
        costs.btnAddNewItem.Visible = False
        costs.ToolStripSeparator3.Visible = False

        ' The dialog receives a copy of dsAttributesCache, so changes made in the dialog do not
        ' alter this page's cache.
        costs.dsAttributesCache = dsAttributesCache.Copy

        costs.lblFixedCostValue.Text = "Unit Value  " + My.Settings.CurrencySymbol
        costs.m_ItemNumber = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
        costs.m_ItemDescription = DataGridView1.SelectedRows(0).Cells("ItemDesc").Value


        costs.ShowDialog()

        If costs.DialogResult = Forms.DialogResult.OK Then

            ' "####.00" gives 1234.5 as "1234.50" and 0.5 as ".50", because # adds no leading
            ' zero. That text is then stored in OtherCostsFixed.
            txtFixedBuildCosts.Text = Format(costs.returnValue, "####.00")
            dsProdCache.Tables(1).Rows(0).Item("OtherCostsFixed") = txtFixedBuildCosts.Text

        End If

        ' The dialog is disposed only on this path. An exception before this line would skip the
        ' Dispose.
        costs.Dispose()

    End Sub


    ''' <summary>
    ''' Flags build details of 1500 characters or more in yellow with a tooltip. The background goes
    ''' back to white on every change before the check.
    ''' </summary>
    Private Sub txtBuildDetails_TextChanged(sender As Object, e As EventArgs) Handles txtBuildDetails.TextChanged
        txtBuildDetails.Background = Media.Brushes.White
        If txtBuildDetails.Text.Length > 1499 Then
            txtBuildDetails.ToolTip = "Text cannot exceed 1500 characters"
            txtBuildDetails.Background = Media.Brushes.Yellow
        End If
    End Sub

#End Region

End Class
