' Imports sales order lines from comma-separated files into dtLines, and drives the customer
' account index that the rest of the page reads through dtIndex and the cmbAccountIDs combo. Both
' import handlers read the whole file and match each line against a fixed-column pattern. They
' bulk-load the matches, then look up each new item through the remote item service to fill
' description, units, tax code and order type, and flag bad cells with column errors. The index
' methods fetch accounts from the remote customer service and rebuild dtIndex and the combo
' together, one combo item per row in order, so combo position N is dtIndex row N. They then
' refresh labels through indexBinding and the current tab through loadPage. The shared flag lf is
' 0 while the combo is being rebuilt and 1 afterwards, and both SelectionChanged handlers do
' nothing while it is 0.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports Siberix
Imports System.Windows.Interop
Imports System.Text.RegularExpressions
Imports System.Windows.Input
Imports System.Math

Partial Public Class soe_entry_page
    Inherits System.Windows.Controls.Page

#Region "Import from file"
    ''' <summary>
    ''' Reads a file of three comma-separated fields per line, appends each non-header line to
    ''' dtLines, then validates only the appended rows against the item service. An exception
    ''' anywhere is logged and leaves the method before setLineEditTextPositions runs.
    ''' </summary>
    Private Sub mnuMnuItemQtyPrice_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' this import format does not have an order type column so orders are defaulted to sales orders
        '  however if  an item is a non stock item, OR all  service lines must be moved to service 
        If dtIndex.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim sel As Match
        Dim dlg As New System.Windows.Forms.OpenFileDialog
        Dim pos As Integer
        Dim leadtime As Integer

        dlg.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
        ' FilterIndex is 1-based, so 2 preselects the csv filter.
        dlg.FilterIndex = 2
        pos = cmbAccountIDs.SelectedIndex
        If pos < 0 Then
            Exit Sub
        End If

        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim row As DataRow
            Dim fn As String
            Try
                Dim file As System.IO.StreamReader

                file = New System.IO.StreamReader(dlg.OpenFile)
                If file Is Nothing Then
                    System.Windows.Forms.MessageBox.Show("No data loaded", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop)
                    Exit Sub
                End If
                Dim filetext As String = ""
                ' The whole file is read into one string and the reader closed before any parsing
                ' starts.
                filetext = file.ReadToEnd


                file.Close()

                Dim pattern As String = ""
                Dim dvSoAttributes As DataView

                Dim dt As DataTable
                Dim node As rem_gen.IitemIndex

                ' Multiline lets ^ and $ anchor at line breaks, so a line of three comma-separated
                ' fields yields one match. Because [^,] also matches line-break characters, a CRLF
                ' file leaves the carriage return at the end of the last group.
                pattern = "^([^,]*),([^,]*),([^,]*)$"
                ' Counting matches first lets a file with no usable line be rejected before
                ' dtLines is touched.
                If Regex.Matches(filetext, pattern, RegexOptions.Multiline).Count = 0 Then
                    System.Windows.Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop)
                    Exit Sub
                End If

                ' LoadDataRow adds new rows at the end of the table, so this count is the index of
                ' the first imported row.
                Dim importStart As Integer = dtLines.Rows.Count
                ' BeginLoadData suspends notifications, index upkeep and constraint checks until
                ' EndLoadData, so the rows go in as one batch.
                dtLines.BeginLoadData()
                For Each sel In Regex.Matches(filetext, pattern, RegexOptions.Multiline)
                    Dim values(6) As Object

                    ' A first field of exactly ItemNumber is taken as the header line and skipped.
                    If sel.Groups.Item(1).Value <> "ItemNumber" Then
                        values(0) = sel.Groups.Item(1).Value
                        values(1) = ""
                        values(2) = 0
                        values(3) = "" ' note 
                        values(4) = ""
                        values(5) = sel.Groups.Item(2).Value
                        values(6) = sel.Groups.Item(3).Value
                        ' Passing False leaves the loaded rows in the Added state instead of
                        ' accepting them on load.
                        dtLines.LoadDataRow(values, False)
                    End If

                Next
                dtLines.EndLoadData()

                ' I will put a service line first - setting the orderLineValue
                ' sort the view by ordertype

                dvSoAttributes = New DataView(dsoeAttributesCache.Tables(0))
                dvSoAttributes.Sort = "OrderType"
                ' The Service entry is selected only to read its SelectedValue into leadtime,
                ' which later becomes OrderTypeID for non-stock items. The combo is then left on
                ' SalesOrder, or on its first entry if orderTypeRow gives a negative index.
                cmbLineOrderType.SelectedIndex = orderTypeRow(dvSoAttributes, "Service")
                leadtime = cmbLineOrderType.SelectedValue
                cmbLineOrderType.SelectedIndex = orderTypeRow(dvSoAttributes, "SalesOrder")
                If cmbLineOrderType.SelectedIndex < 0 Then
                    cmbLineOrderType.SelectedIndex = 0
                End If

                node = CType(Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)
                dt = New DataTable

                ' This loop runs over only the rows just imported, so existing lines keep their
                ' notes, price type and discount.
                For importIndex As Integer = importStart To dtLines.Rows.Count - 1
                    row = dtLines.Rows(importIndex)
                    dt.Clear()
                    ' verifyItemNumber returns the matching item rows. Zero rows marks the line
                    ' invalid and exactly one fills its details; with more than one, neither
                    ' branch runs and the row keeps its loaded values apart from the order type.
                    dt = node.verifyItemNumber(CStr(row.Item("ItemNumber")), My.Settings.UserID, m_UserS).Copy
                    ' handle any service items 

                    ' after the lines have been imported , set order type to the selected index
                    ' as all lines are sales orders then
                    row.Item("OrderType") = dsoeAttributesCache.Tables(0).Rows(cmbLineOrderType.SelectedIndex).Item("OrderType")
                    ' The line above uses the combo's SelectedIndex as a row index into the
                    ' attributes table, so the combo items and that table's rows must be in the
                    ' same order.
                    row.Item("OrderTypeID") = cmbLineOrderType.SelectedValue
                    If dt.Rows.Count = 0 Then
                        ' SetColumnError only marks the cell; the row stays in dtLines with
                        ' quantity, lead time and price set to 0.
                        row.SetColumnError("ItemNumber", "Invalid ItemNo")
                        row.Item("UnitQty") = 0
                        row.Item("LeadTime") = 0
                        row.Item("UnitPrice") = 0
                    ElseIf dt.Rows.Count = 1 Then
                        ' assume a stock line
                        row.Item("LeadTime") = 1
                        row.Item("Description") = dt.Rows(0).Item("ItemDesc")
                        row.Item("UnitQty") = dt.Rows(0).Item("Units")
                        row.Item("UnitDescription") = dt.Rows(0).Item("UnitDesc")
                        row.Item("TaxcodeID") = dt.Rows(0).Item("ItemTaxCodeID")
                        ' A non-stock item is switched to the Service order type, using the ID
                        ' read into leadtime before the loop.
                        If (CBool(dt.Rows(0).Item("NonStock"))) Then
                            row.Item("OrderType") = "Service"
                            row.Item("OrderTypeID") = leadtime
                            'locking the order type cells here causes a problem 
                            'as teh corresponding textbox isnt visible so cant be tabbed to
                        End If
                    End If

                    If IsDBNull(row.Item("ContractNo")) Then
                        row.Item("ContractNo") = ""
                    End If

                    ' A null quantity becomes 0 so the string conversion on the next line has a
                    ' value to work on.
                    If IsDBNull(row.Item("OrderQty")) Then
                        row.Item("OrderQty") = 0
                    End If

                    ' OrderQty is read as text and trimmed. Only a whole number is written back;
                    ' anything else keeps its untrimmed text and gets a column error.
                    Dim orderqty As String = row.Item("OrderQty")
                    orderqty = orderqty.Trim
                    If Not SharedFunctions.WholeNumber.valid(orderqty) Then
                        row.SetColumnError("OrderQty", " Qty not a whole number")
                    Else
                        row.Item("OrderQty") = orderqty
                    End If

                    ' Surrounding spaces are trimmed before verifyDecimal checks the price; a
                    ' failing price is flagged but not cleared.
                    row.Item("UnitPrice") = row.Item("UnitPrice").Trim()
                    If Not SharedFunctions.verifyDecimal.valid(row.Item("UnitPrice")) Then
                        row.SetColumnError("UnitPrice", "UnitPrice Must be in a ##.00 format")
                    End If

                    row.Item("Notes") = ""
                    row.Item("PriceType") = ""
                    ' Every imported line takes the selected account's discount formatted with
                    ' ####.00, so 5 becomes 5.00 and 0.5 becomes .50.
                    row.Item("ItemDiscount") = Format(dtIndex.Rows(pos).Item("Discount"), "####.00")

                Next
                ' AcceptChanges marks every row in dtLines as unchanged once the import is
                ' finished, including lines that were there before.
                dtLines.AcceptChanges()

            Catch ex As Exception
                fn = "Unable to read file. Check if used by another application   "
                ' Any exception while reading or processing lines lands here and is logged. It
                ' ends the method before setLineEditTextPositions, and rows already loaded stay in
                ' dtLines without AcceptChanges.
                ErrorMsgWrite.WriteMsg(fn, ex.Message, True)
                Exit Sub
            End Try

        End If

        ' Also runs when the dialog is cancelled, since only the OK branch does the import.
        setLineEditTextPositions()
    End Sub

    ''' <summary>
    ''' Follows the same flow as the three-field import but expects two fields per line. The last
    ''' array position is loaded as 0 instead of from a third field, and each imported row is
    ''' checked for a zero price.
    ''' </summary>
    Private Sub mnuMnuItemQty_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        If dtIndex.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim sel As Match
        Dim dlg As New System.Windows.Forms.OpenFileDialog
        Dim pos As Integer

        dlg.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
        dlg.FilterIndex = 2
        pos = cmbAccountIDs.SelectedIndex
        If pos < 0 Then
            Exit Sub
        End If

        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim row As DataRow
            Dim fn As String
            Dim leadTime As Integer
            Try
                Dim file As System.IO.StreamReader

                file = New System.IO.StreamReader(dlg.OpenFile)
                If file Is Nothing Then
                    System.Windows.Forms.MessageBox.Show("No data loaded ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop)
                    Exit Sub
                End If
                Dim filetext As String = ""
                filetext = file.ReadToEnd


                file.Close()

                Dim pattern As String = ""
                Dim dvSoAttributes As DataView

                Dim dt As DataTable
                Dim node As rem_gen.IitemIndex

                ' Exactly one comma per line is expected, so a three-field line does not match
                ' this pattern.
                pattern = "^([^,]*),([^,]*)$"

                If Regex.Matches(filetext, pattern, RegexOptions.Multiline).Count = 0 Then
                    System.Windows.Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop)
                    Exit Sub
                End If

                Dim importStart As Integer = dtLines.Rows.Count
                dtLines.BeginLoadData()
                For Each sel In Regex.Matches(filetext, pattern, RegexOptions.Multiline)
                    Dim values(6) As Object
                    If sel.Groups.Item(1).Value <> "ItemNumber" Then
                        values(0) = sel.Groups.Item(1).Value
                        values(1) = ""
                        values(2) = 0
                        values(3) = "" ' note 
                        values(4) = ""
                        values(5) = sel.Groups.Item(2).Value
                        values(6) = 0
                        dtLines.LoadDataRow(values, False)
                    End If
                Next
                dtLines.EndLoadData()

                ' I will put a service line first - setting the orderLineValue
                ' sort the view by ordertype

                dvSoAttributes = New DataView(dsoeAttributesCache.Tables(0))
                dvSoAttributes.Sort = "OrderType"
                cmbLineOrderType.SelectedIndex = orderTypeRow(dvSoAttributes, "Service")
                leadTime = cmbLineOrderType.SelectedValue
                cmbLineOrderType.SelectedIndex = orderTypeRow(dvSoAttributes, "SalesOrder")
                If cmbLineOrderType.SelectedIndex < 0 Then
                    cmbLineOrderType.SelectedIndex = 0
                End If

                node = CType(Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)
                dt = New DataTable


                For importIndex As Integer = importStart To dtLines.Rows.Count - 1
                    row = dtLines.Rows(importIndex)
                    row.Item("OrderType") = dsoeAttributesCache.Tables(0).Rows(cmbLineOrderType.SelectedIndex).Item("OrderType")
                    row.Item("OrderTypeID") = cmbLineOrderType.SelectedValue
                    dt.Clear()
                    ' Uses the same lookup rules as the three-field import: no match flags
                    ' ItemNumber, and one match fills description, units, tax code and, for
                    ' non-stock items, the Service order type.
                    dt = node.verifyItemNumber(CStr(row.Item("ItemNumber")), My.Settings.UserID, m_UserS).Copy

                    If dt.Rows.Count = 0 Then
                        row.SetColumnError("ItemNumber", "Invalid ItemNo")
                        row.Item("UnitQty") = 0
                        row.Item("LeadTime") = 0
                        row.Item("UnitPrice") = 0
                    ElseIf dt.Rows.Count = 1 Then
                        ' assume a stock line
                        row.Item("LeadTime") = 1
                        row.Item("Description") = dt.Rows(0).Item("ItemDesc")
                        row.Item("UnitQty") = dt.Rows(0).Item("Units")
                        row.Item("UnitDescription") = dt.Rows(0).Item("UnitDesc")
                        row.Item("TaxcodeID") = dt.Rows(0).Item("ItemTaxCodeID")
                        If (CBool(dt.Rows(0).Item("NonStock"))) Then
                            row.Item("OrderType") = "Service"
                            row.Item("OrderTypeID") = leadTime
                        End If
                    End If

                    If IsDBNull(row.Item("ContractNo")) Then
                        row.Item("ContractNo") = ""
                    End If

                    If IsDBNull(row.Item("OrderQty")) Then
                        row.Item("OrderQty") = 0
                    End If

                    Dim orderqty As String = row.Item("OrderQty")
                    orderqty = orderqty.Trim
                    If Not SharedFunctions.WholeNumber.valid(orderqty) Then
                        row.SetColumnError("OrderQty", " Qty not a whole number")
                    Else
                        row.Item("OrderQty") = orderqty
                    End If

                    ' Invalid items had UnitPrice set to 0 just above, so they are flagged here as
                    ' well as on ItemNumber.
                    If row.Item("UnitPrice") = 0 Then
                        row.SetColumnError("UnitPrice", "Unit Price must be specified")
                    End If

                    row.Item("Notes") = ""
                    row.Item("PriceType") = ""
                    row.Item("ItemDiscount") = Format(dtIndex.Rows(pos).Item("Discount"), "####.00")

                Next
                dtLines.AcceptChanges()

            Catch ex As Exception
                ' This message includes the page Title, unlike the one in the three-field import.
                fn = Title & "  Unable to read file. Check if used by another application   "
                ErrorMsgWrite.WriteMsg(fn, ex.Message, True)
                Exit Sub
            End Try

        End If

        setLineEditTextPositions()
    End Sub

#End Region

#Region "Index Bindings"
    ''' <summary>
    ''' Refreshes the account labels from the selected dtIndex row and returns False if reading the
    ''' row fails. With no selection, Exit Function returns the default False after the labels are
    ''' blanked.
    ''' </summary>
    Private Function indexBinding() As Boolean
        Dim row As Integer
        Dim currentTab As TabItem

        ' Labels are reset first so that an empty selection shows no values from a previous
        ' account.
        lblCreditLimit.Text = "Credit Limit: "
        lblRowCount.Text = "Row 0 of 0"
        lblBalance.Text = ""
        lblType.Text = ""
        lblCreditLimit.Text = ""
        lblDiscount.Text = ""

        lblStatus.Text = "Status"

        row = cmbAccountIDs.SelectedIndex
        If row < 0 Then
            Exit Function
        End If

        Try
            ' Row and Count come from the index row itself. The balance shows Prefix,
            ' CurrencySymbol and Bal with N2, so 1234.5 prints as 1,234.50 under a culture that
            ' uses those separators.
            lblRowCount.Text = "Row " + dtIndex.Rows(row).Item("Row").ToString + " of " + dtIndex.Rows(row).Item("Count").ToString
            lblBalance.Text = "Balance: " + dtIndex.Rows(row).Item("Prefix") + " " + dtIndex.Rows(row).Item("CurrencySymbol") + " " + CDec(dtIndex.Rows(row).Item("Bal")).ToString("N2")
            'get current tab item
            currentTab = CType(TabControl1.SelectedItem, TabItem)
            ' Status, type, credit limit, discount and the cash-sale box are refreshed only when
            ' the order preview tab is active; on other tabs those labels stay blank.
            If currentTab.Name.ToString = "TabPageOrderPreview" Then
                lblStatus.Text = detailsSectionLoad("status", CInt(dtIndex.Rows(row).Item("CustomerStatusID")))
                lblType.Text = detailsSectionLoad("type", CInt(dtIndex.Rows(row).Item("CustomerTypeID")))
                lblCreditLimit.Text = "Credit Limit " + dtIndex.Rows(row).Item("CurrencySymbol") + " " + CDec(dtIndex.Rows(row).Item("CreditLimit")).ToString("N2")
                lblDiscount.Text = "Discount % " + Format(dtIndex.Rows(row).Item("Discount"), "####.00")
                getSaleType()
            End If
            'notes and address are handled on the selection changed events
        Catch ex As Exception
            Dim msgHead As String = Title & " , Error  - unable to read account index  "
            ErrorMsgWrite.WriteMsg(msgHead, ex.Message, True)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Ticks the cash-sale box when the type text that detailsSectionLoad gives for the selected
    ''' account is CashOnly, and clears it otherwise; with no selection the box is left as it is.
    ''' </summary>
    Private Sub getSaleType()
        Dim pos As Integer
        pos = cmbAccountIDs.SelectedIndex
        If pos < 0 Then
            Exit Sub
        End If
        If detailsSectionLoad("type", CInt(dtIndex.Rows(pos).Item("CustomerTypeID"))) = "CashOnly" Then
            chkCashSale.IsChecked = True
        Else

            chkCashSale.IsChecked = False
        End If

    End Sub

    ''' <summary>
    ''' Fetches the adjacent page of accounts from the customer service when the user steps past
    ''' either end of the combo. A dir of 1 is next and 0 is previous, matching the selection rules
    ''' below.
    ''' </summary>
    Private Function loadNext(ByVal dir As Integer) As Boolean
        Dim dtAccountIDs As DataTable
        Dim node As rem_gen.IadminCustomer
        Dim pos As Integer

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            node = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
            dtAccountIDs = New DataTable

            pos = cmbAccountIDs.SelectedIndex
            If pos < 0 Then
                Exit Function
            End If

            ' Unchecked pages by AccountID passing 0, and checked pages by AccountName passing 1.
            ' If IsChecked is neither True nor False, no call is made and the empty table leaves
            ' the index unchanged.
            If chkSearchBy.IsChecked = False Then
                dtAccountIDs = node.indexNext(CStr(dtIndex.Rows(pos).Item("AccountID")), dir, 0, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = True Then
                dtAccountIDs = node.indexNext(CStr(dtIndex.Rows(pos).Item("AccountName")), dir, 1, My.Settings.UserID, m_UserS).Copy
            End If

            ' An empty result leaves the current accounts and selection untouched and still
            ' returns True.
            If dtAccountIDs.Rows.Count > 0 Then
                ' While lf is 0, cmbAccountIDs_SelectionChanged ignores the selection changes that
                ' clearing and refilling the combo cause.
                lf = 0 ' block loadpage etc
                dtIndex.Clear()
                dtIndex = dtAccountIDs.Clone
                cmbAccountIDs.Items.Clear()
                Dim row As DataRow
                Dim I As Integer
                For Each row In dtAccountIDs.Rows
                    dtIndex.ImportRow(row)
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(I, CInt(row.Item("AccountID")), CStr(row.Item("AccountName")), ""))
                    I += 1
                Next

                lf = 1
                ' Setting SelectedIndex after lf is back at 1 raises SelectionChanged, which runs
                ' indexBinding and loadPage for the new account. A next page starts at its first
                ' account and a previous page at its last.
                If dir = 1 Then ' Next
                    cmbAccountIDs.SelectedIndex = 0
                ElseIf dir = 0 Then ' prev
                    cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1
                End If

                dtIndex.AcceptChanges()
            End If
        Catch ex As Exception
            Dim msgHead As String = Title & " , Error  - unable to load index "
            ErrorMsgWrite.WriteMsg(msgHead, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Each change of the selected account, by the user or by code, reloads the labels and the
    ''' current tab, except while lf is 0 during a rebuild of the list.
    ''' </summary>
    Private Sub cmbAccountIDs_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        indexBinding()

        'get current tab item
        Dim currentTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(currentTab.Name.ToString)
        e.Handled = True
    End Sub

    Private Sub btnIndexFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        findIndex(cmbSearchIndex.Text)
        clearData()
    End Sub

    Private Sub cmbSearchIndex_Keydown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' Escape or Return runs the search on the text typed so far.
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Return Then
            findIndex(cmbSearchIndex.Text)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Searches on whatever is typed into the account combo itself.
    ''' </summary>
    Private Sub btnGoIndex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        findIndex(cmbAccountIDs.Text)
    End Sub

    Private Sub cmbAccountIDs_Keydown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Return Then
            findIndex(cmbAccountIDs.Text)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Choosing an entry from the search history reruns that search. History edits made inside
    ''' findIndex happen while lf is 0, so they do not retrigger it.
    ''' </summary>
    Private Sub cmbSearchIndex_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If

        If e.AddedItems.Count > 0 Then
            findIndex(e.AddedItems.Item(0).ToString)
            clearData()
        End If
        e.Handled = True

    End Sub

    ''' <summary>
    ''' Replaces dtIndex and the account combo with the accounts that match FindString, records the
    ''' string in the search history and loads the first match. With no match it shows a message and
    ''' leaves the current index alone.
    ''' </summary>
    Private Sub findIndex(ByVal FindString As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim dtAccountIDs As DataTable
        Dim I As Integer
        Dim node As rem_gen.IadminCustomer
        Try
            node = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
            dtAccountIDs = New DataTable
            ' A name search passes 1 as the first argument; an ID search passes 0 and first
            ' rejects text that IsNumeric refuses. If IsChecked is neither True nor False, no
            ' search runs and the empty table leads to the not-found message.
            If chkSearchBy.IsChecked = True Then
                dtAccountIDs = node.indexFind(1, FindString, 1, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = False Then
                If IsNumeric(FindString) = False Then
                    System.Windows.Forms.MessageBox.Show("Value must be a whole number", "Index Search", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                    Exit Sub
                End If
                dtAccountIDs = node.indexFind(0, FindString, 1, My.Settings.UserID, m_UserS).Copy
            End If
            If dtAccountIDs.Rows.Count > 0 Then
                dtIndex.Clear()
                dtIndex = dtAccountIDs.Copy

                lf = 0 ' stop recursive loop

                ' Removing and then inserting at 0 keeps one history entry per string, most recent
                ' first; searching Smith twice leaves a single Smith at the top.
                If cmbSearchIndex.Items.Contains(FindString) Then
                    cmbSearchIndex.Items.Remove(FindString)
                End If
                cmbSearchIndex.Items.Insert(0, FindString)
                cmbSearchIndex.Text = ""
                cmbAccountIDs.Items.Clear()

                For I = 0 To dtIndex.Rows.Count - 1

                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(I, CInt(dtIndex.Rows(I).Item("AccountID")), CStr(dtIndex.Rows(I).Item("AccountName")), "Index"))
                Next

                ' This selection is made while lf is 0, so the handler does not load. Instead,
                ' clearData, indexBinding and loadPage run once below.
                If cmbAccountIDs.Items.Count > 0 Then
                    cmbAccountIDs.SelectedIndex = 0
                End If

                lf = 1

                clearData()
                indexBinding()
                'gets the current tab
                Dim tab As TabItem = CType(TabControl1.SelectedItem, TabItem)

                loadPage(tab.Name.ToString)
            Else
                System.Windows.Forms.MessageBox.Show("Account not found.", Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            Dim msgHead As String = Title & " , Error  - unable to find value "
            ErrorMsgWrite.WriteMsg(msgHead, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Inside the list, the selection change does the loading. At the first item, loadNext(0)
    ''' fetches the previous page; with no selection (-1) nothing is loaded.
    ''' </summary>
    Private Sub btnIndexPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        clearData()
        If cmbAccountIDs.SelectedIndex > 0 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex - 1
        ElseIf cmbAccountIDs.SelectedIndex = 0 Then
            loadNext(0)
        End If

    End Sub

    ''' <summary>
    ''' At the last item, loadNext(1) fetches the next page. With an empty combo, SelectedIndex and
    ''' Count - 1 are both -1, so loadNext is called and returns at its own selection check.
    ''' </summary>
    Private Sub btnIndexNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        clearData()
        If cmbAccountIDs.SelectedIndex < cmbAccountIDs.Items.Count - 1 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex + 1
        ElseIf cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1 Then
            loadNext(1)
        End If


    End Sub

#End Region


End Class
