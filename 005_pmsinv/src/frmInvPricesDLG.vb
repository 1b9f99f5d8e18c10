' Shows the selling-price breaks of one inventory item in a grid, and lets the user add, change
' and delete them through a remoting proxy to the server at locationURI. On load, the attribute
' DataSet is filled first, from a local XML file or else from the server, because its fifth table
' feeds the price-type combo. The price rows are fetched afterwards into dtPrices. bmbPrices
' tracks the current grid row, and setTextPosition copies that row into the edit boxes after every
' load, move, insert or delete. Save and update use DialogResult as a pass/fail flag during
' validation, then reset it to None so the dialog stays open.
#Region " Imports "
Imports System.Web
Imports System.Drawing.Printing
Imports System.IO
Imports System.Data.OleDb
Imports System.Runtime.Remoting.RemotingConfiguration
Imports Microsoft.Win32
Imports System.Runtime.Remoting
Imports System.Data.SqlClient
#End Region ' Imports

Public Class frmInvPricesDLG

#Region " Declare Variables "
    Public ItemNumber As String
    Dim dtPrices As New DataTable
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    ''' <summary>
    ''' Stays Nothing until loadPrices succeeds. The navigation and update handlers test for that
    ''' before touching Position.
    ''' </summary>
    Dim bmbPrices As BindingManagerBase
    ''' <summary>
    ''' Save and update check the "INVISP2" right on this object. In this class, loadUserPer is the
    ''' only method that loads permissions into it.
    ''' </summary>
    Private Per As New Permissions()
    ''' <summary>
    ''' Public so a caller can pass in a filled cache before showing the form. loadAttributes only
    ''' reads the file or server when this has no tables.
    ''' </summary>
    Public dsSalesPricing As New DataSet
    Dim m_CurrencyID As Integer
    Dim m_UserID As Integer
    Dim m_UserS As String
#End Region ' Variable Dimensions

#Region " Exposed Properties "
    ''' <summary>
    ''' The write-only properties are meant to be set by the caller before the form loads. UserID
    ''' and UserS are passed on to the permission check and the item picker.
    ''' </summary>
    Public WriteOnly Property CurrencyID() As Integer
        Set(ByVal Value As Integer)
            m_CurrencyID = Value
        End Set
    End Property
    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            m_UserID = Value
        End Set
    End Property
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property


#End Region ' Exposed Properties

#Region " Form Load "
    Private Sub frmInvPricesDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres the form on the primary screen. The / gives a Double that rounds to Integer:
        ' width 1920 minus form 801 gives 559.5, which rounds to 560.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        ' The order matters. Attributes must exist before loadPriceTypes binds table 4, and the
        ' combo must be bound before loadPrices calls setTextPosition, which sets its
        ' SelectedValue.
        Call gridStyle()
        Call loadAttributes()
        Call loadPriceTypes()
        Call loadPrices()
    End Sub
#End Region ' Form Load

#Region " Form Background Processing "
    Private Sub loadAttributes()
        If dsSalesPricing.Tables.Count = 0 Then
            Cursor.Current = Cursors.WaitCursor
            Try
                ' Any read failure, such as a missing file, is logged and followed by a fetch from
                ' the server. A file that reads but lacks table 4 is not caught here; it fails
                ' later in loadPriceTypes.
                dsSalesPricing.ReadXml(My.Application.Info.DirectoryPath + "\inv_attributes.xml")
            Catch ex As Exception
                Dim strError As String = Me.Text + " , Error  - unable to read attributes file  "
                ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
                Call loadAttributesDB()
            End Try
        End If
    End Sub ' loadAttributes
    Private Sub gridStyle()
        With Me.dgPrices
            .AlternatingBackColor = System.Drawing.Color.LightBlue
            .SelectionBackColor = System.Drawing.Color.Blue
            .SelectionForeColor = System.Drawing.Color.White
        End With
    End Sub ' gridstyle
    Private Sub loadAttributesDB()
        Try
            Dim prx As rem_gen.Iadministration
            prx = Activator.GetObject(GetType(rem_gen.Iadministration), locationURI)
            ' Copy gives the form its own DataSet, separate from the one the proxy returned. On
            ' failure the cache stays empty and the price-type combo gets no data.
            dsSalesPricing = prx.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy
        Catch ex As Exception
            Dim strError As String = Me.Text + " , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub ' loadAttributesDB
    ''' <summary>
    ''' Returns False when table 4 is absent, for example when both attribute sources failed. The
    ''' form load ignores the result and goes on to load prices.
    ''' </summary>
    Private Function loadPriceTypes() As Boolean
        Try
            ' Populate price type list
            With cmbPriceType
                .DisplayMember = "PriceType"
                .ValueMember = "PriceTypeID"
                .DataSource = dsSalesPricing.Tables(4)
            End With
        Catch ex As Exception
            Dim strError As String = Me.Text + " , Error  - unable to load price attributes"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try
        Return True
    End Function ' loadPriceTypes
    ''' <summary>
    ''' Returns the result of loading permissions for this user and form. If loading throws, the
    ''' exception is swallowed and the function returns False, the Boolean default.
    ''' </summary>
    Function loadUserPer(ByVal form_ID As Integer) As Boolean
        Try
            Return Per.loadPermissions(m_UserID, form_ID)
        Catch ex As Exception
        End Try
    End Function 'loadUserPer
    Private Sub loadPrices()
        Try
            Dim prx As rem_gen.IInventoryForm
            prx = Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI)
            ' Fetches the price rows for ItemNumber. If the call throws, dtPrices keeps its
            ' previous table, and setTextPosition still runs below to refresh the row label.
            dtPrices = prx.loadPrices(ItemNumber, "yes", 0, My.Settings.UserID, m_UserS).Copy
            ' The two ID columns stay in the table for save, update and delete, but are hidden
            ' from the grid.
            dtPrices.Columns("PriceBreakID").ColumnMapping = MappingType.Hidden
            dtPrices.Columns("PriceTypeID").ColumnMapping = MappingType.Hidden
            dgPrices.DataSource = dtPrices
            ' Taken after binding so the manager follows the same list the grid shows. Reloading
            ' for a new item replaces it.
            bmbPrices = Me.BindingContext(dtPrices)
        Catch ex As Exception
            Dim strError As String = Me.Text + " , Error  - unable to load price data  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
        Call setTextPosition()
    End Sub ' loadPrices
#End Region ' Background Processing

#Region " Navigation/Set Text Positions "
    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevious.Click
        ' The binding manager keeps Position inside the row range, so Previous on the first row,
        ' or Next on the last, leaves the position unchanged.
        If bmbPrices Is Nothing Then Exit Sub ' prices not loaded
        Dim selectedrowindex As Integer = dgPrices.CurrentRowIndex
        If selectedrowindex >= 0 Then
            dgPrices.UnSelect(selectedrowindex)
        End If
        bmbPrices.Position -= 1
        Call setTextPosition()
    End Sub ' cmdPrevious_Click
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        If bmbPrices Is Nothing Then Exit Sub ' prices not loaded
        Dim selectedrowindex As Integer = dgPrices.CurrentRowIndex
        If selectedrowindex >= 0 Then
            dgPrices.UnSelect(selectedrowindex)
        End If
        bmbPrices.Position += 1
        Call setTextPosition()
    End Sub ' cmdNext_Click
    Private Sub dgPrices_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgPrices.Click
        Call setTextPosition()
    End Sub ' dgPrices_Click
    ''' <summary>
    ''' Highlights the current grid row and copies its values into the edit boxes. The grid index is
    ''' used directly as an index into dtPrices.Rows, so the grid must show rows in table order.
    ''' </summary>
    Private Sub setTextPosition()
        Dim selectedrowindex As Integer
        Try
            selectedrowindex = dgPrices.CurrentRowIndex
            If selectedrowindex >= 0 Then
                dgPrices.Select(selectedrowindex)
            End If
            ' For example, current index 2 in a five-row table shows "Row 3 of 5". An empty grid
            ' has index -1 and shows "Row 0 of 5" or "Row 0 of 0", and the edit boxes keep their
            ' old values.
            lblRow.Text = "Row " + (selectedrowindex + 1).ToString + " of " + dtPrices.Rows.Count.ToString
            If selectedrowindex < 0 Then
                Exit Try
            End If
            txtUnitPrice.Text = CStr(dtPrices.Rows(selectedrowindex).Item("UnitPrice"))
            ' Selecting by value picks the matching price type in the combo, which is bound to
            ' table 4 of the attribute set.
            cmbPriceType.SelectedValue = dtPrices.Rows(selectedrowindex).Item("PriceTypeID")
            txtLeadTime.Text = CStr(dtPrices.Rows(selectedrowindex).Item("LeadTime"))
            txtQtyBreak.Text = CStr(dtPrices.Rows(selectedrowindex).Item("QtyBreak"))

        Catch ex As Exception
            Dim strError As String = Me.Text + " , Error  - unable to read item price data  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub ' setTextPosition
#End Region ' Navigation

#Region " Save New Item - Price Information to Order "
    ''' <summary>
    ''' Adds the edit-box values as a new price break. Checks that don't exit keep running, so
    ''' several error icons can show at once; any failed check leaves DialogResult at None, and the
    ''' insert is skipped.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Me.DialogResult = DialogResult.OK
        Me.ErrorProvider1.SetError(txtUnitPrice, "")
        Me.ErrorProvider1.SetError(cmbPriceType, "")
        Me.ErrorProvider1.SetError(txtLeadTime, "")
        Me.ErrorProvider1.SetError(txtQtyBreak, "")
        ' An empty item number only blocks the save. The field checks below still run and mark
        ' their errors.
        If ItemNumber = "" Then
            MessageBox.Show("ItemNumber must be selected", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Me.DialogResult = DialogResult.None
        End If
        If Not Per.verifyPermission("INVISP2") Then Me.DialogResult = DialogResult.None : Exit Sub
        'Data entry error checks
        If cmbPriceType.SelectedIndex < 0 Then
            Me.ErrorProvider1.SetError(cmbPriceType, "Error - price type must be selected.")
            Me.DialogResult = DialogResult.None
        End If
        If Not SharedFunctions.verifyDecimal.valid(txtUnitPrice.Text) Then
            Me.ErrorProvider1.SetError(txtUnitPrice, "Error - Value must be in a ##.00 format.")
            Me.DialogResult = DialogResult.None
        End If
        ' An empty lead time defaults to 5, and an empty quantity break defaults to 1 below. The
        ' integer turns into text when assigned.
        If txtLeadTime.Text = "" Then txtLeadTime.Text = 5
        If Not SharedFunctions.WholeNumber.valid(txtLeadTime.Text) Then
            Me.ErrorProvider1.SetError(txtLeadTime, "Error - Value must be whole number.")
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If
        If txtQtyBreak.Text = "" Then txtQtyBreak.Text = 1
        If Not SharedFunctions.WholeNumber.valid(txtQtyBreak.Text) Then
            Me.ErrorProvider1.SetError(txtQtyBreak, "Error - Value must be whole number.")
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If
        Cursor.Current = Cursors.WaitCursor
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            Try
                Dim prx As rem_gen.IInventoryForm
                prx = Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI)
                Dim drNew As DataRow = dtPrices.NewRow
                drNew("PriceTypeID") = cmbPriceType.SelectedValue
                ' The server returns the new PriceBreakID. It is stored in the row so that later
                ' update and delete calls can address this break.
                drNew("PriceBreakID") = prx.insertPrices(ItemNumber, CDec(txtUnitPrice.Text),
                                          CInt(cmbPriceType.SelectedValue), CInt(txtLeadTime.Text),
                                          CInt(txtQtyBreak.Text), My.Settings.UserID, m_UserS)
                ' The combo is bound to table 4, so SelectedIndex is also the row index of the
                ' chosen type's name there.
                drNew("Type") = dsSalesPricing.Tables(4).Rows(cmbPriceType.SelectedIndex).Item("PriceType") 'refresh type name
                drNew("UnitPrice") = txtUnitPrice.Text
                drNew("LeadTime") = txtLeadTime.Text
                drNew("QtyBreak") = txtQtyBreak.Text
                drNew("LastUpdated") = Now()
                drNew("AvgInvValue") = 0.0
                ' The new row goes first, and AcceptChanges marks it as unchanged so the table
                ' holds no pending edits. The position and text then move to the new row.
                dtPrices.Rows.InsertAt(drNew, 0)
                dtPrices.AcceptChanges()
                bmbPrices.Position = 0
                Call setTextPosition()
            Catch ex As Exception
                Dim strError As String = Me.Text + " , Error  - unable to insert new item price data  "
                ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            End Try
        End If
        ' On a modal form, a DialogResult other than None closes it. Resetting here keeps the
        ' dialog open after saving.
        Me.DialogResult = DialogResult.None
    End Sub ' cmdNew_Click
#End Region ' Save New Contact Information

#Region " Update Item-Price Information to Order "
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        If bmbPrices Is Nothing OrElse bmbPrices.Position < 0 Then Exit Sub ' prices not loaded or datasource empty
        ' The row being edited is captured before validation. The server update and the local row
        ' edits both use this index.
        Dim position As Integer = bmbPrices.Position
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.ErrorProvider1.SetError(txtUnitPrice, "")
        Me.ErrorProvider1.SetError(cmbPriceType, "")
        Me.ErrorProvider1.SetError(txtLeadTime, "")
        Me.ErrorProvider1.SetError(txtQtyBreak, "")
        If Not Per.verifyPermission("INVISP2") Then Me.DialogResult = DialogResult.None : Exit Sub
        'Data entry error checks
        If cmbPriceType.SelectedIndex < 0 Then
            Me.ErrorProvider1.SetError(cmbPriceType, "Error - price type must be selected.")
            Me.DialogResult = DialogResult.None
        End If
        If Not SharedFunctions.verifyDecimal.valid(txtUnitPrice.Text) Then
            Me.ErrorProvider1.SetError(txtUnitPrice, "Error - Value must be in a ##.00 format.")
            Me.DialogResult = DialogResult.None
        End If
        If txtLeadTime.Text = "" Then txtLeadTime.Text = 5
        If Not SharedFunctions.WholeNumber.valid(txtLeadTime.Text) Then
            Me.ErrorProvider1.SetError(txtLeadTime, "Error - Value must be whole number.")
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If
        If txtQtyBreak.Text = "" Then txtQtyBreak.Text = 1
        If Not SharedFunctions.WholeNumber.valid(txtQtyBreak.Text) Then
            Me.ErrorProvider1.SetError(txtQtyBreak, "Error - Value must be whole number.")
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If
        Cursor.Current = Cursors.WaitCursor
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            Try
                Dim prx As rem_gen.IInventoryForm
                prx = Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI)
                ' Sends the row's PriceBreakID as a Long, along with the validated edit-box
                ' values. The local row is only changed after the call returns without error.
                prx.updatePrices(CType(dtPrices.Rows(position).Item("PriceBreakID"), Long),
                                CDec(txtUnitPrice.Text), CInt(cmbPriceType.SelectedValue),
                                 CInt(txtLeadTime.Text), CInt(txtQtyBreak.Text), My.Settings.UserID, m_UserS)
                dtPrices.Rows(position).Item("PriceTypeID") = cmbPriceType.SelectedValue
                dtPrices.Rows(position).Item("Type") = dsSalesPricing.Tables(4).Rows(cmbPriceType.SelectedIndex).Item("PriceType") 'refresh type name
                dtPrices.Rows(position).Item("UnitPrice") = txtUnitPrice.Text
                dtPrices.Rows(position).Item("LastUpdated") = Now()
                dtPrices.Rows(position).Item("LeadTime") = txtLeadTime.Text
                dtPrices.Rows(position).Item("QtyBreak") = txtQtyBreak.Text
                ' Commits the local edits so the table tracks no changes. The grid already shows
                ' the new values through its binding.
                dtPrices.AcceptChanges()
            Catch ex As Exception
                Dim strError As String = Me.Text + " , Error  - unable to update new item price data "
                ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            End Try
        End If
        Me.DialogResult = DialogResult.None
    End Sub ' cmdUpdate_Click
#End Region ' Update 

#Region " OK "
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub ' cmdOK_Click
#End Region ' OK

#Region " DELETE "
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Try
            ' An empty table leaves Position at -1, and the delete stops here. Any exception in
            ' the steps below, including one from bmbPrices, is logged by the Catch.
            If bmbPrices.Position < 0 Then Exit Sub ' datasource empty
            Dim position As Integer = bmbPrices.Position
            ' The button result is held as its number, OK being 1 and Cancel 2, and compared with
            ' DialogResult.OK by VB conversion.
            Dim response As String = CInt(MessageBox.Show("Delete price?", "", MessageBoxButtons.OKCancel, MessageBoxIcon.Question))
            If response = DialogResult.OK Then
                Cursor.Current = Cursors.WaitCursor
                Dim prx As rem_gen.IInventoryForm
                prx = Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI)
                prx.deletePrices(CType(dtPrices.Rows(position).Item("PriceBreakID"), Integer), My.Settings.UserID, m_UserS)
                ' Delete followed by AcceptChanges removes the row from the table. Later rows move
                ' up one index, and the binding manager picks a new current row, which
                ' setTextPosition then shows.
                dtPrices.Rows(position).Delete()
                dtPrices.AcceptChanges()
                Call setTextPosition()
            End If
        Catch ex As Exception
            Dim strError As String = Me.Text + " , Error  - unable to delete new item price data "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub ' cmdDelete_Click
#End Region ' Delete

#Region " Item selection"
    Private Sub lblAddNewItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddNewItem.Click
        Dim itemSelect As New frmSelectItemIndexOEDialog
        itemSelect.UserID = m_UserID
        itemSelect.UserS = m_UserS
        ' The picker gets a copy of the attribute cache, so it cannot change this form's DataSet.
        itemSelect.dsAttributesCache = dsSalesPricing.Copy
        itemSelect.ShowDialog()
        If itemSelect.DialogResult = Windows.Forms.DialogResult.OK Then
            ' Even with an OK result, the picker's cancel flag ends the selection. The picker is
            ' disposed on both paths.
            If itemSelect.cancel = True Then
                itemSelect.Dispose()
                Exit Sub
            End If
            ' The item number and caption change here, and the grid reloads the prices for the
            ' new item.
            Me.ItemNumber = itemSelect.ItemNo
            Me.Text = "Item selling prices for " + itemSelect.ItemNo + "  " + itemSelect.ItemDesc
            ' Reloading replaces dtPrices and bmbPrices for the new item. The old item's rows are
            ' not kept.
            Call loadPrices()
        End If
        itemSelect.Dispose()
    End Sub ' lblAddNewItem_Click
#End Region


#Region " Print to Excel / Clipboard "
    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        Dim ptrCopyToClipboard As New pmsPrintFunctions.CopyToClipBoard
        ' Passing True asks Windows to keep the copied table data on the clipboard after the
        ' application exits.
        Clipboard.SetDataObject(ptrCopyToClipboard.CopyToClipBoard(dtPrices), True)
    End Sub
    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        Dim ptrExcel As New pmsPrintFunctions.ExcelPrintData
        ' Sends the current price table, including the hidden ID columns held in dtPrices, to the
        ' Excel export helper.
        ptrExcel.CopyToExcel(dtPrices, "")
    End Sub
#End Region


#Region " Close "
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Close the dialog.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub ' btnCancel_Click 
#End Region ' Close
End Class
