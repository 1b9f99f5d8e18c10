' Declares three reads. indexFull takes only statusID, unlike IcustReports.indexFull, while
' indexRptByBalance matches IcustReports exactly.
Imports System.Data

Public Interface IsuppReports
    Function indexFull(ByVal statusID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function purchasesAttribute(ByVal sad As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function indexRptByBalance(ByVal Balance As Decimal, ByVal Prefix As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
End Interface
