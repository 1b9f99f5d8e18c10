' Consignment warehouse stock page: on load it styles two WinForms grids, fetches the plant index
' from a remote service, and keeps only plants with PlantTypeID 2 as selectable warehouses. It
' then restores per-user settings from the registry and shows the selected warehouse's name,
' account and addresses. dtIndex rows and cmbSearchIndex entries are filled together in the same
' order, so a combo index is used directly as a row index throughout. Load order matters: the
' index must be filled before the saved position is applied, and the position must be set before
' indexBind reads it. Printing copies the active tab's data into dtPrint and hands it to a
' PrintDocument set up in standardPrint.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows.Threading
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Windows.Controls
Imports System.Windows.Navigation


Partial Public Class inv_consignment_stock_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Filtered plant rows, one per cmbSearchIndex entry and in the same order; row N belongs to
    ''' combo item N.
    ''' </summary>
    Dim dtIndex As New DataTable

    ''' <summary>
    ''' User string passed with My.Settings.UserID to every remote and address lookup; it must be
    ''' set before the page loads, because Page_Loaded uses it straight away.
    ''' </summary>
    Dim m_UserS As String
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/" & "SrvMgr"
    ''' <summary>
    ''' Folder chosen for PDF output, restored from the registry value "filepath" and changed by
    ''' btnFilePath_Click.
    ''' </summary>
    Private filePath As String = ""
    ''' <summary>
    ''' Must be non-empty before btnPDFOpen_Click will try to open a file.
    ''' </summary>
    Private fullPath As String = ""
    Private lp As Integer
    Private pc As Integer
    Private lf As Integer

    ''' <summary>
    ''' Snapshot of the table being printed, replaced on each stdprint call.
    ''' </summary>
    Private dtPrint As New DataTable
    ''' <summary>
    ''' Used as the print document's name; printheader2 carries the warehouse line.
    ''' </summary>
    Private printheader As String
    Private printheader2 As String
    Private dtStatus As New DataTable
    ''' <summary>
    ''' Addresses of the selected warehouse's consignment customer, replaced by addressesDB and
    ''' bound to cmbAddressType.
    ''' </summary>
    Private dtCadr As New DataTable
    Private cmpSales As Integer
    Private dtcmpAdr As New DataTable
    Private SalesOrderID As String
    Private dtContracts As New DataTable

    ''' <summary>
    ''' Runs the setup in a fixed order, and any step that throws ends the rest of loading through
    ''' the outer Catch.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            statBarSettings()

            tableSchema()
            setdgvStatus_Style()

            setdgvHistory_Style()
            ' Without an index there is nothing to select, so the registry restore, binding and
            ' tab load are skipped.
            If loadPlantIndex() = False Then
                Exit Sub
            End If

            ' Each registry value is read in its own Try, so a missing or bad value leaves only
            ' that one setting at its default.
            Try
                Dim registryKey As Microsoft.Win32.RegistryKey
                registryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If registryKey IsNot Nothing Then
                    ' A missing "pos" value gives 0, the first warehouse; this runs after
                    ' loadPlantIndex so the combo already holds items to select.
                    Dim posValue As Object = registryKey.GetValue("pos", 0)
                    registryKey.Close()
                    cmbSearchIndex.SelectedIndex = posValue
                End If
            Catch ex As Exception

            End Try
            Try
                Dim registryKey As Microsoft.Win32.RegistryKey
                registryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If registryKey IsNot Nothing Then
                    ' Defaults to one copy when the value is absent.
                    Me.NumericPrintCopies.Text = registryKey.GetValue("copies", 1)
                    registryKey.Close()
                End If
            Catch ex As Exception

            End Try

            Try
                Dim registryKey As Microsoft.Win32.RegistryKey
                registryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If registryKey IsNot Nothing Then
                    filePath = registryKey.GetValue("filepath", "")
                    registryKey.Close()
                End If
            Catch ex As Exception
                ' Any failure reading the folder falls back to an empty path.
                filePath = ""
            End Try
            Try
                Dim registryKey As Microsoft.Win32.RegistryKey
                registryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
                If registryKey IsNot Nothing Then
                    Dim acrobatValue As Object = registryKey.GetValue("acrobat", 0)
                    registryKey.Close()
                    cmbPrintAcrobat.SelectedIndex = acrobatValue
                End If
            Catch ex As Exception

            End Try
            lblpdfFilepath.Text = "filepath: " & filePath
            btnFilePath.ToolTip = "filepath: " & filePath


            ' Runs after the saved position is restored, so the labels and addresses follow that
            ' warehouse.
            indexBind()

            lf = 1

            Dim xItm As TabItem
            xItm = DirectCast(TabControl1.SelectedItem, TabItem)
            ' Loads the content for whichever tab is selected at startup, keyed by the tab's Name.
            loadPage(xItm.Name.ToString)

        Catch ex As Exception
            Dim strS As String = Me.Title & " , Error  - unable to load "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub

#Region "menu"
    ''' <summary>
    ''' The Try block is empty, so this currently changes nothing.
    ''' </summary>
    Private Sub statBarSettings()

        Try

        Catch ex As Exception
            Dim strS As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)

        End Try
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Shown modally and disposed afterwards; the dialog result changes nothing here.
        Dim xForm As New frmAdmin
        If xForm.ShowDialog = DialogResult.OK Then
        End If
        xForm.Dispose()

    End Sub

    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Returns to the previous page in the navigation journal, or to HomePage.xaml when
            ' there is none, so the page never leaves the user with nowhere to go.
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim xNav As NavigationService = NavigationService.GetNavigationService(Me)
                xNav.Navigate((New Uri("HomePage.xaml", UriKind.Relative)))
            End If

        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Shuts down the whole application, not just this page.
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim xForm As New frmAbout
        xForm.Show()
    End Sub
#End Region
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    Private Sub getHelpFile()
        Try
            Dim xNav As NavigationService = NavigationService.GetNavigationService(Me)
            ' The target comes from My.Settings.manualURL, so an empty or relative setting throws
            ' here and is reported through ErrorMsgWrite.
            xNav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch ex As Exception

            Dim strS As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim xNav As NavigationService = NavigationService.GetNavigationService(Me)
                xNav.Navigate((New Uri("HomePage.xaml", UriKind.Relative)))
            End If
        Catch ex As Exception
            Dim strS As String = Me.Title & " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Declares a column variable but adds nothing to any table.
    ''' </summary>
    Private Sub tableSchema()
        Dim xCol As DataColumn

    End Sub
    Private Function loadPlantIndex() As Boolean

        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim xDt As New DataTable
            ' Gets a remoting proxy for the service at locationURI; no call crosses the network
            ' until loadPlantIndex below.
            Dim xSrv As rem_gen.IPlant = DirectCast(Activator.GetObject(GetType(rem_gen.IPlant), locationURI), rem_gen.IPlant)

            xDt = xSrv.loadPlantIndex(My.Settings.UserID, m_UserS).Copy
            dtIndex.Clear()
            ' Clearing the combo first keeps repeated loads from adding duplicate names.
            Me.cmbSearchIndex.Items.Clear()
            ' Clone copies only the schema, so dtIndex starts empty and receives just the filtered
            ' rows.
            dtIndex = xDt.Clone
            Dim xRows() As DataRow
            Dim xRow As DataRow
            Dim searchStr As String
            ' Builds the filter "PlantTypeID =2"; Select returns the matching rows in table order,
            ' which fixes the combo order.
            searchStr = "PlantType" & "ID =2"
            xRows = xDt.Select(searchStr)
            For Each xRow In xRows
                dtIndex.ImportRow(xRow)
                Me.cmbSearchIndex.Items.Add(xRow.Item("PlantName"))
            Next

            ' Marks the imported rows as unchanged so they don't show as pending edits.
            dtIndex.AcceptChanges()

        Catch ex As Exception
            Dim strS As String = Me.Title & " , Error - unable to load index  "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
            ' False tells Page_Loaded to stop before restoring settings or binding.
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Labels are reset first, so when nothing is selected the page shows the placeholders rather
    ''' than the last warehouse.
    ''' </summary>
    Private Sub indexBind()

        Me.txtAccountName.Text = "Warehouse: "
        Me.txtAccountID.Text = "Account ID:   0"
        Dim indexP As Integer
        Try
            indexP = cmbSearchIndex.SelectedIndex
            ' With 5 rows and the third selected this shows "Index 3 of 5"; with no selection it
            ' shows "Index 0 of 5" before exiting.
            Me.lblRowCount.Text = "Index " & (indexP + 1).ToString & " of " & dtIndex.Rows.Count.ToString
            If indexP < 0 Then
                Exit Sub
            Else
            End If
            Me.txtAccountName.Text = "Warehouse: " + dtIndex.Rows(indexP).Item("PlantName")
            ' ConsignmentCustomer is the id that locations also uses to fetch addresses.
            Me.txtAccountID.Text = "Account ID:  " & dtIndex.Rows(indexP).Item("ConsignmentCustomer").ToString
            locations()

        Catch ex As Exception
            Dim strS As String = Me.Title & " , Error - unable to read index details  "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Reloads the address list for the selected warehouse and prefers the "Sales" address, falling
    ''' back to the first one.
    ''' </summary>
    Private Sub locations()
        Dim xView As DataView
        Try
            ' Emptying the table first leaves the combo blank if the lookup then fails.
            dtCadr.Clear()

            Dim indexP As Integer
            indexP = cmbSearchIndex.SelectedIndex
            If indexP < 0 Then
                Exit Sub
            End If
            ' addressesDB replaces dtCadr with a new table, which is why the combo is rebound
            ' below instead of relying on the old binding.
            addressesDB(dtIndex.Rows(indexP).Item("ConsignmentCustomer"))
            Me.cmbAddressType.SelectedValuePath = "AddressID"
            Me.cmbAddressType.DisplayMemberPath = "AddressType"
            Me.cmbAddressType.ItemsSource = dtCadr.DefaultView
            ' A separate view is sorted on AddressType because DataView.Find searches only the
            ' sort key; it returns -1 when no "Sales" row exists.
            xView = New DataView(dtCadr)
            xView.Sort = "AddressType"
            Dim salesPos As Integer = xView.Find("Sales")
            If salesPos >= 0 Then
                ' Selection goes through SelectedValuePath, so the matching AddressID picks the
                ' row.
                Me.cmbAddressType.SelectedValue = xView(salesPos).Item("AddressID")
            End If
            ' Covers both a missing "Sales" address and an AddressID that did not match; an empty
            ' list stays unselected.
            If Me.cmbAddressType.SelectedIndex < 0 And Me.cmbAddressType.Items.Count > 0 Then
                Me.cmbAddressType.SelectedIndex = 0
            End If
        Catch ex As Exception
            Dim strS As String = Me.Title & " , Error  - unable to load Addresses "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
        End Try
    End Sub


    Private Sub addressesDB(ByVal id As Integer)

        Dim xAdd As New Addresses
        ' Copy gives this page its own table; the 3 is passed through to loadAddress unchanged.
        dtCadr = xAdd.loadAddress(id, 3, My.Settings.UserID, m_UserS).Copy

    End Sub


    ''' <summary>
    ''' AutoGenerateColumns is off, so only the columns added here appear, each bound to a source
    ''' column through DataPropertyName.
    ''' </summary>
    Private Sub setdgvStatus_Style()

        With Me.dgvStatus
            ' The grid is editable, but the identity and stock-quantity columns are read-only,
            ' which leaves reorder level, reorder quantity, Used and lot reference as the editable
            ' cells.
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            .AutoGenerateColumns = False
            ' In Fill mode the widths split by FillWeight; these weights total 840, so
            ' Description's 215 gets about 26% of the width and ItemNumber's 100 about 12%.
            .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue

            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            Dim xCol As DataGridViewTextBoxColumn

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "ItemNumber"
            xCol.Name = "ItemNumber"

            xCol.ReadOnly = True
            xCol.HeaderText = "ItemNumber"
            xCol.FillWeight = 100
            .Columns.Add(xCol)

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "Description"
            xCol.Name = "Description"
            xCol.ReadOnly = True
            xCol.HeaderText = "Description"
            xCol.FillWeight = 215
            .Columns.Add(xCol)

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "Location"
            xCol.Name = "Location"
            xCol.ReadOnly = True
            xCol.HeaderText = "Location"
            xCol.FillWeight = 100
            .Columns.Add(xCol)

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "ReOrderLevel"
            xCol.Name = "ReOrderLevel"
            xCol.HeaderText = "ReOrder@"
            xCol.FillWeight = 80
            .Columns.Add(xCol)

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "ReOrderQty"
            xCol.Name = "ReOrderQty"
            xCol.HeaderText = "ReOrder Qty"
            xCol.FillWeight = 90
            .Columns.Add(xCol)

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "Qty"
            xCol.Name = "Qty"
            xCol.ReadOnly = True
            xCol.HeaderText = "Qty In Stock"
            xCol.FillWeight = 70
            .Columns.Add(xCol)

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "Used"
            xCol.Name = "Used"

            xCol.HeaderText = "Used"
            xCol.FillWeight = "70"
            .Columns.Add(xCol)


            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "LotReference"
            xCol.Name = "LotReference"
            xCol.HeaderText = "LotReference"
            xCol.FillWeight = 115
            .Columns.Add(xCol)

        End With
    End Sub

    ''' <summary>
    ''' Read-only history layout; only Qty and UnitPrice get a Name, so they are the only columns
    ''' code can look up by name.
    ''' </summary>
    Private Sub setdgvHistory_Style()

        With Me.dgvHistory
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue

            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            Dim xCol As DataGridViewTextBoxColumn

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "Date"

            xCol.HeaderText = "Date"
            ' "d" shows the short date pattern of the current culture.
            xCol.DefaultCellStyle.Format = "d"
            xCol.FillWeight = 75
            .Columns.Add(xCol)

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "Ref"

            xCol.HeaderText = "Ref"
            xCol.FillWeight = 75
            .Columns.Add(xCol)

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "OrderRef"

            ' The header reads WorkOrderID, but the column binds to OrderRef.
            xCol.HeaderText = "WorkOrderID"
            xCol.FillWeight = 85
            .Columns.Add(xCol)


            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "ItemNumber"

            xCol.HeaderText = "ItemNumber"
            xCol.FillWeight = 95
            .Columns.Add(xCol)

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "Description"

            xCol.HeaderText = "Description"
            xCol.FillWeight = 125
            .Columns.Add(xCol)

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "ContractNo"

            xCol.HeaderText = "ContractNo"
            xCol.FillWeight = 85
            .Columns.Add(xCol)

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "Qty"
            xCol.Name = "Qty"
            xCol.HeaderText = "Qty"
            xCol.FillWeight = 55
            .Columns.Add(xCol)

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "UnitPrice"
            xCol.Name = "UnitPrice"
            xCol.HeaderText = "Unit Price"
            ' "N2" shows two decimals with group separators; for example, 1234.5 appears as
            ' 1,234.50 in an en-US culture.
            xCol.DefaultCellStyle.Format = "N2"
            xCol.FillWeight = 75
            .Columns.Add(xCol)

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "LotReference"

            xCol.HeaderText = "Lot Reference"
            xCol.FillWeight = 100
            .Columns.Add(xCol)

            xCol = New DataGridViewTextBoxColumn
            xCol.DataPropertyName = "InvoiceNo"

            xCol.HeaderText = "Invoice No"
            xCol.FillWeight = 100
            .Columns.Add(xCol)

        End With
    End Sub

    ''' <summary>
    ''' Opens a folder picker that starts at the current folder only if it still exists; Cancel or
    ''' any error leaves filePath unchanged.
    ''' </summary>
    Private Sub btnFilePath_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim openFileDialog1 As New System.Windows.Forms.FolderBrowserDialog
        Try
            If My.Computer.FileSystem.DirectoryExists(filePath) Then
                openFileDialog1.SelectedPath = filePath
            End If
            If openFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                filePath = openFileDialog1.SelectedPath
                lblpdfFilepath.Text = "filepath: " & filePath
                btnFilePath.ToolTip = "filepath: " & filePath
            End If
        Catch
        End Try
    End Sub


    Private Sub btnPDFOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Guards against starting a process with an empty path.
        If fullPath = "" Then
            MessageBox.Show("Save as PDF file before opening", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            Dim p As New Process
            ' With ProcessStartInfo's default shell execution the file opens in the program
            ' associated with its type.
            Dim s = New ProcessStartInfo(fullPath)
            p.StartInfo = s
            p.Start()
            ' Disposing releases only the Process handle; the launched program keeps running.
            p.Dispose()
        Catch ex As Exception
            MessageBox.Show("Unable to open " & fullPath & ": " & ex.Message, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub


    Private Sub btnPrintDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        stdprint()
    End Sub
    Private Sub stdprint()
        ' printheader2 is reset as well, so a tab that sets no second header doesn't inherit the
        ' last one.
        dtPrint.Clear()
        printheader2 = ""
        Dim xItm As TabItem
        xItm = DirectCast(TabControl1.SelectedItem, TabItem)
        If xItm.Name.ToString = "TabPageWarehouseStatus" Then
            ' A copy is printed, so edits to dtStatus during printing don't change the pages.
            dtPrint = dtStatus.Copy
            printheader = "Consignment Warehouse Status "
            printheader2 = "Warehouse: " & cmbSearchIndex.Text
            standardPrint(True)
        ElseIf xItm.Name.ToString = "TabPageHistory" Then
            historyPrint()

        End If
    End Sub

    ''' <summary>
    ''' standard_PrintPage is attached to a new PrintDocument on each call, so handlers never pile
    ''' up across jobs.
    ''' </summary>
    Private Sub standardPrint(ByVal landscape As Boolean)
        Dim xDoc As New PrintDocument
        xDoc.DefaultPageSettings.Landscape = landscape
        xDoc.DocumentName = printheader
        AddHandler xDoc.PrintPage, AddressOf standard_PrintPage
        Dim xDialog As New System.Windows.Forms.PrintDialog
        xDialog.Document = xDoc
        Dim result As System.Windows.Forms.DialogResult = xDialog.ShowDialog
        If result = System.Windows.Forms.DialogResult.OK Then
            ' lp and pc are zeroed only when the user confirms the dialog, so a cancelled dialog
            ' leaves them untouched and each confirmed job starts from zero.
            lp = 0
            pc = 0
            xDoc.Print()
        End If
    End Sub

End Class
