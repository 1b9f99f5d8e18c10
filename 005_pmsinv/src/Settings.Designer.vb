Option Strict On
Option Explicit On

<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Friend NotInheritable Class Settings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As Settings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New Settings), Settings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region

    Public Shared ReadOnly Property [Default]() As Settings
        Get

#If _MyType = "WindowsForms" Then
                   If Not addedHandler Then
                        SyncLock addedHandlerLockObject
                            If Not addedHandler Then
                                AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                                addedHandler = True
                            End If
                        End SyncLock
                    End If
#End If
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:40009/SrvMgr")> _
    Public ReadOnly Property ServerURI() As String
        Get
            Return CType(Me("ServerURI"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://www.vendor.example/manuals/pmsPro/Manual.htm")> _
    Public ReadOnly Property manualURL() As String
        Get
            Return CType(Me("manualURL"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://www.vendor.example")> _
    Public ReadOnly Property homeURL() As String
        Get
            Return CType(Me("homeURL"), String)
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property AccountName() As String
        Get
            Return CType(Me("AccountName"), String)
        End Get
        Set(ByVal value As String)
            Me("AccountName") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property CurrencySymbol() As String
        Get
            Return CType(Me("CurrencySymbol"), String)
        End Get
        Set(ByVal value As String)
            Me("CurrencySymbol") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property RegNo() As String
        Get
            Return CType(Me("RegNo"), String)
        End Get
        Set(ByVal value As String)
            Me("RegNo") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property VatNo() As String
        Get
            Return CType(Me("VatNo"), String)
        End Get
        Set(ByVal value As String)
            Me("VatNo") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property ValMethod() As String
        Get
            Return CType(Me("ValMethod"), String)
        End Get
        Set(ByVal value As String)
            Me("ValMethod") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property SalesInvoiceText() As String
        Get
            Return CType(Me("SalesInvoiceText"), String)
        End Get
        Set(ByVal value As String)
            Me("SalesInvoiceText") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property SalesInvoiceText2() As String
        Get
            Return CType(Me("SalesInvoiceText2"), String)
        End Get
        Set(ByVal value As String)
            Me("SalesInvoiceText2") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property PurchaseOrderText() As String
        Get
            Return CType(Me("PurchaseOrderText"), String)
        End Get
        Set(ByVal value As String)
            Me("PurchaseOrderText") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property PurchaseOrderText2() As String
        Get
            Return CType(Me("PurchaseOrderText2"), String)
        End Get
        Set(ByVal value As String)
            Me("PurchaseOrderText2") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property QuotationText1() As String
        Get
            Return CType(Me("QuotationText1"), String)
        End Get
        Set(ByVal value As String)
            Me("QuotationText1") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property CatalogImagePath() As String
        Get
            Return CType(Me("CatalogImagePath"), String)
        End Get
        Set(ByVal value As String)
            Me("CatalogImagePath") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("127.0.0.1")> _
    Public Property MailServer() As String
        Get
            Return CType(Me("MailServer"), String)
        End Get
        Set(ByVal value As String)
            Me("MailServer") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property FirstNameLastName() As String
        Get
            Return CType(Me("FirstNameLastName"), String)
        End Get
        Set(ByVal value As String)
            Me("FirstNameLastName") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property Login() As String
        Get
            Return CType(Me("Login"), String)
        End Get
        Set(ByVal value As String)
            Me("Login") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property text99() As String
        Get
            Return CType(Me("text99"), String)
        End Get
        Set(ByVal value As String)
            Me("text99") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property AccYrStart() As String
        Get
            Return CType(Me("AccYrStart"), String)
        End Get
        Set(ByVal value As String)
            Me("AccYrStart") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("http")> _
    Public Property ConnectProtocol() As String
        Get
            Return CType(Me("ConnectProtocol"), String)
        End Get
        Set(ByVal value As String)
            Me("ConnectProtocol") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("40009")> _
    Public Property ConnectPort() As Integer
        Get
            Return CType(Me("ConnectPort"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("ConnectPort") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("127.0.0.1")> _
    Public Property ConnectServer() As String
        Get
            Return CType(Me("ConnectServer"), String)
        End Get
        Set(ByVal value As String)
            Me("ConnectServer") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property DecimalsRound() As Integer
        Get
            Return CType(Me("DecimalsRound"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("DecimalsRound") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Administrator")> _
    Public Property DefaultUserName() As String
        Get
            Return CType(Me("DefaultUserName"), String)
        End Get
        Set(ByVal value As String)
            Me("DefaultUserName") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Administrator")> _
    Public Property DefaultPassword() As String
        Get
            Return CType(Me("DefaultPassword"), String)
        End Get
        Set(ByVal value As String)
            Me("DefaultPassword") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property UserName() As String
        Get
            Return CType(Me("UserName"), String)
        End Get
        Set(ByVal value As String)
            Me("UserName") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property ShippingSuffix() As String
        Get
            Return CType(Me("ShippingSuffix"), String)
        End Get
        Set(ByVal value As String)
            Me("ShippingSuffix") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("100")> _
    Public Property SalesOrderStart() As String
        Get
            Return CType(Me("SalesOrderStart"), String)
        End Get
        Set(ByVal value As String)
            Me("SalesOrderStart") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("100")> _
    Public Property ShippingStart() As String
        Get
            Return CType(Me("ShippingStart"), String)
        End Get
        Set(ByVal value As String)
            Me("ShippingStart") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("8-")> _
    Public Property SalesOrderPrefix() As String
        Get
            Return CType(Me("SalesOrderPrefix"), String)
        End Get
        Set(ByVal value As String)
            Me("SalesOrderPrefix") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("S8-")> _
    Public Property ShippingPrefix() As String
        Get
            Return CType(Me("ShippingPrefix"), String)
        End Get
        Set(ByVal value As String)
            Me("ShippingPrefix") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("1000")> _
    Public Property customerStart() As String
        Get
            Return CType(Me("customerStart"), String)
        End Get
        Set(ByVal value As String)
            Me("customerStart") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("100")> _
    Public Property supplierStart() As String
        Get
            Return CType(Me("supplierStart"), String)
        End Get
        Set(ByVal value As String)
            Me("supplierStart") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property AccountID() As Integer
        Get
            Return CType(Me("AccountID"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("AccountID") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property CurrencyID() As Integer
        Get
            Return CType(Me("CurrencyID"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("CurrencyID") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property UserType() As Integer
        Get
            Return CType(Me("UserType"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("UserType") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property UserLastLogin() As String
        Get
            Return CType(Me("UserLastLogin"), String)
        End Get
        Set(ByVal value As String)
            Me("UserLastLogin") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property CurrentDB() As String
        Get
            Return CType(Me("CurrentDB"), String)
        End Get
        Set(ByVal value As String)
            Me("CurrentDB") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property UserID() As Integer
        Get
            Return CType(Me("UserID"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("UserID") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("7")> _
    Public Property ShippingWindow() As Integer
        Get
            Return CType(Me("ShippingWindow"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("ShippingWindow") = value
        End Set
    End Property
End Class

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.pms_inv.Settings
            Get
                Return Global.pms_inv.Settings.Default
            End Get
        End Property
    End Module
End Namespace
