' Carries an item's image bytes, file size and two generic values as one serializable object; the
' properties pass values straight through.
Imports System
<Serializable()> Public Class itemImageData
    Private m_ItemNumber As String
    Private m_intEntity As Integer
    Private m_ItemImage() As Byte
    Private m_fileSize As Long

    Public strEntity As String


    Public Property intEntity() As Integer
        Get
            Return m_intEntity
        End Get
        Set(ByVal Value As Integer)
            m_intEntity = Value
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
    ''' Get and set share the array reference, so changes to the bytes through either side show up
    ''' in both.
    ''' </summary>
    Public Property ItemImage() As Byte()
        Get
            Return m_ItemImage
        End Get
        Set(ByVal Value As Byte())
            m_ItemImage = Value
        End Set
    End Property
    ''' <summary>
    ''' This is an Integer property over a Long field: sets widen the value, and gets narrow it back
    ''' to Integer.
    ''' </summary>
    Public Property fileSize() As Integer
        Get
            Return m_fileSize
        End Get
        Set(ByVal Value As Integer)
            m_fileSize = Value
        End Set
    End Property
End Class
