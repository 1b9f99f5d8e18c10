' Declares one DataSet read keyed only by an Integer AccountID.
Imports System.Data

Public Interface IplBalanceload
    Function loadAccountBalanceSu(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
End Interface
