' Loads and searches an inventory item index for this form. On load it centres the window, sets
' default combo selections, fills dsAttributesCache from a local XML file or from a remoting
' server, adds fixed lookup tables, and builds the result table dtIndex with its grid style. When
' the flag stored in the current user's registry is set, it restores the last search text, target,
' attribute and grid row, and calls readSavedData. Each search clears dtIndex, appends the server
' results through loadDetails and refreshes the grid caption. tableSchema must run exactly once
' and after loadAttributes, because both work on the form-level dtIndex and dsAttributesCache.
Imports rem_gen
Imports landetor
Imports Siberix.Utils, Siberix.PDF
Imports System.IO
Imports System.Net.Mime.MediaTypeNames
Imports System.Data.Sql
Imports Microsoft.Win32 ' Namespace for registry functions
Imports System.Drawing.Printing
Imports Manco, Manco.Chart

Partial Public Class frmInvSearch1
    Inherits System.Windows.Forms.Form

    Private WithEvents bmbIndex As BindingManagerBase

    ''' <summary>
    ''' Write-only setters that store into fields. m_UserS is passed to the server calls below,
    ''' while those calls take the user ID from My.Settings.UserID, not from m_UserID.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property
    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            m_UserID = Value

        End Set
    End Property
    ''' <summary>
    ''' Call order matters here: loadAttributes fills dsAttributesCache before tableSchema adds its
    ''' local tables to it, and setAttributeDetails runs before cmbAttributeValues is given a
    ''' selection.
    ''' </summary>
    Private Sub frmInvSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Centres the form on the primary screen. For example, a 1920-pixel-wide screen and an
        ' 800-pixel form give Left = 560.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        cmbPrintCopies.SelectedIndex = 0

        cmbBarcodeType.SelectedIndex = 0
        cmbCharSetCode128.SelectedIndex = 1
        cmbBarCodeRatio.SelectedIndex = 1

        loadAttributes()
        tableSchema()
        cmbTarget.SelectedIndex = 0
        cmbBarcodeType.SelectedIndex = 0
        lf = 1
        setAttributeDetails()
        ' cmbAttributeValues is empty when the attributes failed to load.
        If cmbAttributeValues.Items.Count > 0 Then cmbAttributeValues.SelectedIndex = 0

        captionText("")

        ' Each registry block reads the value "position" under its own key. Any exception, such as
        ' a stored index that is out of range for the combo, is swallowed and leaves the earlier
        ' default in place.
        Dim pKey As RegistryKey
        Dim stringPath As String
        Try
            stringPath = "SOFTWARE\Beltevex\SRCSave1"
            pKey = Registry.CurrentUser.OpenSubKey(stringPath, True)
            If Not pKey Is Nothing Then
                chkSave.Checked = CBool(pKey.GetValue("position", 0))
            Else
                ' With no stored flag (first run), restoring defaults to on.
                chkSave.Checked = True
            End If
            pKey.Close()
        Catch ex As Exception
        End Try

        If chkSave.Checked = True Then

            Try
                stringPath = "SOFTWARE\Beltevex\SRCSave2"
                pKey = Registry.CurrentUser.OpenSubKey(stringPath, True)
                If Not pKey Is Nothing Then
                    txtFindItem.Text = CStr(pKey.GetValue("position", ""))
                Else
                    txtFindItem.Text = ""
                End If
                pKey.Close()
            Catch ex As Exception
            End Try

            Try
                stringPath = "SOFTWARE\Beltevex\SRCSave3"
                pKey = Registry.CurrentUser.OpenSubKey(stringPath, True)
                If Not pKey Is Nothing Then
                    ' The stored target index is applied only if it is valid for cmbTarget,
                    ' otherwise the selection of 0 set earlier stays.
                    cmbTarget.SelectedIndex = CInt(pKey.GetValue("position", 0))
                Else
                    cmbTarget.SelectedIndex = 0
                End If
            Catch ex As Exception
            Finally
                If Not pKey Is Nothing Then pKey.Close()
            End Try

            Try
                stringPath = "SOFTWARE\Beltevex\SRCSave4"
                pKey = Registry.CurrentUser.OpenSubKey(stringPath, True)
                If Not pKey Is Nothing Then
                    cmbAttributeValues.SelectedIndex = CInt(pKey.GetValue("position", 0))
                Else
                    cmbAttributeValues.SelectedIndex = 0
                End If
            Catch ex As Exception
            Finally
                If Not pKey Is Nothing Then pKey.Close()
            End Try

            ' readSavedData runs after the target and attribute combos are restored, and the grid
            ' is then rebound to dtIndex.
            readSavedData()
            DataGrid1.DataSource = dtIndex

            Try
                stringPath = "SOFTWARE\Beltevex\SRCSave5"
                pKey = Registry.CurrentUser.OpenSubKey(stringPath, True)
                If Not pKey Is Nothing Then
                    ' Restores the previously current grid row and highlights it. This runs after
                    ' rebinding so that the index refers to the reloaded rows.
                    Dim intCurrentRowIndex As Integer = CInt(pKey.GetValue("position", 0))
                    DataGrid1.CurrentRowIndex = intCurrentRowIndex
                    DataGrid1.Select(intCurrentRowIndex)
                End If
            Catch ex As Exception
            Finally
                If Not pKey Is Nothing Then pKey.Close()
            End Try

            captionText(selectedAttributeValue())

        End If
        toolTips()

    End Sub
    ''' <summary>
    ''' barcodeLoad works as a one-time guard, so the barcode tab's setup runs only on the first
    ''' click while TabPage2 is selected.
    ''' </summary>
    Private Sub TabControl1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.Click
        Cursor.Current = Cursors.WaitCursor
        If Me.TabControl1.SelectedTab.Name = "TabPage2" Then
            If barcodeLoad = 1 Then
                Exit Sub
            End If

            barcodefirsttimeload()

            setInitialBarcodeProperties()
            barcodeLoad = 1
        End If
    End Sub
    Private Sub toolTips()

        toolTip1.ShowAlways = True
        toolTip1.AutoPopDelay = 5000
        toolTip1.InitialDelay = 500
        toolTip1.SetToolTip(Me.chkBarcodeMode, "Barcode selected item - barcode type: Code 128 - Char set" + cmbCharSetCode128.SelectedItem)
        toolTip1.SetToolTip(Me.Label2, "Enter barcode value")
        toolTip1.SetToolTip(Me.RadioBarCodeItemNo, "Click on search result to encode as barcode")
        toolTip1.SetToolTip(Me.RadioBarCodeDesc2, "Click on search result to encode as barcode")

    End Sub
    ''' <summary>
    ''' Prefers the cached inv_attributes.xml next to the executable. If that file is missing, or
    ''' reading it throws, the error is logged and the data is fetched from the server, which also
    ''' rewrites the cache. Deleting the file therefore forces a server reload.
    ''' </summary>
    Private Sub loadAttributes()
        Cursor.Current = Cursors.WaitCursor

        Try
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\" & "inv_attributes.xml") Then
                dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath & "\" & "inv_attributes.xml")
            Else
                getItemValueRangesDB()
            End If
        Catch ex As Exception
            Dim strHeading As String = Me.Text & " , Error  - unable to read attributes file  "
            ErrorMsgWrite.WriteMsg(strHeading, ex.Message, True)
            getItemValueRangesDB()
        End Try
    End Sub
    ''' <summary>
    ''' Returns False only when the server load fails. A failure to write the local cache is logged
    ''' but still returns True.
    ''' </summary>
    Private Function getItemValueRangesDB() As Boolean
        Try
            dsAttributesCache.Clear()
            ' Activator.GetObject creates a remoting proxy for the object at locationURI. No
            ' remote call happens until loadItemTypeClass is invoked.
            Dim adminObj As Iadministration = CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            dsAttributesCache = adminObj.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy
            Try
                ' The file is written with its schema so that a later ReadXml restores the column
                ' types.
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath & "\" & "inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                Dim strHeading1 As String = "Refresh , Error  - unable to save attributes locally  "
                ErrorMsgWrite.WriteMsg(strHeading1, ex.Message, True)
            End Try

        Catch ex As Exception
            Dim strHeading As String = "Refresh , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(strHeading, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    Private Sub LoadPrinters()
        Dim sPrinter As String
        cmbPrinters.BeginUpdate()
        For Each sPrinter In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            cmbPrinters.Items.Add(sPrinter.ToString)
        Next
        cmbPrinters.EndUpdate()
    End Sub
    Private Sub LoadPaperSizes()
        ' A new PrinterSettings refers to the default printer, so the list shows that printer's
        ' paper sizes.
        Dim objPS As New PrinterSettings
        Dim objPaperSize As New Drawing.Printing.PaperSize
        cmbPaperSize.BeginUpdate()
        For Each objPaperSize In objPS.PaperSizes
            cmbPaperSize.Items.Add(objPaperSize.PaperName)
        Next
        cmbPaperSize.EndUpdate()
    End Sub
    ''' <summary>
    ''' Defines dtIndex's columns, which must match the column names returned by searchIndex so that
    ''' ImportRow copies their values. It then adds the fixed BuildBuy, NonStock, ItemIndex and
    ''' Discontinued lookup tables to dsAttributesCache. A second call would throw because those
    ''' column and table names already exist.
    ''' </summary>
    Private Sub tableSchema()
        dtIndex.Columns.Add("Category", GetType(String))
        dtIndex.Columns.Add("ItemNumber", GetType(String))
        dtIndex.Columns.Add("Description", GetType(String))
        dtIndex.Columns.Add("Description2", GetType(String))
        dtIndex.Columns.Add("Material", GetType(String))
        dtIndex.Columns.Add("BillofMaterial", GetType(String))
        dtIndex.Columns.Add("BuildBuy", GetType(String))
        ' NonStock and Discontinued are typed Boolean, so server values must convert to Boolean
        ' when imported.
        dtIndex.Columns.Add("NonStock", GetType(Boolean))
        dtIndex.Columns.Add("Unit", GetType(Integer))
        dtIndex.Columns.Add("Discontinued", GetType(Boolean))

        DataGrid1.DataSource = dtIndex

        gridStyle()

        dsAttributesCache.Tables.Add("BuildBuy")
        dsAttributesCache.Tables("BuildBuy").Columns.Add("BuildBuy", GetType(String))
        dsAttributesCache.Tables("BuildBuy").Columns.Add("BuildBuyID", GetType(Integer))
        Dim drc1 As DataRow
        drc1 = dsAttributesCache.Tables("BuildBuy").NewRow()
        drc1.Item("BuildBuy") = "Build"
        drc1.Item("BuildBuyID") = 0
        dsAttributesCache.Tables("BuildBuy").Rows.Add(drc1)

        Dim drc2 As DataRow
        drc2 = dsAttributesCache.Tables("BuildBuy").NewRow()
        drc2.Item("BuildBuy") = "Buy"
        drc2.Item("BuildBuyID") = 1
        dsAttributesCache.Tables("BuildBuy").Rows.Add(drc2)

        'Non stock

        dsAttributesCache.Tables.Add("NonStock")
        dsAttributesCache.Tables("NonStock").Columns.Add("NonStock", GetType(String))
        dsAttributesCache.Tables("NonStock").Columns.Add("NonStockID", GetType(Integer))
        Dim drc3 As DataRow
        drc3 = dsAttributesCache.Tables("NonStock").NewRow()
        drc3.Item("NonStock") = "Non Stock Item"
        drc3.Item("NonStockID") = 1
        dsAttributesCache.Tables("NonStock").Rows.Add(drc3)

        dsAttributesCache.Tables.Add("ItemIndex")
        dsAttributesCache.Tables("ItemIndex").Columns.Add("ItemIndex", GetType(String))
        dsAttributesCache.Tables("ItemIndex").Columns.Add("ItemIndexID", GetType(Integer))
        Dim drc4 As DataRow
        drc4 = dsAttributesCache.Tables("ItemIndex").NewRow()
        drc4.Item("ItemIndex") = "ItemNumber"
        drc4.Item("ItemIndexID") = 0
        dsAttributesCache.Tables("ItemIndex").Rows.Add(drc4)

        Dim drc5 As DataRow
        drc5 = dsAttributesCache.Tables("ItemIndex").NewRow()
        drc5.Item("ItemIndex") = "Description"
        drc5.Item("ItemIndexID") = 1
        dsAttributesCache.Tables("ItemIndex").Rows.Add(drc5)

        Dim drc6 As DataRow
        drc6 = dsAttributesCache.Tables("ItemIndex").NewRow()
        drc6.Item("ItemIndex") = "Description 2"
        drc6.Item("ItemIndexID") = 2
        dsAttributesCache.Tables("ItemIndex").Rows.Add(drc6)
        dsAttributesCache.AcceptChanges()

        dsAttributesCache.Tables.Add("Discontinued")
        dsAttributesCache.Tables("Discontinued").Columns.Add("Discontinued", GetType(String))
        dsAttributesCache.Tables("Discontinued").Columns.Add("DiscontinuedID", GetType(Integer))

        Dim drc7 As DataRow
        drc7 = dsAttributesCache.Tables("Discontinued").NewRow()
        drc7.Item("Discontinued") = "Discontinued"
        drc7.Item("DiscontinuedID") = 1
        dsAttributesCache.Tables("Discontinued").Rows.Add(drc7)

    End Sub
    ''' <summary>
    ''' Rebuilds the grid's only table style. Clearing first is required because adding a second
    ''' style with the same MappingName throws. The style applies only while its MappingName matches
    ''' the bound table's name.
    ''' </summary>
    Private Sub gridStyle()
        DataGrid1.TableStyles.Clear()

        Dim firstGridStyle As New DataGridTableStyle
        firstGridStyle.MappingName = dtIndex.TableName.ToString

        Dim TextCol1 As New DataGridTextBoxColumn
        TextCol1.MappingName = "Category"
        TextCol1.HeaderText = "Category"
        TextCol1.Width = 85
        firstGridStyle.GridColumnStyles.Add(TextCol1)

        Dim TextCol3 As New DataGridTextBoxColumn
        TextCol3.MappingName = "ItemNumber"
        TextCol3.HeaderText = "ItemNumber"
        TextCol3.Width = 105
        firstGridStyle.GridColumnStyles.Add(TextCol3)

        Dim TextCol4 As New DataGridTextBoxColumn
        TextCol4.MappingName = "Description"
        TextCol4.HeaderText = "Description"
        TextCol4.Width = 175
        firstGridStyle.GridColumnStyles.Add(TextCol4)

        Dim TextCol5 As New DataGridTextBoxColumn
        TextCol5.MappingName = "Description2"
        TextCol5.HeaderText = "Description2"
        TextCol5.Width = 105
        firstGridStyle.GridColumnStyles.Add(TextCol5)

        Dim TextCol6 As New DataGridTextBoxColumn
        TextCol6.MappingName = "Material"
        TextCol6.HeaderText = "Material"
        TextCol6.Width = 90
        firstGridStyle.GridColumnStyles.Add(TextCol6)

        Dim TextCol7 As New DataGridTextBoxColumn
        TextCol7.MappingName = "BillOfMaterial"
        TextCol7.HeaderText = "Bill of Material"
        TextCol7.Width = 95
        firstGridStyle.GridColumnStyles.Add(TextCol7)

        Dim TextCol8 As New DataGridTextBoxColumn
        TextCol8.MappingName = "BuildBuy"
        TextCol8.HeaderText = "BuildBuy"
        TextCol8.Width = 65
        firstGridStyle.GridColumnStyles.Add(TextCol8)

        ' No style is added for Discontinued, so that column stays hidden. Discontinued items are
        ' flagged instead by the column error set in loadDetails.
        Dim CheckCol1 As New DataGridBoolColumn
        CheckCol1.MappingName = "NonStock"
        CheckCol1.HeaderText = "Nonstock"
        CheckCol1.Width = 60
        firstGridStyle.GridColumnStyles.Add(CheckCol1)

        Dim TextCol9 As New DataGridTextBoxColumn
        TextCol9.MappingName = "Unit"
        TextCol9.HeaderText = "Unit"
        TextCol9.Width = 55
        firstGridStyle.GridColumnStyles.Add(TextCol9)


        firstGridStyle.AlternatingBackColor = Color.LightBlue
        firstGridStyle.SelectionBackColor = Color.Blue
        firstGridStyle.SelectionForeColor = Color.White
        DataGrid1.TableStyles.Add(firstGridStyle)

    End Sub
    ''' <summary>
    ''' Queries the server with the selected attribute, the search text, the target index as a
    ''' string and ItemNumberString, and appends the matches to dtIndex without clearing it. Callers
    ''' clear dtIndex first. Any failure is logged and leaves whatever rows were imported before it.
    ''' </summary>
    Private Sub loadDetails(ByVal ItemNumberString As String)

        Try
            Cursor.Current = Cursors.WaitCursor
            Dim inventoryObj As IInventoryForm = CType(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)
            Dim dtSearchData As New DataTable
            dtSearchData = inventoryObj.searchIndex(selectedAttributeID(), txtFindItem.Text, CStr(cmbTarget.SelectedIndex), ItemNumberString, My.Settings.UserID, m_UserS).Copy

            Dim dr As DataRow

            For Each dr In dtSearchData.Rows
                ' ImportRow appends the new row at the end, so Rows.Count - 1 is the row just
                ' imported. For example, with 3 existing rows it lands at index 3.
                dtIndex.ImportRow(dr)
                ' A DBNull in Discontinued makes CBool throw, which jumps to the Catch partway
                ' through the import.
                If CBool(dr("Discontinued")) Then
                    ' The column error shows an error icon on that row's ItemNumber cell in the
                    ' grid.
                    dtIndex.Rows(dtIndex.Rows.Count - 1).SetColumnError("ItemNumber", "Discontinued")
                End If

            Next
            ' AcceptChanges marks the imported rows as unchanged before the style is reapplied and
            ' the row count is shown in the caption.
            dtIndex.AcceptChanges()
            gridStyle()
            captionText(selectedAttributeValue())
        Catch ex As Exception
            Dim strHeading As String = Me.Text & " , Error  - unable to load details "
            ErrorMsgWrite.WriteMsg(strHeading, ex.Message, True)

        End Try
    End Sub
    ''' <summary>
    ''' Pressing Enter runs a fresh search, the same as the Find button, and then returns focus to
    ''' the search box.
    ''' </summary>
    Private Sub txtFindItem_Keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFindItem.KeyDown
        If e.KeyCode = Keys.Enter Then
            dtIndex.Clear()
            loadDetails("")
            Me.txtFindItem.Focus()
        End If
    End Sub
    Private Sub cmdFindItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFindItem.Click
        dtIndex.Clear()
        loadDetails("")
    End Sub
    ''' <summary>
    ''' An empty search box is shown as "All". For example, with filter F and 12 rows, the caption
    ''' reads "Search Value: All    Filter: F    Records found: 12".
    ''' </summary>
    Private Sub captionText(ByVal ftr As String)
        Dim srchtxt As String
        srchtxt = Me.txtFindItem.Text
        If srchtxt = "" Then
            srchtxt = "All"
        End If

        DataGrid1.CaptionText = "Search Value: " + srchtxt + "    " + "Filter: " + ftr + "    " + "Records found: " + dtIndex.Rows.Count.ToString
    End Sub


End Class
