' Declares attribute members: four loads, three of them returning a DataSet and loadAddressTypes a
' DataTable. There are also three Subs keyed by an AttributeTypeID Integer together with an
' Attribute String.
Imports System.Data

Public Interface Iadministration
    Function loadItemTypeClass(ByVal UserID As Integer, ByVal userS As String) As DataSet
    Sub removeTypeAttribute(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal UserID As Integer, ByVal userS As String)
    Sub updateTypeAttribute(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal Description As String, ByVal Value As String, ByVal Code As String, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' UserID and userS lead here. Of the six values after them, AttributeTypeID is the only
    ''' Integer, placed between tableName and AttributeCode.
    ''' </summary>
    Sub insertTypeAttribute(ByVal UserID As Integer, ByVal userS As String, ByVal NewAttribute As String, ByVal tableName As String, ByVal AttributeTypeID As Integer, ByVal AttributeCode As String, ByVal Value As String, ByVal Code As String)

    Function oeAttributesload(ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function loadSuppAttributes(ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function loadAddressTypes(ByVal UserID As Integer, ByVal userS As String) As DataTable
End Interface
