' Acts on one work order line: Load reads the public fields (job, item, quantity, status,
' Build/Buy rule, attribute cache), so they must be set before the form is shown. Each action
' button deletes the line, completes it, changes its status, acknowledged date or Build/Buy rule,
' or reserves stock through a remoting proxy to locationURI. On success it sets a matching
' selection flag or Return field and DialogResult OK; a failed check or server error sets
' DialogResult back to None so the modal form stays open. Completion can also open the cost dialog
' and the stock credit window, and the entered hhmm time is kept in the current user's registry
' between uses.
Imports System.Math
Imports System.Windows.Forms
Imports SharedFunctions


Public Class frmproCompletedDLG
    ''' <summary>
    ''' Table index 8 must exist before Load, because loaditemtypesclass binds the discrepancy combo
    ''' to it and inserts a placeholder row into this same DataSet.
    ''' </summary>
    Public dsAttributesCache As New DataSet
    ''' <summary>
    ''' Passed on to the child dialogs; the server calls send My.Settings.UserID instead.
    ''' </summary>
    Private m_UserID As Integer
    Private m_UserS As String
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & _
        My.Settings.ConnectPort.ToString & "/SrvMgr"

    ''' <summary>
    ''' A value of 0 marks the job as an assembly, which changes the prompts on delete and
    ''' completion.
    ''' </summary>
    Public LevelsID As Integer
    ''' <summary>
    ''' Kept as text and parsed in Load; if it does not parse, the date picker keeps its default and
    ''' the time falls back to the registry value.
    ''' </summary>
    Public AckDate As String
    Public DateReq As Date
    Public BuildBuyRule As String
    Public OrderQty As Integer
    Public JobNo As String
    Public NonStock As Boolean
    Public ItemOrderSourceID As Integer
    Public ItemNumber As String
    Public Status As String
    ''' <summary>
    ''' Set only when the acknowledged date update succeeds, together with selectionAckdateUpdated.
    ''' </summary>
    Public ReturnAckDate As Date
    Public ReturnStatus As String
    Public ReturnBuildBuy As String
    ''' <summary>
    ''' Set by every cancel-style button with DialogResult OK. LoadStoreLocations also sets it when
    ''' the item has no locations, which then blocks btnAllocate_Click.
    ''' </summary>
    Public selectionCancel As Boolean = False
    Public selectionDeleteOrder As Boolean = False
    Public selectionAckdateUpdated As Boolean = False
    Public selectionStatusUpdated As Boolean = False
    Public selectionBuildBuy As Boolean = False
    Public selectionCompletion As Boolean = False
    Public selectionStatusID As Boolean
    Public selectionStockAlloc As Boolean = False
    ''' <summary>
    ''' When True, completing a Build order first runs updateCosts, and completion stops if the cost
    ''' dialog is cancelled.
    ''' </summary>
    Public ReSetCostsOnOrderComp As Boolean = False
    ''' <summary>
    ''' Sum of Qty over the free-stock location rows, worked out by LoadStoreLocations. It stays 0
    ''' until the allocation tab has loaded, so allocation is refused before then.
    ''' </summary>
    Dim freeStock As Integer
    ''' <summary>
    ''' Only checked for assemblies (LevelsID = 0): False adds a warning before completion.
    ''' </summary>
    Public ChildOrdersCompleted As Boolean = True
    ''' <summary>
    ''' Replaced, not merged, on each LoadStoreLocations call.
    ''' </summary>
    Private dtItemLocation As New DataTable
    Public AvailableQty As Integer
    ''' <summary>
    ''' Quantity already covered; allocation is limited to OrderQty - stockQty.
    ''' </summary>
    Public stockQty As Integer

    Public WriteOnly Property UserID() As Integer
        Set(ByVal value As Integer)
            m_UserID = value
        End Set
    End Property

    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property


    Private Sub frmproCompleted_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Centres the dialog on the primary screen; a 1920-wide screen and a 600-wide form give
        ' Left = 660.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        lblJobNo.Text = "JobNo: " & JobNo
        lblItem.Text = " Item: " & ItemNumber
        lblBuildBuy.Text = " BuildBuy: " & BuildBuyRule
        txtOrderQty.Text = OrderQty

        ' Cleared first so that a rule other than Build or Buy leaves the combo empty.
        cmbBuildBuy.SelectedIndex = -1

        Try
            ' Binds the discrepancy combo before the status and Build/Buy selections are made, all
            ' inside one Try, so a failure here also skips the time setup below.
            loaditemtypesclass()

            cmbStatusID.SelectedIndex = -1
            cmbStatusID.SelectedItem = Status

            ' Index 0 stands for Build and 1 for Buy; cmdUpdateBuildBuy_Click relies on the same
            ' mapping when it sends the index to the server.
            If BuildBuyRule = "Build" Then
                cmbBuildBuy.SelectedIndex = 0
            ElseIf BuildBuyRule = "Buy" Then
                cmbBuildBuy.SelectedIndex = 1
            End If
            Try
                ' An AckDate that does not parse throws here and is ignored, which leaves the time
                ' box empty so the registry default below is used.
                DateTimeNewAckDate.Value = DateTime.Parse(AckDate)
                txtNewAckTimeRequired.Text = timeCorrector.hhmmComponent(DateTimeNewAckDate.Value.Hour, DateTimeNewAckDate.Value.Minute)
            Catch
            End Try

            ' When no time came from AckDate, the last time saved by frmproCompleted_Closed is
            ' used, with a fixed 1700 if the key or value is absent.
            If txtNewAckTimeRequired.Text = "" Then
                Try
                    txtNewAckTimeRequired.Text = "1700"
                    Dim regkey As Microsoft.Win32.RegistryKey
                    regkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\PRO25", False)
                    If Not regkey Is Nothing Then txtNewAckTimeRequired.Text = regkey.GetValue("TimeReq", "1700")
                    regkey.Close()
                Catch ex As Exception
                    txtNewAckTimeRequired.Text = "1700"
                End Try
            End If
        Catch
        End Try

        tooltips()
    End Sub
    Private Sub tooltips()

        ' A new ToolTip is created on each Load, so the hints exist only for this dialog instance.
        Dim toolTip1 As New ToolTip()

        ' Set up the ToolTip text for the object.
        toolTip1.ShowAlways = True

        'Assign the ToolTip to the control. 
        toolTip1.AutoPopDelay = 5000
        toolTip1.InitialDelay = 500
        toolTip1.SetToolTip(Label8, "Discrepancy code must be assigned to order shortfall")
        toolTip1.SetToolTip(Label1, "Quantity reductions must have a discrepancy assigned")


        ' The reset button always names the opposite rule to the order's current one.
        If BuildBuyRule = "Build" Then
            btnUpdateBuildBuy.Text = " Reset order as: Buy"
        ElseIf BuildBuyRule = "Buy" Then
            btnUpdateBuildBuy.Text = " Reset order as: Build, and cancel with supplier if printed"
        End If
    End Sub
    Private Sub txtOrderQty_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrderQty.TextChanged
        ' Clears the earlier error first so the box is flagged only while the current text is
        ' invalid.
        ErrorProvider1.SetError(txtOrderQty, "")

        ' A text of "0" skips the whole-number check, so a zero quantity is accepted here. Whether
        ' a reduction needs a discrepancy code is settled when the order is completed.
        If txtOrderQty.Text <> "0" Then
            If WholeNumber.valid(txtOrderQty.Text) = False Then
                ErrorProvider1.SetError(txtOrderQty, "Order qty must be a whole number")
                DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            End If
        End If

        ' The text is compared with the integer original quantity, so a typed 12 against an order
        ' of 10 is flagged.
        If txtOrderQty.Text > OrderQty Then
            ErrorProvider1.SetError(txtOrderQty, "Order qty greater than original")
            DialogResult = Windows.Forms.DialogResult.None
        End If

    End Sub
    Private Sub loaditemtypesclass()

        Try
            ' Adds a placeholder row with TypeID 0 at index 0, so SelectedIndex 0 always means no
            ' discrepancy and its SelectedValue 0 later turns into ForceReject 0.
            Dim dtr As DataRow = dsAttributesCache.Tables(8).NewRow
            dtr.Item("Both") = "No reject code needed"
            dtr.Item("TypeID") = 0
            dsAttributesCache.Tables(8).Rows.InsertAt(dtr, 0)
            ' Commits the inserted row so the cached table shows no pending change.
            dsAttributesCache.AcceptChanges()

            cmbReject.DisplayMember = "Both"
            cmbReject.ValueMember = "TypeID"
            cmbReject.DataSource = dsAttributesCache.Tables(8)
            ' Starts with nothing selected, which cmdCompleteOrder_Click tests as SelectedIndex <
            ' 0.
            cmbReject.SelectedIndex = -1
        Catch ex As Exception

            Dim errorMsg As String = Me.Text & " , Error - unable to load inventory attributes"
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        Finally

        End Try

    End Sub
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteOrder.Click
        Dim msg As String = ""
        ' The confirmation text depends on the rule and status; Buy orders beyond New get a
        ' reminder to cancel with the supplier.
        If BuildBuyRule = "Build" Then

            msg = MessageBox.Show("Delete JobNo?", Me.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

            ' A Build order already in process needs a second confirmation, and cancelling it
            ' keeps the dialog open.
            If Status = "Process Started" Then
                Dim msg2 As String = MessageBox.Show("Work Centre Processing may have started", Me.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
                If msg2 = DialogResult.Cancel Then
                    DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            End If


        ElseIf BuildBuyRule = "Buy" And Status <> "New" Then
            msg = MessageBox.Show("Delete purchase JobNo? Purchase Orders should be cancelled with the supplier as well", Me.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        Else
            msg = MessageBox.Show("Delete JobNo?", Me.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        End If


        ' Any answer other than OK to the first prompt ends here without a server call.
        If msg <> DialogResult.OK Then
            Exit Sub
        End If

        ' For an assembly, Cancel on the warning sets DialogResult OK without deleting and without
        ' setting selectionDeleteOrder, so the dialog closes with no deletion recorded.
        If LevelsID = 0 Then
            Dim msg1 As String = MessageBox.Show("This Job is an assembly. Child orders must be deleted separately ", Me.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
            If msg1 = DialogResult.Cancel Then
                DialogResult = Windows.Forms.DialogResult.OK
                Exit Sub
            End If
        End If

        Try
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim srvInv As rem_gen.IplanningUpdates = _
                DirectCast(Activator.GetObject(GetType(rem_gen.IplanningUpdates), locationURI), rem_gen.IplanningUpdates)
            ' Deletion runs on the server by JobNo alone; only after it returns without error is
            ' selectionDeleteOrder set.
            srvInv.deleteWorkOrderLine(JobNo, My.Settings.UserID, m_UserS)

            selectionDeleteOrder = True
            DialogResult = Windows.Forms.DialogResult.OK

        Catch ex As Exception
            Dim errorMsg As String = Me.Text & " , Error  - unable to delete order line. "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
            DialogResult = Windows.Forms.DialogResult.None
        Finally
        End Try

    End Sub
    Private Sub cmdCompleteOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCloseOrder.Click

        Cursor.Current = Cursors.WaitCursor
        ErrorProvider1.SetError(txtOrderQty, "")
        ' Set to OK at the start; every failed check below resets it to None and exits, which
        ' keeps the modal form open, while reaching the end leaves it OK and closes the form.
        DialogResult = Windows.Forms.DialogResult.OK

        If txtOrderQty.Text <> "0" Then
            If WholeNumber.valid(txtOrderQty.Text) = False Then
                ErrorProvider1.SetError(txtOrderQty, "Enter a whole number. e.g.(1,2,3..)")
                DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            End If
        End If


        ' The checks run in this order: whole number, process started, open child orders,
        ' previously closed order, discrepancy selection, Buy-order warnings, over-quantity
        ' permission, then cost reset.
        If Status = "Process Started" Then
            Dim msg2 As String = MessageBox.Show("Work Centre Processing may not be complete", "", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
            If msg2 = MsgBoxResult.Cancel Then
                DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            End If
        End If

        If ChildOrdersCompleted = False And LevelsID = 0 Then
            Dim msg1 As String = MessageBox.Show("Some child orders are still open", Me.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
            If msg1 = DialogResult.Cancel Then
                DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            End If
        End If

        ErrorProvider1.SetError(txtOrderQty, "")
        ' An OrderQty of 0 means the line was already closed, so it cannot be completed again.
        If OrderQty = 0 Then
            ErrorProvider1.SetError(txtOrderQty, "Order Qty is Zero - Order previously closed ")
            DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        ErrorProvider1.SetError(cmbReject, "")
        ' Any shortfall needs a discrepancy choice; for example, ordered 10 and entered 7 with
        ' nothing selected is refused.
        If OrderQty - CInt(txtOrderQty.Text) > 0 And cmbReject.SelectedIndex < 0 Then
            ErrorProvider1.SetError(cmbReject, "Discrepancy type must be selected")
            DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        ' Completing zero needs a real discrepancy code, so the placeholder at index 0 is refused
        ' here.
        If CInt(txtOrderQty.Text) = 0 And cmbReject.SelectedIndex = 0 Then
            ErrorProvider1.SetError(cmbReject, "Discrepancy code must be selected")
            ErrorProvider1.SetError(txtOrderQty, "Specify discrepancy code when order qty is Zero")
            DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        ' Stays 0 when there is no shortfall. Otherwise it takes the selected TypeID, which is 0
        ' if the placeholder was chosen.
        Dim ForceReject As Integer = 0
        If OrderQty - CInt(txtOrderQty.Text) > 0 Then
            ForceReject = CInt(cmbReject.SelectedValue)
        End If

        Dim SKU As String = ""
        Dim TransactionTypeID As Integer = 0

        If BuildBuyRule = "Buy" Then
            Dim msg4 As String = MessageBox.Show("Purchased items should be closed in Receiving. Proceed anyway?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If msg4 = DialogResult.No Then
                DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            End If
            If Status = "New" Then
                Dim msg5 As String = ""
                msg5 = MessageBox.Show("Order line not printed (Recommend print order before closing). Proceed anyway?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If msg5 = DialogResult.No Then
                    DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            End If
        End If

        ' Crediting more than ordered needs confirmation and a UserType other than 0.
        If CInt(txtOrderQty.Text) > OrderQty Then

            Dim msg As String = MessageBox.Show("Qty greater then order qty. Credit to Stock Anyway?", Me.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
            If msg = DialogResult.OK Then
                If My.Settings.UserType = 0 Then
                    MsgBox("You do not have permission for this", MsgBoxStyle.OkOnly, Me.Text)
                    DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            Else
                DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            End If

        End If
        
        ' Cost reset applies only to Build orders; a cancelled cost dialog stops completion before
        ' anything is sent to the server.
        If ReSetCostsOnOrderComp = True Then
            If BuildBuyRule = "Build" Then
                If updateCosts() = False Then
                    DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            End If

        End If

        If DialogResult = Windows.Forms.DialogResult.OK Then
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim dtLoc As New DataTable
            ' Stocked items need at least one store location before they can be credited;
            ' non-stock items skip this step and the credit window, leaving SKU empty and
            ' TransactionTypeID 0.
            If Me.NonStock = False Then
                Try
                    Dim srvInv2 As rem_gen.IInventoryForm = _
                    DirectCast(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)

                    dtLoc = srvInv2.loadLocations(My.Settings.UserID, m_UserS, ItemNumber, 1, 0, 0, 0).Copy

                    If dtLoc.Rows.Count = 0 Then
                        MsgBox("No store locations have been defined for this item.", MsgBoxStyle.OkOnly, Me.Text)
                        DialogResult = Windows.Forms.DialogResult.None
                        Exit Sub
                    End If
                Catch ex As Exception
                    Dim errorMsg As String = Me.Text & " , Error  - unable to verify store locations for this item."
                    ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
                    DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                Finally
                End Try

                ' Only a positive quantity opens the credit window, which supplies the store
                ' location and transaction type sent in the final update.
                If CInt(txtOrderQty.Text) > 0 Then
                    Using frm As New frmStockCreditWindow
                    frm.dtLoc = dtLoc.Copy
                    frm.ItemNumber = ItemNumber
                    frm.dsAttributesCache = dsAttributesCache.Copy
                    frm.JobNo = JobNo
                    frm.UserID = m_UserID
                    frm.UserS = m_UserS

                    frm.Qty = CInt(txtOrderQty.Text)
                    frm.ShowDialog()
                    frm.cmdAssignStock.Focus()

                    ' Closing the credit window any way other than OK, or with its cancel flag
                    ' set, stops completion and keeps this dialog open.
                    If frm.DialogResult = Windows.Forms.DialogResult.OK Then
                        If frm.cancel = True Then
                            DialogResult = Windows.Forms.DialogResult.None
                            Exit Sub
                        Else
                            SKU = frm.StoreLocation
                            TransactionTypeID = frm.TransactionTypeID
                        End If
                    Else
                        DialogResult = Windows.Forms.DialogResult.None
                        Exit Sub
                    End If
                    End Using
                End If
            End If

            Try


                Dim srvInv As rem_gen.IplanningUpdates = _
                DirectCast(Activator.GetObject(GetType(rem_gen.IplanningUpdates), locationURI), rem_gen.IplanningUpdates)

                ' The shortfall is sent only with a real discrepancy code. Ordered 10, completed 7
                ' and code 3 send Shortfall 3 and ForceReject 3, while the placeholder (TypeID 0)
                ' sends 0 and 0.
                Dim Shortfall As Integer = OrderQty - CInt(txtOrderQty.Text)
                If ForceReject <= 0 Then
                    Shortfall = 0
                End If

                srvInv.operationsWIPcompletefinalupdate(JobNo, ItemNumber, CInt(txtOrderQty.Text), SKU, TransactionTypeID, Shortfall, ForceReject, My.Settings.UserID, m_UserS)


                selectionCompletion = True
                ' OrderQty then holds the completed quantity, so the opener can read the final
                ' figure from it.
                OrderQty = CInt(txtOrderQty.Text)

            Catch ex As Exception
                Dim errorMsg As String = Me.Text & " , Error  - unable to update order line as completed  "
                ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
                DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            Finally
            End Try

        End If

        DialogResult = Windows.Forms.DialogResult.OK

    End Sub
    Private Sub cmdUpdateStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateStatus.Click

        ' A Buy order still at New cannot have its status changed here.
        If BuildBuyRule = "Buy" And Status = "New" Then
            MessageBox.Show("'New' purchased backorders should be printed separately", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If cmbStatusID.SelectedIndex < 0 Then Exit Sub

        Try
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim srvInv As rem_gen.IplanningUpdates = _
                DirectCast(Activator.GetObject(GetType(rem_gen.IplanningUpdates), locationURI), rem_gen.IplanningUpdates)
            ' The selected combo index is turned into a status ID by getStatusID; the item text
            ' becomes ReturnStatus only after the server call succeeds.
            srvInv.WorkOrderStatusIDupdate(JobNo, getStatusID.returnStatusID(cmbStatusID.SelectedIndex), My.Settings.UserID, m_UserS)

            selectionStatusUpdated = True
            ReturnStatus = cmbStatusID.SelectedItem
            DialogResult = Windows.Forms.DialogResult.OK

        Catch ex As Exception
            DialogResult = Windows.Forms.DialogResult.None
            Dim errorMsg As String = Me.Text & " , Error  - unable to update status ID. "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        Finally
        End Try


    End Sub
    Private Sub cmdUpdateAckDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateAckDate.Click

        updateDateAck(JobNo)

    End Sub
    Private Function updateDateAck(ByVal JobNo As String) As Date

        Try
            ' Uses the same pattern as completion: OK first, None if the time is not valid, and
            ' the server is called only while it is still OK.
            DialogResult = Windows.Forms.DialogResult.OK

            ErrorProvider1.SetError(txtNewAckTimeRequired, "")

            If Not verifyTime.is24HrFormat(txtNewAckTimeRequired.Text) Then
                ErrorProvider1.SetError(txtNewAckTimeRequired, "Time value must be in a hhmm format.")
                DialogResult = Windows.Forms.DialogResult.None
            End If

            If DialogResult = Windows.Forms.DialogResult.OK Then

                Windows.Forms.Cursor.Current = Cursors.WaitCursor

                Dim srvInv As rem_gen.IplanningUpdates = _
                    DirectCast(Activator.GetObject(GetType(rem_gen.IplanningUpdates), locationURI), rem_gen.IplanningUpdates)

                Dim ackDateUpdate As New rem_gen.plantWRCdata

                ackDateUpdate.JobNo = JobNo
                ' The picker's date and the hhmm text are combined by cmbDate.InPutValues; the
                ' same combined value is sent to the server and stored in ReturnAckDate.
                ackDateUpdate.Date1 = cmbDate.InPutValues(DateTimeNewAckDate.Value, txtNewAckTimeRequired.Text)
                srvInv.WorkOrderAckDateupdate(ackDateUpdate, My.Settings.UserID, m_UserS)

                ReturnAckDate = cmbDate.InPutValues(DateTimeNewAckDate.Value, txtNewAckTimeRequired.Text)

                selectionAckdateUpdated = True
                DialogResult = Windows.Forms.DialogResult.OK

            End If
        Catch ex As Exception
            DialogResult = Windows.Forms.DialogResult.None
            Dim errorMsg As String = Me.Text & " , Error  - unable to update new acknowledged date"
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        Finally
        End Try

    End Function
    Private Sub TabControl1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.Click

        ' Opening the allocation tab prefills the full order quantity and reloads the locations
        ' each time the tab control is clicked on that page.
        If TabControl1.SelectedTab.Name = "TabPageStockAlloc" Then
            txtAllocateQty.Text = CStr(OrderQty)
            LoadStoreLocations()
        End If

    End Sub
    Public Function LoadStoreLocations() As Boolean
        Try
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim secLevel As Integer = 1

            ' The total, table and combo are reset first so that a reload does not add to the
            ' earlier values.
            freeStock = 0
            dtItemLocation.Clear()
            ComboBox1.Items.Clear()

            Dim srvInv2 As rem_gen.IInventoryForm = _
            DirectCast(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)

            dtItemLocation = srvInv2.loadLocations(My.Settings.UserID, m_UserS, ItemNumber, secLevel, 0, 0, 0).Copy

            Dim I As Integer

            Dim dt As New DataTable
            dt = dtItemLocation.Clone

            ' With no locations at all, selectionCancel is set so btnAllocate_Click refuses to
            ' allocate.
            If dtItemLocation.Rows.Count = 0 Then
                ComboBox1.Items.Clear()
                MessageBox.Show("No locations have been defined for this item.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                selectionCancel = True
                Return False
            End If
            ' Only rows with LocationTypeID 1 count: rows of type 1 holding 5 and 3 plus one of
            ' type 2 holding 4 give Free Stock 8 and two combo entries.
            For Each dtr As DataRow In dtItemLocation.Rows
                If dtr.Item("LocationTypeID") = 1 Then
                    freeStock = freeStock + dtr.Item("Qty")
                    dt.ImportRow(dtr)
                End If
            Next

            ToolStripLabel4.Text = "Free Stock: " & freeStock.ToString

            For I = 0 To dt.Rows.Count - 1
                ComboBox1.Items.Add(dt.Rows(I).Item("FullLocation"))
            Next

            If ComboBox1.Items.Count > 0 Then
                ComboBox1.SelectedIndex = 0
            End If
            Return True
        Catch ex As Exception
            Dim errorMsg As String = Me.Text & " , Error  - unable to load stock records for this item."
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
            Return False
        Finally
        End Try

    End Function
    Private Sub btnAllocate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAllocate.Click
        ' The quantity checks below exit silently; only the reserve confirmation, stock-order and
        ' free-stock checks show a message.
        If selectionCancel = True Then Exit Sub


        If OrderQty <= stockQty Then Exit Sub

        If WholeNumber.valid(txtAllocateQty.Text) = False Then Exit Sub

        ' For example, OrderQty 10 and stockQty 4 allow at most 6 to be reserved.
        If CInt(txtAllocateQty.Text) > OrderQty - stockQty Then Exit Sub

        Dim msg As String = MessageBox.Show("Reserve this order qty?", Me.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If msg = DialogResult.OK Then

            ' An ItemOrderSourceID of 1 is refused, as the message states, even after the user
            ' confirms.
            If ItemOrderSourceID = 1 Then
                MessageBox.Show("Stock Orders cannot be Reserved", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If


            If freeStock = 0 Then
                MessageBox.Show("No free stock is available", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Try

                Dim srvInv As rem_gen.IplanningUpdates = _
                    DirectCast(Activator.GetObject(GetType(rem_gen.IplanningUpdates), locationURI), rem_gen.IplanningUpdates)
                ' JobNo is passed as both of the first two arguments to saFunction.
                srvInv.saFunction(Me.JobNo, Me.JobNo, Me.ItemNumber, CInt(txtAllocateQty.Text), _
                    My.Settings.UserID, m_UserS)

                selectionStockAlloc = True

                DialogResult = Windows.Forms.DialogResult.OK

            Catch ex As Exception
                DialogResult = Windows.Forms.DialogResult.None
                Dim errorMsg As String = Me.Text & " , Error  - unable to use stock"
                ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
            Finally
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Only warns on leaving the box; btnAllocate_Click checks the same limits again before sending
    ''' anything.
    ''' </summary>
    Private Sub txtAllocateQty_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAllocateQty.MouseLeave

        If Not WholeNumber.valid(txtAllocateQty.Text) Then
            MessageBox.Show("Qty must be whole number", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If CInt(txtAllocateQty.Text) > OrderQty - stockQty Then
            MessageBox.Show("Qty greater than order qty remaining", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' All the cancel buttons close with DialogResult OK and selectionCancel set, so the outcome is
    ''' told apart by the flags and not by DialogResult.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        selectionCancel = True
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel2.Click
        selectionCancel = True
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        selectionCancel = True
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        selectionCancel = True
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdUpdateBuildBuy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateBuildBuy.Click

        ' The rule picked must differ from the order's own; the same rule would only reset the job.
        If CStr(cmbBuildBuy.SelectedItem) = BuildBuyRule Then Exit Sub

        Dim msg As String = MessageBox.Show("Change order Build - Buy designation?", Me.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If msg = DialogResult.OK Then

            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Try
                Dim srvInv As rem_gen.IplanningUpdates = _
                    DirectCast(Activator.GetObject(GetType(rem_gen.IplanningUpdates), locationURI), rem_gen.IplanningUpdates)
                ' The combo index is sent as the new rule, 0 for Build and 1 for Buy, and
                ' ReturnBuildBuy is set to the matching name after the call succeeds.
                srvInv.JobNoUpdateBuildBuy(JobNo, cmbBuildBuy.SelectedIndex, _
                                        My.Settings.UserID, m_UserS)

                If cmbBuildBuy.SelectedIndex = 0 Then
                    ReturnBuildBuy = "Build"
                ElseIf cmbBuildBuy.SelectedIndex = 1 Then
                    ReturnBuildBuy = "Buy"
                End If
                selectionBuildBuy = True


                DialogResult = Windows.Forms.DialogResult.OK

            Catch ex As Exception
                DialogResult = Windows.Forms.DialogResult.None
                Dim errorMsg As String = Me.Text & " , Error  - unable to update job Build Buy rule"
                ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
            Finally
            End Try
        End If

    End Sub
    Private Sub cmdCancelBuildBuy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelBuildBuy.Click
        selectionCancel = True
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub cmdBuild_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuild.Click
        ' The result is not used here; only completion acts on a cancelled cost dialog.
        updateCosts()
    End Sub
    ''' <summary>
    ''' Returns False only when the cost dialog closes with OK and its cancel flag set; every other
    ''' close counts as success.
    ''' </summary>
    Private Function updateCosts() As Boolean

        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Using frm2 As New frmInvProCostsDLG
        frm2.UserID = m_UserID
        frm2.UserS = m_UserS
        frm2.lblFixedCostValue.Text = "Value "
        frm2.m_ItemNumber = ItemNumber
        ' Adding a new item is hidden, so the cost dialog works only on this order's item.
        frm2.btnAddNewItem.Visible = False
        frm2.ToolStripSeparator3.Visible = False
        frm2.m_ItemDescription = ""

        frm2.ShowDialog()
        If frm2.DialogResult = Windows.Forms.DialogResult.OK Then
            If frm2.cancel = True Then
                Return False

            End If
        End If
        End Using
        Return True

    End Function
    Private Sub frmproCompleted_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

        Try
            Dim regkey As Microsoft.Win32.RegistryKey
            ' Saves the time text for the next Load. If the key cannot be opened, the Software,
            ' vendor and PRO25 subkeys are created in turn and the value is written there.
            regkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\PRO25", True)
            If Not regkey Is Nothing Then
                regkey.SetValue("TimeReq", txtNewAckTimeRequired.Text)
                regkey.Close()
            Else

                Dim regkey2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim regkey1 As Microsoft.Win32.RegistryKey = regkey2.CreateSubKey("Beltevex")
                Dim regkey0 As Microsoft.Win32.RegistryKey = regkey1.CreateSubKey("PRO25")

                ' Any registry error is ignored, so closing the dialog never fails because the
                ' time could not be saved.
                regkey0.SetValue("TimeReq", txtNewAckTimeRequired.Text)
                regkey0.Close()
                regkey1.Close()
                regkey2.Close()
            End If
        Catch ex As Exception

        End Try

    End Sub
    Private Sub btnOKCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOKCancel.Click

        selectionCancel = True
        DialogResult = Windows.Forms.DialogResult.OK

    End Sub
    Private Sub GroupBox5_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox5.Enter

    End Sub


End Class
