' Declares account members that partly mirror IadminCustomer. indexFind, indexNext and
' importAccounts repeat its signatures, and insertRecord returns a glExtTransactionsdata object as
' insertRecordSL does.
Imports System.Data

Public Interface IadminSupplier
    Sub deleteRecord(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String)
    Function indexFind(ByVal Column As Integer, ByVal searchString As String, ByVal Direction As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function indexNext(ByVal ValueString As String, ByVal Direction As Integer, ByVal column As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub updateRecord(ByVal sAd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' checkPrimarySupplier keys on an ItemNumber String, not an AccountID.
    ''' </summary>
    Function checkPrimarySupplier(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function insertRecord(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As glExtTransactionsdata
    Function verifyName(ByVal accName As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub importAccounts(ByVal dt As DataTable, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' ledger is a String here, whereas IglCombinedLedgers.getBalanceOnly takes its ledger as an
    ''' Integer.
    ''' </summary>
    Function getAttributes(ByVal AccountID As Integer, ByVal ledger As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
End Interface
