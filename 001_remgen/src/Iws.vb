''' <summary>
''' Declares only the contract: all seven members are abstract, so every implementing class must
''' supply each of them, and the interface itself holds no state.
''' </summary>
Public Interface Iws

    Function PlantWorkStationIndexload(ByVal full As Integer, ByVal UserID As Integer, ByVal UserS As String) As DataTable
    ''' <summary>
    ''' The installation date is a String, unlike the DateTime in the maintenance insert, and
    ''' enabled is an Integer rather than a Boolean, so callers must format both themselves.
    ''' </summary>
    Sub PlantWorkStationDetailsupdate(ByVal WorkStationID As Integer, ByVal WorkStationNo As String, ByVal WorkStationName As String, ByVal WorkStationTypeID As Integer, ByVal FeedRateMin As Integer, ByVal FeedRateMax As Integer, ByVal DefaultProgramNo As String, ByVal DateInstalled As String, ByVal Notes As String, ByVal elapsedtime As Integer, ByVal enabled As Integer)
    Function PlantWorkStationNewInsert(ByVal WorkStationNo As String, ByVal WorkStationName As String, ByVal WorkStationTypeID As Integer) As Integer
    Sub WorkStationAttribute(ByVal AttributeID As Integer, ByVal AttributeName As String)
    ''' <summary>
    ''' Takes its values bundled in one plantWRCdata object rather than as separate parameters.
    ''' </summary>
    Function PlantWorkStationDownTimeInsert(ByVal oblelio As plantWRCdata) As Integer
    Function WorkStationAttributeDetailsLoad(ByVal WorkStationID As Integer, ByVal AttributeName As String) As DataTable
    Sub PlantWorkStationMaintActivityInsert(ByVal WorkStationID As Integer, ByVal JobNo As String, ByVal DateOfWork As DateTime, ByVal Description As String, ByVal UserID As Integer)

End Interface
