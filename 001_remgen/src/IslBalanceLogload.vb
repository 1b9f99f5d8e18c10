' Declares one DataSet read, loadAccountBalanceLogCu, with the same parameters as
' loadAccountBalanceLogSu.
Imports System.Data

Public Interface IslBalanceLogload
    Function loadAccountBalanceLogCu(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet
End Interface
