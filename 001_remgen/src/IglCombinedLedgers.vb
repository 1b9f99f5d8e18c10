' Declares one read, getBalanceOnly, which takes AccountID and ledger as Integers and returns a
' DataTable.
Imports System.Data

Public Interface IglCombinedLedgers
    Function getBalanceOnly(ByVal AccountID As Integer, ByVal ledger As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
End Interface
