''' <summary>
''' Contract for one call that takes a Login and returns a DataTable.
''' </summary>
Public Interface ILogInVerifyUser
    Function verifyUser(ByVal Login As Login) As DataTable
End Interface
