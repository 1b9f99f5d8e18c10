' Declares four report Functions. indexRptByBalance takes a Decimal Balance and an Integer Prefix
' and returns a DataSet, exactly as in IsuppReports.
Imports System.Data

Public Interface IcustReports
    Function indexFull(ByVal StatusID As Integer, ByVal bal As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function rptAttributes(ByVal rp As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function rptInv(ByVal rp As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function indexRptByBalance(ByVal Balance As Decimal, ByVal Prefix As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
End Interface
