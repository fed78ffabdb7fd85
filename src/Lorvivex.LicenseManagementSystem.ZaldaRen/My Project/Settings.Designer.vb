Namespace My

    ''' <summary>
    ''' The agent's settings (Settings.settings); a host program may set them in its own config file.
    ''' </summary>
    <Global.System.Configuration.SettingsProviderAttribute(GetType(Global.System.Configuration.LocalFileSettingsProvider))>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>Address of the licence web service.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:47811/MasterLicensesWebservice.svc")>
        Public ReadOnly Property MasterLicensesWebservice() As String
            Get
                Return CType(Me("MasterLicensesWebservice"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.Lorvivex.LicenseManagementSystem.ZaldaRen.My.MySettings
            Get
                Return Global.Lorvivex.LicenseManagementSystem.ZaldaRen.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
