' Declares report reads only, each a Function returning a DataTable or DataSet. Filters arrive as
' a dtDSParameters object, as a glExtTransactionsdata object, or as plain values such as
' CategoryID, ItemNumber or DiscrepancyTypeID. ProdLatenessByCurrentDate and
' ProductionReportCustomerBackOrder take only UserID and userS.
Imports System.Data

Public Interface IreportsPlanning

    Function proRpt(ByVal CategoryID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function PeriodOrdersReceivedload(ByVal rp As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function SalesPeriodload(ByVal rp As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataSet
    ''' <summary>
    ''' Combines a dtDSParameters object with AccountID and rpttype, and returns a DataTable, while
    ''' the other dtDSParameters reads return a DataSet.
    ''' </summary>
    Function PurchasingPeriodload(ByVal rp As dtDSParameters, ByVal AccountID As Integer, ByVal rpttype As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' The two discrepancy reads filter either by an ItemNumber String or by an Integer
    ''' DiscrepancyTypeID.
    ''' </summary>
    Function ProdDiscrepanciesByItemload(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function ProdDiscrepanciesByTypeload(ByVal DiscrepancyTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function ProdLatenessByCurrentDate(ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function ProdOrdersCompletedLoad(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function ProductionReportCustomerBackOrder(ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function InvoiceGrossProfitload(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable

    Function loadSalesSC(ByVal rp As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataSet
    ''' <summary>
    ''' loadPeriodRJ, loadPeriodBC and loadPeriodBCcode share one signature, so a call made to the
    ''' wrong one compiles.
    ''' </summary>
    Function loadPeriodRJ(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function loadPeriodBC(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function loadPeriodBCcode(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function RptRawMaterialDemand(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable


End Interface
