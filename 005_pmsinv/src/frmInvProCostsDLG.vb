' Shows the build cost lines of one inventory item and lets the user add, edit and delete them
' through remote calls, then returns their summed total. On load it fills an attribute cache,
' binds the cost-type combo to one of its tables, fetches the item's cost rows into a DataTable
' shown in the grid, and copies the current row into the edit boxes. Every change goes to the
' server first. An insert then reloads the table, while an update or delete patches the local
' rows, and each one ends by recomputing the total in the grid caption. The grid and the edit
' boxes share one binding manager, so loadDetails must run before any navigation or edit.
Imports pmsPrintFunctions
Imports Siberix.PDF
Imports System.Web
Imports System.Xml
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports rem_gen
Imports SharedFunctions

Public Class frmInvProCostsDLG
    Public m_ItemNumber As String
    Public m_ItemDescription As String
    ''' <summary>
    ''' Currency manager over dtCosts. Its Position is used directly as an index into dtCosts.Rows
    ''' by update and delete, so it is re-fetched each time loadDetails replaces dtCosts.
    ''' </summary>
    Private bmbFixedCost As BindingManagerBase
    Private dtCosts As New DataTable
    Public returnValue As Decimal
    ''' <summary>
    ''' Public so a caller can pass in an already filled cache. When it has any tables,
    ''' loadAttributes skips both the file read and the server call.
    ''' </summary>
    Public dsAttributesCache As New DataSet
    Private m_UserID As Integer
    Private m_UserS As String

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & _
               My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Set True only by cmdCancel_Click, which still reports OK. A caller must test this flag to
    ''' tell a cancel from a close.
    ''' </summary>
    Public cancel As Boolean = False


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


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

    Private Sub frmInvProCostsDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'centre form
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        Me.Text = "Update Build cost details: " & m_ItemNumber & "  " & m_ItemDescription
        ' None keeps the modal form open until a handler sets OK.
        Me.DialogResult = System.Windows.Forms.DialogResult.None

        ' Order matters: the combo needs the attribute tables, and setTextPosition reads the rows
        ' that loadDetails fetches.
        loadAttributes()
        loadCodes()
        loadDetails()
        setTextPosition()


    End Sub

    Private Sub loadAttributes()
        If dsAttributesCache.Tables.Count = 0 Then

            Cursor.Current = Cursors.WaitCursor
            Try
                ' The XML file beside the executable is tried first. Any read failure is logged
                ' and falls back to the server copy.
                dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml")

            Catch ex As Exception
                Dim strError As String = Me.Text & " , Error  - unable to read attributes file  "
                ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
                'export data from database
                loadAttributesDB()
            End Try
        End If


    End Sub
    Private Sub loadAttributesDB()

        Try
            Dim ad As Iadministration

            ad = CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)

            ' Copy gives the form its own DataSet, detached from the one the proxy returned.
            dsAttributesCache = ad.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy

        Catch ex As Exception
            Dim strError As String = Me.Text & " , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try
    End Sub
    Private Sub loadCodes()
        Me.cmbCostType.ValueMember = "TypeID"
        Me.cmbCostType.DisplayMember = "Both"

        ' Uses the eighth table. With fewer tables the combo stays unbound, SelectedIndex stays
        ' -1, and every Save or Update is refused.
        If dsAttributesCache.Tables.Count > 7 Then Me.cmbCostType.DataSource = dsAttributesCache.Tables(7)
    End Sub
    Private Sub loadDetails()

        Try
            Dim icf As IInventoryForm
            icf = _
                 CType( _
                 Activator.GetObject( _
                 GetType(IInventoryForm), _
                 locationURI), _
                 IInventoryForm)

            ' Fetches this item's cost rows. The remaining arguments are passed exactly as shown.
            Me.dtCosts = icf.loadCosts(m_ItemNumber, "yes", 0, "", My.Settings.UserID, m_UserS).Copy

            ' Hidden mapping keeps the id columns out of the grid while leaving them in the table
            ' for the update and delete calls.
            dtCosts.Columns("CostID").ColumnMapping = System.Data.MappingType.Hidden
            dtCosts.Columns("TypeID").ColumnMapping = System.Data.MappingType.Hidden


            Me.dgOtherFixedCosts.DataSource = dtCosts
            Me.bmbFixedCost = Me.BindingContext.Item(dtCosts)

            captionText()
        Catch ex As Exception
            Dim strError As String = Me.Text & " , Error  - unable to load details"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            ' On failure the manager is still bound to the previous table, so the navigation
            ' handlers never work on a null manager.
            Me.bmbFixedCost = Me.BindingContext.Item(dtCosts)

        End Try


    End Sub
    Private Sub setTextPosition()
        'reset textboxes

        Try
            Dim row As Integer

            Me.txtFixedCostValue.Text = ""
            Me.txtUnits.Text = ""

            ' Returns -1 when there are no rows, so the label reads "Row 0 of 0" and the boxes
            ' stay empty. The index is applied straight to dtCosts.Rows, which assumes the grid
            ' order matches the table order.
            row = Me.dgOtherFixedCosts.CurrentRowIndex
            If row >= 0 Then
                Me.dgOtherFixedCosts.Select(row)
            End If


            Me.lblRow.Text = "Row " + (row + 1).ToString + " of " + Me.dtCosts.Rows.Count.ToString


            If row < 0 Then Exit Sub

            ' A DBNull here fails the implicit conversion to text and ends up in the catch below.
            Me.txtFixedCostValue.Text = Me.dtCosts.Rows(row)("UnitValue")

            Me.txtUnits.Text = Me.dtCosts.Rows(row)("Units")

            ' Selects the combo entry whose TypeID matches the row. If no entry matches, the
            ' selection is left unchanged.
            Me.cmbCostType.SelectedValue = Me.dtCosts.Rows(row)("TypeID")

        Catch ex As Exception
            Dim strError As String = Me.Text & " , Error  - unable to read details"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try

    End Sub
    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevious.Click
        Dim row As Integer

        row = Me.dgOtherFixedCosts.CurrentRowIndex
        If row >= 0 Then
            Me.dgOtherFixedCosts.UnSelect(row)
        End If

        ' BindingManagerBase clamps Position to the range 0 to Count-1, so Previous on the first
        ' row stays put.
        Me.bmbFixedCost.Position -= 1
        Me.setTextPosition()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Dim row As Integer

        row = Me.dgOtherFixedCosts.CurrentRowIndex
        If row >= 0 Then
            Me.dgOtherFixedCosts.UnSelect(row)
        End If

        Me.bmbFixedCost.Position += 1
        Me.setTextPosition()
    End Sub

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        ' Resetting to None keeps the dialog open after a save.
        Me.DialogResult = System.Windows.Forms.DialogResult.None
        ' Clears the marks left by an earlier failed attempt before validating again.
        ErrorProvider1.SetError(txtUnits, "")
        ErrorProvider1.SetError(txtFixedCostValue, "")
        ErrorProvider1.SetError(cmbCostType, "")


        If Me.cmbCostType.SelectedIndex < 0 Then
            ErrorProvider1.SetError(cmbCostType, "Cost type must be selected")
            Exit Sub

        End If

        'VALIDATE number 
        If verifyDecimal.valid(Me.txtFixedCostValue.Text) = False Then
            ErrorProvider1.SetError(txtFixedCostValue, "Error  - Value must be in a ##.00 format.")
            Exit Sub

        End If

        ' An empty units box defaults to 1.00, so a one-off cost needs only its value.
        If Me.txtUnits.Text = "" Then Me.txtUnits.Text = "1.00"

        If verifyDecimal.valid(Me.txtUnits.Text) = False Then
            ErrorProvider1.SetError(txtUnits, "Value must be in a ##.00 format.")
            Exit Sub

        End If


        ' Is only empty when the dialog was opened without an item number. Choosing an item
        ' through btnAddNewItem fills it.
        If Me.m_ItemNumber = "" Then
            MessageBox.Show("Item number must be selected", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub

        End If


        Try
            Cursor.Current = Cursors.WaitCursor
            Dim icf As IInventoryForm
            icf = _
                CType( _
                Activator.GetObject( _
                GetType(IInventoryForm), _
                locationURI), _
                IInventoryForm)

            ' Value and units are sent as the raw text already checked by verifyDecimal.
            icf.insertCosts(Me.m_ItemNumber, Me.txtFixedCostValue.Text, Me.txtUnits.Text, CInt(Me.cmbCostType.SelectedValue), My.Settings.UserID, m_UserS)
            ' A full reload brings in the new row with its CostID, which later updates and deletes
            ' need.
            loadDetails()
            'move to last row
            bmbFixedCost.Position = dtCosts.Rows.Count - 1
            ' Moves to the new last row, then refreshes the boxes and the total.
            setTextPosition()
            captionText()

        Catch ex As Exception
            Dim strError As String = Me.Text & " , Error  - unable to insert data  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        ErrorProvider1.SetError(txtUnits, "")
        ErrorProvider1.SetError(txtFixedCostValue, "")
        ErrorProvider1.SetError(cmbCostType, "")


        If Me.cmbCostType.SelectedIndex < 0 Then
            ErrorProvider1.SetError(cmbCostType, "Cost type must be selected")
            Exit Sub

        End If

        'VALIDATE number 
        If verifyDecimal.valid(Me.txtFixedCostValue.Text) = False Then
            ErrorProvider1.SetError(txtFixedCostValue, "Error  - Value must be in a ##.00 format.")
            Exit Sub

        End If

        If verifyDecimal.valid(Me.txtUnits.Text) = False Then
            ErrorProvider1.SetError(txtUnits, "Value must be in a ##.00 format.")
            Exit Sub

        End If

        Try
            Cursor.Current = Cursors.WaitCursor
            'the current index must not be negative
            Dim curIndex As Integer
            ' The bound position is also the row index in dtCosts. It is -1 only when the table is
            ' empty.
            curIndex = bmbFixedCost.Position
            If curIndex < 0 Then Exit Sub

            Dim icf As IInventoryForm
            icf = _
                 CType( _
                 Activator.GetObject( _
                 GetType(IInventoryForm), _
                 locationURI), _
                 IInventoryForm)


            ' The server receives the value with whitespace stripped, while the local row below
            ' gets the unstripped text.
            icf.updateCosts(CInt(Me.dtCosts.Rows(curIndex)("CostID")), CInt(cmbCostType.SelectedValue), _
            StripWhiteSpace.stripped(Me.txtFixedCostValue.Text), Me.txtUnits.Text, My.Settings.UserID, m_UserS)

            ' The local row is patched instead of reloading, and AcceptChanges leaves it
            ' unmodified so the table matches the server.
            Me.dtCosts.Rows(curIndex)("UnitValue") = Me.txtFixedCostValue.Text
            Me.dtCosts.Rows(curIndex)("Units") = Me.txtUnits.Text
            Me.dtCosts.Rows(curIndex)("TypeID") = Me.cmbCostType.SelectedValue

            Me.dtCosts.AcceptChanges()
            ' Reasserts the position so the edited row stays current after the row changes.
            bmbFixedCost.Position = curIndex
            setTextPosition()
            captionText()

        Catch ex As Exception
            Dim strError As String = Me.Text & " , Error  - unable to update data  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim curIndex As Integer
        Dim strDialog As String

        curIndex = bmbFixedCost.Position
        If curIndex < 0 Then Exit Sub


        Try
            ' Nothing is deleted unless the user chooses OK.
            strDialog = MessageBox.Show("Delete cost?", "", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If strDialog = vbOK Then

                Cursor.Current = Cursors.WaitCursor
                Dim icf As IInventoryForm
                icf = _
                     CType( _
                     Activator.GetObject( _
                     GetType(IInventoryForm), _
                     locationURI), _
                     IInventoryForm)

                ' The server delete runs first. The local row is removed only if that call returns
                ' without an exception.
                icf.deleteCosts(CInt(Me.dtCosts.Rows(curIndex)("CostID")), My.Settings.UserID, m_UserS)

                ' Delete followed by AcceptChanges removes the row from the collection. Later rows
                ' shift down one index and the manager's position follows.
                Me.dtCosts.Rows(curIndex).Delete()
                Me.dtCosts.AcceptChanges()
                setTextPosition()
                captionText()

            End If

        Catch ex As Exception
            Dim strError As String = Me.Text & " , Error  - unable to delete data "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Setting OK closes the modal dialog, and returnValue carries the current total back to
        ' the caller.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        'calc cost
        Me.returnValue = captionText()

    End Sub
    ''' <summary>
    ''' Sums UnitValue times Units over every row. Rows (12.50, 2) and (3.00, 1.5) give 25.00 + 4.50
    ''' = 29.50, shown as "Total Costs: " plus the currency symbol and "29.50". An empty table gives
    ''' 0, which the "####.00" format shows as ".00".
    ''' </summary>
    Private Function captionText() As Decimal
        Dim totalCosts As Decimal
        Dim i As Integer
        'display the currency sign in caption

        For i = 0 To dtCosts.Rows.Count - 1
            'unit value * units
            totalCosts = dtCosts.Rows(i)("UnitValue") * dtCosts.Rows(i)("Units") + totalCosts

        Next i
        Me.dgOtherFixedCosts.CaptionText = "Total Costs: " + My.Settings.CurrencySymbol + " " + Format(totalCosts, "####.00")
        Return totalCosts


    End Function

    ''' <summary>
    ''' Clicking the grid moves its current row, so the edit boxes are reloaded from that row.
    ''' </summary>
    Private Sub dgOtherFixedCosts_click(ByVal sender As Object, ByVal ne As System.EventArgs) Handles dgOtherFixedCosts.Click
        setTextPosition()
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Empties only the edit boxes. The table and the server are left unchanged.
        Me.txtFixedCostValue.Clear()
        Me.txtUnits.Clear()
    End Sub

    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click

        Dim c As New CopyToClipBoard
        ' True keeps the copied data on the clipboard after the application exits.
        Clipboard.SetDataObject(c.CopyToClipBoard(dtCosts), True)
    End Sub

    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        Dim excel As New ExcelPrintData
        ' Sends the full cost table, hidden id columns included in the DataTable, to the Excel
        ' helper.
        excel.CopyToExcel(Me.dtCosts, "")
    End Sub

    ''' <summary>
    ''' Switches the dialog to another item. The current rows are cleared and the total drops to
    ''' zero, but nothing is fetched for the new item until a cost is saved, when loadDetails runs
    ''' with the new number.
    ''' </summary>
    Private Sub lblAddNewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewItem.Click
        Dim item As New frmSelectItemIndexOEDialog
        item.UserID = m_UserID
        item.UserS = m_UserS

        ' The child gets its own copy, so changes it makes never reach this form's cache.
        item.dsAttributesCache = Me.dsAttributesCache.Copy

        item.ShowDialog()
        If item.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If Not item.cancel Then
                Me.dtCosts.Clear()
                captionText()

                Me.m_ItemNumber = item.ItemNo
                Me.m_ItemDescription = item.ItemDesc
                Me.Text = "Build cost details: " & item.ItemNo & "  " & item.ItemDesc
            End If

        End If
        ' ShowDialog does not dispose the form, so it is disposed here once its values have been
        ' read.
        item.Dispose()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        cancel = True
        ' Closes with OK like the close button. Only the cancel flag tells the two apart.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Me.returnValue = captionText()

    End Sub

    Private Sub grpFixedCosts_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpFixedCosts.Enter

    End Sub

    Private Sub ToolStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip1.ItemClicked

    End Sub
End Class
