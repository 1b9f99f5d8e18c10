' Declares one DataSet read, loadAccountBalanceLogSu, driven by a glExtTransactionsdata object.
Imports System.Data

Public Interface IplBalanceLogload
    Function loadAccountBalanceLogSu(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet
End Interface
