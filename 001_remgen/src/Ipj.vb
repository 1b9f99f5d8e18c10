Imports System.Data

''' <summary>
''' Three members take a glExtTransactionsdata argument first, while purchaseInvoiceUnique takes a
''' plain InvoiceNo string instead.
''' </summary>
Public Interface Ipj
    Function InvoiceTrns(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function loadDeliveryDetails(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' Unlike its siblings, this returns a DataSet, so callers may receive several tables.
    ''' </summary>
    Function loadOsInvoices(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet
    ''' <summary>
    ''' Returns a DataTable, so callers decide from its rows.
    ''' </summary>
    Function purchaseInvoiceUnique(ByVal InvoiceNo As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
End Interface
