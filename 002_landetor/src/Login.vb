''' <summary>
''' Carries one user's login details as a serializable value object, where each property reads or
''' writes exactly one private field with no checks, defaults or derived values. Because the class
''' is marked Serializable, runtime serialization copies every private field, the password included.
''' No order of calls is required, and unset strings stay Nothing while unset integers stay 0.
''' </summary>
<Serializable()> _
Public Class Login

#Region " Private Variables "
    ''' <summary>
    ''' Integer fields start at 0, so a fresh Login reports 0 here until the setter runs.
    ''' </summary>
    Private m_UserID As Integer
    Private m_UserName As String
    ''' <summary>
    ''' Stored exactly as passed in, since the class neither hashes nor compares it.
    ''' </summary>
    Private m_UserPassWord As String
    Private m_formID As Integer
    Private m_MachineName As String
    Private m_Application As String
    Private m_DomainName As String
    Private m_DomainUserName As String
    Private m_UserS As String
#End Region

    ''' <summary>
    ''' Accepts any integer, negatives included, and returns it unchanged.
    ''' </summary>
    Public Property formID() As Integer
        Get
            Return Me.m_formID
        End Get
        Set(ByVal Value As Integer)
            m_formID = Value
        End Set
    End Property

    Public Property UserPassword() As String
        Get
            Return Me.m_UserPassWord
        End Get
        Set(ByVal Value As String)
            m_UserPassWord = Value
        End Set
    End Property

    Public Property UserS() As String
        Get
            Return Me.m_UserS
        End Get
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

    Public Property UserID() As Integer
        Get
            Return Me.m_UserID
        End Get
        Set(ByVal Value As Integer)
            m_UserID = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return Me.m_UserName
        End Get
        Set(ByVal Value As String)
            m_UserName = Value
        End Set
    End Property

    Public Property MachineName() As String
        Get
            Return Me.m_MachineName
        End Get
        Set(ByVal Value As String)
            m_MachineName = Value
        End Set
    End Property

    Public Property Application() As String
        Get
            Return Me.m_Application
        End Get
        Set(ByVal Value As String)
            m_Application = Value
        End Set
    End Property

    Public Property DomainName() As String
        Get
            Return Me.m_DomainName
        End Get
        Set(ByVal Value As String)
            m_DomainName = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from UserName, and the class never copies one into the other.
    ''' </summary>
    Public Property DomainUserName() As String
        Get
            Return Me.m_DomainUserName
        End Get
        Set(ByVal Value As String)
            m_DomainUserName = Value
        End Set
    End Property

End Class
