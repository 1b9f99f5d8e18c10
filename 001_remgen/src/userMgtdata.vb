' Carries one user record as a serializable object: name, password, first and last names, role
' name and ID, permission, a selection option and a user type. Its properties store values exactly
' as given.
Imports System
<Serializable()> Public Class userMgtdata
Private m_UserID As Integer
Private m_UserName As String
Private m_Password As String
Private m_FirstName As String
Private m_LastName As String
Private m_UserRole As String
Private m_RoleID As Integer
''' <summary>
''' PermissionID is a String while RoleID is an Integer; permission values are stored as text.
''' </summary>
Private m_PermissionID As String
''' <summary>
''' SelectOption reads and writes m_Select; the property and field names differ.
''' </summary>
Private m_Select As Integer
''' <summary>
''' UserTypeID is a public field with no property and is serialized with the rest.
''' </summary>
Public UserTypeID As Integer

Public Property SelectOption() As Integer
    Get
        Return m_Select
    End Get
    Set(ByVal Value As Integer)
        m_Select = value
    End Set
End Property

Public Property UserID() As Integer
    Get
        Return m_UserID
    End Get
    Set(ByVal Value As Integer)
        m_UserID = value
    End Set
End Property

Public Property UserName() As String
    Get
        Return m_UserName
    End Get
    Set(ByVal Value As String)
        m_UserName = value
    End Set
End Property

Public Property Password() As String
    Get
        Return m_Password
    End Get
    Set(ByVal Value As String)
        m_Password = value
    End Set
End Property

Public Property FirstName() As String
    Get
        Return m_FirstName
    End Get
    Set(ByVal Value As String)
        m_FirstName = value
    End Set
End Property

Public Property LastName() As String
    Get
        Return m_LastName
    End Get
    Set(ByVal Value As String)
        m_LastName = value
    End Set
End Property

''' <summary>
''' Role maps to m_UserRole and holds only the text; RoleID is stored separately and never kept in
''' step with it.
''' </summary>
Public Property Role() As String
    Get
        Return m_UserRole
    End Get
    Set(ByVal Value As String)
        m_UserRole = value
    End Set
End Property
Public Property RoleID() As Integer
    Get
        Return m_RoleID
    End Get
    Set(ByVal Value As Integer)
        m_RoleID = value
    End Set
End Property

Public Property PermissionID() As String
    Get
        Return m_PermissionID
    End Get
    Set(ByVal Value As String)
        m_PermissionID = Value
    End Set
End Property
End Class
