' Bundles a required date, job, work order, item, load quantity, parent item, user, level and
' transaction identifiers into a serializable object. Its properties store values as given, except
' DateReq, which is kept as text.
Imports System
<Serializable()> Public Class mrpParameters

    ''' <summary>
    ''' Holds DateReq as text; it is converted on every get and set rather than stored as a
    ''' DateTime.
    ''' </summary>
    Private m_DateReq As String
    Private m_JobNo As String
    Private m_WorkOrderID As String
    Private m_ItemNumber As String
    Private m_ItemLoadQty As String
    Private m_ParentItem As String
    Private m_userID As Integer
    Private m_LevelsID As Integer
    Private m_MRPTransactionID As Integer

    Public Property DateReq() As DateTime
        Get
            ' CDate parses with the current culture, so a string written under one culture may
            ' read back differently under another.
            Return CDate(m_DateReq)
        End Get
        Set(ByVal Value As DateTime)
            ' CStr drops fractions of a second, so a value read back carries whole seconds only.
            m_DateReq = cstr(Value)
        End Set
    End Property

    Public Property MRPTransactionID() As Integer
        Get
            Return m_MRPTransactionID
        End Get
        Set(ByVal Value As Integer)
            m_MRPTransactionID = Value
        End Set
    End Property

    Public Property UserID() As Integer
        Get
            Return m_userID
        End Get
        Set(ByVal Value As Integer)
            m_userID = Value
        End Set
    End Property

    Public Property LevelsID() As Integer
        Get
            Return m_LevelsID
        End Get
        Set(ByVal Value As Integer)
            m_LevelsID = Value
        End Set
    End Property

    Public Property JobNo() As String
        Get
            Return m_JobNo
        End Get
        Set(ByVal Value As String)
            m_JobNo = Value
        End Set
    End Property

    Public Property WorkOrderID() As String
        Get
            Return m_WorkOrderID
        End Get
        Set(ByVal Value As String)
            m_WorkOrderID = Value
        End Set
    End Property

    Public Property ItemNumber() As String
        Get
            Return m_ItemNumber
        End Get
        Set(ByVal Value As String)
            m_ItemNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' The load quantity is a String here; no numeric parsing or range check happens in this class.
    ''' </summary>
    Public Property ItemLoadQty() As String
        Get
            Return m_ItemLoadQty
        End Get
        Set(ByVal Value As String)
            m_ItemLoadQty = Value
        End Set
    End Property

    Public Property ParentItem() As String
        Get
            Return m_ParentItem
        End Get
        Set(ByVal Value As String)
            m_ParentItem = Value
        End Set
    End Property


End Class
