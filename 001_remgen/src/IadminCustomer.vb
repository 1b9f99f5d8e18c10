' Declares account members that take plain values, a glExtTransactionsdata object or a
' dtDSParameters object, each ending with UserID and userS. insertContract and insertRecordSL each
' return an object of the type they receive.
Imports System.Data

Public Interface IadminCustomer
    Function verifyAccountName(ByVal accName As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function Attributes(ByVal UserID As Integer, ByVal userS As String) As DataSet
    ''' <summary>
    ''' indexFind takes Column, searchString, Direction, while indexNext takes ValueString,
    ''' Direction, column. IadminSupplier declares both with identical signatures, so a class
    ''' implementing both interfaces either lists both in one Implements clause or maps them to
    ''' separate methods.
    ''' </summary>
    Function indexFind(ByVal Column As Integer, ByVal searchString As String, ByVal Direction As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function indexNext(ByVal ValueString As String, ByVal Direction As Integer, ByVal column As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub deleteRecordSL(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String)

    Sub updateDetails(ByVal sAd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String)

    Function loadContracts(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function insertContract(ByVal sAd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As dtDSParameters
    Function verifyContractNo(ByVal ContractNo As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub updateContract(ByVal sAd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String)
    Sub deleteContract(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String)

    Function insertRecordSL(ByVal sad As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As glExtTransactionsdata
    ''' <summary>
    ''' Takes its rows as a DataTable and has the same signature as IadminSupplier.importAccounts.
    ''' </summary>
    Sub importAccounts(ByVal dt As DataTable, ByVal UserID As Integer, ByVal userS As String)
End Interface
