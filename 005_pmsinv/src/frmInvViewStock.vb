' Reserves stock against a job's back order through a remote service. On load the form works out
' the shortfall (useQty) from OrderQty and stockQty, then loads the item's locations, totalling
' free stock from type-1 locations into freeStock and the combo. Job details are loaded only when
' there is a shortfall. The Allocate button confirms and asks the service to reserve useQty. The
' caller must set ItemNumber, UserID, UserS, JobNo, OrderQty and stockQty before the form loads,
' because Load reads them straight away.
Imports rem_gen

Imports pms_inv.ErrorMsgWrite

Public Class frmInvViewStock

    Private m_ItemNumber As String
    Dim dtItemLocation As New DataTable
    Public dtStocklog As New DataTable
    Public AvailableQty As Integer

    Private m_UserS As String
    Private m_UserID As Integer
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    Public JobNo As String

    Dim lf As Integer

    ''' <summary>
    ''' Set by LoadStoreLocations when the item has no locations at all; allocation then does
    ''' nothing.
    ''' </summary>
    Public cancel As Boolean = False
    Public ConsignmentTrs As Integer = 0

    ''' <summary>
    ''' OrderQty and stockQty come from the caller; useQty is derived from them in Load.
    ''' </summary>
    Public stockQty, OrderQty, useQty As Integer

    ''' <summary>
    ''' Sum of Qty over locations with LocationTypeID 1, reset on each load; allocation is refused
    ''' while it is zero.
    ''' </summary>
    Private freeStock As Integer

    ''' <summary>
    ''' These write-only properties supply the item and user to the remote calls, so they must be
    ''' set before the form is shown.
    ''' </summary>
    Public WriteOnly Property ItemNumber() As String
        Set(ByVal pa_var As String)
            m_ItemNumber = pa_var
        End Set
    End Property

    Public WriteOnly Property UserID() As Integer
        Set(ByVal pa_var As Integer)
            m_UserID = pa_var
        End Set
    End Property
    Public WriteOnly Property UserS() As String
        Set(ByVal pa_var As String)
            m_UserS = pa_var
        End Set
    End Property

    Private Sub frmInvViewStock_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        ' The shortfall is never negative: OrderQty 10 and stockQty 4 give 6, while OrderQty 3 and
        ' stockQty 5 give 0.
        If OrderQty - stockQty < 0 Then
            useQty = 0
        Else
            useQty = OrderQty - stockQty
        End If

        'retrieve stock availability if any
        LoadStoreLocations()
        ' Locations load before this check, so the stock label is filled even when no reservation
        ' is needed.
        If useQty = 0 Then
            MessageBox.Show("No reservation required", "Reserve Stock Function", MessageBoxButtons.OK, MessageBoxIcon.Information)
            btnAllocate.Enabled = False
            Exit Sub
        End If

        loadJobDetails()

        toolTips()

    End Sub

    Private Sub toolTips()

        Dim ToolTip1 As New ToolTip()
        ToolTip1.ShowAlways = True
        'Set up the delays for the ToolTip.
        ToolTip1.AutoPopDelay = 5000
        ToolTip1.InitialDelay = 500

    End Sub

#Region "Load Locations grid"

    ''' <summary>
    ''' Returns True once the grid and combo are filled, and False when the item has no locations or
    ''' the call fails, after logging through WriteMsg.
    ''' </summary>
    Public Function LoadStoreLocations() As Boolean

        Dim i As Integer
        Dim lf As Integer
        Dim LocTypeID As Integer
        Dim dtCombo As DataTable
        Dim proxy As IInventoryForm

        Try
            Cursor.Current = Cursors.WaitCursor

            lf = 1

            freeStock = 0

            dtItemLocation.Clear()

            ComboBox1.Items.Clear()

            ' GetObject only builds a remoting proxy; nothing crosses the network until a method
            ' on it is called.
            proxy = CType(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)

            ' The result replaces the table cleared above rather than adding to it.
            dtItemLocation = proxy.loadLocations(m_UserID, m_UserS, m_ItemNumber, lf, LocTypeID, 0, 0).Copy

            'strip out non stock locations
            dtCombo = New DataTable
            ' Clone copies the schema without rows, so ImportRow can add matching rows below.
            dtCombo = dtItemLocation.Clone()

            If dtItemLocation.Rows.Count = 0 Then
                ComboBox1.Items.Clear()
                MessageBox.Show("No locations have been defined for this item.", "Reserve Stock Function", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                cancel = True
                Return False
            End If

            For Each Row As DataRow In dtItemLocation.Rows
                ' Only type-1 rows count as free stock. For example, type-1 rows of 5 and 3 plus a
                ' type-2 row of 7 show "Stock: 8".
                If Row("LocationTypeID") = 1 Then
                    freeStock += Row("Qty")
                    dtCombo.ImportRow(Row)

                End If
            Next

            lblStockAvailibility.Text = " Stock: " & CStr(freeStock)

            For i = 0 To dtCombo.Rows.Count - 1
                ComboBox1.Items.Add(dtCombo.Rows(i).Item("FullLocation"))
            Next

            ' The first stock location is preselected so the combo is not left blank.
            If ComboBox1.Items.Count > 0 Then
                ComboBox1.SelectedIndex = 0
            End If

            LoadStoreLocations = True

        Catch ex As Exception

            Dim strMessage As String = Me.Text & " , Error  - unable to load stock records for this item."
            WriteMsg(strMessage, ex.Message, True)

            Return False

        End Try

    End Function

#End Region

#Region "Load Job Details"

    ''' <summary>
    ''' Fetches the job's rows and shows fields from the first; with no rows, allocation is
    ''' disabled.
    ''' </summary>
    Public Function loadJobDetails() As Boolean
        Try

            Dim dtStock As New DataTable
            Cursor.Current = Cursors.WaitCursor


            Dim proxy As IplanningUpdates
            proxy = CType(Activator.GetObject(GetType(IplanningUpdates), locationURI), IplanningUpdates)

            dtStock = proxy.loadJobNoDetails(JobNo, m_UserID, m_UserS).Copy


            If dtStock.Rows.Count = 0 Then
                MessageBox.Show("No back order exists for this order line", "Reserve Stock Function", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                btnAllocate.Enabled = False
                Return False
            End If

            ' Shows the shortfall still to reserve, not the full order quantity.
            lblOrderQty.Text = "Order Qty: " & CStr(useQty)

            lblStatus.Text = dtStock.Rows(0).Item("Status")
            lblBuildBuy.Text = dtStock.Rows(0).Item("BuildBuy")
            lblAckDate.Text = "Ack: " + dtStock.Rows(0).Item("AckDate")
            lblSource.Text = "Source: " + dtStock.Rows(0).Item("Source")

            Return True

        Catch ex As Exception
            Dim strMessage As String = Me.Text & " , Error  - unable to verify back order status"
            WriteMsg(strMessage, ex.Message, True)

            Return False

        End Try
    End Function

#End Region

    ''' <summary>
    ''' This button closes the dialog with OK whether or not anything was reserved.
    ''' </summary>
    Private Sub cmdOKCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnOKCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnAllocate_Click_1(sender As Object, e As EventArgs) Handles btnAllocate.Click

        If cancel = True Then
            Exit Sub
        End If

        'check reserve values
        If OrderQty <= stockQty Then
            Exit Sub
        End If
        'check use values
        If useQty > OrderQty - stockQty Then
            Exit Sub
        End If

        Dim respDIA As String = MessageBox.Show("Reserve this Qty?", "Reserve Stock Function", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If respDIA = vbOK Then
            ' Free stock is only checked after the user confirms.
            If freeStock = 0 Then
                MsgBox("No free stock is available", MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub
            End If

            Cursor.Current = Cursors.WaitCursor

            Dim proxy As IplanningUpdates

            Try

                proxy = CType(Activator.GetObject(GetType(IplanningUpdates), locationURI), IplanningUpdates)
                ' The whole shortfall is requested; the location picked in the combo is not
                ' passed.
                proxy.saFunction(JobNo, JobNo, m_ItemNumber, useQty, m_UserID, m_UserS)

                ' On a modal form, setting DialogResult to OK closes it, while None on failure
                ' keeps it open.
                Me.DialogResult = System.Windows.Forms.DialogResult.OK

            Catch ex As Exception

                Me.DialogResult = Windows.Forms.DialogResult.None

                Dim strMessage As String = Me.Text & " , Error  - unable to use stock"
                WriteMsg(strMessage, ex.Message, True)


            End Try

        End If

    End Sub

    Private Sub txtAllocateQty_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)

    End Sub

End Class
