''' <summary>
''' Declares two Subs, PlantAttributesInsert and PlantAttributesRemove, each taking a plantWRCdata
''' object with UserID and userS.
''' </summary>
Public Interface IadminPlant
    Sub PlantAttributesRemove(ByVal oblelio As plantWRCdata, ByVal UserID As Integer, ByVal userS As String)
    Sub PlantAttributesInsert(ByVal oblelio As plantWRCdata, ByVal UserID As Integer, ByVal userS As String)
End Interface
