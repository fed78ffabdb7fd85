' Declares the NIU module as an optional product whose branch depends on the EnlaceMain given at
' construction, with its server files in a subfolder named after the product ID under the shared
' additional-files folder.
Imports Lorvivex.Actualizar.LibreriaBase
Imports Lorvivex.Enlace.Actualizar

Namespace Global.Lorvivex.NIU.Actualizar

    ''' <summary>
    ''' NIU module for Enlace, like the Enlace add-ins (029): branch net4 from Enlace 2016.09.01 on.
    ''' </summary>
    Public Class NiuMain
        Inherits LibreriaBaseMain

        ''' <summary>
        ''' Read by Branch on every access; it must not be Nothing once Branch is queried.
        ''' </summary>
        Private ReadOnly _enlace As EnlaceMain

        Public Sub New(enlace As EnlaceMain)
            _enlace = enlace
        End Sub

        Public Overrides ReadOnly Property ProductID As String
            Get
                Return "lorvivex.niu"
            End Get
        End Property

        Public Overrides ReadOnly Property Branch As String
            Get
                ' A missing Enlace or blank installed version falls back to net4, the same result
                ' as a recent Enlace.
                If Not _enlace.EstaInstalado OrElse String.IsNullOrWhiteSpace(_enlace.GetVersionInstalada) Then Return "net4"
                ' For an installed Enlace the comparison decides: at or above the threshold gives
                ' net4, below it gives an empty branch.
                Return If(New ClsVersionString().MayorIgualQue(_enlace.GetVersionInstalada, "2016.09.01"), "net4", String.Empty)
            End Get
        End Property

        Public Overrides ReadOnly Property ProductFriendlyName As String
            Get
                Return "NIU"
            End Get
        End Property

        Public Overrides ReadOnly Property UninstallKey As String
            Get
                Return "LorvivexNIU_is1"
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
                If String.IsNullOrEmpty(_confUtl.CarpetaArchivosAdicionales) Then Return String.Empty
                Return IO.Path.Combine(_confUtl.CarpetaArchivosAdicionales, ProductID)
            End Get
        End Property

    End Class

End Namespace
