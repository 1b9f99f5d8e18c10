' Holds one serializable record of values that callers pass together. It covers two account
' identifiers, entity and address types, item, currency, notes, a journal number, value and debit
' or credit marker, VAT, discount, shipping, a date range, a further date and numbered generic
' slots. Every property is a plain get and set over its own field, and intEntity3 and BOOL are
' public fields with no property at all. No property checks or derives anything, so amounts, dates
' and markers are stored exactly as supplied, and any consistency between them is left to the
' callers.
Imports System
<Serializable()> Public Class glExtTransactionsdata
    Private m_AccountID As Integer
    Private m_AccountID2 As Integer
    Private m_Entitytype As Integer
    Private m_AddressType As Integer
    Private m_ItemNumber As String
    Private m_CurrencyID As Integer
    Private m_Notes As String
    ''' <summary>
    ''' Amounts use Decimal, so values such as 0.1 plus 0.2 add to exactly 0.3 without binary
    ''' rounding.
    ''' </summary>
    Private m_JournalValue As Decimal
    ''' <summary>
    ''' DebitCredit is free text; nothing limits it to particular letters or ties its content to the
    ''' sign of JournalValue.
    ''' </summary>
    Private m_DebitCredit As String
    Private m_JournalNo As String
    Private m_strEntity As String
    ''' <summary>
    ''' Generic integer slots exist as properties numbered 1, 2, 4, 5 and 6; slot 3 is the public
    ''' field intEntity3 further down.
    ''' </summary>
    Private m_intEntity As Integer
    Private m_intEntity2 As Integer
    Private m_intEntity4 As Integer
    Private m_intEntity5 As Integer
    Private m_intEntity6 As Integer
    Private m_decVAT As Decimal
    Private m_decDiscount As Decimal
    ''' <summary>
    ''' Date and DateTime are the same type in Visual Basic, so fromDate, tillDate and Date1 all
    ''' start at DateTime.MinValue.
    ''' </summary>
    Private m_fromDate As Date
    Private m_tillDate As Date
    Private m_strEntity2 As String
    Private m_strEntity3 As String
    Private m_strEntity4 As String
    Private m_strEntity5 As String
    Private m_strEntity6 As String
    Private m_strEntity7 As String
    Private m_strEntity8 As String
    Private m_Shipping As Decimal
    Private m_Date1 As DateTime
    ''' <summary>
    ''' Public fields are serialized along with the private ones, so intEntity3 and BOOL travel with
    ''' the object just like the property-backed values.
    ''' </summary>
    Public intEntity3 As Integer
    ''' <summary>
    ''' BOOL starts as False and is read and written directly by callers.
    ''' </summary>
    Public BOOL As Boolean
    Private m_userID As Integer
    Public Property Date1() As DateTime
        Get
            Return m_Date1
        End Get
        Set(ByVal Value As DateTime)
            m_Date1 = Value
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
    Public Property Shipping() As Decimal
        Get
            Return m_Shipping
        End Get
        Set(ByVal Value As Decimal)
            m_Shipping = Value
        End Set
    End Property
    ''' <summary>
    ''' fromDate is not compared with tillDate; a range whose end comes before its start is stored
    ''' unchanged.
    ''' </summary>
    Public Property fromDate() As Date
        Get
            Return m_fromDate
        End Get
        Set(ByVal Value As Date)
            m_fromDate = Value
        End Set
    End Property
    Public Property tillDate() As Date
        Get
            Return m_tillDate
        End Get
        Set(ByVal Value As Date)
            m_tillDate = Value
        End Set
    End Property
    ''' <summary>
    ''' decDiscount and decVAT hold whatever the caller supplies; this class never applies either
    ''' one to JournalValue or Shipping.
    ''' </summary>
    Public Property decDiscount() As Decimal
        Get
            Return m_decDiscount
        End Get
        Set(ByVal Value As Decimal)
            m_decDiscount = Value
        End Set
    End Property

    Public Property decVAT() As Decimal
        Get
            Return m_decVAT
        End Get
        Set(ByVal Value As Decimal)
            m_decVAT = Value
        End Set
    End Property
    ''' <summary>
    ''' strEntity through strEntity8 are eight independent String slots that stay Nothing until set.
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

    Public Property strEntity8() As String
        Get
            Return m_strEntity8
        End Get
        Set(ByVal Value As String)
            m_strEntity8 = Value
        End Set
    End Property

    Public Property JournalNo() As String
        Get
            Return m_JournalNo
        End Get
        Set(ByVal Value As String)
            m_JournalNo = Value
        End Set
    End Property


    Public Property DebitCredit() As String
        Get
            Return m_DebitCredit
        End Get
        Set(ByVal Value As String)
            m_DebitCredit = Value
        End Set
    End Property


    Public Property JournalValue() As Decimal
        Get
            Return m_JournalValue
        End Get
        Set(ByVal Value As Decimal)
            m_JournalValue = Value
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return m_Notes
        End Get
        Set(ByVal Value As String)
            m_Notes = Value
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
    ''' AccountID2 is a separate field from AccountID; setting one leaves the other as it was.
    ''' </summary>
    Public Property AccountID2() As Integer
        Get
            Return m_AccountID2
        End Get
        Set(ByVal Value As Integer)
            m_AccountID2 = Value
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
    ''' EntityType reads m_Entitytype; the case difference does not matter since Visual Basic names
    ''' are case-insensitive.
    ''' </summary>
    Public Property EntityType() As Integer
        Get
            Return m_Entitytype
        End Get
        Set(ByVal Value As Integer)
            m_Entitytype = Value
        End Set
    End Property

    ''' <summary>
    ''' CurrencyID is only stored; nothing here converts JournalValue between currencies.
    ''' </summary>
    Public Property CurrencyID() As Integer
        Get
            Return m_CurrencyID
        End Get
        Set(ByVal Value As Integer)
            m_CurrencyID = Value
        End Set
    End Property

    ''' <summary>
    ''' AddressType, like EntityType, is a plain integer with no set of allowed values enforced
    ''' here.
    ''' </summary>
    Public Property AddressType() As Integer
        Get
            Return m_AddressType
        End Get
        Set(ByVal Value As Integer)
            m_AddressType = Value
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

    Public Property intEntity2() As Integer
        Get
            Return m_intEntity2
        End Get
        Set(ByVal Value As Integer)
            m_intEntity2 = Value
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
End Class
