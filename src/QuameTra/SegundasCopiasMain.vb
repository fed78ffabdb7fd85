' Declares this optional product with constant values only: its ID, an empty branch, an uninstall
' key, not required and not download-only, plus a server folder derived from the product ID.
Imports Lorvivex.Actualizar.LibreriaBase

Namespace Global.Lorvivex.SegundasCopias

    ''' <summary>
    ''' Segundas Copias module, like the unbranched products (048).
    ''' </summary>
    Public Class SegundasCopiasMain
        Inherits LibreriaBaseMain

        Public Overrides ReadOnly Property ProductID As String
            Get
                Return "lorvivex.segundascopias"
            End Get
        End Property

        Public Overrides ReadOnly Property Branch As String
            Get
                ' The branch is constant and empty, with no dependence on any other product's
                ' version.
                Return String.Empty
            End Get
        End Property

        Public Overrides ReadOnly Property ProductFriendlyName As String
            Get
                Return "Segundas Copias"
            End Get
        End Property

        Public Overrides ReadOnly Property UninstallKey As String
            Get
                Return "LorvivexSegundasCopias_is1"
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
                ' The additional-files folder setting must be non-empty; otherwise an empty path
                ' comes back instead of the bare product ID.
                If String.IsNullOrEmpty(_confUtl.CarpetaArchivosAdicionales) Then Return String.Empty
                Return IO.Path.Combine(_confUtl.CarpetaArchivosAdicionales, ProductID)
            End Get
        End Property

    End Class

End Namespace
