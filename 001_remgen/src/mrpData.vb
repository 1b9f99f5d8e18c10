' Holds one serializable set of run settings and last-run results. It covers frequency, last run
' date and data, run time and window, location type, transaction, user and schedule identifiers,
' and the last reset time with its transaction number. Most properties store values as given; only
' LastRunDate converts, keeping its value as text inside the object.
Imports System
<Serializable()> Public Class mrpData
    Private m_RunFrequency As String
    ''' <summary>
    ''' Kept as a String; Nothing here marks a date that was never set, as the getter checks.
    ''' </summary>
    Private m_LastRunDate As String
    Private m_RunTime As Integer
    Private m_RunWindow As Integer
    Private m_LocationTypeID As Integer
    ''' <summary>
    ''' Starts as an empty table, so LastRunData is non-null until a caller assigns Nothing.
    ''' </summary>
    Private m_LastRunData As New DataTable
    Private m_MRPTransactionID As Integer
    Private m_UserID As Integer
    Private m_ScheduleJobsID As Integer
    Private m_LastCurrentOrdersReset As DateTime
    Private m_LastCurrentOrdersResetTranID As Integer
    Public Property LastCurrentOrdersReset() As DateTime
        Get
            Return m_LastCurrentOrdersReset
        End Get
        Set(ByVal Value As DateTime)
            m_LastCurrentOrdersReset = Value
        End Set
    End Property
    Public Property LastCurrentOrdersResetTranID() As Integer
        Get
            Return m_LastCurrentOrdersResetTranID
        End Get
        Set(ByVal Value As Integer)
            m_LastCurrentOrdersResetTranID = Value
        End Set
    End Property

    ''' <summary>
    ''' The property is named ScheduleJobs but stores into m_ScheduleJobsID.
    ''' </summary>
    Public Property ScheduleJobs() As Integer
        Get
            Return m_ScheduleJobsID
        End Get
        Set(ByVal Value As Integer)
            m_ScheduleJobsID = Value
        End Set
    End Property
    Public Property UserID() As Integer
        Get
            Return m_UserID
        End Get
        Set(ByVal Value As Integer)
            m_UserID = Value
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
    Public Property LastRunData() As Datatable
        Get
            Return m_LastRunData
        End Get
        Set(ByVal Value As Datatable)
            m_LastRunData = Value
        End Set
    End Property

    Public Property RunFrequency() As String
        Get
            Return m_RunFrequency
        End Get
        Set(ByVal Value As String)
            m_RunFrequency = Value
        End Set
    End Property

    Public Property LastRunDate() As DateTime
        Get
            ' An unset value returns Nothing, which as a DateTime is DateTime.MinValue, instead of
            ' letting CDate parse a null string.
            If m_LastRunDate Is Nothing Then Return Nothing
            Return CDate(m_LastRunDate)
        End Get
        Set(ByVal Value As DateTime)
            ' CStr and CDate both follow the current culture, and CStr drops fractions of a
            ' second. A value that is set and read back therefore keeps whole seconds only, and
            ' reads back correctly only under the same culture.
            m_LastRunDate = CStr(Value)
        End Set
    End Property

    Public Property RunTime() As Integer
        Get
            Return m_RunTime
        End Get
        Set(ByVal Value As Integer)
            m_RunTime = Value
        End Set
    End Property

    Public Property RunWindow() As Integer
        Get
            Return m_RunWindow
        End Get
        Set(ByVal Value As Integer)
            m_RunWindow = Value
        End Set
    End Property

    Public Property LocationTypeID() As Integer
        Get
            Return m_LocationTypeID
        End Get
        Set(ByVal Value As Integer)
            m_LocationTypeID = Value
        End Set
    End Property

End Class
