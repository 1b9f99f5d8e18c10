' Dialog that moves a quantity of one item between two of its stock locations through a remote
' inventory service reached over .NET Remoting. The caller sets ItemNumber, UserID and UserS,
' fills dsValueRangeCache (its table 5 holds the transaction types) and gives dtStocklog its
' columns before showing the form. On load it restores the saved reference, fetches the item's
' locations into dtItemLocation, which backs both list boxes row for row, and picks a default
' transaction type. Saving validates the inputs and calls insertTrTrn. For ordinary transfers it
' also adds debit and credit rows to dtStocklog for the caller to read. Closing writes the
' reference preference back to the registry.
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports rem_gen

Public Class frmInvSTW
    Inherits System.Windows.Forms.Form

    Dim m_ItemNumber As String
    ''' <summary>
    ''' Rows here line up one-to-one with the entries of both ListBoxFrom and ListBoxTo, so a list's
    ''' SelectedIndex is used directly as a row index throughout the form.
    ''' </summary>
    Dim dtItemLocation As New DataTable
    Public dtStocklog As New DataTable
    ''' <summary>
    ''' Passed unchanged to insertTrTrn. Nothing in this form assigns InvBufferFrom or InvBufferTo
    ''' after initialisation.
    ''' </summary>
    Dim InvBufferFrom As Integer = 1
    Dim InvBufferTo As Integer = 1
    Public dsValueRangeCache As New DataSet
    Dim m_UserS As String
    Dim m_UserID As Integer
    Dim per As New Permissions
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    Dim lf As Integer
    ''' <summary>
    ''' Set to True only by the cmdClose path, so the caller can tell a user cancel apart from a
    ''' save.
    ''' </summary>
    Public cancel As Boolean = False
    ''' <summary>
    ''' A value of 0 defaults the type to "Transfer" and logs debit and credit rows on save. A value
    ''' of 1 defaults it to "Consignment Transfer" and skips the log rows.
    ''' </summary>
    Public ConsignmentTrs As Integer

    Dim toolTip1 As New ToolTip()

    Public WriteOnly Property ItemNumber() As String
        Set(ByVal Value As String)
            m_ItemNumber = Value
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

    Private Sub frmInvSTW_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres on the primary screen. For example, a 1920-pixel-wide screen and an 800-pixel
        ' form give Left = 560.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        Me.Text = "Inventory Stock Adjustments for Item: " & m_ItemNumber

        Dim regKey As Microsoft.Win32.RegistryKey

        Try
            ' Both values live under HKCU\SOFTWARE\Beltevex\ISTW1. A missing key leaves the
            ' checkbox and reference at their designer defaults.
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ISTW1", True)
            If Not regKey Is Nothing Then
                ' A missing "pos" value defaults to 0, which leaves the box unchecked. close_Event
                ' stores the Boolean as the text "True" or "False", which CBool reads back.
                Dim savedPos As Object = regKey.GetValue("pos", 0)
                regKey.Close()
                chkSaveRef.Checked = CBool(savedPos)
            End If
        Catch ex As Exception
            chkSaveRef.Checked = False
        End Try


        Dim regKey1 As Microsoft.Win32.RegistryKey

        Try
            regKey1 = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ISTW1", True)
            If Not regKey1 Is Nothing Then
                ' Holds whatever close_Event last wrote. That is an empty string when the
                ' save-reference box was unchecked.
                Dim savedRef As String = CStr(regKey1.GetValue("str", ""))
                regKey1.Close()
                txtReference.Text = savedRef
            End If
        Catch ex As Exception
            txtReference.Text = ""
        End Try

        ' Locations must be loaded before any save, because cmdSave_Click indexes dtItemLocation
        ' by list position.
        LoadStoreLocations()
        lf = 1

        Me.loadTransactionTypes(ConsignmentTrs)

        tooltips()
    End Sub

    Private Sub tooltips()
        toolTip1.ShowAlways = True
        toolTip1.AutoPopDelay = 5000
        toolTip1.InitialDelay = 500

        toolTip1.SetToolTip(cmdClose, "OK / Cancel")
        toolTip1.SetToolTip(cmdSave, "Save")
        toolTip1.SetToolTip(lblTransactionTypeDebit, "Default Stock Transaction Type")
        toolTip1.SetToolTip(lblReferenceDebit, "Enter Transaction Reference")
    End Sub

    ''' <summary>
    ''' Scans every row, so the last row whose StoreLocation matches wins. If no row matches, the
    ''' current selection is left unchanged.
    ''' </summary>
    Sub setTOLocation(ByVal ToLocation As String)
        Dim iLoop As Integer = 0

        For iLoop = 0 To dtItemLocation.Rows.Count - 1
            If dtItemLocation.Rows(iLoop)("StoreLocation") = ToLocation Then
                ListBoxTo.SelectedIndex = iLoop
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same scan as setTOLocation, but it matches the Location column and moves the From list.
    ''' </summary>
    Sub setFromLocation(ByVal FrmLocation As String)
        Dim iLoop As Integer = 0

        For iLoop = 0 To dtItemLocation.Rows.Count - 1
            If dtItemLocation.Rows(iLoop)("Location") = FrmLocation Then
                ListBoxFrom.SelectedIndex = iLoop
            End If
        Next
    End Sub

    ''' <summary>
    ''' Delegates to the shared Permissions instance that cmdSave_Click later queries. Any exception
    ''' is reported as no permission.
    ''' </summary>
    Function loadUserPer(ByVal form_ID As Integer) As Boolean
        Try
            Return per.loadPermissions(m_UserID, form_ID)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False when the item has no locations or the remote call fails, and True once both
    ''' lists are filled and their first entries are selected.
    ''' </summary>
    Function LoadStoreLocations() As Boolean
        Dim StockAccountCode As Integer
        Dim OutletID As Integer
        dtItemLocation.Clear()

        StockAccountCode = 1 'Status on stock row for stock in the warehouse/store
        OutletID = 0 'Outlet on stocks to be loaded.  This is only used when loading stock for STOCK IN OUTLET.

        Try
            Dim itemLookup As IInventoryForm = Activator.GetObject(GetType(IInventoryForm), locationURI)
            ' The zeros request store stock rather than outlet stock. Copy gives the form its own
            ' table, detached from whatever the proxy returned.
            dtItemLocation = itemLookup.loadLocations(m_UserID, m_UserS, m_ItemNumber, StockAccountCode, OutletID, 0, 0).Copy

            ' On an empty result only ListBoxFrom's DataSource is cleared. The items already in
            ' either list stay in place.
            If dtItemLocation.Rows.Count = 0 Then
                ListBoxFrom.DataSource = Nothing
                MessageBox.Show("No item locations ", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            Dim iLoop As Integer
            ListBoxFrom.Items.Clear()
            '   display items
            For iLoop = 0 To dtItemLocation.Rows.Count - 1
                ' Each entry reads like "PlantA  -  Shelf B2  -  12": plant, location and code,
                ' then the quantity on hand.
                ListBoxFrom.Items.Add(dtItemLocation.Rows(iLoop)("PlantName") + "  -  " + dtItemLocation.Rows(iLoop)("Location") + " " + dtItemLocation.Rows(iLoop)("LocationCode") + "  -  " + dtItemLocation.Rows(iLoop)("Qty").ToString)
            Next
            If ListBoxFrom.Items.Count > 0 Then ListBoxFrom.SelectedIndex = 0

            ListBoxTo.Items.Clear()
            '   display items
            For iLoop = 0 To dtItemLocation.Rows.Count - 1
                ListBoxTo.Items.Add(dtItemLocation.Rows(iLoop)("PlantName") + "  -  " + dtItemLocation.Rows(iLoop)("Location") + " " + dtItemLocation.Rows(iLoop)("LocationCode") + "  -  " + dtItemLocation.Rows(iLoop)("Qty").ToString)
            Next
            If ListBoxTo.Items.Count > 0 Then ListBoxTo.SelectedIndex = 0
            Return True
        Catch ex As Exception
            Dim strMessage As String
            strMessage = Me.Text & " , Error  - unable to load locations."
            Call ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
            Return False
        End Try
    End Function

    Private Sub loadTransactionTypes(ByVal ConsignmentTrs As Integer)
        Try
            cmbTransactionType.ValueMember = "TransactionTypeID"
            cmbTransactionType.DisplayMember = "TransactionType"

            ' The combo box is bound to a copy of the cache table, but cmdSave_Click reads names
            ' from the cache table by the combo index. That works only while the two tables keep
            ' the same row order.
            cmbTransactionType.DataSource = dsValueRangeCache.Tables(5).Copy

            ' default to Transfer
            ' FindStringExact returns -1 when the name is absent, which clears the selection. The save check
            ' then rejects the empty choice. Other ConsignmentTrs values leave the default
            ' selection unchanged.
            If ConsignmentTrs = 0 Then
                cmbTransactionType.SelectedIndex = cmbTransactionType.FindStringExact("Transfer")
            ElseIf ConsignmentTrs = 1 Then
                cmbTransactionType.SelectedIndex = cmbTransactionType.FindStringExact("Consignment Transfer")
            End If

        Catch ex As Exception
            Dim strMessage As String
            strMessage = Me.Text & " , Error  - unable to read transaction types "
            Call ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one log row stamped with the current time and a blank user name. AcceptChanges marks
    ''' it Unchanged, so the caller sees it as existing data rather than a pending insert.
    ''' </summary>
    Private Sub stockLogAdd(ByVal DebitCredit As String, ByVal Reference As String, ByVal Qty As Integer, ByVal Location As String, ByVal transactiontype As String)
        'fuction to add a new row to the stocklog data table

        Dim newrow As DataRow = dtStocklog.NewRow

        newrow("LogType") = DebitCredit
        newrow("Reference") = Reference
        newrow("Qty") = Qty
        newrow("Location") = Location
        newrow("Date") = Now
        newrow("TransactionType") = transactiontype
        newrow("UserName") = ""

        ' Inserting at index 0 keeps the newest row first. A save adds Debit and then Credit, so
        ' Credit ends up at row 0 and Debit at row 1.
        dtStocklog.Rows.InsertAt(newrow, 0)
        dtStocklog.AcceptChanges()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' Without the permission the click does nothing and shows no message.
        If Not per.verifyPermission("ISAW2") Then
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor

        ' OK is set first so that a successful path can close the form. Every failed check below
        ' resets it to None, which keeps the dialog open.
        Me.DialogResult = DialogResult.OK

        ErrorProvider1.SetError(txtQty, "")
        ErrorProvider1.SetError(ListBoxFrom, "")
        ErrorProvider1.SetError(lblFromLocation, "")
        ErrorProvider1.SetError(lblToLocation, "")
        ErrorProvider1.SetError(txtReference, "")

        Dim iLocationFrom As Integer = ListBoxFrom.SelectedIndex

        If iLocationFrom < 0 Then
            ErrorProvider1.SetError(ListBoxFrom, "Store location must be selected.")
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If

        If txtReference.Text = "" Then
            ErrorProvider1.SetError(txtReference, "Reference must be provided")
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If


        ' Rejects a move where both chosen rows carry the same Location value, even if they are
        ' different list entries.
        If dtItemLocation.Rows(ListBoxFrom.SelectedIndex)("Location") = dtItemLocation.Rows(ListBoxTo.SelectedIndex)("Location") Then
            ErrorProvider1.SetError(lblFromLocation, "To location same as From")
            ErrorProvider1.SetError(lblToLocation, "To location same as From")
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If

        ' Whole-number validation runs first, so the CInt calls that follow get numeric text.
        If Not SharedFunctions.WholeNumber.valid(txtQty.Text) Then
            ErrorProvider1.SetError(txtQty, "Enter a whole number. e.g.(1,2,3..)")
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If

        Try
            ' Blocks overdrawing the source. With 5 on hand at the From location, entering 7 is
            ' rejected, while entering 5 is allowed.
            If CInt(txtQty.Text) > dtItemLocation.Rows(ListBoxFrom.SelectedIndex)("Qty") Then
                ErrorProvider1.SetError(ListBoxFrom, "Negative stock is not allowed")
                Me.DialogResult = DialogResult.None
                Exit Sub
            End If
        Catch ex As Exception
            Dim strMessage As String
            strMessage = Me.Text & " , Error  - unable to verify existing stock for debit transaction  "
            Call ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
            Me.DialogResult = DialogResult.None
            Exit Sub
        End Try

        '   Ensure a transaction type selected before moving on

        If cmbTransactionType.SelectedIndex < 0 Then
            ' This can happen when loadTransactionTypes found no matching default name and the
            ' user never picked a type.
            MessageBox.Show("No transaction type selected", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If

        '   transfer stock

        Try
            Dim itemLookup As IInventoryForm = Activator.GetObject(GetType(IInventoryForm), locationURI)
            ' Sends the Location values of both rows and the TransactionTypeID bound as
            ' SelectedValue. Log rows are added only after this call returns without an exception.
            itemLookup.insertTrTrn(m_ItemNumber, CInt(txtQty.Text), dtItemLocation.Rows(ListBoxFrom.SelectedIndex)("Location"), dtItemLocation.Rows(ListBoxTo.SelectedIndex)("Location"), CInt(cmbTransactionType.SelectedValue), m_UserS, txtReference.Text, InvBufferFrom, InvBufferTo, m_UserID)
            Dim iLp As Integer

            iLp = cmbTransactionType.SelectedIndex

            If ConsignmentTrs = 0 Then
                ' Both log rows record the same quantity and reference, and each names its own
                ' location. The debit side is the source.
                stockLogAdd("Debit", txtReference.Text, CInt(txtQty.Text), dtItemLocation.Rows(ListBoxFrom.SelectedIndex)("Location"), dsValueRangeCache.Tables(5).Rows(iLp)("TransactionType"))
                stockLogAdd("Credit", txtReference.Text, CInt(txtQty.Text), dtItemLocation.Rows(ListBoxTo.SelectedIndex)("Location"), dsValueRangeCache.Tables(5).Rows(iLp)("TransactionType"))
            End If

            ' Close raises Closed, which runs close_Event and saves the reference preference
            ' before the method returns.
            Me.Close()
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            Dim strMessage As String
            strMessage = Me.Text & " , Error  - unable to save stock transaction "
            Call ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
            Me.DialogResult = DialogResult.None
        End Try
    End Sub

  
    ''' <summary>
    ''' Closed fires on every close path, whether save, cancel or the window button, so the registry
    ''' is updated each time the form shuts.
    ''' </summary>
    Private Sub frmInvSTW_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        close_Event()
    End Sub

    Private Sub close_Event()
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim finalString As String

        Try
            ' The checkbox state is written every time. If the key does not exist yet, it is
            ' created under Software first.
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ISTW1", True)
            If Not regKey Is Nothing Then
                regKey.SetValue("pos", chkSaveRef.Checked)
                regKey.Close()
            Else
                Dim regKeyTop As Microsoft.Win32.RegistryKey
                Dim regKeyBeltevex As Microsoft.Win32.RegistryKey
                Dim regKeyAdd As Microsoft.Win32.RegistryKey

                regKeyTop = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)

                ' CreateSubKey also opens an existing key, so this branch works whether or not the
                ' parent key is already there.
                regKeyBeltevex = regKeyTop.CreateSubKey("Beltevex")
                regKeyAdd = regKeyBeltevex.CreateSubKey("ISTW1")
                regKeyAdd.SetValue("pos", chkSaveRef.Checked)
                regKeyAdd.Close()
                regKeyBeltevex.Close()
                regKeyTop.Close()
            End If
        Catch ex As Exception

        End Try

        ' When the box is unchecked an empty string is stored, so the next load starts with a
        ' blank reference.
        finalString = ""

        If chkSaveRef.Checked Then
            finalString = txtReference.Text
        End If


        Try
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ISTW1", True)
            If Not regKey Is Nothing Then
                regKey.SetValue("str", finalString)
                regKey.Close()
            Else
                Dim regKeyTop1 As Microsoft.Win32.RegistryKey
                Dim regKeyBeltevex1 As Microsoft.Win32.RegistryKey
                Dim regKeyAdd1 As Microsoft.Win32.RegistryKey

                regKeyTop1 = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)

                regKeyBeltevex1 = regKeyTop1.CreateSubKey("Beltevex")
                regKeyAdd1 = regKeyBeltevex1.CreateSubKey("ISTW1")
                regKeyAdd1.SetValue("str", finalString)
                regKeyAdd1.Close()
                regKeyBeltevex1.Close()
                regKeyTop1.Close()
            End If
        Catch ex1 As Exception

        End Try

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Dim rep As String

        ' A confirmation is asked only when a quantity has been typed. Otherwise the form closes
        ' at once with cancel set.
        If txtQty.Text <> "" Then
            rep = (MessageBox.Show("Close without saving data?", Me.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Question))
            If rep = DialogResult.OK Then
                cancel = True
                Me.Close()
            End If
        Else
            cancel = True
            Me.Close()
        End If
    End Sub
End Class
