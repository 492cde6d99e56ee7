Option Strict On
Option Explicit On

Namespace My

    '''<summary>
    '''  The program's settings: ApplicationVersion is the build that last ran (user scope, kept in
    '''  user.config), SettingOnlyLocal whether extracts stay in the local folder, and the addresses
    '''  of the web services and of the remote SQL Server (this machine by default).
    '''</summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property ApplicationVersion() As String
            Get
                Return CType(Me("ApplicationVersion"), String)
            End Get
            Set(ByVal value As String)
                Me("ApplicationVersion") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property SettingOnlyLocal() As Boolean
            Get
                Return CType(Me("SettingOnlyLocal"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("SettingOnlyLocal") = value
            End Set
        End Property

        '''<summary>Web service told about an uploaded app extract (parse.ashx).</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:18768/parse.ashx")> _
        Public ReadOnly Property BackupSyncUrl() As String
            Get
                Return CType(Me("BackupSyncUrl"), String)
            End Get
        End Property

        '''<summary>Web service refreshed from the settings dialog (parse.ashx).</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:18768/parse.ashx")> _
        Public ReadOnly Property PrimoWebServiceUrl() As String
            Get
                Return CType(Me("PrimoWebServiceUrl"), String)
            End Get
        End Property

        '''<summary>Remote SQL Server that the contacts extract feeds in SQL Server mode.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("127.0.0.1\SQL2008NS")> _
        Public ReadOnly Property RemoteSqlServer() As String
            Get
                Return CType(Me("RemoteSqlServer"), String)
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.PrimoBackup.My.MySettings
            Get
                Return Global.PrimoBackup.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
