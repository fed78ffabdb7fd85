Imports Lorvivex.Actualizar.libreriaBase
Imports Lorvivex.Enlace.Actualizar


<Microsoft.VisualBasic.ComClass(PelleVanMain.ClassId,
                                   PelleVanMain.InterfaceId,
                                   PelleVanMain.EventsId)>
Public Class PelleVanMain
    Inherits LibreriaBaseMain

    ''' <summary>
    ''' Branch reads _enlace on every call, so passing Nothing here makes Branch throw a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(enlace As EnlaceMain)
        _enlace = enlace
    End Sub
#Region "Implementación para COM interop"
    ''' <summary>
    ''' These three ids feed the ComClass attribute. Changing any of them changes
    ''' the identity that COM clients register against.
    ''' </summary>
    Public Const ClassId As String = "1b86f302-1247-49b8-91f9-e3fc3946d44c"
    Public Const InterfaceId As String = "2be6aa91-cc27-4fba-8d12-f61b51da2995"
    Public Const EventsId As String = "dbda889b-6027-4049-8a05-a6c5a669fddc"
#End Region

    Dim _enlace As EnlaceMain

    ''' <summary>
    ''' Shared so the product id can be read without an instance. ProductID returns this same value.
    ''' </summary>
    Public Shared ReadOnly Property ProductIdShared () As String
        Get
            Return "lorvivex.config"
        End Get
    End Property

    Public Overrides ReadOnly Property ProductID () As String
        Get
            Return ProductIdShared
        End Get
    End Property

    Public Overrides ReadOnly Property Branch As String
        Get
            If Not _enlace.EstaInstalado Then Return "net4" ' If not installed yet, everything is new, use the new version!
            ' But if installed, we must check if we need to update the lorvivex.config library or use the net4 version!
            Dim installedVersion As String = _enlace.GetVersionInstalada()
            If String.IsNullOrWhiteSpace(installedVersion) Then Return "net4" ' If INI is empty for whatever reason, do not attempt to use old config library to launch a network of lies. I mean, configure it.
            ' Only versions that MayorIgualQue accepts against "2016.09.01" stay on "net4". Any
            ' other non-blank version gets an empty branch.
            If New ClsVersionString().MayorIgualQue(installedVersion, "2016.09.01") Then Return "net4" ' If already on the net4 version, go on with it
            Return String.Empty ' Otherwise, do not branch check (so we stay on the older non-branched version)
        End Get
    End Property

    Public Overrides ReadOnly Property ProductFriendlyName() As String
        Get
            Return "Librería de configuración"
        End Get
    End Property

    Public Overrides ReadOnly Property UninstallKey() As String 
        Get
            Return "PelleVan_is1"
        End Get
    End Property

    Public Overrides ReadOnly Property Requerido() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property SoloDescargar() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Property HayActualizaciones() As Boolean
        Get
            Return MyBase.HayActualizaciones
        End Get
        Set(value As Boolean)
            MyBase.HayActualizaciones = value
        End Set
    End Property

    Public Overrides ReadOnly Property VersionLocal() As String
        Get
            Return MyBase.VersionLocal
        End Get
    End Property

    Public Overrides ReadOnly Property VersionDisponible() As String
        Get
            Return MyBase.VersionDisponible
        End Get
    End Property

    Public Overrides ReadOnly Property ActualizacionDescargada() As Boolean
        Get
            Return MyBase.ActualizacionDescargada
        End Get
    End Property

    Public Overrides Property PathActualizacion() As String
        Get
            Return MyBase.PathActualizacion
        End Get
        Set(value As String)
            MyBase.PathActualizacion = value
        End Set
    End Property

    Public Overrides Function EstaInstalado() As Boolean
        Return MyBase.EstaInstalado()
    End Function

    Public Overrides Function DescargarActualizaciones(updInfo As UpdateInfo, ByRef strMensajeError As String, ByRef strMensaje As String) As ResultDescargarEnum
        Return MyBase.DescargarActualizaciones(updInfo, strMensajeError, strMensaje)
    End Function

    Overloads Overrides Function ComprobarActualizaciones(ByRef strMensajeError As String) As Boolean
        ' When the base check fails, this returns False with the base's error message, and
        ' DoBranchCheck does not run.
        If Not MyBase.ComprobarActualizaciones(strMensajeError) Then Return False
        DoBranchCheck()
        Return True
    End Function

    Public Overloads Overrides Function ComprobarActualizaciones(updInfo As UpdateInfo, ByRef strMensajeError As String) As Boolean
        ' Same order as the other overload: the branch check runs only after the base check
        ' succeeds.
        If Not MyBase.ComprobarActualizaciones(updInfo, strMensajeError) Then Return False
        DoBranchCheck()
        Return True
    End Function

    Public Overrides Function GetVersionInstalada() As String
        Return MyBase.GetVersionInstalada()
    End Function

    Public Overrides ReadOnly Property PathDirectorioServidor(updInfo As UpdateInfo) As String
        Get
            Dim path = _confUtl.CarpetaArchivosAdicionales
            ' A null or empty folder returns an empty string. Path.Combine would throw on null,
            ' and on empty it would return a bare relative "PelleVan". For example, "Adicionales"
            ' becomes "Adicionales\PelleVan".
            If String.IsNullOrEmpty(path) Then Return String.Empty

            Return System.IO.Path.Combine(path, "PelleVan")
        End Get
    End Property
End Class
