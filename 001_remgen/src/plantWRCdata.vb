' Carries process, routing and general values in one serializable object, mixing private fields
' behind properties with public fields that callers set directly. Properties are plain
' pass-throughs. TableName, the two dates, work station, user, job, work order, the numbered slots
' and decValue are bare fields with no wrapper.
Imports System
<Serializable()> Public Class plantWRCdata
    Private m_ProcessID As Integer
    Private m_ProcessName As String
    Private m_ItemNumber As String
    Private m_CycleTime As Integer
    Private m_ToolName As String
    Private m_ProgramName As String
    Private m_OpID As Integer
    Private m_Seq As Integer

    ''' <summary>
    ''' Public fields are serialized with the private ones; turning one into a property later
    ''' changes the type's public shape for callers.
    ''' </summary>
    Public TableName As String
    ''' <summary>
    ''' Date1 and Date2 start at DateTime.MinValue and are never ordered against each other.
    ''' </summary>
    Public Date1 As Date
    Public Date2 As Date
    ''' <summary>
    ''' Only strEntity and intEntity have properties; strEntity2, strEntity3 and intEntity2 to
    ''' intEntity4 are bare fields.
    ''' </summary>
    Private m_intEntity As Integer
    Private m_strEntity As String
    Public strEntity2 As String
    Public strEntity3 As String
    Public WorkStationID As Integer
    Public UserID As Integer
    Public JobNo As String
    Public intEntity2 As Integer
    Public intEntity3 As Integer
    Public intEntity4 As Integer
    Public WorkOrderID As String
    ''' <summary>
    ''' decValue is Decimal, so amounts keep exact decimal digits.
    ''' </summary>
    Public decValue As Decimal

    Public Property strEntity() As String
        Get
            Return m_strEntity
        End Get
        Set(ByVal Value As String)
            m_strEntity = Value
        End Set

    End Property
    Public Property intEntity() As Integer
        Get
            Return m_intEntity
        End Get
        Set(ByVal Value As Integer)
            m_intEntity = Value
        End Set
    End Property
    ''' <summary>
    ''' Seq, OpID and CycleTime are plain integers that start at 0; nothing here checks their order
    ''' or sign.
    ''' </summary>
    Public Property Seq() As Integer
        Get
            Return m_Seq
        End Get
        Set(ByVal Value As Integer)
            m_Seq = Value
        End Set
    End Property

    Public Property OpID() As Integer
        Get
            Return m_OpID
        End Get
        Set(ByVal Value As Integer)
            m_OpID = Value
        End Set
    End Property
    Public Property CycleTime() As Integer
        Get
            Return m_CycleTime
        End Get
        Set(ByVal Value As Integer)
            m_CycleTime = Value
        End Set
    End Property
    Public Property ToolName() As String
        Get
            Return m_ToolName
        End Get
        Set(ByVal Value As String)
            m_ToolName = Value
        End Set
    End Property
    Public Property ProgramName() As String
        Get
            Return m_ProgramName
        End Get
        Set(ByVal Value As String)
            m_ProgramName = Value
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
    Public Property ProcessName() As String
        Get
            Return m_ProcessName
        End Get
        Set(ByVal Value As String)
            m_ProcessName = Value
        End Set
    End Property
    Public Property ProcessID() As Integer
        Get
            Return m_ProcessID
        End Get
        Set(ByVal Value As Integer)
            m_ProcessID = Value
        End Set
    End Property
End Class
