Imports pms_inv

' The client's helper classes (Addresses, glTransactions, glGetData, getJournalNo, glDefault,
' cmbStringFormat) as the pages call them, on the client's own server address through the remoting
' join; no SQL Server runs, so each call that reaches a DB class meets that class's error. Helpers
' that catch it show a message box, which WinFormsDriver answers and keeps. Bse is tested in
' StubCallerTests, beside the quotation PDF that calls it.
<Collection("WinForms")>
Public Class ClientHelperTests
    Implements IClassFixture(Of ServerJoin)

    Public Sub New(ByVal join As ServerJoin)
    End Sub

    <Fact>
    Public Sub AddressTypesThrowAndAFailedInsertGivesNoAddressID()
        Using drv As New WinFormsDriver
            Dim adr As New Addresses
            Dim ex As rem_gen.ServerException = Assert.Throws(Of rem_gen.ServerException)(Sub() adr.loadAddressTypes(1, "user"))
            Assert.StartsWith("AddressesDB , Database Error 4", ex.Message)
            Assert.Equal(0, adr.insertAddressDetails(3, 12, 1, "1 High St", "", "", "AB1", "UK", "", "", "", "Ann", 1, "user"))
            Assert.StartsWith("Error - unable to load new Address, AddressesDB , Database Error 5", Assert.Single(drv.Messages))
        End Using
    End Sub

    <Fact>
    Public Sub JournalNumberIsNotIssuedWhenTheServerFails()
        Using drv As New WinFormsDriver
            Dim jNo As New getJournalNo
            Assert.False(jNo.fetch(1, "user"))
            Assert.Null(jNo.JournalNo)
            Assert.StartsWith("Unable to get Journal no.GlAccDB , Database Error  11", Assert.Single(drv.Messages))
        End Using
    End Sub

    <Fact>
    Public Sub GLDefaultIsNotVerifiedWhenTheServerFails()
        Using drv As New WinFormsDriver
            Dim gld As New glDefault
            Assert.False(gld.verifyBadDebt("1", "user"))
            Assert.Equal(0, gld.AccountID)
            Assert.StartsWith("Unable to verify GL BadDebts default.", Assert.Single(drv.Messages))
        End Using
    End Sub

    <Fact>
    Public Sub BalanceLoadsBringTheServerError()
        Dim gd As New glGetData
        Dim ex As rem_gen.ServerException = Assert.Throws(Of rem_gen.ServerException)(Sub() gd.getBalanceOnly(12, 2, 1, "user"))
        Assert.StartsWith("sjDB , Database Error 7a", ex.Message)
    End Sub

    <Fact>
    Public Sub LedgerPostsAreStagedUntilTheJournalTakesThem()
        Using drv As New WinFormsDriver
            Dim glt As New glTransactions
            Assert.True(glt.addLedgerPostGL(4000, 12.5D, "rent", "Debit", "BL77", "INV-9", 1, "user"))
            Assert.True(glt.addLedgerPostGL(1200, 12.5D, "", "Credit", "BL77", "INV-9", 1, "user"))
            Dim row As DataRow = glt.dtTransactions.Rows(0)
            Assert.Equal("GL", row("JournalName"))
            Assert.Equal("INV-9", row("Reference"))
            Assert.True(IsDBNull(row("InvoiceNo")))
            Assert.False(glt.postToJournal(1, "user"))
            Assert.StartsWith("GL,Error unable to post to journal - transactions cancelled, ", Assert.Single(drv.Messages))
            Assert.Equal(2, glt.dtTransactions.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub AccountComboItemsShowNumberAndName()
        Assert.Equal("12  -  Acme Ltd", cmbStringFormat.getItem(0, 12, "Acme Ltd", "Cu"))
    End Sub

End Class
