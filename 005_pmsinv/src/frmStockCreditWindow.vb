' Dialog that lets a user credit a job's item quantity to a stock location under a chosen
' transaction type. The caller fills the write-only properties and the public attribute cache
' before showing the form. Load lists the rows of the supplied location table and binds the
' transaction-type combo to table index 5 of the cache. Clicking assign checks both selections and
' stores the chosen row's Location and the type ID for the caller to read back, while cancel only
' raises the cancel flag. Two radio handlers can instead rebind the list to location tables
' fetched through a remoting endpoint.
Imports SharedFunctions.GlobalErrHandler
Imports System.Web
Imports System.Io


Public Class frmStockCreditWindow


    Dim m_ItemNumber As String
    Dim m_qty As Integer
    Dim m_JobNo As String
    Dim m_dtLoc As New DataTable
    Public dsAttributesCache As New DataSet
    Public dtBufferLocations As New DataTable
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Only the cancel button sets this flag. That button also returns OK, so callers must test
    ''' this flag rather than the DialogResult to tell cancel from assign.
    ''' </summary>
    Public cancel As Boolean = False
    Dim m_StoreLocation As String
    Dim m_TransactionTypeID As Integer
    Dim m_USerID As Integer
    Public OpNo As String
    Dim per As New Permissions
    Dim m_UserS As String

    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            m_USerID = Value
        End Set
    End Property

    Public WriteOnly Property dtLoc() As DataTable
        Set(ByVal Value As DataTable)
            m_dtLoc = Value
        End Set
    End Property
    Public WriteOnly Property ItemNumber() As String
        Set(ByVal Value As String)
            m_ItemNumber = Value
        End Set
    End Property
    Public WriteOnly Property JobNo() As String
        Set(ByVal Value As String)
            m_JobNo = Value
        End Set
    End Property
    Public WriteOnly Property Qty() As Integer
        Set(ByVal Value As Integer)
            m_qty = Value
        End Set
    End Property
    Public ReadOnly Property StoreLocation() As String
        Get
            Return m_StoreLocation
        End Get
    End Property
    Public ReadOnly Property TransactionTypeID() As Integer
        Get
            Return m_TransactionTypeID
        End Get
    End Property
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    Private Sub frmStockCreditWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres the form on the primary screen. The Double quotient is converted implicitly, so
        ' a 1920-wide screen and a 500-wide form give Left = 710.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        Try
            LocationsLoad()
            loadTransactionTypes()
        Catch ex As Exception
            Dim strerror As String
            strerror = Me.Text + " , Error  - unable to load form.  "
            ErrorMsgWrite.WriteMsg(strerror, ex.Message, True)
            Exit Sub
        End Try

        tooltips()
    End Sub
    Private Sub tooltips()
        Dim ToolTip1 As New System.Windows.Forms.ToolTip()
        ToolTip1.ShowAlways = True
        ToolTip1.AutoPopDelay = 5000
        ToolTip1.InitialDelay = 500
        ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        ToolTip1.SetToolTip(Me.cmdAssignStock, "Credit to Stock")
        ToolTip1.SetToolTip(Me.lblTransactionTypeCredit, "Default stock transaction type")

    End Sub
    Private Sub LocationsLoad()

        Me.lblJobNo.Text = "JobNo: " + m_JobNo
        Me.lblItem.Text = " Item: " + m_ItemNumber
        Me.lblQty.Text = " Qty : " + m_qty.ToString
        Try
            ' Items are added in row order, so a list index equals the m_dtLoc row index that
            ' cmdAssignStock later reads.
            For count As Integer = 0 To m_dtLoc.Rows.Count - 1
                Me.listBoxStoreLocations.Items.Add(m_dtLoc.Rows(count)("PlantName") + "  -  " + m_dtLoc.Rows(count)("Location") + " " + m_dtLoc.Rows(count)("LocationCode") + "  -  " + m_dtLoc.Rows(count)("Qty").ToString)
            Next
            ' With no location rows this assignment throws because index 0 is out of range; the
            ' catch logs the error and the list stays empty.
            listBoxStoreLocations.SelectedIndex = 0

        Catch ex As Exception
            Dim strerror As String
            strerror = Me.Text + " , Error  - unable to load locations"
            ErrorMsgWrite.WriteMsg(strerror, ex.Message, True)
            Exit Sub
        End Try

    End Sub
    Private Sub loadTransactionTypes()
        'use cache
        Try
            Me.cmbTransactionTypeCredit.ValueMember = "TransactionTypeID"
            Me.cmbTransactionTypeCredit.DisplayMember = "TransactionType"
            Me.cmbTransactionTypeCredit.DataSource = dsAttributesCache.Tables(5)
            ' FindStringExact returns -1 when no "Production Complete" row exists, leaving nothing selected,
            ' so the user must pick a type before crediting.
            Me.cmbTransactionTypeCredit.SelectedIndex = Me.cmbTransactionTypeCredit.FindStringExact("Production Complete")  ' default.
        Catch ex As Exception
            Dim strError As String
            strError = Me.Text + " , Error  - unable to read transaction types "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub cmdAssignStock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAssignStock.Click

        ' get return values
        ' location
        Dim intStockLocation As Integer = listBoxStoreLocations.SelectedIndex

        If intStockLocation < 0 Then
            MessageBox.Show("Warehouse location must be selected.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Resetting the result to None keeps the modal dialog open so the user can correct the
            ' selection.
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If

        Dim intTransactionType As Integer = cmbTransactionTypeCredit.SelectedIndex

        If intTransactionType < 0 Then
            MessageBox.Show("Transaction Type must be selected.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If

        ' The list index is applied to m_dtLoc, not to whatever table the list is bound to, so the
        ' list must still show m_dtLoc in its original order.
        m_StoreLocation = m_dtLoc.Rows(intStockLocation)("Location")
        ' SelectedValue yields the TransactionTypeID column because of the ValueMember set in
        ' loadTransactionTypes.
        m_TransactionTypeID = cmbTransactionTypeCredit.SelectedValue


        Me.DialogResult = DialogResult.OK

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        cancel = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub RadioBufferInventory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' display buffer locations

        Try
            ' The buffer table is fetched only while it is empty; later clicks reuse the rows
            ' already held by the form.
            If dtBufferLocations.Rows.Count = 0 Then

                Dim loc As rem_gen.IInventoryForm = CType(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)
                ' Copy gives the form its own table, separate from the one returned by the remote
                ' call.
                dtBufferLocations = loc.loadLocations(m_USerID, m_UserS, m_ItemNumber, 2, 0, 0, 0).Copy
            End If
            dtBufferLocations = SharedFunctions.tableSort.SortTable(dtBufferLocations, 0, True, Nothing).Copy
            dtBufferLocations.AcceptChanges()
            ' put selected item at the top of list
            For count As Integer = 0 To dtBufferLocations.Rows.Count - 1
                If OpNo = dtBufferLocations.Rows(count)("ItemNumber") Then
                    ' The prefix is written into the cached rows. A later click then finds no
                    ' exact match with OpNo and does not add the prefix again.
                    dtBufferLocations.Rows(count)("ItemNumber") = "aaaa" + dtBufferLocations.Rows(count)("ItemNumber")
                End If
            Next
            dtBufferLocations.AcceptChanges()
            dtBufferLocations = SharedFunctions.tableSort.SortTable(dtBufferLocations, 0, True, Nothing).Copy
            dtBufferLocations.AcceptChanges()
            ' Clearing the DataSource first drops the previous binding before the display column
            ' and the new table are applied.
            listBoxStoreLocations.DataSource = Nothing
            listBoxStoreLocations.DisplayMember = "FullLocation"
            listBoxStoreLocations.DataSource = dtBufferLocations
        Catch ex As Exception
            Dim strerror As String
            strerror = Me.Text + " , Error  - unable to load buffer stock locations"
            ErrorMsgWrite.WriteMsg(strerror, ex.Message, True)
            Exit Sub
        End Try
    End Sub

    Private Sub RadioStoreLocations_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Store locations are fetched only when the table supplied by the caller is empty;
        ' otherwise the existing rows are bound again.
        If m_dtLoc.Rows.Count = 0 Then

            Dim loc As rem_gen.IInventoryForm = CType(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)
            m_dtLoc = loc.loadLocations(m_USerID, m_UserS, m_ItemNumber, 1, 0, 0, 0).Copy
        End If
        listBoxStoreLocations.DataSource = Nothing
        listBoxStoreLocations.DataSource = m_dtLoc
        listBoxStoreLocations.DisplayMember = "FullLocation"
    End Sub
End Class
