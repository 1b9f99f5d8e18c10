' Bundles scheduling inputs into one serializable object: a date range, plant, operation, job,
' item, sequence, quantities, work station, work order, order line split and process identifiers.
' Each property only reads or writes its own private field, with no validation or conversion, so
' Nothing, zero, negative or out-of-order values are kept exactly as given. Serializable lets the
' object pass through .NET serialization, and every field is a primitive, String or DateTime,
' which keeps that possible.
Imports System
<Serializable()> Public Class calendarParameters
    ''' <summary>
    ''' DateTime fields start at DateTime.MinValue, so an unset date cannot be told apart from that
    ''' value; StartDate is never checked against EndDate.
    ''' </summary>
    Private m_StartDate As DateTime
    Private m_EndDate As DateTime
    Private m_PlantName As String
    Private m_PlantID As Integer
    Private m_stdtime As Integer
    Private m_Expected As DateTime
    Private m_OpID As Integer
    ''' <summary>
    ''' Item, job and work order numbers are strings, so leading zeros or letters survive; the
    ''' remaining identifiers are integers that start at 0.
    ''' </summary>
    Private m_JobNo As String
    Private m_ItemNumber As String
    Private m_SeqNo As Integer
    ''' <summary>
    ''' Qty and OriginalQty are independent fields; setting one never updates the other.
    ''' </summary>
    Private m_Qty As Integer
    Private m_WorkStationID As Integer
    Private m_WorkOrderID As String
    Private m_OriginalQty As Integer
    Private m_OrderLineSplitID As Integer
    Private m_ProcessID As Integer


    Public Property ProcessID() As Integer
        Get
            Return m_ProcessID
        End Get
        Set(ByVal Value As Integer)
            m_ProcessID = Value
        End Set
    End Property

    Public Property Qty() As Integer
        Get
            Return m_Qty
        End Get
        Set(ByVal Value As Integer)
            m_Qty = Value
        End Set
    End Property


    Public Property OriginalQty() As Integer
        Get
            Return m_OriginalQty
        End Get
        Set(ByVal Value As Integer)
            m_OriginalQty = Value
        End Set
    End Property


    Public Property SeqNo() As Integer
        Get
            Return m_SeqNo
        End Get
        Set(ByVal Value As Integer)
            m_SeqNo = Value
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


    Public Property WorkStationID() As Integer
        Get
            Return m_WorkStationID
        End Get
        Set(ByVal Value As Integer)
            m_WorkStationID = Value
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

    Public Property StartDate() As DateTime
        Get
            Return m_StartDate
        End Get
        Set(ByVal Value As DateTime)
            m_StartDate = Value
        End Set
    End Property


    Public Property EndDate() As DateTime
        Get
            Return m_EndDate
        End Get
        Set(ByVal Value As DateTime)
            ' Lower-case value binds to the Value parameter because Visual Basic names are
            ' case-insensitive.
            m_EndDate = value
        End Set
    End Property


    Public Property PlantName() As String
        Get
            Return m_PlantName
        End Get
        Set(ByVal Value As String)
            m_PlantName = Value
        End Set
    End Property

    Public Property PlantID() As Integer
        Get
            Return m_PlantID
        End Get
        Set(ByVal Value As Integer)
            m_PlantID = Value
        End Set
    End Property

    ''' <summary>
    ''' The lower-case name is kept as declared; callers that bind by name in a case-sensitive way,
    ''' such as default reflection lookups, must match it exactly.
    ''' </summary>
    Public Property stdtime() As Integer
        Get
            Return m_stdtime
        End Get
        Set(ByVal Value As Integer)
            m_stdtime = Value
        End Set
    End Property

    ''' <summary>
    ''' Expected is a DateTime separate from StartDate and EndDate; no property derives it from
    ''' stdtime or the other dates.
    ''' </summary>
    Public Property Expected() As DateTime
        Get
            Return m_Expected
        End Get
        Set(ByVal Value As DateTime)
            m_Expected = Value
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

    Public Property OrderLineSplitID() As Integer
        Get
            Return m_OrderLineSplitID
        End Get
        Set(ByVal Value As Integer)
            m_OrderLineSplitID = Value
        End Set
    End Property
End Class
