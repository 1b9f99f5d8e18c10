Imports System.Data

''' <summary>
''' Every member ends with the same UserID and userS pair and returns a DataTable, so each report
''' comes back as a single table.
''' </summary>
Public Interface IinvReports
    ''' <summary>
    ''' filterBy and valMethod are free Strings.
    ''' </summary>
    Function Valuation(ByVal filterBy As String, ByVal valMethod As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' rpttype is a String.
    ''' </summary>
    Function Usage(ByVal itd As dtDSParameters, ByVal rpttype As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' Attributes takes an integer typeclassmatID and a TypeClassMat string side by side, and
    ''' callers pass both.
    ''' </summary>
    Function Attributes(ByVal typeclassmatID As Integer, ByVal TypeClassMat As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function reOrder(ByVal CategoryID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' assyIndex is the only member here that takes two integer IDs, CategoryID and LevelsID,
    ''' before the user pair.
    ''' </summary>
    Function assyIndex(ByVal CategoryID As Integer, ByVal LevelsID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' loadDebitCredit and loadStockTransferLog use the same dtDSParameters argument type as Usage.
    ''' </summary>
    Function loadDebitCredit(ByVal itd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function loadStockTransferLog(ByVal itd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataTable

End Interface
