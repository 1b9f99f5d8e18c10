' Declares five Subs that each take a whole DataTable or DataSet. These are reference types passed
' ByVal, so any row changes an implementation makes reach the caller.
Imports System.Data

Public Interface IglJournalTransactions
    Sub postToJournal(ByVal dt As DataTable, ByVal UserID As Integer, ByVal userS As String)
    Sub postToJournalTax(ByVal ds As DataSet, ByVal UserID As Integer, ByVal userS As String)
    Sub updateAsPosted(ByVal ds As DataSet, ByVal JournalName As String, ByVal UserID As Integer, ByVal userS As String)
    Sub updateAmtPaid(ByVal sAd As DataSet, ByVal UserID As Integer, ByVal userS As String)
    Sub updateGoodsReceiving(ByVal sAd As DataSet, ByVal UserID As Integer, ByVal userS As String)
End Interface
