' Groups process, process type, item, cycle time, tool, program, operation, sequence, image, user
' and cost values into one serializable object. Properties store values as given, and decCost2 is
' a bare public field beside them.
Imports System
<Serializable()> Public Class processRoutedata
    Private m_ProcessID As Integer
    Private m_ProcessName As String
    Private m_ItemNumber As String
    Private m_CycleTime As Integer
    Private m_ToolName As String
    Private m_ProgramName As String
    Private m_OpID As Integer
    Private m_Seq As Integer
    Private m_ImageID As String
    ''' <summary>
    ''' The image array is returned and stored by reference, so the caller and this object share the
    ''' same bytes.
    ''' </summary>
    Private m_ItemImage() As Byte
    ''' <summary>
    ''' Kept as Long while the fileSize property is Integer; sets widen the value and gets narrow it
    ''' back.
    ''' </summary>
    Private m_fileSize As Long
    Private m_UserID As Integer
    Private m_intEntity As Integer
    Private m_Cost As Decimal
    Private m_ProcessTypeID As Integer
    ''' <summary>
    ''' decCost2 is independent of decCost; the decCost property reads and writes m_Cost only.
    ''' </summary>
    Public decCost2 As Decimal
    Public Property ProcessTypeID() As Integer
        Get
            Return m_ProcessTypeID
        End Get
        Set(ByVal Value As Integer)
            m_ProcessTypeID = Value
        End Set
    End Property
    ''' <summary>
    ''' Decimal keeps cost digits exact, so 0.1 plus 0.2 gives exactly 0.3.
    ''' </summary>
    Public Property decCost() As Decimal
        Get
            Return m_Cost
        End Get
        Set(ByVal Value As Decimal)
            m_Cost = Value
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
    ''' UserID starts at 0 until a caller sets it.
    ''' </summary>
    Public Property UserID() As Integer
        Get
            Return m_UserID
        End Get
        Set(ByVal Value As Integer)
            m_UserID = Value
        End Set
    End Property
    ''' <summary>
    ''' ImageID is a String, separate from the ItemImage bytes; nothing here ties the two together.
    ''' </summary>
    Public Property ImageID() As String
        Get
            Return m_ImageID
        End Get
        Set(ByVal Value As String)
            m_ImageID = Value
        End Set
    End Property

    Public Property ItemImage() As Byte()
        Get
            Return m_ItemImage
        End Get
        Set(ByVal Value As Byte())
            m_ItemImage = Value
        End Set
    End Property
    Public Property fileSize() As Integer
        Get
            Return m_fileSize
        End Get
        Set(ByVal Value As Integer)
            m_fileSize = Value
        End Set
    End Property


    ''' <summary>
    ''' Seq, OpID, CycleTime and ProcessTypeID start at 0 and are not checked for sign or order.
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
    ''' <summary>
    ''' ToolName and ProgramName stay Nothing until set; no empty-string default is supplied.
    ''' </summary>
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
