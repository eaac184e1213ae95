Namespace My

    ''' <summary>The settings of Settings.settings: the folder of the last certificate file chosen.</summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ReportsPath() As String
            Get
                Return CType(Me("ReportsPath"), String)
            End Get
            Set(ByVal value As String)
                Me("ReportsPath") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.Q52CertificateUtility.My.MySettings
            Get
                Return Global.Q52CertificateUtility.My.MySettings.Default
            End Get
        End Property
    End Module

End Namespace
