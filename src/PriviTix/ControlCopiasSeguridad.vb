' Creates, prunes and restores dated XML backup copies of several data kinds in a BackUps
' subfolder of the user configuration directory. Each kind has a filename template whose % is
' replaced by today's date as yyyy-MM-dd, so there is one file per kind per day and a later copy
' that day overwrites it. Listing relies on that format: files matching the template prefix are
' sorted by name, which puts them in date order, so the last entry is the newest. File errors are
' logged and swallowed by the Try helpers, and the async variants run the same work on a new
' thread.
Imports System.Threading
Imports System.IO
Imports System.Xml

Public Class ControlCopiasSeguridad
    ''' <summary>
    ''' Copies per kind kept by Purgar; defaults to 20 and can be set through the constructor.
    ''' </summary>
    Private Property _Retencion As Integer = 20
    ''' <summary>
    ''' The % marks where the date goes, and the text before it is the search prefix in
    ''' ObtenerArchivosCopiaSeguridad, so every template must contain a %, or Substring receives -1
    ''' and throws.
    ''' </summary>
    Private Property _BackUpFileNames As Dictionary(Of TipoCopiaSeguridad, String) = New Dictionary(Of TipoCopiaSeguridad, String) From {
        {TipoCopiaSeguridad.PROVEEDORES, "backup.proveedores_%.xml"},
        {TipoCopiaSeguridad.CUENTAS_EXPLOTACION, "backup.cuentasexplotacion_%.xml"},
        {TipoCopiaSeguridad.IMPUESTOS, "backup.tiposiva_%.xml"},
        {TipoCopiaSeguridad.TIPOS_DOCUMENTOS, "backup.tiposdocumento_%.xml"},
        {TipoCopiaSeguridad.TIPOS_DATOS, "backup.tiposdatos_%.xml"},
        {TipoCopiaSeguridad.CONFIGURACION_ENTENDIDA, "backup.configuracionextendida_%.xml"},
        {TipoCopiaSeguridad.CONFIGURACION, "backup.configuracion_%.xml"}
    }
    Private Property _BackUpSubFolder As String = "BackUps"
    ''' <summary>
    ''' Seed XML for CrearBackUpVacio; only these four kinds have an entry, so other kinds throw
    ''' KeyNotFoundException there.
    ''' </summary>
    Private Property _ContenidoBackUpVacio As Dictionary(Of TipoCopiaSeguridad, String) = New Dictionary(Of TipoCopiaSeguridad, String) From {
        {TipoCopiaSeguridad.PROVEEDORES, "<PROVEEDORES/>"},
        {TipoCopiaSeguridad.TIPOS_DOCUMENTOS, "<TIPOSDOCUMENTOS><TIPODOCUMENTO id=""Factura"" /><TIPODOCUMENTO id=""Albarán"" /> <TIPODOCUMENTO id=""Pedido"" /> <TIPODOCUMENTO id=""Nota"" /> </TIPOSDOCUMENTOS>"},
        {TipoCopiaSeguridad.CUENTAS_EXPLOTACION, "<CUENTASEXPLOTACION/>"},
        {TipoCopiaSeguridad.TIPOS_DATOS, "<TIPOSTIPODATOS/>"}
    }

    Public Enum TipoCopiaSeguridad As Integer
        PROVEEDORES = 0
        CUENTAS_EXPLOTACION = 1
        IMPUESTOS = 2
        TIPOS_DOCUMENTOS = 3
        TIPOS_DATOS = 4
        CONFIGURACION_ENTENDIDA = 5
        CONFIGURACION = 6
    End Enum

    Public Sub New()

    End Sub

    Public Sub New(retención As Integer)
        _Retencion = retención
    End Sub

    Public Sub RealizarCopia(TipoCopia As TipoCopiaSeguridad, source As String, Optional Purgar As Boolean = True)
        ' The destination is today's dated name, so repeating a copy on the same day overwrites
        ' rather than adds a file.
        Dim destino As String = CalcularRutaCopiaSeguridad(TipoCopia)
        TryCreateDirectory(CalcularCarpetaCopiaSeguridad())
        TryCopy(source, destino)
        ' Purging runs even if the copy failed, because TryCopy only logs errors.
        If Purgar Then Me.Purgar(TipoCopia)
    End Sub

    Public Sub Purgar(TipoCopia As TipoCopiaSeguridad)
        Dim Copias As IO.FileInfo() = ObtenerArchivosCopiaSeguridad(TipoCopia)
        ' Example: with 23 copies and retention 20, indices 0 to 2 (the three oldest by date) are
        ' deleted.
        If Copias Is Nothing OrElse Copias.Length <= _Retencion Then Return
        Dim NumeroCopiasAPurgar As Integer = Copias.Length - _Retencion
        For i = 0 To NumeroCopiasAPurgar - 1
            TryDeleteFile(Copias(i))
        Next
    End Sub

    Public Sub RestaurarUltimaCopia(TipoCopia As TipoCopiaSeguridad, Destino As String)
        Dim Copias As IO.FileInfo() = ObtenerArchivosCopiaSeguridad(TipoCopia)
        If Copias Is Nothing OrElse Copias.Length = 0 Then Return
        ' After the name sort the last element is the most recent date.
        TryCopy(Copias(Copias.Length - 1).FullName, Destino)
    End Sub

    ''' <summary>
    ''' Returns the started thread so the caller can Join it before relying on the copy; PurgarAsync
    ''' gives no such handle.
    ''' </summary>
    Public Function RealizarCopiaAsync(TipoCopia As TipoCopiaSeguridad, source As String, Optional Purgar As Boolean = True) As Threading.Thread
        Dim t As New Threading.Thread(Sub(f) RealizarCopia(TipoCopia, source, Purgar))
        t.Start()
        Return t
    End Function

    Public Sub PurgarAsync(TipoCopia As TipoCopiaSeguridad)
        Dim t As New Threading.Thread(Sub(f) Purgar(TipoCopia))
        t.Start()
    End Sub

    Public Function ExisteBackUp(tipoCopiaSeguridad As TipoCopiaSeguridad) As Boolean
        Dim Copias As IO.FileInfo() = ObtenerArchivosCopiaSeguridad(tipoCopiaSeguridad)
        Return Copias IsNot Nothing AndAlso Copias.Length > 0
    End Function

    Public Function CrearBackUpVacio(tipoCopiaSeguridad As TipoCopiaSeguridad) As String
        Dim xml As XmlDocument = New XmlDocument()
        ' Throws if the kind has no seed entry, before anything is written.
        xml.LoadXml(_ContenidoBackUpVacio(tipoCopiaSeguridad))
        Dim pathBakVacio = CalcularRutaCopiaSeguridad(tipoCopiaSeguridad)
        TryCreateDirectory(CalcularCarpetaCopiaSeguridad())
        ' Overwrites any copy already made today for this kind.
        xml.Save(pathBakVacio)
        Return pathBakVacio
    End Function

    ''' <summary>
    ''' Unlike CrearBackUpVacio, this does not create the backup folder first, so Save needs it to
    ''' exist.
    ''' </summary>
    Public Function CrearBackUpConDatos(TipoCopiaSeguridad As TipoCopiaSeguridad, xml As XmlDocument) As String
        Dim pathBakVacio = CalcularRutaCopiaSeguridad(TipoCopiaSeguridad)
        xml.Save(pathBakVacio)
        Return pathBakVacio
    End Function

    Public Function RutaUltimaCopiaSeguridad(tipoCopiaSeguridad As TipoCopiaSeguridad) As String
        Dim Copias As IO.FileInfo() = ObtenerArchivosCopiaSeguridad(tipoCopiaSeguridad)
        ' An empty string signals that no copy exists, which ExisteAlgunaCopiaSeguridad tests for.
        If Copias Is Nothing OrElse Copias.Length = 0 Then Return String.Empty
        Return Copias(Copias.Length - 1).FullName
    End Function

    Public Function ExisteAlgunaCopiaSeguridad(tipoCopiaSeguridad As TipoCopiaSeguridad) As Boolean
        Return Not String.IsNullOrEmpty(RutaUltimaCopiaSeguridad(tipoCopiaSeguridad))
    End Function

    Private Function CalcularRutaCopiaSeguridad(TipoCopia As TipoCopiaSeguridad) As String
        Dim Nombre As String = _BackUpFileNames(TipoCopia)
        ' Year-month-day with zero padding makes name order equal chronological order.
        Dim Fecha As String = Date.Now.ToString("yyyy-MM-dd")
        Nombre = Nombre.Replace("%", Fecha)
        Return Path.Combine(CalcularCarpetaCopiaSeguridad(), Nombre)
    End Function

    Private Function CalcularCarpetaCopiaSeguridad() As String
        Return Path.Combine(DirectorioConfiguracionUsuario(), _BackUpSubFolder)
    End Function

    Private Function TryCopy(Fuente As String, Destino As String) As Boolean
        Try
            File.Copy(Fuente, Destino, True)
        Catch ex As Exception
            Log(ex)
            Return False
        End Try

    End Function

    Private Function TryCreateDirectory(DirPath As String) As Boolean
        Try
            If Not Directory.Exists(DirPath) Then Directory.CreateDirectory(DirPath)
        Catch ex As Exception
            Log(ex)
            Return False
        End Try
    End Function

    Private Function TryDeleteFile(FileInfo As IO.FileInfo) As Boolean
        Try
            FileInfo.Delete()
        Catch ex As Exception
            Log(ex)
            Return False
        End Try
    End Function

    Private Function ObtenerArchivosCopiaSeguridad(TipoCopia As TipoCopiaSeguridad) As IO.FileInfo()
        Dim NombreCopia As String = _BackUpFileNames(TipoCopia)
        ' Example: backup.proveedores_%.xml yields the prefix backup.proveedores_.
        Dim Parte1Nombre As String = NombreCopia.Substring(0, NombreCopia.IndexOf("%"))
        Dim DirPath As String = CalcularCarpetaCopiaSeguridad()
        ' Nothing, not an empty array, when the folder is missing; callers check for both.
        If Not Directory.Exists(DirPath) Then Return Nothing
        Dim di As New IO.DirectoryInfo(DirPath)
        Dim Archivos As IO.FileInfo() = di.GetFiles(Parte1Nombre & "*.xml")
        ' The names differ only in the date part, so comparing them orders oldest first.
        Array.Sort(Archivos, Function(a As FileInfo, b As FileInfo) String.Compare(a.Name, b.Name))
        Return Archivos
    End Function

End Class
