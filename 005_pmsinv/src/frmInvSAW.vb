' Records one stock debit or credit for a single item against a remote inventory service. The
' caller sets ItemNumber, UserID and UserS and fills dsValueRangeCache (table 5 is read during
' Load) before showing the form. LoadStoreLocations then fills dtItemLocation and the location
' list, which Save indexes by the list's selected position. Load restores the last tab, the
' save-reference choice, the reference text and the opening-stock checkbox from the current user's
' ISAW1 registry key, and closeEvent writes them back. A successful save calls insertTrn, may
' prepend a row to dtStocklog, and closes the form.
Option Explicit On 

Imports Microsoft.Win32
Imports rem_gen
Imports SharedFunctions

Public Class frmInvSAW
    Dim m_ItemNumber As String
    ''' <summary>
    ''' Rows are added to ListBoxStoreLocations in row order, so row i is list item i; setLocation
    ''' and cmdSave_Click both depend on that.
    ''' </summary>
    Dim dtItemLocation As New DataTable()
    ''' <summary>
    ''' stockLogAdd writes the LogType, Reference, Qty, Location, Date, TransactionType and UserName
    ''' columns, so the caller's table must already have them.
    ''' </summary>
    Public dtStocklog As New DataTable()
    Public AvailableQty As Int32

    Dim m_UserS As String
    Dim m_UserID As Int32
    Dim per As New Permissions
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString() + "://" + My.Settings.ConnectServer.ToString() + ":" + _
   My.Settings.ConnectPort.ToString() + "/SrvMgr"

    ''' <summary>
    ''' Table 5 supplies the transaction types (TransactionTypeID, TransactionType) for the combo
    ''' and the stock log text.
    ''' </summary>
    Public dsValueRangeCache As New DataSet

    ''' <summary>
    ''' Stays 0 until Load finishes, so txtInitialCreditValue_TextChanged does no checking while the
    ''' form is being set up.
    ''' </summary>
    Dim lf As Int32
    ''' <summary>
    ''' Set to True only by cmdOK_Click.
    ''' </summary>
    Public cancel As Boolean = False
    ''' <summary>
    ''' When nonzero, a successful save skips adding a row to dtStocklog.
    ''' </summary>
    Public ConsignmentTrs As Int32 = 0
    Dim toolTip1 As New ToolTip()
    ''' <summary>
    ''' Must be set before Load, because the title and both service calls use it.
    ''' </summary>
    Public WriteOnly Property ItemNumber() As String
        Set(ByVal value As String)
            m_ItemNumber = value
        End Set

    End Property

    Public WriteOnly Property UserID() As Int32
        Set(ByVal value As Int32)
            m_UserID = value
        End Set
    End Property

    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    Private Sub frmInvSAW_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The division yields a Double that is rounded on assignment; a 1920-pixel screen and an
        ' 801-pixel form give 559.5, which rounds to 560.
        Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        ' Open the tab according to the last time it was used. 
        Try
            ' Index 1 is kept when the key is absent; if the key exists but has no "pos" value,
            ' the default 0 selects the first tab.
            TabControlStockAdjustments.SelectedIndex = 1
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ISAW1", True)
            If Not key Is Nothing Then
                Dim pos As Integer
                pos = CInt(key.GetValue("pos", 0))
                key.Close()
                TabControlStockAdjustments.SelectedIndex = pos
            End If
        Catch ex As Exception

        End Try

        'Fill the check box
        chkSaveRef.Checked = True
        Try
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ISAW1", True)
            If Not key Is Nothing Then
                Dim val As Boolean
                ' closeEvent stores a Boolean, which CBool reads back; a missing value defaults to
                ' 0, giving False.
                val = CBool(key.GetValue("ref", 0))
                key.Close()
                chkSaveRef.Checked = val
            End If
        Catch ex As Exception

        End Try
        'Fill the reference text box

        Try
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ISAW1", True)

            If Not key Is Nothing Then
                Dim strref As String
                strref = CStr(key.GetValue("str", ""))
                key.Close()
                txtReference.Text = strref
            End If
        Catch ex As Exception
            txtReference.Text = ""

        End Try

        Try
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ISAW1", True)

            If Not key Is Nothing Then
                ' With no "os" value, CBool("") throws and the Catch leaves the box unchecked.
                Dim osVal As Object = key.GetValue("os", "")
                key.Close()
                chkOS.Checked = CBool(osVal)
            End If
        Catch ex As Exception
            chkOS.Checked = False
        End Try

        ' Set last so that later TextChanged events on the credit value box are validated.
        lf = 1
        ' read in possible transaction types
        loadTransactionTypes()
        tooltips()
    End Sub
    Private Sub tooltips()

        ' Set up the ToolTip and associate with button
        toolTip1.ShowAlways = True

        ' Set up the delays for the ToolTip.
        toolTip1.AutoPopDelay = 5000
        toolTip1.InitialDelay = 500

        toolTip1.SetToolTip(cmdClose, "OK / Cancel")
        toolTip1.SetToolTip(cmdSave, "Save")
        toolTip1.SetToolTip(chkOS, "Enter Unit Stock Value")
        toolTip1.SetToolTip(lblTransactionTypeDebit, "Default Stock Transaction Type")
        toolTip1.SetToolTip(lblReferenceDebit, "Enter Transaction Reference")

    End Sub

    ''' <summary>
    ''' Returns whatever loadPermissions reports for this user and form; any exception gives False.
    ''' </summary>
    Public Function loadUserPer(ByVal form_ID As Int32) As Boolean
        Try
            Return per.loadPermissions(m_UserID, form_ID)
        Catch ex As Exception
            loadUserPer = False
        End Try
    End Function

    ''' <summary>
    ''' Always asks for store 1. The service result is copied into dtItemLocation, and one list line
    ''' per row is built as "PlantName  -  Location LocationCode  -  Qty". The first line is then
    ''' selected. Returns False when no rows come back or the call fails; the failure is logged.
    ''' </summary>
    Public Function LoadStoreLocations() As Boolean
        Dim QtyArr As Int32
        Dim store As Int32
        Try

            store = 1

            ' Activator.GetObject builds a .NET Remoting proxy for the URI, and the remote object
            ' is contacted when loadLocations runs.
            Dim inventory As IInventoryForm = CType(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)
            dtItemLocation = inventory.loadLocations(My.Settings.UserID, m_UserS, m_ItemNumber, store, QtyArr, 0, 0).Copy()
            If dtItemLocation.Rows.Count = 0 Then
                ListBoxStoreLocations.DataSource = Nothing

                MessageBox.Show("No warehouse locations have been defined for this item.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                LoadStoreLocations = False
                Exit Function
            End If
            Dim i As Int32
            For i = 0 To dtItemLocation.Rows.Count - 1
                ' For example, plant "Main", location "A1", code "001" and qty 25 give "Main  -
                ' A1 001  -  25".
                ListBoxStoreLocations.Items.Add(dtItemLocation.Rows(i).Item("PlantName") + "  -  " + dtItemLocation.Rows(i).Item("Location") + " " + dtItemLocation.Rows(i).Item("LocationCode") + "  -  " + dtItemLocation.Rows(i).Item("Qty").ToString())

            Next
            ListBoxStoreLocations.SelectedIndex = 0

            LoadStoreLocations = True
        Catch ex As Exception
            Dim ErrorMsg As String
            ErrorMsg = Me.Text + " , Error  - unable to load store locations and stock records for this item."
            ErrorMsgWrite.WriteMsg(ErrorMsg, ex.Message, True)
            LoadStoreLocations = False
        End Try
    End Function
    ''' <summary>
    ''' Matches on the StoreLocation column. The loop does not stop, so the last matching row wins;
    ''' with no match the current selection stays.
    ''' </summary>
    Public Sub setLocation(ByVal Location As String)

        Dim i As Int32
        For i = 0 To dtItemLocation.Rows.Count - 1
            If dtItemLocation.Rows(i).Item("StoreLocation") = Location Then
                ListBoxStoreLocations.SelectedIndex = i
            End If
        Next
    End Sub
    Private Sub loadTransactionTypes()

        Try
            cmbTransactionType.ValueMember = "TransactionTypeID"
            cmbTransactionType.DisplayMember = "TransactionType"
            ' Binds to a copy, so the combo never shares a table with the cache.
            cmbTransactionType.DataSource = dsValueRangeCache.Tables(5).Copy()

            ' FindStringExact returns -1 when "Stock Adjustment" is absent, which leaves no type selected.
            ' Save then refuses with "No transaction type selected".
            cmbTransactionType.SelectedIndex = cmbTransactionType.FindStringExact("Stock Adjustment")
            Me.Text = "Inventory Stock Adjustments for Item: " + m_ItemNumber
        Catch ex As Exception
            Dim ErrorMsg As String

            ErrorMsg = Me.Text + " , Error  - unable to read transaction types "
            ErrorMsgWrite.WriteMsg(ErrorMsg, ex.Message, True)

        End Try
    End Sub

    ''' <summary>
    ''' DialogResult is the pass flag: it starts as OK and each failed check sets None. The
    ''' reference, format and opening-value checks exit at once. The location, negative-stock and
    ''' transaction-type checks only mark a failure, so later checks still show their errors. Saving
    ''' happens only if the flag is still OK at the end.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        ' When the ISAW2 permission check fails, nothing is validated or sent.
        If per.verifyPermission("ISAW2") = False Then
            Exit Sub
        End If
        'Insert transaction
        Cursor.Current = Cursors.WaitCursor

        Dim TrsType As String
        Me.DialogResult = DialogResult.OK
        ' Clears markers left from a previous attempt, so only the current failures show.
        ErrorProvider1.SetError(txtQty, "")
        ErrorProvider1.SetError(ListBoxStoreLocations, "")
        ErrorProvider1.SetError(txtInitialCreditValue, "")
        ErrorProvider1.SetError(txtReference, "")

        ' 1. Check if location has been selected
        Dim LocationIndex As Int32
        LocationIndex = ListBoxStoreLocations.SelectedIndex
        If LocationIndex < 0 Then
            ErrorProvider1.SetError(ListBoxStoreLocations, "Location must be selected.")
            Me.DialogResult = DialogResult.None
        End If
        ' 2. Check if qty is a whole number
        If Not WholeNumber.valid(txtQty.Text) Then
            ErrorProvider1.SetError(txtQty, "Enter a whole number. e.g.(1,2,3..)")
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If
        ' 3. Make sure stock reference has been added
        If txtReference.Text = "" Then
            ErrorProvider1.SetError(txtReference, "Reference must be entered")
            Me.DialogResult = DialogResult.None

            Exit Sub
        End If

        ' 4. Remove check from OS when on debit tab
        ' 5. Set TrsType (to be saved to db)
        If TabControlStockAdjustments.SelectedTab.Name = "TabPageStockDebit" Then
            chkOS.Checked = False
            TrsType = "Debit"
            txtInitialCreditValue.Text = ""
        Else
            TrsType = "Credit"
        End If

        ' 4. This is a valid check for credit tab (if OS checked, a value must be added). 
        ' This code is not required for the debit tab (number of units to debit), and as such, wrong value should be ignored.
        If Not txtInitialCreditValue.Text = "" Then
            If Not verifyDecimal.valid(txtInitialCreditValue.Text) Then
                ErrorProvider1.SetError(txtInitialCreditValue, "Value must be in a ##.00 format")
                DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            Else
                If chkOS.Checked = False Then
                    ErrorProvider1.SetError(txtInitialCreditValue, "Credit opening value must be checked")
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            End If
        End If

        ' The converse rule: a ticked OS box needs a value.
        If chkOS.Checked = True And txtInitialCreditValue.Text = "" Then
            ErrorProvider1.SetError(txtInitialCreditValue, "Opening stock value has not been entered")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        ' 5. For Debit transaction, Make sure when removing stock, negative stock is not created.
        ' Cant debit more than there is on-hand

        If TabControlStockAdjustments.SelectedTab.Name = "TabPageStockDebit" Then
            Try

                ' Compares the quantity with the selected row's on-hand Qty. With 5 on hand, 6 is
                ' refused and 5 is allowed, leaving 0. With no location selected, Rows(-1) throws,
                ' and the Catch logs it and stops the save.
                If CInt(txtQty.Text) > dtItemLocation.Rows(LocationIndex).Item("Qty") Then
                    ErrorProvider1.SetError(ListBoxStoreLocations, "Negative stock is not allowed at this location")
                    Me.DialogResult = DialogResult.None

                End If
            Catch ex As Exception
                Dim ErrorMsg As String
                ErrorMsg = Me.Text + " , Error  - unable to verify existing stock for debit transaction  "
                ErrorMsgWrite.WriteMsg(ErrorMsg, ex.Message, True)
                Me.DialogResult = DialogResult.None
                Exit Sub
            End Try
        End If

        ' 5. Error if no transaction type is selected
        If cmbTransactionType.SelectedIndex < 0 Then
            MessageBox.Show("No transaction type selected", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.DialogResult = DialogResult.None
        End If

        ' Only reached with OK when every check above passed.
        If DialogResult = DialogResult.OK Then
            Try
                Dim os As Int32
                ' os stays 0 unless the opening-stock box is ticked.
                If chkOS.Checked = True Then
                    os = 1
                End If
                Dim ptr As Decimal
                ' An empty value is sent as 0. Otherwise the decimal is converted back to text
                ' with CStr for insertTrn.
                If txtInitialCreditValue.Text = "" Then
                    ptr = 0
                Else
                    ptr = CDec(txtInitialCreditValue.Text)
                End If

                Dim inventory As IInventoryForm = CType(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)
                ' The location sent is the Location column of the row that matches the selected
                ' list item.
                Call inventory.insertTrn(m_ItemNumber, TrsType, CInt(txtQty.Text), dtItemLocation.Rows(LocationIndex).Item("Location"), CInt(cmbTransactionType.SelectedValue), m_UserS, txtReference.Text, os, CStr(ptr), m_UserID)

                If ConsignmentTrs = 0 Then
                    ' Uses the combo index as a row number in cache table 5, so the combo's items
                    ' must keep that table's row order.
                    Dim i As Int32 = cmbTransactionType.SelectedIndex
                    stockLogAdd(TrsType, txtReference.Text, CInt(txtQty.Text), dtItemLocation.Rows(LocationIndex).Item("Location"), dsValueRangeCache.Tables(5).Rows(i).Item("TransactionType"))

                End If


            Catch searchException As Exception
                Dim ErrorMsg As String

                ErrorMsg = Me.Text + " , Error  - unable to save stock transaction "
                ErrorMsgWrite.WriteMsg(ErrorMsg, searchException.Message, True)
                Me.DialogResult = DialogResult.None
                Exit Sub

            End Try
            ' Only runs after insertTrn returned; a failure exits above with the form still open.
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Inserts at position 0 so the newest entry is first. AcceptChanges marks the row unchanged,
    ''' so it does not look like a pending edit. UserName is left blank.
    ''' </summary>
    Private Sub stockLogAdd(ByVal DebitCredit As String, ByVal Reference As String, ByVal Qty As Int32, ByVal Location As String, ByVal transactiontype As String)

        Dim dr As DataRow
        dr = dtStocklog.NewRow()
        dr.Item("LogType") = DebitCredit
        dr.Item("Reference") = Reference
        dr.Item("Qty") = Qty
        dr.Item("Location") = Location
        dr.Item("Date") = Now
        dr.Item("TransactionType") = transactiontype
        dr.Item("UserName") = ""


        dtStocklog.Rows.InsertAt(dr, 0)
        dtStocklog.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Settings are saved on every close, including after a successful save and after cmdClose.
    ''' </summary>
    Private Sub frmInvSAW_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        closeEvent()

    End Sub
    ''' <summary>
    ''' Four independent blocks save the tab index, the save-reference flag, the reference text and
    ''' the OS flag. Each block opens ISAW1 for writing, or creates the subkeys under HKCU\Software
    ''' when it is missing. Each swallows its own exceptions, so one failed write neither stops the
    ''' others nor blocks closing.
    ''' </summary>
    Private Sub closeEvent()

        ' When form is closed, remember which Tab was open last time.
        Try
            Dim keyC As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ISAW1", True)
            If Not keyC Is Nothing Then
                keyC.SetValue("pos", TabControlStockAdjustments.SelectedIndex)
                keyC.Close()
            Else
                Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim subKey2 As RegistryKey = key.CreateSubKey("Beltevex")
                Dim aSubKey As RegistryKey = subKey2.CreateSubKey("ISAW1")
                aSubKey.SetValue("pos", TabControlStockAdjustments.SelectedIndex)
                aSubKey.Close()
                subKey2.Close()
                key.Close()

            End If
        Catch ex As Exception

        End Try

        ' Reference checked save reference, do not save otherwise.
        Try
            Dim keyC As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ISAW1", True)
            If Not keyC Is Nothing Then
                keyC.SetValue("ref", chkSaveRef.Checked)
                keyC.Close()
            Else
                Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim subKey2 As RegistryKey = key.CreateSubKey("Beltevex")
                Dim aSubKey As RegistryKey = subKey2.CreateSubKey("ISAW1")
                aSubKey.SetValue("ref", chkSaveRef.Checked)
                aSubKey.Close()
                subKey2.Close()
                key.Close()

            End If
        Catch ex As Exception

        End Try

        ' Unless save-reference is ticked, an empty string is stored, so the next Load shows a
        ' blank reference.
        Dim str As String = ""
        If chkSaveRef.Checked = True Then
            str = txtReference.Text
        End If

        Try
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ISAW1", True)
            If Not key Is Nothing Then
                key.SetValue("str", str)
                key.Close()
            Else
                Dim key2 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim subKey2 As RegistryKey = key2.CreateSubKey("Beltevex")
                Dim aSubKey As RegistryKey = subKey2.CreateSubKey("ISAW1")
                aSubKey.SetValue("str", str)
                aSubKey.Close()
                subKey2.Close()
                key2.Close()
            End If
        Catch ex As Exception

        End Try

        Try
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ISAW1", True)
            If Not key Is Nothing Then
                ' Stored as a Boolean, which Load reads back with CBool.
                key.SetValue("os", chkOS.Checked)
                key.Close()
            Else
                Dim key2 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim subKey2 As RegistryKey = key2.CreateSubKey("Beltevex")
                Dim aSubKey As RegistryKey = subKey2.CreateSubKey("ISAW1")
                aSubKey.SetValue("os", chkOS.Checked)
                aSubKey.Close()
                subKey2.Close()
                key2.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the location list from the service.
    ''' </summary>
    Private Sub RadioStoreLocations_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LoadStoreLocations()
    End Sub

    Private Sub RadioBufferInventory_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LoadStoreLocations()
    End Sub

    ''' <summary>
    ''' Sets cancel, saves the registry settings at once and returns OK to the caller.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        cancel = True

        closeEvent()

        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' The debit tab hides the opening-stock controls and forces OS off; the credit tab shows them
    ''' again. This also fires when Load changes SelectedIndex.
    ''' </summary>
    Private Sub TabControlStockAdjustments_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControlStockAdjustments.SelectedIndexChanged
        If TabControlStockAdjustments.SelectedTab.Name = "TabPageStockDebit" Then
            ListBoxStoreLocations.ForeColor = Color.DarkRed

            chkOS.Checked = False
            chkOS.Visible = False
            txtInitialCreditValue.Visible = False
            toolTip1.SetToolTip(ListBoxStoreLocations, "Select Debit Stock Location")

        ElseIf TabControlStockAdjustments.SelectedTab.Name = "TabPageStockCredit" Then
            ListBoxStoreLocations.ForeColor = Color.DarkBlue
            chkOS.Visible = True
            txtInitialCreditValue.Visible = True
            toolTip1.SetToolTip(ListBoxStoreLocations, "Select Credit Stock Location")

        End If

    End Sub

    ''' <summary>
    ''' Checks the value on each keystroke, but only after Load and while OS is ticked, and clears
    ''' any old error first.
    ''' </summary>
    Private Sub txtInitialCreditValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInitialCreditValue.TextChanged
        If lf = 1 Then
            If chkOS.Checked = True Then
                ErrorProvider1.SetError(txtInitialCreditValue, "")
                If Not verifyDecimal.valid(txtInitialCreditValue.Text) Then

                    ErrorProvider1.SetError(txtInitialCreditValue, "Value must be on a ##.00 format")
                    DialogResult = Windows.Forms.DialogResult.None

                End If
            End If
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Only asks for confirmation when a quantity has been typed.
        If Not txtQty.Text = "" Then
            Dim ask As String

            ask = MessageBox.Show("Close without saving data?", Me.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

            ' The DialogResult is stored as the string "1" for OK, and CDbl turns it back into 1
            ' to compare with DialogResult.OK; Cancel gives 2 and leaves the form open.
            If CDbl(ask) = DialogResult.OK Then
                Me.Close()
            End If
        Else
            Me.Close()
        End If
    End Sub

End Class
