' Acts as a serializable parameter bag holding numbered string and integer slots, two dates, an
' account, user, item and quantity, plus a general-purpose DataTable and DataSet that let callers
' pass whole result sets. Properties read and write their own fields directly with no checks, so
' the meaning of each numbered slot is set only by the code that fills and reads it. The table and
' data set start as empty instances, so their getters return a usable object until a caller
' assigns Nothing. Because both are reference types, the getters hand back the stored object
' itself, and edits made through it change this instance's contents.
Imports System
<Serializable()> Public Class dtDSParameters
    ''' <summary>
    ''' Created at construction, so a new instance already holds an empty table with no columns.
    ''' </summary>
    Private m_dtGeneralPurpose As New Data.DataTable
    Private m_dsGeneralPurpose As New Data.DataSet
    ''' <summary>
    ''' Integer fields start at 0, strings at Nothing and dates at DateTime.MinValue; nothing here
    ''' separates unset from those defaults.
    ''' </summary>
    Private m_AccountID As Integer
    Private m_Date1 As DateTime
    Private m_Date2 As DateTime
    Private m_strEntity As String
    Private m_strEntity2 As String
    Private m_strEntity3 As String
    Private m_strEntity4 As String
    Private m_strEntity5 As String
    Private m_strEntity6 As String
    Private m_strEntity7 As String
    Private m_intEntity As Integer
    Private m_intEntity2 As Integer
    Private m_intEntity3 As Integer
    Private m_intEntity4 As Integer
    Private m_intEntity5 As Integer
    Private m_intEntity6 As Integer
    Private m_intEntity7 As Integer
    Private m_userID As Integer
    Private m_itemNumber As String
    Private m_Qty As Integer
    ''' <summary>
    ''' Public field with no property wrapper; it is still serialized with the rest of the object's
    ''' fields.
    ''' </summary>
    Public m_UserS As String
    Public Property Qty() As Integer
        Get
            Return m_Qty
        End Get
        Set(ByVal Value As Integer)
            m_Qty = Value
        End Set
    End Property

    Public Property userID() As Integer
        Get
            Return m_userID
        End Get
        Set(ByVal Value As Integer)
            m_userID = Value
        End Set
    End Property


    Public Property ItemNumber() As String
        Get
            Return m_itemNumber
        End Get
        Set(ByVal Value As String)
            m_itemNumber = Value
        End Set
    End Property


    ''' <summary>
    ''' intEntity through intEntity7 are seven independent slots; writing one never changes another.
    ''' </summary>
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


    Public Property intEntity3() As Integer
        Get
            Return m_intEntity3
        End Get
        Set(ByVal Value As Integer)
            m_intEntity3 = Value
        End Set
    End Property

    Public Property intEntity4() As Integer
        Get
            Return m_intEntity4
        End Get
        Set(ByVal Value As Integer)
            m_intEntity4 = Value
        End Set
    End Property

    Public Property intEntity5() As Integer
        Get
            Return m_intEntity5
        End Get
        Set(ByVal Value As Integer)
            m_intEntity5 = Value
        End Set
    End Property



    Public Property intEntity6() As Integer
        Get
            Return m_intEntity6
        End Get
        Set(ByVal Value As Integer)
            m_intEntity6 = Value
        End Set
    End Property

    Public Property intEntity7() As Integer
        Get
            Return m_intEntity7
        End Get
        Set(ByVal Value As Integer)
            m_intEntity7 = Value
        End Set
    End Property

    ''' <summary>
    ''' strEntity through strEntity7 are seven independent String slots that hold Nothing until set.
    ''' </summary>
    Public Property strEntity() As String
        Get
            Return m_strEntity
        End Get
        Set(ByVal Value As String)
            m_strEntity = Value
        End Set
    End Property

    Public Property strEntity2() As String
        Get
            Return m_strEntity2
        End Get
        Set(ByVal Value As String)
            m_strEntity2 = Value
        End Set
    End Property

    Public Property strEntity3() As String
        Get
            Return m_strEntity3
        End Get
        Set(ByVal Value As String)
            m_strEntity3 = Value
        End Set
    End Property


    Public Property strEntity4() As String
        Get
            Return m_strEntity4
        End Get
        Set(ByVal Value As String)
            m_strEntity4 = Value
        End Set
    End Property

    Public Property strEntity5() As String
        Get
            Return m_strEntity5
        End Get
        Set(ByVal Value As String)
            m_strEntity5 = Value
        End Set
    End Property

    Public Property strEntity6() As String
        Get
            Return m_strEntity6
        End Get
        Set(ByVal Value As String)
            m_strEntity6 = Value
        End Set
    End Property

    Public Property strEntity7() As String
        Get
            Return m_strEntity7
        End Get
        Set(ByVal Value As String)
            m_strEntity7 = Value
        End Set
    End Property
    Public Property AccountID() As Integer
        Get
            Return m_AccountID
        End Get
        Set(ByVal Value As Integer)
            m_AccountID = Value
        End Set
    End Property
    ''' <summary>
    ''' Date1 and Date2 are not ordered against each other; either may be the earlier one.
    ''' </summary>
    Public Property Date1() As DateTime
        Get
            Return m_Date1
        End Get
        Set(ByVal Value As DateTime)
            m_Date1 = Value
        End Set
    End Property
    Public Property Date2() As DateTime
        Get
            Return m_Date2
        End Get
        Set(ByVal Value As DateTime)
            m_Date2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a table replaces the stored reference rather than copying rows, so the caller and
    ''' this object then share one table.
    ''' </summary>
    Public Property GeneralPurpose() As Data.DataTable
        Get
            Return m_dtGeneralPurpose
        End Get
        Set(ByVal Value As Data.DataTable)
            m_dtGeneralPurpose = Value
        End Set
    End Property

    ''' <summary>
    ''' Same sharing rule as GeneralPurpose: the DataSet is held by reference, and assigning Nothing
    ''' makes the getter return Nothing.
    ''' </summary>
    Public Property GeneralPurposeDS() As Data.DataSet
        Get
            Return m_dsGeneralPurpose
        End Get
        Set(ByVal Value As Data.DataSet)
            m_dsGeneralPurpose = Value
        End Set
    End Property
End Class
