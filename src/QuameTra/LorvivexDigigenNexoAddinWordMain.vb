' Declares the Word add-in product for the updater with fixed identity values, a fixed branch of 4
' and a server folder under the shared additional-files folder, and adds a process check in front
' of the base class install gate.
Imports Lorvivex.Actualizar.LibreriaBase

Namespace Global.Lorvivex.Digigen.Nexo.Addin.Word

    ''' <summary>
    ''' DigiGen Nexo Word add-in, the twin of the Outlook add-in (028): blocked while Word runs.
    ''' </summary>
    Public Class LorvivexDigigenNexoAddinWordMain
        Inherits LibreriaBaseMain

        Public Overrides ReadOnly Property ProductID As String
            Get
                Return "lorvivex.digigen.nexo.addin.word"
            End Get
        End Property

        Public Overrides ReadOnly Property Branch As String
            Get
                Return "4"
            End Get
        End Property

        Public Overrides ReadOnly Property ProductFriendlyName As String
            Get
                Return "DigiGen Nexo - Complemento Word"
            End Get
        End Property

        Public Overrides ReadOnly Property UninstallKey As String
            Get
                Return "DigiGenWordAddin_is1"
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
                ' Without a configured additional-files folder there is no server path, so an
                ' empty string is returned.
                If String.IsNullOrEmpty(_confUtl.CarpetaArchivosAdicionales) Then Return String.Empty
                Return IO.Path.Combine(_confUtl.CarpetaArchivosAdicionales, ProductID)
            End Get
        End Property

        Public Overrides Function CanInstallNow(ByRef mensaje As String) As Boolean
            ' GetProcessesByName takes the name without .exe; a single running instance is enough
            ' to refuse.
            If Process.GetProcessesByName("WINWORD").Length > 0 Then
                mensaje = "Para instalar o actualizar es necesario que el proceso 'WINWORD.exe' no esté en ejecución"
                Return False
            End If
            ' Only when WINWORD is absent does the base class apply its own checks and set its own
            ' message.
            Return MyBase.CanInstallNow(mensaje)
        End Function
    End Class

End Namespace
