Namespace My
    ''' <summary>
    ''' User settings of the tray window: which result lists are shown and which results raise a notification.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property Procesados() As Boolean
            Get
                Return CType(Me("Procesados"), Boolean)
            End Get
            Set(value As Boolean)
                Me("Procesados") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property NoProcesados() As Boolean
            Get
                Return CType(Me("NoProcesados"), Boolean)
            End Get
            Set(value As Boolean)
                Me("NoProcesados") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property NotificacionesProcesados() As Boolean
            Get
                Return CType(Me("NotificacionesProcesados"), Boolean)
            End Get
            Set(value As Boolean)
                Me("NotificacionesProcesados") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property NotificacionesNoProcesados() As Boolean
            Get
                Return CType(Me("NotificacionesNoProcesados"), Boolean)
            End Get
            Set(value As Boolean)
                Me("NotificacionesNoProcesados") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property Subidos() As Boolean
            Get
                Return CType(Me("Subidos"), Boolean)
            End Get
            Set(value As Boolean)
                Me("Subidos") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property NoSubidos() As Boolean
            Get
                Return CType(Me("NoSubidos"), Boolean)
            End Get
            Set(value As Boolean)
                Me("NoSubidos") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property NotificacionesSubidos() As Boolean
            Get
                Return CType(Me("NotificacionesSubidos"), Boolean)
            End Get
            Set(value As Boolean)
                Me("NotificacionesSubidos") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property NotificacionesNoSubidos() As Boolean
            Get
                Return CType(Me("NotificacionesNoSubidos"), Boolean)
            End Get
            Set(value As Boolean)
                Me("NotificacionesNoSubidos") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.Lorvivex.DigiFactIn.HotFolder.Certificar.My.MySettings
            Get
                Return Global.Lorvivex.DigiFactIn.HotFolder.Certificar.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
