''' <summary>
''' Declares three Subs that take no UserID or userS, each mixing an Attribute String with Integer
''' codes. insertGLAttribute also takes tableName and attributeCode as Strings.
''' </summary>
Public Interface IadminAccounts
    Sub updateGLAttribute(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal Description As String, ByVal CodeID1 As Integer, ByVal CodeID2 As Integer)
    Sub removeGLAttribute(ByVal AttributeTypeID As Integer, ByVal Attribute As String)
    Sub insertGLAttribute(ByVal NewAttribute As String, ByVal tableName As String, ByVal attributeCode As String, ByVal CodeID As Integer, ByVal CodeID2 As Integer)

End Interface
