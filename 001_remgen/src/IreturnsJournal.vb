' Declares two DataTable reads that take a glExtTransactionsdata object, and one Sub,
' rjJournalItemsInsert, that takes a dtDSParameters object.
Imports System.Data

Public Interface IreturnsJournal
    Function loadrjJournaldetails(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub rjJournalItemsInsert(ByVal sAd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String)

    Function loadrjItemDetails(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
End Interface
