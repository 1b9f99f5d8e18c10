' Customer account maintenance page. It looks up accounts on a remote server, shows one account's
' details, addresses, item contracts and tax codes, and saves edits or deletes the account.
' findIndex and loadNext fill dtIndex and cmbAccountIDs with a page of accounts, adding table rows
' and combo items in the same order. A selection change runs indexBinding to fill the detail
' fields and loadPage to fill the active tab. The field lf gates the selection handlers so that
' programmatic changes to the combos do not start reloads. Each tab's data is fetched only when
' the selected AccountID differs from the ID cached for that tab, and the search history and
' search mode are restored on load and saved on unload.
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports SharedFunctions

Partial Public Class cu_admin_page1
#Region " variables/properties"
    ''' <summary>
    ''' Current page of account rows from the server. Row i backs item i of cmbAccountIDs, so every
    ''' handler uses cmbAccountIDs.SelectedIndex directly as the row index into this table.
    ''' </summary>
    Private dtIndex As New DataTable
    ''' <summary>
    ''' Addresses of the selected account, bound to dgvAddresses; the address dialog receives a copy
    ''' of it.
    ''' </summary>
    Private dtAddresses As New DataTable
    ''' <summary>
    ''' Contracts of the selected account, bound to dgvContracts; replaced as a whole by the
    ''' contracts dialog's records when that dialog returns OK.
    ''' </summary>
    Private dtContracts As New DataTable
    ''' <summary>
    ''' Tax codes in the same order as the cmbTaxCode items: row 0 is the account's own code when it
    ''' is defined, later rows are additional codes, so a combo index addresses the matching row.
    ''' </summary>
    Private dtAddCodes As New DataTable ' additional taxes gld
    ''' <summary>
    ''' Lookup tables from the server: Tables(0) types, Tables(1) statuses, Tables(2) regions,
    ''' Tables(4) tax codes; fetched only while it has no tables.
    ''' </summary>
    Public dsDetails As New DataSet
    ''' <summary>
    ''' Value set through UserS and sent, together with My.Settings.UserID, as the last arguments of
    ''' each server call on this page.
    ''' </summary>
    Private m_UserS As String
    Private dtAddressTypes As New DataTable
    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    ''' <summary>
    ''' While 0, cmbAccountIDs_SelectionChanged, cmbSearchIndex_SelectionChanged,
    ''' TabControl1_SelectionChanged and loadPage return at once. Code sets it to 0 around
    ''' programmatic refills of the combos and back to 1 afterwards; it starts at 0 until
    ''' Page_Loaded raises it.
    ''' </summary>
    Private lf As Integer
    ''' <summary>
    ''' Index of the next grid row to print, carried from one PrintPage call to the next; reset to 0
    ''' before each print job.
    ''' </summary>
    Private lp As Integer
    ''' <summary>
    ''' Page number shown in the report footer, counted up once per page and reset together with lp.
    ''' </summary>
    Private pc As Integer
    ''' <summary>
    ''' AccountID whose addresses are in dtAddresses; the address reload is skipped while the
    ''' selected account matches it.
    ''' </summary>
    Private AddressesCache As Integer = 0
    ''' <summary>
    ''' AccountID whose contracts are in dtContracts; the contract reload is skipped while the
    ''' selected account matches it.
    ''' </summary>
    Private ContractsCache As Integer = 0
    ''' <summary>
    ''' AccountID whose tax codes are in dtAddCodes and cmbTaxCode; set to 0 to force getAddTaxes to
    ''' reload.
    ''' </summary>
    Private BalanceCache As Integer ' additional taxes
    ''' <summary>
    ''' Order-entry lookups from the server, of which Tables(1) holds ship methods; fetched only
    ''' while it has no tables.
    ''' </summary>
    Private dsoeAttributesCache As New DataSet
    Private dtImport As New DataTable
    ''' <summary>
    ''' Write-only. It should be set before the page loads, since Page_Loaded already makes server
    ''' calls that send it.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            Me.m_UserS = value
        End Set
    End Property
#End Region
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization code after the InitializeComponent() call.
    End Sub
    ''' <summary>
    ''' The steps run in a fixed order. The contracts grid gets its columns, the history list is
    ''' filled, and the lookup combos are bound; a failure there stops loading. Then the search mode
    ''' is restored from the registry, and only after that is the first search run, because
    ''' findIndex reads chkSearchBy to choose the search field.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        statBarSettings()
        setdgvContracts_style()
        loadSearchHistory()
        Try
            If Not detailsSectionLoad() Then Exit Sub
            Dim regKey As Microsoft.Win32.RegistryKey
            Try
                ' The stored value is the text of CInt(IsChecked), so "-1" for checked or "0";
                ' after conversion to Integer, CBool gives True for -1 and False for 0. A missing
                ' key leaves the checkbox as designed, and read errors are ignored.
                regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, False)
                If Not regKey Is Nothing Then
                    Dim myvalue As Integer
                    myvalue = regKey.GetValue("filter", 0)
                    Me.chkSearchBy.IsChecked = CBool(myvalue)
                    regKey.Close()
                End If
            Catch ex As Exception
            End Try

            ' Repeats the first history entry, which is the most recent search; with no history it
            ' searches for "0", which passes the numeric check when searching by AccountID.
            Dim searchText As String = "0"
            If Me.cmbSearchIndex.Items.Count > 0 Then searchText = Me.cmbSearchIndex.Items.Item(0).ToString
            ' Enables the selection handlers from here on. findIndex raises lf itself when it
            ' succeeds; this assignment also covers a first search that finds nothing.
            lf = 1
            findIndex(searchText)

            e.Handled = True
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to load form  "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub

    Private Sub statBarSettings()
        Try
        Catch ex As Exception
            Dim errMsg As String = Me.Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(errMsg, ex.Message, True)
        End Try
    End Sub
    Private Sub btnHelp_Click(sender As Object, e As RoutedEventArgs)
        getHelpFile()
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Navigates the frame hosting this page to My.Settings.manualURL; a missing or malformed URL
    ''' ends in the logged error.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim myNavigationService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            myNavigationService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns to the previous journal entry, or opens HomePage.xaml when the page has no back
    ''' entry.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim myService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                myService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Reads the history file written by saveIndexes into cmbSearchIndex, one entry per line and in
    ''' file order, so the most recent search comes first. The file is the page's Name plus
    ''' index99.txt in the application folder; a missing file is reported through ErrorMsgWrite and
    ''' leaves the list empty.
    ''' </summary>
    Private Sub loadSearchHistory()
        Try
            Dim sr As New System.IO.StreamReader(My.Application.Info.DirectoryPath + "\" + Me.Name + "index99.txt", True)
            Do While sr.Peek <> -1
                Me.cmbSearchIndex.Items.Add(sr.ReadLine)
            Loop
            sr.Close()
        Catch ex As Exception
            Dim errMsg As String = Me.Title + " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(errMsg, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Fetches the lookup DataSet through a remoting proxy once; later calls do nothing while
    ''' dsDetails holds tables. Activator.GetObject only builds the proxy, so connection errors
    ''' surface at the Attributes call and propagate to detailsSectionLoad.
    ''' </summary>
    Private Sub attributesDB()
        If Me.dsDetails.Tables.Count = 0 Then
            Dim myAdmin As rem_gen.IadminCustomer = DirectCast(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
            Me.dsDetails = myAdmin.Attributes(My.Settings.UserID, m_UserS).Copy
        End If
    End Sub
    Private Sub DoSomething1(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim strO, strR, strS As String
        strR = e.Source.ToString
        strO = e.OriginalSource.ToString
        strS = e.RoutedEvent.Name
    End Sub
    ''' <summary>
    ''' Selector.SelectionChanged is a bubbling routed event; marking it handled here, and in the
    ''' similar combo handlers below, keeps a pick in a detail combo from reaching SelectionChanged
    ''' handlers on ancestor elements.
    ''' </summary>
    Private Sub cmbType_SelectionChanged(sender As Object, e As RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub cmbStatus_SelectionChanged(sender As Object, e As RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub cmbRegion_SelectionChanged(sender As Object, e As RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub cmbTaxCode_SelectionChanged(sender As Object, e As RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub cmbDefaultShipMethod_SelectionChanged(sender As Object, e As RoutedEventArgs)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Binds the type, status and region combos to tables 0 to 2, with the ID columns as
    ''' SelectedValuePath so that indexBinding can select by the IDs stored in dtIndex, then binds
    ''' the ship methods. Returns False only when fetching or binding the customer lookups throws; a
    ''' failure inside loadoeAttributes is logged there and does not stop loading.
    ''' </summary>
    Private Function detailsSectionLoad() As Boolean
        Try
            attributesDB()
            Me.cmbType.SelectedValuePath = "CustomerTypeID"
            Me.cmbType.DisplayMemberPath = "CustomerType"
            Me.cmbType.ItemsSource = Me.dsDetails.Tables(0).DefaultView

            Me.cmbStatus.SelectedValuePath = "CustomerStatusID"
            Me.cmbStatus.DisplayMemberPath = "CustomerStatus"
            Me.cmbStatus.ItemsSource = Me.dsDetails.Tables(1).DefaultView

            Me.cmbRegion.SelectedValuePath = "RegionID"
            Me.cmbRegion.DisplayMemberPath = "Region"
            Me.cmbRegion.ItemsSource = Me.dsDetails.Tables(2).DefaultView

            loadoeAttributes()
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to load customer attributes "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Linear search of dsDetails.Tables(4) for the first row whose TaxCodeID equals the argument;
    ''' returns that row's position. When nothing matches, or the scan throws, an error box is shown
    ''' and -1 is returned; e.g. an account with TaxCodeID 7 and no row 7 in the table yields -1 and
    ''' the message.
    ''' </summary>
    Private Function taxCodeRowIndex(ByVal taxCodeID As Integer) As Integer
        Try
            For i = 0 To Me.dsDetails.Tables(4).Rows.Count - 1
                If Me.dsDetails.Tables(4).Rows.Item(i)("TaxCodeID") = taxCodeID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable get tax code"
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
        System.Windows.Forms.MessageBox.Show("Tax code not defined", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return -1
    End Function

    ' oe attributes
    Private Sub oeAttributesDB()
        ' Same fetch-once pattern as attributesDB, through the administration interface.
        If Me.dsoeAttributesCache.Tables.Count = 0 Then
            Dim myAdmin As rem_gen.Iadministration = DirectCast(Activator.GetObject(GetType(rem_gen.Iadministration), locationURI), rem_gen.Iadministration)
            Me.dsoeAttributesCache = myAdmin.oeAttributesload(My.Settings.UserID, m_UserS).Copy
        End If
    End Sub
    Private Sub loadoeAttributes()
        Try
            oeAttributesDB()
            Me.cmbDefaultShipMethod.SelectedValuePath = "ShipMethodID"
            Me.cmbDefaultShipMethod.DisplayMemberPath = "ShipMethod"
            Me.cmbDefaultShipMethod.ItemsSource = Me.dsoeAttributesCache.Tables(1).DefaultView

        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable load oe attributes "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Copies row SelectedIndex of dtIndex into the detail controls and the balance label. Returns
    ''' False when nothing is selected or a column read fails. The credit limit, tax number and row
    ''' label are cleared first, so an empty or failed binding does not leave the previous account's
    ''' values in those fields.
    ''' </summary>
    Private Function indexBinding() As Boolean
        'bind data to controls
        Me.txtCreditLimit.Text = ""
        Me.txtTaxNo.Text = ""
        Me.lblRowCount.Text = "Row 0 of 0"
        Dim x As Integer = Me.cmbAccountIDs.SelectedIndex
        If x < 0 Then Return False

        Try
            ' Row and Count are columns of the server result; e.g. Row 42 and Count 310 show "Row
            ' 42 of 310".
            Me.lblRowCount.Text = "Row " + dtIndex.Rows(x).Item("Row").ToString + " of " + dtIndex.Rows(x).Item("Count").ToString
            Me.txtDiscount.Text = dtIndex.Rows(x).Item("Discount").ToString

            Me.txtAccountNameUpdateable.Text = dtIndex.Rows(x).Item("AccountName")
            ' SelectedValue is matched against the SelectedValuePath columns bound in
            ' detailsSectionLoad; an ID absent from the lookup leaves the combo without a
            ' selection, which updateDetails later flags.
            Me.cmbType.SelectedValue = dtIndex.Rows(x).Item("CustomerTypeID")
            Me.cmbStatus.SelectedValue = dtIndex.Rows(x).Item("CustomerStatusID")
            Me.cmbRegion.SelectedValue = dtIndex.Rows(x).Item("RegionID")
            Me.txtCreditLimit.Text = dtIndex.Rows(x).Item("CreditLimit")
            Me.cmbDefaultShipMethod.SelectedValue = dtIndex.Rows(x).Item("ShipMethodID")
            Me.txtTaxNo.Text = dtIndex.Rows(x).Item("CustVatNo")
            ' Builds "Balance:  " + Prefix + " " + CurrencySymbol + " " + Bal formatted N2; Bal
            ' 1234.5 becomes 1,234.50 under a culture with comma grouping. A DBNull Bal makes CDec
            ' throw, and the method then returns False.
            Me.lblBalance.Text = "Balance:  " + dtIndex.Rows.Item(x)("Prefix") + " " + dtIndex.Rows.Item(x)("CurrencySymbol") + " " + CDec(dtIndex.Rows.Item(x)("Bal")).ToString("N2")
        Catch ex As Exception
            Dim errMsg As String = Me.Title + " , Error  - unable to read account index  "
            ErrorMsgWrite.WriteMsg(errMsg, ex.Message, True)
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Fetches the adjacent page of the index, starting from the selected account: dir 1 asks for
    ''' the next page, dir 0 for the previous one. The key is AccountID in mode 0 when chkSearchBy
    ''' is unchecked, AccountName in mode 1 when it is checked, matching findIndex. If the server
    ''' returns no rows, the current page stays as it is and True is still returned.
    ''' </summary>
    Private Function loadNext(ByVal dir As Integer) As Boolean
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim myAdmin As rem_gen.IadminCustomer = DirectCast(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
            Dim dt As New DataTable
            Dim indx As Integer = Me.cmbAccountIDs.SelectedIndex
            If indx < 0 Then Return False
            If Me.chkSearchBy.IsChecked = False Then
                dt = myAdmin.indexNext(dtIndex.Rows(indx).Item("AccountID"), dir, 0, My.Settings.UserID, m_UserS).Copy
            ElseIf Me.chkSearchBy.IsChecked = True Then
                dt = myAdmin.indexNext(dtIndex.Rows(indx).Item("AccountName"), dir, 1, My.Settings.UserID, m_UserS).Copy
            End If
            If dt.Rows.Count > 0 Then
                ' lf 0 keeps Items.Clear and Items.Add from running the selection handlers against
                ' a half-built list.
                lf = 0
                Me.dtIndex.Clear()
                ' Clone copies only the schema; rows are then imported one at a time, so each
                ' table row and its combo item are added together in the same order.
                Me.dtIndex = dt.Clone
                Dim ix As Integer
                Me.cmbAccountIDs.Items.Clear()
                For Each dr As DataRow In dt.Rows
                    Me.dtIndex.ImportRow(dr)
                    Me.cmbAccountIDs.Items.Add(cmbStringFormat.getItem(ix, dr.Item("AccountID"), dr.Item("AccountName"), ""))
                    ix += 1
                Next
                ' lf is raised before the selection is chosen on purpose: the SelectedIndex
                ' assignment below fires cmbAccountIDs_SelectionChanged, which binds the new
                ' account and loads the active tab. Paging forward lands on the first row of the
                ' new page, paging back on the last.
                lf = 1

                If dir = 1 Then
                    Me.cmbAccountIDs.SelectedIndex = 0
                ElseIf dir = 0 Then
                    Me.cmbAccountIDs.SelectedIndex = Me.cmbAccountIDs.Items.Count - 1
                End If
                ' Marks the imported rows unchanged, so they start without pending edits.
                Me.dtIndex.AcceptChanges()
            End If

        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to load index "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Every selection made while lf is 1 rebinds the detail fields and then loads the current
    ''' tab's data for the new account; the cast requires TabControl1.SelectedItem to be a TabItem.
    ''' </summary>
    Private Sub cmbAccountIDs_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        indexBinding()
        Dim tab As System.Windows.Controls.TabItem = DirectCast(Me.TabControl1.SelectedItem, System.Windows.Controls.TabItem)
        loadPage(tab.Name.ToString)
        e.Handled = True
    End Sub
    Private Sub btnGo_Click(sender As Object, e As RoutedEventArgs)
        ' Searches with the text typed into cmbAccountIDs, read as an AccountID or a name
        ' according to chkSearchBy.
        findIndex(cmbAccountIDs.Text)
        e.Handled = True
    End Sub
    Private Sub cmbAccountIDs_Keydown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' Return runs the search on the typed text; other keys pass through unhandled.
        If e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Return Then
            findIndex(cmbAccountIDs.Text)
            e.Handled = True
        End If
    End Sub
    Private Sub btnIndexFind_Click(sender As Object, e As RoutedEventArgs)
        findIndex(cmbSearchIndex.Text)
        e.Handled = True
    End Sub
    Private Sub cmbSearchIndex_Keydown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Return Then
            findIndex(cmbSearchIndex.Text)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Choosing an entry from the history list searches for it at once. Changes made while lf is 0,
    ''' such as findIndex reordering this list, are ignored.
    ''' </summary>
    Private Sub cmbSearchIndex_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If lf = 0 Then Exit Sub
        If e.AddedItems.Count > 0 Then findIndex(e.AddedItems.Item(0).ToString)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Runs a server search and replaces the whole page. With chkSearchBy checked it searches
    ''' AccountName in mode 1; otherwise mode 0 searches AccountID and needs a numeric string, so
    ''' "abc" is rejected with a message before any server call. On success dtIndex becomes a copy
    ''' of the result, the search text moves to the top of the history, cmbAccountIDs is rebuilt and
    ''' its first row is bound. An empty result leaves the current page and selection untouched.
    ''' </summary>
    Private Sub findIndex(ByVal FindString As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim myAdmin As rem_gen.IadminCustomer = DirectCast(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
            Dim dt As New DataTable
            If Me.chkSearchBy.IsChecked Then
                dt = myAdmin.indexFind(1, FindString, 1, My.Settings.UserID, m_UserS).Copy
            ElseIf Me.chkSearchBy.IsChecked = False Then
                If IsNumeric(FindString) = False Then
                    System.Windows.Forms.MessageBox.Show("Value must be a whole number", "Index Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                dt = myAdmin.indexFind(0, FindString, 1, My.Settings.UserID, m_UserS).Copy
            End If

            If dt.Rows.Count > 0 Then
                Me.dtIndex.Clear()
                Me.dtIndex = dt.Copy
                ' lf is 0 for the rebuild, so removing and inserting history items and setting
                ' SelectedIndex do not recurse into findIndex or the account handler; binding and
                ' tab loading are called explicitly once lf is back at 1.
                lf = 0
                ' Removing before inserting keeps each search text in the history once, most
                ' recent first; e.g. history [A, B, C] and a search for C becomes [C, A, B].
                If Me.cmbSearchIndex.Items.Contains(FindString) Then
                    Me.cmbSearchIndex.Items.Remove(FindString)
                End If
                Me.cmbSearchIndex.Items.Insert(0, FindString)
                Me.cmbSearchIndex.Text = ""
                Dim ix As Integer
                Me.cmbAccountIDs.Items.Clear()
                For ix = 0 To dtIndex.Rows.Count - 1
                    Me.cmbAccountIDs.Items.Add(cmbStringFormat.getItem(ix, dtIndex.Rows.Item(ix).Item("AccountID"), dtIndex.Rows.Item(ix).Item("AccountName"), "Index"))
                Next
                If Me.cmbAccountIDs.Items.Count > 0 Then Me.cmbAccountIDs.SelectedIndex = 0
                lf = 1
                indexBinding()
                Dim tab As System.Windows.Controls.TabItem = DirectCast(Me.TabControl1.SelectedItem, System.Windows.Controls.TabItem)
                loadPage(tab.Name.ToString)
            Else
                System.Windows.Forms.MessageBox.Show("Account not found.", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to find value "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub
    ' next previous 
    Private Sub btnIndexPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.cmbAccountIDs.SelectedIndex > 0 Then
            Me.cmbAccountIDs.SelectedIndex = Me.cmbAccountIDs.SelectedIndex - 1
        ElseIf cmbAccountIDs.SelectedIndex = 0 Then
            loadNext(0)
        End If
    End Sub
    ''' <summary>
    ''' Moves down within the page, and at the last item loads the next page and selects its first
    ''' account. With an empty list, SelectedIndex -1 equals Count - 1, so loadNext runs and returns
    ''' False at once because nothing is selected.
    ''' </summary>
    Private Sub btnIndexNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cmbAccountIDs.SelectedIndex < cmbAccountIDs.Items.Count - 1 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex + 1
        ElseIf cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1 Then
            loadNext(1)
        End If
    End Sub
#Region "additional taxes"
    ''' <summary>
    ''' Loads the selected account's tax codes into dtAddCodes and cmbTaxCode, unless they are
    ''' already loaded for this AccountID. The additional codes come from the server. The account's
    ''' own code is looked up in dsDetails.Tables(4) and inserted as row 0. When it is not found
    ''' (taxCodeRowIndex returns -1), the list holds only the additional codes.
    ''' </summary>
    Private Sub getAddTaxes()
        Dim x As Integer = cmbAccountIDs.SelectedIndex
        If x < 0 Then Exit Sub
        Try
            ' BalanceCache holds the AccountID whose codes are loaded; Exit Try skips the reload
            ' when the selection has not changed.
            If BalanceCache = dtIndex.Rows.Item(x).Item("AccountID") Then Exit Try
            Dim myAdmin As New glGetData
            Me.dtAddCodes.Clear()
            Me.dtAddCodes = myAdmin.AdditionalTaxes(Me.dtIndex.Rows(x).Item("AccountID"), 3, My.Settings.UserID, m_UserS).Copy
            Dim r As Integer = taxCodeRowIndex(Me.dtIndex.Rows(x).Item("TaxCodeID"))
            If r >= 0 Then
                Dim dr As DataRow = Me.dtAddCodes.NewRow
                dr("TaxCodeID") = Me.dsDetails.Tables(4).Rows.Item(r).Item("TaxCodeID")
                dr("TaxCode") = Me.dsDetails.Tables(4).Rows.Item(r).Item("TaxCode")
                dr("TaxRate") = Me.dsDetails.Tables(4).Rows.Item(r).Item("TaxRate")
                Me.dtAddCodes.Rows.InsertAt(dr, 0)
                Me.dtAddCodes.AcceptChanges()
            End If
            ' lf 0 while the combo is refilled, so selection changes during Clear and Add stay
            ' inert.
            lf = 0
            Me.cmbTaxCode.Items.Clear()
            ' Items are added in dtAddCodes row order, keeping combo index and table row aligned;
            ' each item reads code, two spaces, rate and a percent sign, e.g. code STD with rate
            ' 20 gives "STD  20%".
            For row As Integer = 0 To Me.dtAddCodes.Rows.Count - 1
                Me.cmbTaxCode.Items.Add(Me.dtAddCodes.Rows.Item(row)("TaxCode") + "  " + Me.dtAddCodes.Rows.Item(row)("TaxRate").ToString + "%")
            Next
            If Me.cmbTaxCode.Items.Count > 0 Then Me.cmbTaxCode.SelectedIndex = 0
            ' The cache is set only after the list is built; if anything above throws, the old
            ' value stays and the next loadPage tries again.
            Me.BalanceCache = Me.dtIndex.Rows.Item(x).Item("AccountID")
            lf = 1
        Catch ex As Exception
            Dim errMsg As String = Me.Title + ",  Error - unable to load tax codes "
            ErrorMsgWrite.WriteMsg(errMsg, ex.Message, True)
        End Try

    End Sub
#End Region
#Region " tabcontrols "
    ''' <summary>
    ''' Switching tabs loads the newly selected tab's data for the current account; it is ignored
    ''' while lf is 0 and assumes the sender is a TabControl holding TabItems.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        Dim strO, strR, strS As String
        strO = e.OriginalSource.ToString
        strR = e.Source.ToString
        strS = e.RoutedEvent.ToString

        Dim myTabControl As System.Windows.Controls.TabControl = DirectCast(sender, System.Windows.Controls.TabControl)
        If Not myTabControl Is Nothing Then
            Dim tab As TabItem = DirectCast(myTabControl.SelectedItem, TabItem)
            tab.IsSelected = True
            loadPage(tab.Name)
            e.Handled = True
        End If

    End Sub
    ''' <summary>
    ''' Dispatches on the tab's Name: TabPageDetails reloads addresses, TabPageContracts reloads
    ''' contracts and the row label, and any other tab loads nothing tab-specific. The tax-code list
    ''' is refreshed whichever tab is shown. Each loader compares the selected AccountID with its
    ''' own cache, so reselecting the same account costs no server call.
    ''' </summary>
    Private Sub loadPage(ByVal tabname As String)
        If lf = 0 Then Exit Sub

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If tabname = "TabPageDetails" Then
            Me.txtCaptionText.Text = "Update"
            AddressesCheckIfLoaded()
        ElseIf tabname = "TabPageContracts" Then
            Me.txtCaptionText.Text = "Contracts"
            ContractsCheckIfLoaded()
            dgContractCaptionText()
        End If
        getAddTaxes()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
#End Region

#Region " print excel datagrid"
    Private Sub btnPrintDatatable_Click(sender As Object, e As RoutedEventArgs)
        stdprint()
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Prints the grid of whichever tab is showing. Nothing is printed without a selected account,
    ''' because the report header reads the account's name from dtIndex.
    ''' </summary>
    Private Sub stdprint()
        Dim x As Integer = Me.cmbAccountIDs.SelectedIndex
        If x < 0 Then Exit Sub
        Dim tab As System.Windows.Controls.TabItem = DirectCast(Me.TabControl1.SelectedItem, System.Windows.Controls.TabItem)
        If tab.Name.ToString = "TabPageDetails" Then
            PrintAddress()
        ElseIf tab.Name.ToString = "TabPageContracts" Then
            PrintContracts()
        End If
    End Sub

    ''' <summary>
    ''' Sets up a landscape document whose PrintPage handler is called once per page until it clears
    ''' HasMorePages. lp and pc are reset only when the user confirms the dialog, right before
    ''' printing, so each job starts at row 0 and page 1.
    ''' </summary>
    Private Sub PrintAddress()
        Dim prndoc As New System.Drawing.Printing.PrintDocument
        prndoc.DefaultPageSettings.Landscape = True
        prndoc.DocumentName = Me.Title
        AddHandler prndoc.PrintPage, AddressOf PrintAddress_PrintPage
        Dim PrintDialog1 As New System.Windows.Forms.PrintDialog
        PrintDialog1.Document = prndoc
        Dim result As System.Windows.Forms.DialogResult = PrintDialog1.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            Me.lp = 0
            Me.pc = 0
            prndoc.Print()
        End If
    End Sub

    ''' <summary>
    ''' Draws one page: a header block, a row of column headers, as many grid rows as fit starting
    ''' at lp, and a footer. lp carries the row position between calls, which is how the report
    ''' continues on the next page. An empty grid draws nothing and, with HasMorePages left False,
    ''' ends the job after one blank page.
    ''' </summary>
    Private Sub PrintAddress_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            If dgvAddresses.Rows.Count = 0 Then Exit Try

            ' font vars
            Dim indx As Integer = Me.cmbAccountIDs.SelectedIndex
            Dim bigfont As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim txtBoxFont As New Font("Arial", 10)
            Dim printfont As New Font("Arial", 7)
            ' page vars
            Dim leftmargin As Single
            Dim topmargin As Single
            Dim lineheight As Single
            Dim txtBoxlineheight As Single
            Dim printcount As Integer
            ' col, header
            Dim colHeaderWidth As Integer
            ' rows
            Dim reportRowCount As Single
            Dim start, [end] As System.Drawing.Point

            With e
                leftmargin = .MarginBounds.Left
                topmargin = .MarginBounds.Top
                lineheight = printfont.GetHeight(.Graphics)
                txtBoxlineheight = txtBoxFont.GetHeight(.Graphics)
                .Graphics.DrawString(My.Settings.AccountName, bigfont, System.Drawing.Brushes.Black, leftmargin, topmargin)
                topmargin = topmargin + txtBoxlineheight
                topmargin = topmargin + txtBoxlineheight
                .Graphics.DrawString(Me.Title + " - Addresses", txtBoxFont, System.Drawing.Brushes.Black, leftmargin, topmargin)
                topmargin = topmargin + txtBoxlineheight
                topmargin = topmargin + lineheight
                .Graphics.DrawString("Customer: " + Me.dtIndex.Rows(indx).Item("AccountName"), printfont, System.Drawing.Brushes.Black, leftmargin, topmargin)
                topmargin = topmargin + txtBoxlineheight
                start = New System.Drawing.Point(.MarginBounds.Left, topmargin)
                [end] = New System.Drawing.Point(.MarginBounds.Right, topmargin)
                .Graphics.DrawLine(Pens.Black, start, [end])
                topmargin = topmargin + lineheight
                Dim i As Integer
                For i = 0 To Me.dgvAddresses.Columns.Count - 1
                    If Me.dgvAddresses.Columns.Item(i).Visible = True Then
                        printcount += 1
                    End If
                Next
                ' Page width is split evenly among visible columns; e.g. a margin width of 1000
                ' and 8 visible columns give 125 per column. Hidden columns take no space and are
                ' skipped below as well.
                colHeaderWidth = (.MarginBounds.Right - .MarginBounds.Left)
                colHeaderWidth = CInt(colHeaderWidth / printcount)
                Dim StrFormat As New StringFormat()
                StrFormat.Trimming = StringTrimming.EllipsisCharacter
                For i = 0 To Me.dgvAddresses.Columns.Count - 1
                    If Me.dgvAddresses.Columns.Item(i).Visible = True Then
                        Dim rectF As New RectangleF(leftmargin, topmargin, colHeaderWidth, lineheight)
                        .Graphics.DrawString(Me.dgvAddresses.Columns.Item(i).HeaderText.ToString, printfont, System.Drawing.Brushes.Black, rectF, StrFormat)
                        leftmargin = leftmargin + colHeaderWidth
                    End If
                Next
                topmargin = topmargin + txtBoxlineheight
                leftmargin = e.MarginBounds.Left
                ' Each data row takes two print-font line heights, so rows per page are the space
                ' left above a 25-unit footer band divided by twice the line height, rounded by
                ' CInt; e.g. bottom 800, current top 200 and line height 11 give 575 / 22 = 26.1,
                ' so 26 rows.
                reportRowCount = CInt((e.MarginBounds.Bottom - 25 - topmargin) / (lineheight + lineheight))
                Dim i2 As Integer = 0
                Do While i2 < reportRowCount
                    ' Stops early on the last page once every grid row has been drawn.
                    If Me.lp = dgvAddresses.Rows.Count Then Exit Do
                    For i = 0 To Me.dgvAddresses.Columns.Count - 1
                        If Me.dgvAddresses.Columns.Item(i).Visible = True Then
                            Dim rectF As New RectangleF(leftmargin, topmargin, colHeaderWidth, lineheight)
                            ' Text gets ellipsis trimming in every column except the one at the
                            ' grid's last column index, which is drawn without trimming.
                            If i < dgvAddresses.Columns.Count - 1 Then
                                StrFormat.Trimming = StringTrimming.EllipsisCharacter
                            Else
                                StrFormat.Trimming = StringTrimming.None
                            End If
                            ' Date cells are reparsed from their formatted text and printed as
                            ' short dates, dropping any time part; empty date cells skip the parse
                            ' and print as blank.
                            If Me.dgvAddresses.Rows.Item(Me.lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Me.dgvAddresses.Rows.Item(Me.lp).Cells(i).FormattedValue.ToString <> "" Then
                                .Graphics.DrawString(DateTime.Parse(Me.dgvAddresses.Rows.Item(Me.lp).Cells(i).FormattedValue.ToString).ToShortDateString, printfont, System.Drawing.Brushes.Black, rectF, StrFormat)
                            Else
                                .Graphics.DrawString(Me.dgvAddresses.Rows.Item(Me.lp).Cells(i).FormattedValue.ToString, printfont, System.Drawing.Brushes.Black, rectF, StrFormat)
                            End If
                            leftmargin = leftmargin + colHeaderWidth
                        End If
                    Next
                    topmargin = topmargin + lineheight
                    topmargin = topmargin + lineheight
                    leftmargin = e.MarginBounds.Left
                    i2 += 1
                    Me.lp += 1
                Loop
                ' More pages are requested while unprinted rows remain; e.g. 60 rows at 26 per
                ' page give pages of 26, 26 and 8 rows.
                If Me.lp < Me.dgvAddresses.Rows.Count Then
                    .HasMorePages = True
                Else
                    .HasMorePages = False
                End If
                ' Footer: a rule 15 units above the bottom margin, then the page number near the
                ' right edge and the account ID, print time and user name at the left, both on the
                ' bottom margin line.
                start = New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
                [end] = New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
                .Graphics.DrawLine(Pens.Black, start, [end])
                Me.pc += 1
                .Graphics.DrawString("Page: " + Me.pc.ToString, printfont, System.Drawing.Brushes.Black, .MarginBounds.Right - 50, .MarginBounds.Bottom)
                .Graphics.DrawString(Me.dtIndex.Rows.Item(indx).Item("AccountID").ToString + "     Date Printed: " + Now() + "  Printed by: " + My.Settings.UserName, printfont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds().Bottom)
                StrFormat.Dispose()
            End With
            bigfont.Dispose()
            txtBoxFont.Dispose()
            printfont.Dispose()
        Catch ex As Exception
            Dim errMsg As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(errMsg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same print setup as PrintAddress, driving PrintContracts_PrintPage; both reports use the
    ''' same lp and pc fields.
    ''' </summary>
    Private Sub PrintContracts()
        Dim prndoc As New System.Drawing.Printing.PrintDocument
        prndoc.DefaultPageSettings.Landscape = True
        prndoc.DocumentName = Me.Title
        AddHandler prndoc.PrintPage, AddressOf PrintContracts_PrintPage
        Dim PrintDialog1 As New System.Windows.Forms.PrintDialog
        PrintDialog1.Document = prndoc
        Dim result As System.Windows.Forms.DialogResult = PrintDialog1.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            Me.lp = 0
            Me.pc = 0
            prndoc.Print()
        End If
    End Sub

    ''' <summary>
    ''' Same page layout and row paging as PrintAddress_PrintPage, applied to dgvContracts under a
    ''' contracts title.
    ''' </summary>
    Private Sub PrintContracts_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            If dgvContracts.Rows.Count = 0 Then Exit Try

            ' font vars
            Dim indx As Integer = Me.cmbAccountIDs.SelectedIndex
            Dim bigfont As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim txtBoxFont As New Font("Arial", 10)
            Dim printfont As New Font("Arial", 7)
            ' page vars
            Dim leftmargin As Single
            Dim topmargin As Single
            Dim lineheight As Single
            Dim txtBoxlineheight As Single
            Dim printcount As Integer
            ' col, header
            Dim colHeaderWidth As Integer
            ' rows
            Dim reportRowCount As Single
            Dim start, [end] As System.Drawing.Point

            With e
                leftmargin = .MarginBounds.Left
                topmargin = .MarginBounds.Top
                lineheight = printfont.GetHeight(.Graphics)
                txtBoxlineheight = txtBoxFont.GetHeight(.Graphics)
                .Graphics.DrawString(My.Settings.AccountName, bigfont, System.Drawing.Brushes.Black, leftmargin, topmargin)
                topmargin = topmargin + txtBoxlineheight
                topmargin = topmargin + txtBoxlineheight
                .Graphics.DrawString(Me.Title + " - Customer Item Contracts", txtBoxFont, System.Drawing.Brushes.Black, leftmargin, topmargin)
                topmargin = topmargin + txtBoxlineheight
                topmargin = topmargin + lineheight
                .Graphics.DrawString("Customer: " + Me.dtIndex.Rows(indx).Item("AccountName"), printfont, System.Drawing.Brushes.Black, leftmargin, topmargin)
                topmargin = topmargin + txtBoxlineheight
                start = New System.Drawing.Point(.MarginBounds.Left, topmargin)
                [end] = New System.Drawing.Point(.MarginBounds.Right, topmargin)
                .Graphics.DrawLine(Pens.Black, start, [end])
                topmargin = topmargin + lineheight
                Dim i As Integer
                For i = 0 To Me.dgvContracts.Columns.Count - 1
                    If Me.dgvContracts.Columns.Item(i).Visible = True Then
                        printcount += 1
                    End If
                Next
                colHeaderWidth = (.MarginBounds.Right - .MarginBounds.Left)
                colHeaderWidth = CInt(colHeaderWidth / printcount)
                Dim StrFormat As New StringFormat()
                StrFormat.Trimming = StringTrimming.EllipsisCharacter
                For i = 0 To Me.dgvContracts.Columns.Count - 1
                    If Me.dgvContracts.Columns.Item(i).Visible = True Then
                        Dim rectF As New RectangleF(leftmargin, topmargin, colHeaderWidth, lineheight)
                        .Graphics.DrawString(Me.dgvContracts.Columns.Item(i).HeaderText.ToString, printfont, System.Drawing.Brushes.Black, rectF, StrFormat)
                        leftmargin = leftmargin + colHeaderWidth
                    End If
                Next
                topmargin = topmargin + txtBoxlineheight
                leftmargin = e.MarginBounds.Left
                reportRowCount = CInt((e.MarginBounds.Bottom - 25 - topmargin) / (lineheight + lineheight))
                Dim i2 As Integer = 0
                Do While i2 < reportRowCount
                    If Me.lp = dgvContracts.Rows.Count Then Exit Do
                    For i = 0 To Me.dgvContracts.Columns.Count - 1
                        If Me.dgvContracts.Columns.Item(i).Visible = True Then
                            Dim rectF As New RectangleF(leftmargin, topmargin, colHeaderWidth, lineheight)
                            If i < dgvContracts.Columns.Count - 1 Then
                                StrFormat.Trimming = StringTrimming.EllipsisCharacter
                            Else
                                StrFormat.Trimming = StringTrimming.None
                            End If
                            If Me.dgvContracts.Rows.Item(Me.lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Me.dgvContracts.Rows.Item(Me.lp).Cells(i).FormattedValue.ToString <> "" Then
                                .Graphics.DrawString(DateTime.Parse(Me.dgvContracts.Rows.Item(Me.lp).Cells(i).FormattedValue.ToString).ToShortDateString, printfont, System.Drawing.Brushes.Black, rectF, StrFormat)
                            Else
                                .Graphics.DrawString(Me.dgvContracts.Rows.Item(Me.lp).Cells(i).FormattedValue.ToString, printfont, System.Drawing.Brushes.Black, rectF, StrFormat)
                            End If
                            leftmargin = leftmargin + colHeaderWidth
                        End If
                    Next
                    topmargin = topmargin + lineheight
                    topmargin = topmargin + lineheight
                    leftmargin = e.MarginBounds.Left
                    i2 += 1
                    Me.lp += 1
                Loop
                If Me.lp < Me.dgvContracts.Rows.Count Then
                    .HasMorePages = True
                Else
                    .HasMorePages = False
                End If
                start = New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
                [end] = New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
                .Graphics.DrawLine(Pens.Black, start, [end])
                Me.pc += 1
                .Graphics.DrawString("Page: " + Me.pc.ToString, printfont, System.Drawing.Brushes.Black, .MarginBounds.Right - 50, .MarginBounds.Bottom)
                .Graphics.DrawString(Me.dtIndex.Rows.Item(indx).Item("AccountID").ToString + "     Date Printed: " + Now.ToString + "  Printed by: " + My.Settings.UserName, printfont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds().Bottom)
                StrFormat.Dispose()
            End With
            bigfont.Dispose()
            txtBoxFont.Dispose()
            printfont.Dispose()
        Catch ex As Exception
            Dim errMsg As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(errMsg, ex.Message, True)
        End Try
    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        stdexcel()
    End Sub
    ''' <summary>
    ''' Hands the DataSource of the visible tab's grid, the DataTable bound by loadAddress or
    ''' loadContracts, to the shared Excel export; other tabs export nothing. Unlike stdprint, it
    ''' does not check for a selected account.
    ''' </summary>
    Private Sub stdexcel()
        Dim tab As System.Windows.Controls.TabItem = DirectCast(Me.TabControl1.SelectedItem, System.Windows.Controls.TabItem)
        If tab.Name.ToString = "TabPageDetails" Then
            Dim myPrint As New pmsPrintFunctions.ExcelPrintData
            myPrint.CopyToExcel(dgvAddresses.DataSource, "")
        ElseIf tab.Name.ToString = "TabPageContracts" Then
            Dim myPrint As New pmsPrintFunctions.ExcelPrintData
            myPrint.CopyToExcel(Me.dgvContracts.DataSource, "")
        End If
    End Sub
#End Region

#Region " additional taxes"
    ''' <summary>
    ''' Adds one tax code, chosen in frmAddTaxesDLG from the full list in dsDetails.Tables(4), with
    ''' the dialog's charged-amount controls hidden. The first code added to an empty list becomes
    ''' the account's own tax code and is saved through updateDetails; any later code is an
    ''' additional code saved on the server through addTaxes. The local row and combo item are added
    ''' first and removed again when the server call fails, so table and combo stay aligned.
    ''' </summary>
    Private Sub btnAddTaxes_Click(sender As Object, e As RoutedEventArgs)
        ' Tables(4) is the tax-code list handed to the dialog; with fewer tables there is nothing
        ' to choose from.
        If Me.dsDetails.Tables.Count < 5 Then Exit Sub
        Using dlg As New frmAddTaxesDLG
        dlg.dtTaxes = Me.dsDetails.Tables(4)

        dlg.ToolStripSeparator2.Visible = False
        dlg.lblTaxCharged.Visible = False
        dlg.Text = "Add Tax Codes"
        dlg.txtTaxCharged.Visible = False
        dlg.ShowDialog()
        If dlg.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If dlg.Cancel Then Exit Sub
            Dim indx As Integer = Me.cmbAccountIDs.SelectedIndex
            If indx < 0 Then Exit Sub
            ' A zero TaxCodeID from the dialog adds nothing.
            If dlg.TaxCodeID = 0 Then Exit Sub
            Dim dr As DataRow = Me.dtAddCodes.NewRow
            dr("TaxCodeID") = dlg.TaxCodeID
            dr("TaxCode") = dlg.TaxCode
            dr("TaxRate") = dlg.TaxRate
            Me.dtAddCodes.Rows.Add(dr)
            Me.dtAddCodes.AcceptChanges()
            Me.cmbTaxCode.Items.Add(dlg.TaxCode + "  " + dlg.TaxRate.ToString + "%")
            ' A count above 1 means row 0 already holds the account's own code, so this one is
            ' additional; e.g. a list holding one code plus the new one gives 2 items and a server
            ' add.
            If Me.cmbTaxCode.Items.Count > 1 Then
                If Not addTaxes(Me.dtIndex.Rows(indx).Item("AccountID"), dlg.TaxCodeID) Then
                    Me.dtAddCodes.Rows.RemoveAt(Me.dtAddCodes.Rows.Count - 1)
                    Me.cmbTaxCode.Items.RemoveAt(Me.cmbTaxCode.Items.Count - 1)
                End If
            ElseIf Me.cmbTaxCode.Items.Count = 1 Then
                ' updateDetails sends TaxCodeID from dtIndex, not from the combo, so the row must
                ' be changed before the call.
                Me.dtIndex.Rows(indx).Item("TaxCodeID") = dlg.TaxCodeID
                updateDetails()
            End If
            ' Reselects the first item, the account's own code.
            Me.cmbTaxCode.SelectedIndex = 0
        End If
        End Using
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Registers CodeID as an additional code for the account through the Isj remote interface;
    ''' this call passes 0 as the fourth argument, while the delete handler passes 1. Returns False
    ''' after logging when the call throws.
    ''' </summary>
    Private Function addTaxes(ByVal AccountID As Integer, ByVal CodeID As Integer) As Boolean
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim myControl As rem_gen.Isj = DirectCast(Activator.GetObject(GetType(rem_gen.Isj), locationURI), rem_gen.Isj)
            myControl.addCodesModify(3, AccountID, CodeID, 0, My.Settings.UserID, m_UserS)
            Return True
        Catch ex As Exception
            Dim errMsg As String = Me.Title + " ,  Error - unable to add codes "
            ErrorMsgWrite.WriteMsg(errMsg, ex.Message, True)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Deletes the selected tax code after confirmation. An additional code (index above 0) is
    ''' removed on the server and then from dtAddCodes and cmbTaxCode at the same index. Index 0,
    ''' the account's own code, is cleared by setting TaxCodeID to 0 and saving through
    ''' updateDetails; BalanceCache is then zeroed so that getAddTaxes rebuilds the list from the
    ''' server.
    ''' </summary>
    Private Sub btnDeleteAddTaxes_Click(sender As Object, e As RoutedEventArgs)
        Dim RetVal As String
        RetVal = MsgBox("Delete Tax Code?", vbOKCancel, Title)
        If RetVal = vbOK Then
            Try
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Dim indx As Integer = cmbAccountIDs.SelectedIndex
                If indx < 0 Then Exit Sub
                If cmbTaxCode.SelectedIndex < 0 Then Exit Sub
                If cmbTaxCode.SelectedIndex > 0 Then
                    Dim myControl As rem_gen.Isj = DirectCast(Activator.GetObject(GetType(rem_gen.Isj), locationURI), rem_gen.Isj)
                    ' The server call comes first; if it throws, the local row and combo item are
                    ' kept and the error is logged.
                    myControl.addCodesModify(3, dtIndex.Rows.Item(indx).Item("AccountID"), dtAddCodes.Rows.Item(cmbTaxCode.SelectedIndex).Item("TaxCodeID"), 1, My.Settings.UserID, m_UserS)
                    ' Delete followed by AcceptChanges removes the row from the table, so later
                    ' rows shift down by one exactly as the combo items do on RemoveAt.
                    dtAddCodes.Rows.Item(cmbTaxCode.SelectedIndex).Delete()
                    dtAddCodes.AcceptChanges()
                    cmbTaxCode.Items.RemoveAt(cmbTaxCode.SelectedIndex)
                    cmbTaxCode.SelectedIndex = 0
                ElseIf cmbTaxCode.SelectedIndex = 0 Then
                    dtIndex.Rows.Item(indx).Item("TaxCodeID") = 0
                    updateDetails()
                    Me.BalanceCache = 0
                    getAddTaxes()
                End If
            Catch ex As Exception
                Dim errMsg As String = Me.Title + " ,  Error - unable to delete tax code "
                ErrorMsgWrite.WriteMsg(errMsg, ex.Message, True)
            End Try
        End If
        e.Handled = True
    End Sub
#End Region
#Region " Delete Item "
    ''' <summary>
    ''' Deletes the selected account on the server after one confirmation, plus a second one when
    ''' Bal is not zero in either sign, through Math.Abs. The account stays in the page but is
    ''' marked: its AccountID in dtIndex becomes 0 and its combo text gets "*deleted".
    ''' </summary>
    Private Sub btnDeleteItem_Click(sender As Object, e As RoutedEventArgs)
        Dim RetVal As String
        RetVal = System.Windows.Forms.MessageBox.Show("Delete this account?", Me.Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If RetVal = vbOK Then
            Dim indx As Integer = Me.cmbAccountIDs.SelectedIndex
            If indx < 0 Then Exit Sub
            If Math.Abs(Me.dtIndex.Rows(indx).Item("Bal")) > 0 Then
                RetVal = System.Windows.Forms.MessageBox.Show("Balance not closed off. Delete anyway?", Me.Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
                If RetVal = vbCancel Then Exit Sub
            End If
            Try
                Dim myAdmin As rem_gen.IadminCustomer = DirectCast(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
                myAdmin.deleteRecordSL(Me.dtIndex.Rows(indx).Item("AccountID"), My.Settings.UserID, m_UserS)
            Catch ex As Exception
                Dim errMsg As String = Me.Title + " , Error  - unable to delete account "
                ErrorMsgWrite.WriteMsg(errMsg, ex.Message, True)
                Exit Sub
            End Try
            Me.dtIndex.Rows(indx).Item("AccountID") = 0
            ' lf 0 while the item text is replaced, so the selection handler does not reload;
            ' loadPage then runs explicitly with AccountID 0, which differs from the tab caches
            ' unless one of them already holds 0.
            lf = 0
            Me.cmbAccountIDs.Items.Item(indx) = Me.cmbAccountIDs.Items.Item(indx) + "*deleted"
            Me.cmbAccountIDs.SelectedIndex = indx
            Me.dtIndex.AcceptChanges()
            lf = 1
            Dim tab As System.Windows.Controls.TabItem = DirectCast(Me.TabControl1.SelectedItem, System.Windows.Controls.TabItem)
            loadPage(tab.Name.ToString)
        End If
        e.Handled = True
    End Sub
#End Region
#Region "update details"
    Private Sub btnUpdateDetails_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        updateDetails()
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Validates the detail fields, checks the name for duplicates locally and on the server, then
    ''' sends a one-row table of the edited fields and mirrors them into dtIndex. All checks run
    ''' before giving up, so every invalid field turns yellow with a tooltip at the same time;
    ''' backgrounds are reset to white first so that fields fixed since the last attempt lose the
    ''' highlight.
    ''' </summary>
    Private Sub updateDetails()
        ' adaptation of the admin page update proc.
        Dim indx As Integer = Me.cmbAccountIDs.SelectedIndex
        If indx < 0 Then Exit Sub

        ' check field contents are correct
        Me.txtCreditLimit.Background = System.Windows.Media.Brushes.White
        Me.cmbType.Background = System.Windows.Media.Brushes.White
        Me.cmbStatus.Background = System.Windows.Media.Brushes.White
        Me.cmbRegion.Background = System.Windows.Media.Brushes.White
        Me.cmbDefaultShipMethod.Background = System.Windows.Media.Brushes.White
        Me.cmbTaxCode.Background = System.Windows.Media.Brushes.White
        Me.txtDiscount.Background = System.Windows.Media.Brushes.White
        Dim OK As Boolean = True

        If verifyDecimal.valid(StripWhiteSpace.stripped(Me.txtCreditLimit.Text)) = False Then
            Me.txtCreditLimit.ToolTip = " Credit limit must be in a ##.00 format."
            Me.txtCreditLimit.Background = System.Windows.Media.Brushes.Yellow
            OK = False
        End If
        If verifyDecimalPercentage.valid(Me.txtDiscount.Text) = False Then
            Me.txtDiscount.ToolTip = " Percentage must be in a ##.00 format."
            Me.txtDiscount.Background = System.Windows.Media.Brushes.Yellow
            OK = False
        End If
        If Me.cmbType.SelectedIndex < 0 Then
            Me.cmbType.ToolTip = "Type must be selected."
            Me.cmbType.Background = System.Windows.Media.Brushes.Yellow
            OK = False
        End If
        ' A tax code has to be present.
        If Me.cmbTaxCode.SelectedIndex < 0 Then
            Me.cmbTaxCode.ToolTip = "Tax code must be selected."
            Me.cmbTaxCode.Background = System.Windows.Media.Brushes.Yellow
            OK = False
        End If
        If Me.cmbStatus.SelectedIndex < 0 Then
            Me.cmbStatus.ToolTip = "Status must be selected."
            Me.cmbStatus.Background = System.Windows.Media.Brushes.Yellow
            OK = False
        End If
        If Me.cmbRegion.SelectedIndex < 0 Then
            Me.cmbRegion.ToolTip = "Region must be selected."
            Me.cmbRegion.Background = System.Windows.Media.Brushes.Yellow
            OK = False
        End If

        If Me.cmbDefaultShipMethod.SelectedIndex < 0 Then
            Me.cmbDefaultShipMethod.ToolTip = "Ship method must be selected."
            Me.cmbDefaultShipMethod.Background = System.Windows.Media.Brushes.Yellow
            OK = False
        End If

        ' Local duplicate check: a case-insensitive match with any other row of the loaded page,
        ' e.g. "north supplies" against "North Supplies" on another row, blocks the save; the row
        ' being edited is skipped.
        For i = 0 To Me.dtIndex.Rows.Count - 1
            If String.Compare(Me.txtAccountNameUpdateable.Text, dtIndex.Rows.Item(i)("AccountName"), True) = 0 And i <> indx Then
                System.Windows.Forms.MessageBox.Show("Account Name already exists. ", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                OK = False
                Exit For
            End If
        Next
        If Me.txtAccountNameUpdateable.Text = "" Then
            System.Windows.Forms.MessageBox.Show("Customer name must be specified.", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            OK = False
        End If
        If OK = True Then
            Try
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                ' Server-side name check; it shows its own message when it returns False.
                If verifyAccNameDB(Me.dtIndex.Rows(indx).Item("AccountID")) = False Then Exit Try

                Dim dt As New DataTable
                ' Clone gives the dtIndex schema with no rows; only the editable columns are
                ' filled, and the rest keep their column defaults.
                dt = Me.dtIndex.Clone
                Dim dr As DataRow = dt.NewRow

                dr.Item("AccountName") = Me.txtAccountNameUpdateable.Text
                dr.Item("CustomerTypeID") = Me.cmbType.SelectedValue
                dr.Item("CustomerStatusID") = Me.cmbStatus.SelectedValue
                dr.Item("RegionID") = Me.cmbRegion.SelectedValue
                dr.Item("CreditLimit") = StripWhiteSpace.stripped(Me.txtCreditLimit.Text)
                dr.Item("ShipMethodID") = Me.cmbDefaultShipMethod.SelectedValue
                dr.Item("CustVatNo") = Me.txtTaxNo.Text
                ' TaxCodeID comes from dtIndex rather than cmbTaxCode, which is why the tax
                ' handlers change dtIndex before calling this method.
                dr.Item("TaxCodeID") = Me.dtIndex.Rows.Item(indx).Item("TaxCodeID")
                dr.Item("Discount") = Me.txtDiscount.Text
                dt.Rows.Add(dr)
                dt.AcceptChanges()

                ' Values are copied into dtIndex and rebound only after the server update, so a
                ' failed save leaves the cached row unchanged.
                If updateRecordDB(dt, Me.dtIndex.Rows(indx).Item("AccountID")) = False Then Exit Try
                updateIndex(indx)
                indexBinding()
            Catch ex As Exception
                Dim errMsg As String = Me.Title + " , Error  - unable to update Details "
                ErrorMsgWrite.WriteMsg(errMsg, ex.Message, True)
            End Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If ' OK = True
    End Sub
    ''' <summary>
    ''' Asks the server for accounts with the typed name and returns False only when the first match
    ''' belongs to another AccountID. No match, or a match on the account being edited, passes.
    ''' </summary>
    Private Function verifyAccNameDB(ByVal accountID As Integer) As Boolean
        Dim myCustomer As rem_gen.IadminCustomer = DirectCast(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
        Dim dt As New DataTable
        dt = myCustomer.verifyAccountName(Me.txtAccountNameUpdateable.Text, My.Settings.UserID, m_UserS).Copy
        If dt.Rows.Count > 0 Then
            If dt.Rows.Item(0)("AccountID") <> accountID Then
                System.Windows.Forms.MessageBox.Show("Customer Name already exists. ", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Writes the saved values into row k of dtIndex so that the page shows them without another
    ''' search, then rebuilds item k of cmbAccountIDs from the new name with the "Update" tag. lf is
    ''' 0 around the item replacement and reselection, so this does not trigger indexBinding and
    ''' loadPage; updateDetails calls indexBinding itself afterwards.
    ''' </summary>
    Private Sub updateIndex(ByVal k As Integer)
        Me.dtIndex.Rows.Item(k).Item("AccountName") = Me.txtAccountNameUpdateable.Text
        Me.dtIndex.Rows.Item(k).Item("CustomerTypeID") = Me.cmbType.SelectedValue
        Me.dtIndex.Rows.Item(k).Item("CustomerStatusID") = Me.cmbStatus.SelectedValue
        Me.dtIndex.Rows.Item(k).Item("CreditLimit") = Me.txtCreditLimit.Text
        Me.dtIndex.Rows.Item(k).Item("ShipMethodID") = Me.cmbDefaultShipMethod.SelectedValue
        Me.dtIndex.Rows.Item(k).Item("RegionID") = Me.cmbRegion.SelectedValue
        Me.dtIndex.Rows.Item(k).Item("CustVatNo") = Me.txtTaxNo.Text
        Me.dtIndex.Rows.Item(k).Item("Discount") = Me.txtDiscount.Text
        Dim indx As Integer = Me.cmbTaxCode.SelectedIndex
        Me.dtIndex.AcceptChanges()
        lf = 0
        Me.cmbAccountIDs.Items.Item(k) = cmbStringFormat.getItem(k, Me.dtIndex.Rows.Item(k)("AccountID"), Me.dtIndex.Rows.Item(k)("AccountName"), "Update")
        Me.cmbAccountIDs.SelectedIndex = k
        lf = 1
    End Sub
    ''' <summary>
    ''' Wraps a copy of the one-row table and the AccountID in dtDSParameters for the updateDetails
    ''' server call. It returns True whenever the call returns; a server failure reaches
    ''' updateDetails as an exception.
    ''' </summary>
    Private Function updateRecordDB(ByVal dt As DataTable, ByVal id As Integer) As Boolean
        Dim myAdmin As rem_gen.IadminCustomer = DirectCast(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
        Dim myData As New rem_gen.dtDSParameters
        myData.GeneralPurpose = dt.Copy
        myData.AccountID = id
        myAdmin.updateDetails(myData, My.Settings.UserID, m_UserS)
        Return True
    End Function
#End Region
#Region "Addresses"
    ''' <summary>
    ''' Skips the reload when the selected account's addresses are already loaded. With no
    ''' selection, loadAddress still runs, for AccountID 0.
    ''' </summary>
    Private Sub AddressesCheckIfLoaded()
        Dim indx As Integer = cmbAccountIDs.SelectedIndex
        If indx >= 0 Then
            If dtIndex.Rows(indx).Item("AccountID") = AddressesCache Then
                Exit Sub
            End If
        End If
        loadAddress()
    End Sub
    ''' <summary>
    ''' Loads addresses for the selected AccountID, or 0 with no selection, rebinds dgvAddresses,
    ''' restyles it and shows the record count. AddressesCache is set only for a real selection and
    ''' only after binding succeeds, so a failed load is retried next time.
    ''' </summary>
    Private Sub loadAddress()
        Dim ID As Integer
        Try
            Dim indx As Integer = cmbAccountIDs.SelectedIndex
            If indx >= 0 Then ID = dtIndex.Rows.Item(indx).Item("AccountID")
            Dim myAddresses As New Addresses
            Me.dtAddresses = myAddresses.loadAddress(ID, 3, My.Settings.UserID, m_UserS).Copy
            Me.dtAddresses.Columns("AddressTypeID").ColumnMapping = MappingType.Hidden
            Me.dtAddresses.Columns("AddressID").ColumnMapping = MappingType.Hidden
            dgvAddresses.DataSource = Me.dtAddresses
            setdgvAddresses_style()
            Me.lblAdrIndex.Text = "Records " + Me.dtAddresses.Rows.Count.ToString
            If indx >= 0 Then AddressesCache = dtIndex.Rows.Item(indx).Item("AccountID")

        Catch ex As Exception
            Dim errMsg As String = Me.Title + "- Error unable to load Addresses.   "
            ErrorMsgWrite.WriteMsg(errMsg, ex.Message, True)
        End Try
    End Sub
    Private Sub setdgvAddresses_style()
        With dgvAddresses
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .ReadOnly = True
            .RowsDefaultCellStyle.BackColor = Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .ForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' Set property values appropriate for row headers.
            .RowHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue

            ' Set property values appropriate for column headers.
            .ColumnHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver

        End With
    End Sub
    ''' <summary>
    ''' Opens the address editor for the selected account; users with UserType 0 are refused. The
    ''' dialog gets a copy of dtAddresses, so its edits reach this page only through loadAddress,
    ''' which runs when the dialog returns OK with Updated set.
    ''' </summary>
    Private Sub btnAddressDetails_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If My.Settings.UserType = 0 Then
            System.Windows.MessageBox.Show("You do not have permission for this action", Me.Title, MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        Dim indx As Integer = cmbAccountIDs.SelectedIndex
        If indx < 0 Then Exit Sub

        Dim dlg As New frmAdrDetailsDLG
        dlg.AccountID = Me.dtIndex.Rows.Item(indx).Item("AccountID")
        dlg.AccountName = Me.dtIndex.Rows.Item(indx).Item("AccountName")
        dlg.EntityType = 3
        dlg.dtAddresses = dtAddresses.Copy
        ' Maps the selected grid row to its DataRow and then to the row's position in the table,
        ' so pos is correct even when the grid is sorted differently from the table.
        If Me.dgvAddresses.SelectedRows.Count > 0 Then dlg.pos = dtAddresses.Rows.IndexOf(CType(Me.dgvAddresses.SelectedRows.Item(0).DataBoundItem, DataRowView).Row)

        dlg.ShowDialog()
        If dlg.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If dlg.Updated Then
                loadAddress()
            End If
        End If
        dlg.Dispose()
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Moving CurrentCell one row up also moves the full-row selection; nothing happens at the
    ''' first row or without a selection.
    ''' </summary>
    Private Sub btnPreviousAddress_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If Me.dgvAddresses.SelectedRows.Count > 0 Then
            If Me.dgvAddresses.SelectedRows.Item(0).Index > 0 Then
                Me.dgvAddresses.CurrentCell = Me.dgvAddresses.Rows.Item(Me.dgvAddresses.CurrentCell.RowIndex - 1).Cells(0)
            End If
        End If
        e.Handled = True
    End Sub
    Private Sub btnNextAddress_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If Me.dgvAddresses.SelectedRows.Count > 0 Then
            If Me.dgvAddresses.SelectedRows.Item(0).Index < Me.dgvAddresses.Rows.Count - 1 Then
                Me.dgvAddresses.CurrentCell = Me.dgvAddresses.Rows.Item(Me.dgvAddresses.CurrentCell.RowIndex + 1).Cells(0)
            End If
        End If
        e.Handled = True
    End Sub
    Private Sub btnPrintAddressLine_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If Me.dgvAddresses.SelectedRows.Count > 0 Then
            Using dlg As New frmAdrPrintDLG
            Dim indx As Integer = Me.cmbAccountIDs.SelectedIndex
            If indx < 0 Then Exit Sub
            dlg.AccountName = Me.dtIndex.Rows.Item(indx).Item("AccountName")
            dlg.Line1 = Me.dgvAddresses.SelectedRows.Item(0).Cells(1).Value
            dlg.Line2 = Me.dgvAddresses.SelectedRows.Item(0).Cells(2).Value
            dlg.Line3 = Me.dgvAddresses.SelectedRows.Item(0).Cells(3).Value
            dlg.Country = Me.dgvAddresses.SelectedRows.Item(0).Cells("Country").Value
            dlg.PostCode = Me.dgvAddresses.SelectedRows.Item(0).Cells("PostCode").Value
            dlg.Contact = Me.dgvAddresses.SelectedRows.Item(0).Cells("Contact").Value

            dlg.ShowDialog()
            If dlg.DialogResult = System.Windows.Forms.DialogResult.OK Then
            End If
            End Using
        End If
        e.Handled = True
    End Sub
#End Region
#Region "Contracts"
    ''' <summary>
    ''' Same cache test as AddressesCheckIfLoaded, using ContractsCache.
    ''' </summary>
    Private Sub ContractsCheckIfLoaded()
        Dim indx As Integer = cmbAccountIDs.SelectedIndex
        If indx >= 0 Then
            If dtIndex.Rows(indx).Item("AccountID") = ContractsCache Then Exit Sub
        End If
        loadContracts()
    End Sub
    ''' <summary>
    ''' Fetches the selected account's contracts, or those for AccountID 0 with no selection, with
    ''' entity "SL", then rebinds dgvContracts and refreshes the row label. ContractsCache is
    ''' updated only when the load succeeds and an account is selected.
    ''' </summary>
    Private Sub loadContracts()
        dtContracts.Clear()
        Dim ID As Integer
        Dim indx As Integer = cmbAccountIDs.SelectedIndex
        If indx >= 0 Then ID = dtIndex.Rows.Item(indx).Item("AccountID")
        Try
            Dim myAdmin As rem_gen.IadminCustomer = DirectCast(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
            Dim dsparam As New rem_gen.glExtTransactionsdata
            dsparam.AccountID = ID
            dsparam.strEntity = "SL"
            Me.dtContracts = myAdmin.loadContracts(dsparam, My.Settings.UserID, m_UserS).Copy
            Me.dtContracts.Columns("TransactionID").ColumnMapping = MappingType.Hidden
            Me.dtContracts.Columns("StatusID").ColumnMapping = MappingType.Hidden
            Me.dgvContracts.DataSource = Me.dtContracts
            If indx >= 0 Then ContractsCache = ID
            dgContractCaptionText()
        Catch ex As Exception
            Dim strS As String = Me.Title + " , Error  - unable to load supplier contracts. " + ex.Message
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Switches off column auto-generation and adds eleven fixed columns bound by DataPropertyName,
    ''' so other table columns never show. Because it appends columns it has to run only once;
    ''' Page_Loaded calls it before any contracts are bound.
    ''' </summary>
    Private Sub setdgvContracts_style()
        With dgvContracts
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .ReadOnly = True
            .RowsDefaultCellStyle.BackColor = Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .ForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' Set property values appropriate for row headers.
            .RowHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
            ' Set property values appropriate for column headers.
            .ColumnHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver

            Dim ContractNo As New DataGridViewTextBoxColumn
            ContractNo.DataPropertyName = "ContractNo"
            ContractNo.HeaderText = "ContractNo"
            .Columns.Add(ContractNo)

            Dim ItemNumber As New DataGridViewTextBoxColumn
            ItemNumber.DataPropertyName = "ItemNumber"
            ItemNumber.HeaderText = "ItemNumber"
            .Columns.Add(ItemNumber)

            Dim dtxtCol As New DataGridViewTextBoxColumn
            dtxtCol.DataPropertyName = "Description"
            dtxtCol.HeaderText = "Description"
            ' In Fill mode columns share the width by FillWeight, which defaults to 100, so
            ' Description gets 1.75 times a default column's share.
            dtxtCol.FillWeight = 175
            .Columns.Add(dtxtCol)

            Dim UnitPrice As New DataGridViewTextBoxColumn
            UnitPrice.DataPropertyName = "UnitPrice"
            UnitPrice.HeaderText = "UnitPrice"
            UnitPrice.DefaultCellStyle.Format = "N2"
            .Columns.Add(UnitPrice)

            Dim Unit As New DataGridViewTextBoxColumn
            Unit.DataPropertyName = "Unit"
            Unit.HeaderText = "Unit"
            Unit.Width = 55
            .Columns.Add(Unit)

            Dim Leadtime As New DataGridViewTextBoxColumn
            Leadtime.DataPropertyName = "LeadTime"
            Leadtime.HeaderText = "Lead Time"
            Leadtime.Width = 65
            .Columns.Add(Leadtime)

            Dim datefrom As New DataGridViewTextBoxColumn
            datefrom.DataPropertyName = "EffectiveFrom"
            datefrom.HeaderText = "Effective From"
            ' Format "d" shows EffectiveFrom as a short date; EffectiveTill has no format and uses
            ' the cell default.
            datefrom.DefaultCellStyle.Format = "d"
            .Columns.Add(datefrom)

            Dim tillDate As New DataGridViewTextBoxColumn
            tillDate.DataPropertyName = "EffectiveTill"
            tillDate.HeaderText = "Effective Till"
            .Columns.Add(tillDate)

            Dim minQty As New DataGridViewTextBoxColumn
            minQty.DataPropertyName = "MinQty"
            minQty.HeaderText = "MinQty"
            .Columns.Add(minQty)

            Dim NotesC As New DataGridViewTextBoxColumn
            NotesC.DataPropertyName = "Notes"
            NotesC.HeaderText = "Notes"
            NotesC.Width = 125
            .Columns.Add(NotesC)

            Dim StatusC As New DataGridViewTextBoxColumn
            StatusC.DataPropertyName = "Status"
            StatusC.HeaderText = "Status"
            StatusC.Width = 70
            .Columns.Add(StatusC)

        End With
        ' Each column is also made read-only individually, in addition to the grid's ReadOnly
        ' setting.
        For Each myColumn In dgvContracts.Columns
            myColumn.ReadOnly = True
        Next
    End Sub
    ''' <summary>
    ''' Shows the 1-based position of the selected contract out of all loaded. With no selected row,
    ''' indx stays -1 and the label reads e.g. "Row 0 of 12".
    ''' </summary>
    Private Sub dgContractCaptionText()
        Dim indx As Integer = -1
        If Me.dgvContracts.SelectedRows.Count > 0 Then indx = Me.dgvContracts.SelectedRows.Item(0).Index
        Me.lblConIndex.Text = "Row " + (indx + 1).ToString + " of " + dtContracts.Rows.Count.ToString
    End Sub
    ''' <summary>
    ''' Steps the contract selection up one row and refreshes the label; nothing happens at the
    ''' first row or without a selection.
    ''' </summary>
    Private Sub btnPreviousContract_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If Me.dgvContracts.SelectedRows.Count > 0 Then
            If Me.dgvContracts.SelectedRows.Item(0).Index > 0 Then
                Me.dgvContracts.CurrentCell = Me.dgvContracts.Rows.Item(Me.dgvContracts.CurrentCell.RowIndex - 1).Cells(0)
                dgContractCaptionText()
            End If
        End If
        e.Handled = True
    End Sub
    Private Sub btnNextContract_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If Me.dgvContracts.SelectedRows.Count > 0 Then
            If Me.dgvContracts.SelectedRows.Item(0).Index < Me.dgvContracts.Rows.Count - 1 Then
                Me.dgvContracts.CurrentCell = Me.dgvContracts.Rows.Item(Me.dgvContracts.CurrentCell.RowIndex + 1).Cells(0)
                dgContractCaptionText()
            End If
        End If
        e.Handled = True
    End Sub
    ''' <summary>
    ''' A click can change the selected row, so the label is refreshed on each click.
    ''' </summary>
    Private Sub dgvContracts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvContracts.Click
        dgContractCaptionText()
    End Sub
    ''' <summary>
    ''' Opens the contract editor for the selected account with a copy of dtContracts, the selected
    ''' row's table position and the account's currency symbol; UserType 0 is refused. On OK the
    ''' dialog's records replace dtContracts and are rebound directly without a server reload, and
    ''' ContractsCache keeps its value.
    ''' </summary>
    Private Sub btnContractDetails_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If My.Settings.UserType = 0 Then
            System.Windows.MessageBox.Show("You do not have permission for this action", Me.Title, MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        Dim indx As Integer = cmbAccountIDs.SelectedIndex
        If indx < 0 Then Exit Sub
        Dim dlg As New frmcuContractsDLG
        dlg.UserID = My.Settings.UserID
        dlg.AccountID = Me.dtIndex.Rows.Item(indx).Item("AccountID")
        dlg.dtRecords = dtContracts.Copy
        dlg.Text = "Contract Prices for " + Me.dtIndex.Rows.Item(indx).Item("AccountName")
        dlg.dgCurrentContracts.CaptionText = "Current Contracts"
        If Me.dgvContracts.SelectedRows.Count > 0 Then dlg.Pos = dtContracts.Rows.IndexOf(CType(Me.dgvContracts.SelectedRows.Item(0).DataBoundItem, DataRowView).Row)
        dlg.CurrencySymbol = Me.dtIndex.Rows.Item(indx).Item("CurrencySymbol")

        dlg.ShowDialog()
        If dlg.DialogResult = System.Windows.Forms.DialogResult.OK Then
            Me.dtContracts.Clear()
            Me.dtContracts = dlg.dtRecords.Copy
            Me.dgvContracts.DataSource = Me.dtContracts
        End If
        dlg.Dispose()
        dgContractCaptionText()
        e.Handled = True
    End Sub
#End Region
    Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub
    ''' <summary>
    ''' Puts the current account's key at the top of the history, AccountID or name according to
    ''' chkSearchBy, the same key findIndex expects. It then writes up to 25 entries to the file
    ''' read by loadSearchHistory and stores the search mode in the registry. File errors are
    ''' ignored so that unloading carries on.
    ''' </summary>
    Private Sub saveIndexes()
        Try
            Dim searchEntry As String = "0"
            Dim indx As Integer = Me.cmbAccountIDs.SelectedIndex
            If indx >= 0 Then
                If Me.chkSearchBy.IsChecked = False Then
                    searchEntry = dtIndex.Rows.Item(indx).Item("AccountID")
                ElseIf Me.chkSearchBy.IsChecked = True Then
                    searchEntry = dtIndex.Rows(indx).Item("AccountName")
                End If
                If Me.cmbSearchIndex.Items.Contains(searchEntry) Then Me.cmbSearchIndex.Items.Remove(searchEntry)
                cmbSearchIndex.Items.Insert(0, searchEntry)
            End If
            indx = 0
            If Me.cmbSearchIndex.Items.Count > 0 Then
                Dim sw As New System.IO.StreamWriter(My.Application.Info.DirectoryPath + "\" + Me.Name + "index99.txt", False)
                For Each itm As String In Me.cmbSearchIndex.Items
                    ' Entries that fail the itm > "" test are not written, yet they still count
                    ' toward the limit of 25.
                    If itm > "" Then sw.WriteLine(itm)
                    indx += 1
                    If indx = 25 Then Exit For
                Next
                sw.Close()
            End If
        Catch ex As Exception
        End Try
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            ' CInt(True) is -1 in Visual Basic, so "-1" or "0" is stored, which Page_Loaded turns
            ' back into the checkbox state.
            Dim myvalue As Integer = CInt(Me.chkSearchBy.IsChecked)
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)
            If Not regKey Is Nothing Then
                regKey.SetValue("filter", myvalue.ToString)
                regKey.Close()
            Else
                ' did not exist
                Dim softKey, curKey As Microsoft.Win32.RegistryKey
                ' Creates the missing subkeys under the current user's Software key; CreateSubKey
                ' also opens a subkey that already exists.
                softKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                curKey = softKey.CreateSubKey("Beltevex")
                regKey = curKey.CreateSubKey(Me.Name)
                regKey.SetValue("filter", myvalue.ToString)
                regKey.Close()
                curKey.Close()
                softKey.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
