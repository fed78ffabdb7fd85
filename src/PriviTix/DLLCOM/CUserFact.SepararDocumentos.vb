Imports System.Xml
Imports System.IO
Imports System.Web
Imports Newtonsoft.Json
Imports GalreTec
Imports FTPControl.CConexion
Imports System.Xml.Serialization
Imports RestSharp
Imports System.Net
Imports MeltaVel
Imports BelraFen
Imports FreeImageAPI
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Namespace DLLCOM
Partial Public Class CUserFact

    ''' <summary>
    ''' Any exception is logged and turned into Nothing, so callers must test the result for Nothing
    ''' rather than catch.
    ''' </summary>
    Public Function ConvertirImagenAPdf(fileToConvert As System.IO.Stream, ByVal extensionArchivo As String) As Byte() Implements _CUserFact.ConvertirImagenAPdf
        Try
            Dim pdfnet As New RalraNix.PdfNet
            Dim securepdf As New PrileZo.SecureDoc
            pdfnet.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
            ' The result is passed straight through SecurePDF, so the value tested below is the
            ' secured output. The empty second argument leaves that optional parameter at its
            ' default.
            Dim bytes() As Byte = securepdf.SecurePDF(pdfnet.ConvertirImagenAPDF(fileToConvert,, extensionArchivo))

            ' Only a Nothing result triggers the SignPdf fallback. An exception in the first
            ' attempt jumps to the Catch, so the fallback never runs in that case.
            If IsNothing(bytes) Then
                Dim sign As New GalreTec.SignPdf
                sign.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
                bytes = securepdf.SecurePDF(sign.ConvertirImagenAPdf(fileToConvert))
            End If

            Return bytes
        Catch ex As Exception
            Log("Error al convertir Imagen: " & ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the SignPdf result, using the compression type from Configuracion.TipoCompresionTif.
    ''' Any exception is logged and ends in the False below.
    ''' </summary>
    Public Function CrearTifDesdePdf(ByVal sourcePDF As String, ByVal outputPath As String, Optional password As String = "") As Boolean Implements _CUserFact.CrearTifDesdePdf
        Try
            Dim signpdf As New SignPdf
            signpdf.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
            Return signpdf.crearTifDesdePDF(sourcePDF, outputPath, password, Configuracion.TipoCompresionTif)
        Catch ex As Exception
            Log("Error al convertir Tif a PDF: " & ex.Message)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Returns True whenever PorCodigoDeBarras comes back. There is no Try, so failures reach the
    ''' caller as exceptions. The expected barcode type, search location and pattern are read from
    ''' ObtenerConfiguracionCodigoDeBarras.Obtener.
    ''' </summary>
    Public Function SepararDocumentoPorCodigodeBarras(ByVal rutaImagen As String, ByVal firmar As Boolean, eliminarArchivoOrigen As Boolean, tipoDocumento As String, ENI As Boolean, ENIOrgano As SignPdf.MetadatosENI, ENITipoDocumental As SignPdf.MetadatosENI, Optional MetadataAdicional As List(Of String) = Nothing) As Boolean Implements _CUserFact.SepararDocumentoPorCodigodeBarras
        Dim sep As New MeltaVel.Separador
        sep.Certificado = Configuracion.Certificado

        ' Picks the output folder. For example, tipoDocumento "Facturas" with NoProcesadas "C:\NP"
        ' gives "C:\NP\Facturas". An empty tipoDocumento with rutaImagen "C:\scan\lote.pdf" gives
        ' "C:\scan".
        Dim bDirTD As Boolean = Not String.IsNullOrEmpty(tipoDocumento)

        If (bDirTD) Then
            sep.DirectorioLote = IO.Path.Combine(Configuracion.NoProcesadas, tipoDocumento)
        Else
            sep.DirectorioLote = IO.Path.GetDirectoryName(rutaImagen)
        End If


        sep.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
        sep.PorCodigoDeBarras(rutaImagen, ObtenerConfiguracionCodigoDeBarras.Obtener.TipoCodigoEsperado, ObtenerConfiguracionCodigoDeBarras.Obtener.LocalizacionBusqueda, ObtenerConfiguracionCodigoDeBarras.Obtener.ExpresionRegular, firmar, asignarParametrosFirma(), eliminarArchivoOrigen, ENI, ENIOrgano, ENITipoDocumental, MetadataAdicional)

        Return True
    End Function
    ''' <summary>
    ''' Decodes the bytes as a single image with FreeImage and returns the text read by
    ''' LeerCodigoDeBarras. This overload skips the licence check and has no Try, so decoding errors
    ''' reach the caller.
    ''' </summary>
    Public Function SepararDocumentoPorCodigodeBarras(documento As Byte()) As String Implements _CUserFact.SepararDocumentoPorCodigodeBarras
        Dim nRet As String
        Dim codigosBarras = New ValneRo.CodigosDeBarras
        ' The settings are built here, not read from ObtenerConfiguracionCodigoDeBarras, so saved
        ' barcode settings do not affect this overload. The search covers the whole document.
        Dim cSeparador = New ValneRo.ConfiguracionSeparacionPorCodigoDeBarras() With {
            .ExpresionRegular = "",
            .LocalizacionBusqueda = ValneRo.LocalizacionCodigoDeBarras.TodoElDocumento,
            .TipoCodigoEsperado = ValneRo.FormatosCodigoBarras.None
        }
        Using ms As New MemoryStream(documento)
            ' The Finally releases the FreeImage handle even if reading throws. The Using disposes
            ' the Bitmap first, so the managed copy is gone before Unload runs.
            Dim fib As Object = FreeImage.LoadFromStream(ms)
            Try
                Using b As Bitmap = FreeImage.GetBitmap(fib)
                    nRet = codigosBarras.LeerCodigoDeBarras(b, cSeparador)
                End Using
            Finally
                FreeImage.Unload(fib)
            End Try
        End Using

        Return nRet
    End Function
    ''' <summary>
    ''' The caller keeps ownership of memImage, which is not disposed here, unlike the
    ''' page-separator stream overload.
    ''' </summary>
    Public Function SepararDocumentoPorCodigodeBarras(memImage As MemoryStream, ByVal firmar As Boolean, certificate As String, folder As String) As List(Of String) Implements _CUserFact.SepararDocumentoPorCodigodeBarras
        Dim aRutas As New List(Of String)
        Dim sep As New MeltaVel.Separador
        sep.Certificado = certificate
        sep.DirectorioLote = folder

        sep.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
        aRutas = sep.PorCodigoDeBarras(memImage, ObtenerConfiguracionCodigoDeBarras.Obtener.TipoCodigoEsperado, ObtenerConfiguracionCodigoDeBarras.Obtener.LocalizacionBusqueda, ObtenerConfiguracionCodigoDeBarras.Obtener.ExpresionRegular, firmar, asignarParametrosFirma())
        ' Only paths that exist on disk count. For example, three returned paths with one file
        ' missing raise the digitization count by 2.
        For Each r In aRutas
            If IO.File.Exists(r) Then
                incrementarDigitalizaciones(1)
            End If
        Next
        Return aRutas
    End Function
    ''' <summary>
    ''' caras arrives as a String here but as an Integer in the stream overload. The result is
    ''' always True if no exception escapes.
    ''' </summary>
    Public Function SepararDocumentoPorPaginaSeparadora(ByVal rutaImagen As String, ByVal firmar As Boolean, eliminarArchivoOrigen As Boolean, ByVal caras As String, tipoDocumento As String, ENI As Boolean, ENIOrgano As SignPdf.MetadatosENI, ENITipoDocumental As SignPdf.MetadatosENI, Optional MetadataAdicional As List(Of String) = Nothing) As Boolean Implements _CUserFact.SepararDocumentoPorPaginaSeparadora
        Dim sep As New MeltaVel.Separador
        sep.Certificado = Configuracion.Certificado

        If (Not String.IsNullOrEmpty(tipoDocumento)) Then
            sep.DirectorioLote = IO.Path.Combine(Configuracion.NoProcesadas, tipoDocumento)
        Else
            sep.DirectorioLote = IO.Path.GetDirectoryName(rutaImagen)
        End If

        sep.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
        Dim aRutas = sep.PorPaginaSeparadora(rutaImagen, firmar, asignarParametrosFirma(), eliminarArchivoOrigen, caras, ENI, ENIOrgano, ENITipoDocumental, MetadataAdicional)
        ' File.Delete does not throw when the file is already gone, so this runs without error
        ' even if the separator already removed rutaImagen after receiving the same flag.
        If eliminarArchivoOrigen Then
            IO.File.Delete(rutaImagen)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Disposes imageStream just before returning, so the caller must not use the stream after a
    ''' successful call.
    ''' </summary>
    Public Function SepararDocumentoPorPaginaSeparadora(ByVal imageStream As System.IO.MemoryStream, filename As String, ByVal firmar As Boolean, caras As Integer, certificate As String, folder As String) As List(Of String) Implements _CUserFact.SepararDocumentoPorPaginaSeparadora
        Dim aRutas As New List(Of String)
        Dim sep As New MeltaVel.Separador
        sep.Certificado = certificate
        sep.DirectorioLote = folder

        sep.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
        aRutas = sep.PorPaginaSeparadora(imageStream, filename, caras, firmar, asignarParametrosFirma())
        For Each r In aRutas
            If IO.File.Exists(r) Then
                incrementarDigitalizaciones(1)
            End If
        Next
        imageStream.Dispose()
        Return aRutas
    End Function
    ''' <summary>
    ''' Takes no firmar flag and always passes True in the position just before
    ''' asignarParametrosFirma(), unlike the barcode and separator overloads. num is forwarded
    ''' unchanged.
    ''' </summary>
    Public Function SepararDocumentoPorNumeroPaginas(ByVal rutaImagen As String, ByVal num As Integer, eliminarArchivoOrigen As Boolean, tipoDocumento As String, ENI As Boolean, ENIOrgano As SignPdf.MetadatosENI, ENITipoDocumental As SignPdf.MetadatosENI, Optional MetadataAdicional As List(Of String) = Nothing) As Boolean Implements _CUserFact.SepararDocumentoPorNumeroPaginas
        Dim sep As New MeltaVel.Separador
        sep.Certificado = Configuracion.Certificado

        If (Not String.IsNullOrEmpty(tipoDocumento)) Then
            sep.DirectorioLote = IO.Path.Combine(Configuracion.NoProcesadas, tipoDocumento)
        Else
            sep.DirectorioLote = IO.Path.GetDirectoryName(rutaImagen)
        End If

        sep.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
        Dim aRutas = sep.PorNumeroDePaginas(rutaImagen, num, True, asignarParametrosFirma(), eliminarArchivoOrigen, ENI, ENIOrgano, ENITipoDocumental, MetadataAdicional)

        Return True
    End Function
    ''' <summary>
    ''' Errors are logged with the "SeparadorDocumentos" prefix rather than thrown. If the split
    ''' itself fails, the caller gets the fresh empty list.
    ''' </summary>
    Public Function SepararDocumentoPorNumeroPaginas(ByVal msImagen As System.IO.MemoryStream, ByVal num As Integer, eliminarArchivoOrigen As Boolean, certSerial As String, folder As String, Optional fileExtension As String = "", Optional filename As String = "") As List(Of String) Implements _CUserFact.SepararDocumentoPorNumeroPaginas
        Dim aRutas As New List(Of String)
        Dim sep As New MeltaVel.Separador
        Try
            sep.Certificado = certSerial
            sep.DirectorioLote = folder
            ' filename is set on the separator before the split because this overload receives
            ' only a stream, not a path.
            sep.RutaImagen = filename
            sep.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
            aRutas = sep.PorNumeroDePaginas(msImagen, num, True, asignarParametrosFirma())
            For Each r In aRutas
                If IO.File.Exists(r) Then
                    incrementarDigitalizaciones(1)
                End If
            Next
        Catch ex As Exception
            Log($"SeparadorDocumentos: {ex.Message}")
        End Try
        Return aRutas
    End Function
    ''' <summary>
    ''' Delegates to ControlLicencia, which fills mensaje through the ByRef parameter.
    ''' </summary>
    Public Shared Function ObtenerLicencia(ByRef mensaje As String) As Boolean
        Return ControlLicencia.comprobarActualizacionCondiciones(mensaje)
    End Function
    ''' <summary>
    ''' Copies the current EstadoLicencia figures and NivelLicencia into a DatosLicencia and returns
    ''' them as JSON. Returns Nothing if any read or the serialization throws.
    ''' </summary>
    Public Function GetDatosLicencia() As String Implements _CUserFact.GetDatosLicencia
        Try
            Dim dtos As New DatosLicencia
            dtos.LimiteDocumentos = EstadoLicencia.MaxDocumentos
            dtos.FechaCaducidad = EstadoLicencia.FechaCaducidad
            dtos.FechaAlta = EstadoLicencia.FechaAltaServicio
            dtos.MaxNumeroDias = EstadoLicencia.MaxNumeroDias
            dtos.DeboInformar = EstadoLicencia.DeboInformarEstadoPrograma
            dtos.Registrados = EstadoLicencia.DocsRegistrados
            dtos.Digitalizados = EstadoLicencia.DocsDigitalizados
            dtos.Tipo = NivelLicencia
            Return JsonConvert.SerializeObject(dtos)
        Catch ex As Exception
            Log("Datos Licencia: " & ex.Message)
            Return Nothing
        End Try
    End Function
    Public Function GetDataLicenseHotFolder() As String() Implements _CUserFact.GetDataLicenseHotFolder
        ' In VB the 1 is the upper bound, so the array has two slots: the hot-folder setting at
        ' index 0 and the maximum connected devices at index 1, both as text.
        Dim dataHF(1) As String
        dataHF(0) = EstadoLicencia.HotFolder.ToString
        dataHF(1) = EstadoLicencia.MaxDispositivosConectados.ToString

        Return dataHF
    End Function
    ''' <summary>
    ''' Returns the auth_token field from a 200 response and "" for any other status. Connection
    ''' errors and unparsable bodies are not caught. SelectToken yields Nothing for an absent field,
    ''' so a 200 body without auth_token throws on ToString.
    ''' </summary>
    Public Shared Function LoginWebApi(urlWebApi As String, userWebApi As String, pass As String) As String
        Dim MyBaseUrl = urlWebApi
        Using client As New RestClient(New Uri(MyBaseUrl))
        ' ServicePointManager is process-wide, so this forces TLS 1.2 for every later connection
        ' in the process, not just this client.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Dim request As New RestRequest("/login") With {.Method = Method.Post}
        ' With a POST request, GetOrPost parameters are sent as form fields in the body, not in
        ' the URL.
        request.AddParameter("username", userWebApi, ParameterType.GetOrPost)
        request.AddParameter("client_id", "YOUR_CLIENT_ID", ParameterType.GetOrPost)
        request.AddParameter("password", pass, ParameterType.GetOrPost)
        Dim response As RestResponse
        response = client.Execute(request)
        If response.StatusCode = HttpStatusCode.OK Then
            Dim respuesta As String = response.Content
            Dim responseJson = Newtonsoft.Json.Linq.JObject.Parse(respuesta)
            Dim auth = responseJson.SelectToken("auth_token").ToString
            Dim usr = responseJson.SelectToken("username").ToString
            Return auth
        Else
            Return ""
        End If
        End Using
    End Function
    ''' <summary>
    ''' Returns an empty list, not Nothing, when the status is not 200. Transport errors propagate.
    ''' </summary>
    Public Shared Function CertificatesWebApi(urlWebApi As String, userWebApi As String, auth As String) As List(Of CertificateWebApi)
        Dim MyBaseUrl = urlWebApi
        Dim certificates As New List(Of CertificateWebApi)
        Using client As New RestClient(New Uri(MyBaseUrl))
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Dim request As New RestRequest("/api/certificates") With {.Method = Method.Get}
        ' The header is the user name, a space, then the token. For example, user "svc" and token
        ' "abc" send "svc abc".
        request.AddHeader("authorization", $"{userWebApi} {auth}")
        Dim response As RestResponse
        response = client.Execute(request)
        If response.StatusCode = HttpStatusCode.OK Then
            Dim respuesta As String = response.Content
            certificates = JsonConvert.DeserializeObject(Of List(Of CertificateWebApi))(respuesta)
        End If
        End Using
        Return certificates
    End Function
    ''' <summary>
    ''' Loads six XML dictionaries, returning False if any fails to load. It then walks the
    ''' invoice's collections index by index, trying fixed checks in order and stopping at the first
    ''' hit. If nothing hits, it falls back to a vote over NifsCandidatos. A CIF hit sets Proveedor,
    ''' while a dictionary hit only records the matched kind and value in DatoProvEncontrado.
    ''' </summary>
    Public Function LocalizarProveedor(ByVal datosFactura As BelraFen.clsDatosFacturas) As Boolean Implements _CUserFact.LocalizarProveedor
        Try
            Try
                Dim indice As Integer = 0
                Dim maxElementos As Integer = 0
                Dim colecciones() As String = {"colCCC", "colCIF", "colEmail", "colFrasesDescriptivas", "colNombresProveed", "colTelefonos", "colTelefonosCIF", "colWEB"}
                Dim xmlTelefonos As New XmlDocument
                Dim xmlNombres As New XmlDocument
                Dim xmlCCCs As New XmlDocument
                Dim xmlEmails As New XmlDocument
                Dim xmlFrases As New XmlDocument
                Dim xmlWebs As New XmlDocument

                If Not CargarDicTelefonos(xmlTelefonos) Then Return False
                If Not CargarDicNombres(xmlNombres) Then Return False
                If Not CargarDicCCCS(xmlCCCs) Then Return False
                If Not CargarDicFrases(xmlFrases) Then Return False
                If Not CargarDicWebs(xmlWebs) Then Return False
                If Not CargarDicEmails(xmlEmails) Then Return False

                ' Candidates left by earlier calls are dropped here, so the vote after the loop
                ' sees only what this call leaves in NifsCandidatos.
                NifsCandidatos = Nothing
                CuentaExplotacion = CuentasExplotacion.First

                ' Only properties named in colecciones are measured, and maxElementos ends as the
                ' largest Count. For example, colCIF with 2 items and colEmail with 3 gives 3
                ' passes.
                For Each propiedad As System.Reflection.PropertyInfo In datosFactura.GetType().GetProperties()
                    For Each nombreCol As String In colecciones
                        If propiedad.Name = nombreCol Then
                            If propiedad.GetValue(datosFactura, Nothing).Count > maxElementos Then maxElementos = propiedad.GetValue(datosFactura, Nothing).Count
                        End If
                    Next
                Next

                ' Items are read with Item(indice) starting at 1. Each block checks "Not Count <
                ' indice" first, so a shorter collection is skipped once it runs out; at index 3,
                ' a 2-item colCIF is skipped.
                For indice = 1 To maxElementos
                    ' A CIF equal to the first operating account's own NIF is ignored, so that
                    ' account is never chosen as its own supplier. Comparisons ignore case and
                    ' surrounding spaces.
                    If Not datosFactura.colCIF.Count < indice Then
                        If CuentasExplotacion.First.NIF IsNot Nothing Then
                            If datosFactura.colCIF.Item(indice).ToLower.Trim <> CuentasExplotacion.First.NIF.ToLower.Trim Then
                                ' Session suppliers take precedence. m_Proveedores is searched
                                ' only when ProveedoresSesion is Nothing, and any supplier in
                                ' ListaNegraProveedores is skipped in both lists.
                                If ProveedoresSesion IsNot Nothing Then
                                    For Each prov As CProveedor In ProveedoresSesion
                                        If (ListaNegraProveedores Is Nothing OrElse Not ListaNegraProveedores.Contains(prov)) AndAlso prov.NIF.ToLower.Trim = datosFactura.colCIF.Item(indice).ToLower.Trim Then
                                            Proveedor = prov
                                            Return True
                                        End If
                                    Next
                                ElseIf m_Proveedores IsNot Nothing Then
                                    For Each prov As CProveedor In m_Proveedores
                                        If (ListaNegraProveedores Is Nothing OrElse Not ListaNegraProveedores.Contains(prov)) AndAlso prov.NIF.ToLower.Trim = datosFactura.colCIF.Item(indice).ToLower.Trim Then
                                            Proveedor = prov
                                            Return True
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If

                    If Not datosFactura.colTelefonosCIF.Count < indice Then
                        If CuentasExplotacion.First.NIF IsNot Nothing AndAlso datosFactura.colTelefonosCIF.Item(indice).ToLower.Trim <> CuentasExplotacion.First.NIF.ToLower.Trim Then
                            If ProveedoresSesion IsNot Nothing Then
                                For Each prov As CProveedor In ProveedoresSesion
                                    ' The supplier NIF loses its first character before
                                    ' comparison. For example, NIF "B12345678" becomes "12345678"
                                    ' and matches a colTelefonosCIF value of "12345678".
                                    If (ListaNegraProveedores Is Nothing OrElse Not ListaNegraProveedores.Contains(prov)) AndAlso prov.NIF.ToLower.Trim.Substring(1) = datosFactura.colTelefonosCIF.Item(indice).ToLower.Trim Then
                                        Proveedor = prov
                                        Return True
                                    End If
                                Next
                            ElseIf m_Proveedores IsNot Nothing Then
                                For Each prov As CProveedor In m_Proveedores
                                    If (ListaNegraProveedores Is Nothing OrElse Not ListaNegraProveedores.Contains(prov)) AndAlso prov.NIF.ToLower.Trim.Substring(1) = datosFactura.colTelefonosCIF.Item(indice).ToLower.Trim Then
                                        Proveedor = prov
                                        Return True
                                    End If
                                Next
                            End If
                        End If
                    End If

                    If Not datosFactura.colNombresProveed.Count < indice Then
                        ' Names equal to the account name, ignoring case, outer spaces and commas,
                        ' are skipped. For example, "Acme, S.L." and "acme s.l." count as equal.
                        If datosFactura.colNombresProveed.Item(indice).ToLower.Trim.Replace(",", "") <> CuentasExplotacion.First.Nombre.ToLower.Trim.Replace(",", "") Then
                            If ProveedoresSesion IsNot Nothing Then
                                For Each prov As CProveedor In ProveedoresSesion
                                Next
                            ElseIf m_Proveedores IsNot Nothing Then
                                For Each prov As CProveedor In m_Proveedores
                                Next
                            End If
                            ' A dictionary hit returns True without touching Proveedor. Callers
                            ' must read DatoProvEncontrado to learn which dictionary matched and
                            ' with what value.
                            If LocalizarEnDicXML(xmlNombres, "NOMBRE", datosFactura.colNombresProveed.Item(indice)) Then
                                DatoProvEncontrado.diccionario = EAcepcionAutoProv.Nombre
                                DatoProvEncontrado.valor = datosFactura.colNombresProveed.Item(indice)
                                Return True
                            End If
                        End If
                    End If

                    ' Within one index, the order is CIF, phone-CIF, name, phone, CCC, email, web,
                    ' phrase. Across indexes, lower indexes win: a phone match at index 1 beats a
                    ' CIF match at index 2.
                    If Not datosFactura.colTelefonos.Count < indice Then
                        If LocalizarEnDicXML(xmlTelefonos, "TELEFONO", datosFactura.colTelefonos.Item(indice)) Then
                            DatoProvEncontrado.diccionario = EAcepcionAutoProv.Telefono
                            DatoProvEncontrado.valor = datosFactura.colTelefonos.Item(indice)
                            Return True
                        End If
                    End If

                    If Not datosFactura.colCCC.Count < indice Then
                        If LocalizarEnDicXML(xmlCCCs, "CCC", datosFactura.colCCC.Item(indice)) Then
                            DatoProvEncontrado.diccionario = EAcepcionAutoProv.CCC
                            DatoProvEncontrado.valor = datosFactura.colCCC.Item(indice)
                            Return True
                        End If
                    End If

                    If Not datosFactura.colEmail.Count < indice Then
                        If LocalizarEnDicXML(xmlEmails, "EMAIL", datosFactura.colEmail.Item(indice)) Then
                            DatoProvEncontrado.diccionario = EAcepcionAutoProv.Email
                            DatoProvEncontrado.valor = datosFactura.colEmail.Item(indice)
                            Return True
                        End If
                    End If

                    If Not datosFactura.colWEB.Count < indice Then
                        If LocalizarEnDicXML(xmlWebs, "WEB", datosFactura.colWEB.Item(indice)) Then
                            DatoProvEncontrado.diccionario = EAcepcionAutoProv.Web
                            DatoProvEncontrado.valor = datosFactura.colWEB.Item(indice)
                            Return True
                        End If
                    End If

                    If Not datosFactura.colFrasesDescriptivas.Count < indice Then
                        If LocalizarEnDicXML(xmlFrases, "FRASE", datosFactura.colFrasesDescriptivas.Item(indice)) Then
                            DatoProvEncontrado.diccionario = EAcepcionAutoProv.Frase
                            DatoProvEncontrado.valor = datosFactura.colFrasesDescriptivas.Item(indice)
                            Return True
                        End If
                    End If
                Next

                ' Picks the candidate with the highest rep, but a tie at the top blocks any
                ' choice. For example, reps 2,5,3 choose position 1. Reps 5,5 tie. Reps 2,2,4
                ' clear the earlier tie when 4 arrives. A first candidate with rep 0 sets empate,
                ' because 0 equals the starting maxRep.
                If NifsCandidatos IsNot Nothing AndAlso NifsCandidatos.Length > 0 Then
                    Dim empate As Boolean
                    Dim maxRep As UShort = 0
                    Dim posicion As Integer = 0
                    Dim posicionMax As Integer = -1
                    For Each candidato As SNifCandidato In NifsCandidatos
                        If candidato.rep > maxRep Then
                            empate = False
                            maxRep = candidato.rep
                            posicionMax = posicion
                        ElseIf candidato.rep = maxRep Then
                            empate = True
                        End If
                        posicion += 1
                    Next
                    If Not empate Then
                        If ProveedoresSesion IsNot Nothing Then
                            ' The winner's nif is used as the key into the same list that the loop
                            ' searched. Proveedor is reassigned only when it differs, and success
                            ' requires the lookup to yield a supplier.
                            If Proveedor Is Nothing OrElse Proveedor IsNot ProveedoresSesion.Item(NifsCandidatos(posicionMax).nif) Then
                                Proveedor = ProveedoresSesion.Item(NifsCandidatos(posicionMax).nif)
                            End If
                        Else
                            If Proveedor Is Nothing OrElse Proveedor IsNot m_Proveedores.Item(NifsCandidatos(posicionMax).nif) Then
                                Proveedor = m_Proveedores.Item(NifsCandidatos(posicionMax).nif)
                            End If
                        End If
                        If Proveedor IsNot Nothing Then Return True
                    End If
                End If
            Catch ex As Exception
                Log(ex)
            Finally
                ' Runs on every exit from the inner block, including the early Return statements,
                ' so bContinuaAutoOCR is always False afterwards.
                bContinuaAutoOCR = False
            End Try
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        ' Reached when nothing matched, when the vote tied or found no supplier, or after a logged
        ' exception.
        Return False
    End Function

End Class
End Namespace
