' Declares members keyed by two Strings, ItemNumber then ChildItem. Because both are Strings,
' swapping them in a positional call compiles.
Imports System.Data

Public Interface Ibom
    Function loadChildItems(ByVal ItemNumber As String, ByVal ShowChildCosts As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' Qty is an Integer, so callers cannot pass fractional quantities through this member.
    ''' </summary>
    Sub pcInsert(ByVal ItemNumber As String, ByVal ChildItem As String, ByVal Qty As Integer, ByVal UserID As Integer, ByVal userS As String)
    Sub pcDelete(ByVal ItemNumber As String, ByVal ChildItem As String, ByVal UserID As Integer, ByVal userS As String)
    Sub pcQtyUpdate(ByVal ItemNumber As String, ByVal ChildItem As String, ByVal Qty As Integer, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' Child and ChildItem lead as Strings, followed by four Integers in a row: LevelsID,
    ''' Direction, SelectedColumn and Search.
    ''' </summary>
    Function loadChildIndex(ByVal Child As String, ByVal ChildItem As String, ByVal LevelsID As Integer, ByVal Direction As Integer, ByVal SelectedColumn As Integer, ByVal Search As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function loadParentItems(ByVal ItemNumber As String, ByVal LevelsID As Integer, ByVal UserID As Integer, ByVal USerS As String) As DataTable
End Interface
