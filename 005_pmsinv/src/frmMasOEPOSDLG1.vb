' Runs a point-of-sale payment dialog for order lines handed in by the caller. It prices the
' lines, builds tax rows and totals, and takes cash and card payments into a local table. It then
' saves the order and its ledger postings through remote services and prints a sales receipt. The
' caller sets the write-only properties and public fields before showing the form. Load builds the
' table schemas, loads bank accounts, ship methods and taxes, and restores per-user settings from
' the registry. netValue, totalTax and the delivery charge text feed totals(), which sets the
' shared field total that every payment is checked against, and the settings are written back to
' the registry when the form closes.
Imports System.Drawing.Printing
Imports SharedFunctions
Public Class frmMasOEPOSDLG1
    Private m_UserID As Integer
    Private m_UserS As String
    ''' <summary>
    ''' Holds a reference to the caller's line table, not a copy. Pricing, tax, save and print read
    ''' UnitPrice, OrderQty, ItemDiscount, TaxCodeID, ItemNumber, Description, UnitDescription and
    ''' UnitQty from it. The form also writes back into it: it rounds UnitPrice, fills WorkOrder,
    ''' and zeroes an invalid TaxCodeID.
    ''' </summary>
    Private m_dtLines As New DataTable
    Private m_AccountName As String
    ''' <summary>
    ''' Preselects the ship method in loadWorkOrderTypes, so it has to be set before the form loads.
    ''' </summary>
    Public ShipMethodID As Integer
    Private Per As New Permissions

    ''' <summary>
    ''' Table 1 must list ship methods with ShipMethodID, ShipMethod and StdCharge. The code reads
    ''' Rows(cmbShipMethod.SelectedIndex), so row order must match the combo order.
    ''' </summary>
    Public dsoeAttributesCache As New DataSet

    Private locationURI As String = (My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString _
            + ":" + My.Settings.ConnectPort.ToString + "/" + "SrvMgr")

    ''' <summary>
    ''' Default customer tax code. getTaxes looks it up in dtCodes, and its tax row is kept at index
    ''' 0 of dtInvoiceTaxCodes.
    ''' </summary>
    Public taxCodeID As Integer
    Public CurrencySymbol As String
    Public m_AccountID As Integer
    Public CurrencyID As Integer
    ''' <summary>
    ''' Multiplies a ship method's StdCharge into the order currency. The bank and tax postings
    ''' divide by it to convert back, for example 120.00 at a rate of 1.2 posts as 100.00.
    ''' </summary>
    Public ConversionRate As Decimal

    Private m_addressID As Integer
    Private mth As String = ""
    ''' <summary>
    ''' Payments taken so far, newest first. paid() sums its Paid column, and cmdReset clears it.
    ''' </summary>
    Private dtTrn As New DataTable
    ''' <summary>
    ''' lp counts item rows printed so far across pages, and pc is the page counter. printSN resets
    ''' both before each print job.
    ''' </summary>
    Private lp As Integer
    Private pc As Integer
    Private salesOrderID As String
    ''' <summary>
    ''' Tax code master rows with TaxCodeID, TaxCode, TaxRate and TaxShipping. It is searched by
    ''' position through taxCodeRowIndex.
    ''' </summary>
    Public dtCodes As New DataTable
    ''' <summary>
    ''' Row index in dtCodes of the default tax code, set by getTaxes.
    ''' </summary>
    Public tx As Integer
    ''' <summary>
    ''' Computed tax rows for this invoice, rebuilt by getTaxes: the default code first, then the
    ''' additional customer codes, then one row per line that has its own code. Bound to
    ''' cmbAddTaxes, summed by totalTax, posted by slLedgerPaymentDB.
    ''' </summary>
    Public dtInvoiceTaxCodes As New DataTable
    Private dtDefaultCodes_Additional As New DataTable
    ''' <summary>
    ''' Set to 0 by loadIndex and to 1 at the end of Load. The delivery charge and ship method
    ''' handlers exit while it is 0, so control changes made during loading do not trigger
    ''' recalculation.
    ''' </summary>
    Private lf As Integer
    ''' <summary>
    ''' Row index in dtBadr of the company Sales address, set by loadAddresses and read by the
    ''' receipt header.
    ''' </summary>
    Private csales As Integer
    Private dtBadr As New DataTable
    ''' <summary>
    ''' Customer addresses supplied by the caller. slDel searches them by AddressID to find the
    ''' delivery address printed on the receipt.
    ''' </summary>
    Public dtCadr As New DataTable
    ''' <summary>
    ''' Balance and balPrefix are only printed on the receipt's last page, with no arithmetic done
    ''' on them.
    ''' </summary>
    Public Balance As Decimal
    Public balPrefix As String = ""
    ''' <summary>
    ''' Net plus delivery plus tax as last computed by totals(). Payment caps, the pay box and the
    ''' postings all read it.
    ''' </summary>
    Private total As Decimal
    ''' <summary>
    ''' Row 0 is a "No Bank Account Selected" placeholder with AccountID 0, followed by bank
    ''' accounts in the same order as cmbBankAccount. A combo index therefore picks the AccountID
    ''' used for the bank posting.
    ''' </summary>
    Private dtGLBankFilter As New DataTable
    ''' <summary>
    ''' Account index fetched once from the server and reused on later loadIndex calls.
    ''' </summary>
    Private dtIndex As New DataTable

#Region "Load Data"
    ''' <summary>
    ''' These write-only values are stored for Load, save and print to read, so the caller must set
    ''' them before showing the form.
    ''' </summary>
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
    Public WriteOnly Property AddressID() As Integer
        Set(ByVal Value As Integer)
            m_addressID = Value
        End Set
    End Property
    Public WriteOnly Property AccountID() As Integer
        Set(ByVal Value As Integer)
            m_AccountID = Value
        End Set
    End Property
    Public WriteOnly Property AccountName() As String
        Set(ByVal Value As String)
            m_AccountName = Value
        End Set
    End Property

    Public WriteOnly Property Lines() As DataTable
        Set(ByVal Value As DataTable)
            m_dtLines = Value
        End Set
    End Property


    ''' <summary>
    ''' Order matters here. tableSchema creates the columns everything else writes. loadIndex fills
    ''' the bank combo before its saved index is restored. loadWorkOrderTypes sets the delivery
    ''' charge that getTaxes reads for shipping-taxed codes. getTaxes fills the tax rows that
    ''' totals() sums.
    ''' </summary>
    Private Sub frmMasOEPOSDLG1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Centres on the primary screen. For example, a 1920-wide screen and an 800-wide form give
        ' Left = 560.
        Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        tableSchema()

        loadIndex()

        loadWorkOrderTypes()

        getAddTaxes()

        getTaxes()

        totals()

        ' Default delivery time used when the registry has no saved value.
        txtHHMM.Text = "1200"

        ' Each saved setting is read in its own Try under the current user's key, so one missing
        ' or bad value does not stop the others from loading.
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OEpos1", True)

            If Not regKey Is Nothing Then
                txtHHMM.Text = CType(regKey.GetValue("hhmm", "1200"), String)
            End If
            regKey.Close()
        Catch ex As Exception
            txtHHMM.Text = "1200"
        End Try


        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OEpos1", True)

            If Not regKey Is Nothing Then
                txtNotes.Text = CType(regKey.GetValue("Notes", ""), String)
            End If
            regKey.Close()
        Catch ex As Exception
            txtNotes.Text = ""
        End Try

        cmbPrintCopies.SelectedItem = 1

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OEpos1", True)

            If Not regKey Is Nothing Then
                ' The stored value is whatever saveIndexes wrote from SelectedItem. If nothing
                ' ends up selected, the next line falls back to the first item.
                cmbPrintCopies.SelectedItem = regKey.GetValue("Copies", 1)
                regKey.Close()
            End If
            If cmbPrintCopies.SelectedIndex < 0 Then cmbPrintCopies.SelectedIndex = 0
        Catch ex As Exception
            cmbPrintCopies.SelectedItem = 1
        End Try

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OEpos1", False)

            If Not regKey Is Nothing Then
                ' The bank choice is stored as a combo index, not an account ID. An index past the
                ' end throws, the exception is swallowed, and the placeholder selected by
                ' loadIndex stays.
                Dim bankValue As Object = regKey.GetValue("bankaccount", 0)
                regKey.Close()
                cmbBankAccount.SelectedIndex = CType(bankValue, Integer)
            End If
        Catch ex As Exception

        End Try

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OEpos1", False)

            If Not regKey Is Nothing Then
                Dim cardValue As Object = regKey.GetValue("cardtype", 0)
                regKey.Close()
                cmbCardType.SelectedIndex = CType(cardValue, Integer)
            End If
        Catch ex As Exception

        End Try

        ' Prefills the pay box with the amount still due. For example, total 120.00 with nothing
        ' paid shows "120.00". The "####.00" pattern drops the leading zero, so 0.50 shows as
        ' ".50".
        txtValue.Text = Format((total - paid()), "####.00")

        ' Loading is finished, so the delivery charge and ship method handlers may now
        ' recalculate.
        lf = 1
        toolTips()
    End Sub

    ''' <summary>
    ''' Loads the extra tax codes for this customer as a detached copy. If the call fails, the error
    ''' is logged and the table keeps its previous rows, so getTaxes adds no additional codes.
    ''' </summary>
    Private Sub getAddTaxes()
        Try
            Dim dsGet As New glGetData
            dtDefaultCodes_Additional = dsGet.AdditionalTaxes(m_AccountID, 3, My.Settings.UserID, m_UserS).Copy
        Catch ex As Exception
            Dim ErrorMessage As String = Me.Text + ",  Error - unable to load additional customer taxes "
            ErrorMsgWrite.WriteMsg(ErrorMessage, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Tooltips are set up on every load, with a 0.5 s delay before showing and 5 s on screen.
    ''' </summary>
    Private Sub toolTips()
        Dim ToolTip1 As New System.Windows.Forms.ToolTip()
        ToolTip1.ShowAlways = True
        ToolTip1.AutoPopDelay = 5000
        ToolTip1.InitialDelay = 500

        ToolTip1.SetToolTip(lblTotal, "Pay amount ")
        ToolTip1.SetToolTip(lbltotalTax, "Tax charged - calculated")
        ToolTip1.SetToolTip(lblDelCharge, "Default delivery charge applies - updateable")
        ToolTip1.SetToolTip(lblTotal, "Total invoice value - calculated")
        ToolTip1.SetToolTip(lblNetValue, "Net - calculated")
        ToolTip1.SetToolTip(lblDiscount, "Total discount - calculated")
        ToolTip1.SetToolTip(lblShipMethod, "Customer default ship method")
        ToolTip1.SetToolTip(Label22, "Delivery date hhmm component")
        ToolTip1.SetToolTip(cmbAddTaxes, "Default customer tax codes")
    End Sub

    ''' <summary>
    ''' Recomputes the displayed figures and the shared total. For example, net 100.00, delivery
    ''' 5.00 and tax 21.00 give total 126.00. A delivery charge that fails verifyDecimal counts as
    ''' 0, and a valid one is rounded to two places through Format first.
    ''' </summary>
    Private Sub totals()
        lblNetValue.Text = "Net: " + Format((netValue()), "####.00")
        lblDiscount.Text = "Discount: " + Format((discount()), "####.00")

        Dim deliveryCharge As Decimal
        If verifyDecimal.valid(txtDeliveryCharge.Text) Then deliveryCharge = CDec((Format(CDec((txtDeliveryCharge.Text)), "####.00")))

        total = netValue() + deliveryCharge + totalTax()
        lblTotal.Text = "Total " + CurrencySymbol + " " + Format((total), "####.00")

        lbltotalTax.Text = "Tax: " + Format((totalTax()), "####.00")
    End Sub

    ''' <summary>
    ''' Called once from Load. Adding the same column names a second time would throw a
    ''' duplicate-column exception.
    ''' </summary>
    Private Sub tableSchema()
        dtTrn.Columns.Add("PayMethod", GetType(System.String))
        dtTrn.Columns.Add("CCType", GetType(System.String))
        dtTrn.Columns.Add("CCNo", GetType(System.String))
        dtTrn.Columns.Add("CName", GetType(System.String))
        dtTrn.Columns.Add("ValidFrom", GetType(System.String))
        dtTrn.Columns.Add("ValidTo", GetType(System.String))
        dtTrn.Columns.Add("AuthNo", GetType(System.String))
        dtTrn.Columns.Add("TotalValue", GetType(System.Decimal))
        dtTrn.Columns.Add("Paid", GetType(System.Decimal))
        dtTrn.Columns.Add("CHQNo", GetType(System.String))
        dtTrn.Columns.Add("CMB", GetType(System.String))
        dtTrn.Columns.Add("CurrencyID", GetType(System.Int32))
        dtTrn.Columns.Add("Tax", GetType(System.Decimal))
        dtTrn.Columns.Add("Delivery", GetType(System.Decimal))

        dtInvoiceTaxCodes.Columns.Add("TaxShipping", GetType(System.Boolean))
        dtInvoiceTaxCodes.Columns.Add("Accum", GetType(System.Boolean))
        dtInvoiceTaxCodes.Columns.Add("Standard", GetType(System.Int32))
        dtInvoiceTaxCodes.Columns.Add("TaxCodeID", GetType(System.Int32))
        dtInvoiceTaxCodes.Columns.Add("TaxCode", GetType(System.String))
        dtInvoiceTaxCodes.Columns.Add("TaxRate", GetType(System.Decimal))
        dtInvoiceTaxCodes.Columns.Add("Tax", GetType(System.Decimal))
        dtInvoiceTaxCodes.Columns.Add("Total", GetType(System.String))
        dtInvoiceTaxCodes.Columns.Add("ReCalc", GetType(System.Int32))
        ' The combo shows each tax row's preformatted Total text, for example "VAT  Tax: 21.00".
        cmbAddTaxes.DisplayMember = "Total"
        cmbAddTaxes.DataSource = dtInvoiceTaxCodes

        dtGLBankFilter.Columns.Add("AccountID", GetType(System.Int32))
        dtGLBankFilter.Columns.Add("AccountName", GetType(System.String))
    End Sub

    ''' <summary>
    ''' Rounds each line's UnitPrice to two places in the caller's table, then sums price × qty × (1
    ''' − discount/100). For example, 9.999 becomes 10.00, and with qty 3 and 10% discount the line
    ''' adds 27.00. Per-line values are not rounded before summing; only the final sum is.
    ''' </summary>
    Private Function netValue() As Decimal
        Dim i As Integer, value As Decimal
        For i = 0 To m_dtLines.Rows.Count - 1
            m_dtLines.Rows(i)("UnitPrice") = Decimal.Round(m_dtLines.Rows(i)("UnitPrice"), 2)
            value += m_dtLines.Rows(i)("UnitPrice") * (m_dtLines.Rows(i)("OrderQty")) * (1 - (m_dtLines.Rows(i)("ItemDiscount") / 100))
        Next
        ' Commits the rounded prices so they do not appear as pending edits when the table is sent
        ' to prePaidInsert.
        m_dtLines.AcceptChanges()
        Return (Decimal.Round(value, 2))
    End Function

    ''' <summary>
    ''' Binds the ship method list and sets the delivery charge from the selected method's StdCharge
    ''' × ConversionRate, for example 4.50 at 1.2 gives 5.40. The charge is set here because the
    ''' SelectedIndexChanged handler skips its work while loading.
    ''' </summary>
    Private Sub loadWorkOrderTypes()
        Try
            cmbShipMethod.DisplayMember = "ShipMethod"
            cmbShipMethod.ValueMember = "ShipMethodID"
            cmbShipMethod.DataSource = dsoeAttributesCache.Tables(1)

            cmbShipMethod.SelectedValue = ShipMethodID

            txtDeliveryCharge.Text = Format((dsoeAttributesCache.Tables(1).Rows(cmbShipMethod.SelectedIndex)("StdCharge") * ConversionRate), "####.00")

        Catch ex As Exception
            Dim ErrorMessage As String = Me.Text + " , Error  - unable to read attributes "
            ErrorMsgWrite.WriteMsg(ErrorMessage, ex.Message, True)
        End Try
    End Sub
#End Region

#Region "Totals"
    ''' <summary>
    ''' Linear scan returning the first dtCodes row whose TaxCodeID matches. When there is no match,
    ''' or the scan throws, it shows a "Tax code not defined" box and returns -1, which getTaxes
    ''' tests for.
    ''' </summary>
    Private Function taxCodeRowIndex(taxCodeID As Integer) As Integer
        Try
            Dim i As Integer
            For i = 0 To dtCodes.Rows.Count - 1
                If dtCodes.Rows(i)("TaxCodeID") = taxCodeID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            Dim ErrorMessage As String = Me.Text + " , Error  - unable load rates"
            ErrorMsgWrite.WriteMsg(ErrorMessage, ex.Message, True)
        End Try
        MsgBox("Tax code not defined", MsgBoxStyle.OkOnly, Me.Text)
        Return -1
    End Function

    ''' <summary>
    ''' Total discount amount over all lines, qty × price × discount / 100, rounded once at the end.
    ''' For example, 3 × 10.00 at 10% gives 3.00. The result equals the gross value minus netValue
    ''' before rounding.
    ''' </summary>
    Private Function discount() As Decimal
        Dim i As Integer
        Dim val As Decimal

        For i = 0 To m_dtLines.Rows.Count - 1
            val += (m_dtLines.Rows(i)("OrderQty") * m_dtLines.Rows(i)("UnitPrice") * m_dtLines.Rows(i)("ItemDiscount")) / 100
        Next
        Return Decimal.Round(val, 2)
    End Function
    ''' <summary>
    ''' Sums the Tax column of the current tax rows. The local total hides the form field of the
    ''' same name.
    ''' </summary>
    Private Function totalTax() As Decimal
        Dim i As Integer
        Dim total As Decimal
        For i = 0 To dtInvoiceTaxCodes.Rows.Count - 1
            total += dtInvoiceTaxCodes.Rows(i)("Tax")
        Next
        Return Decimal.Round(total, 2)
    End Function
    ''' <summary>
    ''' Rebuilds all tax rows and returns their rounded sum. The base for the default and additional
    ''' codes is the discounted value of lines whose TaxCodeID is 0. For example, lines worth 100.00
    ''' at a 20% default rate with TaxShipping on and delivery 5.00 give (100 + 5) × 20% = 21.00.
    ''' </summary>
    Private Function getTaxes() As Decimal
        Try
            ' j is a Decimal that accumulates the tax of the additional codes added so far, for
            ' codes marked Accum.
            Dim i As Integer, j, lntot, lndiscount As Decimal
            For i = 0 To m_dtLines.Rows.Count - 1
                If m_dtLines.Rows(i)("TaxCodeID") = 0 Then
                    lndiscount = (m_dtLines.Rows(i)("UnitPrice") * m_dtLines.Rows(i)("OrderQty") * m_dtLines.Rows(i)("ItemDiscount")) / 100
                    lntot += ((m_dtLines.Rows(i)("UnitPrice") * m_dtLines.Rows(i)("OrderQty")) - lndiscount)
                End If
            Next

            ' Cleared before rebuilding, so repeated calls from the delivery charge handler do not
            ' duplicate rows.
            dtInvoiceTaxCodes.Clear()
            tx = taxCodeRowIndex(taxCodeID)
            ' With no default code the function returns 0 and leaves the tax table empty, so
            ' totals() shows no tax.
            If tx = -1 Then
                MessageBox.Show("Default customer tax code not found", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Function
            End If
            Dim nval As DataRow = dtInvoiceTaxCodes.NewRow
            Dim ntTotalVal As Decimal
            ' TaxShipping codes also tax the delivery charge. CDec here needs the charge text to
            ' be numeric, which the delivery charge handler checks before calling.
            If dtCodes.Rows(tx)("TaxShipping") Then
                ntTotalVal = lntot + CDec(txtDeliveryCharge.Text)
            Else
                ntTotalVal = lntot
            End If
            nval("TaxCode") = dtCodes.Rows(tx)("TaxCode")
            nval("TaxCodeID") = dtCodes.Rows(tx)("TaxCodeID")
            nval("TaxRate") = dtCodes.Rows(tx)("TaxRate")
            nval("Tax") = Decimal.Round(dtCodes.Rows(tx)("TaxRate") * ntTotalVal / 100, 2)
            nval("Accum") = 0
            nval("TaxShipping") = dtCodes.Rows(tx)("TaxShipping")
            ' The display text formats the unrounded tax, while the Tax column above holds the
            ' value rounded to two places.
            nval("Total") = dtCodes.Rows(tx)("TaxCode") + "  Tax: " + Format((dtCodes.Rows(tx)("TaxRate") * ntTotalVal / 100), "####.00")

            ' Inserted at index 0 so the default code stays first. The receipt gives row 0 the
            ' leading "Tax:" label.
            dtInvoiceTaxCodes.Rows.InsertAt(nval, 0)
            dtInvoiceTaxCodes.AcceptChanges()

            ' Each additional code taxes the default-code base, plus delivery if TaxShipping, plus
            ' the earlier additional taxes if Accum. For example, a base of 100 with a first code
            ' at 10% gives 10.00, and a second code at 5% with Accum gives (100 + 10) × 5% = 5.50.
            ' The default code's own tax is not part of j.
            For i = 0 To dtDefaultCodes_Additional.Rows.Count - 1
                ntTotalVal = lntot
                If dtDefaultCodes_Additional.Rows(i)("TaxShipping") Then ntTotalVal += CDec(txtDeliveryCharge.Text)
                If dtDefaultCodes_Additional.Rows(i)("Accum") Then ntTotalVal += j
                j += addTaxCode(ntTotalVal, dtDefaultCodes_Additional.Rows(i)("TaxCodeID"), dtDefaultCodes_Additional.Rows(i)("TaxShipping"), dtDefaultCodes_Additional.Rows(i)("Accum"), 0)
            Next

            ' Lines with their own code get one "Item" row each, taxed on that line's discounted
            ' value with no shipping or accumulation.
            Dim lTc As Integer
            For i = 0 To m_dtLines.Rows.Count - 1
                If m_dtLines.Rows(i)("TaxCodeID") > 0 Then
                    lTc = taxCodeRowIndex(m_dtLines.Rows(i)("TaxCodeID"))
                    ' An unknown line code is reset to 0 and the whole calculation restarts, so
                    ' that line joins the default-code base. Each restart clears one more bad
                    ' code, which ends the recursion.
                    If lTc = -1 Then
                        MessageBox.Show("Item " + m_dtLines.Rows(i)("ItemNumber") + " has an invalid taxcode", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        m_dtLines.Rows(i)("TaxCodeID") = 0
                        Return getTaxes()
                    End If
                    lndiscount = (m_dtLines.Rows(i)("UnitPrice") * m_dtLines.Rows(i)("OrderQty") * m_dtLines.Rows(i)("ItemDiscount")) / 100
                    ntTotalVal = m_dtLines.Rows(i)("UnitPrice") * m_dtLines.Rows(i)("OrderQty") - lndiscount
                    addTaxCode(ntTotalVal, m_dtLines.Rows(i)("TaxCodeID"), False, False, 99)
                End If
            Next

        Catch ex As Exception
            Dim ErrorMessage As String = Me.Text + " , Error  - unable to calculate taxes"
            ErrorMsgWrite.WriteMsg(ErrorMessage, ex.Message, True)
        End Try
        Return Decimal.Round(totalTax(), 2)
    End Function
    ''' <summary>
    ''' Appends one tax row for a code already known to exist in dtCodes and returns its tax rounded
    ''' to two places so getTaxes can accumulate it. An itemcode of 99 marks a per-line row and
    ''' prefixes "Item " to its labels.
    ''' </summary>
    Private Function addTaxCode(val As Decimal, taxCodeID As Integer, taxShipping As Boolean, accum As Boolean, itemcode As Integer) As Decimal
        Dim lRowIndex As Integer
        Dim newTaxVal As Decimal
        lRowIndex = taxCodeRowIndex(taxCodeID)

        newTaxVal = Decimal.Round(dtCodes.Rows(lRowIndex)("TaxRate") * (val) / 100, 2)

        Dim nval As DataRow
        nval = dtInvoiceTaxCodes.NewRow()
        nval("Accum") = accum
        nval("TaxShipping") = taxShipping
        nval("TaxCodeID") = dtCodes.Rows(lRowIndex)("TaxCodeID")
        nval("TaxRate") = dtCodes.Rows(lRowIndex)("TaxRate")
        nval("ReCalc") = 0
        nval("Tax") = newTaxVal
        If itemcode = 99 Then
            nval("Total") = "Item " + dtCodes.Rows(lRowIndex)("TaxCode") + " Tax: " + Format((newTaxVal), "####.00")
            nval("TaxCode") = "Item " + dtCodes.Rows(lRowIndex)("TaxCode")
        Else
            nval("Total") = dtCodes.Rows(lRowIndex)("TaxCode") + " Tax: " + Format((newTaxVal), "####.00")
            nval("TaxCode") = dtCodes.Rows(lRowIndex)("TaxCode")
        End If

        dtInvoiceTaxCodes.Rows.Add(nval)
        dtInvoiceTaxCodes.AcceptChanges()
        Return newTaxVal
    End Function
    ''' <summary>
    ''' Skipped while loading. An invalid charge shows an error and leaves the old figures.
    ''' Otherwise taxes are rebuilt before totals() because total includes the tax sum, and the pay
    ''' box is then refreshed to the new amount due.
    ''' </summary>
    Private Sub txtDeliveryCharge_TextChanged(sender As Object, e As EventArgs) Handles txtDeliveryCharge.TextChanged
        If lf = 0 Then Exit Sub
        ErrorProvider1.SetError(txtDeliveryCharge, "")

        If Not verifyDecimal.valid(txtDeliveryCharge.Text) Then
            ErrorProvider1.SetError(txtDeliveryCharge, "Value must be in a ####.00 format")
            Exit Sub
        End If

        getTaxes()
        totals()
        txtValue.Text = Format((total - paid()), "####.00")
    End Sub

#End Region

#Region "Payments"

    ''' <summary>
    ''' Records a payment after checking it against the remaining amount. Zero or negative values
    ''' are ignored. Cash over the remainder is capped and the excess shown as change: with total
    ''' 50.00 and 30.00 already paid, tendering 25.00 shows change 5.00 and records 20.00. A card
    ''' payment over the remainder is refused with an error on the total label.
    ''' </summary>
    Private Sub payValues(mth As String, val As Decimal)
        If val <= 0 Then Exit Sub

        ErrorProvider1.SetError(lblTotal, "")
        lblCashBalance.Text = "Change Given: " & CurrencySymbol & " " & Format((0), "####.00")
        If Decimal.Round(val + paid(), 2) > (Decimal.Round(total, 2)) Then
            If mth = "Cash" Then
                lblCashBalance.Text = "Change Given: " & CurrencySymbol & " " & Format(((Decimal.Round(val + paid(), 2)) - Decimal.Round(total, 2)), "####.00")
                val = (Decimal.Round(total, 2)) - Decimal.Round(paid(), 2)
                ' Once the order is fully paid the cap leaves nothing to record, so no zero-value
                ' row is added.
                If val = 0 Then Exit Sub
            Else
                ErrorProvider1.SetError(lblTotal, "Payment greater than total")
                Exit Sub
            End If
        End If

        addPayment(mth, val)
        clearFields()
    End Sub

    ''' <summary>
    ''' Sum of all recorded payments, rounded to two places.
    ''' </summary>
    Private Function paid() As Decimal
        Dim i As Integer
        Dim val As Decimal
        For i = 0 To dtTrn.Rows.Count - 1
            val += dtTrn.Rows(i)("Paid")
        Next
        Return Decimal.Round(val, 2)
    End Function

    ''' <summary>
    ''' Builds one payment row in the order currency. Card details are copied from the card inputs
    ''' only for "Card"; other methods store empty strings.
    ''' </summary>
    Private Sub addPayment(mth As String, val As Decimal)
        Dim p As DataRow = dtTrn.NewRow
        p("PayMethod") = mth
        p("CurrencyID") = CurrencyID
        If mth = "Card" Then
            p("CCType") = cmbCardType.SelectedItem
            p("CCNo") = txtCardNo.Text
            p("CName") = txtCCName.Text
            p("ValidFrom") = txtCCValidFrom.Text
            p("ValidTo") = txtCCValidTo.Text
            p("AuthNo") = txtAuthNo.Text
        Else
            p("CCType") = ""
            p("CCNo") = ""
            p("CName") = ""
            p("ValidFrom") = ""
            p("ValidTo") = ""
            p("AuthNo") = ""
        End If
        p("CHQNo") = ""
        p("TotalValue") = Decimal.Round(val, 2)
        p("Paid") = Decimal.Round(val, 2)

        Dim lCc As String = ""
        ' A non-empty card type adds the card number and holder name to the display text.
        If p("CCType") > "" Then lCc = "No: " + txtCardNo.Text + "  " + txtCCName.Text
        p("CMB") = mth + "    " + Format((val), "####.00") + "   " + lCc

        ' The row and its combo text are both inserted at index 0, so the table and
        ' cmbTransactions stay in the same newest-first order.
        dtTrn.Rows.InsertAt(p, 0)
        dtTrn.AcceptChanges()
        cmbTransactions.Items.Insert(0, mth + "    " + Format((val), "####.00") + "   " + lCc)
        If cmbTransactions.Items.Count > 0 Then cmbTransactions.SelectedIndex = 0
    End Sub
#End Region

#Region "Pay"

    ''' <summary>
    ''' Validates the pay text and the card inputs, marking each missing field with its own error,
    ''' and records the card payment only when both card type and number are present.
    ''' </summary>
    Private Sub loadCard(val As Decimal)
        If txtValue.Text = "" Then Exit Sub

        ErrorProvider1.SetError(cmbCardType, "")
        ErrorProvider1.SetError(txtCardNo, "")

        If Not (verifyDecimal.valid(txtValue.Text)) Then
            MessageBox.Show("Pay value must be in a ##.00 format", "Payment", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim lErr As Boolean = False
        If cmbCardType.SelectedIndex < 0 Then
            ErrorProvider1.SetError(cmbCardType, "Card type must be selected")
            lErr = True
        End If
        If txtCardNo.Text = "" Then
            ErrorProvider1.SetError(txtCardNo, "Card no must be entered")
            lErr = True
        End If

        If lErr Then Exit Sub

        payValues("Card", val)
    End Sub

    ''' <summary>
    ''' Discards every payment taken so far and resets the pay box to the full total.
    ''' </summary>
    Private Sub cmdReset_Click_1(sender As Object, e As EventArgs) Handles cmdReset.Click
        lblCashBalance.Text = "Change Given: " & CurrencySymbol & " " & Format((0), "####.00")
        clearFields()
        txtValue.Text = Format(total, "####.00")
        dtTrn.Clear()
        cmbTransactions.Items.Clear()
        cmbTransactions.Text = ""
    End Sub

    ''' <summary>
    ''' Leaves the pay box at "0"; enterPayment then overwrites it with the amount still due.
    ''' </summary>
    Private Sub clearFields()
        txtValue.Text = "0"
        txtCardNo.Text = ""
        txtCCValidFrom.Text = ""
        txtCCValidTo.Text = ""
        txtCCName.Text = ""
        txtAuthNo.Text = ""
    End Sub

    ''' <summary>
    ''' Enter in the pay box records a payment the same way as the payment button does.
    ''' </summary>
    Private Sub txtValue_Keydown(sender As Object, e As KeyEventArgs) Handles txtValue.KeyDown
        If e.KeyCode = Keys.Enter Then
            enterPayment()
            e.Handled = True
            txtValue.Focus()
        End If
    End Sub

    ''' <summary>
    ''' A payment pressed from the delivery tab is taken as cash by switching to the cash tab first.
    ''' </summary>
    Private Sub cmbPayment_Click(sender As Object, e As EventArgs) Handles cmbPayment.Click
        If TabControl1.SelectedTab.Name = "TabPageDelivery" Then
            TabControl1.SelectedTab = TabControl1.TabPages("TabPageCash")
        End If
        enterPayment()
    End Sub

    ''' <summary>
    ''' The selected tab picks the method: the cash tab records cash, the credit tab goes through
    ''' card validation, and any other tab records nothing. Afterwards the pay box shows total minus
    ''' paid.
    ''' </summary>
    Private Sub enterPayment()
        If Not verifyDecimal.valid(txtValue.Text) Then
            MessageBox.Show("Pay value must be in a ##.00 format", "Payment", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If TabControl1.SelectedTab.Name = "TabPageCash" Then
            payValues("Cash", CDec(txtValue.Text))
        ElseIf TabControl1.SelectedTab.Name = "TabPageCredit" Then
            loadCard(CDec(txtValue.Text))
        End If

        txtValue.Text = Format(total - paid(), "####.00")
        txtValue.Focus()
    End Sub

#End Region

#Region "Sales Receipt"
    ''' <summary>
    ''' Checks run in order: lines exist, a real bank account is chosen (index 0 is the
    ''' placeholder), a payment exists, the company sales address is found, any underpayment is
    ''' confirmed, a printer exists, and the delivery time is hhmm. Only then is the order created
    ''' remotely. Once lblSaved is set, later clicks skip creation and only reprint.
    ''' </summary>
    Private Sub btnSaveNewItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveNewItems.Click
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        If m_dtLines.Rows.Count = 0 Then Exit Sub

        If cmbBankAccount.SelectedIndex <= 0 Then
            MessageBox.Show("Bank account must be selected.", "Save Payment", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If Not tranMade() Then Exit Sub

        If Not (loadAddresses()) Then Exit Sub

        If Decimal.Round(total, 2) - Decimal.Round(paid(), 2) > 0 Then
            Dim msg As String = MessageBox.Show("Total Value not paid for", "Save Payment", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            ' Cancel exits; OK goes on to save a part-paid order.
            If msg = DialogResult.Cancel Then Exit Sub
        End If

        If (PrinterSettings.InstalledPrinters.Count = 0) Then
            MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If

        ErrorProvider1.SetError(txtHHMM, "")
        If Not (verifyTime.is24HrFormat(txtHHMM.Text)) Then
            MessageBox.Show("Enter delivery time in a hhmm format", "Save Payment", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Setting DialogResult to None keeps the modal form open so the time can be corrected.
            DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        ' The picker date and hhmm text are combined into the order date passed to prePaidInsert.
        Dim sdte As Date = cmbDate.InPutValues(DateTimePicker1.Value, txtHHMM.Text)

        Dim oeO As rem_gen.IorderEntry
        ' Activator.GetObject only builds a remoting proxy; nothing reaches the server until a
        ' method is called on it.
        oeO = CType(Activator.GetObject(GetType(rem_gen.IorderEntry), locationURI), rem_gen.IorderEntry)

        'Creates a sales order 

        If lblSaved.Text = "" Then
            Try
                ' New sales reference from the server. A failure is logged and nothing else is
                ' saved.
                salesOrderID = oeO.oeWorkOrderget(My.Settings.AccountID, m_UserID, m_UserS)
            Catch ex As Exception
                Dim ErrorMessage As String = Me.Text + " , Error  - unable to create new sales ref "
                ErrorMsgWrite.WriteMsg(ErrorMessage, ex.Message, True)
                Exit Sub
            End Try
            Try
                Dim i As Integer
                ' Each line gets a work order made from the reference, "PW" and its 1-based
                ' position, for example S100PW1 and S100PW2.
                For i = 0 To m_dtLines.Rows.Count - 1
                    m_dtLines.Rows(i)("WorkOrder") = salesOrderID & "PW" & CStr(i + 1)
                Next
            Catch ex As Exception
                Dim ErrorMessage As String = Me.Text + " , Error  - unable to create new wo "
                ErrorMsgWrite.WriteMsg(ErrorMessage, ex.Message, True)
                Exit Sub
            End Try

            Try

                Dim lj As New getJournalNo
                ' If no journal number can be fetched, the save stops before any insert.
                If Not (lj.fetch(m_UserID, m_UserS)) Then Exit Sub
                Dim Jr As String = lj.JournalNo

                Dim oeCr As rem_gen.IorderEntry
                oeCr = CType(Activator.GetObject(GetType(rem_gen.IorderEntry), locationURI), rem_gen.IorderEntry)
                m_dtLines.AcceptChanges()
                ' The order is stored under the receipt reference salesOrderID & "P", together
                ' with the payments and the chosen ship method.
                oeCr.prePaidInsert(m_dtLines, dtTrn, m_AccountID, m_addressID, cmbShipMethod.SelectedValue, "", salesOrderID & "P", sdte, m_UserID, m_UserS)
                'Ledger entries
                slLedgerPaymentDB(m_AccountID, "SL", Jr, "Debit", CurrencyID, salesOrderID + "P", "Credit")

                ' Disabling the button and setting lblSaved mark the order as saved, so a retry
                ' after a print failure does not insert it again.
                btnSaveNewItems.Enabled = False
                lblSaved.Text = "Order Saved - Sales Receipt: " & salesOrderID & "P"

            Catch ex As Exception
                ' Keeps the form open after a failed insert or posting. The error is logged and
                ' the label stays empty.
                DialogResult = Windows.Forms.DialogResult.None
                Dim ErrorMessage As String = Me.Text + " , Error  - unable to save details  "
                ErrorMsgWrite.WriteMsg(ErrorMessage, ex.Message, True)
                Exit Sub
            End Try

        End If

        ' A print failure re-enables the button. Because lblSaved is already set, the next click
        ' goes straight to printing.
        If Not (printSN()) Then
            btnSaveNewItems.Enabled = True
            Exit Sub
        End If

        ' The form stays open after printing; cmdClose is the way out with OK.
        DialogResult = Windows.Forms.DialogResult.None
    End Sub
    ''' <summary>
    ''' Posts the sale. First a sales journal with net, delivery, tax, default tax code and the
    ''' unpaid remainder. Then sales ledger entries: a debit for the full invoice and a credit for
    ''' the amount paid. Then a bank debit for the paid amount converted by ConversionRate. Finally
    ''' one tax row per code with positive tax. Any posting that returns False throws, and
    ''' btnSaveNewItems catches it.
    ''' </summary>
    Private Sub slLedgerPaymentDB(AccountID As Integer, Ledger As String, Jr As String, debitcredit As String, currencyid As Integer, payref As String, debitcredit2 As String)
        Dim i As Integer
        Dim dttx As DataTable
        Dim dsPost As New glTransactions

        ' An invalid delivery text is replaced with 0 so the CDec calls below cannot fail.
        If Not (verifyDecimal.valid(txtDeliveryCharge.Text)) Then txtDeliveryCharge.Text = 0

        If Not (dsPost.addJournalPostSJ(AccountID, payref, "BL" & Jr, netValue(), CDec(txtDeliveryCharge.Text), currencyid, totalTax(), taxCodeID, total - paid(), m_UserID, m_UserS)) Then Throw New Exception("Journal posting not completed")

        If Not (dsPost.addLedgerPostSL(AccountID, netValue() + CDec(txtDeliveryCharge.Text) + totalTax, payref, "Debit", "P" + Jr, m_UserID, m_UserS)) Then Throw New Exception("Ledger posting not completed")
        If Not (dsPost.addLedgerPostSL(AccountID, paid(), payref, "Credit", "P" + Jr, m_UserID, m_UserS)) Then Throw New Exception("Ledger posting not completed")

        ' The bank AccountID comes from the filter row at the combo's index, which relies on both
        ' lists being filled in the same order by loadIndex.
        If Not (dsPost.addJournalPostBank(AccountID, Ledger, "SL" & Jr, paid() / ConversionRate, 0, "Debit", currencyid, payref, dtGLBankFilter.Rows(cmbBankAccount.SelectedIndex)("AccountID"), m_UserID, m_UserS)) Then Throw New Exception("Bank posting not completed")

        dttx = New DataTable
        ' Clone copies only the schema of the posting table, giving an empty table with the
        ' columns postToJournalTax expects.
        dttx = dsPost.dtTransactions.Clone
        For i = 0 To dtInvoiceTaxCodes.Rows.Count - 1
            ' Only positive taxes are posted, each divided by ConversionRate and rounded to two
            ' places.
            If dtInvoiceTaxCodes.Rows(i)("Tax") > 0 Then
                Dim ntx As DataRow = dttx.NewRow
                ntx("Tax") = Decimal.Round((dtInvoiceTaxCodes.Rows(i)("Tax")) / ConversionRate, 2)
                ntx("TaxCodeID") = dtInvoiceTaxCodes.Rows(i)("TaxCodeID")
                ntx("Reference") = payref
                ntx("JournalNo") = "SJ" & Jr
                ntx("InputOutput") = 1
                ntx("DebitCredit") = "Credit"
                ntx("CurrencyID") = currencyid
                ntx("AccountID") = AccountID
                dttx.Rows.Add(ntx)
            End If
        Next
        dttx.AcceptChanges()
        If Not (dsPost.postToJournalTax(dttx, m_UserID, m_UserS)) Then Throw New Exception("Tax posting not completed")

    End Sub

    ''' <summary>
    ''' Setting DialogResult to OK closes the modal form with an OK result.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Saving needs at least one payment row, even if it is only a partial payment.
    ''' </summary>
    Private Function tranMade() As Boolean
        If dtTrn.Rows.Count = 0 Then
            MessageBox.Show("Payment method and value must be specified", "Save Payment", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Loads the company's addresses (type 1 for the settings account) and finds the one whose
    ''' AddressType is "Sales". DataView.Find returns a position in the sorted view, so IndexOf
    ''' turns it back into a table row index for the receipt header. Returns False, which stops the
    ''' save, on a load error or when no sales address exists.
    ''' </summary>
    Private Function loadAddresses() As Boolean
        Dim ad As New Addresses
        dtBadr.Clear()
        Try
            dtBadr = ad.loadAddress(My.Settings.AccountID, 1, m_UserID, m_UserS).Copy
        Catch ex As Exception
            Dim ErrorMessage As String = Me.Text + " , Error  - unable to load company addresses "
            ErrorMsgWrite.WriteMsg(ErrorMessage, ex.Message, True)
            Return False
        End Try

        Dim dvCust As DataView = New DataView(dtBadr)

        dvCust.Sort = "AddressType"

        csales = dvCust.Find("Sales")
        If csales = -1 Then
            MessageBox.Show("Company sales address not defined.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        csales = dtBadr.Rows.IndexOf(dvCust(csales).Row)
        Return True
    End Function

    ''' <summary>
    ''' Resets the page state so every job starts at the first line and page 1, takes the copy count
    ''' from the combo, and prints only if the user confirms the print dialog. Cancelling the dialog
    ''' still returns True.
    ''' </summary>
    Private Function printSN() As Boolean

        Try
            If (PrinterSettings.InstalledPrinters.Count = 0) Then
                MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Text)
                Return False
            End If

            lp = 0 : pc = 0
            Dim printDoc As New Drawing.Printing.PrintDocument
            printDoc.DocumentName = "Sales Receipt"
            printDoc.DefaultPageSettings.Landscape = False
            printDoc.PrinterSettings.Copies = cmbPrintCopies.SelectedItem
            AddHandler printDoc.PrintPage, AddressOf Me.SN_PrintPage

            Dim printDiag As New PrintDialog
            printDiag.Document = printDoc
            Dim dr As DialogResult = printDiag.ShowDialog
            If dr = Windows.Forms.DialogResult.OK Then
                printDoc.Print()
            End If

        Catch ex As Exception
            Dim ErrorMessage As String = Me.Text + " , Error  - unable to print receipt  "
            ErrorMsgWrite.WriteMsg(ErrorMessage, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Draws one receipt page and is called again while HasMorePages is True. Company and delivery
    ''' address fields are read by column position. Item rows continue from lp. The totals block is
    ''' drawn only on the page where the last line was printed, and the footer and page number go on
    ''' every page.
    ''' </summary>
    Private Sub SN_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim BodyText As New Font("Times New Roman", 14, FontStyle.Bold)
        Dim FontCompanyDetails, FontLineDetails, FontAccountDetails As Font
        Dim colWidth, footerY As Integer
        Dim multiDiscount As Boolean
        FontCompanyDetails = New Font("Arial", 10)
        Dim lenh1 As Single
        Dim lenh2 As Single
        FontLineDetails = New Font("Arial", 7)
        FontAccountDetails = New Font("Arial", 7)

        Dim linesPerPage As Single
        Dim lineCount As Integer
        Dim i As Integer
        Dim xpos, xpos2 As Single


        Dim NewX, topMargin As Single
        Dim pen1, pen2 As New Pen(Brushes.Black, 1)
        NewX = e.MarginBounds.Left : topMargin = e.MarginBounds.Top

        lenh1 = FontAccountDetails.GetHeight(e.Graphics)
        lenh2 = FontCompanyDetails.GetHeight(e.Graphics)

        e.Graphics.DrawString(My.Settings.AccountName, BodyText, Brushes.Black, NewX, topMargin) : topMargin += lenh2 : topMargin += lenh1
        ' Columns 1 to 8 of the company address row are used by position: 1 to 5 for address
        ' lines, 6 for phone, 7 for email and 8 for fax.
        e.Graphics.DrawString(dtBadr.Rows(csales).Item(1), FontAccountDetails, Brushes.Black, NewX, topMargin) : topMargin += lenh1
        e.Graphics.DrawString(dtBadr.Rows(csales).Item(2), FontAccountDetails, Brushes.Black, NewX, topMargin) : topMargin += lenh1
        e.Graphics.DrawString(dtBadr.Rows(csales).Item(3) + "  " + dtBadr.Rows(csales).Item(4), FontAccountDetails, Brushes.Black, NewX, topMargin) : topMargin += lenh1
        If dtBadr.Rows(csales).Item(5) > "" Then
            e.Graphics.DrawString(dtBadr.Rows(csales).Item(5), FontAccountDetails, Brushes.Black, NewX, topMargin) : topMargin += lenh1
        End If
        topMargin += lenh1

        If dtBadr.Rows(csales).Item(6) > "" Then e.Graphics.DrawString("tel: " + dtBadr.Rows(csales).Item(6) + "     " + "fax: " + dtBadr.Rows(csales).Item(8), FontAccountDetails, Brushes.Black, NewX, topMargin) : topMargin += lenh1
        If dtBadr.Rows(csales).Item(7) > "" Then
            e.Graphics.DrawString("email: " + dtBadr.Rows(csales).Item(7), FontAccountDetails, Brushes.Black, NewX, topMargin) : topMargin += lenh1
        End If

        topMargin += lenh1
        e.Graphics.DrawString("Sales Receipt:  " + salesOrderID + "P", BodyText, Brushes.Black, NewX, topMargin)
        xpos = (e.MarginBounds.Right - e.MarginBounds.Left) / 2 : xpos += 65
        e.Graphics.DrawString("Date:  " + (Now()).ToShortDateString, BodyText, Brushes.Black, xpos + 75, topMargin) : topMargin += lenh2
        topMargin += lenh2

        e.Graphics.DrawString("Delivery Method: " + dsoeAttributesCache.Tables(1).Rows(cmbShipMethod.SelectedIndex)("ShipMethod"), FontAccountDetails, Brushes.Black, NewX, topMargin) : topMargin += lenh2
        Dim pt1 As New Point(e.MarginBounds.Left, topMargin)
        Dim pt2 As New Point(e.MarginBounds.Right, topMargin)
        e.Graphics.DrawLine(pen1, pt1, pt2) : topMargin += lenh1

        e.Graphics.DrawString("Customer:   " + m_AccountName, BodyText, Brushes.Black, NewX, topMargin) : topMargin += lenh1
        topMargin += lenh1

        ' Finds the delivery address row by m_addressID. Columns 1 to 9 are then read by position,
        ' as with the company address.
        Dim Delivery As Integer = Me.slDel(m_addressID)
        e.Graphics.DrawString(dtCadr.Rows(Delivery).Item(1), FontAccountDetails, Brushes.Black, NewX, topMargin) : topMargin += lenh1
        e.Graphics.DrawString(dtCadr.Rows(Delivery).Item(2), FontAccountDetails, Brushes.Black, NewX, topMargin) : topMargin += lenh1
        e.Graphics.DrawString(dtCadr.Rows(Delivery).Item(3) + "  " + dtCadr.Rows(Delivery).Item(4), FontAccountDetails, Brushes.Black, NewX, topMargin) : topMargin += lenh1
        e.Graphics.DrawString(dtCadr.Rows(Delivery).Item(5), FontAccountDetails, Brushes.Black, NewX, topMargin) : topMargin += lenh1
        topMargin += lenh1
        Dim lint As Integer
        If dtCadr.Rows(Delivery).Item(6) > "" Then
            e.Graphics.DrawString(dtCadr.Rows(Delivery).Item(6) + "    " + dtCadr.Rows(Delivery).Item(8), FontAccountDetails, Brushes.Black, NewX, topMargin)
            lint += 1
        End If

        If lint >= 1 Then topMargin += lenh1
        lint = 0
        If dtCadr.Rows(Delivery).Item(7) > "" Then e.Graphics.DrawString(dtCadr.Rows(Delivery).Item(7), FontAccountDetails, Brushes.Black, NewX, topMargin) : lint += 1
        If lint >= 1 Then topMargin += lenh1
        lint = 0
        If dtCadr.Rows(Delivery).Item(9) > "" Then e.Graphics.DrawString(dtCadr.Rows(Delivery).Item(9), FontAccountDetails, Brushes.Black, NewX, topMargin) : lint += 1
        If lint >= 1 Then topMargin += (lenh1 * 2)

        Dim pt11 As New Point(e.MarginBounds.Left, topMargin)
        Dim pt22 As New Point(e.MarginBounds.Right, topMargin)
        e.Graphics.DrawLine(pen2, pt11, pt22)
        topMargin += lenh1

        ' The item grid splits the margin width into seven equal parts, with two fixed 40-unit
        ' quantity columns. For example, a width of 650 gives 650/7 = 92.86, stored as 93 in the
        ' Integer.
        colWidth = (e.MarginBounds.Right - e.MarginBounds.Left)

        multiDiscount = False : If discount() > 0 Then multiDiscount = True

        colWidth = colWidth / 7
        e.Graphics.DrawString("ItemNumber", FontLineDetails, Brushes.Black, NewX, topMargin) : NewX += colWidth
        e.Graphics.DrawString("Description", FontLineDetails, Brushes.Black, NewX, topMargin) : NewX += colWidth * 2
        e.Graphics.DrawString("Qty", FontLineDetails, Brushes.Black, NewX, topMargin) : NewX += 40
        e.Graphics.DrawString("Unit Price", FontLineDetails, Brushes.Black, NewX, topMargin) : NewX += colWidth - 10 ' next line is unit qty
        e.Graphics.DrawString("Unit Description", FontLineDetails, Brushes.Black, NewX, topMargin) : NewX += colWidth
        e.Graphics.DrawString("Unit Qty", FontLineDetails, Brushes.Black, NewX, topMargin) : NewX += 40
        e.Graphics.DrawString("Line", FontLineDetails, Brushes.Black, NewX, topMargin) : NewX += colWidth
        topMargin += lenh2
        NewX = e.MarginBounds.Left
        ' Leaves 110 units below the grid for totals and footer. For example, 540 units of space
        ' at a height of 16 gives 33.75, so the loop below prints up to 34 lines.
        linesPerPage = (((e.MarginBounds.Bottom) - 110 - (topMargin)) / lenh2)

        lineCount = 0 : xpos = 0 : xpos2 = 0
        Dim range As New StringFormat
        range.Trimming = StringTrimming.EllipsisCharacter
        While lineCount < linesPerPage
            ' Stops early once every line has been printed, even if the page has room left.
            If lp = m_dtLines.Rows.Count Then Exit While

            Dim rg As New RectangleF(NewX, topMargin, colWidth, lenh1)
            e.Graphics.DrawString(m_dtLines.Rows(lp)("ItemNumber"), FontLineDetails, Brushes.Black, rg, range) : NewX += colWidth
            rg.X = NewX : rg.Width = colWidth * 2
            e.Graphics.DrawString(m_dtLines.Rows(lp)("Description"), FontLineDetails, Brushes.Black, rg, range) : NewX += colWidth * 2
            rg.X = NewX : rg.Width = 40
            e.Graphics.DrawString(m_dtLines.Rows(lp)("OrderQty").ToString, FontLineDetails, Brushes.Black, rg, range) : NewX += 40
            rg.X = NewX : rg.Width = colWidth - 10
            e.Graphics.DrawString((CDec(m_dtLines.Rows(lp)("UnitPrice")).ToString("N2")), FontLineDetails, Brushes.Black, rg, range) : NewX += colWidth - 10  'next is unit qty
            ' xpos and xpos2 keep the x of the Unit Description and Line columns so the totals
            ' below line up under them.
            rg.X = NewX : xpos = NewX : rg.Width = colWidth
            e.Graphics.DrawString(m_dtLines.Rows(lp)("UnitDescription"), FontLineDetails, Brushes.Black, rg, range) : NewX += colWidth
            rg.X = NewX : rg.Width = 40
            e.Graphics.DrawString(m_dtLines.Rows(lp)("UnitQty").ToString, FontLineDetails, Brushes.Black, rg, range) : NewX += 40
            xpos2 = NewX : rg.X = NewX : rg.Width = colWidth
            e.Graphics.DrawString((Decimal.Round(((CDec(m_dtLines.Rows(lp)("UnitPrice"))) * (m_dtLines.Rows(lp)("OrderQty")) * (1 - ((m_dtLines.Rows(lp)("ItemDiscount") / 100)))), 2).ToString("N2")), FontLineDetails, Brushes.Black, rg, range) : NewX += colWidth
            topMargin += lenh1
            NewX = e.MarginBounds.Left
            lineCount += 1 : lp += 1
        End While
        ' Setting HasMorePages makes the print document call this handler again, and lp carries
        ' the next line index over to that page.
        If lp < m_dtLines.Rows.Count Then e.HasMorePages = True Else e.HasMorePages = False

        Dim ptr1 As New Point(e.MarginBounds.Left, topMargin)
        Dim ptr2 As New Point(e.MarginBounds.Right, topMargin) : e.Graphics.DrawLine(pen2, ptr1, ptr2)
        ' True only on the page that printed the last line, so totals appear once.
        If lp = m_dtLines.Rows.Count Then
            topMargin += lenh2
            If (discount()) > 0 Then
                e.Graphics.DrawString("Discount", FontLineDetails, Brushes.Black, xpos, topMargin)
                e.Graphics.DrawString(CurrencySymbol + " " + (Decimal.Negate(discount())).ToString("N2"), FontLineDetails, Brushes.Black, xpos2, topMargin) : topMargin += lenh1
            End If

            e.Graphics.DrawString("Net Total:", FontLineDetails, Brushes.Black, xpos, topMargin)
            e.Graphics.DrawString(CurrencySymbol + " " + (netValue().ToString("N2")), FontLineDetails, Brushes.Black, xpos2, topMargin) : topMargin += lenh1
            e.Graphics.DrawString("Delivery Charges:", FontLineDetails, Brushes.Black, xpos, topMargin)
            e.Graphics.DrawString(CurrencySymbol + " " + (CDec(txtDeliveryCharge.Text).ToString("N2")), FontLineDetails, Brushes.Black, xpos2, topMargin) : topMargin += lenh1

            NewX = e.MarginBounds.Left
            e.Graphics.DrawString("Tax", FontLineDetails, Brushes.Black, xpos, topMargin)
            e.Graphics.DrawString(CurrencySymbol + " " + (totalTax().ToString("N2")), FontLineDetails, Brushes.Black, xpos2, topMargin)
            ' The previous balance shares the Tax line's y, printed from the left margin.
            e.Graphics.DrawString("Previous Balance: " + balPrefix + " " + CurrencySymbol + " " + Balance.ToString("N2"), FontLineDetails, Brushes.Black, NewX, topMargin)
            topMargin += lenh1
            e.Graphics.DrawString("Total: ", FontLineDetails, Brushes.Black, xpos, topMargin)
            e.Graphics.DrawString(CurrencySymbol + " " + (total.ToString("N2")), FontLineDetails, Brushes.Black, xpos2, topMargin)

            e.Graphics.DrawString("Paid " + CurrencySymbol + " " + paid().ToString("N2") + "  Remaining " + CurrencySymbol + " " + (total - paid()).ToString("N2"), FontLineDetails, Brushes.Black, NewX, topMargin) : topMargin += lenh2
            Dim taxX As Integer

            ' At most the first four tax rows with positive tax are printed, each placed 125 units
            ' to the right of the last one printed. Row 0, the default code, carries the "Tax:"
            ' prefix.
            For i = 0 To dtInvoiceTaxCodes.Rows.Count - 1
                If dtInvoiceTaxCodes.Rows(i)("Tax") > 0 Then
                    If i = 0 Then
                        e.Graphics.DrawString("Tax: " + dtInvoiceTaxCodes.Rows(i)("TaxCode") + " " + CDec(dtInvoiceTaxCodes.Rows(i)("TaxRate")).ToString("N2") + "%  " + CurrencySymbol + " " + CDec(dtInvoiceTaxCodes.Rows(i)("Tax")).ToString("N2"), FontLineDetails, Brushes.Black, NewX, topMargin) : taxX += 125
                    ElseIf i = 1 Then
                        e.Graphics.DrawString(dtInvoiceTaxCodes.Rows(i)("TaxCode") + " " + CDec(dtInvoiceTaxCodes.Rows(i)("TaxRate")).ToString("N2") + "%  " + CurrencySymbol + " " + CDec(dtInvoiceTaxCodes.Rows(i)("Tax")).ToString("N2"), FontLineDetails, Brushes.Black, NewX + taxX, topMargin) : taxX += 125
                    ElseIf i = 2 Then
                        e.Graphics.DrawString(dtInvoiceTaxCodes.Rows(i)("TaxCode") + " " + CDec(dtInvoiceTaxCodes.Rows(i)("TaxRate")).ToString("N2") + "%  " + CurrencySymbol + " " + CDec(dtInvoiceTaxCodes.Rows(i)("Tax")).ToString("N2"), FontLineDetails, Brushes.Black, NewX + taxX, topMargin) : taxX += 125
                    ElseIf i = 3 Then
                        e.Graphics.DrawString(dtInvoiceTaxCodes.Rows(i)("TaxCode") + " " + CDec(dtInvoiceTaxCodes.Rows(i)("TaxRate")).ToString("N2") + "%  " + CurrencySymbol + " " + CDec(dtInvoiceTaxCodes.Rows(i)("Tax")).ToString("N2"), FontLineDetails, Brushes.Black, NewX + taxX, topMargin)
                    End If
                End If
            Next

            NewX = e.MarginBounds.Left : topMargin += lenh2
            e.Graphics.DrawString("  " + txtNotes.Text, FontLineDetails, Brushes.Black, NewX, topMargin)
        End If

        Dim pts1 As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 10)
        Dim pts2 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 10)

        ' The footer rule is 10 units above the bottom margin. The account ID, registration and
        ' tax numbers and the page number are drawn at the margin bottom.
        e.Graphics.DrawLine(Pens.Black, pts1, pts2) : footerY = e.MarginBounds.Bottom

        colWidth = (e.MarginBounds.Right - e.MarginBounds.Left) / 3
        e.Graphics.DrawString((Now() & " " & My.Settings.FirstNameLastName), FontLineDetails, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom - 30)
        NewX = e.MarginBounds.Left

        If My.Settings.RegNo > "" Then
            e.Graphics.DrawString(m_AccountID.ToString & "   Reg No: " & My.Settings.RegNo, FontAccountDetails, Brushes.Black, NewX, e.MarginBounds.Bottom)
        Else
            e.Graphics.DrawString(m_AccountID.ToString, FontAccountDetails, Brushes.Black, NewX, e.MarginBounds.Bottom)
        End If
        NewX += colWidth : If My.Settings.VatNo > "" Then e.Graphics.DrawString("Tax No:  " & My.Settings.VatNo, FontAccountDetails, Brushes.Black, NewX, footerY)
        NewX += colWidth

        pc += 1
        e.Graphics.DrawString("Page: " & pc.ToString, BodyText, Brushes.Black, e.MarginBounds.Right - 40, e.MarginBounds.Bottom)
        ' Fonts, pens and the string format are created per page and disposed here.
        BodyText.Dispose() : FontCompanyDetails.Dispose() : FontLineDetails.Dispose() : FontAccountDetails.Dispose()
        pen1.Dispose() : pen2.Dispose() : range.Dispose()
    End Sub

#End Region

#Region "Delivery"
    ''' <summary>
    ''' Default property returning the dtCadr row index whose AddressID matches. When none matches,
    ''' the loop ends with the row count, which is one past the last row.
    ''' </summary>
    Default Public ReadOnly Property slDel(ByVal AddressID As Integer) As Integer
        Get
            Dim lval As Integer
            For lval = 0 To dtCadr.Rows.Count - 1
                If dtCadr.Rows(lval)("AddressID") = AddressID Then Exit For
            Next
            Return lval
        End Get
    End Property
    ''' <summary>
    ''' Needs a saved order. It opens the shipping dialog for the receipt reference with the saved
    ''' order lines and a copy of the attribute cache. If that dialog reports the order shipped,
    ''' salesOrderID is cleared so this handler exits on later calls.
    ''' </summary>
    Private Sub cmdPickNote_Click(sender As Object, e As EventArgs)
        If salesOrderID = "" Then Exit Sub
        Dim ship As New frmShippingDLG

        If lblSaved.Text = "" Then
            MsgBox("Transaction must be saved first", MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ship.UserID = m_UserID
        ship.UserS = m_UserS
        ship.trnType = "pos"
        ship.lblPrint.Text = "Pick Note  - Print / PDF options"
        ship.SalesOrderID = salesOrderID & "P"
        ship.AccountName = m_AccountName
        ship.ShippingRefNo = "Preview"
        ship.dtLines = (loadLines()).Copy
        ship.dsoeAttributesCache = dsoeAttributesCache.Copy
        ship.AddressID = m_addressID
        ship.txtShippingCharges.Text = txtNotes.Text
        ship.txtShippingCharges.ReadOnly = True
        ship.ShowDialog()
        If ship.DialogResult = Windows.Forms.DialogResult.OK Then
            If ship.Shipped = True Then salesOrderID = ""
        End If
    End Sub
    ''' <summary>
    ''' Skipped while loading or with no selection. Setting the charge text fires
    ''' txtDeliveryCharge_TextChanged when the text changes, which rebuilds taxes. totals() then
    ''' runs again for the case where the text was unchanged.
    ''' </summary>
    Private Sub cmbShipMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbShipMethod.SelectedIndexChanged
        If cmbShipMethod.SelectedIndex < 0 Then Exit Sub
        If lf = 0 Then Exit Sub

        txtDeliveryCharge.Text = Format((ConversionRate * dsoeAttributesCache.Tables(1).Rows(cmbShipMethod.SelectedIndex)("StdCharge")), "####.00")
        totals()
        txtValue.Text = Format(total - paid(), "####.00")

    End Sub

    ''' <summary>
    ''' Fetches the saved lines for the receipt reference as a detached copy and marks the listed
    ''' columns Hidden in their ColumnMapping. On failure it logs the error and returns an empty
    ''' table.
    ''' </summary>
    Private Function loadLines() As DataTable

        Dim dtl As New DataTable
        Try
            Dim ship As rem_gen.Ishipping
            ship = CType(Activator.GetObject(GetType(rem_gen.Ishipping), locationURI), rem_gen.Ishipping)
            Dim s As String = salesOrderID & "P"
            dtl = (ship.OrderLines(s, m_AccountID, m_UserID, m_UserS)).Copy

            dtl.Columns("ShipMethodID").ColumnMapping = MappingType.Hidden
            dtl.Columns("UnitDescription").ColumnMapping = MappingType.Hidden
            dtl.Columns("ContractNo").ColumnMapping = MappingType.Hidden
            dtl.Columns("CustomerRef").ColumnMapping = MappingType.Hidden
            dtl.Columns("SalesOrderRef").ColumnMapping = MappingType.Hidden
            dtl.Columns("UnitPrice").ColumnMapping = MappingType.Hidden
            dtl.Columns("ItemDiscount").ColumnMapping = MappingType.Hidden
            dtl.Columns("AccountID").ColumnMapping = MappingType.Hidden

        Catch ex As Exception
            Dim ErrorMessage As String = Me.Text + " , Error  - unable to load order lines "
            ErrorMsgWrite.WriteMsg(ErrorMessage, ex.Message, True)
        End Try
        Return dtl
    End Function
#End Region

#Region "Index Settings"
    ''' <summary>
    ''' Settings are written back every time the form closes, whatever the dialog result.
    ''' </summary>
    Private Sub frmMasOEPOSDLG1_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        saveIndexes()
    End Sub
    ''' <summary>
    ''' Each setting is written in its own Try. When the key is missing, the path is created under
    ''' Software and the value written there. Errors are swallowed so closing never fails on the
    ''' registry.
    ''' </summary>
    Private Sub saveIndexes()

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OEpos1", True)

            If Not regKey Is Nothing Then
                regKey.SetValue("hhmm", txtHHMM.Text)
                regKey.Close()
            Else
                Dim swKey As Microsoft.Win32.RegistryKey
                Dim sKey As Microsoft.Win32.RegistryKey
                swKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                sKey = swKey.CreateSubKey("Beltevex")
                regKey = sKey.CreateSubKey("OEpos1")
                regKey.SetValue("hhmm", txtHHMM.Text)
                regKey.Close()
                sKey.Close()
                swKey.Close()
            End If
        Catch ex As Exception
        End Try

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OEpos1", True)

            If Not regKey Is Nothing Then
                regKey.SetValue("Notes", txtNotes.Text)
                regKey.Close()
            Else
                Dim swKey As Microsoft.Win32.RegistryKey
                Dim sKey As Microsoft.Win32.RegistryKey
                swKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                sKey = swKey.CreateSubKey("Beltevex")
                regKey = sKey.CreateSubKey("OEpos1")
                regKey.SetValue("Notes", txtNotes.Text)
                regKey.Close()
                sKey.Close()
                swKey.Close()
            End If
        Catch ex As Exception
        End Try

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OEpos1", True)

            If Not regKey Is Nothing Then
                regKey.SetValue("Copies", cmbPrintCopies.SelectedItem)
                regKey.Close()
            Else
                Dim swKey As Microsoft.Win32.RegistryKey
                Dim sKey As Microsoft.Win32.RegistryKey
                swKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                sKey = swKey.CreateSubKey("Beltevex")
                Dim eKey As Microsoft.Win32.RegistryKey = sKey.CreateSubKey("OEpos1")
                eKey.SetValue("Copies", cmbPrintCopies.SelectedItem)
                eKey.Close()
                sKey.Close()
                swKey.Close()
            End If
        Catch ex As Exception
        End Try
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OEpos1", True)

            If Not regKey Is Nothing Then
                regKey.SetValue("bankaccount", cmbBankAccount.SelectedIndex)
                regKey.Close()
            Else
                Dim swKey As Microsoft.Win32.RegistryKey
                Dim sKey As Microsoft.Win32.RegistryKey
                swKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                sKey = swKey.CreateSubKey("Beltevex")
                regKey = sKey.CreateSubKey("OEpos1")
                regKey.SetValue("bankaccount", cmbBankAccount.SelectedIndex)
                regKey.Close()
                sKey.Close()
                swKey.Close()
            End If
        Catch ex As Exception
        End Try

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OEpos1", True)

            If Not regKey Is Nothing Then
                regKey.SetValue("cardtype", cmbCardType.SelectedIndex)
                regKey.Close()
            Else
                Dim swKey As Microsoft.Win32.RegistryKey
                Dim sKey As Microsoft.Win32.RegistryKey
                swKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                sKey = swKey.CreateSubKey("Beltevex")
                regKey = sKey.CreateSubKey("OEpos1")
                regKey.SetValue("cardtype", cmbCardType.SelectedIndex)
                regKey.Close()
                sKey.Close()
                swKey.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Fetches the account index once, then rebuilds the bank list. The list is the placeholder
    ''' row, followed by every account with AccountTypeID 9 unless all is True. Each bank name gets
    ''' " - " and its ID appended in dtIndex itself, for example "Current" with ID 1200 becomes
    ''' "Current - 1200". The combo is filled in the same order and set to the placeholder.
    ''' </summary>
    Private Function loadIndex(Optional ByVal all As Boolean = False) As Boolean
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            If dtIndex.Rows.Count = 0 Then
                Dim gli As rem_gen.IglAccountsform
                gli = CType(Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)
                dtIndex = gli.loadAccountIndex1(0, m_UserID, m_UserS).Copy
            End If
            ' Marks loading in progress so the change handlers ignore the combo updates below.
            ' Load sets it back to 1.
            lf = 0

            dtGLBankFilter.Clear()
            Dim nR As DataRow = dtGLBankFilter.NewRow
            nR("AccountID") = 0
            nR("AccountName") = "No Bank Account Selected"

            dtGLBankFilter.Rows.Add(nR)

            cmbBankAccount.Items.Clear()
            If Not all Then
                For Each R As DataRow In dtIndex.Rows
                    If R("AccountTypeID") = 9 Then
                        R("AccountName") = R("AccountName") + " - " + R("AccountID").ToString
                        dtGLBankFilter.ImportRow(R)
                    End If
                Next
                dtGLBankFilter.AcceptChanges()
            End If

            Dim i As Integer
            For i = 0 To dtGLBankFilter.Rows.Count - 1
                cmbBankAccount.Items.Add(dtGLBankFilter.Rows(i)("AccountName"))
            Next
            If cmbBankAccount.Items.Count > 0 Then cmbBankAccount.SelectedIndex = 0

            Return True

        Catch ex As Exception
            Dim ErrorMessage As String = Me.Text + ",  Error - unable to load index "
            ErrorMsgWrite.WriteMsg(ErrorMessage, ex.Message, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Setting DialogResult to OK closes the modal form with an OK result.
    ''' </summary>
    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

#End Region
End Class
