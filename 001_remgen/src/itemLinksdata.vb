' Groups an item number with a similar item, a linked item, a DataSet of related rows, a text
' marker and a generic number into one serializable object.
Imports System
<Serializable()> Public Class itemLinksdata
    Private m_ItemNumber As String
    Private m_SimilarItem As String
    Private m_LinkedItem As String
    Private m_SimilarLinked As DataSet
    Private m_SL As String
    Private m_intEntity As Integer

    ''' <summary>
    ''' The property is Long but the field is Integer, so the setter narrows and only values within
    ''' Integer range can be kept.
    ''' </summary>
    Public Property intEntity() As Long
        Get
            Return m_intEntity
        End Get
        Set(ByVal Value As Long)
            m_intEntity = Value
        End Set
    End Property


    Public Property SL() As String
        Get
            Return m_SL
        End Get
        Set(ByVal Value As String)
            m_SL = Value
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

    Public Property SimilarItem() As String
        Get
            Return m_SimilarItem
        End Get
        Set(ByVal Value As String)
            m_SimilarItem = Value
        End Set
    End Property

    Public Property LinkedItem() As String
        Get
            Return m_LinkedItem
        End Get
        Set(ByVal Value As String)
            m_LinkedItem = Value
        End Set
    End Property

    ''' <summary>
    ''' No DataSet is created up front; the getter returns Nothing until a caller assigns one, and
    ''' it then shares that reference.
    ''' </summary>
    Public Property SimilarLinked() As DataSet
        Get
            Return m_SimilarLinked
        End Get
        Set(ByVal Value As DataSet)
            m_SimilarLinked = Value
        End Set
    End Property
End Class
