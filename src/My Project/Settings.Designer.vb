'------------------------------------------------------------------------------
' Strongly typed access to My Project\Settings.settings. The program's own .config file
' (applicationSettings, section soldaro.services.My.MySettings) overrides the defaults.
'------------------------------------------------------------------------------
Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>The address CheckInternet pings.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("8.8.8.8")>
        Public ReadOnly Property CheckInternetAddress() As String
            Get
                Return CType(Me("CheckInternetAddress"), String)
            End Get
        End Property

        ''' <summary>The server of the tasks database (frmTaskAddReply).</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("192.168.0.2")>
        Public ReadOnly Property TasksServer() As String
            Get
                Return CType(Me("TasksServer"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public ReadOnly Property TasksUserName() As String
            Get
                Return CType(Me("TasksUserName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public ReadOnly Property TasksPassword() As String
            Get
                Return CType(Me("TasksPassword"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.soldaro.services.My.MySettings
            Get
                Return Global.soldaro.services.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
