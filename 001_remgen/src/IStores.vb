''' <summary>
''' Declares members that mostly pair an ItemNumber String with a location String, each ending with
''' UserID and userS. The reads return DataTable and the writes are Subs.
''' </summary>
Public Interface IStores
    Function verifyStoreLocation(ByVal ItemNumber As String, ByVal Location As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function loadNoLocations(ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' Search is a Boolean, and StartValue and findWhat are Strings separated by the Integer
    ''' Direction.
    ''' </summary>
    Function storesLocationIndexload(ByVal ItemNumber As String, ByVal Search As Boolean, ByVal StartValue As String, ByVal Direction As Integer, ByVal findWhat As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' Takes its rows as a DataTable plus a single invBuffer Integer.
    ''' </summary>
    Sub insertLoc(ByVal dt As DataTable, ByVal invBuffer As Integer, ByVal UserID As Integer, ByVal userS As String)
    Sub delLoc(ByVal ItemNumber As String, ByVal ItemLocation As String, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' ItemNumber, Location and Reference are three Strings in a row.
    ''' </summary>
    Sub updateRef(ByVal ItemNumber As String, ByVal Location As String, ByVal Reference As String, ByVal UserID As Integer, ByVal userS As String)
    Sub ReOrderUpdate(ByVal ItemNumber As String, ByVal Location As String, ByVal ReOrderLevel As Integer, ByVal ReOrderQty As Integer, ByVal UserID As Integer, ByVal userS As String)
End Interface
