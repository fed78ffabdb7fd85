Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Pkcs
Imports System.IO

''' <summary>
''' These GUIDs identify the class, interface and events to COM clients. Changing them breaks
''' clients already registered against them.
''' </summary>
<ComClass("41BF7BEE-042E-414a-87E2-3EDD0433BE42", "14A4A39B-20C3-4693-AA63-D7E1809023A3", "3523E540-619D-4983-BF98-D0A03FF82D7F")>
Public Class CertificarDoc

    ''' <summary>
    ''' These signatures match the byte-array overloads, so the Stream overloads can all go through
    ''' convertirFlujoABytes.
    ''' </summary>
    Private Delegate Function _TipoConSerie(ByVal numSerie As String, ByVal Entrada As Byte(), ByRef Salida As Byte()) As Integer
    Private Delegate Function _TipoSinSerie(ByVal Entrada As Byte(), ByRef Salida As Byte()) As Integer
    Private Delegate Function _TipoVerificar(ByVal Entrada As Byte(), ByRef Salida As Boolean) As Integer

    ''' <summary>
    ''' Holds the message of the last failure. It is never cleared on success, so after a 0 it may
    ''' still show an earlier error.
    ''' </summary>
    Private szEx As String

    ''' <summary>
    ''' The index of each message equals the status code returned with it. Code 500 has no entry
    ''' here.
    ''' </summary>
    Private Excepciones() As String = {"OK",
                                        "El almacén de certificados está vacío",
                                        "No se ha encontrado el certificado especificado",
                                        "No se ha podido verificar la firma",
                                        "No se puede exportar el certificado seleccionado",
                                        "Cancelado por el usuario"}

    ''' <summary>
    ''' Devuelve el mensaje de error del error indicado
    ''' </summary>
    ''' <param name="indice"></param>
    ''' <returns>Mensaje  de la excepción</returns>
    Public Function CasoError(ByVal indice As Integer) As String
        ' 500 returns the last stored message. Any other value outside 0 to 5 throws
        ' IndexOutOfRangeException.
        If (indice = 500) Then
            Return szEx
        Else
            Return Excepciones(indice)
        End If
    End Function

    ''' <summary>
    ''' Devuelve el mensaje de error de la última excepción no controlada
    ''' </summary>
    ''' <returns>Mensaje de la excepción</returns>
    Public Function UltimoError() As String
        Return szEx
    End Function
    ''' <summary>
    ''' Permite al usuario seleccionar un certificado en una ventana emergente
    ''' </summary>
    ''' <param name="SerieCertificado">Obtiene por referencia el número de serie del certificado seleccionado por el usuario</param>
    ''' <returns>Devuelve 0 si todo es correcto
    ''' 1 si el almacen de certificados está vacío
    ''' 5 si el usuario canceló la selección o no hay ningún certificado seleccionado
    ''' 500 si ocurre alguna excepción no controlada</returns>
    Public Function SeleccionarCertificado(ByRef SerieCertificado As String) As Integer
        Dim store As X509Store
        Try
            ' The parameterless constructor opens the current user's personal store.
            store = New X509Store()
            store.Open(OpenFlags.ReadOnly)
            If (store.Certificates.Count = 0) Then
                szEx = Excepciones(1)
                Return 1
            End If
            ' SingleSelection lets at most one certificate come back, so only index 0 is read.
            Dim colFiltrada As X509Certificate2Collection = X509Certificate2UI.SelectFromCollection(store.Certificates, "Certificados", "Seleccione un certificado", X509SelectionFlag.SingleSelection)
            If (colFiltrada IsNot Nothing AndAlso colFiltrada.Count > 0) Then
                SerieCertificado = colFiltrada(0).SerialNumber
            Else
                szEx = Excepciones(5)
                Return 5
            End If
        Catch ex As Exception
            szEx = ex.Message
            Return 500
        Finally
            store.Close()
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Permite al usuario seleccionar un certificado en una ventana emergente. Si se filtra en base a las extensiones incluidas en el mismo como solo para firma
    ''' </summary>
    ''' <param name="SerieCertificado">Obtiene por referencia el número de serie del certificado seleccionado por el usuario</param>
    ''' <param name="bSoloFirmar">Filtra los certificados en función de las extensiones existeentes en el certificado. Si tiene una extensión de tipo NonRepudiation 
    ''' y no es citpica de cifrado el certificado se considerará aumque solo permita firmar</param>
    ''' <returns>Devuelve 0 si todo es correcto
    ''' 1 si el almacen de certificados está vacío
    ''' 5 si el usuario canceló la seleccion o no hay ningun certificado seleccionado
    ''' 500 si ocurre alguna excepcion no controlada</returns>
    Public Function SeleccionarCertificado(ByRef SerieCertificado As String, ByVal bSoloFirmar As Boolean) As Integer
        Dim store As X509Store
        Try
            store = New X509Store()
            store.Open(OpenFlags.ReadOnly)
            Dim colFiltrada As X509Certificate2Collection
            If (bSoloFirmar = True) Then
                colFiltrada = New X509Certificate2Collection
                For Each tCert As X509Certificate2 In store.Certificates
                    Try
                        If (tCert.Extensions.Count > 0) Then
                            Dim iUsoClave As X509KeyUsageFlags
                            For Each extension As X509Extension In tCert.Extensions
                                If (extension.Oid.Value = "2.5.29.15") Then
                                    Dim extension1 As X509KeyUsageExtension = CType(extension, X509KeyUsageExtension)
                                    iUsoClave = extension1.KeyUsages
                                    ' Accepts a certificate only when its key usage, ignoring
                                    ' DigitalSignature, is exactly NonRepudiation. NonRepudiation
                                    ' alone or NonRepudiation|DigitalSignature passes.
                                    ' DigitalSignature alone fails, and so does
                                    ' NonRepudiation|DigitalSignature|KeyEncipherment.
                                    If ((iUsoClave Or X509KeyUsageFlags.DigitalSignature) = (X509KeyUsageFlags.NonRepudiation Or X509KeyUsageFlags.DigitalSignature)) Then
                                        colFiltrada.Add(tCert)
                                    End If
                                    ' Only the first key usage extension is examined. A
                                    ' certificate without one is never added to the filtered list.
                                    Exit For
                                End If
                            Next
                        End If
                    Catch
                    End Try
                Next
            Else
                colFiltrada = store.Certificates
            End If
            ' This checks the whole store, not the filtered list. An empty filtered list still
            ' opens the dialog and ends with 5 when nothing is chosen.
            If (store.Certificates.Count = 0) Then
                szEx = Excepciones(1)
                Return 1
            End If
            Dim colResultados As X509Certificate2Collection = X509Certificate2UI.SelectFromCollection(colFiltrada, "Certificados", "Seleccione un certificado", X509SelectionFlag.SingleSelection)
            If (colResultados IsNot Nothing AndAlso colResultados.Count > 0) Then
                SerieCertificado = colResultados(0).SerialNumber
            Else
                szEx = Excepciones(5)
                Return 5
            End If
        Catch ex As Exception
            szEx = ex.Message
            Return 500
        Finally
            store.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Indica si existe en el sistema sistema un certificado cuyo número de serie coincida con el pasado por parametro
    ''' </summary>
    ''' <param name="numSerie">Número de serie buscado</param>
    ''' <param name="bExiste">Obtiene por referencia si hay alguna coincidencia</param>
    ''' <returns>0 si todo es correcto o 500 si ocurrió alguna excepción controlada</returns>
    Public Function ExisteCertificado(ByVal numSerie As String, ByRef bExiste As Boolean) As Integer
        Dim store As Object
        Try
            store = New X509Store()
            store.Open(OpenFlags.ReadOnly)
            ' validOnly False, so expired and untrusted certificates also count as existing.
            Dim searchResult = store.Certificates.Find(X509FindType.FindBySerialNumber, numSerie, False)
            bExiste = (searchResult.Count > 0)
        Catch ex As Exception
            szEx = ex.Message
            Return 500
        Finally
            store.Close()
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Exporta los certificados con clave privada del usuario a un archivo. El usuario seleccionara de cuales de ello
    ''' </summary>
    ''' <param name="rutCertificado">Ruta del archivo donde se va a exportar</param>
    ''' <returns>Devuelve 0 si todo es OK, 1 si no hay certificados, 4 si el usuario cancela o se produce un error al exportar
    ''' 500 si ocurre alguna excepción no controlada</returns>
    Public Function ExportarCertificado(ByRef rutCertificado As String) As Integer
        Dim store As X509Store
        Dim flujoSalida As FileStream
        If (Not (rutCertificado.Contains(":\") Or rutCertificado.Contains(":/"))) Then
            ' Path.Combine drops the first part when the second is rooted, so paths starting with
            ' a slash are appended as text instead. For example, "c.pfx" becomes
            ' DirectoryPath\c.pfx and "\sub\c.pfx" becomes DirectoryPath & "\sub\c.pfx".
            If (Not (rutCertificado.StartsWith("\") Or rutCertificado.StartsWith("/")) Or (rutCertificado.StartsWith(".\") Or rutCertificado.StartsWith("./") Or rutCertificado.StartsWith("..\") Or rutCertificado.StartsWith("../"))) Then
                rutCertificado = IO.Path.Combine(My.Application.Info.DirectoryPath, rutCertificado)
            Else
                rutCertificado = My.Application.Info.DirectoryPath & rutCertificado
            End If
        End If
        ' If the target folder does not exist, the file goes to the temp folder with a .pfx name.
        ' The caller learns the real path through the ByRef argument.
        If (IO.Directory.Exists(IO.Path.GetDirectoryName(rutCertificado)) = False) Then
            rutCertificado = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetFileNameWithoutExtension(IO.Path.GetTempFileName) & ".pfx")
        End If
        Try
            store = New X509Store(StoreName.My)
            store.Open(OpenFlags.ReadOnly)
            If (store.Certificates.Count = 0) Then
                szEx = Excepciones(1)
                Return 1
            End If
            Dim cert As X509Certificate2
            Try
                ' SelectFromCollection returns an empty collection on cancel, so indexing it
                ' throws ArgumentOutOfRangeException, which is reported as 5.
                cert = X509Certificate2UI.SelectFromCollection(store.Certificates, "Certificados", "Seleccione un certificado", X509SelectionFlag.SingleSelection)(0)
            Catch ex As ArgumentOutOfRangeException
                szEx = Excepciones(5)
                Return 5
            Catch ex As Exception
                szEx = ex.Message
                Return 500
            End Try
            Try
                ' FileMode.Create overwrites any existing file at that path.
                flujoSalida = New FileStream(rutCertificado, FileMode.Create)
                ' The PFX is written without a password. A certificate whose private key cannot be
                ' exported throws here and ends as 4.
                Dim defBytes() As Byte = cert.Export(X509ContentType.Pfx)
                flujoSalida.Write(defBytes, 0, defBytes.Length)
            Catch
                szEx = Excepciones(4)
                Return 4
            Finally
                If (flujoSalida IsNot Nothing) Then flujoSalida.Close()
            End Try
            Try
                ' The written file is loaded back to confirm it holds a readable certificate. On
                ' failure the file is left on disk and 4 is returned.
                Dim tCert As New X509Certificate2(rutCertificado)
            Catch ex As Exception
                szEx = Excepciones(4)
                Return 4
            End Try
        Catch ex As Exception
            szEx = ex.Message
            Return 500
        Finally
            store.Close()
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Encriptar los datos con la clave púbica del certificado
    ''' </summary>
    ''' <param name="numSerieCertificado">Número de serie del certificado cuya clave pública se usará en la encriptación</param>
    ''' <param name="flujoEntrada">Datos a encriptar</param>
    ''' <param name="flujoSalida">Datos encriptados obtenidos</param>
    ''' <returns>0 si todo es correcto, 2 si no se encuentra el certificado especificado o 500 si ocurrió alguna excepción no controlada</returns>
    Public Function EncriptarDatos(ByVal numSerieCertificado As String, ByVal flujoEntrada() As Byte, ByRef flujoSalida() As Byte) As Integer
        Try
            ' On a lookup exception BuscarCertificado returns Nothing, and its message is replaced
            ' here by the not-found text.
            Dim Cert As X509Certificate2 = BuscarCertificado(numSerieCertificado)
            If (Cert Is Nothing) Then
                szEx = Excepciones(2)
                Return 2
            End If
            ' Crear el contenido que se va a proteger
            Dim Contenido As New ContentInfo(flujoEntrada)
            ' Incluir el destinatario
            Dim destinatario As New CmsRecipient(Cert)
            ' Crear el sobre con EnvelopedCms
            Dim SobreSeguro As New EnvelopedCms(Contenido)
            ' Cifrar los datos
            SobreSeguro.Encrypt(destinatario)
            ' Obtener los datos cifrados
            flujoSalida = SobreSeguro.Encode()
        Catch ex As Exception
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Encriptar los datos con la clave púbica del certificado
    ''' </summary>
    ''' <param name="numSerieCertificado">Número de serie del certificado cuya clave pública se usará en la encriptación</param>
    ''' <param name="flujoEntrada">Datos a encriptar. El flujo se mentendra abierto tras la llamada si necesidad de reposicionar el puntero</param>
    ''' <param name="flujoSalida">Datos encriptados obtenidos</param>
    ''' <returns>0 si todo es correcto, 2 si no se encuentra el certificado especificado o 500 si ocurrió alguna excepción no controlada</returns>
    Public Function EncriptarDatos(ByVal numSerieCertificado As String, ByVal flujoEntrada As Stream, ByRef flujoSalida As Stream) As Integer
        ' AddressOf picks the byte-array overload because it is the one matching the _TipoConSerie
        ' signature.
        Return convertirFlujoABytes(flujoEntrada, flujoSalida, numSerieCertificado, AddressOf Me.EncriptarDatos)
    End Function
    ''' <summary>
    ''' Desencriptar los datos con la clave pprivada del certificado
    ''' </summary>
    ''' <param name="flujoEntrada">Datos a desencriptar</param>
    ''' <param name="flujoSalida">Datos desencriptados obtenidos</param>
    ''' <returns>0 si todo es correcto o 500 si ocurrió alguna excepción no controlada</returns>
    Public Function DesEncriptarDatos(ByVal flujoEntrada() As Byte, ByRef flujoSalida() As Byte) As Integer
        Try
            Dim SobreSeguro As New EnvelopedCms()
            ' Cargar el contenido cifrado
            SobreSeguro.Decode(flujoEntrada)
            ' Descifrar los datos. Primer destinatario, buscado en el almacén personal, que se pasa
            ' explícito: Mono vacía la colección del almacén al cerrarlo y Decrypt no lo encontraría.
            Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadOnly)
            Try
                SobreSeguro.Decrypt(SobreSeguro.RecipientInfos(0), store.Certificates)
            Finally
                store.Close()
            End Try
            flujoSalida = SobreSeguro.ContentInfo.Content
        Catch ex As Exception
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Desencriptar los datos con la clave pprivada del certificado
    ''' </summary>
    ''' <param name="flujoEntrada">Datos a desencriptar</param>
    ''' <param name="flujoSalida">Datos desencriptados obtenidos</param>
    ''' <returns>0 si todo es correcto o 500 si ocurrió alguna excepción no controlada</returns>
    Public Function DesEncriptarDatos(ByVal flujoEntrada As Stream, ByRef flujoSalida As Stream) As Integer
        Return convertirFlujoABytes(flujoEntrada, flujoSalida, , , AddressOf Me.DesEncriptarDatos)
    End Function
    ''' <summary>
    ''' Firma los datos con el certificado cuyo número de serie se ha especificado
    ''' </summary>
    ''' <param name="numSerieCertificado">Número de serie del certificado usado para firmar</param>
    ''' <param name="flujoEntrada">Datos a firmar</param>
    ''' <param name="flujoSalida">Datos firmados</param>
    ''' <returns>0 si todo es OK, 2 si no se encuentra el certificado indicado y 500 si se prodruco alguna excepcion no controlada</returns>
    Public Function FirmarDatos(ByVal numSerieCertificado As String, ByVal flujoEntrada() As Byte, ByRef flujoSalida() As Byte) As Integer
        Try
            Dim Cert As X509Certificate2 = BuscarCertificado(numSerieCertificado)
            If (Cert Is Nothing) Then
                szEx = Excepciones(2)
                Return 2
            End If
            ' Hay que convertir el contenido a ContentInfo
            Dim ContenidoAFirmar As New ContentInfo(flujoEntrada)
            ' Crear el SignedCms
            Dim Firma As New SignedCms(ContenidoAFirmar)
            ' Crear el signatario CmsSigner y especificar el certificado
            Dim fdo As New CmsSigner(Cert)
            ' Firmar el mensaje
            Firma.ComputeSignature(fdo)
            ' Guardar  la firma
            flujoSalida = Firma.Encode()
        Catch ex As Exception
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Firma los datos con el certificado cuyo número de serie se ha especificado
    ''' </summary>
    ''' <param name="numSerieCertificado">Número de serie del certificado usado para firmar</param>
    ''' <param name="flujoEntrada">Datos a firmar. El flujo se mentendra abierto tras la llamada si necesidad de reposicionar el puntero</param>
    ''' <param name="flujoSalida">Datos firmados</param>
    ''' <returns>0 si todo es OK, 2 si no se encuentra el certificado indicado y 500 si se prodruco alguna excepcion no controlada</returns>
    Public Function FirmarDatos(ByVal numSerieCertificado As String, ByVal flujoEntrada As Stream, ByRef flujoSalida As Stream) As Integer
        Return convertirFlujoABytes(flujoEntrada, flujoSalida, numSerieCertificado, AddressOf Me.FirmarDatos)
    End Function
    ''' <summary>
    ''' Verifica que los datos estan firmados correctamente
    ''' </summary>
    ''' <param name="flujoEntrada">Datos a verificar</param>
    ''' <param name="Correcta">Si son correctos. En caso que error sera False</param>
    ''' <returns>0 OK y 500 si se prodruco alguna excepcion no controlada</returns>
    Public Function VerificarFirma(ByVal flujoEntrada() As Byte, ByRef Correcta As Boolean) As Integer
        Try
            Dim SignedCms As New SignedCms()
            SignedCms.Decode(flujoEntrada)
            ' With verifySignatureOnly False, the signer certificate chain is validated as well,
            ' so a correct signature from an expired or untrusted certificate still counts as
            ' invalid.
            SignedCms.CheckSignature(verifySignatureOnly:=False)
        Catch ex As CryptographicException
            Correcta = False
            Return 0
        Catch ex As Exception
            szEx = ex.Message
            Return 500
        End Try
        Correcta = True
        Return 0
    End Function
    ''' <summary>
    ''' Verifica que los datos estan firmados correctamente
    ''' </summary>
    ''' <param name="flujoEntrada">Datos a verificar. El flujo se mentendra abierto tras la llamada si necesidad de reposicionar el puntero</param>
    ''' <param name="Correcta">Si son correctos. En caso que error sera False</param>
    ''' <returns>0 OK y 500 si se prodruco alguna excepcion no controlada</returns>
    Public Function VerificarFirma(ByVal flujoEntrada As Stream, ByRef Correcta As Boolean) As Integer
        ' The empty positions skip numSerie, funcionConSerie and funcionSinSerie. Correcta is passed ByRef, so
        ' the result set by the callee reaches the caller.
        Return convertirFlujoABytes(flujoEntrada, Nothing, , , , Correcta, AddressOf Me.VerificarFirma)
    End Function

    ''' <summary>
    ''' Extrae los datos de la firma tras verificarla
    ''' </summary>
    ''' <param name="flujoEntrada">Datos a extraer</param>
    ''' <param name="flujoSalida">Datos sin firmar</param>
    ''' <returns>0 OK, 3 si la firma es incorrecta y 500 si se prodruco alguna excepcion no controlada</returns>
    Public Function ExtraerDatosFirmados(ByVal flujoEntrada() As Byte, ByREF flujoSalida() As byte) as Integer
        Try
            Dim SignedCms As New SignedCms()
            ' Decode sits outside the inner Try, so malformed input reaches the outer Catch and
            ' returns 500, not 3.
            SignedCms.Decode(flujoEntrada)
            Try
                SignedCms.CheckSignature(verifySignatureOnly:=False)
            Catch ex As CryptographicException
                szEx = Excepciones(3)
                Return 3
            End Try
            flujoSalida = SignedCms.ContentInfo.Content
        Catch ex As Exception
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Extrae los datos de la firma tras verificarla
    ''' </summary>
    ''' <param name="flujoEntrada">Datos a extraer</param>
    ''' <param name="flujoSalida">Datos sin firmar</param>
    ''' <returns>0 OK, 3 si la firma es incorrecta y 500 si se prodruco alguna excepcion no controlada</returns>
    Public Function ExtraerDatosFirmados(ByVal flujoEntrada As Stream, ByRef flujoSalida As Stream) As Integer
        Return convertirFlujoABytes(flujoEntrada, flujoSalida, , , AddressOf Me.ExtraerDatosFirmados)
    End Function

    Private Function BuscarCertificado(ByVal numSerie As String) As X509Certificate2
        Dim store As X509Store
        Try
            store = New X509Store(StoreName.My, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadOnly)
            ' validOnly True hides expired or untrusted certificates, so signing or encrypting
            ' with them returns 2.
            Dim searchResult = store.Certificates.Find(findtype:=X509FindType.FindBySerialNumber, findvalue:=numSerie, validOnly:=True)
            If (searchResult.Count > 0) Then
                Return searchResult(0)
            End If
        Catch ex As Exception
            szEx = ex.Message
        Finally
            store.Close()
        End Try
        Return Nothing
    End Function

    Private Function BuscarCertificadoIncluidosNoValidos(ByVal numSerie As String) As X509Certificate2
        Dim store As X509Store
        Try
            store = New X509Store(StoreName.My, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadOnly)
            Dim searchResult = store.Certificates.Find(findtype:=X509FindType.FindBySerialNumber, findvalue:=numSerie, validOnly:=False)
            If (searchResult.Count > 0) Then
                Return searchResult(0)
            End If
        Catch ex As Exception
            szEx = ex.Message
        Finally
            store.Close()
        End Try
        Return Nothing
    End Function
    Private Function convertirFlujoABytes(ByVal flujoEntrada As Stream, ByRef flujosalida As Stream, Optional ByVal numSerie As String = Nothing,
                                        Optional ByVal funcionConSerie As _TipoConSerie = Nothing, Optional ByVal funcionSinSerie As _TipoSinSerie = Nothing,
                                        Optional ByRef bCorreccion As Boolean = False, Optional ByVal funcionVerificar As _TipoVerificar = Nothing)
        Dim arEntrada() As Byte = New Byte(0) {}
        Dim arSalida() As Byte
        Dim arResultado() As Byte
        Dim l As Integer
        Try
            ' Reads from the current position to the end, one byte per call, growing arSalida by
            ' one element each time. For 3 bytes, l goes 0, 1, 2 and the array ends with length 3.
            ' For an empty stream, arSalida stays Nothing and is passed on as Nothing.
            While flujoEntrada.Read(arEntrada, 0, 1) <> 0
                If (arSalida IsNot Nothing) Then
                    l += 1
                Else
                    l = 0
                End If
                ReDim Preserve arSalida(l)
                arSalida(l) = arEntrada(0)
            End While
            Dim iRes As Integer
            ' Exactly one delegate is expected. They are tried in this order, and when the first
            ' two are Nothing, funcionVerificar is called.
            If (funcionConSerie IsNot Nothing) Then
                iRes = funcionConSerie(numSerie, arSalida, arResultado)
            ElseIf funcionSinSerie IsNot Nothing Then
                iRes = funcionSinSerie(arSalida, arResultado)
            Else
                iRes = funcionVerificar(arSalida, bCorreccion)
            End If
            ' A nonzero code from the callee is passed on unchanged and nothing is written to the
            ' output stream.
            If (iRes > 0) Then
                Return iRes
            End If
            ' The verification path produces no bytes, so flujosalida may be Nothing there. Output
            ' is written at the stream's current position and is not rewound.
            If (arResultado IsNot Nothing) Then
                flujosalida.Write(arResultado, 0, arResultado.Length)
            End If
        Catch ex As Exception
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Verifica si el cetificado esta caducado
    ''' </summary>
    ''' <param name="cert">Certificado x509 que se desae validar.</param>
    ''' <param name="caducado">flag que indica si el certificado esta o no caducado.</param>
    ''' <returns>0. Todo ok. 500 Se produjo un error al intentar validar el certificado.</returns>
    Public Function CertificadoCaducadoX509(ByVal cert As X509Certificate2, ByRef caducado As Boolean) As Integer
        Try
            ' GetExpirationDateString gives local time as text in the current culture, and
            ' Date.Parse reads it with the same culture.
            Dim dateString As String = cert.GetExpirationDateString 'Obtenemos la fecha como cadena.
            Dim certFechaExp As Date = Date.Parse(dateString) 'Parseamos la fecha en formato dia/mes/año.

            'Comparamos fechas. Devuelve 1 en el caso de que la fecha pasada por parametro sea mayor que la fecha actual
            ',0 si son iguales, y menos 1 si la fecha pasada por parametro es menor.
            'Si la fecha actual es menor (-1) es que el certificado aun no esta caducado.
            Dim fComparadoBaja = Date.Compare(Date.Now, certFechaExp)
            ' Now equal to the expiration instant counts as expired.
            If fComparadoBaja >= 0 Then
                caducado = True
            Else
                caducado = False
            End If
        Catch ex As Exception
            szEx = ex.Message
            Return 500
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Verifica si el cetificado esta caducado
    ''' </summary>
    ''' <param name="numeroDeSerieDelCertificado">Numero de serie del certificado que se desea validar.</param>
    ''' <param name="caducado">flag que indica si el certificado esta o no caducado.</param>
    ''' <returns>0. Todo ok. 500 Se produjo un error al intentar validar el certificado.</returns>
    Public Function CertificadoCaducadoNumeroSerie(ByVal numeroDeSerieDelCertificado As String, ByRef caducado As Boolean) As Integer
        ' Searches without validity filtering, because the valid-only search would never find an
        ' expired certificate to report as expired.
        Dim certificado As X509Certificate2 = BuscarCertificadoIncluidosNoValidos(numeroDeSerieDelCertificado)
        If IsNothing(certificado) Then
            szEx = "No se ha encontrado en el almacén de certificados el certificado con el número de serie: " & numeroDeSerieDelCertificado
            ' A missing certificate is reported as 500 with its own message, not as 2.
            Return 500
        Else
            Return CertificadoCaducadoX509(certificado, caducado)
        End If
    End Function

    ''' <summary>
    ''' Verifica si el cetificado esta caducado
    ''' </summary>
    ''' <param name="archivoDelCertificado">Ruta hacia el certificado que se desea validar.</param>
    ''' <param name="caducado">flag que indica si el certificado esta o no caducado.</param>
    ''' <returns>0. Todo ok. 500 Se produjo un error al intentar validar el certificado.</returns>
    Public Function CertificadoCaducadoArchivo(ByVal archivoDelCertificado As String, ByRef caducado As Boolean) As Integer
        Dim result As Integer
        Try
            ' A password-protected PFX cannot be opened this way and ends as 500.
            Dim cert As New X509Certificate2(archivoDelCertificado)
            result = CertificadoCaducadoX509(cert, caducado)
        Catch ex As Exception
            szEx = ex.Message
            result = 500
        End Try
        Return result
    End Function
End Class
