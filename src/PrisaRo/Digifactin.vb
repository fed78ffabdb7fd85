Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml.Serialization

''' <summary>
''' Validator of the control files that PriviTix keeps, encrypted, to limit its use: the CONTROLLITE
''' records (a local copy and one in the database folder) and the CONTROLPORPUESTO record of this
''' workstation. It checks the time since the service start, the document counts, the lock flags and
''' that both CONTROLLITE copies agree.
''' </summary>
Public Class Digifactin
    Implements IManager

    Public Enum CodigoBloqueo
        LicenciaCaducada
        DocumentosExcedidos
    End Enum

    'Llave y IV con los que PriviTix (M_Global) encripta los archivos de control
    Private Shared ReadOnly Key() As Byte = New Byte(31) {}
    Private Shared ReadOnly IV() As Byte = New Byte(15) {}

    Private _rutaBD As String
    Private _rutaLocal As String
    Private _procesadas As String
    Private _maxDocumentos As Integer
    Private _maxDias As Integer
    Private _fechaAlta As Date
    Private _configurado As Boolean
    Private _controlBD As XMLRegistros.CONTROLLITE
    Private _controlLocal As XMLRegistros.CONTROLLITE
    Private _controlPuesto As XMLRegistros.CONTROLPORPUESTO

    ''' <summary>
    ''' Reads the three control files and keeps the licence limits; the days of every licence are
    ''' added up. Returns how many control files could not be read (0 = all read).
    ''' </summary>
    Public Function ConfigServerLicense(rutaBD As String, rutaLocal As String, rutaPuesto As String, procesadas As String,
                                        maxDocumentos As Integer, maxDias As List(Of Integer), fechaAlta As Date) As Integer
        _rutaBD = rutaBD
        _rutaLocal = rutaLocal
        _procesadas = procesadas
        _maxDocumentos = maxDocumentos
        _maxDias = If(maxDias Is Nothing, 0, maxDias.Sum())
        _fechaAlta = fechaAlta
        _controlBD = Leer(Of XMLRegistros.CONTROLLITE)(rutaBD)
        _controlLocal = Leer(Of XMLRegistros.CONTROLLITE)(rutaLocal)
        _controlPuesto = Leer(Of XMLRegistros.CONTROLPORPUESTO)(rutaPuesto)
        _configurado = True
        Return New Object() {_controlBD, _controlLocal, _controlPuesto}.Count(Function(c) c Is Nothing)
    End Function

    ''' <summary>
    ''' True while the days since the service start are fewer than the licensed days.
    ''' </summary>
    Public Function ValidateLicense() As Boolean Implements IManager.ValidateLicense
        Return _configurado AndAlso DateTime.Today.Subtract(_fechaAlta).TotalDays < _maxDias
    End Function

    Public ReadOnly Property EstoyBloqueadoPorArchivosControl As Boolean
        Get
            Return Bloqueado(_controlLocal?.BLOQUEADO) OrElse Bloqueado(_controlBD?.BLOQUEADO) OrElse Bloqueado(_controlPuesto?.BLOQUEADO)
        End Get
    End Property

    ''' <summary>
    ''' A maximum of 0 means no document limit.
    ''' </summary>
    Public ReadOnly Property EstoyBloqueadoPorMaximoDocumentos As Boolean
        Get
            Return _maxDocumentos > 0 AndAlso Math.Max(GetDocsDig(), GetDocsReg()) >= _maxDocumentos
        End Get
    End Property

    ''' <summary>
    ''' Both CONTROLLITE copies could be decrypted and read.
    ''' </summary>
    Public Function ValidateRegFiles() As Boolean
        Return _controlLocal IsNot Nothing AndAlso _controlBD IsNot Nothing
    End Function

    ''' <summary>
    ''' The processed-documents folder exists and both copies name the same database.
    ''' </summary>
    Public Function ValidateDB() As Boolean
        Return Directory.Exists(_procesadas) AndAlso _controlLocal?.BASEDATOS IsNot Nothing AndAlso
            _controlBD?.BASEDATOS IsNot Nothing AndAlso _controlLocal.BASEDATOS.Ruta = _controlBD.BASEDATOS.Ruta
    End Function

    ''' <summary>
    ''' 0: both copies hold the same yearly records; 2: they differed, and both were rewritten with the
    ''' higher counts of each year; 99: the counts reach the document limit; 1: the copies could not be
    ''' read or rewritten.
    ''' </summary>
    Public Function ValidateRegData() As Integer
        If Not ValidateRegFiles() Then Return 1
        If EstoyBloqueadoPorMaximoDocumentos Then Return 99
        If Resumen(_controlLocal).SequenceEqual(Resumen(_controlBD)) Then Return 0

        Dim fusion As List(Of XMLRegistros.ANNO) = Annos().GroupBy(Function(a) a.Num).Select(
            Function(g) New XMLRegistros.ANNO With {.Num = g.Key,
                                                   .Docdigitalizados = g.Max(Function(a) a.Docdigitalizados),
                                                   .Docregistrados = g.Max(Function(a) a.Docregistrados)}).ToList()
        _controlLocal.ANNO = fusion
        _controlBD.ANNO = fusion
        Try
            Guardar(_controlLocal, _rutaLocal)
            Guardar(_controlBD, _rutaBD)
        Catch ex As Exception
            Return 1
        End Try
        Return 2
    End Function

    ''' <summary>
    ''' The highest yearly count of digitized documents in either copy.
    ''' </summary>
    Public Function GetDocsDig() As Integer
        Return Annos().Select(Function(a) a.Docdigitalizados).DefaultIfEmpty(0).Max()
    End Function

    ''' <summary>
    ''' The highest yearly count of registered documents in either copy.
    ''' </summary>
    Public Function GetDocsReg() As Integer
        Return Annos().Select(Function(a) a.Docregistrados).DefaultIfEmpty(0).Max()
    End Function

    ''' <summary>
    ''' Reads a control record (Base64 of the Rijndael-encrypted Unicode XML); Nothing when the file is
    ''' missing or altered.
    ''' </summary>
    Public Shared Function Leer(Of T As Class)(ruta As String) As T
        Try
            Dim texto As String = Encoding.Unicode.GetString(Transformar(Convert.FromBase64String(File.ReadAllText(ruta).Trim()), False))
            Using lector As New StringReader(texto)
                Return CType(New XmlSerializer(GetType(T)).Deserialize(lector), T)
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes a control record as PriviTix does: one line, Base64 of the encrypted Unicode XML.
    ''' </summary>
    Public Shared Sub Guardar(Of T As Class)(registro As T, ruta As String)
        Dim espacios As New XmlSerializerNamespaces()
        espacios.Add("", "")
        Using escritor As New StringWriter()
            Dim serializador As New XmlSerializer(GetType(T))
            serializador.Serialize(escritor, registro, espacios)
            File.WriteAllText(ruta, Convert.ToBase64String(Transformar(Encoding.Unicode.GetBytes(escritor.ToString()), True)) & Environment.NewLine)
        End Using
    End Sub

    Private Shared Function Transformar(datos() As Byte, encriptar As Boolean) As Byte()
        Using alg As Rijndael = Rijndael.Create()
            Dim transformacion As ICryptoTransform = If(encriptar, alg.CreateEncryptor(Key, IV), alg.CreateDecryptor(Key, IV))
            Return transformacion.TransformFinalBlock(datos, 0, datos.Length)
        End Using
    End Function

    Private Shared Function Bloqueado(bloqueo As XMLRegistros.BLOQUEADO) As Boolean
        Return bloqueo IsNot Nothing AndAlso bloqueo.Valor <> 0
    End Function

    Private Function Annos() As IEnumerable(Of XMLRegistros.ANNO)
        Return New XMLRegistros.CONTROLLITE() {_controlLocal, _controlBD}.Where(Function(c) c IsNot Nothing AndAlso c.ANNO IsNot Nothing).SelectMany(Function(c) c.ANNO)
    End Function

    Private Shared Function Resumen(control As XMLRegistros.CONTROLLITE) As IEnumerable(Of String)
        Return If(control.ANNO, New List(Of XMLRegistros.ANNO)).OrderBy(Function(a) a.Num).Select(Function(a) a.Num & ":" & a.Docdigitalizados & ":" & a.Docregistrados)
    End Function
End Class
