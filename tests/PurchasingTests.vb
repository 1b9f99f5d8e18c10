Imports pms_inv

' Purchasing (client): the addresses a purchase order is written and e-mailed with, which
' pur_sro_print_page and pur_backorders_print_page load through purchaseEmail before they print;
' on the client's own server address through the remoting join, where no SQL Server runs.
<Collection("WinForms")>
Public Class PurchasingTests
    Implements IClassFixture(Of ServerJoin)

    Public Sub New(ByVal join As ServerJoin)
    End Sub

    ' The pages leave the order unwritten when load is False. The server's own error is not
    ' checked: under Mono the SOAP channel cannot carry the DateTime fields of the
    ' glExtTransactionsdata that Addresses.loadAddress sends, so the call fails before AddressDB.
    <Fact>
    Public Sub PurchaseOrderIsNotWrittenWhenItsAddressesCannotBeLoaded()
        Using drv As New WinFormsDriver
            Dim semail As New purchaseEmail
            Assert.False(semail.load(7, 1, "user"))
            Assert.StartsWith("PurchaseOrderEmail , Error  - unable to load address details , ", Assert.Single(drv.Messages))
        End Using
    End Sub
End Class
