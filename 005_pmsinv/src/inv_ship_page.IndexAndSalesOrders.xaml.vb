Imports System.IO
Imports System.Windows.Input
Imports Microsoft.Win32
Imports pmsPrintFunctions
Imports SharedFunctions
Imports rem_gen

Partial Public Class inv_ship_page   ' page start, customer index, sales order selection
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' The current page of customer accounts from the server. Row i matches item i of
    ''' cmbAccountIDs, and both are rebuilt together.
    ''' </summary>
    Dim dtIndex As New DataTable

    ''' <summary>
    ''' Write-only: the value goes to m_UserS, which is passed with My.Settings.UserID on every
    ''' server call in this page and handed on to the dialogs it opens.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

#Region "initialise"

    ''' <summary>
    ''' Settings and saved pick lists are restored while lf is 0, so the selection changes they
    ''' cause load nothing; the last search is then run once.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        locationURI = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
        ' lf at 0 makes the SelectionChanged handlers for cmbSearchIndex, cmbAccountIDs and
        ' cmbNumericShippingView return at once while the controls are being filled here.
        lf = 0
        loadSearchHistory()
        Try
            ' The key is opened read-only. When it is absent, the check boxes and the view keep
            ' their designer values. Any read or conversion error is swallowed so that the page
            ' still loads.
            Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
            If regKey IsNot Nothing Then
                Dim filterValue As Object = regKey.GetValue("filter", 0)
                Dim allwoValue As Object = regKey.GetValue("allwo", 0)
                Dim allcustValue As Object = regKey.GetValue("allcust", 0)
                ' Index 1 is the second entry of the shipping window list, which is 7 days under
                ' the 2, 7, 30, 365 order described for loadShippingSalesOrders.
                Dim viewValue As Object = regKey.GetValue("view", 1)
                regKey.Close()
                ' Any non-zero stored value ticks the box; 0 or the missing-value default leaves
                ' it clear.
                chkSearchBy.IsChecked = (CInt(filterValue) <> 0)
                chkBoxShowAllWorkOrders.IsChecked = (CInt(allwoValue) <> 0)
                chkAllCustomers.IsChecked = (CInt(allcustValue) <> 0)
                ' Because lf is still 0 here, cmbNumericShippingView_SelectionChanged exits and no
                ' sales orders are loaded yet.
                cmbNumericShippingView.SelectedIndex = CInt(viewValue)
            End If
        Catch ex As Exception
        End Try

        ' This must run before the grid is bound, because loadPickLists replaces dtShip with a new
        ' empty clone of dtLinesPB.
        loadPickLists()
        dgvPickList_Style()
        dgvPickList.DataSource = dtShip
        ' Both sales grids share one read-only, single-row style; shipMethodColumn later reopens
        ' one column of dgvShipCustomers for editing.
        setdgvSalesOrders_Style(dgvShipCustomers)
        setdgvSalesOrders_Style(dgvSalesItems)
        Try
            ' The copy keeps a local DataSet. If the call fails, dsoeAttributesCache is left as it
            ' was, and shipMethodColumn then skips the ship method column when the cache is
            ' Nothing or has fewer than two tables.
            Dim adm As Iadministration = CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            dsoeAttributesCache = adm.oeAttributesload(My.Settings.UserID, m_UserS).Copy()
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to load ship methods "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try

        ' The most recent saved search, item 0, is repeated. With no history "0" is searched,
        ' which passes the whole-number check in account ID mode.
        Dim val As String = "0"
        If cmbSearchIndex.Items.Count > 0 Then
            val = cmbSearchIndex.Items(0).ToString
        End If
        ' From here on the selection handlers are live; findIndex switches lf off and on again
        ' around its own control updates.
        lf = 1
        findIndex(val)
    End Sub

    ''' <summary>
    ''' The saved search list, written by saveIndexes. On first use the file does not exist.
    ''' </summary>
    Private Sub loadSearchHistory()
        ' On first use the missing file raises an exception, which is reported through
        ' ErrorMsgWrite with False, whereas the other handlers in this page pass True.
        Try
            ' The file name is the page's Name plus "index99.txt" in the application folder. The
            ' True argument lets the reader detect the encoding from a byte order mark. Each line
            ' becomes one history entry, in file order.
            Dim sr As New StreamReader(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", True)
            While sr.Peek <> -1
                cmbSearchIndex.Items.Add(sr.ReadLine)
            End While
            sr.Close()
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads back the pick lists saveAsXML wrote at the last unload; without the files the two
    ''' tables start empty. dtShip takes the columns of dtLinesPB.
    ''' </summary>
    Private Sub loadPickLists()
        Try
            Dim dsLines As New DataSet
            ' ReadSchema takes the column types from the files themselves. Both reads must
            ' succeed; if either fails, the catch rebuilds both tables empty, so one file without
            ' the other gives no pick lists at all.
            dsLines.ReadXml(My.Application.Info.DirectoryPath + "\sh_lines.xml", XmlReadMode.ReadSchema)
            Dim dsRef As New DataSet
            dsRef.ReadXml(My.Application.Info.DirectoryPath + "\sh_ref_index.xml", XmlReadMode.ReadSchema)
            dtLinesPB = dsLines.Tables(0).Copy
            dtPickListCustomers = dsRef.Tables(0).Copy
        Catch ex As Exception
            pickListSchema()
        End Try
        ' Clone copies the columns only, so dtShip always starts with dtLinesPB's layout and no
        ' rows.
        dtShip = dtLinesPB.Clone
        resetHiddenColumns()
        cmbStockPickCustomers.Items.Clear()
        ' Item i of cmbStockPickCustomers is the Customer text of row i of dtPickListCustomers;
        ' addToPickList appends to both together to keep that pairing.
        For i As Integer = 0 To dtPickListCustomers.Rows.Count - 1
            cmbStockPickCustomers.Items.Add(dtPickListCustomers.Rows(i).Item("Customer"))
        Next
        ' When called from Page_Loaded, lf is still 0 at this point.
        If cmbStockPickCustomers.Items.Count > 0 Then cmbStockPickCustomers.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Builds the empty layouts used when no saved XML can be read. addToPickList copies order line
    ''' values into dtLinesPB by matching column names, so these names must match those returned by
    ''' OrderLines.
    ''' </summary>
    Private Sub pickListSchema()
        dtLinesPB = New DataTable("PickLines")
        ' IndexKey is numbered by the table itself, starting from the DataColumn defaults;
        ' addToPickList never copies into it.
        dtLinesPB.Columns.Add("IndexKey", GetType(System.Int32)).AutoIncrement = True
        dtLinesPB.Columns.Add("IndexKeyCopy", GetType(System.Int32))
        dtLinesPB.Columns.Add("WorkOrderID", GetType(System.String))
        dtLinesPB.Columns.Add("ItemNumber", GetType(System.String))
        dtLinesPB.Columns.Add("ItemDescription", GetType(System.String))
        dtLinesPB.Columns.Add("OrderQty", GetType(System.Int32))
        dtLinesPB.Columns.Add("StockQty", GetType(System.Int32))
        dtLinesPB.Columns.Add("UnitQty", GetType(System.Decimal))
        dtLinesPB.Columns.Add("UnitDescription", GetType(System.String)).DefaultValue = ""
        dtLinesPB.Columns.Add("Warehouse", GetType(System.String)).DefaultValue = ""
        dtLinesPB.Columns.Add("Location", GetType(System.String)).DefaultValue = ""
        dtLinesPB.Columns.Add("CustRef", GetType(System.String)).DefaultValue = ""
        dtLinesPB.Columns.Add("ContractNo", GetType(System.String)).DefaultValue = ""
        dtLinesPB.Columns.Add("AccountID", GetType(System.Int32))
        dtLinesPB.Columns.Add("AddressID", GetType(System.Int32))
        dtLinesPB.Columns.Add("UnitPrice", GetType(System.Decimal))
        dtLinesPB.Columns.Add("ItemDiscount", GetType(System.Decimal))
        ' New pick lines start unpicked; addToPickList also sets "No" explicitly.
        dtLinesPB.Columns.Add("Picked", GetType(System.String)).DefaultValue = "No"
        dtLinesPB.Columns.Add("SalesOrderRef", GetType(System.String))

        ' One row per pick note. A note is keyed by AccountID plus AddressID, and Customer holds
        ' the display text "AccountName  PickNote" that fills cmbStockPickCustomers.
        dtPickListCustomers = New DataTable("PickNotes")
        dtPickListCustomers.Columns.Add("Customer", GetType(System.String))
        dtPickListCustomers.Columns.Add("PickNote", GetType(System.String))
        dtPickListCustomers.Columns.Add("AccountID", GetType(System.Int32))
        dtPickListCustomers.Columns.Add("AddressID", GetType(System.Int32))
        dtPickListCustomers.Columns.Add("ShipMethodID", GetType(System.Int32))
        dtPickListCustomers.Columns.Add("AccountName", GetType(System.String))
    End Sub

    ''' <summary>
    ''' Row selection with MultiSelect off means SelectedRows holds at most one row, which every
    ''' handler below reads as SelectedRows(0).
    ''' </summary>
    Private Sub setdgvSalesOrders_Style(ByVal dgv As DataGridView)
        With dgv
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .ReadOnly = True
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .BackgroundColor = SystemColors.Window
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver
        End With
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' The manual opens in the navigation host of this page. A missing or malformed manualURL
    ''' setting throws and is reported instead of navigating.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim navi As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            navi.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Returns to the previous page, or to HomePage.xaml when there is no back history.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Going back leaves this page in the journal's history; HomePage.xaml is only used
            ' when there is nothing to go back to.
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim navi As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                navi.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Print and Excel act on the grid of the tab shown: sales order items, pick list, or the
    ''' day's shipments.
    ''' </summary>
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Checked first so that no tab's print routine runs without a printer.
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", , Me.Title)
            Exit Sub
        End If
        ' The choice goes by the TabItem's Name; any other tab prints nothing.
        Dim ti As System.Windows.Controls.TabItem = TabControl1.SelectedItem
        If ti.Name.ToString = "TabPageShippingLoad" Then
            printSalesItems()
        ElseIf ti.Name.ToString = "TabPageStockPick" Then
            PickNotePrint()
        ElseIf ti.Name.ToString = "TabPageShipped" Then
            PrintShipping()
        End If
    End Sub
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ti As System.Windows.Controls.TabItem = TabControl1.SelectedItem
        Dim excel As New ExcelPrintData
        If ti.Name.ToString = "TabPageShippingLoad" Then
            ' dtLines stays Nothing until loadLines has run once, so there is nothing to export
            ' yet.
            If dtLines Is Nothing Then Exit Sub
            excel.CopyToExcel(dtLines, "Sales Order Items")
        ElseIf ti.Name.ToString = "TabPageStockPick" Then
            ' dtShip always exists after loadPickLists, so the pick list needs no Nothing check.
            excel.CopyToExcel(dtShip, "Pick List")
        ElseIf ti.Name.ToString = "TabPageShipped" Then
            If dgvDailySales.DataSource Is Nothing Then Exit Sub
            excel.CopyToExcel(CType(dgvDailySales.DataSource, DataTable), "Shipped")
        End If
    End Sub

#End Region

#Region "customer index"

    ''' <summary>
    ''' Returns False when no account is selected or the row cannot be read. The label shows the Row
    ''' and Count values the server supplied with that account, not its position in the combo. For
    ''' example, a row carrying Row 41 and Count 300 reads "Row 41 of 300".
    ''' </summary>
    Private Function indexBinding() As Boolean
        lblRowCount.Text = "Row 0 of 0"
        Dim i As Integer = cmbAccountIDs.SelectedIndex
        If i < 0 Then Return False
        Try
            lblRowCount.Text = "Row " & dtIndex.Rows(i)("Row").ToString & " of " & dtIndex.Rows(i)("Count").ToString
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to read account index  "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' With chkSearchBy ticked the search text is sent with mode 1 and matched against names, as
    ''' loadNext then pages by AccountName. Unticked, mode 0 searches by account ID and the text
    ''' must be a whole number.
    ''' </summary>
    Private Sub findIndex(ByVal FindString As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim mg As IadminCustomer = CType(Activator.GetObject(GetType(IadminCustomer), locationURI), IadminCustomer)
            Dim dtOE As New DataTable
            If chkSearchBy.IsChecked = True Then
                dtOE = mg.indexFind(1, FindString, 1, My.Settings.UserID, m_UserS).Copy
            Else
                Dim idValue As Long
                ' Long.TryParse rejects text such as "12  -  Smith", so in ID mode only a bare
                ' number goes to the server.
                If Not Long.TryParse(FindString, idValue) Then
                    MessageBox.Show("Value must be a whole number", "Index Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                dtOE = mg.indexFind(0, FindString, 1, My.Settings.UserID, m_UserS).Copy
            End If

            ' On a hit, the page of accounts is rebuilt with its first row selected and the search
            ' is added to the history; on no hit, both are left as they were.
            If dtOE.Rows.Count > 0 Then
                fillIndex(dtOE, 0)
                ' History edits run with lf at 0 so that removing and inserting items does not
                ' fire cmbSearchIndex_SelectionChanged and start another search.
                lf = 0
                ' This keeps each search once and puts it on top. For example, history B, A and a
                ' new search for A gives A, B.
                If cmbSearchIndex.Items.Contains(FindString) Then cmbSearchIndex.Items.Remove(FindString)
                cmbSearchIndex.Items.Insert(0, FindString)
                cmbSearchIndex.Text = ""
                lf = 1
                ' fillIndex's own selection change was ignored while lf was 0, so the label and
                ' the current tab are refreshed explicitly here.
                indexBinding()
                Dim ti As System.Windows.Controls.TabItem = TabControl1.SelectedItem
                loadpage(ti.Name.ToString)
            Else
                MessageBox.Show("Account not found.", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to find value "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds dtIndex and cmbAccountIDs from one page of accounts, with lf at 0 so the combo's
    ''' handler does not run, and selects row sel.
    ''' </summary>
    Private Sub fillIndex(ByVal dtOE As DataTable, ByVal sel As Integer)
        ' lf is set to 1 on leaving, so a caller that had it at 0 finds it switched back on.
        lf = 0
        ' dtIndex is replaced in full, keeping row i matched to combo item i.
        dtIndex = dtOE.Copy
        cmbAccountIDs.Items.Clear()
        For I As Integer = 0 To dtIndex.Rows.Count - 1
            ' Each item reads "AccountID  -  AccountName", for example "1045  -  Smith Ltd".
            cmbAccountIDs.Items.Add(dtIndex.Rows(I)("AccountID").ToString & "  -  " + dtIndex.Rows(I)("AccountName"))
        Next
        cmbAccountIDs.SelectedIndex = sel
        lf = 1
    End Sub

    ''' <summary>
    ''' dir 1 asks for the page after the selected account and 0 for the page before. The key sent
    ''' is the account's name or its ID, following the same chkSearchBy mode as findIndex.
    ''' </summary>
    Private Sub loadNext(ByVal dir As Integer)
        Try
            Dim mg As IadminCustomer = CType(Activator.GetObject(GetType(IadminCustomer), locationURI), IadminCustomer)
            Dim I As Integer = cmbAccountIDs.SelectedIndex
            If I < 0 Then Exit Sub
            Dim dtOE As DataTable
            If chkSearchBy.IsChecked = True Then
                dtOE = mg.indexNext(dtIndex.Rows(I).Item("AccountName"), dir, 1, My.Settings.UserID, m_UserS).Copy
            Else
                dtOE = mg.indexNext(dtIndex.Rows(I).Item("AccountID"), dir, 0, My.Settings.UserID, m_UserS).Copy
            End If
            ' Forward selects the first row of the new page, back the last; with no rows the
            ' current page is kept.
            If dtOE.Rows.Count > 0 Then
                ' Forward selects row 0 of the new page. Back selects the last row, so a 10-row
                ' page selects index 9 and the user keeps moving backwards without a jump.
                fillIndex(dtOE, If(dir = 1, 0, dtOE.Rows.Count - 1))
                indexBinding()
                Dim ti As System.Windows.Controls.TabItem = TabControl1.SelectedItem
                loadpage(ti.Name.ToString)
            End If
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to load index "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub

    Private Sub cmbSearchIndex_Keydown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        ' Enter runs the typed search; marking the event handled stops the combo from also
        ' processing the key.
        If e.Key = Key.Enter Then
            findIndex(cmbSearchIndex.Text)
            e.Handled = True
        End If
    End Sub
    Private Sub cmbSearchIndex_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        ' Picking an entry from the history repeats that search. The lf guard stops this when
        ' findIndex itself rearranges the list.
        If lf = 0 Then Exit Sub
        If e.AddedItems.Count > 0 Then
            findIndex(e.AddedItems(0).ToString)
        End If
        e.Handled = True
    End Sub
    Private Sub btnIndexFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        findIndex(cmbSearchIndex.Text)
    End Sub
    Private Sub cmbAccountIDs_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        ' A new account choice updates the row label and reloads whatever the current tab shows
        ' for that account.
        If lf = 0 Then Exit Sub
        indexBinding()
        Dim ti As System.Windows.Controls.TabItem = TabControl1.SelectedItem
        loadpage(ti.Name.ToString)
        e.Handled = True
    End Sub
    Private Sub cmbAccountIDs_Keydown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Enter Then
            findIndex(cmbAccountIDs.Text)
            e.Handled = True
        End If
    End Sub
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        findIndex(cmbAccountIDs.Text)
    End Sub
    Private Sub btnIndexPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Inside the page, changing SelectedIndex fires cmbAccountIDs_SelectionChanged, which
        ' loads the tab. At row 0 the previous page is fetched instead, and with no selection (-1)
        ' nothing happens.
        If cmbAccountIDs.SelectedIndex > 0 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex - 1
        ElseIf cmbAccountIDs.SelectedIndex = 0 Then
            loadNext(0)
        End If
    End Sub
    Private Sub btnIndexNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' With an empty combo, SelectedIndex -1 equals Count - 1 = -1, so loadNext(1) is called
        ' and returns at once because there is no selected row.
        If cmbAccountIDs.SelectedIndex < cmbAccountIDs.Items.Count - 1 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex + 1
        ElseIf cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1 Then
            loadNext(1)
        End If
    End Sub
    ''' <summary>
    ''' All customers lists every customer's sales orders and shipments; unticked, only the
    ''' selected account's.
    ''' </summary>
    Private Sub chkAllCustomers_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Ticking or clearing the box reloads the current tab, so the filter applies straight
        ' away.
        Dim ti As System.Windows.Controls.TabItem = TabControl1.SelectedItem
        loadpage(ti.Name.ToString)
    End Sub
    Private Sub btnModifyAddresses_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Nothing happens until an account is selected; the dialog gets that account's ID and name
        ' from dtIndex.
        Dim indx As Integer = cmbAccountIDs.SelectedIndex
        If indx < 0 Then Exit Sub
        Dim frmAdrDetails As New frmAdrDetailsDLG
        frmAdrDetails.UserID = My.Settings.UserID
        frmAdrDetails.UserS = m_UserS
        frmAdrDetails.AccountID = dtIndex.Rows(indx).Item("AccountID")
        frmAdrDetails.AccountName = dtIndex.Rows(indx).Item("AccountName")
        frmAdrDetails.EntityType = 3
        frmAdrDetails.ShowDialog()
        ' The dialog is shown modally, so it is disposed only after the user closes it.
        frmAdrDetails.Dispose()
    End Sub

#End Region

#Region "sales orders"

    ''' <summary>
    ''' Sales orders due within the chosen window (cmbNumericShippingView: 2, 7, 30 or 365 days),
    ''' for the selected account or, with All customers, for every account (AccountID 0).
    ''' </summary>
    Private Sub loadShippingSalesOrders()
        Try
            Dim AccountID As Integer = 0
            ' AccountID stays 0, meaning every account, when All customers is ticked. Otherwise an
            ' account must be selected, or the grid keeps its previous contents.
            If chkAllCustomers.IsChecked <> True Then
                If cmbAccountIDs.SelectedIndex < 0 Then Exit Sub
                AccountID = CInt(dtIndex.Rows(cmbAccountIDs.SelectedIndex)("AccountID"))
            End If
            Dim objShip As Ishipping = CType(Activator.GetObject(GetType(Ishipping), locationURI), Ishipping)
            ' The combo's SelectedIndex goes to the server as is, so the order of the list items
            ' must match the server's window codes.
            dtSalesOrders = objShip.SalesOrders(AccountID, cmbNumericShippingView.SelectedIndex, My.Settings.UserID, m_UserS).Copy
            dgvShipCustomers.DataSource = dtSalesOrders
            ' The ID columns are hidden rather than removed; ShipMethodID is still edited through
            ' the ship method column's DataPropertyName.
            For Each hideCol As String In New String() {"AccountID", "AddressID", "ShipMethodID"}
                If dgvShipCustomers.Columns.Contains(hideCol) Then dgvShipCustomers.Columns(hideCol).Visible = False
            Next
            shipMethodColumn()
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to load sales orders "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' The ship method of each sales order is chosen in the grid from the ship methods of
    ''' dsoeAttributesCache; btnModifyShipMethod saves it.
    ''' </summary>
    Private Sub shipMethodColumn()
        ' The grid is made editable but every column is locked, leaving only ShipMethod open. A
        ' choice there changes ShipMethodID in dtSalesOrders; it reaches the server only through
        ' btnModifyShipMethod_Click.
        dgvShipCustomers.ReadOnly = False
        For Each dc As DataGridViewColumn In dgvShipCustomers.Columns
            dc.ReadOnly = True
        Next
        ' The ship methods are table 1 of the cache; without it the grid stays fully read-only.
        If dsoeAttributesCache Is Nothing OrElse dsoeAttributesCache.Tables.Count < 2 Then Exit Sub
        ' The added column survives later rebinds, and this check stops a second copy from being
        ' added on each reload.
        If Not dgvShipCustomers.Columns.Contains("ShipMethod") Then
            Dim shipCol As New DataGridViewComboBoxColumn()
            shipCol.Name = "ShipMethod"
            shipCol.HeaderText = "Ship Method"
            shipCol.DataPropertyName = "ShipMethodID"
            shipCol.DataSource = dsoeAttributesCache.Tables(1)
            shipCol.DisplayMember = "ShipMethod"
            shipCol.ValueMember = "ShipMethodID"
            dgvShipCustomers.Columns.Add(shipCol)
        End If
        dgvShipCustomers.Columns("ShipMethod").ReadOnly = False
    End Sub

    ''' <summary>
    ''' The lines of the selected sales order or, with Show all work orders ticked, every line of
    ''' the account that has stock allocated. OrderLines takes the account in its second argument,
    ''' 0 for all accounts, as its other callers pass it.
    ''' </summary>
    Private Sub loadLines()
        Try
            Dim AccountID As Integer = 0
            ' With no account selected, 0 is sent even when All customers is clear.
            If chkAllCustomers.IsChecked <> True And cmbAccountIDs.SelectedIndex >= 0 Then
                AccountID = CInt(dtIndex.Rows(cmbAccountIDs.SelectedIndex)("AccountID"))
            End If
            Dim SalesOrderRef As String = ""
            If chkBoxShowAllWorkOrders.IsChecked <> True Then
                ' With no sales order selected, the lines are emptied rather than left showing
                ' another order's lines.
                If dgvShipCustomers.SelectedRows.Count = 0 Then
                    If dtLines IsNot Nothing Then dtLines.Clear()
                    Exit Sub
                End If
                ' With Show all work orders ticked, SalesOrderRef stays empty and only the account
                ' value narrows the lines.
                SalesOrderRef = CStr(dgvShipCustomers.SelectedRows(0).Cells("SalesOrderRef").Value)
            End If
            Dim objShip As Ishipping = CType(Activator.GetObject(GetType(Ishipping), locationURI), Ishipping)
            dtLines = objShip.OrderLines(SalesOrderRef, AccountID, My.Settings.UserID, m_UserS).Copy
            ' The print page skips hidden columns.
            For Each hideCol As String In New String() {"AccountID", "AddressID", "ShipMethodID", "UnitPrice", "ItemDiscount", "SalesOrderRef", "ContractNo", "CustRef", "UnitDescription", "UnitQty"}
                If dtLines.Columns.Contains(hideCol) Then dtLines.Columns(hideCol).ColumnMapping = MappingType.Hidden
            Next
            ' dgvSalesItems shows only columns that are not hidden by the mapping above.
            dgvSalesItems.DataSource = dtLines
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to load order lines "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' r and s are -1 when nothing is selected, so the labels then read "Row 0 of N". For example,
    ''' the second of 5 orders gives "Row 2 of 5" and puts 2 in txtCurrentRowSalesOrders.
    ''' </summary>
    Private Sub setCaptionText()
        Dim r As Integer = -1
        If dgvShipCustomers.SelectedRows.Count > 0 Then r = dgvShipCustomers.SelectedRows(0).Index
        lblSalesOrderIndex.Text = "Row " & (r + 1).ToString & " of " & dgvShipCustomers.Rows.Count.ToString
        txtCurrentRowSalesOrders.Text = (r + 1).ToString
        If r >= 0 Then
            txtSalesOrderCaptionText.Text = "Customer: " & CStr(dgvShipCustomers.SelectedRows(0).Cells("Customer").Value) & "   Sales Order Ref: " & CStr(dgvShipCustomers.SelectedRows(0).Cells("SalesOrderRef").Value)
        Else
            txtSalesOrderCaptionText.Text = "No sales orders to ship"
        End If
        Dim s As Integer = -1
        If dgvSalesItems.SelectedRows.Count > 0 Then s = dgvSalesItems.SelectedRows(0).Index
        lblSalesOrderDetailsRow.Text = "Row " & (s + 1).ToString & " of " & dgvSalesItems.Rows.Count.ToString
    End Sub

    Private Sub selectSalesOrder(ByVal r As Integer)
        ' An index outside the grid is ignored, which makes Previous on the first order and Next
        ' on the last order no-ops.
        If r < 0 Or r > dgvShipCustomers.Rows.Count - 1 Then Exit Sub
        ' Setting CurrentCell selects the whole row under FullRowSelect. The first displayed
        ' column is used so that the grid does not scroll sideways.
        dgvShipCustomers.CurrentCell = dgvShipCustomers.Rows(r).Cells(dgvShipCustomers.FirstDisplayedCell.ColumnIndex)
        loadLines()
        setCaptionText()
    End Sub
    Private Sub dgvShipCustomers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvShipCustomers.Click
        ' A click may have changed the selected order, so its lines and captions are reloaded.
        loadLines()
        setCaptionText()
    End Sub
    Private Sub btnPreviousSO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvShipCustomers.SelectedRows.Count = 0 Then Exit Sub
        selectSalesOrder(dgvShipCustomers.SelectedRows(0).Index - 1)
    End Sub
    Private Sub btnNextSO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvShipCustomers.SelectedRows.Count = 0 Then Exit Sub
        selectSalesOrder(dgvShipCustomers.SelectedRows(0).Index + 1)
    End Sub
    Private Sub btnFindSalesOrders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The box is 1-based: "3" selects grid index 2. Text that fails WholeNumber.valid is
        ' ignored.
        If Not WholeNumber.valid(txtCurrentRowSalesOrders.Text) Then Exit Sub
        selectSalesOrder(CInt(txtCurrentRowSalesOrders.Text) - 1)
    End Sub
    Private Sub cmbNumericShippingView_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        ' A new window reloads the orders; loadLines then follows whichever row is selected after
        ' the rebind.
        If lf = 0 Then Exit Sub
        loadShippingSalesOrders()
        loadLines()
        setCaptionText()
        e.Handled = True
    End Sub
    Private Sub chkBoxShowAllWorkOrders_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' The box switches between one order's lines and all the account's lines, so the lines are
        ' loaded again.
        loadLines()
        setCaptionText()
    End Sub
    Private Sub btnModifyShipMethod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvShipCustomers.SelectedRows.Count = 0 Then Exit Sub
        Try
            Dim objShip As Ishipping = CType(Activator.GetObject(GetType(Ishipping), locationURI), Ishipping)
            ' The ShipMethodID cell holds whatever the ship method column last set for this row.
            ' An empty value makes CInt throw, which the catch reports.
            objShip.updateShipMethodID(CStr(dgvShipCustomers.SelectedRows(0).Cells("SalesOrderRef").Value), CInt(dgvShipCustomers.SelectedRows(0).Cells("ShipMethodID").Value), My.Settings.UserID, m_UserS)
            txtCaptionText.Text = "Ship method saved for " & CStr(dgvShipCustomers.SelectedRows(0).Cells("SalesOrderRef").Value)
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to update ship method "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub

#End Region

#Region "sales order items"

    Private Sub dgvSalesItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvSalesItems.Click
        setCaptionText()
    End Sub
    Private Sub dgvSalesItems_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvSalesItems.DoubleClick
        If dgvSalesItems.SelectedRows.Count = 0 Then Exit Sub
        addToPickList(dgvSalesItems.SelectedRows(0).Index)
    End Sub
    Private Sub btnPreviousSalesItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvSalesItems.SelectedRows.Count = 0 Then Exit Sub
        ' Previous on the first line does nothing.
        If dgvSalesItems.SelectedRows(0).Index = 0 Then Exit Sub
        ' Moves one row up while keeping the current column, which under FullRowSelect also moves
        ' the selection.
        dgvSalesItems.CurrentCell = dgvSalesItems.Rows(dgvSalesItems.CurrentCell.RowIndex - 1).Cells(dgvSalesItems.CurrentCell.ColumnIndex)
        setCaptionText()
    End Sub
    Private Sub btnNextSalesItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvSalesItems.SelectedRows.Count = 0 Then Exit Sub
        If dgvSalesItems.SelectedRows(0).Index = dgvSalesItems.Rows.Count - 1 Then Exit Sub
        dgvSalesItems.CurrentCell = dgvSalesItems.Rows(dgvSalesItems.CurrentCell.RowIndex + 1).Cells(dgvSalesItems.CurrentCell.ColumnIndex)
        setCaptionText()
    End Sub
    ''' <summary>
    ''' Takes the line out of this shipping load only; the sales order itself is unchanged.
    ''' </summary>
    Private Sub btnRemoveSalesItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvSalesItems.SelectedRows.Count = 0 Then Exit Sub
        ' The line is identified by its WorkOrderID cell.
        deleteShippingLoad(CStr(dgvSalesItems.SelectedRows(0).Cells("WorkOrderID").Value), 0)
        setCaptionText()
    End Sub
    Private Sub btnLoadOrderLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvSalesItems.SelectedRows.Count = 0 Then Exit Sub
        addToPickList(dgvSalesItems.SelectedRows(0).Index)
    End Sub
    Private Sub btnAddAllOrderLines_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Stops at the first line that fails; lines before it stay on their pick lists. Lines
        ' already on a pick list count as success and do not stop the loop.
        For r As Integer = 0 To dgvSalesItems.Rows.Count - 1
            If Not addToPickList(r) Then Exit For
        Next
    End Sub
    Private Sub btnViewLocations_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvSalesItems.SelectedRows.Count = 0 Then Exit Sub
        Dim idialog As New inv_locations_edit_dlg
        ' The dialog opens with the selected line's item number in both of its boxes.
        idialog.txtNewItem.Text = CStr(dgvSalesItems.SelectedRows(0).Cells("ItemNumber").Value)
        idialog.txtNewItemLoc.Text = CStr(dgvSalesItems.SelectedRows(0).Cells("ItemNumber").Value)
        idialog.UserS = m_UserS
        idialog.ShowDialog()
    End Sub
    Private Sub btnPrintSalesItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", , Me.Title)
            Exit Sub
        End If
        printSalesItems()
    End Sub
    Private Sub printSalesItems()
        ' Nothing is printed before lines have been loaded or when the order has no lines.
        If dtLines Is Nothing OrElse dtLines.Rows.Count = 0 Then Exit Sub
        Dim salesRef As New System.Drawing.Printing.PrintDocument()
        salesRef.DocumentName = "Sales Order Items"
        ' A new PrintDocument is made for each print, so the handler is attached only once per
        ' document.
        AddHandler salesRef.PrintPage, AddressOf salesRef_PrintPage
        Dim printDlg As New PrintDialog
        printDlg.Document = salesRef
        If printDlg.ShowDialog() = DialogResult.OK Then
            ' Both are zeroed only after the user confirms the dialog, right before Print, so each
            ' run starts from the same state whatever an earlier run left.
            lp = 0
            pc = 0
            salesRef.Print()
        End If
    End Sub

    ''' <summary>
    ''' Puts one shown order line on the pick list of its customer and delivery address, starting
    ''' that pick list, with a new shipping reference, when there is none. Returns False when the
    ''' line cannot be added.
    ''' </summary>
    Private Function addToPickList(ByVal r As Integer) As Boolean
        Try
            ' DataBoundItem gives the dtLines row behind grid row r, so the values come from the
            ' table even when the grid is sorted.
            Dim ln As DataRow = CType(dgvSalesItems.Rows(r).DataBoundItem, DataRowView).Row
            Dim AccountID As Integer = CInt(ln("AccountID"))
            Dim AddressID As Integer = CInt(ln("AddressID"))
            ' A line counts as already listed when both WorkOrderID and Location match, so the
            ' same work order at another location can still be added. The match returns True, so
            ' adding all lines carries on.
            For p As Integer = 0 To dtLinesPB.Rows.Count - 1
                If CStr(dtLinesPB.Rows(p)("WorkOrderID")) = CStr(ln("WorkOrderID")) And CStr(dtLinesPB.Rows(p)("Location")) = CStr(ln("Location")) Then
                    txtCaptionText.Text = "Order line " & CStr(ln("WorkOrderID")) & " is already on a pick list"
                    Return True
                End If
            Next

            ' VB leaves c at Rows.Count when the loop finds no match. For example, with 3 notes
            ' and no match, c is 3, and a new note is created for this account and address.
            Dim c As Integer
            For c = 0 To dtPickListCustomers.Rows.Count - 1
                If dtPickListCustomers.Rows(c)("AccountID") = AccountID And dtPickListCustomers.Rows(c)("AddressID") = AddressID Then Exit For
            Next
            If c = dtPickListCustomers.Rows.Count Then
                ' The customer's name comes with the sales order the line belongs to.
                Dim AccountName As String = AccountID.ToString
                If dtSalesOrders IsNot Nothing Then
                    For Each so As DataRow In dtSalesOrders.Rows
                        If CStr(so("SalesOrderRef")) = CStr(ln("SalesOrderRef")) Then AccountName = CStr(so("Customer")) : Exit For
                    Next
                End If
                Dim objShip As Ishipping = CType(Activator.GetObject(GetType(Ishipping), locationURI), Ishipping)
                ' Each new pick note gets its own reference from the server; later lines for the
                ' same account and address reuse this note.
                Dim pickNoteRef As String = objShip.shippinggetRefNo(AccountID, My.Settings.UserID, m_UserS)
                Dim cRow As DataRow = dtPickListCustomers.NewRow
                cRow("PickNote") = pickNoteRef
                cRow("AccountID") = AccountID
                cRow("AddressID") = AddressID
                cRow("ShipMethodID") = CInt(ln("ShipMethodID"))
                cRow("AccountName") = AccountName
                ' The combo gets this same text next, keeping item i of cmbStockPickCustomers
                ' matched to row i of the table.
                cRow("Customer") = AccountName & "  " & pickNoteRef
                dtPickListCustomers.Rows.Add(cRow)
                dtPickListCustomers.AcceptChanges()
                cmbStockPickCustomers.Items.Add(cRow("Customer"))
            End If

            Dim newRow As DataRow = dtLinesPB.NewRow
            ' Copies every column present in both tables that has a value. IndexKey is left to the
            ' table, and columns missing from the line keep their defaults, for example "" for
            ' Warehouse.
            For Each dc As DataColumn In dtLinesPB.Columns
                If Not dc.AutoIncrement AndAlso ln.Table.Columns.Contains(dc.ColumnName) AndAlso Not IsDBNull(ln(dc.ColumnName)) Then
                    newRow(dc.ColumnName) = ln(dc.ColumnName)
                End If
            Next
            ' Set after the copy, so a Picked value carried by the order line never reaches the
            ' pick list.
            newRow("Picked") = "No"
            dtLinesPB.Rows.Add(newRow)
            dtLinesPB.AcceptChanges()
            txtCaptionText.Text = "Pick list lines: " & dtLinesPB.Rows.Count.ToString
        Catch ex As Exception
            Dim strMsg As String = Me.Title & " , Error  - unable to add order line to pick list "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            ' Any failure, including a missing column or a failed server call, returns False,
            ' which ends btnAddAllOrderLines_Click's loop.
            Return False
        End Try
        Return True
    End Function

#End Region

End Class
