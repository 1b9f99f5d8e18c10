''' <summary>
''' Declares members keyed by an Integer EquipID or AttributeID, each ending with UserID and userS.
''' PlantEquipNewRefInsert returns an Integer, the type the EquipID members take, and
''' PlantEquipDetailsupdate receives a glExtTransactionsdata object instead of separate values.
''' </summary>
Public Interface IPlantEquip
    Function PlantEquipIndexload(ByVal AttributeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function loadEquipmentRefDetails(ByVal EquipID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub PlantEquipRefDelete(ByVal EquipID As Integer, ByVal attribute As String, ByVal UserID As Integer, ByVal userS As String)
    Sub PlantEquipDetailsupdate(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' Takes the serializable oblelioImageData record, whose fileSize setter accepts only an Integer.
    ''' </summary>
    Sub PlantEquipImageinsert(ByVal oblelio As oblelioImageData, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' NewEquipRef and NewEquipName are adjacent Strings, so a positional swap of the two compiles.
    ''' </summary>
    Function PlantEquipNewRefInsert(ByVal NewEquipRef As String, ByVal NewEquipName As String, ByVal NewEquipTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer
    Function PlantEquipAttributeDetails(ByVal AttributeID As Integer, ByVal AttributeName As String, ByVal UserID As Integer, ByVal userS As String) As DataTable

End Interface
