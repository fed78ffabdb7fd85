' Declares the COM-visible contract an updater component exposes for one product: read-only
' identity, branch and version facts, a few settable state flags, and methods to check, download
' and apply updates. Methods that can fail return a Boolean or a ResultDescargarEnum and pass
' error text back through a ByRef string, so COM callers get both from one call.
Imports System.Runtime.InteropServices

''' <summary>
''' The fixed Guid keeps the interface identifier stable for COM clients across rebuilds.
''' </summary>
<ComVisible(True)>
<Guid("FA6DEEC8-3F98-46D8-B92F-1EFB4F235A19")>
Public Interface IActualizarLibLorvivex
    ReadOnly Property ProductID As String

    ReadOnly Property Branch As String

    ReadOnly Property InstalledBranch As String

    ReadOnly Property MustUninstalltoDowngrade As Boolean

    ReadOnly Property ProductFriendlyName As String

    Property AccionSiNoInstalado As AccionSiNoInstaladoEnum

    Property MostrarDisponible As Boolean

    ReadOnly Property SoloDescargar As Boolean

    ReadOnly Property Requerido As Boolean

    ReadOnly Property VersionLocal As String

    ReadOnly Property VersionDisponible As String

    ReadOnly Property ActualizacionDescargada As Boolean

    Property HayActualizaciones As Boolean

    Property PathActualizacion As String

    ''' <summary>
    ''' Indexed by a version string on both get and set.
    ''' </summary>
    Property ActualizacionIniciada(strVersion As String) As Boolean

    Function EstaInstalado() As Boolean

    Function GetPathInstalacion() As String

    Function GetVersionInstalada() As String

    Overloads Function ComprobarActualizaciones(ByRef strMensajeError As String) As Boolean

    Overloads Function ComprobarActualizaciones(updInfo As UpdateInfo, ByRef strMensajeError As String) As Boolean

    Function DescargarActualizaciones(updInfo As UpdateInfo, ByRef strMensajeError As String, ByRef strMensaje As String) As ResultDescargarEnum

    Function Actualizar(restartCheckUpdates As RestartCheckUpdatesEnum, verySilent As Boolean, ByRef strMensajeError As String) As Boolean

    Function CanInstallNow(ByRef mensaje As String) As Boolean

    Sub LimpiarEstado()
End Interface
