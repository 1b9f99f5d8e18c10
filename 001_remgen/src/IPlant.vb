''' <summary>
''' Declares six members, four of them keyed by an Integer PlantID. loadPlantIndex takes only UserID
''' and userS, and newPlantinsert returns an Integer, the same type that PlantID has in the other
''' members.
''' </summary>
Public Interface IPlant
    Function loadPlantIndex(ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub Plantdelete(ByVal PlantID As Integer, ByVal UserID As Integer, ByVal userS As String)
    Function loadPlantDetailsload(ByVal PlantID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function newPlantinsert(ByVal PlantName As String, ByVal PlantTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer
    ''' <summary>
    ''' PlantTypeID is a String here but an Integer in newPlantinsert. labourrate and
    ''' plantexpensesrate are Strings, each followed by a DateTime.
    ''' </summary>
    Sub PlantDetailsupdate(ByVal PlantID As Integer, ByVal PlantName As String, ByVal ParentPlantID As Integer, ByVal ParentPlantName As String, ByVal PlantTypeID As String, ByVal notes As String, ByVal labourrate As String, ByVal labourratelastupdated As DateTime, ByVal plantexpensesrate As String, ByVal expensesratelastupdated As DateTime, ByVal ConsignmentStore As Integer, ByVal ConsignmentCustomer As Integer, ByVal UserID As Integer, ByVal userS As String)
    Function loadPlantDetailsWorkCentresload(ByVal PlantID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
End Interface
