Imports System.Data
Imports rem_gen
Imports landetor
Imports SharedFunctions
Imports pmsPrintFunctions

''' <summary>
''' Dialog that lists the alternate suppliers of one item, lets the user browse them, edit lead
''' time, price, ship method and minimum quantity, and hands the chosen supplier back through its
''' public fields. The caller sets the write-only properties and, if it wants a supplier
''' preselected, AccountID and UnitPrice, before the form loads.
''' </summary>
Public Class frmInvAltSuppliersDLG
    Dim m_UserID As Integer
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + CStr(My.Settings.ConnectPort) + "/SrvMgr"
    ''' <summary>
    ''' Supplier rows for the item; the grid displays this table, and every handler reads and writes
    ''' the current row here by index.
    ''' </summary>
    Dim dtIndex As New DataTable
    ''' <summary>
    ''' Tracks the current row of dtIndex; the Previous and Next buttons move this position and the
    ''' grid follows it.
    ''' </summary>
    Private WithEvents bmbContracts As BindingManagerBase

    Dim m_ItemNumber As String
    Dim m_UserS As String
    Dim m_ItemDesc As String

    ''' <summary>
    ''' Result fields read by the caller; they are filled from the selected row only when Update or
    ''' Set As Current succeeds. On entry AccountID and UnitPrice double as the supplier to
    ''' preselect.
    ''' </summary>
    Public AccountID As Integer
    Public AccountName As String
    Public LeadTimeBuy As Integer
    Public UnitPrice As Decimal
    Public ShipMethodID As Integer
    Public ContractNo As String
    Public CurrencySymbol As String
    Public MinQty As Integer
    Public ConversionRate As Decimal

    ''' <summary>
    ''' Set only by the Cancel button, which still returns OK, so the caller must test this flag to
    ''' tell a cancel from a choice.
    ''' </summary>
    Public Cancel As Boolean = False


    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            m_UserID = Value
        End Set
    End Property

    Public WriteOnly Property ItemNumber() As String
        Set(ByVal Value As String)
            m_ItemNumber = Value
        End Set
    End Property
    Public WriteOnly Property ItemDesc() As String
        Set(ByVal Value As String)
            m_ItemDesc = Value
        End Set
    End Property

    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property


    ''' <summary>
    ''' Ship methods load before suppliers so the combo already has its list when setTextPosition
    ''' assigns SelectedValue.
    ''' </summary>
    Private Sub frmInvAltSuppliersDLG_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Centres the dialog on the primary screen.
        Left = (Screen.PrimaryScreen.Bounds.Width - Width) / 2
        Top = (Screen.PrimaryScreen.Bounds.Height - Height) / 2

        Me.Text = "Supplier listing for: " + m_ItemNumber + "  " + m_ItemDesc

        Call loadoeAttributes()
        ' On a load failure the form stays open with an empty list and no row is positioned.
        If Not loadAltSuppliers() Then Exit Sub

        Dim g As Integer
        ' Preselects the first row matching both the caller's account and its price; for example
        ' AccountID 12 with UnitPrice 3.5 found at row 2 sets the position to 2. With no match the
        ' position stays on the first row.
        If AccountID > 0 Then
            For g = 0 To (dtIndex.Rows.Count - 1)
                If AccountID = dtIndex.Rows(g)("AccountID") And UnitPrice = dtIndex.Rows(g)("UnitPrice") Then
                    bmbContracts.Position = g
                    Exit For
                End If
            Next
        End If


        setTextPosition()
    End Sub
    Private Sub loadoeAttributes()
        Try
            'add a DL of the databet in the form load.
            Dim pobjListing As Iadministration
            pobjListing = CType(Activator.GetObject(GetType(rem_gen.Iadministration), locationURI), rem_gen.Iadministration)
            Dim ds As DataSet
            ds = New DataSet
            ' Ship methods are taken from the second table of the returned DataSet.
            ds = pobjListing.oeAttributesload(My.Settings.UserID, m_UserS).Copy

            cmbDefaultShipMethod.DisplayMember = "ShipMethod"
            cmbDefaultShipMethod.ValueMember = "ShipMethodID"
            cmbDefaultShipMethod.DataSource = ds.Tables(1)

        Catch Ex As Exception
            Dim strEx As String = Me.Text + " , " + "Error  - unable to read ship methods. "
            ErrorMsgWrite.WriteMsg(strEx, Ex.Message, True)
        End Try

    End Sub
    Private Function loadAltSuppliers() As Boolean
        Try
            Dim Pobj As IpurchasingOrders = CType(Activator.GetObject(GetType(rem_gen.IpurchasingOrders), locationURI), rem_gen.IpurchasingOrders)
            ' A copy of the server table is kept, so local edits to dtIndex do not touch the
            ' object the proxy returned.
            dtIndex = CType(Pobj.loadAltSuppliers(m_ItemNumber, My.Settings.UserID, m_UserS), DataTable).Copy
            bmbContracts = Me.BindingContext(dtIndex)

            ' Hidden columns stay out of the grid but remain in each row, where setTextPosition
            ' and the buttons read them.
            dtIndex.Columns("TransactionID").ColumnMapping = MappingType.Hidden
            dtIndex.Columns("ShipMethodID").ColumnMapping = MappingType.Hidden
            dtIndex.Columns("CurrencySymbol").ColumnMapping = MappingType.Hidden
            dtIndex.Columns("ConversionRate").ColumnMapping = MappingType.Hidden

            dgAlternateSuppliers.DataSource = dtIndex 'from dgreports property of dg
        Catch Ex As Exception
            Dim strEx As String = Me.Text + " , " + "Error  - unable to load Alternate Suppliers.  "
            ErrorMsgWrite.WriteMsg(strEx, Ex.Message, True)
            ' Rebinds to whatever dtIndex holds, possibly an empty table, so the navigation
            ' buttons still have a binding manager after a failure.
            bmbContracts = Me.BindingContext(dtIndex)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Refreshes the edit boxes, ship method combo and caption from the grid's current row; every
    ''' navigation handler calls it after the position changes.
    ''' </summary>
    Private Sub setTextPosition()
        ' Boxes are cleared first so values from the previous row do not linger when there are no
        ' rows or a read fails.
        clearText()
        Try
            ' The grid row index is used directly as the dtIndex row index, which relies on the
            ' grid showing the table unsorted.
            Dim position As Integer = dgAlternateSuppliers.CurrentRowIndex
            If position >= 0 Then dgAlternateSuppliers.Select(position)

            ' A current row index of -1 means the table has no rows.
            If position < 0 Then
                dgAlternateSuppliers.CaptionForeColor = Drawing.Color.DarkRed
                dgAlternateSuppliers.CaptionText = "No suppliers associated with this item"
                Exit Sub
            End If


            ' ******** the following 4 lines extract the lead time and unit price from the 1) the dg the 2) the parent form *************
            txtLeadTimePurch.Text = dtIndex.Rows(position)("LeadTime")

            Dim g As Decimal = dtIndex.Rows(position)("UnitPrice")
            ' Four decimal places; for example 12.5 shows as "12.5000", and 0.5 as ".5000" because
            ' the leading # places are optional.
            txtUnitPricePurch.Text = Format(g, "####.0000")

            ' Overwrites the public CurrencySymbol while browsing, before any supplier is chosen.
            CurrencySymbol = dtIndex.Rows(position)("CurrencySymbol")
            cmbDefaultShipMethod.SelectedValue = dtIndex.Rows(position)("ShipMethodID")
            txtMinQty.Text = dtIndex.Rows(position)("MinQty")

            dgAlternateSuppliers.CaptionText = "Selected Supplier: " + dtIndex.Rows(position)("Supplier") + "  Unit Price: " + CurrencySymbol + " " + Format(dtIndex.Rows(position)("UnitPrice"), "#####.0000")
            lblUnitPrice.Text = "Unit Price " + dtIndex.Rows(position)("CurrencySymbol")

        Catch Ex As Exception
            Dim strEx As String = Me.Text + " , " + "Error  - unable to read Alternate Suppliers. "
            ErrorMsgWrite.WriteMsg(strEx, Ex.Message, True)
        End Try
    End Sub

    Private Sub clearText()
        txtLeadTimePurch.Text = ""
        txtUnitPricePurch.Text = ""
        txtMinQty.Text = ""
    End Sub

    Private Sub cmdContractPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevious.Click
        Dim position As Integer = dgAlternateSuppliers.CurrentRowIndex
        ' The highlight is removed before moving; otherwise the old row would stay highlighted
        ' beside the new one.
        If position >= 0 Then dgAlternateSuppliers.UnSelect(position)
        ' The binding manager keeps the position within the rows, so Previous on the first row
        ' stays there.
        bmbContracts.Position -= 1
        setTextPosition()
    End Sub
    Private Sub cmdContractNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Dim position As Integer = dgAlternateSuppliers.CurrentRowIndex
        If position >= 0 Then dgAlternateSuppliers.UnSelect(position)
        bmbContracts.Position += 1
        setTextPosition()
    End Sub
    Private Sub dgAlternateSuppliers_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgAlternateSuppliers.Click
        ' Responds to mouse clicks
        setTextPosition()
    End Sub

    Private Sub cmdUpdateSupplierDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateItemdetails.Click
        ' Cleared first so this button closes the dialog only when validation and the server
        ' update both succeed.
        Me.DialogResult = Windows.Forms.DialogResult.None
        ErrorProvider1.SetError(txtLeadTimePurch, "")
        ErrorProvider1.SetError(txtUnitPricePurch, "")
        ErrorProvider1.SetError(txtMinQty, "")

        ' Checks run in order lead time, minimum quantity, price; the first failure marks its box
        ' and stops.
        If Not WholeNumber.valid(txtLeadTimePurch.Text) Then
            ErrorProvider1.SetError(txtLeadTimePurch, "Enter a whole number. e.g.(1,2,3..)")
            Exit Sub
        End If

        If Not WholeNumber.valid(txtMinQty.Text) Then
            ErrorProvider1.SetError(txtMinQty, "Enter a whole number. e.g.(1,2,3..)")
            Exit Sub
        End If

        If Not verifyDecimal.valid(txtUnitPricePurch.Text) Then
            ErrorProvider1.SetError(txtUnitPricePurch, "Price must be entered in a ##.00 format.")
            Exit Sub
        End If

        Dim position As Integer = bmbContracts.Position
        If position < 0 Then Exit Sub

        Try
            Dim robjinvStkUpdate As IinvStkReOrder = CType(Activator.GetObject(GetType(rem_gen.IinvStkReOrder), locationURI), rem_gen.IinvStkReOrder)
            ' The server row is identified by the hidden TransactionID; the price is passed as the
            ' entered text.
            robjinvStkUpdate.updateSupp(dtIndex.Rows(position)("TransactionID"), CInt(txtLeadTimePurch.Text), txtUnitPricePurch.Text, cmbDefaultShipMethod.SelectedValue, CInt(txtMinQty.Text), My.Settings.UserID, m_UserS)

            ' Mirrors the saved values into the local row so the grid matches the server without a
            ' reload.
            dtIndex.Rows(position)("LeadTime") = txtLeadTimePurch.Text
            dtIndex.Rows(position)("UnitPrice") = txtUnitPricePurch.Text
            dtIndex.Rows(position)("ShipMethodID") = cmbDefaultShipMethod.SelectedValue
            dtIndex.Rows(position)("MinQty") = txtMinQty.Text
            ' Marks the edited row as unchanged, since it now matches the server.
            dtIndex.AcceptChanges()

            ' Copies the whole selected row into the result fields for the caller.
            AccountID = dtIndex.Rows(position)("AccountID")
            AccountName = dtIndex.Rows(position)("Supplier")
            LeadTimeBuy = dtIndex.Rows(position)("LeadTime")
            UnitPrice = dtIndex.Rows(position)("UnitPrice")
            ShipMethodID = dtIndex.Rows(position)("ShipMethodID")
            CurrencySymbol = dtIndex.Rows(position)("CurrencySymbol")
            ContractNo = dtIndex.Rows(position)("ContractNo")
            MinQty = dtIndex.Rows(position)("MinQty")
            ConversionRate = dtIndex.Rows(position)("ConversionRate")

            dgAlternateSuppliers.CaptionText = ("Select Supplier: " + AccountName + "  LeadTime: " + LeadTimeBuy.ToString + "  Unit Price: " + UnitPrice.ToString + "  " + dtIndex.Rows(position)("CurrencySymbol"))

        Catch Ex As Exception
            Dim strEx As String = Me.Text + " , " + "Error  - unable to update default supplier details. "
            Dim x As New ErrorMsgWrite
            ErrorMsgWrite.WriteMsg(strEx, Ex.Message, True)
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End Try

        ' Reached only after a successful update; OK closes the dialog.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Chooses the current row without saving to the server: edits go into the local row only, and
    ''' the minimum quantity box is neither validated nor copied.
    ''' </summary>
    Private Sub cmdSetAsCurrent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetAsCurrent.Click
        ' Set to OK up front; each failed check below resets it to None so the dialog stays open.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ErrorProvider1.SetError(txtLeadTimePurch, "")
        ErrorProvider1.SetError(txtUnitPricePurch, "")

        If Not WholeNumber.valid(txtLeadTimePurch.Text) Then
            ErrorProvider1.SetError(txtLeadTimePurch, "Enter a whole number. e.g.(1,2,3..)")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        If Not verifyDecimal.valid(txtUnitPricePurch.Text) Then
            ErrorProvider1.SetError(txtUnitPricePurch, "Price must be entered in a ##.00 format.")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        ' A negative position means there is no row to choose.
        Dim position As Integer = bmbContracts.Position
        If position < 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            dtIndex.Rows(position)("LeadTime") = txtLeadTimePurch.Text
            dtIndex.Rows(position)("UnitPrice") = txtUnitPricePurch.Text
            dtIndex.Rows(position)("ShipMethodID") = cmbDefaultShipMethod.SelectedValue
            ' ************  getting values back to main screen *************
            AccountID = dtIndex.Rows(position)("AccountID")
            AccountName = dtIndex.Rows(position)("Supplier")
            LeadTimeBuy = dtIndex.Rows(position)("LeadTime")
            UnitPrice = dtIndex.Rows(position)("UnitPrice")
            ShipMethodID = dtIndex.Rows(position)("ShipMethodID")
            CurrencySymbol = dtIndex.Rows(position)("CurrencySymbol")
            ContractNo = dtIndex.Rows(position)("ContractNo")
            MinQty = dtIndex.Rows(position)("MinQty")
            ConversionRate = dtIndex.Rows(position)("ConversionRate")
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncancel.Click
        Cancel = True
        ' Returns OK like a real choice; the Cancel flag is the only difference.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        Dim CopyToClipBoard As New pmsPrintFunctions.CopyToClipBoard
        ' Passing True keeps the copied data on the clipboard after the application exits.
        Clipboard.SetDataObject(CopyToClipBoard.CopyToClipBoard(dtIndex), True)
    End Sub

    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        Dim Print2Excel As New pmsPrintFunctions.ExcelPrintData
        ' Exports the full supplier table, hidden columns included in what is passed.
        Print2Excel.CopyToExcel(dtIndex, "")
    End Sub

End Class
