' Shows one reserved stock line for a job (job, item, quantity, store location) and lets the user
' either release the reservation or issue the reserved stock under a chosen transaction type. Both
' actions go to a remote IInventoryForm object at the URL built from the connection settings.
' Before showing the form, the caller must set the public fields and UserID/UserS and fill
' dsValueRangeCache, because Load reads them straight away. The transaction type selection is
' restored from the current user's registry on Load and saved back on Closed. Success and cancel
' both return DialogResult.OK, so the Cancel flag tells them apart.
Imports rem_gen

Public Class frmInvASMgt
    Public Cancel As Boolean = False
    Public ItemNumber As String
    Public JobNo As String
    Public Qtya As Integer
    Public InvBuffer As Integer
    Public StoreLocation As String
    Private m_UserID As Int32
    Private m_UserS As String
    ''' <summary>
    ''' The caller must fill this before Load; loadTransactionTypes binds a copy of its table at
    ''' index 5, which needs TransactionTypeID and TransactionType columns.
    ''' </summary>
    Public dsValueRangeCache As New DataSet '21.05.15

    ' Generic remoting setup
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"

    ''' <summary>
    ''' Write-only; the stored value is passed to both remote stock calls.
    ''' </summary>
    Public WriteOnly Property UserID() As Int32
        Set(ByVal Value As Int32)
            m_UserID = Value
        End Set
    End Property
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

    Private Sub frmInvASMgt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '27.8.15 - new functionality - stock reserve management 
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        ' Together with Left this centres the form on the primary screen, e.g. a 400-wide form on
        ' a 1920-wide screen gets Left (1920-400)/2 = 760.
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        'load header
        lblJobNo.Text = "JobNo: " & JobNo
        lblItem.Text = "Item: " & ItemNumber
        lblQty.Text = "Qty: " & Qtya.ToString
        lblLocation.Text = "Location: " & StoreLocation

        ' Must run before the registry restore, so a saved position overrides the "Production
        ' Issue" default.
        loadTransactionTypes()

        'get last combo setting from reg
        Try
            Dim appKey As Microsoft.Win32.RegistryKey
            appKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ASM21", False)
            If Not appKey Is Nothing Then
                ' Returns 0 when no value is stored, which selects the first transaction type.
                Dim savedPosition As Integer = appKey.GetValue("Position", 0)
                appKey.Close()
                ' If the saved index is beyond the current list, this throws and the Catch leaves
                ' the combo with no selection.
                Me.cmbTransactionType.SelectedIndex = savedPosition
            End If
        Catch ex As Exception
            Me.cmbTransactionType.SelectedIndex = -1
        End Try

        tooltips()

    End Sub

    ''' <summary>
    ''' A new ToolTip component is created each time the form loads.
    ''' </summary>
    Private Sub tooltips()
        Dim t As New ToolTip
        t.ShowAlways = True
        t.AutoPopDelay = 5000
        t.InitialDelay = 500
        t.SetToolTip(Me.cmdDeAllocateStockItem, "De reserve stock and recreate back order")
        t.SetToolTip(Me.cmdCancel, "Cancel")
        t.SetToolTip(Me.cmdAllocatedStockIssue, "Debit reserved stock - for internal consumption only")
        t.SetToolTip(Me.cmdCancel2, "Cancel")
        t.SetToolTip(Me.lblTransactionTypeDebit, "Default stock transaction type")
    End Sub


    Private Sub loadTransactionTypes()
        Try
            Me.cmbTransactionType.ValueMember = "TransactionTypeID"
            Me.cmbTransactionType.DisplayMember = "TransactionType"
            ' DataTable.Copy gives the combo its own table, so binding and selection never touch
            ' the shared cache.
            Me.cmbTransactionType.DataSource = dsValueRangeCache.Tables(5).Copy
            'set default to supply to jobs
            'now find index of supply transactions
            ' FindStringExact returns -1 when no row matches, leaving no selection.
            Me.cmbTransactionType.SelectedIndex = Me.cmbTransactionType.FindStringExact("Production Issue")
        Catch oExcept As Exception
            Dim strMessage As String = Me.Text & " , Error  - unable to read stock transaction types "
            ErrorMsgWrite.WriteMsg(strMessage, oExcept.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation, then removes the reservation remotely; on success the dialog closes
    ''' with OK.
    ''' </summary>
    Private Sub deAllocate()

        Dim strAns As String = MsgBox("De - allocate selected stock item?", MsgBoxStyle.OkCancel, Me.Text)
        If strAns = MsgBoxResult.Ok Then
            Try
                Dim oExtTransData As glExtTransactionsdata
                ' GetObject only builds a proxy, so connection errors surface at the SADelete call
                ' and land in the Catch below.
                Dim oRExTran As IInventoryForm = Activator.GetObject(GetType(IInventoryForm), locationURI)

                oExtTransData = New glExtTransactionsdata
                oExtTransData.ItemNumber = ItemNumber   'item no
                oExtTransData.strEntity = JobNo
                oExtTransData.strEntity2 = StoreLocation
                oExtTransData.intEntity = Qtya

                ' put in trans here
                oRExTran.SADelete(JobNo, ItemNumber, StoreLocation, Qtya, m_UserID, m_UserS)
                '  1.11.19
                Me.DialogResult = Windows.Forms.DialogResult.OK


                oExtTransData = Nothing
                oRExTran = Nothing
            Catch oExcept As Exception
                '  1.11.19
                Me.DialogResult = Windows.Forms.DialogResult.None

                ' DialogResult stays None above, so the form remains open for a retry or cancel.
                Dim strMessage As String = Me.Text & " , Error  - unable to deallocate stock "
                ErrorMsgWrite.WriteMsg(strMessage, oExcept.Message, True)
            End Try
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Cancel also returns OK, so callers must read Cancel to know no stock action was made.
        Cancel = True
        Me.DialogResult = Windows.Forms.DialogResult.OK
        'close dialog
    End Sub

    Private Sub cmdDeAllocateStockItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeAllocateStockItem.Click
        deAllocate()
    End Sub

    Private Sub cmdAllocatedStockIssue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllocatedStockIssue.Click
        'allocate to job
        Dim strAns As String = MsgBox("Issue allocated stock?", MsgBoxStyle.OkCancel, Me.Text)
        If strAns = MsgBoxResult.Ok Then
            Try
                'check transaction type
                If cmbTransactionType.SelectedIndex < 0 Then
                    ' Exits before any remote call; the dialog stays open so a type can be chosen.
                    MsgBox("Stock transaction type must be selected")
                    Exit Sub
                End If
                Dim oRExTran As IInventoryForm = Activator.GetObject(GetType(IInventoryForm), locationURI)
                ' SelectedValue is the TransactionTypeID column because of the ValueMember set in
                ' loadTransactionTypes.
                oRExTran.SAIssue(JobNo, ItemNumber, StoreLocation, Qtya, m_UserID, cmbTransactionType.SelectedValue, m_UserS)
                '  1.11.19
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Catch oExcept As Exception
                '  1.11.19
                Me.DialogResult = Windows.Forms.DialogResult.None
                Dim strMessage As String = Me.Text & " , Error  - unable to issue stock "
                ErrorMsgWrite.WriteMsg(strMessage, oExcept.Message, True)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Saves the current combo index, which is -1 when nothing is selected, for the next Load.
    ''' </summary>
    Private Sub frmInvASMgt_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        'store last combo setting
        '20.11.08 - new reg setting
        Try
            Dim appKey As Microsoft.Win32.RegistryKey
            ' Opened writable so SetValue can update the existing position.
            appKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\ASM21", True)
            If Not appKey Is Nothing Then
                appKey.SetValue("Position", Me.cmbTransactionType.SelectedIndex)
                appKey.Close() ' never forget to close an opened registry key

            Else
                'check and create ASM path
                Dim softwareKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                ' Runs when the key does not exist yet; CreateSubKey also opens a subkey that
                ' already exists, so a partly present path still works.
                Dim vendorKey As Microsoft.Win32.RegistryKey = softwareKey.CreateSubKey("Beltevex")
                Dim asmKey As Microsoft.Win32.RegistryKey = vendorKey.CreateSubKey("ASM21")
                asmKey.SetValue("Position", Me.cmbTransactionType.SelectedIndex)
                asmKey.Close()
                vendorKey.Close()
                ' Any registry error in this handler is swallowed by the empty Catch, so closing
                ' the form never shows a message.
                softwareKey.Close()

            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Behaves like cmdCancel: flags Cancel and closes with OK.
    ''' </summary>
    Private Sub cmdCancel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel2.Click
        Cancel = True
        Me.DialogResult = Windows.Forms.DialogResult.OK
        'close dialog
    End Sub
End Class
