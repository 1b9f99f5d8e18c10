' Imports customer accounts in bulk. Rows come from a CSV file, an Excel worksheet or direct
' typing into the grid, and all of them land in the in-memory table dtImport that the Windows
' Forms grid is bound to. On load, tableSchema builds and binds that table. detailsSectionLoad
' then fetches the customer and order-entry attribute lists from the remote server, fills the
' default combo boxes and restores their last indexes from the current user's registry key.
' validate resolves each row's type, status, region, currency, tax code and ship method names to
' IDs, using the combo defaults for blank cells, and records problems as column errors that
' setErrorStatus counts into the caption. btnImportSave_Click revalidates and sends the table to
' the server only when no row has an error, and Page_UnLoaded writes the six combo indexes back to
' the registry.
Imports System.Windows.Navigation

Class cu_admin_import_page
    Dim dtCodes As New DataTable
    ''' <summary>
    ''' Filled once by attributesDB. Tables 0 to 4 hold types, statuses, regions, currencies and tax
    ''' codes, and the combos' SelectedIndex values are used directly as row indexes into these
    ''' tables.
    ''' </summary>
    Public dsDetails As New DataSet
    Private m_UserS As String
    Private locationURI As String = My.Settings.ConnectProtocol.ToString() & "://" & _
                 My.Settings.ConnectServer.ToString() & ":" & _
                 My.Settings.ConnectPort.ToString() & "/SrvMgr"
    Private lf As Integer
    Private lp As Integer
    Private pc As Integer

    ''' <summary>
    ''' Order-entry attributes fetched once by oeAttributesDB; only table 1, the ship methods, is
    ''' read on this page.
    ''' </summary>
    Private dsoeAttributesCache As New DataSet

    ''' <summary>
    ''' The staging table: 27 visible string columns in the fixed order that the CSV parser and the
    ''' Excel template rely on, followed by hidden integer ID columns that validate fills in.
    ''' </summary>
    Dim dtImport As New DataTable
    ''' <summary>
    ''' Reloaded from the server at the start of every validate pass and searched by AddressTypeID.
    ''' </summary>
    Dim dtAddressTypes As New DataTable

    ''' <summary>
    ''' Passed with My.Settings.UserID to every server call on this page, so it should be set before
    ''' the page loads, because Page_Loaded already uses it in the attribute fetch.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' tableSchema runs first, so the grid is bound and the caption shows zero errors even if the
    ''' attribute fetch then fails. detailsSectionLoad logs its own error and returns False, in
    ''' which case this handler stops without marking the event handled.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        statBarSettings()
        tableSchema()
        Try
            Dim st As Boolean
            st = detailsSectionLoad()
            If st = False Then
                Return
            End If
            lf = 1
            ' Handled is set only after the attribute load has succeeded.
            e.Handled = True

        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to load form  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub


    Private Sub statBarSettings()

        Try

        Catch ex As Exception
            Dim strError As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Shows frmAdmin modally; the dialog result is not acted on, and the form is disposed once it
    ''' closes.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim fn As New frmAdmin
        If fn.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        End If
        fn.Dispose()
    End Sub

    ''' <summary>
    ''' Returns to the previous page in the journal. When there is none, for example when this page
    ''' was the first one shown, it navigates to HomePage.xaml instead.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim AdminBrowser As NavigationService = _
                    NavigationService.GetNavigationService(Me)
                AdminBrowser.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shuts down the whole application rather than just leaving this page.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Shown non-modally, so the about form stays open alongside the page.
    ''' </summary>
    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim msg As New frmAbout
        msg.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates this page's host to the manual URL from settings. A missing or malformed URL makes
    ''' the Uri constructor throw, and that error is logged instead of raised.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim hpBrowser As NavigationService = _
                NavigationService.GetNavigationService(Me)
            hpBrowser.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Closes the same way as mnuClose_Click: back if the journal allows it, otherwise
    ''' HomePage.xaml.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim AdminBrowser As NavigationService = _
                    NavigationService.GetNavigationService(Me)
                AdminBrowser.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        stdexcel()
    End Sub

    ''' <summary>
    ''' Hands the grid's data source, which is dtImport, to the Excel export with an empty report
    ''' string, so the export includes whatever rows are currently staged, whether or not they
    ''' passed validation.
    ''' </summary>
    Private Sub stdexcel()
        Dim report As String = ""

        Dim prt As New pmsPrintFunctions.ExcelPrintData

        prt.CopyToExcel(Me.dgvImport.DataSource, report)

    End Sub
    ''' <summary>
    ''' Fetches the customer attribute tables only while dsDetails is still empty, so later calls
    ''' reuse the cached set. The returned set is copied before it is kept.
    ''' </summary>
    Private Sub attributesDB()
        If dsDetails.Tables.Count = 0 Then
            '11  customertypes
            '12  customerstatus
            '13  customerregion
            '14  customercurrency
            '15  customertaxcodes
            Dim customerdb As rem_gen.IadminCustomer
            ' Activator.GetObject returns a remoting proxy for the interface at locationURI; the
            ' server is not contacted until Attributes is invoked on it.
            customerdb = DirectCast(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
            dsDetails = customerdb.Attributes(My.Settings.UserID, m_UserS).Copy

        End If
    End Sub
    ''' <summary>
    ''' Each combo's selection change is marked handled so it stops bubbling to parent elements. The
    ''' chosen defaults are read only later, by DefaultValuesNeeded and validate.
    ''' </summary>
    Private Sub cmbType_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub cmbStatus_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub cmbRegion_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub cmbCurrency_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub cmbTaxCode_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub cmbDefaultShipMethod_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub cmbAddCodes_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Binds each default combo to its attribute table and then restores its saved index. Returns
    ''' False only when something outside the per-combo registry blocks fails, such as the remote
    ''' fetch or a missing table.
    ''' </summary>
    Private Function detailsSectionLoad() As Boolean
        Try

            attributesDB()

            Dim Idx As Integer

            '11  customertypes
            '12  customerstatus
            '13  customerregion
            '14  customercurrency
            '15  customertaxcodes
            Me.cmbType.SelectedValuePath = "CustomerTypeID"
            Me.cmbType.DisplayMemberPath = "CustomerType"
            ' Binding the unsorted DefaultView keeps the combo order equal to the table row order.
            ' DefaultValuesNeeded and validate depend on this when they use SelectedIndex as a row
            ' index.
            Me.cmbType.ItemsSource = dsDetails.Tables(0).DefaultView
            Try
                Dim rkey As Microsoft.Win32.RegistryKey
                ' The key is named after this page's Name and is opened read-only here. It exists
                ' only after saveIndexes has run at least once.
                rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If rkey IsNot Nothing Then
                    ' saveIndexes stores the values as strings, so CType turns "2" into 2. A
                    ' missing value gives 0, a stored "-1" leaves the combo with no selection, and
                    ' any exception while reading is swallowed so a bad stored value cannot stop
                    ' the load.
                    Dim savedIndex As Object = rkey.GetValue("type", 0)
                    rkey.Close()
                    Me.cmbType.SelectedIndex = CType(savedIndex, Integer)
                End If
            Catch ex As Exception

            End Try

            Me.cmbStatus.SelectedValuePath = "CustomerStatusID"
            Me.cmbStatus.DisplayMemberPath = "CustomerStatus"
            Me.cmbStatus.ItemsSource = dsDetails.Tables(1).DefaultView
            Try
                Dim rkey As Microsoft.Win32.RegistryKey
                rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If rkey IsNot Nothing Then
                    Dim savedIndex As Object = rkey.GetValue("status", 0)
                    rkey.Close()
                    Me.cmbStatus.SelectedIndex = CType(savedIndex, Integer)
                End If
            Catch ex As Exception

            End Try

            Me.cmbRegion.SelectedValuePath = "RegionID"
            Me.cmbRegion.DisplayMemberPath = "Region"
            Me.cmbRegion.ItemsSource = dsDetails.Tables(2).DefaultView
            Try
                Dim rkey As Microsoft.Win32.RegistryKey
                rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If rkey IsNot Nothing Then
                    Dim savedIndex As Object = rkey.GetValue("region", 0)
                    rkey.Close()
                    Me.cmbRegion.SelectedIndex = CType(savedIndex, Integer)
                End If
            Catch ex As Exception

            End Try

            Me.cmbCurrency.SelectedValuePath = "CurrencyID"
            Me.cmbCurrency.DisplayMemberPath = "Currency"
            Me.cmbCurrency.ItemsSource = dsDetails.Tables(3).DefaultView
            ' The currency from settings is applied first. Once the registry key exists, its
            ' stored currency index replaces that choice.
            If My.Settings.CurrencyID > 0 Then
                Me.cmbCurrency.SelectedValue = My.Settings.CurrencyID
            End If
            Try
                Dim rkey As Microsoft.Win32.RegistryKey
                rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If rkey IsNot Nothing Then
                    Dim savedIndex As Object = rkey.GetValue("currency", 0)
                    rkey.Close()
                    Me.cmbCurrency.SelectedIndex = CType(savedIndex, Integer)
                End If
            Catch ex As Exception

            End Try


            ' Tax codes are added as plain strings such as "S1  -  %17.5" rather than bound, so
            ' this combo has no ID as its SelectedValue. validate and DefaultValuesNeeded
            ' therefore read TaxCodeID and TaxCode from table 4 at the SelectedIndex.
            For Idx = 0 To dsDetails.Tables(4).Rows.Count - 1
                Me.cmbTaxCode.Items.Add(dsDetails.Tables(4).Rows(Idx).Item("TaxCode") + "  -  %" + _
                dsDetails.Tables(4).Rows(Idx).Item("TaxRate").ToString())
            Next
            Try
                Dim rkey As Microsoft.Win32.RegistryKey
                rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If rkey IsNot Nothing Then
                    Dim savedIndex As Object = rkey.GetValue("tax", 0)
                    rkey.Close()
                    Me.cmbTaxCode.SelectedIndex = CType(savedIndex, Integer)
                End If
            Catch ex As Exception

            End Try

            ' The ship method combo is filled last, from a separate remote call.
            loadoeAttributes()

        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to load customer attributes "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Uses the same fetch-once caching as attributesDB, but against the administration interface.
    ''' </summary>
    Private Sub oeAttributesDB()
        If dsoeAttributesCache.Tables.Count = 0 Then

            '1 - Shipping Methods
            '2 - Warranty Periods
            '3 - Quote Conditions
            '4 - Quote delivery time
            '5 - Quote validity
            '6 - order delivery time

            '71  shippingmethods
            '72  orderwarrantyperiod
            '73  orderdeliveryperiod /performa
            '74  orderdeliveryperiod /order
            '75  quotedeliveryperiod
            '76  quotevalidityperiod
            '77  quoteconditions
            Dim adminDB As rem_gen.Iadministration
            adminDB = DirectCast(Activator.GetObject(GetType(rem_gen.Iadministration), locationURI), rem_gen.Iadministration)
            dsoeAttributesCache = adminDB.oeAttributesload(My.Settings.UserID, m_UserS).Copy


        End If
    End Sub
    ''' <summary>
    ''' Errors here are logged but not returned, so detailsSectionLoad still reports success when
    ''' ship methods fail to load.
    ''' </summary>
    Private Sub loadoeAttributes()

        Try

            oeAttributesDB()
            Me.cmbDefaultShipMethod.SelectedValuePath = "ShipMethodID"
            Me.cmbDefaultShipMethod.DisplayMemberPath = "ShipMethod"
            ' Table 1 of the order-entry set supplies the ship methods. DefaultValuesNeeded and
            ' validate index the same table with this combo's SelectedIndex.
            Me.cmbDefaultShipMethod.ItemsSource = dsoeAttributesCache.Tables(1).DefaultView
            Try
                Dim rkey As Microsoft.Win32.RegistryKey
                rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If rkey IsNot Nothing Then
                    Dim savedIndex As Object = rkey.GetValue("ship", 0)
                    rkey.Close()
                    Me.cmbDefaultShipMethod.SelectedIndex = CType(savedIndex, Integer)
                End If
            Catch ex As Exception

            End Try


        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable load oe attributes "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Adding a column whose name already exists throws, so a second call on the same page instance
    ''' would fail at the first Add. Page_Loaded is the only caller here.
    ''' </summary>
    Private Sub tableSchema()
        ' Unique makes the table reject a second row with the same AccountName while constraints
        ' are enforced. It does not make AccountName a primary key, so LoadDataRow in selectfile
        ' always adds new rows.
        dtImport.Columns.Add("AccountName", GetType(String)).Unique = True
        dtImport.Columns.Add("Type", GetType(String))
        dtImport.Columns.Add("CreditLimit", GetType(String))
        dtImport.Columns.Add("Status", GetType(String))
        dtImport.Columns.Add("Region", GetType(String))
        dtImport.Columns.Add("ShipMethod", GetType(String))
        dtImport.Columns.Add("TaxCode", GetType(String))
        dtImport.Columns.Add("CurrencySymbol", GetType(String))
        dtImport.Columns.Add("TaxNo", GetType(String))
        dtImport.Columns.Add("AddressInvoiceStreet", GetType(String))
        dtImport.Columns.Add("AddressInvoiceTown", GetType(String))
        dtImport.Columns.Add("AddressInvoiceState", GetType(String))
        dtImport.Columns.Add("AddressInvoiceZip", GetType(String))
        dtImport.Columns.Add("AddressInvoiceCountry", GetType(String))
        dtImport.Columns.Add("AddressInvoiceTel", GetType(String))
        dtImport.Columns.Add("AddressInvoiceEMail", GetType(String))
        dtImport.Columns.Add("AddressInvoiceFax", GetType(String))
        dtImport.Columns.Add("AddressInvoiceContact", GetType(String))
        dtImport.Columns.Add("AddressRecStreet", GetType(String))
        dtImport.Columns.Add("AddressRecTown", GetType(String))
        dtImport.Columns.Add("AddressRecState", GetType(String))
        dtImport.Columns.Add("AddressRecZip", GetType(String))
        dtImport.Columns.Add("AddressRecCountry", GetType(String))
        dtImport.Columns.Add("AddressRecTel", GetType(String))
        dtImport.Columns.Add("AddressRecEMail", GetType(String))
        dtImport.Columns.Add("AddressRecFax", GetType(String))
        dtImport.Columns.Add("AddressRecContact", GetType(String))
        ' The ID columns after the 27 input columns are filled by validate from the attribute
        ' tables and go with the rows to importAccounts.
        dtImport.Columns.Add("TypeID", GetType(Integer))
        dtImport.Columns.Add("StatusID", GetType(Integer))
        dtImport.Columns.Add("RegionID", GetType(Integer))
        dtImport.Columns.Add("ShipMethodID", GetType(Integer))
        dtImport.Columns.Add("TaxCodeID", GetType(Integer))
        dtImport.Columns.Add("CurrencyID", GetType(Integer))
        dtImport.Columns.Add("AccountID", GetType(String))

        ' Hidden columns are skipped by btnTemplateExcel_Click, so the template offers only the 27
        ' input columns.
        dtImport.Columns("CurrencyID").ColumnMapping = MappingType.Hidden
        dtImport.Columns("AccountID").ColumnMapping = MappingType.Hidden


        dtImport.Columns("TypeID").ColumnMapping = MappingType.Hidden
        dtImport.Columns("StatusID").ColumnMapping = MappingType.Hidden
        dtImport.Columns("RegionID").ColumnMapping = MappingType.Hidden

        dtImport.Columns("ShipMethodID").ColumnMapping = MappingType.Hidden
        dtImport.Columns("TaxCodeID").ColumnMapping = MappingType.Hidden
        ' These two are added after all the others, so they sit last in the schema. validate sets
        ' each to an address type ID, or to 0 unless both street and town are present.
        dtImport.Columns.Add("AddressInvoiceTypeID", GetType(Integer))
        dtImport.Columns.Add("AddressRecTypeID", GetType(Integer))
        dtImport.Columns("AddressRecTypeID").ColumnMapping = MappingType.Hidden
        dtImport.Columns("AddressInvoiceTypeID").ColumnMapping = MappingType.Hidden

        Dim ds1 As System.Windows.Forms.DataGridView = Me.dgvImport
        ds1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        ds1.BorderStyle = System.Windows.Forms.BorderStyle.None
        ds1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        ' Allowing added rows gives the grid a trailing new row. That row raises
        ' DefaultValuesNeeded and counts in dgvImport.Rows, but not in dtImport.Rows.
        ds1.AllowUserToAddRows = True
        ds1.ScrollBars = System.Windows.Forms.ScrollBars.Both
        ds1.AllowUserToDeleteRows = False
        ds1.RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
        ds1.AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
        ds1.AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
        ds1.BackgroundColor = System.Drawing.SystemColors.Window
        ds1.ForeColor = System.Drawing.Color.Black
        ds1.DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
        ds1.DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
        ds1.AutoGenerateColumns = True
        ds1.ReadOnly = False
        ds1.RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
        ds1.RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
        ds1.RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
        ds1.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
        ds1.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
        ' Only clears the local alias; the grid itself is unchanged.
        ds1 = Nothing
        Me.dgvImport.DataSource = dtImport
        ' Called here so the caption and row label show zero counts before any data is loaded.
        setErrorStatus()
    End Sub

    ''' <summary>
    ''' Recounts from scratch on every call by scanning the row errors that validate set, so it can
    ''' be called after any grid action. Counts are per row: a row with errors in three columns adds
    ''' 1 to the line total and 1 to each of those three column counts.
    ''' </summary>
    Private Sub setErrorStatus()
        Dim index As Integer = 0
        Dim ct As Integer = 0
        Dim shipMethodCt As Integer = 0
        Dim accountNameCt As Integer = 0

        Dim typeCt As Integer = 0
        Dim taxCodeCt As Integer = 0
        Dim currencyCt As Integer = 0
        Dim regionCt As Integer = 0
        Dim statusCt As Integer = 0

        For index = 0 To dtImport.Rows.Count - 1
            If dtImport.Rows(index).HasErrors Then
                ct = ct + 1
                ' A non-empty error string compares greater than "".
                ' CreditLimit and email errors only add to the line total.
                If dtImport.Rows(index).GetColumnError("AccountName") > "" Then accountNameCt = accountNameCt + 1
                If dtImport.Rows(index).GetColumnError("ShipMethod") > "" Then shipMethodCt = shipMethodCt + 1
                If dtImport.Rows(index).GetColumnError("Type") > "" Then typeCt = typeCt + 1
                If dtImport.Rows(index).GetColumnError("TaxCode") > "" Then taxCodeCt = taxCodeCt + 1
                If dtImport.Rows(index).GetColumnError("CurrencySymbol") > "" Then currencyCt = currencyCt + 1
                If dtImport.Rows(index).GetColumnError("Region") > "" Then regionCt = regionCt + 1
                If dtImport.Rows(index).GetColumnError("Status") > "" Then statusCt = statusCt + 1
            End If
        Next

        ' Resets the caption to "Preview" on every refresh, replacing the "Saved" text shown after
        ' an import.
        Me.txtCaptionText.Text = "Preview"
        Me.txtCaptionErrors.Text = "Error lines:  " + ct.ToString + _
        "  Column Errors - AccountName: " + accountNameCt.ToString + _
        "  ShipMethod: " + shipMethodCt.ToString + "  Type: " + typeCt.ToString + _
        "  TaxCode: " + taxCodeCt.ToString + "  Currency: " + currencyCt.ToString + _
        "  Region: " + regionCt.ToString + "  Status: " + statusCt.ToString



        ' With no selection, index stays -1 and the label reads "Row 0 of N"; with the third row
        ' selected it reads "Row 3 of N". The total is dtImport's count, which excludes the grid's
        ' new row.
        index = -1
        If dgvImport.SelectedRows.Count > 0 Then _
            index = dgvImport.SelectedRows(0).Index
        Me.lblRowImport.Text = "Row " & (index + 1).ToString & " of " & dtImport.Rows.Count.ToString
        Me.txtCurrentRow.Text = (index + 1).ToString
    End Sub

    ''' <summary>
    ''' Scrolls so that the typed 1-based row is at the top; for example, 5 puts row index 4 first.
    ''' The bound check uses the grid count, which includes the new row, so with 10 data rows the
    ''' number 11 is accepted and scrolls to the new row.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If SharedFunctions.WholeNumber.valid(Me.txtCurrentRow.Text) Then
            Dim cr As Integer = Me.txtCurrentRow.Text
            If cr <= dgvImport.Rows.Count Then
                dgvImport.FirstDisplayedScrollingRowIndex = cr - 1
                setErrorStatus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A click refreshes the row label after the user selects a row with the mouse.
    ''' </summary>
    Private Sub dgvImport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvImport.Click
        setErrorStatus()
    End Sub

    ''' <summary>
    ''' With full-row selection, moving CurrentCell also moves the selection, so the next click
    ''' reads the new row. The bound uses the grid count, so stepping forward can land on the
    ''' trailing new row.
    ''' </summary>
    Private Sub btnNextImport_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgvImport.SelectedRows.Count > 0 AndAlso dgvImport.SelectedRows(0).Index < dgvImport.Rows.Count - 1 Then
            ' RowIndex + 1 targets the first cell of the row below the current one.
            dgvImport.CurrentCell = dgvImport.Rows(dgvImport.CurrentCell.RowIndex + 1).Cells(0)
            setErrorStatus()
        End If
    End Sub

    ''' <summary>
    ''' Stops at the first row, because index 0 fails the greater-than-zero test.
    ''' </summary>
    Private Sub btnPreviousImport_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgvImport.SelectedRows.Count > 0 AndAlso dgvImport.SelectedRows(0).Index > 0 Then
            dgvImport.CurrentCell = dgvImport.Rows(dgvImport.CurrentCell.RowIndex - 1).Cells(0)
            setErrorStatus()
        End If
    End Sub

    ''' <summary>
    ''' Clear removes every row and its errors but keeps the schema and the grid binding.
    ''' </summary>
    Private Sub btnClearAll_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        dtImport.Clear()
        setErrorStatus()
    End Sub

    ''' <summary>
    ''' The new-row placeholder has no DataRow behind it, so it is skipped. Removing a bound grid
    ''' row deletes its DataRow, and AcceptChanges then drops any row still marked deleted, so the
    ''' counts stay correct.
    ''' </summary>
    Private Sub btnRemoveImport_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgvImport.SelectedRows.Count = 0 OrElse dgvImport.SelectedRows(0).IsNewRow Then
            Return
        End If
        dgvImport.Rows.RemoveAt(dgvImport.SelectedRows(0).Index)
        dtImport.AcceptChanges()
        setErrorStatus()
    End Sub

    ''' <summary>
    ''' Fires when the user starts a new grid row. It prefills the lookup columns with the names of
    ''' the current default selections and sets the credit limit to 0. If any default is unset,
    ''' verifyAttributes shows a message and the row starts empty.
    ''' </summary>
    Private Sub dgvImport_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvImport.DefaultValuesNeeded
        If verifyAttributes() = False Then Return

        With e.Row
            ' Each default is read by table row at the combo's index; for example, SelectedIndex 2
            ' reads row 2 of table 0. This works only because each combo lists rows in table
            ' order.
            .Cells("Type").Value = dsDetails.Tables(0).Rows(cmbType.SelectedIndex).Item("CustomerType")
            .Cells("Status").Value = dsDetails.Tables(1).Rows(cmbStatus.SelectedIndex).Item("CustomerStatus")
            .Cells("Region").Value = dsDetails.Tables(2).Rows(cmbRegion.SelectedIndex).Item("Region")
            .Cells("CurrencySymbol").Value = dsDetails.Tables(3).Rows(cmbCurrency.SelectedIndex).Item("CurrencySymbol")
            .Cells("ShipMethod").Value = dsoeAttributesCache.Tables(1).Rows(cmbDefaultShipMethod.SelectedIndex).Item("ShipMethod")
            .Cells("TaxCode").Value = dsDetails.Tables(4).Rows(cmbTaxCode.SelectedIndex).Item("TaxCode")
            ' The 0 is stored as "0" in the string column, which validate treats as no credit
            ' limit to check.
            .Cells("CreditLimit").Value = 0
        End With

    End Sub


    ''' <summary>
    ''' The template's column order follows the table's order (AccountName, Type, CreditLimit,
    ''' Status and so on). This is the same field order that the CSV pattern maps onto the first 27
    ''' columns.
    ''' </summary>
    Private Sub btnTemplateExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ct As Integer

        Dim objExcelReport As New pmsPrintFunctions.ExcelPrintData

        Dim cols As New ArrayList

        For ct = 0 To dtImport.Columns.Count - 1
            If dtImport.Columns(ct).ColumnMapping <> MappingType.Hidden Then
                cols.Add(dtImport.Columns(ct).ColumnName)
            End If
        Next
        objExcelReport.ImportTemplate(cols)

    End Sub


    Private Sub mnuFullTemplate_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        selectfile("csv")
    End Sub


    ''' <summary>
    ''' Excel import reads a named sheet, so the name must be entered before the file dialog opens.
    ''' </summary>
    Private Sub mnuImport_Excel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If txtWorkSheetName.Text = "" Then
            System.Windows.Forms.MessageBox.Show("Worksheet name must be specified", "Excel Import", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Return
        End If
        selectfile("xls")
    End Sub
    ''' <summary>
    ''' Both branches add to the rows already staged instead of replacing them. validate runs after
    ''' either branch, even when the dialog was cancelled, and any exception, including a locked
    ''' file, ends in the single log message below.
    ''' </summary>
    Private Sub selectfile(ByVal filetype As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            If filetype = "csv" Then
                'csv file
                Dim ofdg As New System.Windows.Forms.OpenFileDialog()
                Dim lineMatch As System.Text.RegularExpressions.Match
                Dim Data As System.IO.StreamReader
                Dim filecontents As String

                ' FilterIndex is 1-based, so 2 preselects the csv filter.
                ofdg.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                ofdg.FilterIndex = 2
                If ofdg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    ' The chosen file is read into memory all at once, and the reader is closed
                    ' before parsing starts.
                    Data = New System.IO.StreamReader(ofdg.OpenFile())
                    If Data Is Nothing Then
                        System.Windows.Forms.MessageBox.Show("No data loaded ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        Return
                    End If
                    filecontents = Data.ReadToEnd
                    Data.Close()
                    ' BeginLoadData suspends constraint checking and notifications while rows are
                    ' added, so a repeated AccountName in the file does not stop the loop;
                    ' EndLoadData checks the constraints again afterwards.
                    dtImport.BeginLoadData()
                    Dim stringregex As System.Text.RegularExpressions.Regex
                    Dim linePattern As String
                    stringregex = New System.Text.RegularExpressions.Regex("^([^,]+),([^,]\s*)$")
                    ' Each line must have exactly 27 comma-separated fields with a non-empty first
                    ' field. Multiline makes ^ and $ match at each line, and \r? allows Windows
                    ' line endings. Lines with fewer or more fields, quoted commas or an empty
                    ' account name fail to match and are not imported.
                    linePattern = "^([^,\r\n]+),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*)\r?$"
                    ' A file in which no line matches, for example one with 26 columns per line,
                    ' is rejected with a message before anything is loaded. EndLoadData is still
                    ' called so that constraint checking is restored.
                    If System.Text.RegularExpressions.Regex.Matches(filecontents, linePattern, System.Text.RegularExpressions.RegexOptions.Multiline).Count = 0 Then
                        System.Windows.Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        dtImport.EndLoadData()
                        Return
                    End If
                    ' The pattern is run a second time to iterate over the matches, which come
                    ' back in file order.
                    For Each lineMatch In System.Text.RegularExpressions.Regex.Matches(filecontents, linePattern, System.Text.RegularExpressions.RegexOptions.Multiline)
                        ' A line whose first field is exactly "AccountName" is treated as a header
                        ' row and skipped.
                        If lineMatch.Groups.Item(1).Value.ToString <> "AccountName" Then
                            ' fs is declared 0 to 26. Group n+1 goes into fs(n), because group 0
                            ' is the whole line.
                            Dim fs(26) As Object ' 27 fields in the insert
                            fs(0) = lineMatch.Groups.Item(1).Value.ToString
                            fs(1) = lineMatch.Groups.Item(2).Value.ToString
                            fs(2) = lineMatch.Groups.Item(3).Value.ToString
                            fs(3) = lineMatch.Groups.Item(4).Value.ToString
                            fs(4) = lineMatch.Groups.Item(5).Value.ToString
                            fs(5) = lineMatch.Groups.Item(6).Value.ToString
                            fs(6) = lineMatch.Groups.Item(7).Value.ToString
                            fs(7) = lineMatch.Groups.Item(8).Value.ToString
                            fs(8) = lineMatch.Groups.Item(9).Value.ToString
                            fs(9) = lineMatch.Groups.Item(10).Value.ToString
                            fs(10) = lineMatch.Groups.Item(11).Value.ToString
                            fs(11) = lineMatch.Groups.Item(12).Value.ToString
                            fs(12) = lineMatch.Groups.Item(13).Value.ToString
                            fs(13) = lineMatch.Groups.Item(14).Value.ToString
                            fs(14) = lineMatch.Groups.Item(15).Value.ToString
                            fs(15) = lineMatch.Groups.Item(16).Value.ToString
                            fs(16) = lineMatch.Groups.Item(17).Value.ToString
                            fs(17) = lineMatch.Groups.Item(18).Value.ToString
                            fs(18) = lineMatch.Groups.Item(19).Value.ToString
                            fs(19) = lineMatch.Groups.Item(20).Value.ToString
                            fs(20) = lineMatch.Groups.Item(21).Value.ToString
                            fs(21) = lineMatch.Groups.Item(22).Value.ToString
                            fs(22) = lineMatch.Groups.Item(23).Value.ToString
                            fs(23) = lineMatch.Groups.Item(24).Value.ToString
                            fs(24) = lineMatch.Groups.Item(25).Value.ToString
                            fs(25) = lineMatch.Groups.Item(26).Value.ToString
                            fs(26) = lineMatch.Groups.Item(27).Value.ToString
                            ' Passing 27 values fills the first 27 columns in schema order and
                            ' leaves the ID columns null until validate runs. With no primary key
                            ' each call appends a row, and False keeps the rows in the Added
                            ' state.
                            dtImport.LoadDataRow(fs, False)
                        End If
                    Next
                    Try
                        ' EndLoadData turns constraints back on, so a duplicate AccountName from
                        ' the file raises here. The error is logged and the import goes on to
                        ' validate with the loaded rows.
                        dtImport.EndLoadData()
                    Catch ex As Exception
                        ErrorMsgWrite.WriteMsg("Import CSV - some imported rows do not meet the table constraints", ex.Message, True)
                    End Try

                End If
            ElseIf filetype = "xls" Then
                Dim pathandfilename As String
                Dim ofdg As New Microsoft.Win32.OpenFileDialog()

                ofdg.Filter = "All files (*.*)|*.*|Excel files (*.xls)|*.xls"
                ofdg.FilterIndex = 2
                If ofdg.ShowDialog() = True Then
                    ' In the Jet OLE DB connection string, HDR=YES treats the first sheet row as
                    ' headers, so Fill matches them to dtImport column names by name, and sheet
                    ' columns with other names are added to dtImport as new columns.
                    ' MAXSCANROWS=16 limits how many rows are sampled to guess each column's type.
                    pathandfilename = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" _
                                      + ofdg.FileName + ";Extended Properties=""Excel 8.0;" _
                                      + "HDR=YES;MAXSCANROWS=16;"";"

                    Dim conn As New System.Data.OleDb.OleDbConnection(pathandfilename)
                    ' Any "]" is removed from the typed name so it cannot close the bracketed
                    ' identifier early, and the "$" suffix addresses the whole worksheet; for
                    ' example, "Customers" becomes [Customers$]. The adapter is given the
                    ' connection string, so it opens its own connection for Fill.
                    Dim da As New System.Data.OleDb.OleDbDataAdapter("Select * from [" + Me.txtWorkSheetName.Text.Replace("]", "") + "$]", pathandfilename)

                    conn.Open()
                    Try
                        da.Fill(dtImport)
                    Finally
                        ' Finally closes conn even when Fill throws, and the exception then
                        ' reaches the outer catch.
                        conn.Close()
                    End Try

                End If
            End If
            ' validate's result is not checked here; its own messages and logs report any
            ' problems.
            validate()
        Catch ex As Exception
            Dim strError As String = "Unable to read file. Check if used by another application. "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user revalidate after editing cells in the grid, and resets the wait cursor
    ''' afterwards.
    ''' </summary>
    Private Sub btnValidateAll_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        validate()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Checks the six default combos in a fixed order and stops at the first one with no selection,
    ''' showing one message. For example, with neither a tax code nor a region chosen, only the tax
    ''' code message appears.
    ''' </summary>
    Private Function verifyAttributes() As Boolean
        If cmbTaxCode.SelectedIndex < 0 Then
            System.Windows.Forms.MessageBox.Show("Default Tax code must be selected", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Return False
        End If
        If cmbCurrency.SelectedIndex < 0 Then
            System.Windows.Forms.MessageBox.Show("Default Currency must be selected.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Return False
        End If
        If cmbType.SelectedIndex < 0 Then
            System.Windows.Forms.MessageBox.Show("Default Customer type must be specified.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Return False
        End If
        If cmbStatus.SelectedIndex < 0 Then
            System.Windows.Forms.MessageBox.Show("Default Status must be specified.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Return False
        End If
        If cmbDefaultShipMethod.SelectedIndex < 0 Then
            System.Windows.Forms.MessageBox.Show("Default Ship Method must be specified.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Return False
        End If
        If cmbRegion.SelectedIndex < 0 Then
            System.Windows.Forms.MessageBox.Show("Default Region must be specified.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns False without touching any rows when address types cannot load or a default is
    ''' unset. Otherwise every row is reset and checked again, so errors from an earlier pass never
    ''' remain.
    ''' </summary>
    Private Function validate() As Boolean
        Try
            ' Address types are reloaded on every pass, so the Accounts and Receiving lookups use
            ' current server data.
            If loadAddressTypes() = False Then
                Return False
            End If

            If verifyAttributes() = False Then Return False

            'loaded values
            '11  customertypes
            '12  customerstatus
            '13  customerregion
            '14  customercurrency
            '15  customertaxcodes
            If cmbTaxCode.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Default Tax code must be selected", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Return False
            End If
            If cmbCurrency.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Default Currency must be selected.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Return False
            End If
            If cmbType.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Default Customer type must be specified.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Return False
            End If
            If cmbStatus.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Default Status must be specified.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Return False
            End If
            If cmbDefaultShipMethod.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Default Ship Method must be specified.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Return False
            End If
            If cmbRegion.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Default Region must be specified.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Return False
            End If

            ' Each lookup view is sorted on its name column because DataView.Find searches the
            ' sort key. Each view is built once here and reused for every row.
            Dim ckType As DataView
            ckType = New DataView(dsDetails.Tables(0))
            ckType.Sort = "CustomerType"
            ' SelectedValue is the ID column named in SelectedValuePath, here CustomerTypeID, and
            ' is used when a row's cell is blank. The description read by SelectedIndex is written
            ' into that blank cell.
            Dim ctyType As Integer = Me.cmbType.SelectedValue
            Dim ctyDesc As String = dsDetails.Tables(0).Rows(Me.cmbType.SelectedIndex).Item("CustomerType")
            Dim sta As DataView
            sta = New DataView(dsDetails.Tables(1))
            sta.Sort = "CustomerStatus"
            Dim staType As Integer = Me.cmbStatus.SelectedValue
            Dim staDesc As String = dsDetails.Tables(1).Rows(Me.cmbStatus.SelectedIndex).Item("CustomerStatus")
            Dim rs As DataView
            rs = New DataView(dsDetails.Tables(2))
            rs.Sort = "Region"
            Dim regType As Integer = Me.cmbRegion.SelectedValue
            Dim regDesc As String = dsDetails.Tables(2).Rows(Me.cmbRegion.SelectedIndex).Item("Region")
            Dim curType As Integer = Me.cmbCurrency.SelectedValue
            ' The currency default uses CurrencySymbol rather than the combo's display column,
            ' because import rows carry symbols.
            Dim curDesc As String = dsDetails.Tables(3).Rows(Me.cmbCurrency.SelectedIndex).Item("CurrencySymbol")
            Dim tax As DataView
            tax = New DataView(dsDetails.Tables(4))
            tax.Sort = "TaxCode"
            ' The tax combo holds plain strings, so both the ID and the code come from table 4 at
            ' the selected index.
            Dim taxType As Integer = dsDetails.Tables(4).Rows(Me.cmbTaxCode.SelectedIndex).Item("TaxCodeID")
            Dim taxDesc As String = dsDetails.Tables(4).Rows(Me.cmbTaxCode.SelectedIndex).Item("TaxCode")

            Dim shp As DataView
            shp = New DataView(dsoeAttributesCache.Tables(1))
            shp.Sort = "ShipMethod"
            Dim shpType As Integer = Me.cmbDefaultShipMethod.SelectedValue
            Dim shpDesc As String = dsoeAttributesCache.Tables(1).Rows(Me.cmbDefaultShipMethod.SelectedIndex).Item("ShipMethod")

            Dim tblDup As DataTable

            tblDup = New DataTable
            Dim nrw As DataRow

            ' AcceptChanges marks every remaining row unchanged before the loop and removes any
            ' row still marked deleted.
            dtImport.AcceptChanges()
            For Each nrw In dtImport.Rows
                ' Clearing first means every error seen after this pass was set during it.
                nrw.ClearErrors()

                ' Null cells become "" so the string comparisons that follow treat missing and
                ' blank cells the same way.
                If IsDBNull(nrw.Item("AccountName")) = True Then
                    nrw.Item("AccountName") = ""
                End If

                If IsDBNull(nrw.Item("Type")) = True Then
                    nrw.Item("Type") = ""
                End If

                If IsDBNull(nrw.Item("Status")) = True Then
                    nrw.Item("Status") = ""
                End If

                If IsDBNull(nrw.Item("Region")) = True Then
                    nrw.Item("Region") = ""
                End If

                If IsDBNull(nrw.Item("ShipMethod")) = True Then
                    nrw.Item("ShipMethod") = ""
                End If

                If IsDBNull(nrw.Item("TaxCode")) = True Then
                    nrw.Item("TaxCode") = ""
                End If

                If IsDBNull(nrw.Item("CurrencySymbol")) = True Then
                    nrw.Item("CurrencySymbol") = ""
                End If

                If IsDBNull(nrw.Item("TaxNo")) = True Then
                    nrw.Item("TaxNo") = ""
                End If

                If IsDBNull(nrw.Item("CreditLimit")) = True Then
                    nrw.Item("CreditLimit") = ""
                End If
                ' An empty credit limit is stored as "0", which the format check further down
                ' skips.
                If nrw.Item("CreditLimit") = "" Then
                    nrw.Item("CreditLimit") = "0"

                End If

                If IsDBNull(nrw.Item("AddressInvoiceStreet")) = True Then
                    nrw.Item("AddressInvoiceStreet") = ""
                End If
                If IsDBNull(nrw.Item("AddressInvoiceTown")) = True Then
                    nrw.Item("AddressInvoiceTown") = ""
                End If
                If IsDBNull(nrw.Item("AddressInvoiceState")) = True Then
                    nrw.Item("AddressInvoiceState") = ""
                End If
                If IsDBNull(nrw.Item("AddressInvoiceZip")) = True Then
                    nrw.Item("AddressInvoiceZip") = ""
                End If
                If IsDBNull(nrw.Item("AddressInvoiceCountry")) = True Then
                    nrw.Item("AddressInvoiceCountry") = ""
                End If
                If IsDBNull(nrw.Item("AddressInvoiceTel")) = True Then
                    nrw.Item("AddressInvoiceTel") = ""
                End If

                If IsDBNull(nrw.Item("AddressInvoiceEMail")) = True Then
                    nrw.Item("AddressInvoiceEMail") = ""
                End If
                If IsDBNull(nrw.Item("AddressInvoiceFax")) = True Then
                    nrw.Item("AddressInvoiceFax") = ""
                End If
                If IsDBNull(nrw.Item("AddressInvoiceContact")) = True Then
                    nrw.Item("AddressInvoiceContact") = ""
                End If


                If IsDBNull(nrw.Item("AddressRecStreet")) = True Then
                    nrw.Item("AddressRecStreet") = ""
                End If
                If IsDBNull(nrw.Item("AddressRecTown")) = True Then
                    nrw.Item("AddressRecTown") = ""
                End If
                If IsDBNull(nrw.Item("AddressRecState")) = True Then
                    nrw.Item("AddressRecState") = ""
                End If
                If IsDBNull(nrw.Item("AddressRecZip")) = True Then
                    nrw.Item("AddressRecZip") = ""
                End If
                If IsDBNull(nrw.Item("AddressRecCountry")) = True Then
                    nrw.Item("AddressRecCountry") = ""
                End If
                If IsDBNull(nrw.Item("AddressRecTel")) = True Then
                    nrw.Item("AddressRecTel") = ""
                End If

                If IsDBNull(nrw.Item("AddressRecEMail")) = True Then
                    nrw.Item("AddressRecEMail") = ""
                End If
                If IsDBNull(nrw.Item("AddressRecFax")) = True Then
                    nrw.Item("AddressRecFax") = ""
                End If
                If IsDBNull(nrw.Item("AddressRecContact")) = True Then
                    nrw.Item("AddressRecContact") = ""
                End If

                ' A later SetColumnError on AccountName replaces this text, so an empty name shows
                ' whichever message was set last. The row is counted once either way.
                If nrw.Item("AccountName") = "" Then nrw.SetColumnError("AccountName", "Account name must be specified")
                ' This makes one remote call per row, so 500 rows means 500 round trips. It only
                ' checks names already stored. Duplicates inside the import are checked on the
                ' next line.
                If verifyAccNameNewDB(nrw.Item("AccountName")) = False Then nrw.SetColumnError("AccountName", "Account name exists")
                ' Select returns every row with this name, including the current row, so a count
                ' above 1 means a repeat. Single quotes are doubled for the filter syntax; for
                ' example, A'B becomes 'A''B'.
                If nrw.Item("AccountName") <> "" AndAlso dtImport.Select("AccountName = '" & CStr(nrw.Item("AccountName")).Replace("'", "''") & "'").Length > 1 Then nrw.SetColumnError("AccountName", "Account name repeated in import")


                ' A blank cell takes the default name and ID. A non-blank cell must match a type
                ' name through Find; otherwise the row gets "Type not defined" and TypeID 0, for
                ' example when a type is misspelt. Status, region, tax code and ship method follow
                ' the same pattern.
                If nrw.Item("Type") = "" Then
                    nrw.Item("Type") = ctyDesc
                    nrw.Item("TypeID") = ctyType
                Else
                    Dim rtnType As Integer
                    ' Find returns a position within the sorted view, so the ID is read through
                    ' ckType rather than through dsDetails.Tables(0).
                    rtnType = ckType.Find(nrw.Item("Type"))
                    If rtnType < 0 Then
                        nrw.SetColumnError("Type", "Type not defined")
                        nrw.Item("TypeID") = 0
                    Else
                        nrw.Item("TypeID") = ckType(rtnType).Item("CustomerTypeID")
                    End If

                End If

                If nrw.Item("Status") = "" Then
                    nrw.Item("Status") = staDesc
                    nrw.Item("StatusID") = staType
                Else
                    Dim rtnType As Integer
                    rtnType = sta.Find(nrw.Item("Status"))
                    If rtnType < 0 Then
                        nrw.SetColumnError("Status", "Status not defined")
                        nrw.Item("StatusID") = 0
                    Else
                        nrw.Item("StatusID") = sta(rtnType).Item("CustomerStatusID")
                    End If

                End If

                If nrw.Item("Region") = "" Then
                    nrw.Item("Region") = regDesc
                    nrw.Item("RegionID") = regType
                Else
                    Dim rtnType As Integer
                    rtnType = rs.Find(nrw.Item("Region"))
                    If rtnType < 0 Then
                        nrw.SetColumnError("Region", "Region not defined")
                        nrw.Item("RegionID") = 0
                    Else
                        nrw.Item("RegionID") = rs(rtnType).Item("RegionID")
                    End If

                End If

                If nrw.Item("CurrencySymbol") = "" Then
                    nrw.Item("CurrencySymbol") = curDesc
                    nrw.Item("CurrencyID") = curType
                Else
                    ' Currency symbols are matched by a linear scan rather than a sorted view.
                    ' With no match, the loop ends with y equal to the row count (for example 3
                    ' after checking rows 0 to 2), which signals not found; exiting on a match
                    ' leaves y below the count. An empty currency table gives y = 0 = count, so
                    ' every symbol is rejected.
                    Dim y As Integer
                    For y = 0 To dsDetails.Tables(3).Rows.Count - 1
                        ' The symbol text must be equal; for example, "$" matches only a "$"
                        ' entry.
                        If nrw.Item("CurrencySymbol") = dsDetails.Tables(3).Rows(y).Item("CurrencySymbol") Then
                            nrw.Item("CurrencyID") = dsDetails.Tables(3).Rows(y).Item("CurrencyID")
                            Exit For
                        End If

                    Next
                    If y = dsDetails.Tables(3).Rows.Count Then
                        nrw.SetColumnError("CurrencySymbol", "Currency not defined")
                        nrw.Item("CurrencyID") = 0
                    End If
                End If

                If nrw.Item("TaxCode") = "" Then
                    nrw.Item("TaxCode") = taxDesc
                    nrw.Item("TaxCodeID") = taxType
                Else
                    Dim rtnType As Integer
                    rtnType = tax.Find(nrw.Item("TaxCode"))
                    If rtnType < 0 Then
                        nrw.SetColumnError("TaxCode", "Tax code not defined")
                        nrw.Item("TaxCodeID") = 0
                    Else
                        nrw.Item("TaxCodeID") = tax(rtnType).Item("TaxCodeID")
                    End If

                End If

                If nrw.Item("ShipMethod") = "" Then
                    nrw.Item("ShipMethod") = shpDesc
                    nrw.Item("ShipMethodID") = shpType
                Else
                    Dim rtnType As Integer
                    rtnType = shp.Find(nrw.Item("ShipMethod"))
                    If rtnType < 0 Then
                        nrw.SetColumnError("ShipMethod", "ShipMethod not defined")
                        nrw.Item("ShipMethodID") = 0
                    Else
                        nrw.Item("ShipMethodID") = shp(rtnType).Item("ShipMethodID")
                    End If

                End If
                ' "0" skips the format check. Any other value, such as "1500.00" or "abc", goes to
                ' verifyDecimal, and a failure sets a CreditLimit error.
                If nrw.Item("CreditLimit") <> "0" Then
                    If SharedFunctions.verifyDecimal.valid(nrw.Item("CreditLimit")) = False Then
                        nrw.SetColumnError("CreditLimit", "Credit Limit must be in a ##.00 format")
                    End If
                End If
                'verify address entries

                If IsDBNull(nrw.Item("AddressInvoiceStreet")) = True Then
                    nrw.Item("AddressInvoiceStreet") = ""
                End If
                If IsDBNull(nrw.Item("AddressInvoiceTown")) = True Then
                    nrw.Item("AddressInvoiceTown") = ""
                End If

                ' The type ID starts at 0 and becomes the Accounts address type only when both
                ' street and town are filled; a street with no town leaves 0. AddressTypeID also
                ' returns 0 when the name is not among the loaded types.
                nrw.Item("AddressInvoiceTypeID") = 0
                If nrw.Item("AddressInvoiceStreet") > "" And nrw.Item("AddressInvoiceTown") > "" Then
                    nrw.Item("AddressInvoiceTypeID") = AddressTypeID("Accounts")
                End If

                If IsDBNull(nrw.Item("AddressRecStreet")) = True Then
                    nrw.Item("AddressRecStreet") = ""
                End If
                If IsDBNull(nrw.Item("AddressRecTown")) = True Then
                    nrw.Item("AddressRecTown") = ""
                End If

                ' The receiving address follows the same rule, using the Receiving address type.
                nrw.Item("AddressRecTypeID") = 0
                If nrw.Item("AddressRecStreet") > "" And nrw.Item("AddressRecTown") > "" Then
                    nrw.Item("AddressRecTypeID") = AddressTypeID("Receiving")
                End If
                'end verify addresss items

                If nrw.Item("AddressInvoiceEmail") <> "" Then
                    ' Only non-empty email cells are checked with SharedFunctions.EMail.valid;
                    ' blank email cells are accepted.
                    If Not SharedFunctions.EMail.valid(CType(nrw.Item("AddressInvoiceEmail"), String)) Then
                        nrw.SetColumnError("AddressInvoiceEmail", "email address format incorrect")
                    End If
                End If

                If nrw.Item("AddressRecEmail") <> "" Then
                    If Not SharedFunctions.EMail.valid(CType(nrw.Item("AddressRecEmail"), String)) Then
                        nrw.SetColumnError("AddressRecEmail", "email address format incorrect")
                    End If
                End If

            Next

        Catch ex As Exception
            Dim strError As String = "Unable to validate preview "
            ErrorMsgWrite.WriteMsg(strError, ex.Message.ToString, True)
            Return False

        End Try

        ' The caption and row label are refreshed only after a complete pass. An exception
        ' part-way through the loop leaves rows partly checked and the caption unchanged.
        setErrorStatus()
        Return True
    End Function

    ''' <summary>
    ''' Returns False when the server returns any row for the name, which means the name already
    ''' exists. Each call creates a new proxy and makes its own round trip.
    ''' </summary>
    Private Function verifyAccNameNewDB(ByVal str As String) As Boolean

        Dim cust As rem_gen.IadminCustomer
        cust = DirectCast(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)

        Dim tblDup As New DataTable
        tblDup = cust.verifyAccountName(str, My.Settings.UserID, m_UserS).Copy
        If tblDup.Rows.Count > 0 Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Replaces dtAddressTypes with a fresh copy on each call. On failure the earlier contents may
    ''' already have been cleared, and validate stops.
    ''' </summary>
    Private Function loadAddressTypes() As Boolean
        Try
            Dim aDr As New Addresses
            dtAddressTypes.Clear()
            dtAddressTypes = aDr.loadAddressTypes(My.Settings.UserID, m_UserS).Copy

        Catch ex As Exception
            Dim strError As String = Me.Title & " ,  Error - unable to load Address Types  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Looks up a type name such as "Accounts" in the loaded address types and returns its ID. It
    ''' returns 0 when the name is missing or the lookup throws, so a missing type leaves addresses
    ''' without a type instead of stopping validation.
    ''' </summary>
    Private Function AddressTypeID(ByVal AdrType As String) As Integer
        Try

            Dim AdrCh As New DataView(dtAddressTypes)
            Dim rtnType As Integer

            AdrCh.Sort = "AddressType"

            ' Find depends on the Sort set just above, and it returns a position in the sorted
            ' view, which indexes the view rather than the table.
            rtnType = AdrCh.Find(AdrType)
            If rtnType < 0 Then
                Return 0
            Else
                Return AdrCh(rtnType).Item("AddressTypeID")
            End If

        Catch ex As Exception
            Dim strError As String = Me.Title & " ,  Error - unable to find address type "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Revalidates before saving because cells may have been edited since the last pass. Any
    ''' remaining row error blocks the save, and an empty table returns without a message.
    ''' </summary>
    Private Sub btnImportSave_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim res As String = System.Windows.Forms.MessageBox.Show("Save new account details.", Me.Title, System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question)
        If res = vbOK Then
            If validate() = False Then Return

            ' The table reports HasErrors when any of its rows carries a column error set by
            ' validate.
            If dtImport.HasErrors = True Then
                System.Windows.Forms.MessageBox.Show("Import errors must be cleared first", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop)
                Return
            End If

            Try

                If dtImport.Rows.Count = 0 Then Return
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                Dim sd As rem_gen.IadminCustomer
                sd = DirectCast(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
                ' The whole table is sent to the server in one call, including the hidden ID
                ' columns filled by validate. The rows stay in the grid after the save.
                sd.importAccounts(dtImport, My.Settings.UserID, m_UserS)
                setErrorStatus()


                ' Set after setErrorStatus, which writes "Preview", so the caption ends as
                ' "Saved".
                Me.txtCaptionText.Text = "Saved"

            Catch ex As Exception
                Dim strError As String = Me.Title & " ,  Error - unable to save new account details "
                ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Saves the default selections when the page unloads, so the next load restores them.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub
    ''' <summary>
    ''' Writes six values (type, status, region, currency, tax and ship) as index strings under the
    ''' key named after the page. Each value has its own Try, so one failure does not stop the rest,
    ''' and errors are swallowed. The first block creates the key when it is missing, so the later
    ''' blocks normally take the open-and-set branch.
    ''' </summary>
    Private Sub saveIndexes()
        'customers window registrations
        'record the customer type index
        Try


            Dim rkey As Microsoft.Win32.RegistryKey
            ' Opened writable here, unlike the read-only opens in detailsSectionLoad and
            ' loadoeAttributes.
            rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If rkey IsNot Nothing Then
                ' A combo with no selection stores "-1", which the next load applies as no
                ' selection.
                rkey.SetValue("type", Me.cmbType.SelectedIndex.ToString)
                rkey.Close()
            Else
                Dim CurrentUserKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser

                Dim SoftwareKey As Microsoft.Win32.RegistryKey
                ' CreateSubKey opens a key that already exists or creates a missing one, so the
                ' chain under Software is built in one pass.
                SoftwareKey = CurrentUserKey.OpenSubKey("Software", True)
                Dim MySoftwareKey As Microsoft.Win32.RegistryKey = SoftwareKey.CreateSubKey("Beltevex")
                Dim MyAppKey As Microsoft.Win32.RegistryKey = MySoftwareKey.CreateSubKey(Me.Name)

                MyAppKey.SetValue("type", Me.cmbType.SelectedIndex.ToString)
                MyAppKey.Close()
                MySoftwareKey.Close()
                SoftwareKey.Close()

            End If
        Catch ex As Exception

        End Try

        'record the customer status index

        Try
            Dim rkey As Microsoft.Win32.RegistryKey
            rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If rkey IsNot Nothing Then
                rkey.SetValue("status", Me.cmbStatus.SelectedIndex.ToString)
                rkey.Close()
            Else
                Dim CurrentUserKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser

                Dim SoftwareKey As Microsoft.Win32.RegistryKey
                SoftwareKey = CurrentUserKey.OpenSubKey("Software", True)
                Dim MySoftwareKey As Microsoft.Win32.RegistryKey = SoftwareKey.CreateSubKey("Beltevex")
                Dim MyAppKey As Microsoft.Win32.RegistryKey = MySoftwareKey.CreateSubKey(Me.Name)

                MyAppKey.SetValue("status", Me.cmbStatus.SelectedIndex.ToString)
                MyAppKey.Close()
                MySoftwareKey.Close()
                SoftwareKey.Close()

            End If


        Catch ex As Exception

        End Try
        'record the customer region
        Try
            Dim rkey As Microsoft.Win32.RegistryKey
            rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If rkey IsNot Nothing Then
                rkey.SetValue("region", Me.cmbRegion.SelectedIndex.ToString)
                rkey.Close()
            Else
                Dim CurrentUserKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser

                Dim SoftwareKey As Microsoft.Win32.RegistryKey
                SoftwareKey = CurrentUserKey.OpenSubKey("Software", True)
                Dim MySoftwareKey As Microsoft.Win32.RegistryKey = SoftwareKey.CreateSubKey("Beltevex")
                Dim MyAppKey As Microsoft.Win32.RegistryKey = MySoftwareKey.CreateSubKey(Me.Name)

                MyAppKey.SetValue("region", Me.cmbRegion.SelectedIndex.ToString)
                MyAppKey.Close()
                MySoftwareKey.Close()
                SoftwareKey.Close()

            End If
        Catch ex As Exception

        End Try

        'record the customer currency index

        Try
            Dim rkey As Microsoft.Win32.RegistryKey
            rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If rkey IsNot Nothing Then
                rkey.SetValue("currency", Me.cmbCurrency.SelectedIndex.ToString)
                rkey.Close()
            Else
                Dim CurrentUserKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser

                Dim SoftwareKey As Microsoft.Win32.RegistryKey
                SoftwareKey = CurrentUserKey.OpenSubKey("Software", True)
                Dim MySoftwareKey As Microsoft.Win32.RegistryKey = SoftwareKey.CreateSubKey("Beltevex")
                Dim MyAppKey As Microsoft.Win32.RegistryKey = MySoftwareKey.CreateSubKey(Me.Name)

                MyAppKey.SetValue("currency", Me.cmbCurrency.SelectedIndex.ToString)
                MyAppKey.Close()
                MySoftwareKey.Close()
                SoftwareKey.Close()

            End If
        Catch ex As Exception

        End Try

        'record the customer tax index

        Try
            Dim rkey As Microsoft.Win32.RegistryKey
            rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If rkey IsNot Nothing Then
                rkey.SetValue("tax", Me.cmbTaxCode.SelectedIndex.ToString)
                rkey.Close()
            Else
                Dim CurrentUserKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser

                Dim SoftwareKey As Microsoft.Win32.RegistryKey
                SoftwareKey = CurrentUserKey.OpenSubKey("Software", True)
                Dim MySoftwareKey As Microsoft.Win32.RegistryKey = SoftwareKey.CreateSubKey("Beltevex")
                Dim MyAppKey As Microsoft.Win32.RegistryKey = MySoftwareKey.CreateSubKey(Me.Name)

                MyAppKey.SetValue("tax", Me.cmbTaxCode.SelectedIndex.ToString)
                MyAppKey.Close()
                MySoftwareKey.Close()
                SoftwareKey.Close()

            End If
        Catch ex As Exception

        End Try

        'record the customer shipping index
        Try


            Dim rkey As Microsoft.Win32.RegistryKey
            rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If rkey IsNot Nothing Then
                rkey.SetValue("ship", Me.cmbDefaultShipMethod.SelectedIndex.ToString)
                rkey.Close()
            Else
                Dim CurrentUserKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser

                Dim SoftwareKey As Microsoft.Win32.RegistryKey
                SoftwareKey = CurrentUserKey.OpenSubKey("Software", True)
                Dim MySoftwareKey As Microsoft.Win32.RegistryKey = SoftwareKey.CreateSubKey("Beltevex")
                Dim MyAppKey As Microsoft.Win32.RegistryKey = MySoftwareKey.CreateSubKey(Me.Name)

                MyAppKey.SetValue("ship", Me.cmbDefaultShipMethod.SelectedIndex.ToString)
                MyAppKey.Close()
                MySoftwareKey.Close()
                SoftwareKey.Close()

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Marks Backspace as handled so that elements further along the route do not act on it. Other
    ''' keys pass through unchanged.
    ''' </summary>
    Private Sub BackKey_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)

        If e.Key = System.Windows.Input.Key.Back Then

            e.Handled = True

        End If

    End Sub

End Class
