Imports System.Data

Public Interface Isl_pl_AdditionalTaxes
    ''' <summary>
    ''' LedgerID is an Integer.
    ''' </summary>
    Function loadAdditionalTaxes(ByVal AccountID As Integer, ByVal LedgerID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' It takes the same arguments as loadAdditionalTaxes but returns a DataSet, so the balance may
    ''' span more than one table.
    ''' </summary>
    Function loadAdditionalTaxesBalance(ByVal AccountID As Integer, ByVal LedgerID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
End Interface
