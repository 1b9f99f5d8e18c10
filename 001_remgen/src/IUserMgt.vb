''' <summary>
''' Declares user members. Connect takes no arguments and returns a DataTable, insertUser returns a
''' userMgtdata, and removeUser takes UserID then UserIDSender, two Integers that a positional call
''' can swap.
''' </summary>
Public Interface IUserMgt
    Function Connect() As DataTable
    Function loadUserIndex(ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub removeUser(ByVal UserID As Integer, ByVal UserIDSender As Integer, ByVal userS As String)
    Function insertUser(ByVal um As userMgtdata, ByVal UserID As Integer, ByVal userS As String) As userMgtdata
    Sub UpdateUser(ByVal um As userMgtdata, ByVal UserType As Integer, ByVal UserID As Integer, ByVal userS As String)
End Interface
