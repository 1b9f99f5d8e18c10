' Drives an inventory item status page: a grid of items (DataGridView1) feeds a tab control, and
' the selected row decides which item each tab shows. A grid click, a grid sort or a tab change
' calls loadPage, which picks a per-tab loader by the tab's name. getNext replaces the grid with
' the block of index rows before or after the selected row, fetched from a remote index object.
' Printing and Excel export also branch on the selected tab. Printing sets dtPrint and two header
' strings, then standardPrint starts a print job whose PrintPage handler uses the lp and pc fields
' to carry its position from one page to the next.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Windows.Controls
Imports System.Drawing.Printing
Imports System.ComponentModel

Partial Public Class inv_item_status_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Index of the next dtPrint row to print. It is kept between PrintPage calls so each page
    ''' resumes where the previous one stopped, and standardPrint resets it to 0 before each job.
    ''' </summary>
    Private lp As Integer
    ''' <summary>
    ''' Page number shown in the print footer. It is incremented once per page and reset together
    ''' with lp.
    ''' </summary>
    Private pc As Integer
    ''' <summary>
    ''' Passed together with My.Settings.UserID to the remote loadItemIndex and loadDetails calls.
    ''' </summary>
    Private m_UserS As String
    ''' <summary>
    ''' While this is 0, both TabControl1_SelectionChanged and loadPage return at once, so no tab
    ''' data is loaded.
    ''' </summary>
    Private lf As Integer

    ''' <summary>
    ''' printheader is the first heading line and also the print job name. printheader2 is the
    ''' smaller second line naming the item. Both are set by stdprint before standardPrint runs.
    ''' </summary>
    Private printheader As String
    Private printheader2 As String


    ''' <summary>
    ''' Pages the index from the selected row. That row's item number and both descriptions, plus
    ''' the filter combo's index and direction, are sent to the remote loadItemIndex. A direction of
    ''' 1 puts the current cell on the first row of the new block; any other value puts it on the
    ''' last row.
    ''' </summary>
    Private Sub getNext(ByVal direction As Integer)
        Try
            Dim dtXItemIndex As DataTable

            Dim xObj As rem_gen.IitemIndex
            ' Activator.GetObject returns a remoting proxy for the object at locationURI. The
            ' remote call only happens later, at loadItemIndex.
            xObj = Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI)
            dtXItemIndex = New DataTable

            ' Without a selected row there is no item to page from, so the grid is left unchanged.
            If DataGridView1.SelectedRows.Count = 0 Then Exit Sub

            ' The returned table is copied, so the grid binds to a local DataTable rather than the
            ' one the call returned.
            dtXItemIndex = xObj.loadItemIndex(My.Settings.UserID, m_UserS, CType(DataGridView1.SelectedRows(0).Cells("ItemNumber").Value, String), CType(DataGridView1.SelectedRows(0).Cells("ItemDesc").Value, String), CType(DataGridView1.SelectedRows(0).Cells("SupplierDesc").Value, String), Me.cmbItemFilter.SelectedIndex, direction, 0, 0).Copy

            ' An empty result leaves the current grid rows and selection as they were, which is
            ' how paging past either end of the index shows up.
            If dtXItemIndex.Rows.Count > 0 Then
                ' These five columns are marked Hidden. The grid only shows the columns built in
                ' setdgvIndex_Style, because AutoGenerateColumns is False there.
                dtXItemIndex.Columns("ProcessID").ColumnMapping = MappingType.Hidden
                dtXItemIndex.Columns("Discontinued").ColumnMapping = MappingType.Hidden
                dtXItemIndex.Columns("NonStock").ColumnMapping = MappingType.Hidden
                dtXItemIndex.Columns("Row").ColumnMapping = MappingType.Hidden
                dtXItemIndex.Columns("Count").ColumnMapping = MappingType.Hidden


                DataGridView1.DataSource = dtXItemIndex

                If direction = 1 Then
                    DataGridView1.CurrentCell = DataGridView1.Rows(0).Cells("ItemNumber")
                Else
                    Dim cnt As Integer = DataGridView1.Rows.Count - 1
                    DataGridView1.CurrentCell = DataGridView1.Rows(cnt).Cells("ItemNumber")
                End If
            End If
        Catch ex As Exception
            ' Errors are reported through ErrorMsgWrite and not rethrown, so a failed page leaves
            ' the grid as it was.
            Dim strError As String = Title & " , Error  - Unable to load Index"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Category combo cells store ItemTypeID and display the matching ItemType text from table 0 of
    ''' dsAttributesCache. That table must already be filled when this runs.
    ''' </summary>
    Private Sub DataSourcecmbCategory(ByVal comboboxColumn As DataGridViewComboBoxColumn)
        With comboboxColumn
            .ValueMember = "ItemTypeID"
            .DisplayMember = "ItemType"
            .DataSource = dsAttributesCache.Tables(0)
        End With

    End Sub

    ''' <summary>
    ''' Material combo cells map ItemMaterialID to ItemMaterial text using table 2 of
    ''' dsAttributesCache.
    ''' </summary>
    Private Sub DataSourcecmbMaterial(ByVal comboboxColumn As DataGridViewComboBoxColumn)
        With comboboxColumn
            .ValueMember = "ItemMaterialID"
            .DisplayMember = "ItemMaterial"
            .DataSource = dsAttributesCache.Tables(2)
        End With
    End Sub

    ''' <summary>
    ''' Builds a fresh two-row lookup on each call, so a cell value of 0 displays "Build" and a
    ''' value of 1 displays "Buy".
    ''' </summary>
    Private Sub DataSourcecmbBB(ByVal comboboxColumn As DataGridViewComboBoxColumn)

        Dim dtBP As New DataTable
        dtBP.Columns.Add("BuildBuy", GetType(String))
        dtBP.Columns.Add("BuildBuyID", GetType(Int32))
        dtBP.Rows.Add("Build", 0)
        dtBP.Rows.Add("Buy", 1)
        dtBP.AcceptChanges()

        With comboboxColumn
            .ValueMember = "BuildBuyID"
            .DisplayMember = "BuildBuy"
            .DataSource = dtBP
        End With
    End Sub



    ''' <summary>
    ''' Defines every index grid column by hand and ties each one to its data column through
    ''' DataPropertyName. The combo columns bind to tables 0, 2 and 6 of dsAttributesCache, so the
    ''' cache must be loaded first; btnRefresh calls getItemValueRangesDB before this. Columns are
    ''' only added here, never removed, so btnRefresh clears them before calling this.
    ''' </summary>
    Private Sub setdgvIndex_Style()

        With DataGridView1
            .EditMode = DataGridViewEditMode.EditOnEnter
            .TopLeftHeaderCell.Value = "Index"
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
            ' With auto-generation off, any column in the bound table that has no matching column
            ' defined below is not shown.
            .AutoGenerateColumns = False

            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver

            Dim cmbCategoryColumn As New DataGridViewComboBoxColumn
            cmbCategoryColumn.DataPropertyName = "ItemTypeID"
            cmbCategoryColumn.HeaderText = "Category"
            cmbCategoryColumn.Name = "ItemTypeID"
            cmbCategoryColumn.ReadOnly = False

            ' With DisplayStyle Nothing the combo cell looks like plain text. Because EditMode is
            ' EditOnEnter, the drop-down editor appears as soon as the cell is entered.
            cmbCategoryColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing

            DataSourcecmbCategory(cmbCategoryColumn)
            DataGridView1.Columns.Add(cmbCategoryColumn)

            ' The grid column names "ItemNumber", "ItemDesc" and "SupplierDesc" are looked up by
            ' string in getNext, stdprint and the detail loaders, so renaming them breaks those
            ' lookups.
            .Columns.Add("ItemNumber", "ItemNumber")
            .Columns("ItemNumber").DataPropertyName = "ItemNumber"
            .Columns("ItemNumber").ReadOnly = True

            .Columns.Add("ItemDesc", "Description")
            .Columns("ItemDesc").DataPropertyName = "ItemDesc"
            .Columns("ItemDesc").ReadOnly = False
            .Columns("ItemDesc").FillWeight = 200

            .Columns.Add("SupplierDesc", "Description2")
            .Columns("SupplierDesc").ReadOnly = False
            .Columns("SupplierDesc").DataPropertyName = "SupplierDesc"

            Dim cmbMaterialColumn As New DataGridViewComboBoxColumn
            cmbMaterialColumn.DataPropertyName = "ItemMaterialID"
            cmbMaterialColumn.HeaderText = "Material"
            cmbMaterialColumn.Name = "ItemMaterialID"
            cmbMaterialColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing

            DataSourcecmbMaterial(cmbMaterialColumn)
            DataGridView1.Columns.Add(cmbMaterialColumn)

            ' Bill of Material cells map LevelsID to Levels text using table 6 of
            ' dsAttributesCache.
            Dim cmmBOM As New DataGridViewComboBoxColumn
            cmmBOM.HeaderText = "Bill of Material"
            cmmBOM.Name = "LevelsID"
            cmmBOM.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
            cmmBOM.ValueMember = "LevelsID"
            cmmBOM.DisplayMember = "Levels"
            cmmBOM.DataSource = dsAttributesCache.Tables(6)
            cmmBOM.DataPropertyName = "LevelsID"
            DataGridView1.Columns.Add(cmmBOM)


            Dim DgvCol As DataGridViewComboBoxColumn
            DgvCol = New DataGridViewComboBoxColumn()
            With DgvCol
                .DataPropertyName = "BuildBuyID"
                .HeaderText = "BuildBuy"
                .Name = "BuildBuyID"
                .DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
            End With
            DataSourcecmbBB(DgvCol)
            DataGridView1.Columns.Add(DgvCol)

            ' Row and Count are bound but never displayed.
            .Columns.Add("Row", "Row")
            .Columns("Row").DataPropertyName = "Row"
            .Columns("Row").Visible = False
            .Columns.Add("Count", "Count")
            .Columns("Count").DataPropertyName = "Count"
            .Columns("Count").Visible = False
        End With
    End Sub

    ''' <summary>
    ''' Reloads the current tab for whichever row is now selected.
    ''' </summary>
    Private Sub DataGrid1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DataGridView1.Click
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        Dim selectedTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(selectedTab.Name.ToString())
    End Sub

    ''' <summary>
    ''' Runs the same reload after a sort, because sorting can change which item sits in the
    ''' selected row.
    ''' </summary>
    Private Sub DataGrid1_Sorted(ByVal sender As Object, ByVal e As EventArgs) Handles DataGridView1.Sorted
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        Dim selectedTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(selectedTab.Name.ToString())
    End Sub

    ''' <summary>
    ''' Order matters here. The caches are emptied first so the tab loaders fetch again. The
    ''' selected item number is saved into cmbSearchIndex before the columns are dropped. The
    ''' attribute cache is rebuilt before setdgvIndex_Style binds combo columns to it. Finally
    ''' findItem searches again for the saved text.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        dsDetails.Clear()

        imageCache = ""
        logCache = ""
        orderCache = ""
        dsProdCache.Clear()
        dsAssy.Clear()
        If DataGridView1.SelectedRows.Count > 0 Then
            cmbSearchIndex.Text = CType(DataGridView1.SelectedRows(0).Cells("ItemNumber").Value, String)
        End If

        DataGridView1.Columns.Clear()
        dsAttributesCache.Clear()
        ' Tables.Clear removes the tables themselves, not just their rows, so the table positions
        ' 0, 2 and 6 used by the combo columns come only from the fresh getItemValueRangesDB load.
        dsAttributesCache.Tables.Clear()
        getItemValueRangesDB()

        setdgvIndex_Style()
        toolTips()

        findItem(cmbSearchIndex.Text)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Marking the routed event handled stops this SelectionChanged from reaching handlers further
    ''' up the element tree.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        If lf = 0 Then Exit Sub

        Dim selectedTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(selectedTab.Name.ToString())
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Calls indexBindings, then dispatches on the tab's Name. An unknown name loads nothing but
    ''' still shows the wait cursor.
    ''' </summary>
    Private Sub loadPage(ByVal tabname As String)
        If lf = 0 Then Exit Sub

        indexBindings()

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        If tabname = "TabPageInventory" Then
            loadDetailsCheckIfLoaded()
            toolTips()
        ElseIf tabname = "TabPageStockAnalysis" Then
            saCheckifLoaded()
        ElseIf tabname = "TabPageBuildPurch" Then
            bpCheckifLoaded()
        ElseIf tabname = "TabPageCreditDebit" Then
            loadLogCheckifloaded()
        ElseIf tabname = "TabPageRequirements" Then
            ViewOrdersCheckifLoaded()
        ElseIf tabname = "TabPageImage" Then
            imageCheckifLoaded()
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As EventArgs)

        stdprint()
    End Sub

    ''' <summary>
    ''' Chooses what to print for the selected tab. Inventory prints the store locations grid in
    ''' portrait. Stock analysis hands off to AssemblyStatus once dsAssy table 1 has rows.
    ''' Credit/debit uses PrintLog. Requirements prints the orders grid in landscape, with the
    ''' heading taken from the checked radio button. The build/purchase and image tabs print
    ''' nothing.
    ''' </summary>
    Private Sub stdprint()


        Dim selectedTab As TabItem = CType(TabControl1.SelectedItem, TabItem)

        If selectedTab.Name.ToString() = "TabPageInventory" Then
            ' The grid's DataSource is stored in dtPrint, which reserv_PrintPage reads as a
            ' DataTable.
            dtPrint = dgStoreLocations.DataSource
            printheader = "Item Warehouse Details"
            printheader2 = "Item: " + DataGridView1.SelectedRows(0).Cells("ItemNumber").Value + " " + DataGridView1.SelectedRows(0).Cells("ItemDesc").Value
            standardPrint(False)
        ElseIf selectedTab.Name.ToString() = "TabPageStockAnalysis" Then
            If dsAssy.Tables.Count = 0 Then Exit Sub
            If dsAssy.Tables(1).Rows.Count = 0 Then Exit Sub

            AssemblyStatus()

        ElseIf selectedTab.Name.ToString() = "TabPageBuildPurch" Then

        ElseIf selectedTab.Name.ToString() = "TabPageCreditDebit" Then
            PrintLog()
        ElseIf selectedTab.Name.ToString() = "TabPageRequirements" Then
            ' If no order data has been loaded yet, nothing is printed.
            If dsOrdersCache.Tables.Count = 0 Then Exit Sub
            dtPrint = dgvOnOrder.DataSource
            If RadioStockOrders.IsChecked Then
                printheader = "Back Orders for Stock"
                printheader2 = "Item: " + DataGridView1.SelectedRows(0).Cells("ItemNumber").Value + " " + DataGridView1.SelectedRows(0).Cells("ItemDesc").Value
                standardPrint(True)
            ElseIf RadioCustomerOrders.IsChecked Then
                printheader = "Back Orders for Customers"
                printheader2 = "Item: " + DataGridView1.SelectedRows(0).Cells("ItemNumber").Value + " " + DataGridView1.SelectedRows(0).Cells("ItemDesc").Value
                standardPrint(True)
            ElseIf RadioViewCompletedOrders.IsChecked Then
                printheader = "Completed Back Orders (Last 30 Days)"
                printheader2 = "Item: " + DataGridView1.SelectedRows(0).Cells("ItemNumber").Value + " " + DataGridView1.SelectedRows(0).Cells("ItemDesc").Value
                standardPrint(True)
            End If
        ElseIf selectedTab.Name.ToString() = "TabPageImage" Then

        End If

    End Sub

    ''' <summary>
    ''' Wires reserv_PrintPage to a new PrintDocument and shows the print dialog. Only on OK are the
    ''' row and page counters reset and the job started. Print then raises PrintPage again for as
    ''' long as the handler sets HasMorePages.
    ''' </summary>
    Private Sub standardPrint(ByVal landscape As Boolean)

        Dim DocToPrint As New Printing.PrintDocument
        DocToPrint.DefaultPageSettings.Landscape = landscape

        DocToPrint.DocumentName = printheader


        AddHandler DocToPrint.PrintPage, AddressOf reserv_PrintPage
        Dim PDialogBox As New System.Windows.Forms.PrintDialog
        PDialogBox.Document = DocToPrint

        Dim result As DialogResult = PDialogBox.ShowDialog()

        If result = Windows.Forms.DialogResult.OK Then
            ' Without this reset, the next job would start at the row where the previous job
            ' stopped, and its page numbers would continue from there.
            lp = 0       'fix pages printing
            pc = 0
            DocToPrint.Print()

        End If
    End Sub

    ''' <summary>
    ''' Draws one page. The account name comes first, then printheader, printheader2 and a rule,
    ''' then one header per non-Hidden column, then data rows from lp onward, each two small-font
    ''' lines apart. Column width is the margin width divided by the number of visible columns; for
    ''' example a 650-unit margin with 5 visible columns gives each column 130 units.
    ''' </summary>
    Private Sub reserv_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Try
            ' With no rows nothing is drawn and HasMorePages stays False, so the job ends after
            ' this page.
            If dtPrint.Rows.Count = 0 Then Exit Sub

            Dim myfont As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim colfont As New Font("Arial", 10)
            Dim smallfont As New Font("Arial", 7)
            Dim leftposition As Single = e.MarginBounds.Left()
            Dim topposition As Single = e.MarginBounds.Top()
            Dim fontHeight As Single = smallfont.GetHeight(e.Graphics)
            Dim colfontHeight As Single = colfont.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, myfont, System.Drawing.Brushes.Black, leftposition, topposition)

            topposition = topposition + colfontHeight
            topposition = topposition + colfontHeight

            e.Graphics.DrawString(printheader, colfont, System.Drawing.Brushes.Black, leftposition, topposition)

            topposition = topposition + colfontHeight

            topposition = topposition + fontHeight
            e.Graphics.DrawString(printheader2, smallfont, System.Drawing.Brushes.Black, leftposition, topposition)
            topposition = topposition + colfontHeight

            Dim startpoint As Point = New Point(e.MarginBounds.Left(), CInt(topposition))
            Dim endpoint As Point = New Point(e.MarginBounds.Right(), CInt(topposition))
            e.Graphics.DrawLine(Pens.Black, startpoint, endpoint)

            topposition = topposition + fontHeight

            Dim leftwidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left

            Dim blank As Integer = 0
            Dim counter As Integer

            ' Counts only the columns that are not Hidden. That count sets the column width, and
            ' the same rule is applied again to the header and data loops below.
            For counter = 0 To dtPrint.Columns.Count - 1        'count the number of columns set to visible            
                If dtPrint.Columns(counter).ColumnMapping <> MappingType.Hidden Then
                    blank = blank + 1
                End If
            Next

            leftwidth = CInt(leftwidth / blank)

            For counter = 0 To dtPrint.Columns.Count - 1
                If dtPrint.Columns(counter).ColumnMapping <> MappingType.Hidden Then
                    e.Graphics.DrawString(dtPrint.Columns(counter).ColumnName.ToString, smallfont, System.Drawing.Brushes.Black, leftposition, topposition)
                    leftposition = leftposition + leftwidth
                End If
            Next

            topposition = topposition + colfontHeight

            leftposition = e.MarginBounds.Left

            ' Rows that fit between the headers and 25 units above the bottom margin. Each row
            ' takes two small-font heights. For example, bottom 1050, top 250 and fontHeight 10
            ' give (1050 - 25 - 250) / 20 = 38.75, which CInt rounds to 39.
            Dim noLines As Single = CInt((e.MarginBounds.Bottom - 25 - topposition) / (fontHeight + fontHeight))
            Dim position As Integer

            Dim cellFormat As New StringFormat()

            position = 0
            Do While position < noLines

                ' Stops as soon as every row has been printed, even if the page still has room.
                If lp = dtPrint.Rows.Count Then Exit Do

                For counter = 0 To dtPrint.Columns.Count - 1
                    If dtPrint.Columns(counter).ColumnMapping <> MappingType.Hidden Then
                        Dim rect As New RectangleF(leftposition, topposition, leftwidth, fontHeight)
                        ' Every table column except the last one is trimmed with an ellipsis. The
                        ' last column is left untrimmed. The check uses the table column index,
                        ' not the count of visible columns.
                        If counter < dtPrint.Columns.Count - 1 Then
                            cellFormat.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            cellFormat.Trimming = StringTrimming.None
                        End If
                        ' The cell rectangle is one small-font line high, so longer text is cut
                        ' off at that height.
                        e.Graphics.DrawString(dtPrint.Rows(lp)(counter).ToString, smallfont, System.Drawing.Brushes.Black, rect, cellFormat)
                        leftposition = leftposition + leftwidth
                    End If
                Next
                topposition = topposition + fontHeight
                topposition = topposition + fontHeight
                leftposition = e.MarginBounds.Left

                position = position + 1
                lp = lp + 1
            Loop

            ' Requests another page while rows remain. lp carries the position to the next call.
            If lp < dtPrint.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' The footer rule sits 15 units above the bottom margin. The page number and the print
            ' date/user line are drawn at the bottom margin itself.
            Dim startpoint1 As Point = New Point(e.MarginBounds.Left(), e.MarginBounds.Bottom() - 15)
            Dim endpoint1 As Point = New Point(e.MarginBounds.Right(), e.MarginBounds.Bottom() - 15)
            e.Graphics.DrawLine(Pens.Black, startpoint1, endpoint1)

            pc = pc + 1

            e.Graphics.DrawString("Page: " + pc.ToString, smallfont, System.Drawing.Brushes.Black, CSng(e.MarginBounds.Right - 50), CSng(e.MarginBounds.Bottom))
            e.Graphics.DrawString(" Date Printed: " + CStr(Now()) + "  Printed by: " + My.Settings.UserName, smallfont, System.Drawing.Brushes.Black, CSng(e.MarginBounds.Left), CSng(e.MarginBounds.Bottom))
            myfont.Dispose()
            colfont.Dispose()
            smallfont.Dispose()
            cellFormat.Dispose()

        Catch ex As Exception
            Dim strError As String
            strError = Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        stdexcel()
    End Sub

    ''' <summary>
    ''' Exports the same data the print path uses for each tab by passing it to
    ''' ExcelPrintData.CopyToExcel, except that stock analysis exports dsAssy table 1 directly. The
    ''' build/purchase and image tabs export nothing.
    ''' </summary>
    Private Sub stdexcel()
        Dim selectedTab As TabItem = CType(TabControl1.SelectedItem, TabItem)

        If selectedTab.Name.ToString() = "TabPageInventory" Then
            Dim classPrint As New pmsPrintFunctions.ExcelPrintData
            classPrint.CopyToExcel(dgStoreLocations.DataSource, "")
        ElseIf selectedTab.Name.ToString() = "TabPageStockAnalysis" Then
            If dsAssy.Tables.Count = 0 Then Exit Sub
            If dsAssy.Tables(1).Rows.Count = 0 Then Exit Sub
            Dim classPrint As New pmsPrintFunctions.ExcelPrintData
            classPrint.CopyToExcel(dsAssy.Tables(1), "")
        ElseIf selectedTab.Name.ToString() = "TabPageBuildPurch" Then

        ElseIf selectedTab.Name.ToString() = "TabPageCreditDebit" Then
            Dim classPrint As New pmsPrintFunctions.ExcelPrintData
            classPrint.CopyToExcel(dgvItemLog.DataSource, "")
        ElseIf selectedTab.Name.ToString() = "TabPageRequirements" Then
            Dim classPrint As New pmsPrintFunctions.ExcelPrintData
            classPrint.CopyToExcel(dgvOnOrder.DataSource, "")
        ElseIf selectedTab.Name.ToString() = "TabPageImage" Then

        End If

    End Sub

    ''' <summary>
    ''' Avoids a remote call when dsDetails already holds the selected item. That requires more than
    ''' one table, a row in table 0, and a matching ItemNumber. Returning to the inventory tab with
    ''' the same row selected therefore only refills the text boxes.
    ''' </summary>
    Private Sub loadDetailsCheckIfLoaded()
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub

        Dim ItemInventoryID As Integer = DataGridView1.SelectedRows(0).Index

        If dsDetails.Tables.Count > 1 AndAlso dsDetails.Tables(0).Rows.Count > 0 AndAlso DataGridView1.SelectedRows(0).Cells("ItemNumber").Value = dsDetails.Tables(0).Rows(0).Item("ItemNumber") Then
            readItemDetails()
        Else
            loadDetails()
            readItemDetails()
        End If

    End Sub

    ''' <summary>
    ''' Fills the detail fields from row 0 of dsDetails table 0. A reorder level or quantity of zero
    ''' is shown blank. Weight is blank when null or zero, otherwise formatted with "####.00", so
    ''' 12.5 shows as "12.50" and 0.5 as ".50".
    ''' </summary>
    Private Sub readItemDetails()
        Try
            If dsDetails.Tables.Count = 0 Then Exit Sub
            If dsDetails.Tables(0).Rows.Count = 0 Then Exit Sub
            txtReOrderLevel.Text = CStr(dsDetails.Tables(0).Rows(0).Item("ReOrderLevel"))
            ' The text just written is read back as a number so that zero can be shown as an empty
            ' box.
            If CDbl(txtReOrderLevel.Text) = 0 Then
                txtReOrderLevel.Text = ""
            End If
            txtReOrderQty.Text = CStr(dsDetails.Tables(0).Rows(0).Item("ReOrderQty"))
            If CDbl(txtReOrderQty.Text) = 0 Then
                txtReOrderQty.Text = ""
            End If
            txtBaseUnitDesc.Text = CStr(dsDetails.Tables(0).Rows(0).Item("UnitDesc"))
            If IsDBNull(dsDetails.Tables(0).Rows(0).Item("Weight")) Then
                txtWeight.Text = ""

            ElseIf dsDetails.Tables(0).Rows(0).Item("Weight") = 0 Then
                txtWeight.Text = ""
            Else
                txtWeight.Text = Format(dsDetails.Tables(0).Rows(0).Item("Weight"), "####.00")
            End If
            txtBaseUnit.Text = CStr(dsDetails.Tables(0).Rows(0).Item("Unit"))

            ' The NonStock value from the details row sets the service item checkbox.
            chkServiceItem.IsChecked = dsDetails.Tables(0).Rows(0).Item("NonStock")

        Catch ex As Exception
            Dim strError As String
            strError = Title & " , Error  - unable to read status details  " & ex.Message
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Clears dsDetails first, so a failed fetch leaves it with no rows. readItemDetails then shows
    ''' nothing, and loadDetailsCheckIfLoaded fetches again on the next visit.
    ''' </summary>
    Private Sub loadDetails()
        dsDetails.Clear()

        Try
            If DataGridView1.SelectedRows.Count = 0 Then Exit Sub

            Dim ItemInventoryID As Integer = DataGridView1.SelectedRows(0).Index

            Dim xObj As rem_gen.IInventoryForm
            xObj = Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI)

            ' The item number comes from the selected grid row, and the returned DataSet is copied
            ' into dsDetails.
            dsDetails = xObj.loadDetails(DataGridView1.SelectedRows(0).Cells("ItemNumber").Value, 0, My.Settings.UserID, m_UserS).Copy

        Catch ex As Exception
            Dim strError As String
            strError = Title & " , Error  - unable to read Status Details  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            ' On failure, loadLocations is skipped and the error has already been reported.
            Exit Sub
        End Try

        ' Locations are loaded only when the remote call returned at least one table.
        If dsDetails.Tables.Count = 0 Then Exit Sub

        loadLocations()

    End Sub


End Class
