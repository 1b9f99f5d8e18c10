' Declares two DataTable reads and two Subs. release takes a whole DataTable with StatusID,
' OrderLoaded, AccountID and ShipMethodID, four Integers in a row that a positional call can swap
' without a compile error.
Imports System.Data

Public Interface IinvStkReOrder

    Function purchase(ByVal AccountID As Integer, ByVal LocationTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' UnitPricePurch is a String placed among the Integers LeadTime, ShipMethodID and MinQty.
    ''' </summary>
    Sub updateSupp(ByVal contractID As Integer, ByVal LeadTime As Integer, ByVal UnitPricePurch As String, ByVal ShipMethodID As Integer, ByVal MinQty As Integer, ByVal UserID As Integer, ByVal userS As String)
    Sub release(ByVal dt As DataTable, ByVal StatusID As Integer, ByVal OrderLoaded As Integer, ByVal AccountID As Integer, ByVal ShipMethodID As Integer, ByVal UserID As Integer, ByVal userS As String)
    Function build(ByVal LocationTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable

End Interface
