Imports System.Windows.Forms
Imports pms_inv

' The client's WinForms dialogs (005_pmsinv), opened under Xvfb with their own resources, as the
' pages open them: the caller's fields set, the dialog shown, buttons pressed, what it hands back
' read. Calls that reach the server go through the remoting join, where no SQL Server answers.
<Collection("WinForms")>
Public Class ClientDialogTests
    Implements IClassFixture(Of ServerJoin)

    ''' <summary>
    ''' Taking the fixture makes xUnit build one ServerJoin for the whole class, so every test
    ''' reaches the same remoting join; the constructor keeps no reference to it.
    ''' </summary>
    Public Sub New(ByVal join As ServerJoin)
    End Sub

    ''' <summary>
    ''' Two address rows in the order the server's add_load gives and its update reads.
    ''' </summary>
    Private Shared Function twoAddresses() As DataTable
        ' The rows are read by position: row 0 is the Invoice address with ID 10 and row 1 is the
        ' Delivery address with ID 11. Column 1 holds the first address line, which is why the
        ' validation test reads Rows(1)(1) as "2 Low Rd".
        Return table(AddressColumns & ",AddressTypeID:Int32,AddressID:Int32",
                     New Object() {"Invoice", "1 High St", "", "", "AB1 2CD", "UK", "0100", "ann@acme.com", "", "Ann", 1, 10},
                     New Object() {"Delivery", "2 Low Rd", "Unit 4", "", "EF3 4GH", "UK", "0200", "", "", "Bob", 2, 11})
    End Function

    ''' <summary>
    ''' Builds the editor the way a calling page does, with the account fields set before it is
    ''' shown. pos is zero-based, so pos = 1 opens the dialog on the Delivery row, not the Invoice
    ''' row.
    ''' </summary>
    Private Shared Function addressDialog() As frmAdrDetailsDLG
        Dim dlg As New frmAdrDetailsDLG
        dlg.UserID = 1
        dlg.UserS = "user"
        dlg.AccountID = 12
        dlg.AccountName = "Acme"
        dlg.EntityType = 3
        dlg.dtAddresses = twoAddresses()
        dlg.pos = 1
        Return dlg
    End Function

    <Fact>
    Public Sub AddressEditorOpensAtTheCallersRowAndPagesThroughTheAddresses()
        Using drv As New WinFormsDriver, dlg As frmAdrDetailsDLG = addressDialog()
            drv.Show(dlg)
            ' A non-null icon and button image show that the dialog loaded its own embedded
            ' resources.
            Assert.NotNull(dlg.Icon)
            Assert.NotNull(CType(drv.Find(dlg, "btnNext"), Button).Image)
            Assert.Equal("2 Low Rd", drv.Find(dlg, "txtLine1").Text)
            Assert.Equal("Delivery", drv.Find(dlg, "cmbAddressType").Text)
            ' Pressing Next on the last row leaves "2 Low Rd" in place, so paging stops at the end
            ' and does not wrap. Previous then moves back to row 0.
            drv.Click(dlg, "btnNext")
            Assert.Equal("2 Low Rd", drv.Find(dlg, "txtLine1").Text)
            drv.Click(dlg, "btnPrevious")
            Assert.Equal("1 High St", drv.Find(dlg, "txtLine1").Text)
            Assert.Equal("ann@acme.com", drv.Find(dlg, "txteMail").Text)
            ' Pressing OK without Update still answers DialogResult.OK. Updated stays False, and
            ' an empty Messages list means no box was raised along the way.
            drv.Click(dlg, "cmdOK")
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.False(dlg.Updated)
            Assert.Empty(drv.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub AddressEditorSendsNoAddressWithoutAFirstLineOrWithABadEMail()
        Using drv As New WinFormsDriver, dlg As frmAdrDetailsDLG = addressDialog()
            drv.Show(dlg)
            ' A first line of only a space counts as blank. Both errors appear after one click, so
            ' the update checks every field before it refuses.
            drv.Find(dlg, "txtLine1").Text = " "
            drv.Find(dlg, "txteMail").Text = "bob at acme"
            drv.Click(dlg, "btnUpdate")
            Assert.Equal("Enter the first address line", drv.ErrorOf(dlg, "txtLine1"))
            Assert.Equal("Enter a valid e-mail address", drv.ErrorOf(dlg, "txteMail"))
            Assert.False(dlg.Updated)
            ' The table row keeps its old first line, so nothing is written back to dtAddresses
            ' while validation fails.
            Assert.Equal("2 Low Rd", dlg.dtAddresses.Rows(1)(1))
            Assert.Empty(drv.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub AddressEditorKeepsTheAddressWhenTheServerCannotDeleteIt()
        Using drv As New WinFormsDriver, dlg As frmAdrDetailsDLG = addressDialog()
            ' Reply is set before Show, so the driver answers Yes to the confirmation and the
            ' delete goes on to the server. There, with no SQL Server, the delete fails.
            drv.Reply = DialogResult.Yes
            drv.Show(dlg)
            drv.Click(dlg, "btnDelete")
            Assert.Equal("Delete this address?", drv.Messages(0))
            Assert.StartsWith("Error - unable to delete Address , ", drv.Messages(1))
            ' After the failed delete, both rows remain and the form still shows row 1.
            Assert.Equal(2, dlg.dtAddresses.Rows.Count)
            Assert.False(dlg.Updated)
            Assert.Equal("2 Low Rd", drv.Find(dlg, "txtLine1").Text)
        End Using
    End Sub

    ''' <summary>
    ''' One page of the child index as bm_subassy_seamless returns it.
    ''' </summary>
    Private Shared Function childPicker() As frmSelectItemIndexDialogBM
        ' dtIndex is filled before Show, with ItemNumber, ItemDesc and an Integer ProcessID. The
        ' dialog therefore opens on this two-row page without calling the server.
        Dim dlg As New frmSelectItemIndexDialogBM
        dlg.ParentChildItem = "ASSY-1"
        dlg.ParentChildIndex = False
        dlg.UserID = 1
        dlg.UserS = "user"
        dlg.LevelsID = 0
        dlg.dtIndex.Columns.Add("ItemNumber")
        dlg.dtIndex.Columns.Add("ItemDesc")
        dlg.dtIndex.Columns.Add("ProcessID", GetType(Integer))
        dlg.dtIndex.Rows.Add("BOLT-6", "Bolt 6mm", 3)
        dlg.dtIndex.Rows.Add("NUT-6", "Nut 6mm", 7)
        Return dlg
    End Function

    <Fact>
    Public Sub ChildItemPickerHandsBackTheItemChosen()
        Using drv As New WinFormsDriver, dlg As frmSelectItemIndexDialogBM = childPicker()
            drv.Show(dlg)
            Assert.NotNull(CType(drv.Find(dlg, "cmdOK"), Button).Image)
            ' The dialog opens on the first row, and one press of Next selects NUT-6.
            Assert.Equal("BOLT-6", drv.Find(dlg, "cmbItemNo").Text)
            drv.Click(dlg, "cmdNext")
            drv.Click(dlg, "cmdOK")
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.False(dlg.cancel)
            Assert.Equal("NUT-6", dlg.ItemNo)
            Assert.Equal("Nut 6mm", dlg.ItemDesc)
            ' ProcessID comes back as the string "7", built from the integer 7 in the chosen row.
            Assert.Equal("7", dlg.ProcessID)
        End Using
    End Sub

    <Fact>
    Public Sub ChildItemPickerCancelAnswersOKWithTheCancelFlag()
        Using drv As New WinFormsDriver, dlg As frmSelectItemIndexDialogBM = childPicker()
            drv.Show(dlg)
            ' Cancel still closes with DialogResult.OK, so callers must test the cancel flag.
            ' ItemNo stays Nothing because no row was taken.
            drv.Click(dlg, "cmdCancel")
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.True(dlg.cancel)
            Assert.Null(dlg.ItemNo)
        End Using
    End Sub

    <Fact>
    Public Sub ChildItemPickerKeepsItsPageWhenTheServerCannotSearch()
        Using drv As New WinFormsDriver, dlg As frmSelectItemIndexDialogBM = childPicker()
            drv.Show(dlg)
            ' "WASHER" is not on the page, so Find asks the server. The server fails with exactly
            ' one message, and the two loaded rows are kept.
            drv.Find(dlg, "cmbItemNo").Text = "WASHER"
            drv.Click(dlg, "cmdFind")
            Assert.Single(drv.Messages)
            Assert.StartsWith("Select Child Item , Error  - Unable to find the item , bmDB , Database Error 7", drv.Messages(0))
            Assert.Equal(2, dlg.dtIndex.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub AddressEditorAndChildItemPickerNameEveryButton()
        Using drv As New WinFormsDriver, adr As frmAdrDetailsDLG = addressDialog(), bm As frmSelectItemIndexDialogBM = childPicker()
            drv.Show(adr)
            drv.Show(bm)
            ' Unnamed lists controls that have no name; an empty list means every control can be
            ' found by name through the driver.
            Assert.Empty(drv.Unnamed(adr))
            Assert.Empty(drv.Unnamed(bm))
        End Using
    End Sub

    <Fact>
    Public Sub BadDebtWriteDownIsRefusedAboveWhatRemains()
        ' ServerDoor.Open is disposed with the other resources, so the answers set on it apply
        ' only inside this Using block.
        Using door As IDisposable = ServerDoor.Open(), drv As New WinFormsDriver, dlg As New frmbcJrBDebtDLG
            dlg.Ledger = "SL"
            dlg.Remaining = 50D
            drv.Show(dlg)
            drv.Find(dlg, "txtValue").Text = "60.00"
            drv.Click(dlg, "btnMakePayment")
            ' Only one message is raised, the confirmation, and it comes before the check. The
            ' value 60 exceeds Remaining of 50, so the error lands on txtValue.
            Assert.Equal("Save Invoice as a Bad Debt?", Assert.Single(drv.Messages))
            Assert.Equal("Value cannot be greater than amount remaining", drv.ErrorOf(dlg, "txtValue"))
            drv.Find(dlg, "txtValue").Text = "5.123456"
            drv.Click(dlg, "btnMakePayment")
            ' The value 5.123456 has more than two decimals, so it fails the format rule. The
            ' dialog stays open with Cancel still False.
            Assert.Equal("Value must be in a ##.00 format", drv.ErrorOf(dlg, "txtValue"))
            Assert.True(dlg.Visible)
            Assert.False(dlg.Cancel)
            ' A write-down that fails (a zero rate, or the journal post refused) is handed back as Cancel.
            ServerDoor.Answers("rem_gen.IglAccountsform.getJournalReference") = 77
            ServerDoor.Answers("rem_gen.IglAccountsform.verifyGLAccountDefault") = table("AccountID:Int32,AccountName", New Object() {4100, "Bad debts"})
            ' A value of 20.00 is within the remaining 50 and has two decimals, so it passes
            ' validation. The result then depends on the server answers set above.
            drv.Find(dlg, "txtValue").Text = "20.00"
            drv.Click(dlg, "btnMakePayment")
            Assert.True(dlg.Cancel)
            ' Cancel is cleared first, so the second True comes from this attempt alone. With the
            ' rate at 1, the refusal comes from a later step.
            dlg.Cancel = False
            dlg.ConversionRate = 1D
            drv.Click(dlg, "btnMakePayment")
            Assert.True(dlg.Cancel)
        End Using
    End Sub

    <Fact>
    Public Sub StoreLabelMarginsMustBeWholeNumbers()
        Using drv As New WinFormsDriver, dlg As New frmStoresLocPrintDLG
            drv.Show(dlg)
            drv.Find(dlg, "txtLeft").Text = "12.5"
            ' The error appears without any button press, so the field is checked as its text
            ' changes. Entering "120" clears it to an empty string.
            Assert.Equal("Value must be a whole number", drv.ErrorOf(dlg, "txtLeft"))
            drv.Find(dlg, "txtLeft").Text = "120"
            Assert.Equal("", drv.ErrorOf(dlg, "txtLeft"))
        End Using
    End Sub

    <Fact>
    Public Sub HelpOpensAtTheManualNamedInTheClientsConfig()
        ' frmHelpDLG reads its URLs from the running program's appSettings, so it is opened in a
        ' domain that runs on the client's own pms_inv.exe.config.
        Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory,
            .ConfigurationFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "pms_inv.exe.config")}
        ' The new domain runs on the client's config file, and it shares the test's base directory
        ' so the assemblies resolve.
        Dim client As AppDomain = AppDomain.CreateDomain("client", Nothing, setup)
        Try
            ' HelpInClient derives from MarshalByRefObject, so the unwrapped object is a proxy and
            ' OpenAddress runs inside the client domain.
            Dim help As HelpInClient = CType(client.CreateInstanceAndUnwrap(GetType(HelpInClient).Assembly.FullName, GetType(HelpInClient).FullName), HelpInClient)
            Assert.Equal("http://www.vendor.example/manuals/pmsPro/Manual.htm", help.OpenAddress())
        Finally
            ' The domain is unloaded in Finally, so it is dropped even when the assertion fails.
            AppDomain.Unload(client)
        End Try
    End Sub
End Class

''' <summary>
''' Opens frmHelpDLG in the domain it is made in and gives the first address in its list, or the
''' message the dialog showed instead.
''' </summary>
Public Class HelpInClient
    Inherits MarshalByRefObject

    Public Function OpenAddress() As String
        Using driver As New WinFormsDriver, dlg As New frmHelpDLG
            driver.Show(dlg)
            ' If the dialog raised a box while loading, its text is returned in place of an
            ' address, and the assertion then shows that text.
            If driver.Messages.Count > 0 Then Return driver.Messages(0)
            ' The address list is a non-public instance property, so it is read by reflection.
            ' Items(0) is the first address the dialog loaded.
            Dim address As Object = dlg.GetType().GetProperty("ToolStripComboBoxAddress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dlg, Nothing)
            Return CType(address, ToolStripComboBox).Items(0).ToString
        End Using
    End Function
End Class
