' Builds and checks the debit side of a stock transfer: the dtDebits table of items to take out of
' stock. Rows come in one item at a time, from the search dialogs and the item combo box, or in
' bulk from a chosen file. Single items pass through getItem, which resolves the item number and
' hands the details to loadItem to insert a row. Bulk imports pass through selectfileDebits and
' then validateDebits, which checks each row against remote item, store-location and plant
' services reached through Activator.GetObject on locationURI. Problems are recorded as column or
' cell error texts rather than by rejecting rows, and setTextPosition refreshes the row label and
' total value after each change. The page flag lf must be 0 while code changes the item combo box
' and 1 otherwise, so its SelectionChanged handler reacts only to user choices.
Imports System.IO
Imports System.Text.RegularExpressions
Imports SharedFunctions

Partial Public Class stock_transfer_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Opens the item-index search dialog and, when the user confirms without cancelling, adds a
    ''' debit row for the chosen item using the store, location and lot the dialog returns. The
    ''' attribute cache is handed over as a copy, so the dialog works on its own DataSet rather than
    ''' the page's.
    ''' </summary>
    Private Sub btnAddNewItemDebit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Using frmFindItem As New frmSelectItemIndexOEDialog
        frmFindItem.UserID = My.Settings.UserID
        frmFindItem.UserS = m_UserS
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor


        frmFindItem.dsAttributesCache = dsAttributesCache.Copy
        frmFindItem.ShowDialog()
        If Not frmFindItem.DialogResult = Windows.Forms.DialogResult.OK Then
            cmbItemNoDebits.Focus()
            Return
        End If
        If frmFindItem.cancel = True Then Return

        ' lf is 0 while the combo text is set so cmbItemNoDebits_SelectionChanged ignores that
        ' change; the explicit getItem call below then adds the row exactly once.
        lf = 0
        Me.cmbItemNoDebits.Text = frmFindItem.ItemNo
        lf = 1
        getItem(frmFindItem.ItemNo, frmFindItem.StoreName, frmFindItem.StoreLocation, frmFindItem.LotReference, False)
        End Using
        Me.cmbItemNoDebits.Focus()

    End Sub



    ''' <summary>
    ''' Same flow as the item-index search, but this search returns only an item number, so the new
    ''' row gets empty warehouse, location and lot values and loadItem flags warehouse and location
    ''' as not selected.
    ''' </summary>
    Private Sub btnViewAdditionalSearchDebit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Using frmAddSearch As New frmInvSearch1
        frmAddSearch.UserID = My.Settings.UserID
        frmAddSearch.UserS = m_UserS
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        frmAddSearch.ShowDialog()

        If Not frmAddSearch.DialogResult = Windows.Forms.DialogResult.OK Then
            cmbItemNoDebits.Focus()
            Return
        End If

        If frmAddSearch.Cancel = True Then Return

        lf = 0
        cmbItemNoDebits.Text = frmAddSearch.findItem
        lf = 1
        getItem(frmAddSearch.findItem, "", "", "", False)
        End Using
        cmbItemNoDebits.Focus()


    End Sub
    ''' <summary>
    ''' Reacts only to user selections: while lf is 0 the change comes from code that calls getItem
    ''' itself. The first added item is looked up and added as a new debit row.
    ''' </summary>
    Private Sub cmbItemNoDebits_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If lf = 0 Then Return
        If e.AddedItems.Count > 0 Then getItem(e.AddedItems(0).ToString, "", "", "", False)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Enter or Escape looks up whatever is typed in the combo box; getItem falls back to a fuzzy
    ''' search when the text is not an exact item number.
    ''' </summary>
    Private Sub cmbItemNoDebits_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)

        If (e.Key = Windows.Input.Key.Escape) Or (e.Key = Windows.Input.Key.Escape) Or (e.Key = Windows.Input.Key.Enter) Then
            getItem(cmbItemNoDebits.Text, "", "", "", False)
            cmbItemNoDebits.Focus()
            e.Handled = True

        End If
    End Sub

    ''' <summary>
    ''' Both import menu entries share selectfileDebits; the string passed picks the CSV layout the
    ''' file must follow.
    ''' </summary>
    Private Sub mnuImportNoLoc_debit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        selectfileDebits("csvNoLocations")
    End Sub


    Private Sub mnuImport_debit_Loc_Qty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        selectfileDebits("csv")
    End Sub


    ''' <summary>
    ''' Loads debit rows from a user-chosen file in the layout named by filetype, then runs
    ''' validateDebits over the whole table and refreshes the position label and total. Validation
    ''' and refresh sit after the branches, so they also run when the dialog is cancelled or
    ''' filetype matches no branch. Any exception while opening or reading is reported as the file
    ''' possibly being in use by another application.
    ''' </summary>
    Private Sub selectfileDebits(ByVal filetype As String)

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        Try
            If filetype = "csv" Then
                Dim dlgRead As New Windows.Forms.OpenFileDialog()
                dlgRead.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                dlgRead.FilterIndex = 2

                If (dlgRead.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    Dim m_ImportStream As New StreamReader(dlgRead.OpenFile())

                    If m_ImportStream Is Nothing Then
                        Windows.Forms.MessageBox.Show("No data loaded", "Import CSV", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                        Return
                    End If

                    Dim data As String = m_ImportStream.ReadToEnd
                    m_ImportStream.Close()
                    ' BeginLoadData turns off constraint checks and index upkeep while rows are
                    ' loaded; each exit after this point calls EndLoadData so the table does not
                    ' stay in load mode.
                    Me.dtDebits.BeginLoadData()
                    Dim headerrejex As Regex = New Regex("^([^,]+),([^,]\s*)$")

                    ' With RegexOptions.Multiline, ^ and $ match at each line, so every line with
                    ' exactly five comma-separated fields and a non-empty first field is one
                    ' match; lines with other field counts are skipped without notice. With
                    ' Windows line endings the trailing carriage return lands in the last group,
                    ' which is why the later groups are trimmed.
                    Dim itemrejex As String = "^([^,]+),([^,]*),([^,]*),([^,]*),([^,]*)$"
                    If Regex.Matches(data, itemrejex, RegexOptions.Multiline).Count = 0 Then
                        Windows.Forms.MessageBox.Show("Data loaded but not selected - verify import file matches template columns", "Import CSV", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                        Me.dtDebits.EndLoadData()
                        Return
                    End If

                    Dim m As Match
                    For Each m In Regex.Matches(data, itemrejex, RegexOptions.Multiline)

                        ' A line whose first field is exactly ItemNumber is treated as the
                        ' template header and not loaded.
                        If Not m.Groups(1).Value.ToString = "ItemNumber" Then
                            ' The six values fill the row by position with the third left empty:
                            ' the line A100,Bolt,W1,L2,5 becomes A100, Bolt, empty, W1, L2, 5.
                            ' LoadDataRow with False leaves the rows unaccepted, and when the
                            ' table has a primary key a row with the same key is updated instead
                            ' of a new one added.
                            Dim itemFields As Object() = New Object(5) {m.Groups(1).Value.ToString, m.Groups(2).Value.ToString.TrimEnd, "", m.Groups(3).Value.TrimEnd, m.Groups(4).Value.TrimEnd, m.Groups(5).Value.TrimEnd}
                            Me.dtDebits.LoadDataRow(itemFields, False)
                        End If
                    Next
                    Try
                        ' EndLoadData re-enables constraints and throws if loaded rows break them,
                        ' for example duplicate keys; the error is only reported here, and
                        ' processing continues to validation.
                        Me.dtDebits.EndLoadData()
                    Catch ex As Exception
                        ErrorMsgWrite.WriteMsg("Import CSV - some imported rows do not meet the table constraints", ex.Message, True)
                    End Try

                End If

            ElseIf filetype = "csvNoLocations" Then
                Dim dlgRead As New Windows.Forms.OpenFileDialog()
                dlgRead.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                dlgRead.FilterIndex = 2

                If (dlgRead.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    Dim m_ImportStream As New StreamReader(dlgRead.OpenFile())

                    If m_ImportStream Is Nothing Then
                        Windows.Forms.MessageBox.Show("No data loaded", "Import CSV", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                        Return
                    End If

                    Dim data As String = m_ImportStream.ReadToEnd
                    m_ImportStream.Close()
                    Me.dtDebits.BeginLoadData()
                    Dim headerrejex As Regex = New Regex("^([^,]+),([^,]\s*)$")

                    ' Unlike the five-column layout, this one allows an empty first field.
                    Dim itemrejex As String = "^([^,]*),([^,]*),([^,]*)$"
                    If Regex.Matches(data, itemrejex, RegexOptions.Multiline).Count = 0 Then
                        Windows.Forms.MessageBox.Show("Data loaded but not selected - verify import file matches template columns", "Import CSV", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                        Me.dtDebits.EndLoadData()
                        Return
                    End If

                    Dim m As Match
                    For Each m In Regex.Matches(data, itemrejex, RegexOptions.Multiline)

                        If Not m.Groups(1).Value.ToString = "ItemNumber" Then
                            ' Only the first, second and sixth positions are filled: the line
                            ' X9,Washer,4 becomes X9, Washer, empty, empty, empty, 4.
                            Dim itemFields As Object() = New Object(5) {m.Groups(1).Value.ToString, m.Groups(2).Value.ToString.TrimEnd, "", "", "", m.Groups(3).Value.TrimEnd}
                            Me.dtDebits.LoadDataRow(itemFields, False)
                        End If
                    Next
                    Try
                        Me.dtDebits.EndLoadData()
                    Catch ex As Exception
                        ErrorMsgWrite.WriteMsg("Import CSV - some imported rows do not meet the table constraints", ex.Message, True)
                    End Try

                End If


            ElseIf filetype = "xls" Then
                ' Reads the sheet named in txtWorkSheetName through the Jet OLE DB provider.
                ' HDR=YES makes the first sheet row supply the column names that Fill matches
                ' against dtDebits columns. Any closing bracket is stripped from the sheet name so
                ' it cannot end the bracketed table name early.
                Dim dlgRead As New Windows.Forms.OpenFileDialog()
                dlgRead.Filter = "All files (*.*)|*.*|Excel files (*.xls)|*.xls"
                dlgRead.FilterIndex = 2


                If (dlgRead.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    Dim connectionstring As String
                    Dim objOleDbDataAdapter As OleDb.OleDbDataAdapter
                    Dim objOleDbConnection As OleDb.OleDbConnection
                    connectionstring = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dlgRead.FileName & ";Extended Properties=""Excel 8.0;HDR=YES;MAXSCANROWS=16;"";"
                    objOleDbConnection = New OleDb.OleDbConnection(connectionstring)
                    objOleDbDataAdapter = New OleDb.OleDbDataAdapter("Select * from [" & txtWorkSheetName.Text.Replace("]", "") & "$]", connectionstring)
                    objOleDbConnection.Open()


                    Try
                        objOleDbDataAdapter.Fill(Me.dtDebits)
                    Finally
                        objOleDbConnection.Close()
                    End Try

                End If


            End If

            Me.validateDebits()
            Call setTextPosition()

        Catch ex As Exception
            Dim msg As String
            msg = "Unable to read file. Check if used by another application. "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Re-checks every row of dtDebits against the remote services and records problems with
    ''' SetColumnError. It returns False only when an exception stops the loop part-way, leaving
    ''' later rows unchecked; a table full of invalid rows still returns True.
    ''' </summary>
    Private Function validateDebits() As Boolean

        Try
            Dim drDr As DataRow
            Dim dtWh As New DataTable
            ' The plant index is loaded once and sorted by PlantName so each row's Warehouse text
            ' can be looked up with DataView.Find instead of a remote call per row.
            Dim ir_plant_pl As rem_gen.IPlant = Activator.GetObject(GetType(rem_gen.IPlant), locationURI)
            dtWh = ir_plant_pl.loadPlantIndex(My.Settings.UserID, m_UserS).Copy
            Dim dvWh As New DataView(dtWh)
            dvWh.Sort = "PlantName"
            Dim ir_index_pl As rem_gen.IitemIndex
            ir_index_pl = Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI)
            Dim ir_store_pl As rem_gen.IStores
            ir_store_pl = Activator.GetObject(GetType(rem_gen.IStores), locationURI)

            Dim dtItem As New DataTable

            Dim i As Integer = 0

            For Each drDr In dtDebits.Rows
                ' Earlier errors are cleared first so a row that has since been corrected shows no
                ' stale messages.
                drDr.ClearErrors()
                ' process each item in turn
                'check for item DBnull
                If IsDBNull(drDr.Item("LotReference")) Then
                    ' Null cells become empty strings and a null Qty becomes 0, so the remote
                    ' calls and the whole-number test below receive values rather than DBNull.
                    drDr.Item("LotReference") = ""
                End If


                If IsDBNull(drDr.Item("ItemNumber")) Then
                    drDr.Item("ItemNumber") = ""

                End If

                If IsDBNull(drDr.Item("Description")) Then
                    drDr.Item("Description") = ""

                End If


                If IsDBNull(drDr.Item("Location")) Then
                    drDr.Item("Location") = ""

                End If

                If IsDBNull(drDr.Item("Qty")) Then
                    drDr.Item("Qty") = "0"

                End If
                ' check for warehouse
                If IsDBNull(drDr.Item("Warehouse")) Then
                    drDr.Item("Warehouse") = ""

                End If

                dtItem.Clear()
                ' When the item number exists, its unit, unit description, supplier description
                ' and average value are copied into the row, replacing whatever the import
                ' carried.
                dtItem = ir_index_pl.verifyItemNumber(drDr.Item("ItemNumber"), My.Settings.UserID, m_UserS).Copy

                If dtItem.Rows.Count = 0 Then
                    drDr.SetColumnError("ItemNumber", "Invalid Item")
                Else
                    drDr.Item("StockUnit") = dtItem.Rows(0).Item("Units")
                    drDr.Item("UnitDescription") = dtItem.Rows(0).Item("UnitDesc")
                    drDr.Item("Description2") = dtItem.Rows(0).Item("SupplierDesc")
                    drDr.Item("UnitCost") = dtItem.Rows(0).Item("AvgVal")

                End If

                ' The stock comparison further down runs only when WholeNumber.valid accepts Qty,
                ' so a rejected quantity gets just this one Qty error.
                If Not WholeNumber.valid(drDr.Item("Qty")) Then
                    drDr.SetColumnError("Qty", "Stock Qty must be a whole number ")
                End If

                ' check Location
                dtItem.Clear()
                ' From here dtItem holds the item-location record, not the item record; both the
                ' stock check and the warehouse check below read it.
                dtItem = ir_store_pl.verifyStoreLocation(drDr.Item("ItemNumber"), drDr.Item("Location"), My.Settings.UserID, m_UserS).Copy

                If dtItem.Rows.Count = 0 Then
                    drDr.SetColumnError("Location", "Item - location does not exist")
                End If

                ' check if quanity is available - if item-location-plant doesn't exist then skip this check
                If dtItem.Rows.Count = 1 And WholeNumber.valid(drDr.Item("Qty")) Then
                    ' The stock check needs exactly one location record: with Qty 12 and LocStock
                    ' 10 the row gets Debit Qty unavailable, while 10 against 10 passes.
                    If drDr.Item("Qty") > dtItem.Rows(0).Item("LocStock") Then


                        drDr.SetColumnError("Qty", "Debit Qty unavailable")

                    End If
                End If
                ' check if Warehouse is defined
                If IsDBNull(drDr.Item("Warehouse")) Then
                    drDr.Item("Warehouse") = ""

                End If
                Dim intRowWh As Integer = -1

                ' Find searches the PlantName sort key and returns -1 when no plant has that name,
                ' so Warehouse must hold a plant name as listed in the plant index.
                intRowWh = dvWh.Find(drDr.Item("Warehouse"))

                If intRowWh < 0 Then
                    drDr.SetColumnError("Warehouse", "Invalid Warehouse ")
                Else
                    Dim intPlantId As Integer
                    ' The warehouse must be the plant that owns the location: if Warehouse names
                    ' plant 2 while the location record carries PlantID 5, the row gets a mismatch
                    ' error. When no location record was found this check is skipped and only the
                    ' location error remains.
                    intPlantId = dvWh(intRowWh).Row.Item("PlantID")
                    'Check if warehouse corresponds to location
                    If dtItem.Rows.Count > 0 Then
                        If intPlantId <> dtItem.Rows(0).Item("PlantID") Then
                            drDr.SetColumnError("Warehouse", "Warehouse - location mismatch")
                        End If
                    End If

                End If
                i += 1
            Next


        Catch ex As Exception

            Dim msg As String
            msg = "Unable to validate stock debits"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

            Return (False)
        End Try

        Return (True)
    End Function

    ''' <summary>
    ''' Resolves ItemNo to an item record, trying an exact match first and findItem's fuzzy search
    ''' second, then adds a new debit row through loadItem and moves the number to the top of the
    ''' combo list. It returns False when the fuzzy search yields nothing; remote or data failures
    ''' are reported through ErrorMsgWrite instead of propagating.
    ''' </summary>
    Private Function getItem(ByVal ItemNo As String, ByVal StoreName As String, ByVal StoreLocation As String, ByVal LotReference As String, ByVal fromIndex As Boolean) As Boolean
        ' find item in same manner as item movement page 
        If ItemNo Is Nothing Then
            ItemNo = ""
        End If

        ' find item and populate text boxes
        Try
            Dim ir_index_pl As rem_gen.IitemIndex
            ir_index_pl = Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI)


            Dim dtItem As New DataTable
            dtItem = ir_index_pl.verifyItemNumber(ItemNo, My.Settings.UserID, m_UserS).Copy

            If dtItem.Rows.Count = 0 Then
                ' item not found, try fuzzy find
                ItemNo = findItem(ItemNo)

                If ItemNo = "" Then Return False
                ' The number findItem produced is verified again to get its full record; if that
                ' still finds nothing, reading Rows(0) below throws and the handler reports it.
                dtItem = ir_index_pl.verifyItemNumber(ItemNo, My.Settings.UserID, m_UserS).Copy

            End If

            ' Only the first matching record is used; warehouse, location and lot come from the
            ' caller, not from the item record.
            loadItem(dtItem.Rows(0).Item("ItemNumber"), dtItem.Rows(0).Item("ItemDesc"), dtItem.Rows(0).Item("SupplierDesc"), StoreName, StoreLocation, dtItem.Rows(0).Item("AvgVal"), dtItem.Rows(0).Item("Units"), dtItem.Rows(0).Item("UnitDesc"), LotReference)

            ' lf is 0 during the list edits so any SelectionChanged they raise is ignored. The
            ' number is removed before being inserted at index 0, so the list keeps one entry per
            ' number with the latest first.
            lf = 0

            If ItemNo > "" Then
                If cmbItemNoDebits.Items.Contains(ItemNo) Then
                    cmbItemNoDebits.Items.Remove(ItemNo)
                End If
                cmbItemNoDebits.Items.Insert(0, ItemNo)

            End If
            lf = 1

        Catch ex As Exception

            Dim msg As String
            msg = Title + " , Error  - unable to get item data  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try
    End Function

    ''' <summary>
    ''' Builds one row for the item and inserts it at position 0 of dtDebits, so the latest addition
    ''' comes first. Qty starts at 0 with an error marking it as still needed, and empty warehouse
    ''' or location arguments are flagged the same way, so the row shows what the user must still
    ''' fill in. AcceptChanges then commits the table, so the new row is not left in the Added
    ''' state.
    ''' </summary>
    Private Function loadItem(ByVal ItemNumber As String, ByVal ItemDesc As String, ByVal Desc2 As String, ByVal StoreName As String, ByVal StoreLocation As String, ByVal UnitValue As Decimal, ByVal StockUnit As Integer, ByVal UnitDescription As String, ByVal LotReference As String) As Boolean
        ' add a line for the item in the table
        Dim drLine As DataRow
        drLine = dtDebits.NewRow

        drLine.Item("ItemNumber") = ItemNumber
        drLine.Item("Description") = ItemDesc
        drLine.Item("Description2") = Desc2

        ' for IA purposes warehouse and location are taken from the index (bin)
        drLine.Item("Warehouse") = StoreName

        If StoreName = "" Then
            drLine.SetColumnError("Warehouse", "Warehouse not selected")
        End If


        drLine.Item("Location") = StoreLocation


        If StoreLocation = "" Then
            drLine.SetColumnError("Location", "Location not selected")
        End If


        drLine.Item("Qty") = 0
        drLine.SetColumnError("Qty", "Qty must be specified")

        ' get single price for items at single store or default price - import should provide single item price   
        drLine.Item("UnitCost") = UnitValue
        drLine.Item("StockUnit") = StockUnit
        drLine.Item("UnitDescription") = UnitDescription
        drLine.Item("LotReference") = LotReference

        dtDebits.Rows.InsertAt(drLine, 0)

        dtDebits.AcceptChanges()
        Call setTextPosition()

        Return True
    End Function

    ''' <summary>
    ''' Moves the current cell one row up, and the index 0 guard stops it at the first row. Bounds
    ''' are checked on the selected row but the move uses the current cell's row, so both need to be
    ''' the same row.
    ''' </summary>
    Private Sub btnPrevDebit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If dgvDebit.SelectedRows.Count = 0 Then Return
        If dgvDebit.SelectedRows(0).Index <= 0 Then Return
        dgvDebit.CurrentCell = dgvDebit.Rows(dgvDebit.CurrentCell.RowIndex - 1).Cells(0)
        Call setTextPosition()

    End Sub

    ''' <summary>
    ''' Mirror of the previous-row button: it stops at the last grid row, index Rows.Count - 1.
    ''' </summary>
    Private Sub btnNextDebit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvDebit.SelectedRows.Count = 0 Then Return
        If dgvDebit.SelectedRows(0).Index >= dgvDebit.Rows.Count - 1 Then Return
        dgvDebit.CurrentCell = dgvDebit.Rows(dgvDebit.CurrentCell.RowIndex + 1).Cells(0)
        Call setTextPosition()

    End Sub


    ''' <summary>
    ''' Clicking the grid refreshes the row label and total; with an empty table there is nothing to
    ''' report.
    ''' </summary>
    Private Sub dgvDebit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvDebit.Click
        If dtDebits.Rows.Count = 0 Then Return

        Call setTextPosition()
    End Sub

    ''' <summary>
    ''' Jumps to a 1-based row number typed by the user: 3 scrolls to and selects grid index 2,
    ''' while 0 or a number beyond the row count is ignored.
    ''' </summary>
    Private Sub btnFindDebit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If WholeNumber.valid(txtDebitCurrentRow.Text) Then
            Dim intRow As Integer
            intRow = txtDebitCurrentRow.Text
            If intRow >= 1 AndAlso intRow <= dgvDebit.Rows.Count Then
                dgvDebit.FirstDisplayedScrollingRowIndex = intRow - 1
                dgvDebit.CurrentCell = dgvDebit.Rows(intRow - 1).Cells(0)
                Call setTextPosition()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Refreshes the Row n of m label, its tooltip and the total value caption. With no selected
    ''' row intRow stays -1, so the label reads Row 0 of m and the tooltip keeps its previous text.
    ''' </summary>
    Private Sub setTextPosition()
        Dim intRow As Integer = -1
        If dgvDebit.SelectedRows.Count > 0 Then
            intRow = dgvDebit.SelectedRows(0).Index
        End If

        lblRowDebit.Text = "Row " & (intRow + 1).ToString & " of " & dtDebits.Rows.Count.ToString
        If intRow >= 0 Then
            lblRowDebit.ToolTip = "Selected item: " + dgvDebit.SelectedRows(0).Cells("ItemNumber").Value
        End If

        ' The ####.00 format always shows two decimals but no leading zero: 1234.5 shows as
        ' 1234.50 and 0.5 as .50.
        txtCaptionText.Text = "Total Value: " & Format(findValue(), "####.00")
    End Sub
    ''' <summary>
    ''' Sums Qty times UnitCost over every row, including rows that still carry errors; for example
    ''' 3 at 2.50 plus 4 at 1.00 gives 11.50. If any product fails, such as on a DBNull value, the
    ''' error is reported and the function ends without a Return, so the caller gets 0.
    ''' </summary>
    Private Function findValue() As Decimal

        Dim i As Integer
        Dim decTotalValue As Decimal

        Try
            For i = 0 To dtDebits.Rows.Count - 1

                decTotalValue = (dtDebits.Rows(i).Item("Qty") * dtDebits.Rows(i).Item("UnitCost")) + decTotalValue
            Next

            Return (decTotalValue)
        Catch ex As Exception

            Dim strMessageText As String
            strMessageText = Me.Title + " , Error  - unable to get total inventory value "
            ErrorMsgWrite.WriteMsg(strMessageText, ex.Message, True)

        End Try
    End Function
    Private Sub btnRemoveDebit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If dtDebits.Rows.Count = 0 Then Return
        If dgvDebit.SelectedRows.Count = 0 Then Return


        dgvDebit.Rows.RemoveAt(dgvDebit.SelectedRows(0).Index)
        ' AcceptChanges commits pending changes in dtDebits, so a row deleted through the grid
        ' leaves the Rows collection instead of staying in the Deleted state, which findValue
        ' could not read.
        dtDebits.AcceptChanges()


        Call setTextPosition()
        ' Set after setTextPosition, so this caption replaces the total that setTextPosition just
        ' wrote.
        txtCaptionText.Text = "New Transaction"

    End Sub

    ''' <summary>
    ''' Sorting moves the selected row to a new index, so the Row n of m label is recomputed.
    ''' </summary>
    Private Sub dgvDebit_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvDebit.Sorted

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Call setTextPosition()

    End Sub

    ''' <summary>
    ''' Checks Qty and Location edits as they are committed, using the remote store service, and
    ''' reports problems through cell error text. It never sets e.Cancel, so a flagged value is
    ''' still accepted into the cell. Remote failures are caught and reported instead of blocking
    ''' the edit.
    ''' </summary>
    Private Sub dgvDebit_CellValidating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvDebit.CellValidating

        ' The row-level error is cleared first; the checks below set only cell-level errors.
        dgvDebit.Rows(e.RowIndex).ErrorText = ""
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Try
        If dgvDebit.Columns(e.ColumnIndex).Name = "Qty" Then
            ' check Qty  is a whole number
            Dim newqty As Integer
            ' Values that are not integers or are negative, such as abc or -3, are flagged; other
            ' values go on to the stock check.
            If (Not Integer.TryParse(e.FormattedValue.ToString(), newqty)) OrElse newqty < 0 Then
                dgvDebit.CurrentCell.ErrorText = "Qty must be a number"
            Else
                ' check Qty less than or equal to available stock
                Dim ir_store_pl As rem_gen.IStores
                ir_store_pl = Activator.GetObject(GetType(rem_gen.IStores), locationURI)

                Dim dtItem As New DataTable
                ' Item number and location are read from the current row's stored values, so a
                ' location edited in the same row must already be committed for this check to use
                ' it.
                dtItem = ir_store_pl.verifyStoreLocation(dgvDebit.CurrentRow.Cells("ItemNumber").Value, dgvDebit.CurrentRow.Cells("Location").Value, My.Settings.UserID, m_UserS).Copy


                ' validate if changed - force error and then force removal
                dgvDebit.CurrentCell.ErrorText = "--"
                dgvDebit.CurrentCell.ErrorText = ""

                ' A quantity passes only when exactly one item-location record exists and the
                ' value does not exceed its LocStock; no record, or more than one, also gives
                ' Debit Qty unavailable.
                If dtItem.Rows.Count = 1 Then
                    If e.FormattedValue.ToString() > dtItem.Rows(0).Item("LocStock") Then
                        dgvDebit.CurrentRow.Cells("Qty").ErrorText = "Debit Qty unavailable"
                    End If
                Else
                    dgvDebit.CurrentRow.Cells("Qty").ErrorText = "Debit Qty unavailable"
                End If
            End If

        ElseIf dgvDebit.Columns(e.ColumnIndex).Name = "Location" Then
            ' check if the location exists
            Dim ir_store_pl As rem_gen.IStores
            ir_store_pl = Activator.GetObject(GetType(rem_gen.IStores), locationURI)
            Dim dtItemLoc As New DataTable
            ' Here the location comes from the value being entered, not from the cell's stored
            ' value, because the edit is not yet committed.
            dtItemLoc = ir_store_pl.verifyStoreLocation(dgvDebit.CurrentRow.Cells("ItemNumber").Value, e.FormattedValue.ToString(), My.Settings.UserID, m_UserS).Copy

            ' If item location not found then leave warehouse blank
            If dtItemLoc.Rows.Count = 0 Then
                dgvDebit.CurrentRow.Cells("Location").ErrorText = "Item - location does not exist"
            Else
                ' clear errors and populate warehouse
                dgvDebit.CurrentCell.ErrorText = "--"
                dgvDebit.CurrentCell.ErrorText = ""
                ' A valid location also fills the Warehouse cell from its record, keeping the two
                ' consistent.
                dgvDebit.CurrentRow.Cells("Warehouse").Value = dtItemLoc.Rows(0).Item("Warehouse")
            End If
        End If
        Catch ex As Exception
            Dim msg As String
            msg = Title + " , Error  - unable to verify item location  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    Private Sub dgvDebit_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvDebit.CellEndEdit

    End Sub

    ''' <summary>
    ''' Raised by the grid when a value cannot be parsed, formatted or committed; handling it marks
    ''' the cell and shows this message in place of the grid's default error dialog.
    ''' </summary>
    Private Sub dgvDebit_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvDebit.DataError
        dgvDebit.CurrentCell.ErrorText = "Input Error"
        Windows.Forms.MessageBox.Show("Data entry error ", Me.Title, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

    End Sub
    ''' <summary>
    ''' When editing starts in the grid column at index 3 and the suppress checkbox is clear, a
    ''' location picker opens for the selected row's item. A confirmed choice writes both Location
    ''' and Warehouse, and any other result marks the cell with No location selected. EndEdit then
    ''' ends the edit in either case.
    ''' </summary>
    Private Sub dgvDebit_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvDebit.EditingControlShowing

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        If dgvDebit.CurrentCell.ColumnIndex = 3 And Not e.Control Is Nothing Then

            ' if the select loc window isn't suppressed  display selection window for locations and warehouses
            ' check NOT supress option selected
            If chkDoNotDisplayLocSel_Debit.IsChecked = False Then
                If dgvDebit.SelectedRows.Count = 0 Then Return
                ' display selection window
                Dim frmPlantDebit As New inv_find_location_win_dlg
                frmPlantDebit.m_ItemNumber = dgvDebit.SelectedRows(0).Cells("ItemNumber").Value
                frmPlantDebit.UserS = m_UserS
                Dim OKSelected As Boolean = True
                If frmPlantDebit.ShowDialog() = OKSelected Then

                    dgvDebit.SelectedRows(0).Cells("Location").Value = frmPlantDebit.returnLoc
                    dgvDebit.SelectedRows(0).Cells("Warehouse").Value = frmPlantDebit.returnWarehouse
                    ' validate if changed - force error and then force removal
                    dgvDebit.CurrentCell.ErrorText = "--"
                    dgvDebit.CurrentCell.ErrorText = ""
                    dgvDebit.CurrentRow.Cells("Warehouse").Value = frmPlantDebit.returnWarehouse

                    ' clear warehouse errors
                    dgvDebit.CurrentRow.Cells("Warehouse").ErrorText = "-"
                    dgvDebit.CurrentRow.Cells("Warehouse").ErrorText = ""
                Else
                    dgvDebit.CurrentCell.ErrorText = "No location selected"
                End If
                dgvDebit.EndEdit()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens the item locations editor for the selected row's item, with the item number placed in
    ''' both of its item fields. The dialog's result is not used, so the debit row is left unchanged
    ''' afterwards.
    ''' </summary>
    Private Sub btnViewLocations_Debit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtDebits.Rows.Count = 0 Then Return
        If dgvDebit.SelectedRows.Count = 0 Then Return
        Dim dlgItemLocations As New inv_locations_edit_dlg
        dlgItemLocations.txtNewItem.Text = dgvDebit.SelectedRows(0).Cells("ItemNumber").Value
        dlgItemLocations.txtNewItemLoc.Text = dgvDebit.SelectedRows(0).Cells("ItemNumber").Value
        dlgItemLocations.UserS = m_UserS

        If dlgItemLocations.ShowDialog() = True Then Return


    End Sub
End Class
