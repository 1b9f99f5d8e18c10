' Declares account members, most of which take a glExtTransactionsdata object.
' getJournalReference, loadGLdefaults and loadGLTypeandCurrency take only UserID and userS, and
' loadAccountIndex1 takes a ShowBal Integer.
Imports System.Data

Public Interface IglAccountsform
    Sub deleteGLAccount(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' Returns an Integer from the user arguments alone.
    ''' </summary>
    Function getJournalReference(ByVal UserID As Integer, ByVal userS As String) As Integer
    Sub insertNewGLAccount(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String)
    Function loadAccountBalance(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function loadAccountIndex1(ByVal ShowBal As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function loadAccountTransactions(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function loadGLdefaults(ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function loadGLTypeandCurrency(ByVal UserID As Integer, ByVal userS As String) As DataSet
    Sub removeGldefault(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String)
    Sub updateGLAccountdetails(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' Returns a DataTable rather than a Boolean, so callers inspect its rows for the outcome.
    ''' </summary>
    Function verifyGLAccountDefault(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable

End Interface
