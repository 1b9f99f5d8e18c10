' Builds and checks the table of stock credit rows shown in the dgvCredit grid on the stock
' transfer page. Rows arrive one at a time from item lookups in the cmbItemNoImport combo, or in
' bulk from CSV files in three column layouts or from a named Excel worksheet. After any import,
' validateCredits re-checks every row against the remote item, store-location and plant services
' and leaves failures as column errors on the rows. The grid handlers keep the row-position label
' in step with the selection, jump to a typed row number, and check Qty, Location and UnitValue
' edits as they are made. Every remote call gets a proxy through Activator.GetObject at
' locationURI and passes the user ID and m_UserS, and failures are reported through ErrorMsgWrite
' rather than thrown to the caller.
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Windows.Forms

Partial Public Class stock_transfer_page
    Inherits System.Windows.Controls.Page

    Private Sub cmbItemNoImport_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' getItemImport sets lf to 0 while it removes and re-inserts the chosen number at the top
        ' of the list, so returning here keeps those changes from starting another lookup and
        ' adding a second row.
        If lf = 0 Then Exit Sub
        If e.AddedItems.Count > 0 Then
            getItemImport(e.AddedItems(0).ToString, "", "", False)
        End If
        e.Handled = True
    End Sub

    Private Sub cmbItemNoImport_Keydown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' Enter or Escape looks up the combo's Text, so a typed number that is not yet in the list
        ' is also accepted.
        If e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Enter Then
            getItemImport(cmbItemNoImport.Text, "", "", False)
            cmbItemNoImport.Focus()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Verifies the number, and if it matches nothing, falls back to the findItem search using the
    ''' text as a filter and verifies the chosen number again. It adds one row from the first
    ''' verified row through loadItemImport, then moves the number to the front of the combo list.
    ''' When called from the combo, StoreName and StoreLocation are empty, so the new row starts
    ''' with a Location error.
    ''' </summary>
    Private Function getItemImport(ByVal ItemNo As String, ByVal StoreName As String, ByVal StoreLocation As String, ByVal fromIndex As Boolean) As Boolean
        If ItemNo Is Nothing Then ItemNo = ""
        Try
            Dim myItemIndex As rem_gen.IitemIndex = CType(Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)
            Dim dt As New Data.DataTable
            ' Copy gives a local table holding the rows returned by the service.
            dt = myItemIndex.verifyItemNumber(ItemNo, My.Settings.UserID, m_UserS).Copy
            If dt.Rows.Count = 0 Then
                ' findItem returns "" when the user cancels, nothing matches or the search fails,
                ' and the Exit Function then adds no row.
                ItemNo = findItem(ItemNo)
                If ItemNo = "" Then
                    Exit Function
                End If
                dt = myItemIndex.verifyItemNumber(ItemNo, My.Settings.UserID, m_UserS).Copy
            End If
            ' SupplierDesc is passed as Desc2, but loadItemImport does not store it in the row.
            loadItemImport(CType(dt.Rows(0).Item("ItemNumber"), String), CType(dt.Rows(0).Item("ItemDesc"), String), CType(dt.Rows(0).Item("SupplierDesc"), String), StoreName, StoreLocation)
            lf = 0
            ' A string compared with > "" is true for any non-empty value. ItemNo here can be the
            ' number picked in the search rather than the typed text, so the list records the
            ' resolved number.
            If ItemNo > "" Then
                If cmbItemNoImport.Items.Contains(ItemNo) Then
                    ' Removing before inserting keeps a single entry per item number, with the
                    ' most recent one first.
                    cmbItemNoImport.Items.Remove(ItemNo)
                End If
                cmbItemNoImport.Items.Insert(0, ItemNo)
            End If
            lf = 1
        Catch ex As Exception
            Dim strMsg As String = Title + " , Error  - unable to get item data (2)  "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Function

    ''' <summary>
    ''' Runs an item index search with findString as the filter and shows the results in
    ''' frmFindItem. If the user confirms, it returns the first column of the grid's current row. It
    ''' returns "" when nothing matches, the dialog is not confirmed, no row is current, or the
    ''' search throws.
    ''' </summary>
    Public Function findItem(ByVal findString As String) As String
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            Dim myItemList As rem_gen.IitemIndex = CType(Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)
            Dim dt As New Data.DataTable
            ' Only findString varies between calls, and the remaining filter and numeric arguments
            ' stay fixed.
            dt = myItemList.loadItemIndex(My.Settings.UserID, m_UserS, findString, "", "", 0, 1, 0, 1).Copy

            If dt.Rows.Count > 0 Then
                ' Using disposes the dialog on every exit path, including the Return statements
                ' inside the block.
                Using newFrm As New frmFindItem
                newFrm.DataGrid1.DataSource = dt
                If newFrm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' CurrentRowIndex is -1 when the grid has no current row, for example after an
                    ' OK with nothing selected.
                    Dim rowIndex As Integer = newFrm.DataGrid1.CurrentRowIndex
                    If rowIndex < 0 Then
                        Return ""
                    End If
                    Return CType(newFrm.DataGrid1(rowIndex, 0), String)
                End If
                End Using
            Else
                MessageBox.Show("Item not found.", "Inventory Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return ""
            End If
        Catch ex As Exception
            Dim strMsg As String = Title + " , Error  - unable to find item "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            Return ""
        End Try
        ' Reached when the dialog closes with any result other than OK.
        Return ""
    End Function

    ''' <summary>
    ''' Builds one row with zero quantities and values and inserts it at position 0 of dtCredits.
    ''' Qty is always flagged because 0 must be replaced by a real quantity, and Location is flagged
    ''' only when empty. The flags stay until validateCredits clears them with ClearErrors or a grid
    ''' edit sets new error text.
    ''' </summary>
    Private Function loadItemImport(ByVal ItemNumber As String, ByVal ItemDesc As String, ByVal Desc2 As String, ByVal StoreName As String, ByVal StoreLocation As String) As Boolean
        Dim newRow As DataRow = dtCredits.NewRow()
        newRow("ItemNumber") = ItemNumber
        newRow("Description") = ItemDesc
        newRow("Warehouse") = StoreName
        newRow("Location") = StoreLocation
        If StoreLocation = "" Then
            newRow.SetColumnError("Location", "Location not selected")
        End If
        newRow("Qty") = 0
        newRow.SetColumnError("Qty", "Qty must be specified")
        newRow("SetOpeningValue") = 0
        newRow("UnitValue") = 0
        dtCredits.Rows.InsertAt(newRow, 0)
        ' AcceptChanges commits the inserted row, so its RowState is Unchanged rather than Added.
        dtCredits.AcceptChanges()
        setTextPositionImport()
        Return True
    End Function

    Private Sub mnuImportNoLoc_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Three-field layout: item number, description and a third value.
        selectfile("csvNoLocations")
    End Sub

    Private Sub mnuImport_Loc_Qty_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Five-field layout with a non-empty first field.
        selectfile("csv")
    End Sub

    Private Sub mnuImport_Loc_Qty_Value_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Six-field layout, plus a constant seventh value.
        selectfile("csvUnitValue")
    End Sub

    Private Sub mnuImport_Excel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The sheet name is required because the query reads from [name$], and an empty name gives
        ' no sheet to select.
        If txtWorkSheetName.Text = "" Then
            MessageBox.Show("Work sheet name must be specified", "Excel Import", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        selectfile("xls")
    End Sub

    ''' <summary>
    ''' Each CSV branch reads the whole file and keeps only lines that split into exactly the
    ''' required number of comma-separated fields, using Multiline anchors. Other lines, including
    ''' quoted fields that contain commas, are skipped silently. A line whose first field is exactly
    ''' "ItemNumber" is treated as a header. LoadDataRow fills dtCredits columns by position,
    ''' updates a row whose primary key matches if the table has a key, and otherwise appends a new
    ''' row.
    ''' </summary>
    Private Sub selectfile(ByVal filetype As String)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            If filetype = "csv" Then
                Dim objReader As StreamReader
                Dim readfile As String
                Dim [OF] As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
                [OF].Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                [OF].FilterIndex = 2
                If [OF].ShowDialog() = Windows.Forms.DialogResult.OK Then
                    objReader = New StreamReader([OF].OpenFile())
                    If objReader Is Nothing Then
                        MessageBox.Show("No data loaded", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    readfile = objReader.ReadToEnd()
                    objReader.Close()
                    ' BeginLoadData suspends notifications, index maintenance and constraints
                    ' until EndLoadData, so every exit from the branch must call EndLoadData.
                    dtCredits.BeginLoadData()
                    Dim rg As Regex = New Regex("^([^,]+),([^,]\s*)$")
                    Dim mc As MatchCollection
                    Dim m As Match
                    ' Only the first field must be non-empty. For example,
                    ' "A100,Widget,Main,B-01,5" gives the groups A100, Widget, Main, B-01 and 5.
                    ' With CRLF line endings, $ matches before \n, so the last group ends in \r,
                    ' and TrimEnd removes it.
                    Dim strpattern As String = "^([^,]+),([^,]*),([^,]*),([^,]*),([^,]*)$"
                    mc = Regex.Matches(readfile, strpattern, RegexOptions.Multiline)
                    ' No matches means no line in the file has exactly five fields.
                    If mc.Count = 0 Then
                        MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        dtCredits.EndLoadData()
                        Exit Sub
                    End If
                    For Each m In Regex.Matches(readfile, strpattern, RegexOptions.Multiline)
                        If m.Groups(1).Value.ToString <> "ItemNumber" Then
                            Dim ItemRow(4) As Object
                            ItemRow(0) = m.Groups(1).Value.ToString
                            ItemRow(1) = m.Groups(2).Value.ToString.TrimEnd
                            ItemRow(2) = m.Groups(3).Value.TrimEnd
                            ItemRow(3) = m.Groups(4).Value.TrimEnd
                            ItemRow(4) = m.Groups(5).Value.TrimEnd
                            dtCredits.LoadDataRow(ItemRow, False)
                        End If
                    Next
                    ' EndLoadData turns constraints back on and can throw if the loaded rows break
                    ' them. The exception is ignored here so that validation and the position
                    ' label still run.
                    Try
                        dtCredits.EndLoadData()
                    Catch
                    End Try
                End If
            ElseIf filetype = "csvUnitValue" Then
                Dim objReader As StreamReader
                Dim readfile As String
                Dim [OF] As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
                [OF].Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                [OF].FilterIndex = 2
                If [OF].ShowDialog() = Windows.Forms.DialogResult.OK Then
                    objReader = New StreamReader([OF].OpenFile())
                    If objReader Is Nothing Then
                        MessageBox.Show("No data loaded ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    readfile = objReader.ReadToEnd()
                    objReader.Close()
                    dtCredits.BeginLoadData()
                    Dim rg As Regex = New Regex("^([^,]+),([^,]\s*)$")
                    Dim mc As MatchCollection
                    Dim m As Match
                    ' Unlike the five-field pattern, every field may be empty, including the
                    ' first. For example, "A100,Widget,Main,B-01,5,12.50" fills positions 0 to 5.
                    Dim strpattern As String = "^([^,]*),([^,]*),([^,]*),([^,]*),([^,]*),([^,]*)$"
                    mc = Regex.Matches(readfile, strpattern, RegexOptions.Multiline)
                    If mc.Count = 0 Then
                        MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        dtCredits.EndLoadData()
                        Exit Sub
                    End If

                    For Each m In Regex.Matches(readfile, strpattern, RegexOptions.Multiline)
                        ' A line with an empty first field is loaded and then fails item
                        ' verification in validateCredits.
                        If m.Groups(1).Value.ToString <> "ItemNumber" Then
                            Dim ItemRow(6) As Object
                            ItemRow(0) = m.Groups(1).Value.ToString
                            ItemRow(1) = m.Groups(2).Value.ToString.TrimEnd
                            ItemRow(2) = m.Groups(3).Value.TrimEnd
                            ItemRow(3) = m.Groups(4).Value.TrimEnd
                            ItemRow(4) = m.Groups(5).Value.TrimEnd
                            ItemRow(5) = m.Groups(6).Value.TrimEnd
                            ' The seventh position is set to 1 for every row imported in this
                            ' layout.
                            ItemRow(6) = 1
                            dtCredits.LoadDataRow(ItemRow, False)
                        End If
                    Next
                    Try
                        dtCredits.EndLoadData()
                    Catch
                    End Try
                End If

            ElseIf filetype = "csvNoLocations" Then
                Dim objReader As StreamReader
                Dim readfile As String
                Dim [OF] As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
                [OF].Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                [OF].FilterIndex = 2
                If [OF].ShowDialog() = Windows.Forms.DialogResult.OK Then
                    objReader = New StreamReader([OF].OpenFile())
                    If objReader Is Nothing Then
                        MessageBox.Show("No data loaded", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    readfile = objReader.ReadToEnd()
                    objReader.Close()
                    dtCredits.BeginLoadData()
                    Dim rg As Regex = New Regex("^([^,]+),([^,]\s*)$")
                    Dim mc As MatchCollection
                    Dim m As Match
                    ' For example, "A100,Widget,5" fills position 0 with A100, position 1 with
                    ' Widget and position 4 with 5. Positions 2 and 3 are set to empty strings.
                    Dim strpattern As String = "^([^,]*),([^,]*),([^,]*)$"

                    mc = Regex.Matches(readfile, strpattern, RegexOptions.Multiline)
                    If mc.Count = 0 Then
                        MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        dtCredits.EndLoadData()
                        Exit Sub
                    End If

                    For Each m In Regex.Matches(readfile, strpattern, RegexOptions.Multiline)
                        If m.Groups(1).Value.ToString <> "ItemNumber" Then
                            Dim ItemRow(4) As Object
                            ItemRow(0) = m.Groups(1).Value.ToString
                            ItemRow(1) = m.Groups(2).Value.ToString.TrimEnd
                            ItemRow(2) = ""
                            ItemRow(3) = ""
                            ItemRow(4) = m.Groups(3).Value.TrimEnd
                            dtCredits.LoadDataRow(ItemRow, False)
                        End If
                    Next
                    Try
                        dtCredits.EndLoadData()
                    Catch
                    End Try
                End If
            ElseIf filetype = "xls" Then
                Dim [OF] As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
                [OF].Filter = "All files (*.*)|*.*|Excel files (*.xls)|*.xls"
                [OF].FilterIndex = 2
                If [OF].ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' This is a Jet OLE DB connection string for .xls files. HDR=YES makes the
                    ' first sheet row the column names, so Fill matches sheet columns to dtCredits
                    ' columns by header name. MAXSCANROWS limits how many rows are scanned to
                    ' infer each column's type. Chr(34) quotes the extended properties because
                    ' they contain semicolons.
                    Dim mSheet As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & [OF].FileName & ";Extended Properties=" & Chr(34) & "Excel 8.0;HDR=YES;MAXSCANROWS=16;" & Chr(34) & ";"
                    Dim objConn As OleDb.OleDbConnection = New OleDb.OleDbConnection(mSheet)
                    ' Removing "]" stops the sheet name from closing the bracketed identifier
                    ' early. The "$" suffix selects the whole worksheet, so "Credits" becomes
                    ' [Credits$].
                    Dim myData As New OleDb.OleDbDataAdapter("Select * from [" & txtWorkSheetName.Text.Replace("]", "") & "$]", mSheet)
                    objConn.Open()
                    Try
                        myData.Fill(dtCredits)
                    Finally
                        ' The connection is closed even when Fill throws, and the exception then
                        ' reaches the outer Catch.
                        objConn.Close()
                    End Try
                End If
            End If
            ' Validation runs after every branch, even when the dialog was cancelled, and it
            ' re-checks all rows, including ones entered earlier through the combo.
            validateCredits()
            setTextPositionImport()
        Catch ex As Exception
            ' Opening, reading and Excel failures all end here with the same message.
            Dim strMsg As String = "Unable to read file. Check if used by another application. "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Validates every row of dtCredits. For each row it clears old errors, replaces DBNull with ""
    ''' or "0", and checks the item number, Qty, UnitValue, the item's store location, and that the
    ''' Warehouse names the plant owning that location. Failures are left as column errors for the
    ''' grid to display. The return value is False only when an exception stops the loop, and rows
    ''' already checked keep their errors.
    ''' </summary>
    Private Function validateCredits() As Boolean
        Try
            If dtCredits.Rows.Count = 0 Then Exit Function
            Dim row As DataRow
            Dim dtStoreLocs As New Data.DataTable
            Dim myPlantList As rem_gen.IPlant = CType(Activator.GetObject(GetType(rem_gen.IPlant), locationURI), rem_gen.IPlant)
            ' The plant list is fetched once per call rather than once per row.
            dtStoreLocs = myPlantList.loadPlantIndex(My.Settings.UserID, m_UserS).Copy
            Dim dvPlantList As New DataView(dtStoreLocs)
            ' DataView.Find requires Sort and searches on PlantName, so Warehouse must equal a
            ' plant name. Find returns -1 when there is no match.
            dvPlantList.Sort = "PlantName"
            Dim myItemIndex As rem_gen.IitemIndex = CType(Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)
            Dim myStoreList As rem_gen.IStores = CType(Activator.GetObject(GetType(rem_gen.IStores), locationURI), rem_gen.IStores)
            Dim dtReturn As New Data.DataTable
            Dim cnt As Integer = 0
            For Each row In dtCredits.Rows
                row.ClearErrors()
                If IsDBNull(row("ItemNumber")) Then row("ItemNumber") = ""
                If IsDBNull(row("Description")) Then row("Description") = ""
                If IsDBNull(row("Location")) Then row("Location") = ""
                If IsDBNull(row("Qty")) Then row("Qty") = "0"
                If IsDBNull(row("Warehouse")) Then row("Warehouse") = ""
                If IsDBNull(row("UnitValue")) Then row("UnitValue") = "0"
                dtReturn.Clear()
                dtReturn = myItemIndex.verifyItemNumber(CType(row("ItemNumber"), String), My.Settings.UserID, m_UserS).Copy
                If dtReturn.Rows.Count = 0 Then
                    row.SetColumnError("ItemNumber", "Invalid Item")
                End If
                If Not SharedFunctions.WholeNumber.valid(CType(row("Qty"), String)) Then
                    row.SetColumnError("Qty", "Stock Qty must be a whole number ")
                End If

                ' A unit value of "0" is treated as not set and skipped, the same as in
                ' CellValidating. For example, "12.50" is passed to verifyDecimal, while "0" is
                ' not checked.
                If row("UnitValue") <> "0" Then
                    If Not SharedFunctions.verifyDecimal.valid(CType(row("UnitValue"), String)) Then
                        row.SetColumnError("UnitValue", "Unit value must be in a ##.00 format")
                    End If
                End If

                dtReturn.Clear()
                ' dtReturn keeps this result, and its first row's PlantID is compared with the
                ' warehouse below.
                dtReturn = myStoreList.verifyStoreLocation(CType(row("ItemNumber"), String), CType(row("Location"), String), My.Settings.UserID, m_UserS).Copy()
                If dtReturn.Rows.Count = 0 Then
                    row.SetColumnError("Location", "Item - location does not exist")
                End If

                If IsDBNull(row("Warehouse")) Then row("Warehouse") = ""
                Dim locIndex As Integer = dvPlantList.Find(row("Warehouse"))
                If locIndex < 0 Then
                    row.SetColumnError("Warehouse", "Invalid Warehouse ")
                Else
                    Dim plantID As Integer = CType(dvPlantList(locIndex)("PlantID"), Integer)
                    ' The mismatch check runs only when the location exists. For example, a
                    ' Warehouse naming plant 2 with a location owned by plant 3 is flagged.
                    If dtReturn.Rows.Count > 0 Then
                        If plantID <> dtReturn.Rows(0)("PlantID") Then
                            row.SetColumnError("Warehouse", "Warehouse - location mismatch")
                        End If
                    End If
                End If

                cnt = cnt + 1
            Next
        Catch ex As Exception
            Dim strMsg As String = "Unable to validate stock credits"
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Shows "Row n of total", where n is the current grid row index plus 1, or 0 when no row is
    ''' selected; for example, index 4 of 10 rows gives "Row 5 of 10". The tooltip is reset first so
    ''' it does not keep the previous item name. On an empty table the method returns before
    ''' changing the label text. txtCreditCurrentRow receives the same 1-based number that
    ''' btnFindCredit reads back.
    ''' </summary>
    Private Sub setTextPositionImport()
        lblRowImport.ToolTip = "Index"
        If dtCredits.Rows.Count = 0 Then Exit Sub
        Dim rowPosition As Integer = -1
        If dgvCredit.SelectedRows.Count > 0 Then
            rowPosition = dgvCredit.CurrentRow.Index
        End If
        lblRowImport.Text = "Row " & (rowPosition + 1).ToString & " of " & dtCredits.Rows.Count.ToString
        If rowPosition >= 0 Then lblRowImport.ToolTip = "Index - selected item:  " + dgvCredit.SelectedRows(0).Cells("ItemNumber").Value
        txtCreditCurrentRow.Text = (rowPosition + 1).ToString
    End Sub

    Private Sub btnNextCredit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgvCredit.SelectedRows.Count = 0 Then Exit Sub
        ' The bound check uses the selected row's index, while the move is relative to the current
        ' cell's row. It stops at the last grid row.
        If dgvCredit.SelectedRows(0).Index < dgvCredit.Rows.Count - 1 Then
            dgvCredit.CurrentCell = dgvCredit.Rows(dgvCredit.CurrentCell.RowIndex + 1).Cells(0)
            setTextPositionImport()
        End If
    End Sub

    Private Sub btnPrevCredit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgvCredit.SelectedRows.Count = 0 Then Exit Sub
        ' Stops at the first row, so row index 0 is never decremented to -1.
        If dgvCredit.SelectedRows(0).Index > 0 Then
            dgvCredit.CurrentCell = dgvCredit.Rows(dgvCredit.CurrentCell.RowIndex - 1).Cells(0)
            setTextPositionImport()
        End If
    End Sub

    Private Sub btnFindCredit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The text box holds a 1-based row number. For example, "3" scrolls to and selects grid
        ' row index 2, and values outside 1 to Rows.Count are ignored.
        If SharedFunctions.WholeNumber.valid(txtCreditCurrentRow.Text) Then
            Dim rowPosition As Integer = CInt(txtCreditCurrentRow.Text)
            If rowPosition > 0 AndAlso rowPosition <= dgvCredit.Rows.Count Then
                dgvCredit.FirstDisplayedScrollingRowIndex = rowPosition - 1
                dgvCredit.CurrentCell = dgvCredit.Rows(rowPosition - 1).Cells(0)
                setTextPositionImport()
            End If
        End If
    End Sub

    Private Sub dgvCredit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvCredit.Click
        If dtCredits.Rows.Count = 0 Then Exit Sub
        setTextPositionImport()
    End Sub

    Private Sub dgvCredit_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvCredit.Sorted
        ' Sorting changes where the selected row appears, so the position label is refreshed.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        setTextPositionImport()
    End Sub

    ''' <summary>
    ''' Checks the typed value by column name. e.Cancel is never set, so a bad value is still
    ''' committed and only the cell's error text marks it. Each success path sets the error text to
    ''' "--" and then to empty.
    ''' </summary>
    Private Sub dgvCredit_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvCredit.CellValidating
        dgvCredit.Rows(e.RowIndex).ErrorText = ""
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        If dgvCredit.Columns(e.ColumnIndex).Name = "Qty" Then
            Dim Qty As Integer
            ' For example, "5" passes, while "-1", "2.5" and blank fail.
            If Not Integer.TryParse(e.FormattedValue.ToString(), Qty) OrElse Qty < 0 Then
                dgvCredit.CurrentCell.ErrorText = "Qty must be a number"
            Else
                dgvCredit.CurrentCell.ErrorText = "--"
                dgvCredit.CurrentCell.ErrorText = ""
            End If
        ElseIf dgvCredit.Columns(e.ColumnIndex).Name = "Location" Then
            Dim myStoreList As rem_gen.IStores = CType(Activator.GetObject(GetType(rem_gen.IStores), locationURI), rem_gen.IStores)
            Dim dtReturn As New Data.DataTable
            Try
                ' The check uses the new text in e.FormattedValue together with the current row's
                ' item number. If the service call fails, the method exits and leaves the error
                ' text as it was.
                dtReturn = myStoreList.verifyStoreLocation(CType(dgvCredit.CurrentRow.Cells("ItemNumber").Value, String), e.FormattedValue.ToString(), My.Settings.UserID, m_UserS).Copy()
            Catch ex As Exception
                Dim strMsg As String = Title + " , Error  - unable to verify location "
                ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
                Exit Sub
            End Try
            If dtReturn.Rows.Count = 0 Then
                dgvCredit.CurrentCell.ErrorText = "Item - location does not exist"
            Else
                ' A valid location also sets the Warehouse cell from the service result, so the
                ' warehouse always follows the location.
                dgvCredit.CurrentRow.Cells("Warehouse").Value = dtReturn.Rows(0)("Warehouse")
                dgvCredit.CurrentCell.ErrorText = "--"
                dgvCredit.CurrentCell.ErrorText = ""
            End If
        ElseIf dgvCredit.Columns(e.ColumnIndex).Name = "UnitValue" Then
            ' "0" leaves both the error text and SetOpeningValue unchanged.
            If e.FormattedValue.ToString() = "0" Then
                Exit Sub
            End If
            If Not SharedFunctions.verifyDecimal.valid(e.FormattedValue.ToString()) Then
                dgvCredit.CurrentCell.ErrorText = "Unit value must be in a ##.00 format"
                ' SetOpeningValue records whether the grid accepted a unit value: 0 after an
                ' invalid entry and 1 after a valid one.
                dgvCredit.CurrentRow.Cells("SetOpeningValue").Value = 0
            Else
                dgvCredit.CurrentCell.ErrorText = "--"
                dgvCredit.CurrentCell.ErrorText = ""
                dgvCredit.CurrentRow.Cells("SetOpeningValue").Value = 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handling DataError stops the grid from showing its default exception dialog. This marks the
    ''' failing cell and, outside painting, shows this message instead.
    ''' </summary>
    Private Sub dgvCredit_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvCredit.DataError
        ' The row or column index can be -1 for errors that are not tied to a single cell, so only
        ' a real cell gets marked.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then dgvCredit.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = "Input Error"
        If (e.Context And DataGridViewDataErrorContexts.Display) = 0 Then
            MessageBox.Show("Data entry error ", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub dgvCredit_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvCredit.EditingControlShowing
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' This applies only when the cell being edited is at column ordinal 3 and an editing
        ' control exists. Unless chkDoNotDisplayLocSel is checked, it opens a location picker for
        ' the selected row's item.
        If dgvCredit.CurrentCell.ColumnIndex = 3 And Not e.Control Is Nothing Then
            If Not chkDoNotDisplayLocSel.IsChecked Then
                If dgvCredit.SelectedRows.Count = 0 Then Exit Sub
                Dim newFrm As New inv_find_location_win_dlg
                newFrm.m_ItemNumber = CType(dgvCredit.SelectedRows(0).Cells("ItemNumber").Value, String)
                newFrm.UserS = m_UserS
                If newFrm.ShowDialog() = True Then
                    ' The picker's location and warehouse are written to the selected row, and
                    ' error text is cleared on both the current cell and the Warehouse cell.
                    dgvCredit.SelectedRows(0).Cells("Location").Value = newFrm.returnLoc
                    dgvCredit.SelectedRows(0).Cells("Warehouse").Value = newFrm.returnWarehouse
                    dgvCredit.CurrentCell.ErrorText = "--"
                    dgvCredit.CurrentCell.ErrorText = ""
                    dgvCredit.CurrentRow.Cells("Warehouse").ErrorText = "-"
                    dgvCredit.CurrentRow.Cells("Warehouse").ErrorText = ""
                Else
                    ' If the picker returns no result, the cell is marked and keeps its previous
                    ' value.
                    dgvCredit.CurrentCell.ErrorText = "No location selected"
                End If
            End If
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Opens the locations edit dialog for the selected row's item, with the item number filled
    ''' into both text boxes. Its result is not used, and nothing in the grid is refreshed
    ''' afterwards.
    ''' </summary>
    Private Sub btnViewLocationsImport_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dtCredits.Rows.Count = 0 Then Exit Sub
        If dgvCredit.SelectedRows.Count = 0 Then Exit Sub

        Dim newFrm As New inv_locations_edit_dlg
        newFrm.txtNewItem.Text = CType(dgvCredit.SelectedRows(0).Cells("ItemNumber").Value, String)
        newFrm.txtNewItemLoc.Text = CType(dgvCredit.SelectedRows(0).Cells("ItemNumber").Value, String)
        newFrm.UserS = m_UserS
        If newFrm.ShowDialog() = True Then Exit Sub
    End Sub

End Class
