Imports System.Security.AccessControl
Imports System.IO
Imports System.Security.Principal

''' <summary>
''' Checks a scanned file before certification and records its write time and owner.
''' </summary>
Public Class DatosArchivo

    ''' <summary>
    ''' Timepo de demora que tenemos en las lecturas de documentos en una carpeta 
    ''' El tiempo se mide para que no comencemos a generar a la hora de un archivo pdf que todavía no se ha completado 
    ''' </summary>
    Public TimeOutCreacion As Integer = 3

    Private _FechaFile As DateTime
    ''' <summary>
    ''' Fecha y Hora del archivo
    ''' </summary>
    Public Property FechaFile() As DateTime
        Get
            Return _FechaFile
        End Get
        Set(ByVal Value As DateTime)
            _FechaFile = Value
        End Set
    End Property


    Private _UsuarioWindows As String
    ''' <summary>
    ''' Usuario Windows el cual tiene los permisos correctos para  realizar el pdf. Es el Usuario Propietario del Archivo
    ''' </summary>
    Public Property UsuarioWindows() As String
        Get
            Return _UsuarioWindows
        End Get
        Set(ByVal Value As String)
            _UsuarioWindows = Value
        End Set
    End Property


    ''' <summary>
    ''' Checks run in this order: existence, extension, age, owner. The first failure throws
    ''' ExcepcionArchivo with the path.
    ''' </summary>
    Public Function ObtenerDatosArchivoPDF(ByVal RutArchivo) As Boolean

        'Obtener Fecha de Modificación del Archivo
        Dim fInfo As FileInfo
        'Existe el archivo
        If Not File.Exists(RutArchivo) Then
            Throw New ExcepcionArchivo(MensajesExcepcionArchivo.DevolverMensaje(EnumCodigoTipoExcepcionArchivo.ArchivoNoExiste, ""), RutArchivo)
        End If

        'Extensión no valida

        If Path.GetExtension(RutArchivo).ToLower <> ".pdf" Then
            Throw New ExcepcionArchivo(MensajesExcepcionArchivo.DevolverMensaje(EnumCodigoTipoExcepcionArchivo.ExtensionArchivoDistintoPdf, ""), RutArchivo)
        End If

        'Fecha De Modificación.
        fInfo = New FileInfo(RutArchivo)
        FechaFile = fInfo.LastWriteTime
        ' DateDiff counts minute boundaries crossed, not elapsed time. With TimeOutCreacion 3, a
        ' file written at 10:00:59 still passes at 10:03:59 (3) but fails at 10:04:00 (4). A write
        ' time in the future gives a negative count and passes.
        If DateDiff(DateInterval.Minute, FechaFile, Now) > TimeOutCreacion Then
            Throw New ExcepcionArchivo(MensajesExcepcionArchivo.DevolverMensaje(EnumCodigoTipoExcepcionArchivo.TiempoCreacionSuperado, FechaFile.ToString), RutArchivo)
        End If

        ' An empty owner is rejected, since UsuarioWindows must name the account that owns the
        ' file.
        UsuarioWindows = GetOwner(RutArchivo)
        If String.IsNullOrEmpty(UsuarioWindows) Then
            Throw New ExcepcionArchivo(MensajesExcepcionArchivo.DevolverMensaje(EnumCodigoTipoExcepcionArchivo.NoSePuedeObtenerUsuarioArchivo, ""), RutArchivo)
        End If

        ' Never returns False, because every failed check throws.
        Return True

    End Function

    Private Function GetOwner(ByVal fileName As String) As String
        If String.IsNullOrEmpty(fileName) Then
            Throw New ArgumentException("No se ha especificado archivo alguno.")
        End If
        If Not File.Exists(fileName) Then
            Throw New FileNotFoundException()
        End If
        ' Unix keeps the owner in the file's status, not in an ACL.
        If Environment.OSVersion.Platform = PlatformID.Unix Then Return New Mono.Unix.UnixFileInfo(fileName).OwnerUser.UserName
        Dim dir As New DirectoryInfo(fileName)
        Dim security As FileSystemSecurity = dir.GetAccessControl()
        Dim account As NTAccount = DirectCast(security.GetOwner(GetType(NTAccount)), NTAccount)
        Return account.Value
    End Function

End Class
