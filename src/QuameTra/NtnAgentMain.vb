' Declares the licence agent product with constant values: a fixed ID, an empty branch, an
' uninstall key and a server folder under the shared additional-files folder.
Imports Lorvivex.Actualizar.LibreriaBase

Namespace NtnAgent

    ''' <summary>
    ''' Licence agent module, like the other required products: always installed by the updater.
    ''' </summary>
    Public Class QuameTraAgentMain
        Inherits LibreriaBaseMain

        Public Overrides ReadOnly Property ProductID As String
            Get
                Return "lorvivex.agente"
            End Get
        End Property

        Public Overrides ReadOnly Property Branch As String
            Get
                ' Unbranched: the same empty value for every install.
                Return String.Empty
            End Get
        End Property

        Public Overrides ReadOnly Property ProductFriendlyName As String
            Get
                Return "Agente de licencias"
            End Get
        End Property

        Public Overrides ReadOnly Property UninstallKey As String
            Get
                Return "LorvivexAgente_is1"
            End Get
        End Property

        ''' <summary>
        ''' The only product in these files flagged as required; the others all return False.
        ''' </summary>
        Public Overrides ReadOnly Property Requerido As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property SoloDescargar As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property PathDirectorioServidor(updInfo As UpdateInfo) As String
            Get
                ' An empty or missing additional-files setting gives an empty path; otherwise the
                ' product ID becomes a subfolder of it.
                If String.IsNullOrEmpty(_confUtl.CarpetaArchivosAdicionales) Then Return String.Empty
                Return IO.Path.Combine(_confUtl.CarpetaArchivosAdicionales, ProductID)
            End Get
        End Property

    End Class

End Namespace
