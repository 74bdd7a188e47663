Namespace My

    Partial Friend NotInheritable Class MySettings

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("http://www.updates.example/")>
        Public ReadOnly Property updateServer() As String
            Get
                Return CType(Me("updateServer"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("ftp://ftp.updates.example/public_html/arquivos/")>
        Public ReadOnly Property updateFileName() As String
            Get
                Return CType(Me("updateFileName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("FTP_USERNAME_PLACEHOLDER")>
        Public ReadOnly Property updateUserName() As String
            Get
                Return CType(Me("updateUserName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("FTP_PASSWORD_PLACEHOLDER")>
        Public ReadOnly Property updatePassword() As String
            Get
                Return CType(Me("updatePassword"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.CheckUpdate.My.MySettings
            Get
                Return Global.CheckUpdate.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
