Imports rem_gen
Imports SharedFunctions
Imports pmsPrintFunctions
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Web
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class su_admin_import_page
    Inherits System.Windows.Controls.Page
    Private dtCodes As New DataTable
    Public dsDetails As New DataSet
    Private m_UserS As String
    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    Private lf As Integer
    Private lp As Integer
    Private pc As Integer
    Private dsoeAttributesCache As New DataSet
    Dim dtImport As New DataTable
    Dim dtAddressTypes As New DataTable

    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

    ''' <summary>
    ''' tableSchema runs before the defaults load, so the grid columns exist even if loading fails.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        statBarSettings()
        tableSchema()
        Try
            If Not detailsSectionLoad() Then Exit Sub
            lf = 1
            e.Handled = True
        Catch ex As Exception
            Dim strS As String = Title & " , Error  - unable to load form  "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub

#Region "System"
    Private Sub statBarSettings()
        Try
        Catch ex As Exception
            Dim strS As String = Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dlg As New frmAdmin
        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        End If
        dlg.Dispose()
    End Sub

    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim navService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dlg As New frmAbout
        dlg.Show()
    End Sub


    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    Private Sub getHelpFile()
        Try
            Dim navService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            navService.Navigate(New Uri(My.Settings.manualURL), System.UriKind.Absolute, True)
        Catch ex As Exception
            Dim strS As String = Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim navService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strS As String = Title & " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub

#End Region

#Region "Events"
    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        stdexcel()
    End Sub
#End Region
#Region "Functions"
    Private Sub stdexcel()
        Dim xlsPrint As New pmsPrintFunctions.ExcelPrintData
        xlsPrint.CopyToExcel(dgvImport.DataSource, "")
    End Sub
#End Region
#Region "Details Information"
    ''' <summary>
    ''' Loaded from the service once per page instance; later calls keep the cached set.
    ''' </summary>
    Private Sub attributesDB()
        If dsDetails.Tables.Count = 0 Then
            Dim remGen As Iadministration = DirectCast(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            dsDetails = remGen.loadSuppAttributes(My.Settings.UserID, m_UserS).Copy
        End If
    End Sub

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
    ''' <summary>
    ''' Table layout from loadSuppAttributes used across the page: 0 type, 1 status, 2 currency, 3
    ''' tax code, 4 region. Ship methods come from Tables(1) of the oe attributes set.
    ''' </summary>
    Private Function detailsSectionLoad() As Boolean
        Try
            attributesDB()
            cmbType.SelectedValuePath = "SupplierTypeID"
            cmbType.DisplayMemberPath = "SupplierType"
            cmbType.ItemsSource = dsDetails.Tables(0).DefaultView
            Try
                ' This restores the index saved by saveIndexes, under a key named after the page's
                ' Name. A missing value falls back to 0, the first item. Any failure is ignored,
                ' so loading goes on.
                Dim rkApp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, False)
                If rkApp IsNot Nothing Then
                    cmbType.SelectedIndex = CInt(rkApp.GetValue("type", 0))
                    rkApp.Close()
                End If
            Catch ex As Exception
            End Try
            cmbStatus.DisplayMemberPath = "SupplierStatus"
            cmbStatus.SelectedValuePath = "SupplierStatusID"
            cmbStatus.ItemsSource = dsDetails.Tables(1).DefaultView
            Try
                Dim rkApp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, False)
                If rkApp IsNot Nothing Then
                    cmbStatus.SelectedIndex = CInt(rkApp.GetValue("status", 0))
                    rkApp.Close()
                End If
            Catch ex As Exception
            End Try
            cmbRegion.SelectedValuePath = "RegionID"
            cmbRegion.DisplayMemberPath = "Region"
            cmbRegion.ItemsSource = dsDetails.Tables(4).DefaultView
            Try
                Dim rkApp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, False)
                If rkApp IsNot Nothing Then
                    cmbRegion.SelectedIndex = CInt(rkApp.GetValue("region", 0))
                    rkApp.Close()
                End If
            Catch ex As Exception
            End Try
            cmbCurrency.SelectedValuePath = "CurrencyID"
            cmbCurrency.DisplayMemberPath = "Currency"
            cmbCurrency.ItemsSource = dsDetails.Tables(2).DefaultView
            ' The saved registry index below runs after this and replaces the setting whenever the
            ' key exists.
            If My.Settings.CurrencyID > 0 Then
                cmbCurrency.SelectedValue = My.Settings.CurrencyID
            End If
            Try
                Dim rkApp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, False)
                If rkApp IsNot Nothing Then
                    cmbCurrency.SelectedIndex = CInt(rkApp.GetValue("currency", 0))
                    rkApp.Close()
                End If
            Catch ex As Exception
            End Try

            Dim intR As Integer
            For intR = 0 To dsDetails.Tables(3).Rows.Count - 1
                ' Items are strings kept in row order; DefaultValuesNeeded and validate use the
                ' list position, not the text. For example, a row with TaxCode "S" and TaxRate 20
                ' shows as "S  -  %20".
                cmbTaxCode.Items.Add((dsDetails.Tables(3).Rows(intR).Item("TaxCode") + "  -  %") + dsDetails.Tables(3).Rows(intR).Item("TaxRate").ToString)
            Next

            Try
                Dim rkApp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, False)
                If rkApp IsNot Nothing Then
                    cmbTaxCode.SelectedIndex = CInt(rkApp.GetValue("tax", 0))
                    rkApp.Close()
                End If
            Catch ex As Exception
            End Try
            loadoeAttributes()
        Catch ex As Exception
            Dim strS As String = Title & " , Error  - unable to load supplier attributes "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    Private Sub oeAttributesDB()
        ' Loaded once per page instance, like dsDetails.
        If dsoeAttributesCache.Tables.Count = 0 Then
            Dim remGen As Iadministration = DirectCast(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            dsoeAttributesCache = remGen.oeAttributesload(My.Settings.UserID, m_UserS).Copy
        End If
    End Sub

    Private Sub loadoeAttributes()
        Try
            oeAttributesDB()
            cmbDefaultShipMethod.SelectedValuePath = "ShipMethodID"
            cmbDefaultShipMethod.DisplayMemberPath = "ShipMethod"
            cmbDefaultShipMethod.ItemsSource = dsoeAttributesCache.Tables(1).DefaultView
            Try
                Dim rkApp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, False)
                If rkApp IsNot Nothing Then
                    cmbDefaultShipMethod.SelectedIndex = CInt(rkApp.GetValue("ship", 0))
                    rkApp.Close()
                End If
            Catch ex As Exception
            End Try
        Catch ex As Exception
            Dim strS As String = Title & " , Error  - unable load oe attributes "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub
#End Region

#Region "dtImport table"
    Private Sub tableSchema()
        ' The first 18 columns, in this order, are the CSV field order read by selectfile and the
        ' header names the Excel import and template use. Inserting or reordering one here shifts
        ' every imported value. Unique makes the table refuse two rows with the same account name.
        dtImport.Columns.Add("AccountName", GetType(System.String)).Unique = True
        dtImport.Columns.Add("Type", GetType(System.String))
        dtImport.Columns.Add("CreditLimit", GetType(System.String))
        dtImport.Columns.Add("Status", GetType(System.String))
        dtImport.Columns.Add("Region", GetType(System.String))
        dtImport.Columns.Add("ShipMethod", GetType(System.String))
        dtImport.Columns.Add("TaxCode", GetType(System.String))
        dtImport.Columns.Add("CurrencySymbol", GetType(System.String))
        dtImport.Columns.Add("TaxNo", GetType(System.String))
        dtImport.Columns.Add("AddressSalesStreet", GetType(System.String))
        dtImport.Columns.Add("AddressSalesTown", GetType(System.String))
        dtImport.Columns.Add("AddressSalesState", GetType(System.String))
        dtImport.Columns.Add("AddressSalesZip", GetType(System.String))
        dtImport.Columns.Add("AddressSalesCountry", GetType(System.String))
        dtImport.Columns.Add("AddressSalesTel", GetType(System.String))
        dtImport.Columns.Add("AddressSalesEMail", GetType(System.String))
        dtImport.Columns.Add("AddressSalesFax", GetType(System.String))
        dtImport.Columns.Add("AddressSalesContact", GetType(System.String))

        dtImport.Columns.Add("TypeID", GetType(System.Int32))
        dtImport.Columns.Add("StatusID", GetType(System.Int32))
        dtImport.Columns.Add("RegionID", GetType(System.Int32))
        dtImport.Columns.Add("ShipMethodID", GetType(System.Int32))
        dtImport.Columns.Add("TaxCodeID", GetType(System.Int32))
        dtImport.Columns.Add("CurrencyID", GetType(System.Int32))
        dtImport.Columns.Add("AccountID", GetType(System.String))

        ' Hidden columns are left out of the Excel template; validate fills them.
        dtImport.Columns("CurrencyID").ColumnMapping = MappingType.Hidden
        dtImport.Columns("AccountID").ColumnMapping = MappingType.Hidden
        dtImport.Columns("TypeID").ColumnMapping = MappingType.Hidden
        dtImport.Columns("StatusID").ColumnMapping = MappingType.Hidden
        dtImport.Columns("RegionID").ColumnMapping = MappingType.Hidden
        dtImport.Columns("ShipMethodID").ColumnMapping = MappingType.Hidden
        dtImport.Columns("TaxCodeID").ColumnMapping = MappingType.Hidden

        dtImport.Columns.Add("AddressSalesTypeID", GetType(System.Int32))
        dtImport.Columns("AddressSalesTypeID").ColumnMapping = MappingType.Hidden

        With dgvImport
            .EditMode = DataGridViewEditMode.EditOnEnter
            .BorderStyle = BorderStyle.None
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' The blank new row is where DefaultValuesNeeded fills in the defaults.
            .AllowUserToAddRows = True
            .ScrollBars = ScrollBars.Both
            ' Rows can be removed only through btnRemoveImport.
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .AutoGenerateColumns = True
            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver
        End With

        dgvImport.DataSource = dtImport
        setErrorStatus()
    End Sub

    ''' <summary>
    ''' This recounts over all rows on each call. It runs after every change to the table or the
    ''' selection.
    ''' </summary>
    Private Sub setErrorStatus()
        Dim roww As Integer = 0
        Dim ii As Integer
        Dim iA, iT, iC, iTax, iR, iCurr, iReg, iStat As Integer

        iA = 0
        iT = 0
        iC = 0
        iTax = 0
        iR = 0
        iCurr = 0
        iReg = 0
        iStat = 0
        roww = 0

        ' Counters match columns through the caption below, not through their names: iC counts
        ' ShipMethod, iTax counts Type and iR counts TaxCode. CreditLimit and AddressSalesEMail
        ' errors add only to the error-line total iT.
        For ii = 0 To dtImport.Rows.Count - 1
            If dtImport.Rows(ii).HasErrors Then
                iT += 1
                If dtImport.Rows(ii).GetColumnError("AccountName") > "" Then iA += 1
                If dtImport.Rows(ii).GetColumnError("ShipMethod") > "" Then iC += 1
                If dtImport.Rows(ii).GetColumnError("Type") > "" Then iTax += 1
                If dtImport.Rows(ii).GetColumnError("TaxCode") > "" Then iR += 1
                If dtImport.Rows(ii).GetColumnError("CurrencySymbol") > "" Then iCurr += 1
                If dtImport.Rows(ii).GetColumnError("Region") > "" Then iReg += 1
                If dtImport.Rows(ii).GetColumnError("Status") > "" Then iStat += 1
            End If
        Next
        txtCaptionText.Text = "Preview"
        txtCaptionErrors.Text = "Error lines:  " & iT.ToString & "  Column Errors - AccountName: " & iA.ToString _
                                    & "  ShipMethod: " & iC.ToString _
                                    & "  Type: " & iTax.ToString _
                                    & "  TaxCode: " & iR.ToString _
                                    & "  Currency: " & iCurr.ToString _
                                    & "  Region: " & iReg.ToString _
                                    & "  Status: " & iStat.ToString

        roww = -1
        If dgvImport.SelectedRows.Count > 0 Then
            roww = dgvImport.SelectedRows(0).Index
        End If
        ' Row numbers are shown 1-based. With no selection roww stays -1, and the label reads "Row
        ' 0 of N".
        lblRowImport.Text = "Row " & (roww + 1).ToString & " of " & dtImport.Rows.Count.ToString
        txtCurrentRow.Text = (roww + 1).ToString
    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If WholeNumber.valid(txtCurrentRow.Text) Then
            Dim intX As Integer = CInt(txtCurrentRow.Text)
            ' Rows.Count includes the blank new row, since AllowUserToAddRows is on, so it is one
            ' more than the data rows. This only scrolls; the selection, and so the row number
            ' shown, does not move.
            If intX <= dgvImport.Rows.Count Then
                dgvImport.FirstDisplayedScrollingRowIndex = intX - 1
                setErrorStatus()
            End If
        End If
    End Sub

    Private Sub dgvImport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvImport.Click
        setErrorStatus()
    End Sub

    Private Sub btnNextImport_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgvImport.SelectedRows.Count > 0 AndAlso dgvImport.SelectedRows(0).Index < dgvImport.Rows.Count - 1 Then
            dgvImport.CurrentCell = dgvImport.Rows(dgvImport.CurrentCell.RowIndex + 1).Cells(0)
            setErrorStatus()
        End If
    End Sub

    Private Sub btnPreviousImport_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgvImport.SelectedRows.Count > 0 AndAlso dgvImport.SelectedRows(0).Index > 0 Then
            dgvImport.CurrentCell = dgvImport.Rows(dgvImport.CurrentCell.RowIndex - 1).Cells(0)
            setErrorStatus()
        End If
    End Sub

    Private Sub btnClearAll_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        dtImport.Clear()
        setErrorStatus()
    End Sub

    ''' <summary>
    ''' Removing the grid row removes the bound DataRow. AcceptChanges then drops it from Rows, so
    ''' counts and the save no longer see it.
    ''' </summary>
    Private Sub btnRemoveImport_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgvImport.SelectedRows.Count() = 0 OrElse dgvImport.SelectedRows(0).IsNewRow Then Exit Sub
        dgvImport.Rows.RemoveAt(dgvImport.SelectedRows(0).Index)
        dtImport.AcceptChanges()
        setErrorStatus()
    End Sub

    ''' <summary>
    ''' This runs when the user enters the blank new row. Each SelectedIndex indexes straight into
    ''' Rows of the table behind its combo. The combos show the unsorted DefaultView, and cmbTaxCode
    ''' was filled in row order, so index i is Rows(i). The currency cell gets the symbol, not the
    ''' displayed name. IDs are left empty here; validate fills them.
    ''' </summary>
    Private Sub dgvImport_DefaultValuesNeeded(ByVal DefReq As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvImport.DefaultValuesNeeded
        ' If any default is unset, the new row stays blank after the message.
        If Not verifyAttributes() Then Exit Sub
        With e.Row
            .Cells("Type").Value = dsDetails.Tables(0).Rows(cmbType.SelectedIndex)("SupplierType")
            .Cells("Status").Value = dsDetails.Tables(1).Rows(cmbStatus.SelectedIndex)("SupplierStatus")
            .Cells("Region").Value = dsDetails.Tables(4).Rows(cmbRegion.SelectedIndex)("Region")
            .Cells("CurrencySymbol").Value = dsDetails.Tables(2).Rows(cmbCurrency.SelectedIndex)("CurrencySymbol")
            .Cells("ShipMethod").Value = dsoeAttributesCache.Tables(1).Rows(cmbDefaultShipMethod.SelectedIndex)("ShipMethod")
            .Cells("TaxCode").Value = dsDetails.Tables(3).Rows(cmbTaxCode.SelectedIndex)("TaxCode")
            .Cells("CreditLimit").Value = 0
        End With
    End Sub
#End Region

#Region "file import"
    Private Sub btnTemplateExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim xlsPrint As New pmsPrintFunctions.ExcelPrintData
        Dim iX As Integer
        Dim doImportColumnsList As New System.Collections.ArrayList

        For iX = 0 To dtImport.Columns.Count - 1
            ' Only visible columns go into the template. Its headers are the names an Excel sheet
            ' needs for Fill to map onto dtImport.
            If dtImport.Columns(iX).ColumnMapping <> MappingType.Hidden Then
                doImportColumnsList.Add(dtImport.Columns(iX).ColumnName)
            End If
        Next
        xlsPrint.ImportTemplate(doImportColumnsList)
    End Sub

    Private Sub mnuFullTemplate_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        selectfile("csv")
    End Sub
    Private Sub mnuImport_Excel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The Excel query reads from this named worksheet, so the name is required before the file
        ' dialog opens.
        If txtWorkSheetName.Text = "" Then
            MessageBox.Show("Worksheet name must be specified", "Excel Import", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If
        selectfile("xls")
    End Sub

    Private Sub selectfile(ByVal filetype As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim strImport As String
        Dim reader As IO.StreamReader
        Dim lineoftext As String
        Try
            If filetype = "csv" Then
                Dim myDlg As New System.Windows.Forms.OpenFileDialog
                myDlg.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                myDlg.FilterIndex = 2
                If myDlg.ShowDialog() = DialogResult.OK Then
                    reader = New IO.StreamReader(myDlg.OpenFile())
                    If reader Is Nothing Then
                        MessageBox.Show("No data loaded", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    strImport = reader.ReadToEnd
                    reader.Close()
                    dtImport.BeginLoadData()
                    Dim rGroupCheck As New System.Text.RegularExpressions.Regex("^([^,]+),([^,]\s*)$")
                    ' Each match is one record of 18 comma-separated fields, mapped by position to
                    ' the first 18 columns made in tableSchema. There is no quoting, so a field
                    ' cannot hold a comma. Fields may be empty; validate later turns blanks into
                    ' defaults.
                    Dim myRegEx As String = "^([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*),([^,\r\n]*)\r?$"
                    Dim mc As MatchCollection = Regex.Matches(strImport, myRegEx, RegexOptions.Multiline)
                    If mc.Count = 0 Then
                        MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        dtImport.EndLoadData()
                        Exit Sub
                    End If
                    ' Every element is overwritten on each match, so this one array serves all
                    ' rows.
                    Dim doImport(17) As Object
                    For Each m As Match In Regex.Matches(strImport, myRegEx, RegexOptions.Multiline)
                        ' The header line is recognized only by its first field being exactly
                        ' "AccountName". A data row with that account name is skipped the same
                        ' way.
                        If m.Groups(1).Value.ToString <> "AccountName" Then
                            doImport(0) = m.Groups(1).Value.ToString
                            doImport(1) = m.Groups(2).Value.ToString
                            doImport(2) = m.Groups(3).Value.ToString
                            doImport(3) = m.Groups(4).Value.ToString
                            doImport(4) = m.Groups(5).Value.ToString
                            doImport(5) = m.Groups(6).Value.ToString
                            doImport(6) = m.Groups(7).Value.ToString
                            doImport(7) = m.Groups(8).Value.ToString
                            doImport(8) = m.Groups(9).Value.ToString
                            doImport(9) = m.Groups(10).Value.ToString
                            doImport(10) = m.Groups(11).Value.ToString
                            doImport(11) = m.Groups(12).Value.ToString
                            doImport(12) = m.Groups(13).Value.ToString
                            doImport(13) = m.Groups(14).Value.ToString
                            doImport(14) = m.Groups(15).Value.ToString
                            doImport(15) = m.Groups(16).Value.ToString
                            doImport(16) = m.Groups(17).Value.ToString
                            doImport(17) = m.Groups(18).Value.ToString
                            ' With no primary key on dtImport, LoadDataRow always appends a new
                            ' row rather than updating a matching one. False leaves the row in the
                            ' Added state.
                            dtImport.LoadDataRow(doImport, False)
                        End If
                    Next
                    Try
                        dtImport.EndLoadData()
                    Catch
                    End Try
                End If
            ElseIf filetype = "xls" Then
                Dim myDlg As New System.Windows.Forms.OpenFileDialog
                myDlg.Filter = "All files (*.*)|*.*|Excel files (*.xls)|*.xls"
                myDlg.FilterIndex = 2
                If myDlg.ShowDialog() = DialogResult.OK Then
                    ' HDR=YES makes the sheet's first row the column names. Fill matches those
                    ' names to dtImport columns and, by default, adds any unknown name as a new
                    ' column. MAXSCANROWS sets how many rows the driver samples to guess each
                    ' column's type. The Jet 4.0 provider reads the .xls format and runs only in
                    ' 32-bit processes.
                    Dim strXlsConnect As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & myDlg.FileName & ";Extended Properties=""Excel 8.0;HDR=YES;MAXSCANROWS=16;"";"
                    Dim xlconnect As OleDb.OleDbConnection = New OleDb.OleDbConnection(strXlsConnect)
                    ' Dropping "]" keeps the name from closing the bracketed identifier. The "$"
                    ' suffix addresses the whole named worksheet.
                    Dim strSheet As String = txtWorkSheetName.Text.Replace("]", "")
                    Dim myDataAdapter As New OleDb.OleDbDataAdapter("Select * from [" & strSheet & "$]", strXlsConnect)
                    xlconnect.Open()
                    Try
                        myDataAdapter.Fill(dtImport)
                    Finally
                        xlconnect.Close()
                    End Try
                End If
            End If

            ' This runs after either branch, also when a dialog was cancelled, so error marks
            ' follow the current defaults.
            validate()

        Catch ex As Exception
            Dim strS As String = "Unable to read file. Check if used by another application. "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub

    Private Sub btnValidateAll_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Me.validate()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Checks the defaults in this order and stops at the first missing one, so only one message is
    ''' shown.
    ''' </summary>
    Private Function verifyAttributes() As Boolean
        If cmbTaxCode.SelectedIndex < 0 Then
            MessageBox.Show("Default Tax code must be selected", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        If cmbCurrency.SelectedIndex < 0 Then
            MessageBox.Show("Default Currency must be selected.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        If cmbType.SelectedIndex < 0 Then
            MessageBox.Show("Default Supplier type must be specified.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        If cmbStatus.SelectedIndex < 0 Then
            MessageBox.Show("Default Status must be specified.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        If cmbDefaultShipMethod.SelectedIndex < 0 Then
            MessageBox.Show("Default Ship Method must be specified.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        If cmbRegion.SelectedIndex < 0 Then
            MessageBox.Show("Default Region must be specified.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fills defaults, resolves names to hidden IDs and sets column errors on each row. It returns
    ''' False when prerequisites fail or an exception occurs.
    ''' </summary>
    Private Function validate() As Boolean
        Dim dvType As DataView
        Dim dvStatus As DataView
        Dim dvRegion As DataView
        Dim dvTax As DataView
        Dim dvShip As DataView
        Dim dvCurrency As DataView
        Dim dtErrors As New DataTable
        Dim iChk As Integer
        Dim rw As DataRow
        Dim strChk As String
        Dim intCurrencyID As Integer
        Dim strCurrencySymbol As String
        Dim intType As Integer
        Dim strType As String
        Dim intStatus As Integer
        Dim strStatus As String
        Dim intRegion As Integer
        Dim strRegion As String
        Dim intShip As Integer
        Dim strShip As String
        Dim intTax As Integer
        Dim strTax As String

        Try
            If Not loadAddressTypes() Then Exit Function
            If Not verifyAttributes() Then Exit Function
            If cmbTaxCode.SelectedIndex < 0 Then
                MessageBox.Show("Default Tax code must be selected", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            End If
            If cmbCurrency.SelectedIndex < 0 Then
                MessageBox.Show("Default Currency must be selected.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            End If
            If cmbType.SelectedIndex < 0 Then
                MessageBox.Show("Default Supplier type must be specified.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            End If
            If cmbStatus.SelectedIndex < 0 Then
                MessageBox.Show("Default Status must be specified.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            End If
            If cmbDefaultShipMethod.SelectedIndex < 0 Then
                MessageBox.Show("Default Ship Method must be specified.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            End If
            If cmbRegion.SelectedIndex < 0 Then
                MessageBox.Show("Default Region must be specified.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            End If

            ' The sorted views let Find match a typed name exactly on the sort key. Find returns
            ' -1 when no row equals it.
            dvType = New DataView(dsDetails.Tables(0))
            dvType.Sort = "SupplierType"
            intType = CInt(cmbType.SelectedValue)
            strType = CStr(dsDetails.Tables(0).Rows(cmbType.SelectedIndex)("SupplierType"))

            dvStatus = New DataView(dsDetails.Tables(1))
            dvStatus.Sort = "SupplierStatus"
            intStatus = CInt(cmbStatus.SelectedValue)
            strStatus = CStr(dsDetails.Tables(1).Rows(cmbStatus.SelectedIndex)("SupplierStatus"))

            dvRegion = New DataView(dsDetails.Tables(4))
            dvRegion.Sort = "Region"
            intRegion = CInt(cmbRegion.SelectedValue)
            strRegion = CStr(dsDetails.Tables(4).Rows(cmbRegion.SelectedIndex)("Region"))

            intCurrencyID = CInt(cmbCurrency.SelectedValue)
            strCurrencySymbol = CStr(dsDetails.Tables(2).Rows(cmbCurrency.SelectedIndex)("CurrencySymbol"))

            dvTax = New DataView(dsDetails.Tables(3))
            dvTax.Sort = "TaxCode"
            ' cmbTaxCode holds plain strings and has no SelectedValuePath, so its ID is read from
            ' Tables(3) by position rather than from SelectedValue.
            intTax = CInt(dsDetails.Tables(3).Rows(cmbTaxCode.SelectedIndex)("TaxCodeID"))
            strTax = CStr(dsDetails.Tables(3).Rows(cmbTaxCode.SelectedIndex)("TaxCode"))

            dvShip = New DataView(dsoeAttributesCache.Tables(1))
            dvShip.Sort = "ShipMethod"
            intShip = CInt(cmbDefaultShipMethod.SelectedValue)
            strShip = CStr(dsoeAttributesCache.Tables(1).Rows(cmbDefaultShipMethod.SelectedIndex)("ShipMethod"))

            dtErrors = New DataTable
            ' Committing first takes rows deleted through the grid out of the collection, so the
            ' loop never reads a deleted row, which would throw.
            dtImport.AcceptChanges()
            For Each rw In dtImport.Rows
                ' Errors from an earlier pass are dropped, so each run reports only current
                ' problems.
                rw.ClearErrors()

                ' Every text column is turned from DBNull into "", so the string comparisons below
                ' never meet a DBNull value.
                If IsDBNull(rw("AccountName")) Then rw("AccountName") = ""
                If IsDBNull(rw("Type")) Then rw("Type") = ""
                If IsDBNull(rw("Status")) Then rw("Status") = ""
                If IsDBNull(rw("Region")) Then rw("Region") = ""
                If IsDBNull(rw("ShipMethod")) Then rw("ShipMethod") = ""
                If IsDBNull(rw("TaxCode")) Then rw("TaxCode") = ""
                If IsDBNull(rw("CurrencySymbol")) Then rw("CurrencySymbol") = ""
                If IsDBNull(rw("TaxNo")) Then rw("TaxNo") = ""
                ' A blank credit limit becomes "0", the one value that skips the decimal check
                ' further down.
                If IsDBNull(rw("CreditLimit")) Then rw("CreditLimit") = ""
                If rw("CreditLimit") = "" Then
                    rw("CreditLimit") = "0"
                End If

                If IsDBNull(rw("AddressSalesStreet")) Then rw("AddressSalesStreet") = ""
                If IsDBNull(rw("AddressSalesTown")) Then rw("AddressSalesTown") = ""
                If IsDBNull(rw("AddressSalesState")) Then rw("AddressSalesState") = ""
                If IsDBNull(rw("AddressSalesZip")) Then rw("AddressSalesZip") = ""
                If IsDBNull(rw("AddressSalesCountry")) Then rw("AddressSalesCountry") = ""
                If IsDBNull(rw("AddressSalesTel")) Then rw("AddressSalesTel") = ""
                If IsDBNull(rw("AddressSalesEMail")) Then rw("AddressSalesEMail") = ""
                If IsDBNull(rw("AddressSalesFax")) Then rw("AddressSalesFax") = ""
                If IsDBNull(rw("AddressSalesContact")) Then rw("AddressSalesContact") = ""

                'AccountName mandatory
                If rw("AccountName") = "" Then
                    rw.SetColumnError("AccountName", "Account name must be specified")
                End If
                ' This makes one remote call per row. A second SetColumnError on the same column
                ' replaces the first message, so "Account name exists" wins over "must be
                ' specified" when both apply.
                If Not verifyAccNameNewDB(CStr(rw("AccountName"))) Then
                    rw.SetColumnError("AccountName", "Account name exists")
                End If
                If rw("AccountName") <> "" AndAlso dtImport.Select("AccountName = '" & CStr(rw("AccountName")).Replace("'", "''") & "'").Length > 1 Then
                    rw.SetColumnError("AccountName", "Account name repeated in import")
                End If

                'suppType mandatory
                If rw("Type") = "" Then
                    ' A blank type takes the cmbType default, name and ID together. Any other
                    ' value must equal a SupplierType, or the cell is flagged and TypeID is set to
                    ' 0.
                    rw("Type") = strType
                    rw("TypeID") = intType
                Else
                    iChk = dvType.Find(rw("Type"))
                    If iChk < 0 Then
                        rw.SetColumnError("Type", "Type not defined")
                        rw("TypeID") = 0
                    Else
                        rw("TypeID") = dvType(iChk)("SupplierTypeID")
                    End If
                End If

                'Status
                If rw("Status") = "" Then
                    ' Same rule as Type: blank takes the cmbStatus default, and an unknown value
                    ' is flagged with StatusID 0.
                    rw("Status") = strStatus
                    rw("StatusID") = intStatus
                Else
                    iChk = dvStatus.Find(rw("Status"))
                    If iChk < 0 Then
                        rw.SetColumnError("Status", "Status not defined")
                        rw("StatusID") = 0
                    Else
                        rw("StatusID") = dvStatus(iChk)("SupplierStatusID")
                    End If
                End If
                'Region
                If rw("Region") = "" Then
                    ' Same rule: blank takes the cmbRegion default, and an unknown value is
                    ' flagged with RegionID 0.
                    rw("Region") = strRegion
                    rw("RegionID") = intRegion
                Else
                    iChk = dvRegion.Find(rw("Region"))
                    If iChk < 0 Then
                        rw.SetColumnError("Region", "Region not defined")
                        rw("RegionID") = 0
                    Else
                        rw("RegionID") = dvRegion(iChk)("RegionID")
                    End If
                End If
                'CurrencySymbol
                If rw("CurrencySymbol") = "" Then
                    ' Blank takes the cmbCurrency default symbol and ID.
                    rw("CurrencySymbol") = strCurrencySymbol
                    rw("CurrencyID") = intCurrencyID
                Else
                    ' This is a linear match on CurrencySymbol. With no match the loop runs out
                    ' with iChk equal to Rows.Count, which is the not-found test below. For
                    ' example, with 3 currencies and no match, iChk ends at 3.
                    For iChk = 0 To dsDetails.Tables(2).Rows.Count - 1
                        If rw("CurrencySymbol") = dsDetails.Tables(2).Rows(iChk)("CurrencySymbol") Then
                            rw("CurrencyID") = dsDetails.Tables(2).Rows(iChk)("CurrencyID")
                            Exit For
                        End If
                    Next
                    If iChk = dsDetails.Tables(2).Rows.Count Then
                        rw.SetColumnError("CurrencySymbol", "Currency not defined")
                        rw("CurrencyID") = 0
                    End If
                End If
                'TaxCode
                If rw("TaxCode") = "" Then
                    ' Same rule: blank takes the cmbTaxCode default, and an unknown code is
                    ' flagged with TaxCodeID 0.
                    rw("TaxCode") = strTax
                    rw("TaxCodeID") = intTax
                Else
                    iChk = dvTax.Find(rw("TaxCode"))
                    If iChk < 0 Then
                        rw.SetColumnError("TaxCode", "Tax code not defined")
                        rw("TaxCodeID") = 0
                    Else
                        rw("TaxCodeID") = dvTax(iChk)("TaxCodeID")
                    End If
                End If
                'Ship
                If rw("ShipMethod") = "" Then
                    ' Same rule: blank takes the cmbDefaultShipMethod default, and an unknown
                    ' method is flagged with ShipMethodID 0.
                    rw("ShipMethod") = strShip
                    rw("ShipMethodID") = intShip
                Else
                    iChk = dvShip.Find(rw("ShipMethod"))
                    If iChk < 0 Then
                        rw.SetColumnError("ShipMethod", "ShipMethod not defined")
                        rw("ShipMethodID") = 0
                    Else
                        rw("ShipMethodID") = dvShip(iChk)("ShipMethodID")
                    End If
                End If

                ' "0" is left unchecked. Any other value must pass verifyDecimal, or it gets a
                ' CreditLimit error.
                If rw("CreditLimit") <> "0" Then
                    If Not verifyDecimal.valid(CStr(rw("CreditLimit"))) Then
                        rw.SetColumnError("CreditLimit", "Credit Limit must be in a ##.00 format")
                    End If
                End If

                If IsDBNull(rw("AddressSalesStreet")) Then rw("AddressSalesStreet") = ""
                If IsDBNull(rw("AddressSalesTown")) Then rw("AddressSalesTown") = ""
                ' This is reset to 0 on every pass. It becomes the "Sales" address type only when
                ' both street and town are filled. AddressTypeID also gives 0 when that type is
                ' not found.
                rw("AddressSalesTypeID") = 0
                If rw("AddressSalesStreet") > "" _
                And rw("AddressSalesTown") > "" Then
                    rw("AddressSalesTypeID") = AddressTypeID("Sales")
                End If

                ' DataTable column lookup falls back to a case-insensitive match, so
                ' "AddressSalesEmail" resolves to the AddressSalesEMail column.
                If rw("AddressSalesEmail") <> "" Then
                    If Not EMail.valid(CStr(rw("AddressSalesEmail"))) Then
                        rw.SetColumnError("AddressSalesEmail", "email address format incorrect")
                    End If
                End If
            Next
        Catch ex As Exception
            Dim strS As String = "Unable to validate preview "
            ErrorMsgWrite.WriteMsg(strS, ex.Message.ToString, True)
            Return False
        End Try

        setErrorStatus()
        Return True
    End Function
    ''' <summary>
    ''' True means the service returned no account with this name, so the name is free.
    ''' </summary>
    Private Function verifyAccNameNewDB(ByVal str As String) As Boolean
        Dim remNominal As IadminSupplier = DirectCast(Activator.GetObject(GetType(IadminSupplier), locationURI), IadminSupplier)
        Dim tbl As New DataTable
        tbl = remNominal.verifyName(str, My.Settings.UserID, m_UserS).Copy
        If tbl.Rows.Count > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

#End Region

#Region "addresses"
    ''' <summary>
    ''' This is reloaded on every validate. False stops validation before any row is touched.
    ''' </summary>
    Private Function loadAddressTypes() As Boolean
        Try
            Dim addr As New Addresses
            dtAddressTypes.Clear()
            dtAddressTypes = addr.loadAddressTypes(My.Settings.UserID, m_UserS).Copy
        Catch ex As Exception
            Dim strS As String = Title & " ,  Error - unable to load Address Types  "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' This returns 0 when the type is missing or the lookup fails, the same value stored for rows
    ''' without a sales address.
    ''' </summary>
    Private Function AddressTypeID(ByVal AdrType As String) As Integer
        Dim iX As Integer
        Dim dvx As DataView
        Try
            dvx = New DataView(dtAddressTypes)
            dvx.Sort = "AddressType"
            iX = dvx.Find(AdrType)
            If iX < 0 Then
                Return 0
            End If
            Return CInt(dvx(iX)("AddressTypeID"))
        Catch ex As Exception
            Dim strS As String = Title & " ,  Error - unable to find address type "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
            Return 0
        End Try
    End Function
#End Region

    Private Sub btnImportSave_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' CStr of the DialogResult gives its numeric text, so the test below passes only for OK
        ' (1). Cancel (2) or closing the box returns here.
        Dim strS As String = CStr(MessageBox.Show("Save new account details.", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question))
        If strS <> 1 Then Exit Sub
        ' validate returns False through Exit Function when address types or any default are
        ' missing, and nothing is saved then. On success it has also refilled every hidden ID
        ' column before the table is sent.
        If Not validate() Then Exit Sub

        ' HasErrors is true for any column error, including CreditLimit and e-mail errors, which
        ' the caption does not count per column.
        If dtImport.HasErrors Then
            MessageBox.Show("Import errors must be cleared first", Title, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End If

        Try
            If dtImport.Rows.Count = 0 Then Exit Sub
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim accRemote As IadminSupplier = DirectCast(Activator.GetObject(GetType(IadminSupplier), locationURI), IadminSupplier)
            ' The whole table goes to the service, hidden ID columns included, so each name
            ' travels with the ID set by validate.
            accRemote.importAccounts(dtImport, My.Settings.UserID, m_UserS)
            setErrorStatus()
            txtCaptionText.Text = "Saved"
        Catch ex As Exception
            Dim strSx As String = Title & " ,  Error - unable to save new account details "
            ErrorMsgWrite.WriteMsg(strSx, ex.Message, True)
        End Try

    End Sub

#Region "indexes"
    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub
    ''' <summary>
    ''' Each value has its own Try, so a failure on one does not stop the others. Indexes are stored
    ''' as text, -1 when nothing is selected, and are read back with CInt at load. The key path is
    ''' created when it is missing.
    ''' </summary>
    Private Sub saveIndexes()
        Try
            Dim rkApp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, True)
            If rkApp IsNot Nothing Then
                rkApp.SetValue("type", cmbType.SelectedIndex.ToString)
                rkApp.Close()
            Else
                Dim rkSft As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim rksch As Microsoft.Win32.RegistryKey = rkSft.CreateSubKey("Beltevex")
                Dim rkapp2 As Microsoft.Win32.RegistryKey = rksch.CreateSubKey(Name)
                rkapp2.SetValue("type", cmbType.SelectedIndex.ToString)
                rkapp2.Close()
                rksch.Close()
                rkSft.Close()
            End If
        Catch ex As Exception
        End Try

        Try
            Dim rkApp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, True)
            If rkApp IsNot Nothing Then
                rkApp.SetValue("status", cmbStatus.SelectedIndex.ToString)
                rkApp.Close()
            Else
                Dim rkSft As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim rksch As Microsoft.Win32.RegistryKey = rkSft.CreateSubKey("Beltevex")
                Dim rkapp2 As Microsoft.Win32.RegistryKey = rksch.CreateSubKey(Name)
                rkapp2.SetValue("status", cmbStatus.SelectedIndex.ToString)
                rkapp2.Close()
                rksch.Close()
                rkSft.Close()
            End If
        Catch ex As Exception
        End Try

        Try
            Dim rkApp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, True)
            If rkApp IsNot Nothing Then
                rkApp.SetValue("region", cmbRegion.SelectedIndex.ToString)
                rkApp.Close()
            Else
                Dim rkSft As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim rksch As Microsoft.Win32.RegistryKey = rkSft.CreateSubKey("Beltevex")
                Dim rkapp2 As Microsoft.Win32.RegistryKey = rksch.CreateSubKey(Name)
                rkapp2.SetValue("region", cmbRegion.SelectedIndex.ToString)
                rkapp2.Close()
                rksch.Close()
                rkSft.Close()
            End If
        Catch ex As Exception
        End Try

        Try
            Dim rkApp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, True)
            If rkApp IsNot Nothing Then
                rkApp.SetValue("currency", cmbCurrency.SelectedIndex.ToString)
                rkApp.Close()
            Else
                Dim rkSft As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim rksch As Microsoft.Win32.RegistryKey = rkSft.CreateSubKey("Beltevex")
                Dim rkapp2 As Microsoft.Win32.RegistryKey = rksch.CreateSubKey(Name)
                rkapp2.SetValue("currency", cmbCurrency.SelectedIndex.ToString)
                rkapp2.Close()
                rksch.Close()
                rkSft.Close()
            End If
        Catch ex As Exception
        End Try

        Try
            Dim rkApp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, True)
            If rkApp IsNot Nothing Then
                rkApp.SetValue("tax", cmbTaxCode.SelectedIndex.ToString)
                rkApp.Close()
            Else
                Dim rkSft As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim rksch As Microsoft.Win32.RegistryKey = rkSft.CreateSubKey("Beltevex")
                Dim rkapp2 As Microsoft.Win32.RegistryKey = rksch.CreateSubKey(Name)
                rkapp2.SetValue("tax", cmbTaxCode.SelectedIndex.ToString)
                rkapp2.Close()
                rksch.Close()
                rkSft.Close()
            End If
        Catch ex As Exception
        End Try

        Try
            Dim rkApp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, True)
            If rkApp IsNot Nothing Then
                rkApp.SetValue("ship", cmbDefaultShipMethod.SelectedIndex.ToString)
                rkApp.Close()
            Else
                Dim rkSft As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim rksch As Microsoft.Win32.RegistryKey = rkSft.CreateSubKey("Beltevex")
                Dim rkapp2 As Microsoft.Win32.RegistryKey = rksch.CreateSubKey(Name)
                rkapp2.SetValue("ship", cmbDefaultShipMethod.SelectedIndex.ToString)
                rkapp2.Close()
                rksch.Close()
                rkSft.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Marking Backspace handled at page level keeps it from reaching the host's browse-back
    ''' binding.
    ''' </summary>
    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Back Then
            e.Handled = True
        End If
    End Sub

End Class
