''' <summary>
''' Holds one image record as field-backed properties: an item number, two Integers and a String
''' with generic names, the image bytes and a size. The Serializable attribute lets field-based
''' serializers write all six private fields, so the size travels as a Long even though its property
''' is an Integer.
''' </summary>
<Global.System.Serializable()> _
Public Class oblelioImageData

    Private m_ItemNumber As String
    Private m_intEntity As Integer
    Private m_intEntity2 As Integer
    Private m_ItemImage As Byte()
    ''' <summary>
    ''' Stored as a Long while fileSize exposes an Integer. The setter widens the value, so 2048 is
    ''' kept as 2048L and read back as 2048.
    ''' </summary>
    Private m_fileSize As Long
    Private m_strEntity As String

    Public Property intEntity() As Integer
        Get
            Return m_intEntity
        End Get
        Set(ByVal Value As Integer)
            m_intEntity = Value
        End Set
    End Property

    Public Property intEntity2() As Integer
        Get
            Return m_intEntity2
        End Get
        Set(ByVal Value As Integer)
            m_intEntity2 = Value
        End Set
    End Property

    Public Property strEntity() As String
        Get
            Return m_strEntity
        End Get
        Set(ByVal Value As String)
            m_strEntity = Value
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
    ''' Get and Set pass the array reference itself, so the record and its caller share one Byte
    ''' array. Changing an element after Set changes the stored image, and an unset record returns
    ''' Nothing.
    ''' </summary>
    Public Property ItemImage() As Byte()
        Get
            Return m_ItemImage
        End Get
        Set(ByVal Value() As Byte)
            m_ItemImage = Value
        End Set
    End Property
    Public Property fileSize() As Integer
        Get
            ' CInt narrows the Long back to an Integer. Values written through the setter always
            ' fit, but under default overflow checking a larger Long reaching the field through
            ' deserialization would throw OverflowException.
            Return CInt(m_fileSize)
        End Get
        Set(ByVal Value As Integer)
            m_fileSize = Value
        End Set
    End Property

End Class
