' Lists the stock back-order lines for one item and lets the user allocate a quantity to one of
' them. The caller sets ItemNumber, OrderQty, PurchaseOrder and UserS before showing the form. On
' load, the lines come from a remote planning service, and each line with enough free quantity is
' flagged. The allocate button confirms the choice, checks the free quantity again and sends the
' update to the same service. It then records the allocation locally and closes with OK, while
' Cancel sets the public cancel flag instead.
Imports rem_gen
Public Class frmStockOrdersAllocationDLG


    Dim dtOrderLines As New DataTable
    Dim loadpage As Integer
    Dim m_UserID As Integer
    Dim m_UserS As String

    Public ItemNumber As String
    Public OrderQty As Integer
    Public PurchaseOrder As String
    Public cancel As Boolean = False

#Region "Stock Location"
    Dim locationURI As String = _
   My.Settings.ConnectProtocol.ToString _
   & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString _
   & "/SrvMgr"

#End Region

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

    Private Sub frmStockOrdersAllocationDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Centres the form on the primary screen, e.g. a width of 1920 and a form of 800 give Left
        ' 560.
        Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2


        loadlines()


    End Sub

    Private Sub loadlines()

        Try
            ' Activator.GetObject only builds a remoting proxy; the server is first contacted by
            ' the method call below.
            Dim myPorts As IplanningUpdates = CType(Activator.GetObject( _
            GetType(IplanningUpdates), _
            locationURI), _
            IplanningUpdates)

            ' Copy gives the form its own table, so local edits to Allocated change only this
            ' copy.
            dtOrderLines = myPorts.loadStockOrderAllocations(ItemNumber, My.Settings.UserID, m_UserS).Copy
            dgOnOrder.DataSource = dtOrderLines
            setCaptionText()

            ' An empty result replaces the row caption with a red notice, and the quantity check
            ' is skipped.
            If dtOrderLines.Rows.Count = 0 Then
                dgOnOrder.CaptionForeColor = Color.Red
                dgOnOrder.CaptionText = "No stock back orders for this item exist"
                Exit Sub
            End If

            ' Free quantity is OrderQty minus Allocated, e.g. 10 minus 4 leaves 6, so a passed
            ' quantity of 6 or less puts the "Available" error marker on JobNo.
            For intCount As Integer = 0 To dtOrderLines.Rows.Count - 1
                'tests if passed qty is less then available allocation.
                If dtOrderLines.Rows(intCount).Item("OrderQty") - dtOrderLines.Rows(intCount).Item("Allocated") >= OrderQty Then
                    dtOrderLines.Rows(intCount).SetColumnError("JobNo", "Available for reservation")
                End If
            Next
        Catch ex As Exception
            Dim strMsg As String = Me.Text & " , Error  - unable to load lines "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub

    Private Sub setCaptionText()
        ' CurrentRowIndex is -1 when no row is current, which gives "Row 0 of n".
        Dim currentRow As Integer = dgOnOrder.CurrentRowIndex
        dgOnOrder.CaptionText = "Row " & currentRow + 1 & " of " & dtOrderLines.Rows.Count.ToString
    End Sub

    Private Sub dgOnOrder_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgOnOrder.Click
        setCaptionText()
    End Sub

    Private Sub cmdUpdateSupplierDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdateSupplierDetails.Click

        ' A zero quantity means nothing to allocate, including after a successful allocation,
        ' since that resets OrderQty.
        If OrderQty = 0 Then
            Exit Sub
        End If
        Dim CurrentRow As Integer = dgOnOrder.CurrentRowIndex
        If CurrentRow < 0 Then Exit Sub
        Dim intState As String = MessageBox.Show("Allocate JobNo  to Stock JobNo " + dtOrderLines.Rows(CurrentRow).Item("JobNo") + " ?", "JobNo: " & PurchaseOrder, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If intState = Windows.Forms.DialogResult.OK Then
            ' Applies the same free-quantity rule used to flag rows, so an unflagged line is
            ' refused here.
            If dtOrderLines.Rows(CurrentRow).Item("OrderQty") - dtOrderLines.Rows(CurrentRow).Item("Allocated") >= OrderQty Then
                Try
                    Dim myPorts As IplanningUpdates = CType(Activator.GetObject( _
                    GetType(IplanningUpdates), _
                    locationURI), _
                    IplanningUpdates)
                    myPorts.StockOrderAllocationsupdate(PurchaseOrder, dtOrderLines.Rows(CurrentRow).Item("JobNo"), My.Settings.UserID, m_UserS)
                    ' Mirrors the server update in the local row, and AcceptChanges leaves the row
                    ' unmodified.
                    dtOrderLines.Rows(CurrentRow).Item("Allocated") = dtOrderLines.Rows(CurrentRow).Item("Allocated") + OrderQty
                    dtOrderLines.AcceptChanges()
                    ' Zeroing blocks a second allocation, and setting DialogResult closes the
                    ' modal form with OK for the caller.
                    OrderQty = 0
                    DialogResult = Windows.Forms.DialogResult.OK
                Catch ex As Exception
                    Dim strMsg As String = Me.Text & " , Error  - unable to update stock order allocation "
                    ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
                End Try
            Else
                MsgBox("Order qty greater then then available qty", MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub
            End If
        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' The flag lets the caller tell an explicit cancel apart from other ways of closing.
        cancel = True
        Me.Close()
    End Sub

    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        Dim objCopyTo As New pmsPrintFunctions.CopyToClipBoard
        ' Copies whichever table is bound to the grid at the time of the click.
        Clipboard.SetDataObject(objCopyTo.CopyToClipBoard(CType(dgOnOrder.DataSource, DataTable)), True)
    End Sub

    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click

        Dim objCopyToExcel As New pmsPrintFunctions.ExcelPrintData
        objCopyToExcel.CopyToExcel(dtOrderLines, "")
    End Sub

End Class
