Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' Connection string of the selected company database; Window1 sets it at start.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property currentDBStr() As String
            Get
                Return CType(Me("currentDBStr"), String)
            End Get
            Set(ByVal value As String)
                Me("currentDBStr") = value
            End Set
        End Property

        ''' <summary>
        ''' The selected entry of dbNames.txt; Window1 sets it at start.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property currentDB() As String
            Get
                Return CType(Me("currentDB"), String)
            End Get
            Set(ByVal value As String)
                Me("currentDB") = value
            End Set
        End Property

        ''' <summary>
        ''' SQLEXPRESS attaches AppDir\name.mdf as a user instance; SQLSERVER2005 opens the database
        ''' of that name on localhost.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("SQLEXPRESS")> _
        Public ReadOnly Property dbType() As String
            Get
                Return CType(Me("dbType"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("1")> _
        Public ReadOnly Property customerStartFrom() As String
            Get
                Return CType(Me("customerStartFrom"), String)
            End Get
        End Property

        ''' <summary>
        ''' The update script in the application folder that frmUpdateDB runs.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("pms_update.sql")> _
        Public ReadOnly Property updateDB() As String
            Get
                Return CType(Me("updateDB"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.pms_server_db.My.MySettings
            Get
                Return Global.pms_server_db.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
