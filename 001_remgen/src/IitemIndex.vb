Imports System.data

''' <summary>
''' Both members return a DataTable; loadItemIndex adds SelectedColumn, Direction, CategoryID and
''' Search as Integer inputs.
''' </summary>
Public Interface IitemIndex
    ''' <summary>
    ''' It returns a DataTable rather than a Boolean, so callers judge the item number from the
    ''' rows.
    ''' </summary>
    Function verifyItemNumber(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' UserID and userS come first in this member.
    ''' </summary>
    Function loadItemIndex(ByVal UserID As Integer, ByVal userS As String, _
        ByVal ItemNumber As String, ByVal ItemDesc As String, ByVal SupplierDesc As String, _
        ByVal SelectedColumn As Integer, ByVal Direction As Integer, ByVal CategoryID As Integer, ByVal Search As Integer) As DataTable

End Interface
