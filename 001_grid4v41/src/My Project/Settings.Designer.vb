' The project's user settings (My Project/Settings.settings): IsFullVersion, False until the
' licence dialog accepts the key.
Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property IsFullVersion() As Boolean
            Get
                Return CType(Me("IsFullVersion"), Boolean)
            End Get
            Set(value As Boolean)
                Me("IsFullVersion") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.grid4v41.My.MySettings
            Get
                Return Global.grid4v41.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
