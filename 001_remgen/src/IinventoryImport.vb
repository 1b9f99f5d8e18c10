''' <summary>
''' Declares one Sub, insertNewItems, which receives its rows as a DataTable.
''' </summary>
Public Interface IinventoryImport
    Sub insertNewItems(ByVal dt As DataTable, ByVal UserID As Integer, ByVal userS As String)
End Interface
