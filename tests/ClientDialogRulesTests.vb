Imports System.Reflection
Imports System.Windows.Forms
Imports pms_inv

' The rules of the client's other WinForms dialogs (005_pmsinv), each opened under Xvfb as its
' callers open it: the caller's fields set, the dialog shown, values entered, buttons pressed, what
' the caller reads checked. Where a dialog reaches the server, the remoting join answers with the DB
' class's error, as no SQL Server runs here, or ServerDoor with the rows a test gives for a read. No
' dialog here loads permissions, so a Permissions check with nothing loaded passes. The dialogs
' keep settings under HKCU\Software\Beltevex, shared by every run: a test sets what it reads, or
' removes a dialog's key where it is about a user with nothing saved.
<Collection("WinForms")>
Public Class ClientDialogRulesTests
    Implements IClassFixture(Of ServerJoin)

    ''' <summary>
    ''' xUnit creates the ServerJoin class fixture before the first test of this class runs and
    ''' passes it to each test's constructor. The body keeps no reference to it.
    ''' </summary>
    Public Sub New(ByVal join As ServerJoin)
    End Sub

    ''' <summary>
    ''' A WithEvents member the callers reach directly (a ToolStrip item, a grid, a label).
    ''' </summary>
    Private Shared Function member(Of T)(ByVal f As Form, ByVal name As String) As T
        ' VB turns a WithEvents member into a property over a hidden field, so the member is
        ' looked up as a property, public or not. A name that matches no property makes
        ' GetProperty return Nothing, and the GetValue call then fails with a
        ' NullReferenceException instead of an assertion message.
        Return CType(f.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(f, Nothing), T)
    End Function

    ''' <summary>
    ''' Raises a control's own event as the user's action does (OnClick of a label or a DataGrid row).
    ''' </summary>
    Private Shared Sub raise(ByVal c As Object, ByVal onEvent As String)
        ' The method is looked up by name, with exactly one EventArgs parameter, so OnClick and
        ' OnDoubleClick of any control can be invoked and its handlers run. DoEvents then
        ' processes whatever the handlers queued before the test asserts on the dialog's state.
        c.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(EventArgs)}, Nothing).Invoke(c, {EventArgs.Empty})
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The user clears a combo's selection. A data-bound combo keeps its first row on the first -1
    ''' and clears on the second, in WinForms as in Mono.
    ''' </summary>
    Private Shared Sub clear(ByVal combo As Object)
        ' The combo is late bound through Object, so a ComboBox from drv.Find and a
        ' ToolStripComboBox from member are both accepted.
        combo.SelectedIndex = -1
        combo.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' The client's My.Settings (a Friend class of pms_inv), read and written by name.
    ''' </summary>
    Private Shared Function clientSettings() As Object
        ' Settings is Friend in pms_inv, so it is reached by name through frmAdmin's assembly.
        ' Default is the one instance the dialogs read for the whole run, which is why each test
        ' that changes a value here either sets it itself or puts it back in a Finally.
        Return GetType(frmAdmin).Assembly.GetType("pms_inv.Settings").GetProperty("Default").GetValue(Nothing, Nothing)
    End Function

    ''' <summary>
    ''' An attributes cache as the pages hand it on, with the one table a dialog reads at its index.
    ''' </summary>
    Private Shared Function cache(ByVal index As Integer, ByVal table As DataTable) As DataSet
        ' Filler tables T0 to T(index-1) push the given table to position index, where the dialog
        ' under test reads it. With index 0 no filler is added and the table is the DataSet's only
        ' one, as the GL account picker test uses.
        Dim ds As New DataSet
        For i As Integer = 0 To index - 1
            ds.Tables.Add("T" & i.ToString)
        Next
        ds.Tables.Add(table)
        Return ds
    End Function

    ''' <summary>
    ''' Table 5 of the attributes cache as InvBaseDB.attributes gives it: ordered by TransactionType.
    ''' </summary>
    Private Shared Function transactionTypes() As DataTable
        ' In alphabetical order, index 0 is Production Complete (7) and index 1 is Production
        ' Issue (9). The stock credit test expects the first to be preselected and the second to
        ' be handed back as 9.
        Return table("TransactionType,TransactionTypeID:Int32", New Object() {"Production Complete", 7}, New Object() {"Production Issue", 9}, New Object() {"Stock Adjustment", 4})
    End Function

    ''' <summary>
    ''' Table 1 of the order entry attributes cache (oeDB.oeAttributes): the ship methods.
    ''' </summary>
    Private Shared Function shipMethods() As DataTable
        ' Courier is ID 1 with a standard charge of 4.50, and Post is ID 2 with 2.00. The cash
        ' sale charges Courier times its conversion rate for delivery, and the quotation and order
        ' tests preset ID 2 and expect Post to be shown.
        Return table("ShipMethod,ShipMethodID:Int32,StdCharge:Decimal", New Object() {"Courier", 1, 4.5D}, New Object() {"Post", 2, 2D})
    End Function

    ''' <summary>
    ''' A cash sale of the lines for account 12, shipped by Courier, under the 20% tax code 3.
    ''' </summary>
    Private Shared Function cashSale(ByVal lines As DataTable, ByVal taxShipping As Boolean, ByVal conversionRate As Decimal) As frmMasOEPOSDLG1
        ' The helper sets only the fields the caller would set before showing the dialog. Each
        ' test passes the result to the driver itself, and its Using block disposes it.
        Dim dlg As New frmMasOEPOSDLG1
        dlg.Lines = lines
        dlg.UserID = 1
        dlg.UserS = "user"
        dlg.CurrencySymbol = "£"
        ' There is a single tax code, 3 at 20 percent, without Accum. Its TaxShipping comes from
        ' the argument, which decides whether the delivery charge is taxed as well.
        dlg.dtCodes = table("TaxCodeID:Int32,TaxCode,TaxRate:Decimal,TaxShipping:Boolean,Accum:Boolean", New Object() {3, "VAT", 20D, taxShipping, False})
        dlg.taxCodeID = 3
        dlg.ConversionRate = conversionRate
        ' The ship methods sit at table 1 of the order entry cache, behind one filler table.
        dlg.dsoeAttributesCache = cache(1, shipMethods())
        dlg.ShipMethodID = 1
        dlg.AccountID = 12
        Return dlg
    End Function

    ''' <summary>
    ''' One account's contracts as cu_admin_page1 hands them on.
    ''' </summary>
    Private Shared Function contracts() As DataTable
        ' This is one active contract, C100, for NUT-6 at 0.20. The customer contract test expects
        ' its number in txtSelectedContractNo as soon as the dialog opens.
        Return table("ContractNo,ItemNumber,Description,UnitPrice:Decimal,Unit:Int32,LeadTime:Int32,EffectiveFrom,EffectiveTill,MinQty:Int32,Notes,Status,DefaultContract:Int32,TransactionID:Int32,StatusID:Int32",
                     New Object() {"C100", "NUT-6", "Nut 6mm", 0.2D, 1, 5, "01/01/2024", "", 100, "", "Active", 0, 55, 22})
    End Function

    <Fact>
    Public Sub TaxValueMustBeADecimalAndCancelIsFlagged()
        Using drv As New WinFormsDriver, dlg As New frmAddTxModifyDLG
            drv.Show(dlg)
            ' Setting Text alone triggers the check: the comma and the percent sign are refused
            ' without any button being pressed, and valid text clears the error again.
            drv.Find(dlg, "txtTaxValue").Text = "12,5%"
            Assert.Equal("Value must be in a ##.00 format", drv.ErrorOf(dlg, "txtTaxValue"))
            drv.Find(dlg, "txtTaxValue").Text = "12.50"
            Assert.Equal("", drv.ErrorOf(dlg, "txtTaxValue"))
            drv.Click(dlg, "cmdLoadItem")
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.False(dlg.cancel)
            drv.Click(dlg, "cmdCancel")
            ' Cancel also closes with DialogResult.OK, so only the cancel field tells a caller
            ' that the user backed out, not DialogResult.
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.True(dlg.cancel)
        End Using
    End Sub

    <Fact>
    Public Sub ConnectionSettingsAreShownAndKeptOnlyOnOK()
        Dim s As Object = clientSettings()
        ' The three connection values are read first so the Finally can restore them.
        ' Settings.Default is shared by every test in the run, so a server name left at srv01
        ' would be seen by all later dialogs.
        Dim server As String = s("ConnectServer"), port As Integer = s("ConnectPort"), protocol As String = s("ConnectProtocol")
        Try
            Using drv As New WinFormsDriver, dlg As New frmAdmin
                drv.Show(dlg)
                Assert.Equal(server, drv.Find(dlg, "txtIP").Text)
                Assert.Equal(port.ToString, drv.Find(dlg, "txtPort").Text)
                Assert.Equal(protocol, drv.Find(dlg, "cmbProtocol").Text)
                drv.Find(dlg, "txtIP").Text = "srv01"
                ' After the server name has been edited, Cancel leaves the stored setting as it
                ' was read.
                drv.Click(dlg, "cmdCancel")
                Assert.Equal(server, s("ConnectServer"))
            End Using
            Using drv As New WinFormsDriver, dlg As New frmAdmin
                drv.Show(dlg)
                drv.Find(dlg, "txtIP").Text = "srv01"
                drv.Find(dlg, "txtPort").Text = "40100"
                ' The protocol is chosen by its item value, so the combo must hold "tcp" as an
                ' item for the selection to take.
                CType(drv.Find(dlg, "cmbProtocol"), ComboBox).SelectedItem = "tcp"
                drv.Click(dlg, "cmdOK")
                Assert.Equal("srv01", s("ConnectServer"))
                ' The port text "40100" is stored as the Integer 40100, not as a string.
                Assert.Equal(40100, s("ConnectPort"))
                Assert.Equal("tcp", s("ConnectProtocol"))
            End Using
        Finally
            s("ConnectServer") = server
            s("ConnectPort") = port
            s("ConnectProtocol") = protocol
        End Try
    End Sub

    <Fact>
    Public Sub PaymentModeNeedsAReferenceAndAnAmountAboveZero()
        Using drv As New WinFormsDriver, dlg As New frmbcModeDLG
            drv.Show(dlg)
            ' The pay type combo opens on its first entry without the test choosing one.
            Assert.Equal(0, CType(drv.Find(dlg, "cmbPayType"), ComboBox).SelectedIndex)
            ' The value -5.00 fails the format check itself, and in the same click the missing
            ' payment reference is also reported. Both errors are shown at once and the dialog
            ' stays open.
            drv.Find(dlg, "txtReceipt").Text = "-5.00"
            drv.Click(dlg, "cmdOK")
            Assert.Equal("Payment reference must be supplied", drv.ErrorOf(dlg, "txtPaymentReference"))
            Assert.Equal("Value must be in a ##.00 format.", drv.ErrorOf(dlg, "txtReceipt"))
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            drv.Find(dlg, "txtPaymentReference").Text = "A1"
            ' The value 0.00 passes the format check but is stopped by the zero check. The
            ' reference error is already gone, because A1 has been entered.
            drv.Find(dlg, "txtReceipt").Text = "0.00"
            drv.Click(dlg, "cmdOK")
            Assert.Equal("", drv.ErrorOf(dlg, "txtPaymentReference"))
            Assert.Equal("Value cannot be zero", drv.ErrorOf(dlg, "txtReceipt"))
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            drv.Find(dlg, "txtReceipt").Text = "25.00"
            drv.Click(dlg, "cmdOK")
            Assert.Equal("", drv.ErrorOf(dlg, "txtReceipt"))
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.False(dlg.Cancel)
        End Using
    End Sub

    <Fact>
    Public Sub DateRangeHandsBackTheDatesShownOrChosen()
        Using drv As New WinFormsDriver, dlg As New frmbcjrFromToDLG
            drv.Show(dlg)
            ' When the button is pressed without touching the pickers, the dialog hands back the
            ' dates the pickers showed on opening.
            drv.Click(dlg, "cmdLoadItem")
            Assert.Equal(CType(drv.Find(dlg, "DateTimePicker1"), DateTimePicker).Value, dlg.fromDate)
            Assert.Equal(CType(drv.Find(dlg, "DateTimePicker2"), DateTimePicker).Value, dlg.tillDate)
            CType(drv.Find(dlg, "DateTimePicker1"), DateTimePicker).Value = New Date(2024, 1, 1)
            CType(drv.Find(dlg, "DateTimePicker2"), DateTimePicker).Value = New Date(2024, 3, 31)
            drv.Click(dlg, "cmdLoadItem")
            Assert.Equal(New Date(2024, 1, 1), dlg.fromDate)
            Assert.Equal(New Date(2024, 3, 31), dlg.tillDate)
            Assert.False(dlg.cancel)
            drv.Click(dlg, "cmdCancel")
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.True(dlg.cancel)
        End Using
    End Sub

    <Fact>
    Public Sub QuotationStatusIsHandedBackAsItsStoredCode()
        ' codes(i) is the stored status that the i-th combo entry stands for, and the codes are
        ' not in sequence: for example the third entry (index 2) gives 16. Reordering the combo's
        ' entries would change which code each one returns.
        Dim codes As Integer() = {1, 3, 16, 25, 18}
        For i As Integer = 0 To codes.Length - 1
            Using drv As New WinFormsDriver, dlg As New frmMasNewQuoStatusUpdateDLG
                drv.Show(dlg)
                CType(drv.Find(dlg, "cmbQuotationStatus"), ComboBox).SelectedIndex = i
                drv.Click(dlg, "cmdOK")
                Assert.Equal(codes(i), dlg.NewStatusID)
                Assert.False(dlg.Cancel)
            End Using
        Next
        Using drv As New WinFormsDriver, dlg As New frmMasNewQuoStatusUpdateDLG
            drv.Show(dlg)
            drv.Click(dlg, "cmdCancel")
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.True(dlg.Cancel)
        End Using
    End Sub

    <Fact>
    Public Sub PickListEditShowsTheQtyAndHandsBackTheChosenAction()
        ' In this order, the labels give optionSel 1 to 4: Picked 1, Remove 2, NotPicked 3 and
        ' Cancel 4. Each of them closes the dialog with OK.
        Dim actions As String() = {"lblPicked", "lblRemove", "lblNotPicked", "lblCancel"}
        For i As Integer = 0 To actions.Length - 1
            Using drv As New WinFormsDriver, dlg As New frmShippingPickDLG
                ' Qty is set before Show because the form copies it into txtQty while it loads.
                dlg.Qty = 7
                drv.Show(dlg)
                Assert.Equal("7", member(Of ToolStripTextBox)(dlg, "txtQty").Text)
                raise(drv.Find(dlg, actions(i)), "OnClick")
                Assert.Equal(i + 1, dlg.optionSel)
                Assert.Equal(DialogResult.OK, dlg.DialogResult)
            End Using
        Next
        Using drv As New WinFormsDriver, dlg As New frmShippingPickDLG
            dlg.Qty = 7
            drv.Show(dlg)
            ' A quantity above the caller's 7 is refused with one message box, and the dialog
            ' stays open.
            member(Of ToolStripTextBox)(dlg, "txtQty").Text = "9"
            raise(drv.Find(dlg, "lblPicked"), "OnClick")
            Assert.Equal("Qty greater than order quantity", Assert.Single(drv.Messages))
            Assert.Equal(DialogResult.None, dlg.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub AdditionalTaxIsChargedOnNetShippingAndTaxSoFarAsTheCodeSays()
        ' VAT (20 percent, code 3) taxes shipping but not the tax charged so far. ECO (5 percent,
        ' code 5) has Accum, so it taxes the tax so far, but it does not tax shipping.
        Dim taxes As DataTable = table("TaxCodeID:Int32,TaxType:Int32,TaxCode,TaxRate:Decimal,Accum:Boolean,TaxShipping:Boolean",
                                       New Object() {3, 1, "VAT", 20D, False, True}, New Object() {5, 1, "ECO", 5D, True, False})
        Using drv As New WinFormsDriver, dlg As New frmAddTaxesDLG
            dlg.dtTaxes = taxes
            dlg.netValue = 200D
            dlg.TotalValue = 264D
            dlg.shippingcharges = 20D
            dlg.taxTillNow = 44D
            drv.Show(dlg)
            ' The caption shows the caller's four values with two decimals each.
            Assert.Equal("Additional Taxes  Invoice Net Value: 200.00  Shipping: 20.00  Tax: 44.00  Total Value: 264.00", dlg.Text)
            Dim grid As DataGrid = member(Of DataGrid)(dlg, "dgTaxCodes")
            Dim charged As ToolStripTextBox = member(Of ToolStripTextBox)(dlg, "txtTaxCharged")
            grid.CurrentRowIndex = 0
            raise(grid, "OnClick")
            ' For VAT, 20 percent of the net 200 plus the shipping 20 is 44, shown with four
            ' decimals as 44.0000.
            Assert.Equal("44.0000", charged.Text)
            Assert.Equal("VAT", dlg.TaxCode)
            Assert.Equal(3, dlg.TaxCodeID)
            Assert.True(dlg.TaxShipping)
            grid.CurrentRowIndex = 1
            raise(grid, "OnClick")
            Assert.True(CType(drv.Find(dlg, "chkTaxTotal"), CheckBox).Checked)
            ' For ECO, 5 percent of the net 200 plus the tax so far of 44 is 12.20. The shipping
            ' of 20 is left out, and the Accum flag ticks chkTaxTotal.
            Assert.Equal("12.2000", charged.Text)
            Assert.Equal(5D, dlg.TaxRate)
            Assert.False(dlg.TaxShipping)
            drv.Click(dlg, "btnClose")
            Assert.False(dlg.Cancel)
            ' A non-numeric charge is reported as soon as it is typed, before the box is closed.
            charged.Text = "twelve"
            ' Mono's ToolStripTextBox raises TextChanged twice for one change, so the box shows twice.
            Assert.Equal("Value must be in a ####.00 format", drv.Messages.Distinct().Single())
            ' Closing while the charge text is invalid sets Cancel to True, whereas the earlier
            ' close with 12.2000 left it False.
            drv.Click(dlg, "btnClose")
            Assert.True(dlg.Cancel)
        End Using
    End Sub

    <Fact>
    Public Sub TaxCodeItemsAreMappedOnlyByAnAdministrator()
        Dim codes As DataTable = table("TaxCodeID:Int32,TaxCode,TaxRate:Decimal", New Object() {3, "VAT", 20D})
        Dim s As Object = clientSettings()
        ' In these tests, UserType 0 is refused administrator actions and UserType 2 is let
        ' through. The test sets the value itself because the setting is shared.
        s("UserType") = 0
        Using drv As New WinFormsDriver, dlg As New frmInvRatesDLG
            dlg.dtItemTaxCodes = codes
            dlg.UserID = 1
            dlg.UserS = "user"
            drv.Show(dlg)
            ' The tax code combo shows the code and its rate as "VAT  -  %20".
            Assert.Equal("VAT  -  %20", drv.Find(dlg, "cmbTaxCode").Text)
            ' Loading the item rates reaches the server, which fails with accRptDB's error, so
            ' exactly one message is shown on opening.
            Assert.StartsWith("Tax Code - Inventory Items Mapping , Error  - unable to load item rates , accRptDB", Assert.Single(drv.Messages))
            drv.Click(dlg, "cmdSelectNewItem")
            Assert.Equal("You do not have permission for this action", drv.Messages(1))
            ' The refusal is the only further message, so the count is two.
            Assert.Equal(2, drv.Messages.Count)
        End Using
    End Sub

    <Fact>
    Public Sub CurrenciesAreAddedChangedAndRemovedOnlyByAnAdministrator()
        Dim s As Object = clientSettings()
        s("UserType") = 0
        Using drv As New WinFormsDriver, dlg As New frmCurrency
            dlg.UserID = 1
            dlg.UserS = "user"
            drv.Show(dlg)
            ' Counting the messages after Show lets the asserts skip whatever load errors the
            ' server's answers produced, however many there are.
            Dim loadErrors As Integer = drv.Messages.Count
            drv.Click(dlg, "btnAddNewItem")
            drv.Click(dlg, "btnUpdateContract")
            drv.Click(dlg, "btnDeleteContract")
            ' The add, update and delete buttons are refused in turn, each with the same message.
            Assert.Equal({"You do not have permission for this action", "You do not have permission for this action", "You do not have permission for this action"}, drv.Messages.Skip(loadErrors))
        End Using
    End Sub

    <Fact>
    Public Sub CurrencyIsRemovedOnlyWithTheUpdatePermission()
        PermissionsTests.PermissionsServer.Register()
        Dim s As Object = clientSettings()
        Try
            s("UserType") = 2
            Using drv As New WinFormsDriver, dlg As New frmCurrency
                dlg.UserID = 2
                dlg.UserS = "user"
                drv.Show(dlg)
                Dim loadErrors As Integer = drv.Messages.Count
                ' With UserType 2 the administrator check passes, and loadUserPer(12) must succeed
                ' before the delete. The refusal then comes from the loaded permissions, and its
                ' message ends with (4).
                Assert.True(dlg.loadUserPer(12))
                drv.Click(dlg, "btnDeleteContract")
                Assert.Equal({"You do not have permission to do this action.(4)"}, drv.Messages.Skip(loadErrors))
            End Using
        Finally
            ' The user type goes back to 0 even if an assert fails, because later tests read the
            ' same shared setting.
            s("UserType") = 0
        End Try
    End Sub

    <Fact>
    Public Sub StockCreditHandsBackTheChosenLocationAndTransactionType()
        ' B-02 holds no stock (Qty 0), but it is still listed.
        Dim locations As DataTable = table("PlantName,Location,LocationCode,Qty:Int32", New Object() {"Main", "A-01", "BIN1", 5}, New Object() {"Main", "B-02", "BIN2", 0})
        Using drv As New WinFormsDriver, dlg As New frmStockCreditWindow
            dlg.ItemNumber = "BOLT-6"
            dlg.JobNo = "W100"
            dlg.Qty = 12
            dlg.dtLoc = locations
            dlg.dsAttributesCache = cache(5, transactionTypes())
            drv.Show(dlg)
            Dim list As ListBox = CType(drv.Find(dlg, "listBoxStoreLocations"), ListBox)
            ' Each list entry reads plant, then location and location code, then quantity,
            ' separated by double-spaced dashes.
            Assert.Equal("Main  -  B-02 BIN2  -  0", list.Items(1))
            Assert.Equal("Production Complete", drv.Find(dlg, "cmbTransactionTypeCredit").Text)
            ' Clearing the type makes the assign button show a message box rather than an error
            ' icon, and the dialog stays open.
            clear(drv.Find(dlg, "cmbTransactionTypeCredit"))
            drv.Click(dlg, "cmdAssignStock")
            Assert.Equal("Transaction Type must be selected.", Assert.Single(drv.Messages))
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            CType(drv.Find(dlg, "cmbTransactionTypeCredit"), ComboBox).SelectedIndex = 1
            list.SelectedIndex = 1
            drv.Click(dlg, "cmdAssignStock")
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.False(dlg.cancel)
            Assert.Equal("B-02", dlg.StoreLocation)
            ' List index 1 gives Location B-02 (not its code BIN2), and combo index 1 gives
            ' Production Issue, ID 9.
            Assert.Equal(9, dlg.TransactionTypeID)
        End Using
    End Sub

    <Fact>
    Public Sub ReservedStockIssueNeedsATypeAndStaysOpenWhenTheServerRefuses()
        Using drv As New WinFormsDriver, dlg As New frmInvASMgt
            dlg.JobNo = "W100"
            dlg.ItemNumber = "BOLT-6"
            dlg.Qtya = 3
            dlg.StoreLocation = "A-01"
            dlg.dsValueRangeCache = cache(5, transactionTypes())
            drv.Show(dlg)
            Dim tabs As TabControl = CType(drv.Find(dlg, "TabControl1"), TabControl)
            ' The issue button sits on the second tab, which is selected before the click.
            tabs.SelectedIndex = 1
            Dim types As ComboBox = CType(drv.Find(dlg, "cmbTransactionType"), ComboBox)
            clear(types)
            drv.Click(dlg, "cmdAllocatedStockIssue")
            ' The confirmation question comes before the type check, so the user is asked to
            ' confirm first and is only then told that no type was chosen.
            Assert.Equal({"Issue allocated stock?", "Stock transaction type must be selected"}, drv.Messages)
            types.SelectedIndex = 1
            tabs.SelectedIndex = 0
            drv.Click(dlg, "cmdDeAllocateStockItem")
            Assert.Equal("De - allocate selected stock item?", drv.Messages(2))
            ' The de-allocation is asked for first and then refused by the server's error, and the
            ' dialog stays open with Cancel False.
            Assert.StartsWith("Reserved Stock Update , Error  - unable to deallocate stock , ", drv.Messages(3))
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            Assert.False(dlg.Cancel)
        End Using
    End Sub

    <Fact>
    Public Sub StockIsReservedOnlyForTheShortfallAndOnlyFromFreeStock()
        Using drv As New WinFormsDriver, dlg As New frmInvViewStock
            dlg.ItemNumber = "BOLT-6"
            dlg.JobNo = "W100"
            dlg.OrderQty = 10
            dlg.stockQty = 12
            drv.Show(dlg)
            ' An order of 10 against 12 in stock needs no reservation, so useQty is 0 and the
            ' allocate button is disabled.
            Assert.Equal(0, dlg.useQty)
            Assert.Equal("No reservation required", drv.Messages.Last())
            Assert.False(member(Of ToolStripButton)(dlg, "btnAllocate").Enabled)
        End Using
        Using drv As New WinFormsDriver, dlg As New frmInvViewStock
            dlg.ItemNumber = "BOLT-6"
            dlg.JobNo = "W100"
            dlg.OrderQty = 10
            dlg.stockQty = 4
            drv.Show(dlg)
            ' With 4 in stock, only the shortfall is reserved: 10 minus 4 is 6.
            Assert.Equal(6, dlg.useQty)
            Dim loadErrors As Integer = drv.Messages.Count
            drv.Click(dlg, "btnAllocate")
            ' The reservation is confirmed first and then refused, because no free stock is
            ' available.
            Assert.Equal({"Reserve this Qty?", "No free stock is available"}, drv.Messages.Skip(loadErrors))
        End Using
    End Sub

    <Fact>
    Public Sub TransferGoesToTheLocationTheCallerPresets()
        Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, dlg As New frmInvSTW
            ' The answer is registered before Show, because the form loads the item's locations
            ' while it opens.
            ServerDoor.Answers("rem_gen.IInventoryForm.loadLocations") = table("PlantName,Location,StoreLocation,LocationCode,Qty:Int32",
                New Object() {"Main", "A-01", "A-01", "BIN1", 5}, New Object() {"Main", "B-02", "B-02", "BIN2", 0})
            dlg.ItemNumber = "BOLT-6"
            dlg.UserS = "user"
            dlg.dsValueRangeCache = cache(5, transactionTypes())
            drv.Show(dlg)
            dlg.setTOLocation("B-02")
            Assert.Equal(0, CType(drv.Find(dlg, "ListBoxFrom"), ListBox).SelectedIndex)
            ' setTOLocation("B-02") selects the second entry of the To list, while the From list
            ' stays on its first entry.
            Assert.Equal(1, CType(drv.Find(dlg, "ListBoxTo"), ListBox).SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub SimilarItemStaysListedWhenTheServerCannotRemoveIt()
        Dim similar As DataTable = table("Similar,SimilarDesc", New Object() {"NUT-6", "NUT-6: Nut 6mm"})
        Using drv As New WinFormsDriver, dlg As New frmInvSimilarLinked
            dlg.UserID = 1
            dlg.UserS = "user"
            dlg.ItemNumber = "BOLT-6"
            dlg.dtSimilar = similar
            drv.Show(dlg)
            Assert.Equal("NUT-6: Nut 6mm", CType(drv.Find(dlg, "ListBoxSimilarItems"), ListBox).Text)
            drv.Click(dlg, "btnDelete")
            Assert.StartsWith("Inventory Status - Associate Similar Items , Error  - unable to delete Similar Item , ", Assert.Single(drv.Messages))
            ' The server's failure to delete leaves the caller's table with its one row.
            Assert.Equal(1, similar.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub StockAdjustmentAndTransferAreNotOpenedWithoutTheItemsLocations()
        Using drv As New WinFormsDriver, dlg As New frmInvSAW
            dlg.ItemNumber = "BOLT-6"
            dlg.UserID = 1
            dlg.UserS = "user"
            dlg.dsValueRangeCache = cache(5, transactionTypes())
            ' LoadStoreLocations is called without showing the form. It returns False when the
            ' server's read fails, and reports the failure in one message.
            Assert.False(dlg.LoadStoreLocations())
            Assert.StartsWith("Inventory Stock Adjustments , Error  - unable to load store locations and stock records for this item., InvBaseDB", Assert.Single(drv.Messages))
        End Using
        Using drv As New WinFormsDriver, dlg As New frmInvSTW
            dlg.ItemNumber = "BOLT-6"
            dlg.UserID = 1
            dlg.UserS = "user"
            dlg.dsValueRangeCache = cache(5, transactionTypes())
            Assert.False(dlg.LoadStoreLocations())
            Assert.Contains("InvBaseDB", Assert.Single(drv.Messages))
        End Using
        ' The transfer opens on the Transfer type also when the types are not stored alphabetically.
        Using drv As New WinFormsDriver, dlg As New frmInvSTW
            dlg.ItemNumber = "BOLT-6"
            dlg.UserID = 1
            dlg.UserS = "user"
            dlg.dsValueRangeCache = cache(5, table("TransactionType,TransactionTypeID:Int32", New Object() {"Transfer", 3}, New Object() {"Stock Adjustment", 4}, New Object() {"Production Complete", 7}))
            drv.Show(dlg)
            Dim types As ComboBox = CType(drv.Find(dlg, "cmbTransactionType"), ComboBox)
            Assert.Equal("Transfer", types.Text)
            ' Both the shown text and SelectedValue 3 point at Transfer, although it is not the
            ' first entry alphabetically.
            Assert.Equal(3, types.SelectedValue)
        End Using
    End Sub

    <Fact>
    Public Sub NewSellingPriceIsCheckedAndGetsItsDefaultsBeforeItIsSent()
        ' The price types sit at table 4 of the pricing cache.
        Dim priceTypes As DataTable = table("PriceType,PriceTypeID:Int32", New Object() {"Retail", 1}, New Object() {"Trade", 2})
        Using drv As New WinFormsDriver, dlg As New frmInvPricesDLG
            dlg.ItemNumber = "BOLT-6"
            dlg.UserID = 1
            dlg.UserS = "user"
            dlg.dsSalesPricing = cache(4, priceTypes)
            drv.Show(dlg)
            Assert.StartsWith("Item Selling Prices , Error  - unable to load price data  , ", Assert.Single(drv.Messages))
            clear(drv.Find(dlg, "cmbPriceType"))
            drv.Find(dlg, "txtUnitPrice").Text = "1,50"
            drv.Find(dlg, "txtLeadTime").Text = ""
            drv.Find(dlg, "txtQtyBreak").Text = "2.5"
            drv.Click(dlg, "btnSave")
            Assert.Equal("Error - price type must be selected.", drv.ErrorOf(dlg, "cmbPriceType"))
            Assert.Equal("Error - Value must be in a ##.00 format.", drv.ErrorOf(dlg, "txtUnitPrice"))
            ' All three checks report in one click. The empty lead time is filled with the default
            ' 5, and no message box is added, since the save stops before the server.
            Assert.Equal("5", drv.Find(dlg, "txtLeadTime").Text)
            Assert.Equal("Error - Value must be whole number.", drv.ErrorOf(dlg, "txtQtyBreak"))
            Assert.Single(drv.Messages)
            CType(drv.Find(dlg, "cmbPriceType"), ComboBox).SelectedIndex = 1
            drv.Find(dlg, "txtUnitPrice").Text = "1.50"
            drv.Find(dlg, "txtQtyBreak").Text = ""
            drv.Click(dlg, "btnSave")
            ' An empty quantity break is defaulted to 1. The save then reaches the server, whose
            ' insert fails with a second message.
            Assert.Equal("1", drv.Find(dlg, "txtQtyBreak").Text)
            Assert.Equal("", drv.ErrorOf(dlg, "cmbPriceType"))
            Assert.StartsWith("Item Selling Prices , Error  - unable to insert new item price data  , ", drv.Messages(1))
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            drv.Find(dlg, "txtQtyBreak").Text = "2.5"
            drv.Click(dlg, "btnSave")
            ' The value 2.5 is again refused as not a whole number, so the dialog stays open.
            Assert.Equal(DialogResult.None, dlg.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub NewBuildCostIsCheckedAndCountsOnceWithoutUnits()
        Dim costTypes As DataTable = table("Both,TypeDC,Code,TypeID:Int32", New Object() {"LB: Labour", "Labour", "LB", 1}, New Object() {"PK: Packing", "Packing", "PK", 2})
        Using drv As New WinFormsDriver, dlg As New frmInvProCostsDLG
            dlg.UserID = 1
            dlg.UserS = "user"
            ' The cost types sit at table 7, and the combo shows their Both text.
            dlg.dsAttributesCache = cache(7, costTypes)
            dlg.m_ItemNumber = "BOLT-6"
            dlg.m_ItemDescription = "Bolt 6mm"
            drv.Show(dlg)
            Dim loadErrors As Integer = drv.Messages.Count
            Dim types As ComboBox = CType(drv.Find(dlg, "cmbCostType"), ComboBox)
            clear(types)
            drv.Click(dlg, "btnSave")
            Assert.Equal("Cost type must be selected", drv.ErrorOf(dlg, "cmbCostType"))
            types.SelectedIndex = 1
            ' The value 2.5.0, with two decimal points, fails the ##.00 format.
            drv.Find(dlg, "txtFixedCostValue").Text = "2.5.0"
            drv.Click(dlg, "btnSave")
            Assert.Equal("", drv.ErrorOf(dlg, "cmbCostType"))
            Assert.Equal("Error  - Value must be in a ##.00 format.", drv.ErrorOf(dlg, "txtFixedCostValue"))
            drv.Find(dlg, "txtFixedCostValue").Text = "2.50"
            drv.Find(dlg, "txtUnits").Text = ""
            drv.Click(dlg, "btnSave")
            ' Empty units are set to 1.00 before the insert is tried. The server's failure is
            ' reported under a title naming the item and its description.
            Assert.Equal("1.00", drv.Find(dlg, "txtUnits").Text)
            Assert.StartsWith("Update Build cost details: BOLT-6  Bolt 6mm , Error  - unable to insert data  , ", drv.Messages(loadErrors))
        End Using
    End Sub

    <Fact>
    Public Sub SupplierTermsNeedWholeLeadTimeAndMinQtyAndADecimalPrice()
        Using drv As New WinFormsDriver, dlg As New frmInvAltSuppliersDLG
            dlg.ItemNumber = "BOLT-6"
            dlg.UserID = 1
            dlg.UserS = "user"
            drv.Show(dlg)
            Dim loadErrors As Integer = drv.Messages.Count
            drv.Find(dlg, "txtLeadTimePurch").Text = "1.5"
            drv.Find(dlg, "txtMinQty").Text = "10"
            drv.Find(dlg, "txtUnitPricePurch").Text = "abc"
            drv.Click(dlg, "btnUpdateItemdetails")
            ' Only the lead time's error is asserted after this first click, although the price is
            ' invalid too.
            Assert.Equal("Enter a whole number. e.g.(1,2,3..)", drv.ErrorOf(dlg, "txtLeadTimePurch"))
            drv.Find(dlg, "txtLeadTimePurch").Text = "5"
            drv.Find(dlg, "txtMinQty").Text = "x"
            drv.Click(dlg, "btnUpdateItemdetails")
            Assert.Equal("", drv.ErrorOf(dlg, "txtLeadTimePurch"))
            Assert.Equal("Enter a whole number. e.g.(1,2,3..)", drv.ErrorOf(dlg, "txtMinQty"))
            drv.Find(dlg, "txtMinQty").Text = "10"
            drv.Click(dlg, "btnUpdateItemdetails")
            Assert.Equal("Price must be entered in a ##.00 format.", drv.ErrorOf(dlg, "txtUnitPricePurch"))
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            ' None of the three refusals showed a message box: the count is still the one left
            ' after loading.
            Assert.Equal(loadErrors, drv.Messages.Count)
            drv.Find(dlg, "txtUnitPricePurch").Text = "1.50"
            drv.Click(dlg, "cmdSetAsCurrent")
            ' With every field valid, the set-as-current button still leaves the dialog open.
            Assert.Equal(DialogResult.None, dlg.DialogResult)
        End Using
    End Sub

    ''' <summary>
    ''' The account types and chart as GLAccDB gives them (loadAttributes table 0, loadAccountIndex),
    ''' handed on as frmSelectGLAccountDialog does; no filter position saved, as for a new user.
    ''' </summary>
    <Fact>
    Public Sub AccountIndexFiltersByTypeAndHandsBackTheAccountClicked()
        ' Passing False means a missing key raises no error, so the dialog opens on its default
        ' filter.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\Beltevex\AccountsGLChartIndex", False)
        Using drv As New WinFormsDriver, dlg As New frmGeneralLedgerIndex
            dlg.dtTypes = table("AccountRange,TypeID:Int32", New Object() {"Bank", 9}, New Object() {"Income", 4})
            dlg.dtGLIndex = table("AccountID:Int32,AccountName,Type,AccountTypeID:Int32,DefaultID:Int32,DefaultDescrption,DateCreated",
                                  New Object() {1200, "Current account", "Bank", 9, 0, "", ""},
                                  New Object() {1210, "Petty cash", "Bank", 9, 0, "", ""},
                                  New Object() {4000, "Sales", "Income", 4, 1, "Sales", ""})
            drv.Show(dlg)
            Dim types As ToolStripComboBox = member(Of ToolStripComboBox)(dlg, "cmbType")
            Dim grid As DataGrid = member(Of DataGrid)(dlg, "dgTransactions")
            Assert.Equal("Chart of Accounts", types.Text)
            ' The unfiltered view shows all three accounts.
            Assert.Equal("Accounts: 3", grid.CaptionText)
            Assert.Equal("", dlg.dtGLIndex.Rows(1)("Type"))
            ' A type repeated from the row above is blanked (1210 under Bank), and a new type
            ' (Income at 4000) is kept.
            Assert.Equal("Income", dlg.dtGLIndex.Rows(2)("Type"))
            types.SelectedIndex = 2
            ' Entry 2 is Income, with one account; entry 1 is Bank, with two.
            Assert.Equal("Accounts: 1", grid.CaptionText)
            types.SelectedIndex = 1
            Assert.Equal("Accounts: 2", grid.CaptionText)
            grid.CurrentRowIndex = 1
            raise(grid, "OnClick")
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.False(dlg.cancel)
            ' Row 1 of the Bank-filtered view is 1210, Petty cash, so the clicked index counts
            ' within the filtered rows.
            Assert.Equal(1210, dlg.AccountID)
            Assert.Equal("Petty cash", dlg.AccountName)
            Assert.Empty(drv.Messages)
        End Using
        Using drv As New WinFormsDriver, dlg As New frmGeneralLedgerIndex
            dlg.dtTypes = table("AccountRange,TypeID:Int32", New Object() {"Bank", 9})
            drv.Show(dlg)
            ' With no dtGLIndex handed on, the index load reports its error.
            Assert.Contains(drv.Messages, Function(m) m.Contains("Error - unable to load index"))
        End Using
    End Sub

    <Fact>
    Public Sub PostingPreviewTotalsOnlyUnpostedInvoicesAndBlocksPostingWithoutDefaults()
        Using drv As New WinFormsDriver, dlg As New frmSIJglPostDLG
            dlg.UserS = "user"
            dlg.Ledger = "sj"
            dlg.dtTransactions = table("InvoiceNo,Posted:Boolean,Net:Decimal,Tax:Decimal,Shipping:Decimal",
                                       New Object() {"I1", False, 100D, 20D, 10D},
                                       New Object() {"I2", True, 50D, 10D, 0D},
                                       New Object() {"I3", False, 30D, 6D, 0D})
            ' Load has run when Mono's DataGrid, focused as the form shows, fails to enter its
            ' first cell in a grid with no rows; .NET's does not.
            Try
                ' The table has rows but also carries its own columns, so the grid may still raise
                ' this exception; catching it lets Load's results be checked.
                drv.Show(dlg)
            Catch ex As IndexOutOfRangeException
            End Try
            ' Only the unposted invoices I1 and I3 are totalled: net 100+30=130, tax 20+6=26,
            ' shipping 10+0=10. I2 is posted and left out.
            Assert.Equal("Net: 130.0000  Tax: 26.0000  Shipping: 10.0000", member(Of DataGrid)(dlg, "dgTransactions").CaptionText)
            Assert.StartsWith("Unable to verify GL Sales default.", Assert.Single(drv.Messages))
            ' The sales default cannot be verified, so posting stays disabled.
            Assert.False(member(Of ToolStripButton)(dlg, "btnMakePayment").Enabled)
            drv.Click(dlg, "cmdClose")
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            ' Close, like Cancel in other dialogs here, gives OK with cancel set.
            Assert.True(dlg.cancel)
        End Using
        Using drv As New WinFormsDriver, dlg As New frmSIJglPostDLG
            dlg.UserS = "user"
            dlg.Ledger = "cb"
            ' The cash book ledger has other columns and checks the Debtors default instead of
            ' Sales, with the same blocked result.
            dlg.dtTransactions = table("Posted:Boolean,Dr,Cr,Ledger:Int32,Discount:Decimal", New Object() {False, "100.00", "", 3, 0D})
            Try
                drv.Show(dlg)
            Catch ex As IndexOutOfRangeException
            End Try
            Assert.StartsWith("Unable to verify GL Debtors default.", Assert.Single(drv.Messages))
            Assert.False(member(Of ToolStripButton)(dlg, "btnMakePayment").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub QuotationIsDueAfterTheLongestLeadTimeAndStaysOpenWhenTheServerGivesNoNumber()
        Using drv As New WinFormsDriver, dlg As New frmMasOEConfQuoteDLG
            dlg.UserID = 1
            dlg.UserS = "user"
            dlg.OrderLines = table("ItemNumber,LeadTime:Int32", New Object() {"BOLT-6", 3}, New Object() {"NUT-6", 7})
            dlg.dsoeAttributesCache = cache(1, shipMethods())
            dlg.AccountID = 12
            dlg.AddressID = 10
            dlg.ShipMethodID = 2
            drv.Show(dlg)
            ' Lead times of 3 and 7 put the required date 7 days from today, the longest of the
            ' two.
            Assert.Equal(Date.Today.AddDays(7), CType(drv.Find(dlg, "DateTimeDateReq"), DateTimePicker).Value.Date)
            Dim ships As ComboBox = CType(drv.Find(dlg, "cmbShipMethod"), ComboBox)
            ' ShipMethodID 2 preselects Post.
            Assert.Equal("Post", ships.Text)
            ' Although it has four digits, 2590 is not a valid hhmm time.
            drv.Find(dlg, "txtTimeRequired").Text = "2590"
            clear(ships)
            drv.Click(dlg, "cmdSaveAsQuotation")
            Assert.Equal("Enter time in a hhmm format", drv.ErrorOf(dlg, "txtTimeRequired"))
            Assert.Equal("A Ship method must be selected.", drv.ErrorOf(dlg, "cmbShipMethod"))
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            ' Both refusals stay in error icons, with no message box.
            Assert.Empty(drv.Messages)
            drv.Find(dlg, "txtTimeRequired").Text = "1430"
            ships.SelectedIndex = 0
            drv.Click(dlg, "cmdSaveAsQuotation")
            ' The server gives no quotation ID, so nothing is saved and the dialog stays open, not
            ' cancelled.
            Assert.StartsWith("Confirm Quotation - Product Configuration , Error  - unable to get Quotation ID  , ", Assert.Single(drv.Messages))
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            Assert.False(dlg.cancel)
        End Using
    End Sub

    <Fact>
    Public Sub QuotationIsSavedWithThePickedStatusAndClosingUnsavedKeepsTheLines()
        Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, dlg As New frmMasOEConfQuoteDLG
            ServerDoor.Answers("rem_gen.IorderEntry.oeQuotationIDget") = 42
            ServerDoor.Answers("rem_gen.IorderEntry.insertQuotation") = Nothing
            dlg.UserS = "user"
            dlg.OrderLines = table("ItemNumber,LeadTime:Int32", New Object() {"BOLT-6", 3})
            dlg.dsoeAttributesCache = cache(1, shipMethods())
            dlg.ShipMethodID = 2
            drv.Show(dlg)
            drv.Find(dlg, "txtTimeRequired").Text = "1430"
            CType(drv.Find(dlg, "cmbStatus"), ComboBox).SelectedIndex = 1
            drv.Click(dlg, "cmdSaveAsQuotation")
            ' Status entry 1 is sent as 16, as argument 6 (counted from 0) of insertQuotation.
            Assert.Equal(16, CInt(ServerDoor.Sent("rem_gen.IorderEntry.insertQuotation")(6)))
        End Using
        Using drv As New WinFormsDriver, dlg As New frmMasOEConfQuoteDLG
            dlg.dsoeAttributesCache = cache(1, shipMethods())
            drv.Show(dlg)
            dlg.Close()
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            ' Closing the form without saving gives OK with cancel set.
            Assert.True(dlg.cancel)
        End Using
    End Sub

    <Fact>
    Public Sub SalesOrderIsNotNumberedWhenTheServerGivesNoSalesRefAndExitAsksFirst()
        ' A WorkOrder of Nothing is stored as DBNull, which is what the failed numbering must
        ' leave behind.
        Dim lines As DataTable = table("ItemNumber,LeadTime:Int32,WorkOrder", New Object() {"BOLT-6", 3, Nothing}, New Object() {"NUT-6", 7, Nothing})
        ' This gives the dialog's filepath setting a folder that exists, so the save is not
        ' stopped for want of one.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Beltevex\OE8").SetValue("filepath", IO.Path.GetTempPath())
        Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, dlg As New frmMasOEConfdlg
            dlg.Lines = lines
            dlg.UserID = 1
            dlg.UserS = "user"
            dlg.dtAddresses = table("AddressType,AddressTypeID:Int32,AddressID:Int32", New Object() {"Delivery", 2, 11}, New Object() {"Invoice", 1, 10})
            dlg.dsoeAttributesCache = cache(1, shipMethods())
            dlg.AccountID = 12
            dlg.AddressID = 10
            dlg.ShipMethodID = 2
            drv.Show(dlg)
            Assert.Equal(Date.Today.AddDays(7), CType(drv.Find(dlg, "DateTimeDateReq"), DateTimePicker).Value.Date)
            ' AddressID 10 selects the Invoice address type.
            Assert.Equal("Invoice", drv.Find(dlg, "cmbAddressType").Text)
            Assert.Equal("Post", drv.Find(dlg, "cmbShipMethod").Text)
            drv.Find(dlg, "txtNotes").Text = New String("n"c, 251)
            ' The 251-character note is refused as it is typed.
            Assert.Equal("Notes cannot exceed 250 characters", drv.ErrorOf(dlg, "txtNotes"))
            drv.Find(dlg, "txtTimeRequired").Text = "14:30"
            drv.Click(dlg, "cmdAcceptWODetails")
            Assert.Equal("Enter time in a hhmm format", drv.ErrorOf(dlg, "txtTimeRequired"))
            Assert.Empty(drv.Messages)
            drv.Find(dlg, "txtTimeRequired").Text = "1430"
            drv.Click(dlg, "cmdAcceptWODetails")
            ' Although the time is now valid, the server gives no sales ref, so the lines stay
            ' unnumbered and the accept button stays enabled.
            Assert.StartsWith("Confirm Sales Order , Error  - unable to create new sales ref , ", Assert.Single(drv.Messages))
            Assert.True(IsDBNull(lines.Rows(1)("WorkOrder")))
            Assert.True(drv.Find(dlg, "cmdAcceptWODetails").Enabled)
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            drv.Reply = DialogResult.Cancel
            drv.Click(dlg, "cmdOK")
            Assert.Equal("Order not saved. Exit Anyway? ", drv.Messages(1))
            ' With the exit question answered Cancel, the dialog stays open.
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            ' Once saved, an acknowledgement whose company addresses cannot be loaded is reported.
            ServerDoor.Answers("rem_gen.IorderEntry.oeWorkOrderget") = "SO77"
            ' The line insert is answered as well, so the accept completes.
            ServerDoor.Answers("rem_gen.IorderEntry.oeOrderLinesinsert") = Nothing
            CType(drv.Find(dlg, "chkAck"), CheckBox).Checked = False
            drv.Click(dlg, "cmdAcceptWODetails")
            ' The second line's work order is the sales ref followed by W2.
            Assert.Equal("SO77W2", lines.Rows(1)("WorkOrder"))
            drv.Click(dlg, "cmdAck")
            ' The acknowledgement is requested through cmdAck. Loading the company addresses
            ' fails, and the failure is the third message.
            Assert.StartsWith("Confirm Sales Order , Error  - unable to create acknowledgement , ", drv.Messages(2))
        End Using
    End Sub

    ''' <summary>
    ''' A cash sale of 3 x 9.999 (priced at 10.00) and 1 x 20.00 less 10%, shipped by Courier (4.50
    ''' at a conversion rate of 1.2), under a 20% tax code that also taxes delivery.
    ''' </summary>
    <Fact>
    Public Sub CashSaleTotalsTaxDeliveryAndTakesCashWithChangeButNoCardOverpayment()
        Using drv As New WinFormsDriver, dlg As frmMasOEPOSDLG1 = cashSale(table("ItemNumber,UnitPrice:Decimal,OrderQty:Int32,ItemDiscount:Decimal,TaxCodeID:Int32",
                              New Object() {"BOLT-6", 9.999D, 3, 0D, 0}, New Object() {"NUT-6", 20D, 1, 10D, 0}), True, 1.2D)
            drv.Show(dlg)
            ' Courier's 4.50 times the conversion rate of 1.2 gives 5.40.
            Assert.Equal("5.40", drv.Find(dlg, "txtDeliveryCharge").Text)
            ' BOLT-6 at 10.00 times 3 is 30.00, and NUT-6 at 20.00 less 10 percent is 18.00, so
            ' the net is 48.00.
            Assert.Equal("Net: 48.00", drv.Find(dlg, "lblNetValue").Text)
            Assert.Equal("Discount: 2.00", drv.Find(dlg, "lblDiscount").Text)
            ' Tax is 20 percent of 48.00 plus the taxed delivery of 5.40, which is 10.68. The
            ' total is 48.00+5.40+10.68=64.08.
            Assert.Equal("Tax: 10.68", drv.Find(dlg, "lbltotalTax").Text)
            Assert.Equal("Total £ 64.08", drv.Find(dlg, "lblTotal").Text)
            Dim value As ToolStripTextBox = member(Of ToolStripTextBox)(dlg, "txtValue")
            Dim payments As ToolStripComboBox = member(Of ToolStripComboBox)(dlg, "cmbTransactions")
            ' The payment box is prefilled with the total.
            Assert.Equal("64.08", value.Text)
            drv.Find(dlg, "txtDeliveryCharge").Text = "0.00"
            ' With no delivery, tax is 20 percent of 48.00, which is 9.60, and the total is 57.60.
            Assert.Equal("Tax: 9.60", drv.Find(dlg, "lbltotalTax").Text)
            Assert.Equal("Total £ 57.60", drv.Find(dlg, "lblTotal").Text)
            Dim tabs As TabControl = CType(drv.Find(dlg, "TabControl1"), TabControl)
            tabs.SelectedIndex = 0
            value.Text = "60.00"
            drv.Click(dlg, "cmbPayment")
            ' Cash of 60.00 against 57.60 records a payment of 57.60 and gives 2.40 change. The
            ' box is left at .00.
            Assert.Equal("Change Given: £ 2.40", member(Of ToolStripStatusLabel)(dlg, "lblCashBalance").Text)
            Assert.Equal("Cash    57.60   ", payments.Items(0))
            Assert.Equal(".00", value.Text)
            drv.Click(dlg, "cmdReset")
            ' Reset empties the list of payments taken.
            Assert.Equal(0, payments.Items.Count)
            tabs.SelectedIndex = 1
            clear(drv.Find(dlg, "cmbCardType"))
            value.Text = "20.00"
            drv.Click(dlg, "cmbPayment")
            Assert.Equal("Card type must be selected", drv.ErrorOf(dlg, "cmbCardType"))
            ' A card payment needs both a card type and a card number, and both are reported in
            ' one click.
            Assert.Equal("Card no must be entered", drv.ErrorOf(dlg, "txtCardNo"))
            CType(drv.Find(dlg, "cmbCardType"), ComboBox).SelectedIndex = 1
            drv.Find(dlg, "txtCardNo").Text = "4111"
            value.Text = "60.00"
            drv.Click(dlg, "cmbPayment")
            Assert.Equal("Payment greater than total", drv.ErrorOf(dlg, "lblTotal"))
            ' A card may not pay more than the total: 60.00 against 57.60 is refused, and nothing
            ' is recorded.
            Assert.Equal(0, payments.Items.Count)
            value.Text = "20.00"
            drv.Click(dlg, "cmbPayment")
            Assert.Equal("Card    20.00   No: 4111  ", payments.Items(0))
            ' Card 20.00 leaves 57.60-20.00=37.60 in the payment box.
            Assert.Equal("37.60", value.Text)
        End Using
        Using drv As New WinFormsDriver, dlg As frmMasOEPOSDLG1 = cashSale(table("ItemNumber,UnitPrice:Decimal,OrderQty:Int32,ItemDiscount:Decimal,TaxCodeID:Int32", New Object() {"BOLT-6", 10D, 3, 10D, 0}), False, 1D)
            drv.Show(dlg)
            ' BOLT-6 at 10.00 times 3, less 10 percent, is 27.00. Tax is 20 percent of that, 5.40,
            ' because this tax code leaves the 4.50 delivery untaxed.
            Assert.Equal("Net: 27.00", drv.Find(dlg, "lblNetValue").Text)
            Assert.Equal("Tax: 5.40", drv.Find(dlg, "lbltotalTax").Text)
        End Using
        ' A paid sale saved while the company addresses cannot be read is reported and not saved.
        Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, dlg As frmMasOEPOSDLG1 = cashSale(table("ItemNumber,UnitPrice:Decimal,OrderQty:Int32,ItemDiscount:Decimal,TaxCodeID:Int32", New Object() {"BOLT-6", 10D, 3, 10D, 0}), False, 1D)
            ServerDoor.Answers("rem_gen.IglAccountsform.loadAccountIndex1") = table("AccountID:Int32,AccountName,AccountTypeID:Int32", New Object() {1200, "Bank", 9})
            drv.Show(dlg)
            CType(drv.Find(dlg, "TabControl1"), TabControl).SelectedIndex = 0
            drv.Click(dlg, "cmbPayment")
            member(Of ToolStripComboBox)(dlg, "cmbBankAccount").SelectedIndex = 1
            drv.Click(dlg, "btnSaveNewItems")
            Assert.Contains(drv.Messages, Function(m) m.Contains("Error  - unable to load company addresses"))
            ' The failed address read leaves lblSaved empty, so the sale is not shown as saved.
            Assert.Equal("", member(Of ToolStripStatusLabel)(dlg, "lblSaved").Text)
        End Using
    End Sub

    <Fact>
    Public Sub ShipmentIsHeldWhileALineHasNoStockAndTheLineCanBeDropped()
        ' W2 has no stock and no location, which the dialog marks as a row error on opening.
        Dim lines As DataTable = table("WorkOrderID,ItemNumber,ItemDescription,OrderQty:Int32,StockQty:Int32,UnitQty:Int32,Warehouse,Location,UnitPrice:Decimal,ItemDiscount:Decimal",
                                       New Object() {"W1", "BOLT-6", "Bolt 6mm", 5, 5, 1, "Main", "A-01", 0.2D, 0D},
                                       New Object() {"W2", "NUT-6", "Nut 6mm", 4, 0, 1, "Main", "", 0.1D, 0D})
        lines.TableName = "Lines"
        Using drv As New WinFormsDriver, dlg As New frmShippingDLG
            dlg.UserID = 1
            dlg.UserS = "user"
            dlg.dsoeAttributesCache = cache(1, shipMethods())
            dlg.trnType = "std"
            dlg.ShipMethodID = 2
            dlg.AccountID = 12
            dlg.AddressID = 10
            dlg.AccountName = "Acme"
            dlg.dtLines = lines
            dlg.ShippingRefNo = "PN7"
            drv.Show(dlg)
            Dim loadErrors As Integer = drv.Messages.Count
            Dim grid As DataGrid = CType(drv.Find(dlg, "DataGrid1"), DataGrid)
            ' The error sits on the Location column of the line that has no stock.
            Assert.Equal("No Allocated Stock", lines.Rows(1).GetColumnError("Location"))
            CType(drv.Find(dlg, "cmbPrintAcrobat"), ComboBox).SelectedIndex = 0
            CType(drv.Find(dlg, "chkIncludeAddressLabels"), CheckBox).Checked = False
            drv.Click(dlg, "cmdPrintAdviceNote")
            ' Printing the advice note is blocked while the row error stands.
            Assert.Equal("Errors must be cleared before shipment details can be saved.", drv.Messages(loadErrors))
            grid.CurrentRowIndex = 1
            ' A double-click on the faulty line drops it from the caller's table, and the caption
            ' follows the new count.
            raise(grid, "OnDoubleClick")
            Assert.Equal(1, lines.Rows.Count)
            Assert.Equal("No of Order Lines:  1", grid.CaptionText)
            drv.Find(dlg, "txtShippingCharges").Text = "4,50"
            drv.Click(dlg, "cmdPrintAdviceNote")
            ' The comma in 4,50 fails the ##.00 format.
            Assert.Equal("Shipping charges must be specified in a ##.00 format", drv.ErrorOf(dlg, "txtShippingCharges"))
            drv.Find(dlg, "txtShippingCharges").Text = ""
            drv.Click(dlg, "cmdPrintAdviceNote")
            ' An empty shipping charge is set to 0.00 and accepted.
            Assert.Equal("0.00", drv.Find(dlg, "txtShippingCharges").Text)
            Assert.Equal("", drv.ErrorOf(dlg, "txtShippingCharges"))
            drv.Reply = DialogResult.No
            drv.Click(dlg, "cmdCancel")
            Assert.Equal("Exit without completing Shipment?", drv.Messages.Last())
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            ' Answering No to the exit question keeps the dialog open and Shipped False.
            Assert.False(dlg.Shipped)
        End Using
    End Sub

    <Fact>
    Public Sub WorksOrderCompletionChecksTheQtyShortfallAndOverrun()
        Dim s As Object = clientSettings()
        s("UserType") = 0
        Using drv As New WinFormsDriver, dlg As New frmproCompletedDLG
            ' The reject codes sit at table 8, and the combo lists "No reject code needed" ahead
            ' of them.
            dlg.dsAttributesCache = cache(8, table("Both,TypeRJ,Code,TypeID:Int32", New Object() {"DM: Damaged", "Damaged", "DM", 4}))
            dlg.UserID = 1
            dlg.UserS = "user"
            dlg.ItemNumber = "ASSY-1"
            dlg.LevelsID = 1
            dlg.JobNo = "W100"
            dlg.AckDate = "2024-05-01 17:00"
            dlg.OrderQty = 10
            dlg.Status = "Released"
            dlg.BuildBuyRule = "Build"
            drv.Show(dlg)
            Dim qty As Control = drv.Find(dlg, "txtOrderQty")
            Dim rejects As ComboBox = CType(drv.Find(dlg, "cmbReject"), ComboBox)
            Assert.Equal("10", qty.Text)
            Assert.Equal("No reject code needed", rejects.Items.Cast(Of DataRowView)().First()("Both"))
            qty.Text = "9.5"
            ' The quantity is checked as it is typed: 9.5 is not whole, and 12 is over the
            ' original 10.
            Assert.Equal("Order qty must be a whole number", drv.ErrorOf(dlg, "txtOrderQty"))
            qty.Text = "12"
            Assert.Equal("Order qty greater than original", drv.ErrorOf(dlg, "txtOrderQty"))
            CType(drv.Find(dlg, "TabControl1"), TabControl).SelectedIndex = 0
            qty.Text = "8"
            clear(rejects)
            drv.Click(dlg, "btnCloseOrder")
            ' A shortfall (8 of 10) needs a discrepancy type, so a cleared combo blocks closing
            ' the order.
            Assert.Equal("Discrepancy type must be selected", drv.ErrorOf(dlg, "cmbReject"))
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            qty.Text = "0"
            rejects.SelectedIndex = 0
            drv.Click(dlg, "btnCloseOrder")
            Assert.Equal("Discrepancy code must be selected", drv.ErrorOf(dlg, "cmbReject"))
            ' A quantity of 0 with "No reject code needed" is refused on both fields.
            Assert.Equal("Specify discrepancy code when order qty is Zero", drv.ErrorOf(dlg, "txtOrderQty"))
            Assert.Empty(drv.Messages)
            qty.Text = "12"
            drv.Click(dlg, "btnCloseOrder")
            ' An overrun asks before crediting the stock, then is refused for UserType 0.
            Assert.Equal({"Qty greater then order qty. Credit to Stock Anyway?", "You do not have permission for this"}, drv.Messages)
            Assert.Equal(DialogResult.None, dlg.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub BuildBuyIsNotResetToTheRuleTheOrderAlreadyHas()
        Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, dlg As New frmproCompletedDLG
            ServerDoor.Answers("rem_gen.IplanningUpdates.JobNoUpdateBuildBuy") = Nothing
            dlg.dsAttributesCache = cache(8, table("Both,TypeID:Int32"))
            dlg.UserS = "user"
            dlg.JobNo = "W100"
            dlg.BuildBuyRule = "Build"
            drv.Show(dlg)
            drv.Click(dlg, "btnUpdateBuildBuy")
            ' Build is the order's own rule, so pressing update without changing it selects
            ' nothing.
            Assert.False(dlg.selectionBuildBuy)
            CType(drv.Find(dlg, "cmbBuildBuy"), ComboBox).SelectedIndex = 1
            drv.Click(dlg, "btnUpdateBuildBuy")
            Assert.True(dlg.selectionBuildBuy)
            ' Entry 1 is Buy, which differs from the rule and is handed back.
            Assert.Equal("Buy", dlg.ReturnBuildBuy)
        End Using
    End Sub

    <Fact>
    Public Sub CustomerContractIsCheckedBeforeItIsSentAndNotAddedWhenTheServerCannotVerifyIt()
        Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, dlg As New frmcuContractsDLG
            dlg.UserID = 1
            dlg.UserS = "user"
            dlg.AccountID = 12
            dlg.dtRecords = contracts()
            dlg.Text = "Contract Prices for Acme"
            dlg.CurrencySymbol = "£"
            drv.Show(dlg)
            Assert.Equal("C100", drv.Find(dlg, "txtSelectedContractNo").Text)
            drv.Click(dlg, "btnNewcontract")
            ' A new contract without a chosen item is refused with a message.
            Assert.Equal("Select Item Number", Assert.Single(drv.Messages))
            ' The item picker (btnAddNewItem) leaves its choice here.
            dlg.m_ItemNumber = "BOLT-6"
            dlg.m_ItemDesc = "Bolt 6mm"
            drv.Find(dlg, "txtSelectedContractNo").Text = "C 101"
            drv.Find(dlg, "txtUnitPrice").Text = ""
            drv.Find(dlg, "txtMinQty").Text = ""
            drv.Find(dlg, "txtLeadtime").Text = ""
            ' The empty minimum quantity and lead time are defaulted, to 1 and 5. The space in the
            ' contract number and the missing price are refused, and the server's verify also
            ' fails with a message.
            drv.Click(dlg, "btnNewcontract")
            Assert.Equal("White space is not allowed in the Contract No.", drv.ErrorOf(dlg, "txtSelectedContractNo"))
            Assert.Equal("A unit price must be assigned, in a ##.00 format.", drv.ErrorOf(dlg, "txtUnitPrice"))
            Assert.Equal("1", drv.Find(dlg, "txtMinQty").Text)
            Assert.Equal("5", drv.Find(dlg, "txtLeadtime").Text)
            Assert.StartsWith("Contract Prices for Acme , Error  - unable to verify new contract , ", drv.Messages(1))
            drv.Find(dlg, "txtSelectedContractNo").Text = "C101"
            drv.Find(dlg, "txtUnitPrice").Text = "0.25"
            drv.Find(dlg, "txtNotes").Text = New String("n"c, 250)
            drv.Click(dlg, "btnNewcontract")
            Assert.Equal("", drv.ErrorOf(dlg, "txtSelectedContractNo"))
            Assert.Equal("", drv.ErrorOf(dlg, "txtNotes"))
            ' With every field valid, the 250-character note is accepted. Verification fails
            ' again, though, so no row is added to the caller's table.
            Assert.Equal(3, drv.Messages.Count)
            Assert.Equal(1, dlg.dtRecords.Rows.Count)
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            ' Update sends the loaded contract number, so the row keeps it too.
            ServerDoor.Answers("rem_gen.IadminCustomer.updateContract") = Nothing
            drv.Find(dlg, "txtSelectedContractNo").Text = "C102"
            drv.Click(dlg, "btnUpdateContract")
            Assert.Equal(250, CStr(dlg.dtRecords.Rows(0)("Notes")).Length)
            ' The 250-character note is written into the row, and ContractNo stays C100 although
            ' C102 was typed.
            Assert.Equal("C100", dlg.dtRecords.Rows(0)("ContractNo"))
        End Using
    End Sub

    <Fact>
    Public Sub SupplierContractIsCheckedBeforeItIsSent()
        Using drv As New WinFormsDriver, dlg As New frmsuContractsDLG
            dlg.UserID = 1
            dlg.m_ItemNumber = "BOLT-6"
            dlg.m_ItemDesc = "Bolt 6mm"
            dlg.m_Unit = 1
            dlg.UserS = "user"
            dlg.AccountID = 30
            dlg.Text = "Supplier Prices / Contracts: Nuts Ltd"
            dlg.CurrencySymbol = "£"
            drv.Show(dlg)
            Dim loadErrors As Integer = drv.Messages.Count
            ' The label names the item the caller preset.
            Assert.Equal("New Item: BOLT-6   Bolt 6mm", member(Of ToolStripLabel)(dlg, "lblNewItem").Text)
            drv.Find(dlg, "txtSelectedContractNo").Text = "S200"
            drv.Find(dlg, "txtLeadTimeBuy").Text = "x"
            drv.Find(dlg, "txtUnitPricePurch").Text = ""
            drv.Find(dlg, "txtMinQty").Text = "1.5"
            ' 31/31/2024 is no date, and the field must hold a valid date or be left blank.
            drv.Find(dlg, "txtEffectiveFrom").Text = "31/31/2024"
            drv.Click(dlg, "btnNewcontract")
            Assert.Equal("Enter a whole number. e.g.(1,2,3..)", drv.ErrorOf(dlg, "txtLeadTimeBuy"))
            Assert.Equal("A unit price must be assigned, in a ##.## format.", drv.ErrorOf(dlg, "txtUnitPricePurch"))
            Assert.Equal("Enter a whole number. e.g.(1,2,3..)", drv.ErrorOf(dlg, "txtMinQty"))
            Assert.Equal("Date must be specified or left blank", drv.ErrorOf(dlg, "txtEffectiveFrom"))
            ' Besides the four field errors, the server's primary-status verify fails with one
            ' message, and no row is added.
            Assert.StartsWith("Supplier Prices / Contracts: Nuts Ltd , Error  - unable to verify Supplier Primary status , ", Assert.Single(drv.Messages.Skip(loadErrors)))
            Assert.Equal(0, dlg.dtRecords.Rows.Count)
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            ' Update with no contract loaded keeps the dialog open.
            drv.Find(dlg, "txtLeadTimeBuy").Text = "1"
            ' All fields are made valid, but no contract is loaded.
            drv.Find(dlg, "txtUnitPricePurch").Text = "2.00"
            drv.Find(dlg, "txtMinQty").Text = "1"
            drv.Find(dlg, "txtEffectiveFrom").Text = ""
            drv.Find(dlg, "txtNotes").Text = New String("n"c, 250)
            drv.Click(dlg, "btnUpdateContract")
            Assert.Equal("", drv.ErrorOf(dlg, "txtNotes"))
            Assert.Equal(DialogResult.None, dlg.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub ConsignmentWarehousesArePagedAndANewOneNeedsAFreeNameAndAType()
        ' Site A is a consignment plant for customer 77, while Main is a plain warehouse.
        Dim plants As DataTable = table("PlantID:Int32,PlantName,PlantType,PlantTypeID:Int32,ParentPlantID:Int32,ParentPlantName,ConsignmentCustomer:Int32",
                                        New Object() {1, "Main", "Warehouse", 1, 0, "", 0}, New Object() {2, "Site A", "Consignment", 2, 0, "", 77})
        Using drv As New WinFormsDriver, dlg As New frmPlantSetUp
            dlg.UserID = 1
            dlg.UserS = "user"
            dlg.consWarehouse = True
            dlg.Text = "Consignment Warehouse Management"
            dlg.dtpltCache = plants
            ' The new plant type is chosen before Show, so the first insert attempt below is
            ' refused on the name alone.
            CType(dlg.Controls.Find("cmbNewPlantType", True).Single(), ComboBox).SelectedIndex = 1
            drv.Show(dlg)
            drv.Click(dlg, "btnPrevious")
            drv.Click(dlg, "btnNext")
            ' Previous then Next ends on the second row, the consignment plant, and its customer
            ' is shown.
            Assert.Equal("Row 2 of 2", member(Of ToolStripLabel)(dlg, "lblRow").Text)
            Assert.Equal("Consignment", drv.Find(dlg, "cmbType").Text)
            Assert.Equal("77", drv.Find(dlg, "lblCustomerID").Text)
            Assert.True(drv.Find(dlg, "lblCustomerID").Visible)
            Dim loadErrors As Integer = drv.Messages.Count
            CType(drv.Find(dlg, "TabControlPlantDetails"), TabControl).SelectedIndex = 1
            drv.Find(dlg, "txtNewPlantName").Text = "site a"
            drv.Click(dlg, "cmdNewPlant")
            ' The name "site a" clashes with Site A despite the different case.
            Assert.Equal("Plant Name already exists", drv.ErrorOf(dlg, "txtNewPlantName"))
            Assert.Equal("", drv.ErrorOf(dlg, "cmbNewPlantType"))
            drv.Find(dlg, "txtNewPlantName").Text = ""
            clear(drv.Find(dlg, "cmbNewPlantType"))
            drv.Click(dlg, "cmdNewPlant")
            Assert.Equal("A Plant name must be entered.", drv.ErrorOf(dlg, "txtNewPlantName"))
            Assert.Equal("A type must be selected.", drv.ErrorOf(dlg, "cmbNewPlantType"))
            ' Name and type refusals add no message box.
            Assert.Equal(loadErrors, drv.Messages.Count)
            drv.Find(dlg, "txtNewPlantName").Text = "Site B"
            CType(drv.Find(dlg, "cmbNewPlantType"), ComboBox).SelectedIndex = 1
            drv.Click(dlg, "cmdNewPlant")
            Assert.StartsWith("Consignment Warehouse Management , Error - unable to insert new Plant , ", Assert.Single(drv.Messages.Skip(loadErrors)))
            ' The server's insert failure leaves the caller's table with its two plants.
            Assert.Equal(2, plants.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ItemFinderCountsTheFindsAndHandsBackTheRowClicked()
        Dim found As DataTable = table("ItemNumber,ItemDesc", New Object() {"BOLT-6", "Bolt 6mm"}, New Object() {"NUT-6", "Nut 6mm"})
        found.TableName = "Items"
        Using drv As New WinFormsDriver, dlg As New frmFindItem
            Dim grid As DataGrid = member(Of DataGrid)(dlg, "DataGrid1")
            ' The grid is bound before Show, as a search would leave it.
            grid.DataSource = found
            drv.Show(dlg)
            Assert.Equal("Records found 2", member(Of ToolStripButton)(dlg, "lblRecords").Text)
            grid.CurrentRowIndex = 1
            raise(grid, "OnClick")
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            ' The click closes with OK and leaves the clicked row current, so a caller reads the
            ' item from the grid itself.
            Assert.Equal("NUT-6", grid.Item(grid.CurrentRowIndex, 0))
        End Using
    End Sub

    <Fact>
    Public Sub GLAccountPickerStartsInTheCallersRangeFindsByNumberAndHandsBackTheAccount()
        Using drv As New WinFormsDriver, dlg As New frmSelectGLAccountDialog
            dlg.UserS = "user"
            dlg.dsGLAttributesCache = cache(0, table("TypeID:Int32,TypeDesc", New Object() {9, "Bank"}, New Object() {4, "Income"}))
            dlg.dtIndex = table("AccountID:Int32,AccountName,AccountTypeID:Int32",
                                New Object() {1200, "Current account", 9}, New Object() {1210, "Petty cash", 9},
                                New Object() {4000, "Sales", 4}, New Object() {4010, "Sales export", 4})
            dlg.UseStartPosition = True
            dlg.startID = 4000
            dlg.stopID = 4999
            drv.Show(dlg)
            ' startID 4000 opens on Sales, the first account of that range, and shows its type.
            Assert.Equal("Sales", drv.Find(dlg, "txtAccountName").Text)
            Assert.Equal("Income", drv.Find(dlg, "cmbAccountType").Text)
            drv.Find(dlg, "cmbAccountID").Text = "121"
            drv.Click(dlg, "cmdFind")
            Assert.Equal("Petty cash", drv.Find(dlg, "txtAccountName").Text)
            ' "121" lands on 1210 and fills in its number.
            Assert.Equal("1210", drv.Find(dlg, "cmbAccountID").Text)
            drv.Find(dlg, "cmbAccountID").Text = "99"
            drv.Click(dlg, "cmdFind")
            Assert.Equal("Record not found ", Assert.Single(drv.Messages))
            ' "99" finds nothing, and the number shown returns to 1210.
            Assert.Equal("1210", drv.Find(dlg, "cmbAccountID").Text)
            drv.Find(dlg, "cmbAccountID").Text = "12x"
            drv.Click(dlg, "cmdOK")
            Assert.Equal("AccountID is not in a correct format.", drv.Messages(1))
            ' A non-numeric number is refused at OK, and the dialog stays open.
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            drv.Find(dlg, "cmbAccountID").Text = "1210"
            drv.Click(dlg, "cmdOK")
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.False(dlg.cancel)
            Assert.Equal(1210, dlg.AccountID)
            ' The account named in the box is handed back with its name.
            Assert.Equal("Petty cash", dlg.AccountName)
        End Using
    End Sub

    ''' <summary>
    ''' As soe_entry_page opens it for a user who has chosen no PDF folder yet; the quotation's ship
    ''' method is no longer in the cache.
    ''' </summary>
    <Fact>
    Public Sub QuotationPDFNeedsAFolderLimitsItsTextAndAsksBeforeClosingWithoutOne()
        ' Removing the key leaves the dialog with no saved PDF folder.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\Beltevex\OEQUO2", False)
        Dim addresses As DataTable = table("AddressType,AddLine1,AddLine2,AddLine3,AddPostCode,AddLine4,TelNo,eMail,FaxNo,Contact,AddressTypeID:Int32,AddressID:Int32",
                                           New Object() {"Invoice", "1 High St", "", "", "AB1 2CD", "UK", "", "", "", "Ann", 1, 10},
                                           New Object() {"Purchasing", "9 Dock Rd", "", "", "EF3 4GH", "UK", "", "", "", "Bob", 4, 13})
        Using drv As New WinFormsDriver, dlg As New frmMasQuotePDFDLG
            dlg.UserID = 1
            dlg.UserS = "user"
            dlg.conversionRate = 1D
            dlg.dtCadr = addresses
            dlg.QuotationID = 501
            dlg.ShipMethodID = 9
            dlg.dtOrderLines = table("ItemNumber,UnitPrice:Decimal,OrderQty:Int32,ItemDiscount:Decimal,LeadTime:Int32", New Object() {"BOLT-6", 0.2D, 100, 0D, 3})
            dlg.CustomerCurrency = "£"
            dlg.dsoeAttributesCache = cache(1, shipMethods())
            dlg.CustomerName = "Acme"
            dlg.AccountID = 12
            drv.Show(dlg)
            Assert.Equal(1, CType(drv.Find(dlg, "cmbLoc"), ComboBox).SelectedIndex)
            drv.Click(dlg, "cmdSaveAsQuotation")
            ' Ship method 9 is not in the cache and is reported on the save. The save is then
            ' refused for want of a folder.
            Assert.Equal({"Ship method not found", "The file path where PDF documents are saved must be specified."}, drv.Messages)
            drv.Find(dlg, "txtQuotationDetails1").Text = New String("q"c, 501)
            ' The details text is limited to 500 characters, checked as it is typed.
            Assert.Equal("Text cannot exceed 500 characters", drv.ErrorOf(dlg, "txtQuotationDetails1"))
            drv.Reply = DialogResult.Cancel
            drv.Click(dlg, "cmdClose")
            Assert.Equal("PDF not created. Close Anyway?", drv.Messages(2))
            ' With the close question answered Cancel, the dialog stays open.
            Assert.Equal(DialogResult.None, dlg.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub AddressShippingAndTransferLabelMarginsMustBeWholeNumbers()
        ' The three print dialogs share the same margin rule. The driver's Using does not dispose
        ' the form, so each form is disposed after its run.
        For Each dlg As Form In New Form() {New frmAdrPrintDLG, New frmShippingPrintDLG, New frmTransferPrintDLG}
            Using drv As New WinFormsDriver
                drv.Show(dlg)
                For Each margin As String In {"txtLeft", "txtRight", "txtTop", "txtBottom"}
                    drv.Find(dlg, margin).Text = "7.5"
                    Assert.Equal("Value must be a whole number", drv.ErrorOf(dlg, margin))
                    drv.Find(dlg, margin).Text = "8"
                    ' Every margin refuses 7.5 and accepts 8, checked as each is typed.
                    Assert.Equal("", drv.ErrorOf(dlg, margin))
                Next
            End Using
            dlg.Dispose()
        Next
    End Sub

    <Fact>
    Public Sub PurchaseOrderIsAllocatedOnlyToAStockOrderWithRoomForIt()
        Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, dlg As New frmStockOrdersAllocationDLG
            ServerDoor.Answers("rem_gen.IplanningUpdates.loadStockOrderAllocations") = table("JobNo,ItemNumber,OrderQty:Int32,Allocated:Int32",
                                                                                              New Object() {"S1", "BOLT-6", 10, 8}, New Object() {"S2", "BOLT-6", 20, 10})
            ServerDoor.Answers("rem_gen.IplanningUpdates.StockOrderAllocationsupdate") = Nothing
            dlg.UserID = 1
            dlg.UserS = "user"
            dlg.OrderQty = 5
            dlg.ItemNumber = "BOLT-6"
            dlg.PurchaseOrder = "PO77"
            drv.Show(dlg)
            Dim grid As DataGrid = member(Of DataGrid)(dlg, "dgOnOrder")
            Dim lines As DataTable = CType(grid.DataSource, DataTable)
            Assert.Equal("", lines.Rows(0).GetColumnError("JobNo"))
            ' S1 has 2 left (10-8), under the order's 5, so it gets no mark. S2 has 10 left
            ' (20-10), so it is marked available.
            Assert.Equal("Available for reservation", lines.Rows(1).GetColumnError("JobNo"))
            grid.CurrentRowIndex = 0
            drv.Click(dlg, "cmdUpdateSupplierDetails")
            Assert.Equal({"Allocate JobNo  to Stock JobNo S1 ?", "Order qty greater then then available qty"}, drv.Messages)
            Assert.Equal(8, lines.Rows(0)("Allocated"))
            ' Allocating to S1 is asked, then refused, and leaves both its Allocated and the
            ' order's quantity unchanged.
            Assert.Equal(5, dlg.OrderQty)
            grid.CurrentRowIndex = 1
            drv.Click(dlg, "cmdUpdateSupplierDetails")
            Assert.Equal("Allocate JobNo  to Stock JobNo S2 ?", drv.Messages(2))
            Assert.Equal(15, lines.Rows(1)("Allocated"))
            ' S2 takes the 5: Allocated becomes 10+5=15, and the remaining quantity drops to 0,
            ' which closes the dialog with OK.
            Assert.Equal(0, dlg.OrderQty)
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.False(dlg.cancel)
        End Using
    End Sub

    ''' <summary>
    ''' The item search by material (the second target), then a plain search sorted as a click on a
    ''' column header sorts it, with attributes as the server's attributes read gives them, for a
    ''' user who keeps no search: the file the search keeps of them is removed so the server's are
    ''' read.
    ''' </summary>
    <Fact>
    Public Sub ItemSearchByMaterialListsItsItemsAndHandsBackTheItemDoubleClickedInTheSortedGrid()
        ' The attributes file is removed so that the server's answer is read, and the saved
        ' position is switched off so that no kept search is restored.
        IO.File.Delete(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(frmInvSearch1).Assembly.Location), "inv_attributes.xml"))
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Beltevex\SRCSave1").SetValue("position", False)
        Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, f As New frmInvSearch1
            Dim attributes As New DataSet
            ' Appending each table's position keeps the three names distinct within the DataSet.
            For Each t As DataTable In {table("ItemType,ItemTypeID:Int32", New Object() {"Fastener", 1}), table("ItemClass,ItemClassID:Int32"),
                                        table("ItemMaterial,ItemMaterialID:Int32", New Object() {"Steel", 7})}
                t.TableName &= attributes.Tables.Count.ToString
                attributes.Tables.Add(t)
            Next
            ServerDoor.Answers("rem_gen.Iadministration.loadItemTypeClass") = attributes
            ServerDoor.Answers("rem_gen.IInventoryForm.searchIndex") = table("ItemNumber,Description,Material,Discontinued:Boolean", New Object() {"BOLT-6", "Bolt 6mm", "Steel", False})
            f.UserS = "user"
            drv.Show(f)
            ' Target 1 searches by material.
            member(Of ToolStripComboBox)(f, "cmbTarget").SelectedIndex = 1
            drv.Click(f, "cmdFindItem")
            Assert.Empty(drv.Messages)
            ' The caption ends with the material filter and the single find.
            Assert.EndsWith("Filter: Steel    Records found: 1", member(Of DataGrid)(f, "DataGrid1").CaptionText)
        End Using
        IO.File.Delete(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(frmInvSearch1).Assembly.Location), "inv_attributes.xml"))
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Beltevex\SRCSave1").SetValue("position", False)
        Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, f As New frmInvSearch1
            Dim attributes As New DataSet
            attributes.Tables.Add(table("ItemType,ItemTypeID:Int32", New Object() {"Fastener", 1}))
            ServerDoor.Answers("rem_gen.Iadministration.loadItemTypeClass") = attributes
            ServerDoor.Answers("rem_gen.IInventoryForm.searchIndex") = table("ItemNumber,Description,BuildBuy,NonStock:Boolean,Unit:Int32,Discontinued:Boolean",
                New Object() {"BOLT-6", "Bolt 6mm", "Buy", False, 1, False}, New Object() {"NUT-6", "Nut 6mm", "Buy", False, 1, False})
            f.UserS = "user"
            drv.Show(f)
            drv.Click(f, "cmdFindItem")
            ' As a click on the ItemNumber header does: NUT-6 comes first.
            Dim grid As DataGrid = member(Of DataGrid)(f, "DataGrid1")
            ' The sort is set on the DataView behind the grid's CurrencyManager, so row 0 of the
            ' grid is NUT-6 while the table's first row is still BOLT-6.
            CType(CType(f.BindingContext(grid.DataSource, grid.DataMember), CurrencyManager).List, DataView).Sort = "ItemNumber DESC"
            grid.CurrentRowIndex = 0
            raise(grid, "OnDoubleClick")
            ' The double-click hands back the item under the grid's current row in sorted order,
            ' with its description.
            Assert.Equal("NUT-6", f.findItem)
            Assert.Equal("Nut 6mm", f.ItemDesc)
            Assert.Empty(drv.Messages)
        End Using
        ' With no attributes file and the server's attributes read failing, the search still opens
        ' and restores a kept search on the Build/Buy target, which it lists itself.
        IO.File.Delete(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(frmInvSearch1).Assembly.Location), "inv_attributes.xml"))
        ' The saved position is on, and SRCSave3 keeps target 3, which the form restores on
        ' opening.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Beltevex\SRCSave1").SetValue("position", True)
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Beltevex\SRCSave3").SetValue("position", 3)
        ' No ServerDoor is opened here, so the attributes read fails and is reported.
        Using drv As New WinFormsDriver, f As New frmInvSearch1
            f.UserS = "user"
            drv.Show(f)
            Assert.Contains(drv.Messages, Function(m) m.StartsWith("Refresh , Error  - unable to load attributes"))
            Dim values As ToolStripComboBox = member(Of ToolStripComboBox)(f, "cmbAttributeValues")
            Assert.Equal(3, member(Of ToolStripComboBox)(f, "cmbTarget").SelectedIndex)
            ' The Build/Buy target lists its two values itself, without reading the server.
            Assert.Equal({"Build", "Buy"}, values.Items.Cast(Of Object).Select(Function(o) CStr(o)))
        End Using
        ' Turning the position off again keeps later runs from restoring target 3.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Beltevex\SRCSave1").SetValue("position", False)
    End Sub

    <Fact>
    Public Sub WhereUsedHandsBackTheParentAssemblyClicked()
        Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, dlg As New frmInvWhereUsed
            ServerDoor.Answers("rem_gen.Ibom.loadParentItems") = table("ItemNumber,QtyItemNo", New Object() {"ASSY-1", "2 x ASSY-1"}, New Object() {"ASSY-2", "4 x ASSY-2"})
            dlg.UserID = 1
            dlg.UserS = "user"
            dlg.ItemNumber = "BOLT-6"
            dlg.LevelsID = 0
            drv.Show(dlg)
            Dim list As ListBox = CType(drv.Find(dlg, "ListAssy"), ListBox)
            Assert.Equal("4 x ASSY-2", list.GetItemText(list.Items(1)))
            Assert.Equal(-1, list.SelectedIndex)
            drv.Click(dlg, "cmdOK")
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.False(dlg.find)
            list.SelectedIndex = 1
            raise(list, "OnClick")
            Assert.True(dlg.find)
            Assert.Equal("ASSY-2", dlg.findItem)
            Assert.Empty(drv.Messages)
        End Using
    End Sub

    ''' <summary>
    ''' One account row as the index finds of cuAdminDB and suAdminDB give it.
    ''' </summary>
    Private Shared Function accountRow(ByVal id As Integer, ByVal name As String) As DataTable
        ' Every account returned has currency 2 ($), tax code 3, ship method 1 and conversion rate
        ' 1.25, which the pickers hand back.
        Return table("AccountID:Int32,AccountName,CurrencyID:Int32,CurrencySymbol,TaxCodeID:Int32,ShipMethodID:Int32,ConversionRate:Decimal",
                     New Object() {id, name, 2, "$", 3, 1, 1.25D})
    End Function

    ''' <summary>
    ''' As frmViewDeliveries opens it, for a user with no account saved from an earlier pick.
    ''' </summary>
    <Fact>
    Public Sub SupplierPickerFindsByWholeNumberAndHandsBackTheSupplierShown()
        ' With the key removed, no account saved from an earlier pick is preselected.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\Beltevex\su_acc_index1", False)
        Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, dlg As New frmSelectSuppGLAccountDialog
            ServerDoor.Answers("rem_gen.IadminSupplier.indexFind") = accountRow(30, "Nuts Ltd")
            dlg.UserID = 1
            dlg.UserS = "user"
            drv.Show(dlg)
            Dim shown As Integer = drv.Messages.Count
            Dim number As ComboBox = CType(drv.Find(dlg, "cmbAccountID"), ComboBox)
            ' "3O" has a letter O in place of the zero, so it is not a whole number.
            number.Text = "3O"
            drv.Click(dlg, "cmdFind")
            Assert.Equal("Value must be a whole number", drv.Messages(shown))
            number.Text = "30"
            drv.Click(dlg, "cmdFind")
            Assert.Equal("Nuts Ltd", drv.Find(dlg, "txtAccountName").Text)
            ' A found number is added to the combo's list.
            Assert.Equal("30", number.Items(0).ToString)
            ' Clone copies the columns without the row, so the server finds nothing.
            ServerDoor.Answers("rem_gen.IadminSupplier.indexFind") = accountRow(0, "").Clone()
            number.Text = "31"
            drv.Click(dlg, "cmdFind")
            Assert.Equal("Account not found.", drv.Messages(shown + 1))
            ' After the failed find, the number returns to the account last found.
            Assert.Equal("30", number.Text)
            number.Text = "x"
            drv.Click(dlg, "cmdOK")
            Assert.Equal("AccountID is not in a correct format.", drv.Messages(shown + 2))
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            number.Text = "30"
            drv.Click(dlg, "cmdOK")
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.False(dlg.cancel)
            Assert.Equal(30, dlg.AccountID)
            Assert.Equal("Nuts Ltd", dlg.AccountName)
            Assert.Equal("$", dlg.CurrencySymbol)
            Assert.Equal(3, dlg.TaxCodeID)
            ' OK hands back the account found, with its currency symbol, tax code and conversion
            ' rate.
            Assert.Equal(1.25D, dlg.ConversionRate)
        End Using
    End Sub

    ''' <summary>
    ''' As the sales reports open it, for a user with no account saved from an earlier pick.
    ''' </summary>
    <Fact>
    Public Sub CustomerPickerFindsByWholeNumberAndHandsBackTheCustomerShown()
        ' With the key removed, no account saved from an earlier pick is preselected.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\Beltevex\cu_acc_index1", False)
        Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, dlg As New frmSelectCustGLAccountDialog
            ServerDoor.Answers("rem_gen.IadminCustomer.indexFind") = accountRow(12, "Acme Ltd")
            dlg.UserID = 1
            dlg.UserS = "user"
            drv.Show(dlg)
            Dim shown As Integer = drv.Messages.Count
            Dim number As ComboBox = CType(drv.Find(dlg, "cmbAccountID"), ComboBox)
            number.Text = "12a"
            drv.Click(dlg, "cmdFind")
            Assert.Equal("Value must be a whole number", drv.Messages(shown))
            number.Text = "12"
            drv.Click(dlg, "cmdFind")
            Assert.Equal("Acme Ltd", drv.Find(dlg, "txtAccountName").Text)
            ServerDoor.Answers("rem_gen.IadminCustomer.indexFind") = accountRow(0, "").Clone()
            number.Text = "13"
            drv.Click(dlg, "cmdFind")
            Assert.Equal("Account not found.", drv.Messages(shown + 1))
            drv.Click(dlg, "cmdOK")
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.False(dlg.cancel)
            ' After 13 was not found, OK hands back the account last found, 12, with its currency
            ' and ship method.
            Assert.Equal(12, dlg.AccountID)
            Assert.Equal("Acme Ltd", dlg.AccountName)
            Assert.Equal(2, dlg.CurrencyID)
            Assert.Equal(1, dlg.ShipMethodID)
        End Using
    End Sub

    ''' <summary>
    ''' As the order and stock pages open it, for a user with no item or details setting saved; the
    ''' server finds the item and its stock locations.
    ''' </summary>
    <Fact>
    Public Sub ProductPickerHandsBackTheItemFoundAndTheStockLocationChosen()
        ' Removing the key means no item or details setting is restored.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\Beltevex\InvItemIndexOE", False)
        ' The client keeps the attributes in inv_attributes.xml beside itself once it has read them;
        ' another test's may be there, so this one starts without it and leaves it as it found it.
        Dim cached As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(frmAdmin).Assembly.Location), "inv_attributes.xml")
        ' Any existing file's bytes are kept so the Finally can write them back. Without a file,
        ' the one the dialog writes is deleted instead.
        Dim kept As Byte() = If(IO.File.Exists(cached), IO.File.ReadAllBytes(cached), Nothing)
        IO.File.Delete(cached)
        Dim attributes As New DataSet
        ' Item type 6 is the type the found item carries.
        attributes.Tables.Add(table("ItemType,ItemTypeID:Int32", New Object() {"Fastener", 6}))
        Try
            Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, dlg As New frmSelectItemIndexOEDialog
                ServerDoor.Answers("rem_gen.Iadministration.loadItemTypeClass") = attributes
                ServerDoor.Answers("rem_gen.IitemIndex.loadItemIndex") = table("ItemNumber,ItemDesc,SupplierDesc,Discontinued:Boolean,NonStock:Boolean,BuildBuyID:Int32,LevelsID:Int32,ItemTypeID:Int32,ProcessID,ReOrderLevel:Int32,Unit:Int32,UnitDesc,ItemTaxCodeID:Int32",
                                                                               New Object() {"BOLT-6", "Bolt 6mm", "M6 bolt", False, False, 1, 2, 6, "P1", 50, 1, "each", 3})
                ServerDoor.Answers("rem_gen.IInventoryForm.loadLocations") = table("PlantName,Location,LocationCode,Qty:Int32,LotReference",
                                                                                   New Object() {"Main", "A-01", "BIN1", 40, "L7"}, New Object() {"Main", "B-02", "BIN2", 12, "L9"})
                dlg.UserID = 1
                dlg.UserS = "user"
                drv.Show(dlg)
                Assert.Equal("Bolt 6mm", drv.Find(dlg, "txtItemDesc").Text)
                ' BuildBuyID 1 shows as Buy.
                Assert.Equal("Buy", drv.Find(dlg, "cmbBuildBuy").Text)
                Dim details As CheckBox = CType(drv.Find(dlg, "CheckAdditionalDetails"), CheckBox)
                ' Clicking the box ticks it, and the item's stock locations are then listed.
                raise(details, "OnClick")
                Assert.True(details.Checked)
                Dim stock As ListBox = CType(drv.Find(dlg, "ListBoxItems"), ListBox)
                Assert.Equal("Main  -  B-02 BIN2  -  12", stock.Items(1))
                stock.SelectedIndex = 1
                drv.Click(dlg, "cmdOK")
                Assert.Equal(DialogResult.OK, dlg.DialogResult)
                Assert.False(dlg.cancel)
                Assert.Equal("BOLT-6", dlg.ItemNo)
                Assert.Equal("Bolt 6mm", dlg.ItemDesc)
                Assert.Equal("Buy", dlg.BuildBuy)
                Assert.Equal(3, dlg.TaxCodeID)
                Assert.Equal("B-02", dlg.StoreLocation)
                ' Choosing list entry 1 hands back its location B-02 and that row's lot reference,
                ' L9.
                Assert.Equal("L9", dlg.LotReference)
                Assert.Empty(drv.Messages)
            End Using
        Finally
            If kept Is Nothing Then IO.File.Delete(cached) Else IO.File.WriteAllBytes(cached, kept)
        End Try
    End Sub

    ''' <summary>
    ''' As HomePage opens it: the day's shipments load at once, and a row clicked in the sorted grid
    ''' shows its own delivery address and work order.
    ''' </summary>
    <Fact>
    Public Sub ShipmentsOfTheDayLoadWhenTheFormOpens()
        Dim day As New DataSet
        day.Tables.Add(table("ShippingRef,WorkOrderID,ItemNumber,Description,ContractNo,QtyShipped:Int32,ShipMethod,InvoiceNo,Customer,Date,UnitPrice:Decimal,AccountID:Int32,AddressID:Int32,Discount:Decimal,SalesUserName,OrderType,LotReference",
                             New Object() {"S1", "W100", "BOLT-6", "Bolt 6mm", "", 5, "Courier", "", "Acme", "", 1D, 12, 10, 0D, "ann", "std", ""},
                             New Object() {"S2", "W200", "NUT-6", "Nut 6mm", "", 9, "Post", "", "Acme", "", 1D, 12, 11, 0D, "ann", "std", ""}))
        Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, frm As New frmViewShipments
            ServerDoor.Answers("rem_gen.IreportsPlanning.SalesPeriodload") = day
            ' loadID answers every address lookup with one address.
            ServerDoor.Answers("rem_gen.Iaddresses.loadID") = table("FullAdd", New Object() {"2 Low Rd"})
            drv.Show(frm)
            ' On opening, the first row, W100, is shown without a click.
            Assert.Equal("Delivery Address - Work OrderID: W100", drv.Find(frm, "lblSelectLoc").Text)
            Dim grid As DataGrid = member(Of DataGrid)(frm, "dgDailySales")
            ' The sort is set on the table's DefaultView, which the grid shows, so row 0 becomes
            ' W200.
            CType(grid.DataSource, DataTable).DefaultView.Sort = "WorkOrderID DESC"
            grid.CurrentRowIndex = 0
            raise(grid, "OnClick")
            Assert.Equal("Delivery Address - Work OrderID: W200", drv.Find(frm, "lblSelectLoc").Text)
            ' The clicked row's own work order and address are shown, not those of the table's
            ' first row.
            Assert.Equal("2 Low Rd", drv.Find(frm, "txtDeliveryAddress").Text)
            Assert.Empty(drv.Messages)
        End Using
    End Sub

    ''' <summary>
    ''' As cmp_tax_admin_page opens it with the company's codes; the server takes a new code and
    ''' hands back the codes again.
    ''' </summary>
    <Fact>
    Public Sub TaxCodesAreAddedOnlyByAnAdministratorAndANewCodeMustBeNewWithARateUpTo100()
        Dim codes As DataTable = table("TaxCodeID:Int32,TaxType:Int32,TaxCode,Description,TaxRate:Decimal,TaxShipping:Boolean,Accum:Boolean",
                                       New Object() {3, 1, "VAT", "Standard rate", 20D, True, False}, New Object() {4, 1, "ZERO", "Zero rated", 0D, False, False})
        ' After an insert, the reload answers with the codes plus EXP, three rows in all.
        Dim reloaded As DataTable = codes.Copy()
        reloaded.Rows.Add(5, 1, "EXP", "Export", 0D, False, False)
        Dim s As Object = clientSettings()
        Try
            Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, dlg As New frmTaxCodesModify
                ServerDoor.Answers("rem_gen.IBse.insertTaxCode") = Nothing
                ServerDoor.Answers("rem_gen.IBse.loadTxCodes") = reloaded
                ' The dialog gets a copy, so the reload's three rows can be told from the two
                ' given.
                dlg.dtTaxCode = codes.Copy()
                drv.Show(dlg)
                Assert.Equal("VAT", drv.Find(dlg, "txtTaxCode").Text)
                Assert.True(CType(drv.Find(dlg, "ChkTaxShipping"), CheckBox).Checked)
                s("UserType") = 0
                drv.Click(dlg, "btnAddNewItem")
                s("UserType") = 2
                drv.Click(dlg, "btnAddNewItem")
                ' UserType 0 is refused. With 2, the add goes on to the code check and is refused
                ' there, because the code shown, VAT, already exists.
                Assert.Equal({"You do not have permission for this action", "Tax Code exists"}, drv.Messages)
                drv.Find(dlg, "txtTaxCode").Text = ""
                drv.Find(dlg, "txtTaxRate").Text = "120"
                drv.Click(dlg, "btnAddNewItem")
                Assert.Equal("Tax code must be specified", drv.ErrorOf(dlg, "txtTaxCode"))
                Assert.Equal("Value must be in a ##.00 format", drv.ErrorOf(dlg, "txtTaxRate"))
                ' An empty code and a rate of 120 are both refused, and nothing is updated.
                Assert.False(dlg.Updated)
                drv.Find(dlg, "txtTaxCode").Text = "EXP"
                drv.Find(dlg, "txtTaxRate").Text = "0"
                drv.Click(dlg, "btnAddNewItem")
                Assert.True(dlg.Updated)
                Assert.Equal(3, dlg.dtTaxCode.Rows.Count)
                Assert.Equal(DialogResult.None, dlg.DialogResult)
                ' EXP at rate 0 is inserted, and the reloaded three codes replace the table. No
                ' message box is added, and the dialog stays open.
                Assert.Equal(2, drv.Messages.Count)
                ' An update whose reload fails keeps the codes shown.
                ServerDoor.Answers.Remove("rem_gen.IBse.loadTxCodes")
                ' With no answer for loadTxCodes, the reload after the update fails.
                ServerDoor.Answers("rem_gen.IBse.updateTaxCode") = Nothing
                drv.Click(dlg, "btnUpdateTaxCode")
                ' The failed reload keeps the three codes already shown.
                Assert.Equal(3, dlg.dtTaxCode.Rows.Count)
            End Using
        Finally
            ' UserType goes back to 0 even if an assert fails, for the tests that follow.
            s("UserType") = 0
        End Try
    End Sub

End Class
