' Declares three Subs whose parameter lists match removeTypeAttribute, updateTypeAttribute and
' insertTypeAttribute in Iadministration, plus one DataSet load that takes only UserID and userS.
Imports System.Data

Public Interface IadministrationOBLELIO
    Sub removeAttribute(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal UserID As Integer, ByVal userS As String)
    Sub updateAttribute(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal Description As String, ByVal Value As String, ByVal Code As String, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' As in Iadministration, UserID and userS lead this list rather than trail it.
    ''' </summary>
    Sub insertAttribute(ByVal UserID As Integer, ByVal userS As String, ByVal NewAttribute As String, ByVal tableName As String, ByVal AttributeTypeID As Integer, ByVal AttributeCode As String, ByVal Value As String, ByVal Code As String)
    Function loadAttributesOBLELIO(ByVal UserID As Integer, ByVal userS As String) As DataSet

End Interface
