' Declares report reads only, each a Function returning a DataSet or DataTable. Nine take a
' glExtTransactionsdata object before UserID and userS, and five take nothing else.
' loadItemTaxCodeMapping and AgeingInvoicesLoad take plain Integers.
Imports System.data

Public Interface Iaccounts_rpt

    Function glTypeStatus(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function loadPlantDirectJobCosts(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' cjTransLoad returns a DataSet, while IcJgJ.cjTrnsLoad takes the same argument types but
    ''' returns a DataTable, so the two cannot stand in for each other.
    ''' </summary>
    Function cjTransLoad(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function rptBD(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function loadItemTaxCodeMapping(ByVal TaxCodeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function rptTx(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function jrTrendsload(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function glStatus(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function glAccountsTrends(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function trialBalSheet(ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function prlPreviewload(ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function tradingPreview(ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function loadBalSheet(ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function rptTxDetail(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' AccountID then Journal are two Integers, so a swapped positional call compiles.
    ''' </summary>
    Function AgeingInvoicesLoad(ByVal AccountID As Integer, ByVal Journal As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function trialBalSheetLedgerPost1(ByVal UserID As Integer, ByVal userS As String) As DataSet

End Interface
