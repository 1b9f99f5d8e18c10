' Supplier account maintenance page: it searches supplier accounts on a remote server, keeps one
' page of results in dtIndex with matching items in cmbAccountIDs, and binds the selected row to
' the detail controls. Searches go through findIndex and paging through loadNext. Both replace
' dtIndex, rebuild the account list while lf is 0, then bind the row and load the open tab's data
' (addresses or contracts, plus tax codes) through loadPage. Lookup tables are fetched once, and
' tab data is cached by AccountID, so switching tabs doesn't refetch. Edits, tax-code changes and
' account deletion go to remote services through proxies built from locationURI, and are then
' applied to dtIndex in place. Search history and the search-by-name checkbox are kept in a text
' file beside the executable and in a per-user registry key; they are saved on OK and on unload
' and restored on load.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO.Path
Imports System.IO
Imports System.Configuration
Imports System.Drawing
Imports System.Windows.Forms
Imports SharedFunctions
Imports SharedFunctions.verifyDecimal
Imports SharedFunctions.verifychars
Imports SharedFunctions.RegionaldateTime
Imports TabItem = System.Windows.Controls.TabItem
Imports System.Windows.Navigation
Imports Key = System.Windows.Input.Key

Imports rem_gen
Imports rem_gen.adminstratordata
Imports rem_gen.dtDSParameters

#End Region

Partial Public Class su_admin_page

#Region "Declarations"
    ''' <summary>
    ''' dtIndex holds the current page of search results. Row i always matches item i of
    ''' cmbAccountIDs, because findIndex and loadNext rebuild both together, and every handler reads
    ''' dtIndex.Rows(cmbAccountIDs.SelectedIndex).
    ''' </summary>
    Dim dtIndex As New DataTable
    ''' <summary>
    ''' dtAddCodes holds the selected account's tax codes, in the same order as the cmbTaxCode items
    ''' (see getAddTaxes).
    ''' </summary>
    Dim dtAddCodes As New DataTable
    ''' <summary>
    ''' dsDetails holds the supplier lookup tables fetched once by attributesDB. They are read by
    ''' position: 0 types, 1 statuses, 3 tax codes, 4 regions.
    ''' </summary>
    Public dsDetails As New DataSet
    ''' <summary>
    ''' Passed together with My.Settings.UserID on every remote call this page makes.
    ''' </summary>
    Dim m_UserS As String
    Dim dtAddressTypes As New DataTable
    Dim dtAddresses As New DataTable
    Dim dtContracts As New DataTable
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' lf is set to 0 while the account or history lists are rebuilt and back to 1 afterwards; the
    ''' selection handlers and loadPage return at once while it is 0. lp is the next grid row to
    ''' print and pc the number of pages printed so far; both are reset before each print job and
    ''' carried across PrintPage calls.
    ''' </summary>
    Dim lf, lp, pc As Integer
    ''' <summary>
    ''' AddressesCache and ContractsCache hold the AccountID whose addresses or contracts are
    ''' currently loaded. When the selected account matches, that tab isn't fetched again.
    ''' </summary>
    Dim AddressesCache As Integer = 0
    Dim ContractsCache As Integer = 0
    ''' <summary>
    ''' Holds the AccountID whose tax codes are currently in dtAddCodes and cmbTaxCode. Setting it
    ''' to 0 forces getAddTaxes to reload.
    ''' </summary>
    Dim BalanceCache As Integer
    ''' <summary>
    ''' Lookup data fetched once by oeAttributesDB; its table 1 feeds the ship method list.
    ''' </summary>
    Dim dsoeAttributesCache As New DataSet
    Dim dtImport As New DataTable
#End Region

#Region "Initialise"

    ''' <summary>
    ''' Set this before the page loads, since the remote calls made from Page_Loaded already pass
    ''' m_UserS.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The order matters. The lookup lists are bound before any account row is bound to them, the
    ''' contracts grid gets its fixed columns once, and the search history is read before the
    ''' default search so the most recent entry can be repeated. The saved search mode is restored
    ''' from the registry before findIndex runs, so the first search uses the same ID or name mode
    ''' as the last session.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        statBarSettings()
        detailsSectionLoad()
        setdgvContracts_style()
        loadSearchHistory()

        Try
            ' If the lookup tables can't be loaded, the page stops here without searching, and the
            ' account list stays empty.
            If detailsSectionLoad() = False Then Exit Sub

            Try
                ' The key is opened read-only. A missing key leaves the checkbox as designed, and
                ' any registry error is swallowed so loading continues.
                Dim usk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If Not usk Is Nothing Then
                    ' saveIndexes stores CInt(IsChecked) as text, so a checked box is stored as
                    ' "-1". That string converts to -1 here, and CBool(-1) is True. An absent
                    ' value gives 0, which is unchecked.
                    Dim i As Integer = usk.GetValue("filter", 0)
                    chkSearchBy.IsChecked = CBool(i)
                    usk.Close()
                End If
            Catch exp As Exception
                Dim exp1 As Exception = exp
            End Try

            Dim DefaultValue As String = "0"
            ' loadSearchHistory has already filled the history, so the most recent search is repeated.
            ' With no history the search runs for "0".
            If cmbSearchIndex.Items.Count > 0 Then DefaultValue = cmbSearchIndex.Items(0).ToString
            ' lf starts at 0 as the Integer default, which keeps the selection handlers inert
            ' during loading. Setting it to 1 here enables them for the rest of the page's life.
            lf = 1
            findIndex(DefaultValue)
            e.Handled = True

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to load form  ", ex.Message, True)
        End Try

    End Sub

    Private Sub statBarSettings()

        'apply transaction setting to screen
        Try


        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & "  Error - unable to apply settngs  ", ex.Message, True)
        End Try

    End Sub

#End Region

#Region "Menu"

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim admDlg As New frmAdmin
        Dim dlgbox As DialogResult = admDlg.ShowDialog()
        If dlgbox = Windows.Forms.DialogResult.OK Then
        End If
        admDlg.Dispose()

    End Sub

    ''' <summary>
    ''' Returns to the previous journal entry when there is one. A page reached with no back history
    ''' navigates to HomePage.xaml instead.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
                nav.Navigate(New System.Uri("HomePage.xaml", System.UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim aboutfrm As New frmAbout

        aboutfrm.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    ''' <summary>
    ''' New Uri(String) accepts only an absolute URI, so a relative manualURL throws and is reported
    ''' by the catch. In this Navigate overload the second argument is passed as navigation state,
    ''' and True asks the navigation service to sandbox external content.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
            nav.Navigate(New System.Uri(My.Settings.manualURL), System.UriKind.Absolute, True)
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to load help file url ", ex.Message, True)
        End Try
    End Sub

#End Region

#Region "Page Level"

    ''' <summary>
    ''' Saves the search history and search mode first, then leaves the page the same way the Close
    ''' menu does.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            saveIndexes()
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
                nav.Navigate(New System.Uri("HomePage.xaml", System.UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to close ", ex.Message, True)
        End Try

    End Sub


#End Region

#Region "Supplier Details"

    ''' <summary>
    ''' Each line of the history file becomes one cmbSearchIndex item, in file order. saveIndexes
    ''' writes the newest search first, so item 0 is the most recent. A missing or unreadable file
    ''' is only reported, and the list stays empty.
    ''' </summary>
    Private Sub loadSearchHistory()
        Try
            Dim sr As New StreamReader(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", True)
            Do While sr.Peek <> -1
                cmbSearchIndex.Items.Add(sr.ReadLine())
            Loop
            sr.Close()
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - Unable to read saved values ", ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the lookup tables only while dsDetails has none, so repeated calls reach the server
    ''' once per page. Activator.GetObject only builds a remoting proxy for locationURI; the server
    ''' is contacted when loadSuppAttributes is called, and .Copy gives the page its own DataSet.
    ''' </summary>
    Private Sub attributesDB()


        If dsDetails.Tables.Count = 0 Then
            Dim adm As Iadministration = CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            dsDetails = adm.loadSuppAttributes(My.Settings.UserID, m_UserS).Copy
        End If

    End Sub

    ''' <summary>
    ''' SelectionChanged is a bubbling routed event in WPF. Marking it handled in each lookup combo
    ''' keeps handlers on enclosing elements, which also see SelectionChanged from any nested
    ''' selector, from running for a lookup change.
    ''' </summary>
    Private Sub cmbType_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub cmbStatus_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub cmbRegion_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub cmbCurrency_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub cmbTaxCode_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub cmbDefaultShipMethod_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Binds the three supplier lookup combos to views of dsDetails, then fills the ship method
    ''' list. Each SelectedValuePath names the ID column that indexBinding later assigns from
    ''' dtIndex, so setting cmbType.SelectedValue to a SupplierTypeID selects the matching row.
    ''' Returns False if the fetch or any table index fails, which stops Page_Loaded.
    ''' </summary>
    Private Function detailsSectionLoad() As Boolean
        Try
            attributesDB()

            cmbType.SelectedValuePath = "SupplierTypeID"
            cmbType.DisplayMemberPath = "SupplierType"
            cmbType.ItemsSource = dsDetails.Tables(0).DefaultView

            cmbStatus.DisplayMemberPath = "SupplierStatus"
            cmbStatus.SelectedValuePath = "SupplierStatusID"
            cmbStatus.ItemsSource = dsDetails.Tables(1).DefaultView

            cmbRegion.SelectedValuePath = "RegionID"
            cmbRegion.DisplayMemberPath = "Region"
            cmbRegion.ItemsSource = dsDetails.Tables(4).DefaultView

            loadoeAttributes()

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to load supplier attributes ", ex.Message, True)
            Return False

        End Try

        Return True
    End Function

    ''' <summary>
    ''' Searches the tax code table (table 3) row by row for the account's TaxCodeID and returns the
    ''' first matching row index. When no row matches or reading fails, it shows "Tax code not
    ''' defined" and returns -1. For example, an account with TaxCodeID 7 and no row 7 gets the
    ''' message each time its codes load.
    ''' </summary>
    Private Function taxCodeRowIndex(ByVal taxCodeID As Integer) As Integer
        Try
            For i As Integer = 0 To dsDetails.Tables(3).Rows.Count - 1
                If dsDetails.Tables(3).Rows(i)("TaxCodeID") = taxCodeID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable get tax code", ex.Message, True)
        End Try

        MessageBox.Show("Tax code not defined", Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Return -1
    End Function

    ''' <summary>
    ''' Uses the same fetch-once pattern as attributesDB, for the ship method lookups.
    ''' </summary>
    Private Sub oeAttributesDB()


        If dsoeAttributesCache.Tables.Count = 0 Then
            Dim adm As Iadministration = CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            dsoeAttributesCache = adm.oeAttributesload(My.Settings.UserID, m_UserS).Copy
        End If

    End Sub

    Private Sub loadoeAttributes()

        Try
            oeAttributesDB()

            cmbDefaultShipMethod.SelectedValuePath = "ShipMethodID"
            cmbDefaultShipMethod.DisplayMemberPath = "ShipMethod"
            cmbDefaultShipMethod.ItemsSource = dsoeAttributesCache.Tables(1).DefaultView

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable load oe attributes ", ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the selected dtIndex row into the detail controls. Credit limit and tax number are
    ''' blanked first, so if a column read throws they stay empty instead of showing the previous
    ''' account's values. Returns True only after every field is set; with no selection it leaves
    ''' before the Try and returns the default False.
    ''' </summary>
    Private Function indexBinding() As Boolean

        txtCreditLimit.Text = ""
        txtTaxNo.Text = ""

        lblRowCount.Text = "Row 0 of 0"

        Dim accindex As Integer = cmbAccountIDs.SelectedIndex

        If accindex < 0 Then Exit Function

        Try

            ' Row and Count are read from the server's result rather than worked out from the
            ' page.
            lblRowCount.Text = "Row " & dtIndex.Rows(accindex)("Row").ToString & " of " & dtIndex.Rows(accindex)("Count").ToString

            txtAccountNameUpdateable.Text = dtIndex.Rows(accindex)("AccountName")

            cmbType.SelectedValue = dtIndex.Rows(accindex)("SupplierTypeID")
            cmbStatus.SelectedValue = dtIndex.Rows(accindex)("SupplierStatusID")
            cmbRegion.SelectedValue = dtIndex.Rows(accindex)("RegionID")

            txtCreditLimit.Text = dtIndex.Rows(accindex)("CreditLimit")

            cmbDefaultShipMethod.SelectedValue = dtIndex.Rows(accindex)("ShipMethodID")

            txtTaxNo.Text = dtIndex.Rows(accindex)("TaxNo")

            ' For example, with Prefix P, CurrencySymbol S and Bal 1234.5, the label reads
            ' "Balance: P S 1,234.50" in an English culture. N2 always shows two decimals and
            ' group separators.
            lblBalance.Text = "Balance: " + dtIndex.Rows(accindex)("Prefix") + " " + dtIndex.Rows(accindex)("CurrencySymbol") + " " + CDec(dtIndex.Rows(accindex)("Bal")).ToString("N2")
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to read account index  ", ex.Message, True)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Fetches the accounts before the first row (dir 0) or after the last row (dir 1) of the
    ''' current page. The key is AccountID, or AccountName when search by name is checked. Only a
    ''' non-empty result replaces dtIndex; otherwise the page and selection stay as they are. For
    ''' example, with accounts 101 to 150 loaded, Next at 150 sends AccountID 150 with dir 1 and
    ''' selects the first row returned.
    ''' </summary>
    Private Function loadNext(ByVal dir As Integer) As Boolean
        'dir 0 previous 1 next
        Dim dt As DataTable

        Try

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim adm As IadminSupplier = CType(Activator.GetObject(GetType(IadminSupplier), locationURI), IadminSupplier)
            dt = New DataTable

            Dim accindex As Integer = cmbAccountIDs.SelectedIndex
            ' With nothing selected there is no current page to step from.
            If accindex < 0 Then Exit Function

            If dir = 0 Then
                accindex = 0
            Else
                accindex = cmbAccountIDs.Items.Count - 1
            End If

            If chkSearchBy.IsChecked = False Then
                dt = adm.indexNext(dtIndex.Rows(accindex)("AccountID"), dir, 0, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = True Then
                dt = adm.indexNext(dtIndex.Rows(accindex)("AccountName"), dir, 1, My.Settings.UserID, m_UserS).Copy
            End If

            If dt.Rows.Count > 0 Then
                lf = 0
                dtIndex.Clear()
                dtIndex = dt.Copy
                Dim drv As DataRow
                Dim cnt As Integer
                ' lf is 0 while the list is rebuilt, so clearing and adding items doesn't run
                ' cmbAccountIDs_SelectionChanged against a half-filled list.
                cmbAccountIDs.Items.Clear()
                For Each drv In dt.Rows
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(cnt, drv("AccountID"), drv("AccountName").ToString, ""))
                    cnt += 1
                Next
                ' lf is back at 1 before the selection is set, so the assignments below raise the
                ' selection handler, which binds the row and loads the tab. Stepping back selects
                ' the last row of the earlier page, so the selection lands next to where it was;
                ' stepping forward selects the first row.
                lf = 1
                If dir = 1 Then cmbAccountIDs.SelectedIndex = 0
                If dir = 0 Then cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1
                dtIndex.AcceptChanges()
            End If

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to load index ", ex.Message, True)
            Return False
        End Try

        Return True

    End Function

#End Region

#Region "Search Index"

    Private Sub btnIndexFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        findIndex(cmbSearchIndex.Text)
    End Sub

    Private Sub cmbSearchIndex_Keydown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' Return or Escape in the history box runs the search for its text.
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Return Then
            findIndex(cmbSearchIndex.Text)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The guard stops a new search when findIndex itself inserts and removes history items, which
    ''' can change this combo's selection.
    ''' </summary>
    Private Sub cmbSearchIndex_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If lf = 0 Then Exit Sub
        If e.AddedItems.Count > 0 Then findIndex(e.AddedItems(0).ToString)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Binds the new row and loads the open tab's data. It is skipped while lf is 0; in that case
    ''' the caller does both itself after the rebuild.
    ''' </summary>
    Private Sub cmbAccountIDs_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        indexBinding()
        Dim seltabitem As TabItem = CType(TabControl1.SelectedItem, System.Windows.Controls.TabItem)
        loadPage(seltabitem.Name.ToString)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Searches with the text typed in the account box, in the same ID or name mode as the history
    ''' box.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        findIndex(cmbAccountIDs.Text)
    End Sub

    Private Sub cmbAccountIDs_Keydown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Return Then
            findIndex(cmbAccountIDs.Text)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Searches by AccountName when chkSearchBy is checked; otherwise it searches by AccountID and
    ''' rejects non-numeric input before any server call. A hit replaces dtIndex, moves the search
    ''' text to the top of the history, rebuilds the account list and selects its first row. An
    ''' empty result shows "Account not found." and keeps the previous page.
    ''' </summary>
    Private Sub findIndex(ByVal FindString As String)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim dt As DataTable
        Try
            Dim adm As IadminSupplier = CType(Activator.GetObject(GetType(IadminSupplier), locationURI), IadminSupplier)
            dt = New DataTable

            If chkSearchBy.IsChecked = True Then
                dt = adm.indexFind(1, FindString, 1, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = False Then
                If IsNumeric(FindString) = False Then
                    MessageBox.Show("Value must be a whole number", "Index Search", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                    Exit Sub
                End If
                dt = adm.indexFind(0, FindString, 1, My.Settings.UserID, m_UserS).Copy
            End If

            If dt.Rows.Count > 0 Then

                dtIndex.Clear()
                dtIndex = dt.Copy
                lf = 0
                ' Removing before inserting keeps each search text in the list once. Repeating
                ' "120" moves it from wherever it was to position 0.
                If cmbSearchIndex.Items.Contains(FindString) Then cmbSearchIndex.Items.Remove(FindString)
                cmbSearchIndex.Items.Insert(0, FindString)
                cmbSearchIndex.Text = ""


                cmbAccountIDs.Items.Clear()
                Dim cnt As Integer
                For cnt = 0 To dtIndex.Rows.Count - 1
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(cnt, dtIndex.Rows(cnt)("AccountID"), dtIndex.Rows(cnt)("AccountName"), "Index"))
                Next

                If cmbAccountIDs.Items.Count > 0 Then cmbAccountIDs.SelectedIndex = 0
                lf = 1

                ' The selection above was made while lf was 0, so the handler didn't bind
                ' anything. Binding and loading the tab are done explicitly here.
                indexBinding()
                Dim seltabitem As TabItem = CType(TabControl1.SelectedItem, System.Windows.Controls.TabItem)
                loadPage(seltabitem.Name.ToString)

            Else
                MessageBox.Show("Account not found.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If


        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to find value ", ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Moves up one row within the current page; at the first row it fetches the preceding accounts
    ''' instead. With nothing selected (index -1) neither branch runs.
    ''' </summary>
    Private Sub btnIndexPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If cmbAccountIDs.SelectedIndex > 0 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex - 1
        ElseIf cmbAccountIDs.SelectedIndex = 0 Then
            loadNext(0)
        End If

    End Sub

    ''' <summary>
    ''' Moves down one row; at the last row it fetches the following accounts. With an empty list,
    ''' SelectedIndex -1 equals Count - 1, and loadNext returns at once because nothing is selected.
    ''' </summary>
    Private Sub btnIndexNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cmbAccountIDs.SelectedIndex < cmbAccountIDs.Items.Count - 1 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex + 1
        ElseIf cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1 Then
            loadNext(1)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds dtAddCodes and cmbTaxCode for the selected account unless they already hold that
    ''' AccountID's codes. The additional codes come from the server, and the account's own code,
    ''' looked up in the tax table, is placed in front of them. BalanceCache is set only after the
    ''' list is built, so a failure leaves the cache unchanged and the next call tries again.
    ''' </summary>
    Private Sub getAddTaxes()

        Dim idxAccountID As Integer = cmbAccountIDs.SelectedIndex
        If idxAccountID < 0 Then Exit Sub

        Try

            If BalanceCache = dtIndex.Rows(idxAccountID)("AccountID") Then Exit Sub

            Dim gl As New glGetData
            dtAddCodes.Clear()
            dtAddCodes = gl.AdditionalTaxes(dtIndex.Rows(idxAccountID)("AccountID"), 2, My.Settings.UserID, m_UserS).Copy

            ' taxCodeRowIndex returns -1 when the account's TaxCodeID is not in the tax table. In that case
            ' no leading row is inserted and the list holds only the additional codes.
            Dim dr As Integer = taxCodeRowIndex(dtIndex.Rows(idxAccountID)("TaxCodeID"))
            If dr >= 0 Then

                Dim drv As DataRow = dtAddCodes.NewRow
                drv("TaxCodeID") = dsDetails.Tables(3).Rows(dr)("TaxCodeID")
                drv("TaxCode") = dsDetails.Tables(3).Rows(dr)("TaxCode")
                drv("TaxRate") = dsDetails.Tables(3).Rows(dr)("TaxRate")
                ' The account's own tax code is always row 0 of dtAddCodes, followed by the
                ' additional codes. cmbTaxCode items are built in the same order, so an item index
                ' is also a row index in dtAddCodes. Adding and deleting rely on this.
                dtAddCodes.Rows.InsertAt(drv, 0)
                dtAddCodes.AcceptChanges()

            End If

            cmbTaxCode.Items.Clear()
            Dim cnt As Integer
            For cnt = 0 To dtAddCodes.Rows.Count - 1
                cmbTaxCode.Items.Add(dtAddCodes.Rows(cnt)("TaxCode") + "  " + dtAddCodes.Rows(cnt)("TaxRate").ToString + "%")
            Next
            If cmbTaxCode.Items.Count > 0 Then cmbTaxCode.SelectedIndex = 0

            BalanceCache = dtIndex.Rows(idxAccountID)("AccountID")

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & ",  Error - unable to load tax codes ", ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the newly opened tab's data; nothing happens while the lists are being rebuilt.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If lf = 0 Then Exit Sub

        Dim seltabitem As TabItem = CType(TabControl1.SelectedItem, System.Windows.Controls.TabItem)
        loadPage(seltabitem.Name.ToString)

    End Sub

#End Region

#Region "Details Tab"

    ''' <summary>
    ''' Loads only what the chosen tab shows, then the tax codes, which either tab may need. Each
    ''' loader checks its own cache, so switching back and forth between tabs for one account makes
    ''' no further server calls. Any other tab name loads only the tax codes. Focus then moves to
    ''' btnGo.
    ''' </summary>
    Private Sub loadPage(ByVal tabname As String)
        If lf = 0 Then Exit Sub

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If tabname = "TabPageDetails" Then
            txtCaptionText.Text = "Update"
            AddressesCheckIfLoaded()
        ElseIf tabname = "TabPageContracts" Then
            txtCaptionText.Text = "Contracts"
            ContractsCheckIfLoaded()
            dgContractCaptionText()
        End If
        getAddTaxes()
        System.Windows.Forms.Cursor.Current = Cursors.Default
        btnGo.Focus()
    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        stdprint()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Prints the grid of the open tab. Nothing happens on other tabs or when no account is
    ''' selected.
    ''' </summary>
    Private Sub stdprint()
        Dim idxAccountID As Integer = cmbAccountIDs.SelectedIndex
        If idxAccountID < 0 Then Exit Sub

        Dim seltabitem As TabItem = CType(TabControl1.SelectedItem, System.Windows.Controls.TabItem)
        If seltabitem.Name.ToString = "TabPageDetails" Then
            PrintAddress()
        ElseIf seltabitem.Name.ToString = "TabPageContracts" Then
            PrintContracts()
        End If

    End Sub

#End Region

#Region "Address Tab"

    ''' <summary>
    ''' A new PrintDocument is built for each job, so its PrintPage handler is attached only once.
    ''' lp and pc are reset only after the user confirms the dialog. PrintPage then runs once per
    ''' page, continuing from lp, until it reports no more pages.
    ''' </summary>
    Private Sub PrintAddress()
        Dim prndoc As New System.Drawing.Printing.PrintDocument

        prndoc.DefaultPageSettings.Landscape = True
        prndoc.DocumentName = Title
        AddHandler prndoc.PrintPage, AddressOf PrintAddress_PrintPage
        Dim prndoc1 As New PrintDialog

        prndoc1.Document = prndoc
        Dim dlgbox As DialogResult = prndoc1.ShowDialog
        If dlgbox = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            prndoc.Print()
        End If

    End Sub

    ''' <summary>
    ''' Lays out one page: the AccountName setting, the title, the supplier name, a rule, a header
    ''' row of the visible columns, then grid rows spaced two detail-text heights apart. The visible
    ''' columns share the margin width equally; 1000 units and 4 visible columns give a cellWidth of
    ''' 250. Rows per page are the space between yVal and Bottom minus 25, divided by two text
    ''' heights and rounded by CInt: 610 units with textheight 12 gives CInt(610/24) = 25 rows.
    ''' </summary>
    Private Sub PrintAddress_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            If dgvAddresses.Rows.Count = 0 Then Exit Sub
            Dim idxLine As Integer = cmbAccountIDs.SelectedIndex
            Dim cellWidth, cnt, col As Integer

            'fonts
            Dim fntHeader As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim fntSubHeader As New Font("Arial", 10)
            Dim fntDetail As New Font("Arial", 7)

            'dimensions
            Dim xVal As Single = e.MarginBounds.Left
            Dim yVal As Single = e.MarginBounds.Top
            Dim textheight As Single = fntDetail.GetHeight(e.Graphics)
            Dim lineheight As Single = fntSubHeader.GetHeight(e.Graphics)
            Dim numRowsAllPages As Single

            'header 
            e.Graphics.DrawString(My.Settings.AccountName, fntHeader, Brushes.Black, xVal, yVal)
            yVal += lineheight
            yVal += lineheight

            'page title
            e.Graphics.DrawString(Title + " - Addresses", fntSubHeader, Brushes.Black, xVal, yVal)
            yVal += lineheight
            yVal += textheight

            e.Graphics.DrawString("Supplier: " + dtIndex.Rows(idxLine)("AccountName"), fntDetail, Brushes.Black, xVal, yVal)
            yVal += lineheight

            'table top line
            Dim St As New Point(e.MarginBounds.Left, yVal)
            Dim En As New Point(e.MarginBounds.Right, yVal)
            e.Graphics.DrawLine(Pens.Black, St, En)

            yVal += textheight

            'start main header
            For col = 0 To dgvAddresses.Columns.Count - 1
                If dgvAddresses.Columns(col).Visible = True Then
                    cnt += 1
                End If
            Next

            cellWidth = e.MarginBounds.Right - e.MarginBounds.Left
            cellWidth = cellWidth / cnt

            Dim sf As New StringFormat
            sf.Trimming = StringTrimming.EllipsisCharacter

            'spool the columns
            For cnt = 0 To dgvAddresses.Columns.Count - 1
                If dgvAddresses.Columns(cnt).Visible = True Then

                    Dim rect As New RectangleF(xVal, yVal, cellWidth, textheight)

                    e.Graphics.DrawString(dgvAddresses.Columns(cnt).HeaderText.ToString, fntDetail, Brushes.Black, rect, sf)
                    xVal += cellWidth
                End If

            Next
            yVal += lineheight

            ' start rows
            xVal = e.MarginBounds.Left


            numRowsAllPages = CInt((e.MarginBounds.Bottom - 25 - yVal) / (textheight + textheight))

            Dim Rows As Integer = 0
            Do While Rows < numRowsAllPages

                ' Stops once every grid row has been printed, even if the page has room left.
                If lp = dgvAddresses.Rows.Count Then Exit Do
                'Columns
                For cnt = 0 To dgvAddresses.Columns.Count - 1
                    If dgvAddresses.Columns(cnt).Visible = True Then

                        Dim rect As New RectangleF(xVal, yVal, cellWidth, textheight)

                        If cnt < dgvAddresses.Columns.Count - 1 Then
                            sf.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            sf.Trimming = StringTrimming.None
                        End If

                        'date
                        If dgvAddresses.Rows(lp).Cells(cnt).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvAddresses.Rows(lp).Cells(cnt).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgvAddresses.Rows(lp).Cells(cnt).FormattedValue.ToString).ToShortDateString, fntDetail, Brushes.Black, rect, sf)
                        Else 'else other

                            e.Graphics.DrawString(dgvAddresses.Rows(lp).Cells(cnt).FormattedValue.ToString, fntDetail, Brushes.Black, rect, sf)

                        End If

                        xVal += cellWidth
                    End If
                Next

                yVal += textheight
                yVal += textheight
                xVal = e.MarginBounds.Left
                Rows += 1
                lp += 1


            Loop

            ' lp now points at the first row not yet printed. True makes the print system call
            ' this handler again for the next page, which continues from that row.
            If lp < dgvAddresses.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If


            'bottom line
            St = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            En = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, St, En)

            ' pc counts across calls, so the page numbers run 1, 2, 3 through one job.
            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, fntDetail, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(dtIndex.Rows(idxLine)("AccountID").ToString + "     Date Printed: " + Now + "  Printed by: " & My.Settings.UserName, fntDetail, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            sf.Dispose()
            fntHeader.Dispose()
            fntSubHeader.Dispose()
            fntDetail.Dispose()

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to print transactions  ", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the print job the same way as PrintAddress, for the contracts grid.
    ''' </summary>
    Private Sub PrintContracts()
        Dim prndoc As New System.Drawing.Printing.PrintDocument

        prndoc.DefaultPageSettings.Landscape = True
        prndoc.DocumentName = Title
        AddHandler prndoc.PrintPage, AddressOf PrintContracts_PrintPage
        Dim prndoc1 As New PrintDialog

        prndoc1.Document = prndoc
        Dim dlgbox As DialogResult = prndoc1.ShowDialog
        If dlgbox = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            prndoc.Print()
        End If

    End Sub

    ''' <summary>
    ''' Uses the same page layout as PrintAddress_PrintPage, with the contracts grid and a "Purchase
    ''' Prices" title. It shares lp and pc with the address printout; PrintDocument.Print runs all
    ''' pages before it returns, so one job finishes before another can reset them.
    ''' </summary>
    Private Sub PrintContracts_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            If dgvContracts.Rows.Count = 0 Then Exit Sub
            Dim idxLine As Integer = cmbAccountIDs.SelectedIndex
            Dim cellWidth, cnt, col As Integer

            'fonts
            Dim fntHeader As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim fntSubHeader As New Font("Arial", 10)
            Dim fntDetail As New Font("Arial", 7)

            'dimensions
            Dim xVal As Single = e.MarginBounds.Left
            Dim yVal As Single = e.MarginBounds.Top
            Dim textheight As Single = fntDetail.GetHeight(e.Graphics)
            Dim lineheight As Single = fntSubHeader.GetHeight(e.Graphics)
            Dim numRowsAllPages As Single

            'header 
            e.Graphics.DrawString(My.Settings.AccountName, fntHeader, Brushes.Black, xVal, yVal)
            yVal += lineheight
            yVal += lineheight

            'page title
            e.Graphics.DrawString(Title + " - Purchase Prices", fntSubHeader, Brushes.Black, xVal, yVal)
            yVal += lineheight
            yVal += textheight

            e.Graphics.DrawString("Supplier: " + dtIndex.Rows(idxLine)("AccountName"), fntDetail, Brushes.Black, xVal, yVal)
            yVal += lineheight

            'table top line
            Dim St As New Point(e.MarginBounds.Left, yVal)
            Dim En As New Point(e.MarginBounds.Right, yVal)
            e.Graphics.DrawLine(Pens.Black, St, En)

            yVal += textheight

            'start main header
            For col = 0 To dgvContracts.Columns.Count - 1
                If dgvContracts.Columns(col).Visible = True Then
                    cnt += 1
                End If
            Next

            cellWidth = e.MarginBounds.Right - e.MarginBounds.Left
            cellWidth = cellWidth / cnt

            Dim sf As New StringFormat
            sf.Trimming = StringTrimming.EllipsisCharacter

            'spool the columns
            For cnt = 0 To dgvContracts.Columns.Count - 1
                If dgvContracts.Columns(cnt).Visible = True Then

                    Dim rect As New RectangleF(xVal, yVal, cellWidth, textheight)

                    e.Graphics.DrawString(dgvContracts.Columns(cnt).HeaderText.ToString, fntDetail, Brushes.Black, rect, sf)
                    xVal += cellWidth
                End If

            Next
            yVal += lineheight

            ' start rows
            xVal = e.MarginBounds.Left


            numRowsAllPages = CInt((e.MarginBounds.Bottom - 25 - yVal) / (textheight + textheight))

            Dim Rows As Integer = 0
            Do While Rows < numRowsAllPages

                If lp = dgvContracts.Rows.Count Then Exit Do
                'Columns
                For cnt = 0 To dgvContracts.Columns.Count - 1
                    If dgvContracts.Columns(cnt).Visible = True Then

                        Dim rect As New RectangleF(xVal, yVal, cellWidth, textheight)

                        If cnt < dgvContracts.Columns.Count - 1 Then
                            sf.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            sf.Trimming = StringTrimming.None
                        End If

                        'date
                        If dgvContracts.Rows(lp).Cells(cnt).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvContracts.Rows(lp).Cells(cnt).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgvContracts.Rows(lp).Cells(cnt).FormattedValue.ToString).ToShortDateString, fntDetail, Brushes.Black, rect, sf)
                        Else 'else other

                            e.Graphics.DrawString(dgvContracts.Rows(lp).Cells(cnt).FormattedValue.ToString, fntDetail, Brushes.Black, rect, sf)

                        End If

                        xVal += cellWidth
                    End If
                Next

                yVal += textheight
                yVal += textheight
                xVal = e.MarginBounds.Left
                Rows += 1
                lp += 1


            Loop

            If lp < dgvContracts.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If


            'bottom line
            St = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            En = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, St, En)

            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, fntDetail, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(dtIndex.Rows(idxLine)("AccountID").ToString + "     Date Printed: " + Now.ToString + "  Printed by: " & My.Settings.UserName, fntDetail, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            sf.Dispose()
            fntHeader.Dispose()
            fntSubHeader.Dispose()
            fntDetail.Dispose()

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to print transactions  ", ex.Message, True)
        End Try
    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        stdexcel()
    End Sub

    ''' <summary>
    ''' Exports the open tab's grid data source, which is dtAddresses on the details tab and
    ''' dtContracts on the contracts tab.
    ''' </summary>
    Private Sub stdexcel()
        Dim seltabitem As TabItem = CType(TabControl1.SelectedItem, System.Windows.Controls.TabItem)

        If seltabitem.Name.ToString = "TabPageDetails" Then
            Dim result As New pmsPrintFunctions.ExcelPrintData
            result.CopyToExcel(dgvAddresses.DataSource, "")
        ElseIf seltabitem.Name.ToString = "TabPageContracts" Then
            Dim result1 As New pmsPrintFunctions.ExcelPrintData
            result1.CopyToExcel(dgvContracts.DataSource, "")
        End If


    End Sub

    ''' <summary>
    ''' Picks a code from the full tax table, with the dialog's tax-charged controls hidden. If the
    ''' list was empty, the chosen code becomes the account's own code and is saved with the account
    ''' details; otherwise it is added on the server as an additional code. The local row and item
    ''' are added first and removed again if the server call fails, which keeps dtAddCodes and
    ''' cmbTaxCode aligned.
    ''' </summary>
    Private Sub btnAddTaxes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Using dlg As New frmAddTaxesDLG
        dlg.dtTaxes = dsDetails.Tables(3)
        dlg.ToolStripSeparator2.Visible = False
        dlg.lblTaxCharged.Visible = False
        dlg.txtTaxCharged.Visible = False
        dlg.Text = "Add Tax Codes"

        dlg.ShowDialog()

        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then

            If dlg.Cancel = True Then Exit Sub

            Dim idxAccountID As Integer = cmbAccountIDs.SelectedIndex
            If idxAccountID < 0 Then Exit Sub
            ' A TaxCodeID of 0 changes nothing.
            If dlg.TaxCodeID = 0 Then Exit Sub

            Dim drv As DataRow = dtAddCodes.NewRow

            drv("TaxCodeID") = dlg.TaxCodeID
            drv("TaxCode") = dlg.TaxCode
            drv("TaxRate") = dlg.TaxRate
            dtAddCodes.Rows.Add(drv)
            dtAddCodes.AcceptChanges()

            cmbTaxCode.Items.Add(dlg.TaxCode & "  " & dlg.TaxRate.ToString & "%")

            ' Count is checked after the new item has been added. A count of 1 means it is the
            ' only entry and so takes row 0, the account's own code; 2 or more means it is an
            ' additional code.
            If cmbTaxCode.Items.Count > 1 Then
                If Not addTaxes(dtIndex.Rows(idxAccountID)("AccountID"), dlg.TaxCodeID) Then
                    dtAddCodes.Rows.RemoveAt(dtAddCodes.Rows.Count - 1)
                    cmbTaxCode.Items.RemoveAt(cmbTaxCode.Items.Count - 1)
                End If
            ElseIf cmbTaxCode.Items.Count = 1 Then
                ' The new code goes into dtIndex before updateDetails runs, because updateDetails
                ' copies TaxCodeID from dtIndex, not from the tax combo.
                dtIndex.Rows(idxAccountID)("TaxCodeID") = dlg.TaxCodeID
                updateDetails()
            End If

            cmbTaxCode.SelectedIndex = 0

        End If

        End Using


    End Sub

    ''' <summary>
    ''' Records an additional tax code for the account. The fourth argument is 0 here and 1 when
    ''' btnDeleteAddTaxes removes a code. Returns True only when the remote call completes without
    ''' throwing; otherwise the error is reported and False tells the caller to undo its local
    ''' changes.
    ''' </summary>
    Private Function addTaxes(ByVal AccountID As Integer, ByVal CodeID As Integer) As Boolean
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim sj As Isj = CType(Activator.GetObject(GetType(Isj), locationURI), Isj)
            sj.addCodesModify(2, AccountID, CodeID, 0, My.Settings.UserID, m_UserS)
            Return True
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " ,  Error - unable to add codes ", ex.Message, True)

        End Try

        Return False

    End Function

    ''' <summary>
    ''' MsgBox returns MsgBoxResult.Ok, whose value is 1, only when OK is pressed, so only OK
    ''' continues. Index 0 is the account's own code, which is cleared in the account record. Any
    ''' higher index is an additional code: it is removed on the server, then at the same position
    ''' in both dtAddCodes and cmbTaxCode.
    ''' </summary>
    Private Sub btnDeleteAddTaxes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim ans As String = MsgBox("Delete Tax Code?", MsgBoxStyle.OkCancel, Title)
        If ans <> 1 Then Exit Sub

        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim idxAccountID As Integer = cmbAccountIDs.SelectedIndex
            If idxAccountID < 0 Then Exit Sub
            If cmbTaxCode.SelectedIndex < 0 Then Exit Sub

            If cmbTaxCode.SelectedIndex > 0 Then
                Dim sj As Isj = CType(Activator.GetObject(GetType(Isj), locationURI), Isj)
                ' The server delete comes first, so if it throws, the local row and list item stay
                ' in place.
                sj.addCodesModify(2, dtIndex.Rows(idxAccountID)("AccountID"), dtAddCodes.Rows(cmbTaxCode.SelectedIndex)("TaxCodeID"), 1, My.Settings.UserID, m_UserS)
                dtAddCodes.Rows(cmbTaxCode.SelectedIndex).Delete()
                dtAddCodes.AcceptChanges()
                cmbTaxCode.Items.RemoveAt(cmbTaxCode.SelectedIndex)
                cmbTaxCode.SelectedIndex = 0
            ElseIf cmbTaxCode.SelectedIndex = 0 Then
                ' TaxCodeID becomes 0 in dtIndex and is saved through updateDetails. BalanceCache
                ' is zeroed so getAddTaxes rebuilds the list from the server instead of returning
                ' early.
                dtIndex.Rows(idxAccountID)("TaxCodeID") = 0
                updateDetails()
                BalanceCache = 0
                getAddTaxes()
            End If

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " ,  Error - unable to delete tax code ", ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the selected account on the server after one confirmation, with a second
    ''' confirmation when its balance is not zero, of either sign. The row stays in the list: its
    ''' AccountID becomes 0 and its item text gets "*deleted". A failed delete is reported and
    ''' changes nothing locally.
    ''' </summary>
    Private Sub btnDeleteItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ans As String = MessageBox.Show("Delete this account?", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If ans <> 1 Then Exit Sub

        Dim accindex As Integer = cmbAccountIDs.SelectedIndex
        If accindex < 0 Then Exit Sub

        If Math.Abs(dtIndex.Rows(accindex)("Bal")) > 0 Then
            ans = MessageBox.Show("Balance not closed off. Delete anyway?", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            ' DialogResult.Cancel has the value 2, so Cancel on the balance warning abandons the
            ' delete.
            If ans = 2 Then Exit Sub
        End If

        Dim adm As IadminSupplier = CType(Activator.GetObject(GetType(IadminSupplier), locationURI), IadminSupplier)
        Try
            adm.deleteRecord(dtIndex.Rows(accindex)("AccountID"), My.Settings.UserID, m_UserS)
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to delete account ", ex.Message, True)
            Exit Sub
        End Try

        'remove from index
        dtIndex.Rows(accindex)("AccountID") = 0
        ' The item text is changed while lf is 0, so the selection handler doesn't rebind.
        ' loadPage then refreshes the tab; AccountID 0 no longer matches the address or contract
        ' cache, so the tab's data is loaded again for AccountID 0.
        lf = 0
        cmbAccountIDs.Items(accindex) += "*deleted"
        cmbAccountIDs.SelectedIndex = accindex
        dtIndex.AcceptChanges()
        lf = 1

        Dim seltabitem As TabItem = CType(TabControl1.SelectedItem, System.Windows.Controls.TabItem)
        loadPage(seltabitem.Name.ToString)

    End Sub

    Private Sub btnUpdateDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        updateDetails()
    End Sub

    ''' <summary>
    ''' Resets every checked control to white, then marks each failed one yellow with a tooltip, so
    ''' corrected fields lose their highlight. The name must be non-empty and differ, ignoring case,
    ''' from every other name on the current page ("North Depot" clashes with "NORTH DEPOT"), and
    ''' the server must not find it on another account. Only then is one row of edited fields sent;
    ''' on success dtIndex and the list item are updated and the row is bound again.
    ''' </summary>
    Private Sub updateDetails()

        Dim accindex As Integer = cmbAccountIDs.SelectedIndex
        If accindex < 0 Then Exit Sub

        Dim i As Integer

        txtCreditLimit.Background = System.Windows.Media.Brushes.White
        cmbType.Background = System.Windows.Media.Brushes.White
        cmbStatus.Background = System.Windows.Media.Brushes.White
        cmbRegion.Background = System.Windows.Media.Brushes.White
        cmbDefaultShipMethod.Background = System.Windows.Media.Brushes.White
        cmbTaxCode.Background = System.Windows.Media.Brushes.White

        Dim validvalue As Boolean = True
        If valid(StripWhiteSpace.stripped(txtCreditLimit.Text)) = False Then
            txtCreditLimit.ToolTip = " Credit limit must be in a ##.00 format."
            txtCreditLimit.Background = System.Windows.Media.Brushes.Yellow
            validvalue = False
        End If

        If cmbType.SelectedIndex < 0 Then
            cmbType.ToolTip = "Type must be selected."
            cmbType.Background = System.Windows.Media.Brushes.Yellow
            validvalue = False
        End If

        If cmbTaxCode.SelectedIndex < 0 Then
            cmbTaxCode.ToolTip = "Tax code must be selected."
            cmbTaxCode.Background = System.Windows.Media.Brushes.Yellow
            validvalue = False
        End If

        If cmbStatus.SelectedIndex < 0 Then
            cmbStatus.ToolTip = "Status must be selected."
            cmbStatus.Background = System.Windows.Media.Brushes.Yellow
            validvalue = False
        End If

        If cmbRegion.SelectedIndex < 0 Then
            cmbRegion.ToolTip = "Region must be selected."
            cmbRegion.Background = System.Windows.Media.Brushes.Yellow
            validvalue = False
        End If

        If cmbDefaultShipMethod.SelectedIndex < 0 Then
            cmbDefaultShipMethod.ToolTip = "Supplier ship method must be selected."
            cmbDefaultShipMethod.Background = System.Windows.Media.Brushes.Yellow
            validvalue = False
        End If


        'check if record already exists. Recordset maintaions must always be on AccountIDs
        For i = 0 To dtIndex.Rows.Count - 1
            ' This local check covers only the rows of the current page. Names on other pages are
            ' caught by verifyAccNameDB below.
            If String.Compare(txtAccountNameUpdateable.Text, CStr(dtIndex.Rows(i)("AccountName")), True) = 0 And i <> accindex Then
                'check dtindex name does not match but ids differ
                MessageBox.Show("Account Name already exists. ", Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                validvalue = False
                Exit For
            End If
        Next


        If txtAccountNameUpdateable.Text = "" Then
            MessageBox.Show("Supplier name must be specified.", Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            validvalue = False
        End If

        If validvalue = True Then
            Try
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                If verifyAccNameDB(dtIndex.Rows(accindex)("AccountID"), txtAccountNameUpdateable.Text) = False Then Exit Sub

                Dim dstable As New DataTable
                ' Clone copies dtIndex's columns without its rows, so the sent table has the index
                ' schema. Columns not set below stay DBNull in the sent row.
                dstable = dtIndex.Clone
                Dim drv As DataRow = dstable.NewRow

                drv("AccountName") = txtAccountNameUpdateable.Text
                drv("SupplierTypeID") = cmbType.SelectedValue
                drv("SupplierStatusID") = cmbStatus.SelectedValue
                drv("RegionID") = cmbRegion.SelectedValue

                drv("CreditLimit") = StripWhiteSpace.stripped(txtCreditLimit.Text)
                drv("ShipMethodID") = cmbDefaultShipMethod.SelectedValue
                drv("TaxNo") = txtTaxNo.Text
                ' TaxCodeID comes from dtIndex rather than cmbTaxCode, which is why the tax-code
                ' handlers write dtIndex before calling this method.
                drv("TaxCodeID") = dtIndex.Rows(accindex)("TaxCodeID")

                dstable.Rows.Add(drv)
                dstable.AcceptChanges()

                If updateRecordDB(dstable, dtIndex.Rows(accindex)("AccountID")) = False Then Exit Sub
                ' updateIndex re-selects the row while lf is 0, so the selection handler doesn't
                ' run; indexBinding is called here to refresh the controls.
                updateIndex(accindex)
                indexBinding()

            Catch ex As Exception
                ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to update Details ", ex.Message, True)
            Finally
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Asks the server for accounts with this name. The check passes when nothing is found or when
    ''' the first match is the account being edited, so saving an unchanged name succeeds. A
    ''' different AccountID shows a message and returns False.
    ''' </summary>
    Private Function verifyAccNameDB(ByVal accountID As Integer, ByVal accName As String) As Boolean
        Dim adm As IadminSupplier = CType(Activator.GetObject(GetType(IadminSupplier), locationURI), IadminSupplier)
        Dim dtVerify As New DataTable
        dtVerify = adm.verifyName(accName, My.Settings.UserID, m_UserS).Copy

        If dtVerify.Rows.Count > 0 Then
            If dtVerify.Rows(0)("AccountID") <> accountID Then

                MessageBox.Show("Supplier Name already exists. ", Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Writes the saved values back into the cached row, so the page matches the server without a
    ''' refetch. The list item text is replaced while lf is 0, so the selection handlers don't fire.
    ''' TaxCodeID is not written here; the tax-code handlers have already set it in dtIndex.
    ''' </summary>
    Private Sub updateIndex(ByVal k As Integer)
        'update index values
        dtIndex.Rows(k)("AccountName") = txtAccountNameUpdateable.Text
        dtIndex.Rows(k)("SupplierTypeID") = cmbType.SelectedValue
        dtIndex.Rows(k)("SupplierStatusID") = cmbStatus.SelectedValue
        dtIndex.Rows(k)("CreditLimit") = txtCreditLimit.Text
        dtIndex.Rows(k)("ShipMethodID") = cmbDefaultShipMethod.SelectedValue
        dtIndex.Rows(k)("RegionID") = cmbRegion.SelectedValue
        dtIndex.Rows(k)("TaxNo") = txtTaxNo.Text

        Dim dr As Integer = cmbTaxCode.SelectedIndex

        lf = 0

        cmbAccountIDs.Items(k) = cmbStringFormat.getItem(k, dtIndex.Rows(k)("AccountID"), dtIndex.Rows(k)("AccountName").ToString, "Update")

        cmbAccountIDs.SelectedIndex = k
        lf = 1

    End Sub

    ''' <summary>
    ''' Wraps the one-row table and the AccountID in the parameter object that updateRecord takes.
    ''' Returns True whenever the remote call returns; a server failure arrives as an exception,
    ''' which updateDetails catches and reports.
    ''' </summary>
    Private Function updateRecordDB(ByVal dt As DataTable, ByVal id As Integer) As Boolean
        Dim adm As IadminSupplier = CType(Activator.GetObject(GetType(IadminSupplier), locationURI), IadminSupplier)
        Dim ds As New rem_gen.dtDSParameters
        ds.GeneralPurpose = dt.Copy
        ds.AccountID = id
        adm.updateRecord(ds, My.Settings.UserID, m_UserS)
        Return True
    End Function

#End Region

#Region "Addresses"
    ''' <summary>
    ''' Reloads addresses only when the selected account differs from the one last loaded. With
    ''' nothing selected it always reloads.
    ''' </summary>
    Private Sub AddressesCheckIfLoaded()
        Dim accindex As Integer = cmbAccountIDs.SelectedIndex
        If accindex >= 0 Then
            If dtIndex.Rows(accindex)("AccountID") = AddressesCache Then Exit Sub
        End If

        loadAddress()
    End Sub

    Private Sub loadAddress()
        Dim AccountIDs As Integer
        Try
            Dim accindex As Integer = cmbAccountIDs.SelectedIndex
            If accindex >= 0 Then AccountIDs = dtIndex.Rows(accindex)("AccountID")
            Dim adr As New Addresses

            dtAddresses = adr.loadAddress(AccountIDs, 2, My.Settings.UserID, m_UserS).Copy
            dtAddresses.Columns("AddressTypeID").ColumnMapping = MappingType.Hidden
            dtAddresses.Columns("AddressID").ColumnMapping = MappingType.Hidden
            dgvAddresses.DataSource = dtAddresses

            ' The style is reapplied on every load. AutoGenerateColumns builds the columns from
            ' dtAddresses in the server's column order, which btnPrintAddressLine relies on when
            ' it reads cells 1 to 3 by position.
            setdgvAddresses_style()

            lblAdrIndex.Text = "Records " & dtAddresses.Rows.Count.ToString

            If accindex >= 0 Then
                AddressesCache = dtIndex.Rows(accindex)("AccountID")
            End If
        Catch ex As Exception
            Dim errmsg As String = Title & "- Error unable to load Addresses.   "
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, True)
        End Try


    End Sub

    Private Sub setdgvAddresses_style()

        With dgvAddresses
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .ReadOnly = True

            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue

            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

        End With

    End Sub

    ''' <summary>
    ''' UserType 0 is refused. The dialog gets a copy of dtAddresses and the table index of the
    ''' selected grid row, found through the bound DataRowView, so it stays correct when the grid is
    ''' sorted. The page reloads from the server only when the dialog returns OK and reports
    ''' Updated.
    ''' </summary>
    Private Sub btnAddressDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If My.Settings.UserType = 0 Then
            System.Windows.MessageBox.Show("You do not have permission for this action", Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
            Exit Sub
        End If

        Dim accindex As Integer = cmbAccountIDs.SelectedIndex
        If accindex < 0 Then Exit Sub

        Dim dlg As New frmAdrDetailsDLG
        dlg.AccountID = dtIndex.Rows(accindex)("AccountID")
        dlg.AccountName = dtIndex.Rows(accindex)("AccountName")
        dlg.EntityType = 2
        dlg.dtAddresses = dtAddresses.Copy
        If dgvAddresses.SelectedRows.Count > 0 Then dlg.pos = dtAddresses.Rows.IndexOf(CType(dgvAddresses.SelectedRows(0).DataBoundItem, DataRowView).Row)

        dlg.ShowDialog()
        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
            If dlg.Updated = True Then loadAddress()
        End If
        dlg.Dispose()

    End Sub

    ''' <summary>
    ''' Setting CurrentCell also moves the full-row selection, one row per click, and stops at the
    ''' first row.
    ''' </summary>
    Private Sub btnPreviousAddress_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If dgvAddresses.SelectedRows.Count > 0 Then
            If dgvAddresses.SelectedRows(0).Index > 0 Then dgvAddresses.CurrentCell = dgvAddresses.Rows(dgvAddresses.CurrentCell.RowIndex - 1).Cells(0)
        End If
        e.Handled = True
    End Sub

    Private Sub btnNextAddress_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If dgvAddresses.SelectedRows.Count > 0 Then
            If dgvAddresses.SelectedRows(0).Index < dgvAddresses.Rows.Count - 1 Then dgvAddresses.CurrentCell = dgvAddresses.Rows(dgvAddresses.CurrentCell.RowIndex + 1).Cells(0)
        End If
        e.Handled = True
    End Sub

    Private Sub btnPrintAddressLine_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If dgvAddresses.SelectedRows.Count > 0 Then

            Using dlg As New frmAdrPrintDLG
            Dim accindex As Integer = cmbAccountIDs.SelectedIndex
            If accindex < 0 Then Exit Sub

            dlg.AccountName = dtIndex.Rows(accindex)("AccountName")
            dlg.Line1 = dgvAddresses.SelectedRows(0).Cells(1).Value
            dlg.Line2 = dgvAddresses.SelectedRows(0).Cells(2).Value
            dlg.Line3 = dgvAddresses.SelectedRows(0).Cells(3).Value
            dlg.Country = dgvAddresses.SelectedRows(0).Cells("Country").Value
            dlg.PostCode = dgvAddresses.SelectedRows(0).Cells("PostCode").Value
            dlg.Contact = dgvAddresses.SelectedRows(0).Cells("Contact").Value
            dlg.ShowDialog()
            If dlg.DialogResult = Windows.Forms.DialogResult.OK Then

            End If
            End Using
        End If
        e.Handled = True
    End Sub

#End Region

#Region "Contracts"
    ''' <summary>
    ''' Uses the same cache check as AddressesCheckIfLoaded, for contracts.
    ''' </summary>
    Private Sub ContractsCheckIfLoaded()
        Dim accindex As Integer = cmbAccountIDs.SelectedIndex
        If accindex >= 0 Then
            If dtIndex.Rows(accindex)("AccountID") = ContractsCache Then Exit Sub
        End If

        loadContracts()
    End Sub

    ''' <summary>
    ''' Contracts are requested through the IadminCustomer interface with strEntity "PL" and the
    ''' supplier's AccountID, which is 0 when nothing is selected. The grid shows only the columns
    ''' made in setdgvContracts_style, matched to the result by DataPropertyName. TransactionID and
    ''' StatusID are hidden but stay in dtContracts, which the details dialog receives as a copy.
    ''' </summary>
    Private Sub loadContracts()
        dtContracts.Clear()
        Dim supplierAccountID As Integer
        Dim accindex As Integer = cmbAccountIDs.SelectedIndex

        If accindex >= 0 Then supplierAccountID = dtIndex.Rows(accindex)("AccountID")
        Try
            Dim adm As IadminCustomer = CType(Activator.GetObject(GetType(IadminCustomer), locationURI), IadminCustomer)
            Dim tdts As New glExtTransactionsdata
            tdts.AccountID = supplierAccountID
            tdts.strEntity = "PL"
            dtContracts = adm.loadContracts(tdts, My.Settings.UserID, m_UserS).Copy

            dtContracts.Columns("TransactionID").ColumnMapping = MappingType.Hidden
            dtContracts.Columns("StatusID").ColumnMapping = MappingType.Hidden
            dgvContracts.DataSource = dtContracts


            If accindex >= 0 Then
                ContractsCache = supplierAccountID
            End If

            dgContractCaptionText()
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to load supplier contracts. " & ex.Message, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Called only from Page_Loaded, because each call adds eleven more columns. With
    ''' AutoGenerateColumns False, these are the only columns the grid shows, and each
    ''' DataPropertyName must match a column name in the contracts result.
    ''' </summary>
    Private Sub setdgvContracts_style()

        With dgvContracts
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .ReadOnly = True

            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue

            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            Dim contractNo As New DataGridViewTextBoxColumn
            contractNo.DataPropertyName = "ContractNo"
            contractNo.HeaderText = "ContractNo"
            .Columns.Add(contractNo)

            Dim itemNumber As New DataGridViewTextBoxColumn
            itemNumber.DataPropertyName = "ItemNumber"
            itemNumber.HeaderText = "ItemNumber"
            .Columns.Add(itemNumber)

            Dim description As New DataGridViewTextBoxColumn
            description.DataPropertyName = "Description"
            description.HeaderText = "Description"
            ' A FillWeight of 175, against the default 100, gives the description 1.75 times the
            ' share of spare width that an unweighted column gets in Fill mode.
            description.FillWeight = 175
            .Columns.Add(description)

            Dim unitprice As New DataGridViewTextBoxColumn
            unitprice.DataPropertyName = "UnitPrice"
            unitprice.HeaderText = "UnitPrice"
            unitprice.DefaultCellStyle.Format = "N2"
            .Columns.Add(unitprice)

            Dim unit As New DataGridViewTextBoxColumn
            unit.DataPropertyName = "Unit"
            unit.HeaderText = "Unit"
            unit.Width = 55
            .Columns.Add(unit)

            Dim LeadTime As New DataGridViewTextBoxColumn
            LeadTime.DataPropertyName = "LeadTime"
            LeadTime.HeaderText = "Lead Time"
            LeadTime.Width = 65
            .Columns.Add(LeadTime)

            Dim datefrom As New DataGridViewTextBoxColumn
            datefrom.DataPropertyName = "EffectiveFrom"
            datefrom.HeaderText = "Effective From"
            datefrom.DefaultCellStyle.Format = "d"
            .Columns.Add(datefrom)

            Dim dateto As New DataGridViewTextBoxColumn
            dateto.DataPropertyName = "EffectiveTill"
            dateto.HeaderText = "Effective Till"
            .Columns.Add(dateto)

            Dim MinQty As New DataGridViewTextBoxColumn
            MinQty.DataPropertyName = "MinQty"
            MinQty.HeaderText = "MinQty"
            .Columns.Add(MinQty)

            Dim Notes As New DataGridViewTextBoxColumn
            Notes.DataPropertyName = "Notes"
            Notes.HeaderText = "Notes"
            Notes.Width = 125
            .Columns.Add(Notes)

            Dim status As New DataGridViewTextBoxColumn
            status.DataPropertyName = "Status"
            status.HeaderText = "Status"
            status.Width = 70
            .Columns.Add(status)

        End With

        Dim dgCol As Object
        ' The columns are handled late-bound through Object, and each is set read-only on top of
        ' the grid-wide ReadOnly.
        For Each dgCol In dgvContracts.Columns
            dgCol.ReadOnly = True
        Next

    End Sub

    ''' <summary>
    ''' Shows the selected row counted from 1. With no selection, row stays -1 and the label reads
    ''' "Row 0 of N", for example "Row 0 of 12".
    ''' </summary>
    Private Sub dgContractCaptionText()

        Dim row As Integer = -1
        If dgvContracts.SelectedRows.Count > 0 Then row = dgvContracts.SelectedRows(0).Index

        lblConIndex.Text = "Row " & (row + 1).ToString & " of " & dtContracts.Rows.Count.ToString
    End Sub

    ''' <summary>
    ''' The caption is refreshed here because changing CurrentCell in code doesn't raise the grid's
    ''' Click event, which is the other place that updates it.
    ''' </summary>
    Private Sub btnPreviousContract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvContracts.SelectedRows.Count > 0 Then
            If dgvContracts.SelectedRows(0).Index > 0 Then
                dgvContracts.CurrentCell = dgvContracts.Rows(dgvContracts.CurrentCell.RowIndex - 1).Cells(0)
                dgContractCaptionText()
            End If
        End If

    End Sub

    Private Sub btnNextContract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvContracts.SelectedRows.Count > 0 Then
            If dgvContracts.SelectedRows(0).Index < dgvContracts.Rows.Count - 1 Then
                dgvContracts.CurrentCell = dgvContracts.Rows(dgvContracts.CurrentCell.RowIndex + 1).Cells(0)
                dgContractCaptionText()
            End If
        End If

    End Sub

    Private Sub dgvContracts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvContracts.Click

        dgContractCaptionText()

    End Sub

    ''' <summary>
    ''' The dialog works on a copy of dtContracts. Only OK replaces the page's table with the
    ''' dialog's records and rebinds the grid, so Cancel discards its edits.
    ''' </summary>
    Private Sub btnContractDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If My.Settings.UserType = 0 Then
            System.Windows.MessageBox.Show("You do not have permission for this action", Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
            Exit Sub
        End If

        Dim accindex As Integer = cmbAccountIDs.SelectedIndex
        If accindex < 0 Then Exit Sub

        Dim dlg As New frmsuContractsDLG
        dlg.UserID = My.Settings.UserID
        dlg.AccountID = dtIndex.Rows(accindex)("AccountID")
        dlg.dtRecords = dtContracts.Copy
        dlg.Text = "Supplier Purchase Prices for " + dtIndex.Rows(accindex)("AccountName")
        dlg.dgCurrentContracts.CaptionText = "Current Contracts"
        If dgvContracts.SelectedRows.Count > 0 Then dlg.pos = dtContracts.Rows.IndexOf(CType(dgvContracts.SelectedRows(0).DataBoundItem, DataRowView).Row)
        dlg.CurrencySymbol = dtIndex.Rows(accindex)("CurrencySymbol")

        dlg.ShowDialog()
        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
            dtContracts.Clear()
            dtContracts = dlg.dtRecords.Copy
            dgvContracts.DataSource = dtContracts
        End If
        dlg.Dispose()
        dgContractCaptionText()
    End Sub
#End Region

#Region "Unload Page"

    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub

    ''' <summary>
    ''' The selected account's key, its AccountID or AccountName depending on the search mode, moves
    ''' to the top of the history. Then up to 25 entries are written newest first, overwriting the
    ''' file. Blank entries are skipped but still count toward the 25, so with one blank among the
    ''' first 25 of 30 items, 24 lines are written. File errors are swallowed.
    ''' </summary>
    Private Sub saveIndexes()
        'save last saves
        Try
            Dim searchKey As String = "0"
            Dim idxLine As Integer = cmbAccountIDs.SelectedIndex
            If idxLine >= 0 Then
                If chkSearchBy.IsChecked = False Then
                    searchKey = dtIndex.Rows(idxLine)("AccountID")
                ElseIf chkSearchBy.IsChecked = True Then
                    searchKey = dtIndex.Rows(idxLine)("AccountName")
                End If
                If cmbSearchIndex.Items.Contains(searchKey) Then cmbSearchIndex.Items.Remove(searchKey)
                cmbSearchIndex.Items.Insert(0, searchKey)
            End If

            idxLine = 0
            Dim row As String
            If cmbSearchIndex.Items.Count > 0 Then
                Dim sw As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", False)

                For Each row In cmbSearchIndex.Items
                    If row > "" Then sw.WriteLine(row)
                    idxLine += 1
                    If idxLine = 25 Then Exit For
                Next
                sw.Close()
            End If
        Catch ex As Exception
        End Try

        'save check box value
        Try
            Dim usk As Microsoft.Win32.RegistryKey
            ' CInt(True) is -1 in Visual Basic, so a checked box is stored as "-1" and an
            ' unchecked one as "0"; Page_Loaded reads the value back with CBool.
            Dim i As Integer = CInt(chkSearchBy.IsChecked)
            usk = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not usk Is Nothing Then
                usk.SetValue("filter", i.ToString)
                usk.Close()
            Else
                Dim softwareKey As Microsoft.Win32.RegistryKey
                Dim appkey As Microsoft.Win32.RegistryKey
                softwareKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                appkey = softwareKey.CreateSubKey("Beltevex")
                usk = appkey.CreateSubKey(Me.Name)
                usk.SetValue("filter", i.ToString)
                usk.Close()
                appkey.Close()
                softwareKey.Close()
            End If
        Catch exp As Exception
            Dim exp1 As Exception = exp

        End Try

    End Sub

    ''' <summary>
    ''' Backspace on the TabPageCreate tab is marked handled so it doesn't reach the WPF navigation
    ''' host, where it triggers Back navigation. On other tabs Backspace passes through unchanged.
    ''' </summary>
    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        Dim seltabitem As TabItem = CType(TabControl1.SelectedItem, System.Windows.Controls.TabItem)
        If seltabitem.Name.ToString = "TabPageCreate" Then
            If e.Key = System.Windows.Input.Key.Back Then
                e.Handled = True
            End If
        End If

    End Sub
#End Region

End Class
