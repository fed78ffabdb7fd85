' Declares an optional add-in for the updater: fixed identity values, a branch derived from the
' EnlaceMain passed to the constructor, a server folder under the shared additional-files folder,
' and a silent uninstall driven by the registry. Branch is recomputed on every read, so it follows
' Enlace being installed or upgraded while the updater runs.
Imports Lorvivex.Actualizar.LibreriaBase
Imports Lorvivex.Enlace.Actualizar

Namespace Global.Lorvivex.Enlace.gestion.Goocal

    ''' <summary>
    ''' Goocal add-in of Enlace, like the Enlace add-ins (029); the updater only removes it.
    ''' </summary>
    Public Class EnlaceGestionGoocalMain
        Inherits LibreriaBaseMain

        ''' <summary>
        ''' Never reassigned after the constructor; a Nothing value makes any Branch read throw.
        ''' </summary>
        Private ReadOnly _enlace As EnlaceMain

        Public Sub New(enlace As EnlaceMain)
            _enlace = enlace
        End Sub

        Public Overrides ReadOnly Property ProductID As String
            Get
                Return "lorvivex.enlace.gestion.goocal"
            End Get
        End Property

        Public Overrides ReadOnly Property Branch As String
            Get
                ' No Enlace install, or a blank version, defaults to the net4 branch without any
                ' comparison.
                If Not _enlace.EstaInstalado OrElse String.IsNullOrWhiteSpace(_enlace.GetVersionInstalada) Then Return "net4"
                ' For an installed Enlace, only a version at or above the threshold, as judged by
                ' MayorIgualQue, keeps net4; an older one gives the empty, unbranched name.
                Return If(New ClsVersionString().MayorIgualQue(_enlace.GetVersionInstalada, "2016.09.01"), "net4", String.Empty)
            End Get
        End Property

        Public Overrides ReadOnly Property ProductFriendlyName As String
            Get
                Return "Goocal"
            End Get
        End Property

        Public Overrides ReadOnly Property UninstallKey As String
            Get
                Return "LorvivexGestionGoocal_is1"
            End Get
        End Property

        Public Overrides ReadOnly Property Requerido As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property SoloDescargar As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property PathDirectorioServidor(updInfo As UpdateInfo) As String
            Get
                ' An unset folder yields an empty path rather than a path made of the product ID
                ' alone.
                If String.IsNullOrEmpty(_confUtl.CarpetaArchivosAdicionales) Then Return String.Empty
                Return IO.Path.Combine(_confUtl.CarpetaArchivosAdicionales, ProductID)
            End Get
        End Property

        ''' <summary>
        ''' Silent uninstall through the Uninstall entry, as 029 does; no entry counts as done.
        ''' </summary>
        Public Function Desinstalar() As Boolean
            ' The native Uninstall key is tried first, then the Wow6432Node copy where 32-bit
            ' installers register on 64-bit Windows.
            Dim clave = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & UninstallKey)
            If clave Is Nothing Then clave = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\" & UninstallKey)
            If clave Is Nothing Then Return True
            Dim desinstalador As String = CStr(clave.GetValue("UninstallString", ""))
            clave.Close()
            ' Runs the uninstaller hidden and waits with no timeout; its exit code is not read, so
            ' True comes back whatever the outcome.
            Shell(desinstalador & " /VERYSILENT", AppWinStyle.Hide, True, -1)
            Return True
        End Function
    End Class

End Namespace
