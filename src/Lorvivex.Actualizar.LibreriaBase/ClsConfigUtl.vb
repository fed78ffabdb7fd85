''' <summary>
''' Resolves the updater's folders and files from Lorvivex.ini, DocUni.ini and
''' ConfiguracionGeneral.ini. With elevated privileges every returned path goes through
''' TransformToUnc. Otherwise the INI value is returned as read.
''' </summary>
Public Class ClsConfigUtl

#Region " --- Constructor & Variables --- "
    ''' <summary>
    ''' Ruta del directorio de configuración
    ''' </summary>
    Protected _configurationDirectory As String

    ''' <summary>
    ''' Variable de acceso al fichero de configuración de lorvivex
    ''' </summary>
    Protected _lorvivexINI As ClsIni
    ''' <summary>
    ''' Variable de acceso al fichero de configuración de docunidos
    ''' </summary>
    Protected _docUniINI As ClsIni
    ''' <summary>
    ''' Variable de acceso al fichero de configuración general
    ''' </summary>
    Protected _confGeneralINI As ClsIni

    Protected _mdwUtl As ClsMdwLocator
    ''' <summary>
    ''' Utilidad de red para transformar paths a unc para que el que los consume no tenga problemas
    ''' de credenciales
    ''' </summary>
    Protected _netUtl As ClsNetworkUtility

    ''' <summary>
    ''' Indica si la aplicación que esta tratando este fichero de inicalización dispone de 
    ''' suficiente privilegios como para acceder a rutas en las que no tiene permisos el usuario normal
    ''' del equipo (los supuestos recursos del servidor de la red, por ejemplo)
    ''' </summary>
    Protected _elevatedPrivileges As Boolean

    ''' <summary>
    ''' Order matters here. _elevatedPrivileges, _netUtl and _lorvivexINI must all exist before
    ''' CarpetaDatos is read for the general INI, because that property uses all three.
    ''' </summary>
    Public Sub New()
        Dim pu As New PrivilegesUtl
        _elevatedPrivileges = pu.ElevatedPrivileges()

        _netUtl = New ClsNetworkUtility

        Me._mdwUtl = New ClsMdwLocator()
        ' This is read only once per instance, so later changes to PelleVan.ini are not seen
        ' here. GetConfigurationDirectory still reads that file afresh on every call.
        _configurationDirectory = GetConfigurationDirectory()
        _lorvivexINI = New ClsIni(System.IO.Path.Combine(_configurationDirectory, "Lorvivex.ini"))
        _docUniINI = New ClsIni(System.IO.Path.Combine(_configurationDirectory, "DocUni.ini"))

        ' ConfiguracionGeneral.ini lives in the data folder. If rutadatos is empty, this path is
        ' only the bare file name with no folder.
        _confGeneralINI = New ClsIni(System.IO.Path.Combine(CarpetaDatos, "ConfiguracionGeneral.ini"))


    End Sub

#End Region

#Region " --- Properties --- "

    ''' <summary>
    ''' Ruta al directorio donde esta instalado Lorvivex
    ''' </summary>
    Public ReadOnly Property CarpetaRaizServidor() As String
        Get
            ' When elevated, CarpetaDatos is already converted to UNC, and its parent is converted
            ' again below.
            Dim rutaDatos As String = CarpetaDatos
            If String.IsNullOrEmpty(rutaDatos) Then
                Return String.Empty
            End If
            ' This is the parent of the data folder, e.g. "D:\Lorvivex\Datos" gives "D:\Lorvivex".
            ' A trailing backslash changes the result: "D:\Lorvivex\Datos\" gives
            ' "D:\Lorvivex\Datos".
            Dim posibleRutaLorvivex = System.IO.Path.GetDirectoryName(rutaDatos)
            If _elevatedPrivileges Then
                Return _netUtl.TransformToUnc(posibleRutaLorvivex)
            Else
                Return posibleRutaLorvivex
            End If
        End Get
    End Property

    ''' <summary>
    ''' Ruta al directorio de datos (donde está la base de datos Notario.mdb)
    ''' </summary>
    Public ReadOnly Property CarpetaDatos() As String
        Get
            ' A missing key gives an empty string. Values longer than 254 characters come back cut
            ' short by ClsIni.ReadEntry.
            Dim sRes As String = Me._lorvivexINI.ReadEntry("Otros", "rutadatos", String.Empty)

            If _elevatedPrivileges Then
                Return _netUtl.TransformToUnc(sRes)
            Else
                Return sRes
            End If
        End Get
    End Property

    ''' <summary>
    ''' Ruta al directorio Protocolos
    ''' </summary>
    Public ReadOnly Property CarpetaProtocolos() As String
        Get
            Dim sRes As String = Me._lorvivexINI.ReadEntry("Otros", "rutaprotocolos", String.Empty)

            If _elevatedPrivileges Then
                Return _netUtl.TransformToUnc(sRes)
            Else
                Return sRes
            End If
        End Get
    End Property

    ''' <summary>
    ''' Ruta al directorio de documentos unidos del servidor
    ''' </summary>
    Public ReadOnly Property CarpetaRaizDocUnidos() As String
        Get
            Dim sRes As String = Me._docUniINI.ReadEntry("Raiz", "RutaRaizDocUnidos", "")
            If _elevatedPrivileges Then
                Return _netUtl.TransformToUnc(sRes)
            Else
                Return sRes
            End If
        End Get
    End Property

    ''' <summary>
    ''' Ruta al directorio de instalación
    ''' </summary>
    Public ReadOnly Property CarpetaRaizInstalar() As String
        Get
            ' When CarpetaRaizServidor is empty, this yields the relative path "instalar".
            Dim sRes As String = System.IO.Path.Combine(Me.CarpetaRaizServidor, "instalar")

            If _elevatedPrivileges Then
                Return _netUtl.TransformToUnc(sRes)
            Else
                Return sRes
            End If
        End Get
    End Property

    ''' <summary>
    ''' Ruta a los archivos adicioneles de instalación
    ''' </summary>
    Public ReadOnly Property CarpetaArchivosAdicionales() As String
        Get
            Dim sRes As String = System.IO.Path.Combine(Me.CarpetaRaizInstalar, "Archivos_Adicionales")
            If _elevatedPrivileges Then
                Return _netUtl.TransformToUnc(sRes)
            Else
                Return sRes
            End If
        End Get
    End Property

    ''' <summary>
    ''' Ruta al directorio de seguridad del servidor de lorvivex
    ''' </summary>
    Public ReadOnly Property CarpetaSeguridad() As String
        Get
            Dim sRes As String = System.IO.Path.Combine(Me.CarpetaRaizServidor, "Seguridad")
            If _elevatedPrivileges Then
                Return _netUtl.TransformToUnc(sRes)
            Else
                Return sRes
            End If
        End Get
    End Property

    ''' <summary>
    ''' Directorio de descarga por defecto desde FTP
    ''' </summary>
    Public ReadOnly Property CarpetaDescargaFTP() As String
        Get
            Dim sRes As String = System.IO.Path.Combine(Me.CarpetaRaizInstalar, "DescargaFTP")
            If _elevatedPrivileges Then
                Return _netUtl.TransformToUnc(sRes)
            Else
                Return sRes
            End If
        End Get
    End Property

    ''' <summary>
    ''' Ruta al directorio de gestion de actualizaciones de lorvivex.
    ''' Aqui se almacenan los archivos que se van pasando a las versiones mas modernas
    ''' </summary>
    Public ReadOnly Property CarpetaGestion() As String
        Get
            Dim sRes As String = Me._lorvivexINI.ReadEntry("Otros", "RutaGestion", String.Empty)
            If _elevatedPrivileges Then
                Return _netUtl.TransformToUnc(sRes)
            Else
                Return sRes
            End If
        End Get
    End Property
    Public ReadOnly Property ArchivoNotarioMdb() As String
        Get
            Dim sRes As String = System.IO.Path.Combine(Me.CarpetaDatos, "Notario.mdb")
            If _elevatedPrivileges Then
                Return _netUtl.TransformToUnc(sRes)
            Else
                Return sRes
            End If
        End Get
    End Property

    ''' <summary>
    ''' Ruta al archivo de configuración de lorvivex
    ''' </summary>
    Public ReadOnly Property ArchivoPelleVanMdb() As String
        Get
            Dim sRes As String = System.IO.Path.Combine(Me.CarpetaDatos, "PelleVan.mdb")
            If _elevatedPrivileges Then
                Return _netUtl.TransformToUnc(sRes)
            Else
                Return sRes
            End If
        End Get
    End Property

    ''' <summary>
    ''' Ruta al archivo Lorvivex.mdw
    ''' </summary>
    Public ReadOnly Property ArchivoMdw() As String
        Get
            Dim sRes As String = Me._mdwUtl.GetMdwLocation(Me.CarpetaRaizServidor)
            If _elevatedPrivileges Then
                Return _netUtl.TransformToUnc(sRes)
            Else
                Return sRes
            End If
        End Get
    End Property

    ''' <summary>
    ''' Identificador unico de la instalación
    ''' </summary>
    Public Property InstallationGUID() As String
        Get
            ' Surrounding spaces are trimmed on read but not on write, so the stored text may
            ' differ from what this returns. A missing key gives "".
            Return _confGeneralINI.ReadEntry("Configuracion", "installation-guid", "").Trim
        End Get
        Set(ByVal value As String)
            Me._confGeneralINI.WriteEntry("Configuracion", "installation-guid", value)
        End Set
    End Property


#End Region

#Region " --- Métodos --- "

    ''' <summary>
    ''' Directorio por defecto de configuración
    ''' </summary>
    Public Function GetDefaultConfigurationDirectory() As String
        ' Lorvivex.ini and DocUni.ini are looked for in the Windows folder when no other location
        ' is configured.
        Return Environment.GetEnvironmentVariable("windir")
    End Function

    ''' <summary>
    ''' Obtiene directorio de configuracion local por defecto
    ''' (directorio de configuración del usuario de windows)
    ''' </summary>
    Public ReadOnly Property GetLocalConfigDirPath() As String
        Get
            ' This is the per-user roaming application data folder, e.g.
            ' "...\AppData\Roaming\Lorvivex\PelleVan".
            Return System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\PelleVan")
        End Get
    End Property

#Region "Metodos para averiguar ubicacion de ficheros de configuracion"

    ''' <summary>
    ''' Obtener la ruta del archivo de configuracion
    ''' desde el directorio de configuración local del usuario
    ''' </summary>
    Public Function GetRootIniPath() As String
        Return System.IO.Path.Combine(Me.GetLocalConfigDirPath, "PelleVan.ini")
    End Function

    ''' <summary>
    ''' Diferencias entre GetConfigurationDirectory y _configurationDirectory
    '''  * _configurationDirectory lo coge solo una vez
    '''  * en GetConfigurationDirectory lo obtiene cada vez
    ''' 
    ''' Obtiene el directorio donde se aloja la configuración central
    ''' de lorvivex (donde está el fichero lorvivex.ini)
    ''' 
    ''' * Lee el archivo de configuracion inicial
    ''' * Lee el valor de la variable rutaconfiguracion
    ''' </summary>
    Public Function GetConfigurationDirectory() As String
        'Defecto
        Dim defaultConfigurationDirectory As String = GetDefaultConfigurationDirectory()

        'Archivo con ruta de configuracion
        Dim rutaArchivoConfiguracion As String = GetRootIniPath()

        ' Without the per-user root file, the Windows folder is used.
        If Not System.IO.File.Exists(rutaArchivoConfiguracion) Then Return defaultConfigurationDirectory

        'Leer ruta de configuracion
        Dim iniFile As New ClsIni(rutaArchivoConfiguracion)
        ' A key that is blank or holds only spaces also falls back to the Windows folder.
        Dim rutaConfiguracion As String = iniFile.ReadEntry("Configuracion", "RutaConfiguracion", "").Trim
        If String.IsNullOrEmpty(rutaConfiguracion) Then
            Return defaultConfigurationDirectory
        Else
            Return rutaConfiguracion
        End If
    End Function

#End Region
#Region "Métodos para el manejo de configuracion local"

    ''' <summary>
    ''' A new ClsIni is returned on every access. It only holds the path, so nothing is cached and
    ''' the file is read on each call.
    ''' </summary>
    Public ReadOnly Property ConfiguracionLocal As ClsIni
        Get
            Dim iniFilePath As String = System.IO.Path.Combine(Me.GetLocalConfigDirPath, "ConfiguracionLocal.ini")
            Return New ClsIni(iniFilePath)
        End Get
    End Property


#End Region
#End Region

    ''' <summary>
    ''' Indica si esta instalación debe integrarse con Digigen
    ''' </summary>
    Public ReadOnly Property IntegracionDigigenActivada() As Boolean
        Get
            ' ReadBoolean writes "0" into ConfiguracionGeneral.ini when the key is missing, so the
            ' first read creates the entry.
            Return _confGeneralINI.ReadBoolean("DigiGen", "integracion-activada", False)
        End Get
    End Property
End Class
