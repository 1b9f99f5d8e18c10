''' <summary>
''' Contract for one call that takes a Login and returns a DataSet.
''' </summary>
Public Interface ILoadPermissions
    Function loadPermissions(ByVal Login As Login) As DataSet
End Interface
