' Drives the item status page's image and catalog panel, applies the outcome of the
' order-completion dialog to cached order rows, and saves search history and a checkbox setting
' when the page unloads. imageCheckifLoaded fetches the item's image index only when the selected
' item number differs from imageCache. readItemImage then fills the caption fields from the first
' index row, and readImageFromFile loads the bitmap from the catalog path or a bundled default
' image. Inserting, deleting and saving catalog text all go through a remote inventory proxy
' obtained from locationURI. Deleting and saving clear imageCache so the next check reloads from
' the server. After the dialog closes, this code changes only the rows in dsOrdersCache, and each
' edited cell gets a leading asterisk.
Imports System
Imports System.Net.Mail
Imports System.Windows
Imports System.Data.SqlClient
Imports System.Windows.Input
Imports System.Windows.Media
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.IO.File
Imports System.Collections.Generic
Imports rh = System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms
Imports System.Web
Imports System.Windows.Serialization

Partial Public Class inv_item_status_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Opens the completion dialog for the selected on-order row, then copies the dialog's outcome
    ''' into the cached row. The radio buttons choose the cache table: stock orders use table 1 with
    ''' source ID 1, and customer orders use table 0 with source ID 2. Completed orders set i to 2
    ''' and exit without opening a dialog. If no radio button is checked, table 0 is used with
    ''' source ID 0.
    ''' </summary>
    Private Sub dgOnOrder_DoubleClick(sender As Object, e As EventArgs) Handles dgvOnOrder.DoubleClick
        If dgvOnOrder.SelectedRows.Count = 0 Then Exit Sub
        ' The grid's row index is used directly as the row index into the cache table, so the grid
        ' and table order must match.
        Dim currentRow = dgvOnOrder.SelectedRows(0).Index
        Dim i = 0
        Dim orderSourceID = 0
        Dim ReSetCostsOnOrderComp = False
        Try
            ' An empty cache means no orders are loaded, so there is nothing to open.
            If dsOrdersCache.Tables.Count = 0 Then Exit Sub
            i = 0
            ReSetCostsOnOrderComp = False
            If RadioStockOrders.IsChecked Then
                i = 1
                orderSourceID = 1
                ReSetCostsOnOrderComp = dsOrdersCache.Tables(i).Rows(currentRow).Item("ReSetCostsOnOrderComp")
            ElseIf RadioCustomerOrders.IsChecked Then
                i = 0
                orderSourceID = 2
                ReSetCostsOnOrderComp = dsOrdersCache.Tables(i).Rows(currentRow).Item("ReSetCostsOnOrderComp")
            ElseIf RadioViewCompletedOrders.IsChecked Then
                i = 2
            End If
            If i = 2 Then Exit Sub
            Using formdlg As New frmproCompletedDLG
            ' The dialog gets its own copy of the attribute cache, so changes made there do not
            ' reach the page's DataSet.
            formdlg.dsAttributesCache = dsAttributesCache.Copy()
            formdlg.ItemOrderSourceID = orderSourceID
            formdlg.ReSetCostsOnOrderComp = ReSetCostsOnOrderComp
            formdlg.UserID = My.Settings.UserID
            formdlg.UserS = m_UserS
            ' The item number and levels come from the main item grid, not the order grid; with no
            ' selection there this throws and the catch below reports it.
            formdlg.ItemNumber = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
            formdlg.LevelsID = DataGridView1.SelectedRows(0).Cells("LevelsID").Value
            ' Column 0 of the order row is taken as the job number.
            formdlg.JobNo = dsOrdersCache.Tables(i).Rows(currentRow).Item(0)
            formdlg.DateReq = dsOrdersCache.Tables(i).Rows(currentRow).Item("DateReq")
            formdlg.AckDate = dsOrdersCache.Tables(i).Rows(currentRow).Item("AckDate")
            formdlg.OrderQty = dsOrdersCache.Tables(i).Rows(currentRow).Item("OrderQty")
            formdlg.NonStock = dsOrdersCache.Tables(i).Rows(currentRow).Item("NonStock")
            formdlg.BuildBuyRule = dsOrdersCache.Tables(i).Rows(currentRow).Item("BuildBuy")
            formdlg.Status = dsOrdersCache.Tables(i).Rows(currentRow).Item("Status")

            formdlg.ShowDialog()

            If formdlg.DialogResult = Windows.Forms.DialogResult.OK Then
                ' Cancel is checked before the other flags, and at most one of the remaining
                ' branches runs.
                If formdlg.selectionCancel = True Then Exit Sub
                If formdlg.selectionCompletion Then
                    ' Completion subtracts the completed quantity: ordering 10 and completing 4
                    ' leaves 6. Only an exact 0 marks the row "*Completed".
                    dsOrdersCache.Tables(i).Rows(currentRow).Item("OrderQty") = dsOrdersCache.Tables(i).Rows(currentRow).Item("OrderQty") - formdlg.OrderQty
                    If dsOrdersCache.Tables(i).Rows(currentRow).Item("OrderQty") = 0 Then
                        dsOrdersCache.Tables(i).Rows(currentRow).Item("Status") = "*Completed"
                    End If
                    ' AcceptChanges commits the edit, so the row holds no pending change state.
                    dsOrdersCache.AcceptChanges()
                ElseIf formdlg.selectionDeleteOrder Then
                    ' Deleting keeps the row but zeroes its quantity and prefixes the job number
                    ' with an asterisk.
                    dsOrdersCache.Tables(i).Rows(currentRow).Item("OrderQty") = 0
                    dsOrdersCache.Tables(i).Rows(currentRow).Item("Status") = "*Deleted"
                    dsOrdersCache.Tables(i).Rows(currentRow).Item("JobNo") = "*" + dsOrdersCache.Tables(i).Rows(currentRow).Item("JobNo")
                    dsOrdersCache.AcceptChanges()
                ElseIf formdlg.selectionAckdateUpdated Then
                    ' The acknowledgement date is stored as asterisk-prefixed text, so the column
                    ' must accept strings.
                    dsOrdersCache.Tables(i).Rows(currentRow).Item("AckDate") = "*" + formdlg.ReturnAckDate
                    dsOrdersCache.AcceptChanges()
                ElseIf formdlg.selectionStatusUpdated Then
                    dsOrdersCache.Tables(i).Rows(currentRow).Item("Status") = "*" + formdlg.ReturnStatus
                    dsOrdersCache.AcceptChanges()
                ElseIf formdlg.selectionStockAlloc Then
                    dsOrdersCache.Tables(i).Rows(currentRow).Item("Status") = "*Allocated"
                    dsOrdersCache.Tables(i).Rows(currentRow).Item("JobNo") = "*" + dsOrdersCache.Tables(i).Rows(currentRow).Item("JobNo")
                    dsOrdersCache.AcceptChanges()
                ElseIf formdlg.selectionBuildBuy Then
                    dsOrdersCache.Tables(i).Rows(currentRow).Item("BuildBuy") = "*" + formdlg.ReturnBuildBuy
                    dsOrdersCache.AcceptChanges()
                End If
            End If
            End Using

        Catch ex As Exception
            ' Any failure in reading the row or running the dialog ends up here and is reported
            ' through ErrorMsgWrite.
            Dim MsgBoxTitle As String = Me.Title + " , Error  - unable to load Internal Order management "
            ErrorMsgWrite.WriteMsg(MsgBoxTitle, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' When the selection equals imageCache, the current dtImageIndex is redisplayed without a
    ''' remote call; otherwise the index is fetched first.
    ''' </summary>
    Private Sub imageCheckifLoaded()
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        If DataGridView1.SelectedRows(0).Cells("ItemNumber").Value = imageCache Then
            readItemImage()
        Else
            loadImage()
            readItemImage()
        End If
    End Sub
    ''' <summary>
    ''' Resets every field to its placeholder, then fills the fields from the first index row if one
    ''' exists. DisplayInCatalog 0 unchecks the radio and 1 checks it; any other value leaves the
    ''' default checked. With no row, lblImageID keeps "Image File Name", and readImageFromFile
    ''' shows the default image.
    ''' </summary>
    Private Sub readItemImage()
        Try
            txtDisplayDescription.Text = ""
            txtDisplaySummary.Text = ""
            txtImageTitle.Text = ""
            txtCaptionText.Text = "Last Updated"
            lblImageID.Text = "Image File Name"
            RadioCatalogDisplay.IsChecked = True
            If dtImageIndex.Rows.Count > 0 Then
                lblImageID.Text = dtImageIndex.Rows(0).Item("ImageID")
                txtImageTitle.Text = dtImageIndex.Rows(0).Item("DisplayTitle")
                txtDisplayDescription.Text = dtImageIndex.Rows(0).Item("DescriptionText1")
                txtDisplaySummary.Text = dtImageIndex.Rows(0).Item("DescriptionText2")
                If dtImageIndex.Rows(0).Item("DisplayInCatalog") = 0 Then
                    RadioCatalogDisplay.IsChecked = False
                ElseIf dtImageIndex.Rows(0).Item("DisplayInCatalog") = 1 Then
                    RadioCatalogDisplay.IsChecked = True
                End If
                ' The "d" format gives the short date pattern of the current culture.
                txtCaptionText.Text = "Last updated " + CDate(dtImageIndex.Rows(0).Item("LastUpdated")).ToString("d")
            End If
            readImageFromFile(lblImageID.Text)
        Catch ex As Exception
            Dim MsgBoxTitle As String = Me.Title + " , Error  - unable to read image "
            ErrorMsgWrite.WriteMsg(MsgBoxTitle, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Falls back to the bundled default image when the ID is the placeholder or empty, or when no
    ''' catalog path is configured. Otherwise it loads catalog path + "\" + ID. It returns True on
    ''' success; after a caught error it returns the Boolean default, False.
    ''' </summary>
    Private Function readImageFromFile(ByVal imageID As String) As Boolean
        Try
            Dim bmpSource As New System.Windows.Media.Imaging.BitmapImage()
            ' UriSource must be set between BeginInit and EndInit for the BitmapImage to load from
            ' it.
            bmpSource.BeginInit()
            If imageID = "Image File Name" Or imageID = "" Or lblImagePath.Text = "Catalog Image Path" Then
                bmpSource.UriSource = New Uri(My.Application.Info.DirectoryPath + "\images\default_item_image.png")
            Else
                bmpSource.UriSource = New Uri(lblImagePath.Text + "\" + imageID)
            End If
            bmpSource.EndInit()
            ItemImage.Source = bmpSource
            Return True
        Catch ex As Exception
            Dim MsgBoxTitle As String = Me.Title + " , Error  - unable to read Item Image "
            ErrorMsgWrite.WriteMsg(MsgBoxTitle, ex.Message, True)
        End Try
    End Function
    ''' <summary>
    ''' Fetches the image index for the selected item through the remote proxy and records that item
    ''' in imageCache, which imageCheckifLoaded compares against.
    ''' </summary>
    Private Sub loadImage()
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        Try
            imageCache = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
            Dim RSet As rem_gen.IInventoryForm
            Dim Parm As rem_gen.itemImageData
            ' Activator.GetObject builds a remoting proxy at locationURI; no server call is made
            ' until a method is invoked on it.
            RSet = Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI)
            Parm = New rem_gen.itemImageData
            Parm.ItemNumber = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
            dtImageIndex.Clear()
            lblImageID.Text = ""
            ' The returned table is copied and replaces dtImageIndex.
            dtImageIndex = RSet.loadImage(Parm, My.Settings.UserID, m_UserS).Copy
            lblImagePath.Text = My.Settings.CatalogImagePath
            ' An empty path setting becomes the placeholder text, highlighted yellow;
            ' readImageFromFile treats that placeholder as "use the default image".
            If lblImagePath.Text = "" Then lblImagePath.Text = "Catalog Image Path"
            If lblImagePath.Text = "Catalog Image Path" Then
                lblImagePath.Background = Brushes.Yellow
                lblImagePath.ToolTip = "Default image path (URI) not specified"
            End If
            If dtImageIndex.Rows.Count > 0 Then
                lblImageID.Text = dtImageIndex.Rows(0).Item("ImageID")
            End If

        Catch ex As Exception
            Dim MsgBoxTitle As String = Me.Title + " , Error  - unable to load Item Image "
            ErrorMsgWrite.WriteMsg(MsgBoxTitle, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Registers a chosen file as the item's image. Only the bare file name is stored, and the
    ''' preview loads catalog path + file name, so the file shows only if it sits in that folder.
    ''' </summary>
    Private Sub btnselectNewImage_Click(sender As Object, e As EventArgs)
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub

        Dim OpenDataFile = New System.Windows.Forms.OpenFileDialog()
        With OpenDataFile
            .Filter = "All files (*.*)|*.*|JPG files (*.jpg)|*.jpg|PNG files (*.png)|*.png"
            ' FilterIndex is 1-based, so 2 selects the JPG filter.
            .FilterIndex = 2
            .FileName = ""
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Try
                    Dim fileNameOnly = SharedFunctions.extractFileName.strip(.FileName)
                    imageInsertDB(DataGridView1.SelectedRows(0).Cells("ItemNumber").Value, fileNameOnly)
                    readImageFromFile(fileNameOnly)
                    lblImageID.Text = fileNameOnly
                    txtCaptionText.Text = "Last Updated  " + Now.ToShortDateString
                Catch ex As Exception

                    Dim MsgBoxTitle As String = Me.Title + " , Error  - unable to insert insert image details "
                    ErrorMsgWrite.WriteMsg(MsgBoxTitle, ex.Message, True)
                End Try
            End If
        End With
    End Sub
    ''' <summary>
    ''' Has no error handling; failures surface in the caller's Try block.
    ''' </summary>
    Private Sub imageInsertDB(ByVal ItemNo As String, ByVal file As String)
        Dim RSet As rem_gen.IInventoryForm
        RSet = Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI)
        RSet.insertImage(ItemNo, file, My.Settings.UserID, m_UserS)
    End Sub
    ''' <summary>
    ''' After a confirmed delete, the preview falls back to the default image. Clearing imageCache
    ''' forces the next check to reload the index from the server.
    ''' </summary>
    Private Sub btnDeleteImage_Click(sender As Object, e As EventArgs)
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        Dim msg As String = MsgBox("Delete Item Image Record?", vbOKCancel, Me.Title)
        If msg = vbOK Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Try
                deleteImageDB(DataGridView1.SelectedRows(0).Cells("ItemNumber").Value)
                lblImageID.Text = ""
                readImageFromFile("")
                imageCache = ""
            Catch ex As Exception
                Dim MsgBoxTitle As String = Me.Title + " , Error  - unable to delete new Item image "
                ErrorMsgWrite.WriteMsg(MsgBoxTitle, ex.Message, True)
            End Try
        End If
    End Sub
    Private Sub deleteImageDB(ByVal itemno As String)
        Dim RSet As rem_gen.IInventoryForm
        RSet = Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI)
        RSet.deleteImage(itemno, My.Settings.UserID, m_UserS)

    End Sub
    ''' <summary>
    ''' Sends the caption fields and the catalog flag for the selected item to the server. The flag
    ''' is 1 when checked and 0 otherwise, the same values readItemImage reads back. imageCache is
    ''' cleared so the next view refetches the saved text.
    ''' </summary>
    Private Sub btuUpdateDisplayDescription_Click(sender As Object, e As EventArgs)
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim DisplayinCatalog = 0
            If RadioCatalogDisplay.IsChecked Then DisplayinCatalog = 1
            Dim RSet As rem_gen.IInventoryForm
            RSet = Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI)
            RSet.SaveCatalogDescription(DataGridView1.SelectedRows(0).Cells("ItemNumber").Value, lblImageID.Text, txtImageTitle.Text, txtDisplayDescription.Text, txtDisplaySummary.Text, DisplayinCatalog, My.Settings.UserID, m_UserS)
            imageCache = ""
            txtCaptionText.Text = "Last Updated " + Now
        Catch ex As Exception
            Dim MsgBoxTitle As String = Me.Title + " , Error  - unable to update item catalog data  "
            ErrorMsgWrite.WriteMsg(MsgBoxTitle, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Turns the box yellow once the text reaches 400 characters. The background resets to white on
    ''' every change, but a tooltip stays once it has been set.
    ''' </summary>
    Private Sub txtDisplayDescription_TextChanged(sender As Object, e As EventArgs) Handles txtDisplayDescription.TextChanged
        txtDisplayDescription.Background = Brushes.White
        If txtDisplayDescription.Text.Length > 399 Then
            txtDisplayDescription.ToolTip = "Text cannot exceed 400 characters"
            txtDisplayDescription.Background = Brushes.Yellow
        End If
    End Sub
    ''' <summary>
    ''' Same 400-character check as the description box.
    ''' </summary>
    Private Sub txtDisplaySummary_TextChanged(sender As Object, e As EventArgs) Handles txtDisplaySummary.TextChanged
        txtDisplaySummary.Background = Brushes.White
        If txtDisplaySummary.Text.Length > 399 Then
            txtDisplaySummary.ToolTip = "Text cannot exceed 400 characters"
            txtDisplaySummary.Background = Brushes.Yellow
        End If
    End Sub
    ''' <summary>
    ''' Same check with a 75-character threshold.
    ''' </summary>
    Private Sub txtImageTitle_TextChanged(sender As Object, e As EventArgs) Handles txtImageTitle.TextChanged
        txtImageTitle.Background = Brushes.White
        If txtImageTitle.Text.Length > 74 Then
            txtImageTitle.ToolTip = "Text cannot exceed 75 characters"
            txtImageTitle.Background = Brushes.Yellow
        End If
    End Sub


    ''' <summary>
    ''' Opens the order plan chart modally for the selected item, titled with the item number and
    ''' description.
    ''' </summary>
    Private Sub cmdPlan2_Click(sender As Object, e As EventArgs)
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        Dim FormPlan As inv_item_plan_page_chart_dlg
        FormPlan = New inv_item_plan_page_chart_dlg
        FormPlan.m_ItemNumber = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
        FormPlan.Title = "Order Plan " + DataGridView1.SelectedRows(0).Cells("ItemNumber").Value + "  " + DataGridView1.SelectedRows(0).Cells("ItemDesc").Value
        FormPlan.UserS = m_UserS
        FormPlan.ShowDialog()
    End Sub

    ''' <summary>
    ''' Persists search history and the checkbox state whenever the page unloads.
    ''' </summary>
    Private Sub ItemStatusPage_UnLoaded(sender As Object, e As EventArgs)
        saveIndex()
    End Sub
    ''' <summary>
    ''' Moves the selected item's number or description to the top of the search history, removing
    ''' any earlier copy first. Filter index 0 picks the number and 1 the description. The list is
    ''' then written, overwriting the file, to a text file named after the page in the application
    ''' folder. File errors are silently ignored.
    ''' </summary>
    Private Sub saveIndex()
        Try
            Dim ii As Integer
            Dim saveString As String = ""
            If DataGridView1.SelectedRows.Count > 0 Then
                If cmbItemFilter.SelectedIndex = 0 Then
                    saveString = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
                ElseIf cmbItemFilter.SelectedIndex = 1 Then
                    saveString = DataGridView1.SelectedRows(0).Cells("ItemDesc").Value
                End If
                If cmbSearchIndex.Items.Contains(saveString) Then cmbSearchIndex.Items.Remove(saveString)
                cmbSearchIndex.Items.Insert(0, saveString)
            End If
            ii = 0
            If cmbSearchIndex.Items.Count > 0 Then
                Dim file1 As System.IO.StreamWriter
                file1 = New System.IO.StreamWriter(My.Application.Info.DirectoryPath + "\" + Me.Name + "index99.txt", False)
                For Each s As String In cmbSearchIndex.Items
                    ' A string compared with > "" is true for any non-empty string, so blank
                    ' entries are skipped but still count toward the 25-entry limit.
                    If s > "" Then
                        file1.WriteLine(s)
                    End If
                    ii = ii + 1
                    If ii = 25 Then Exit For
                Next
                file1.Close()
            End If
        Catch ex As Exception

        End Try
        ' Saves the stop-search checkbox under the current user's registry hive, creating the
        ' parent and child keys when the subkey does not exist yet; errors are ignored.
        Try
            Dim rkey As Microsoft.Win32.RegistryKey
            rkey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\InvStatus", True)
            If rkey IsNot Nothing Then
                rkey.SetValue("searchBM", chkStopSearch.IsChecked)
                rkey.Close()
            Else
                Dim regSoftware As RegistryKey
                Dim regKey As RegistryKey
                Dim regSubKey As RegistryKey
                regSoftware = Registry.CurrentUser.OpenSubKey("Software", True)
                regKey = regSoftware.CreateSubKey("Beltevex")
                regSubKey = regKey.CreateSubKey("InvStatus")
                regSubKey.SetValue("searchBM", chkStopSearch.IsChecked)
                regSubKey.Close()
                regKey.Close()
                regSoftware.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Marks Backspace as handled while the stock analysis tab is selected, so the key goes no
    ''' further than this handler.
    ''' </summary>
    Private Sub BackKey_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        Dim tab1 As System.Windows.Controls.TabItem = CType(TabControl1.SelectedItem, System.Windows.Controls.TabItem)
        If tab1.Name.ToString = "TabPageStockAnalysis" Then
            If e.Key = Key.Back Then
                e.Handled = True
            End If
        End If
    End Sub


End Class
