' Partial CUserFact members that gate features on the licensed product name, set up the OCR
' engine, read verified tax periods from per-account XML index files, open the closed-periods form
' on its own STA thread, and sign or upload PDFs. Signing goes either through the local SignPdf
' component, driven by the shared Configuracion settings and instance flags such as Homologado and
' MetaENI, or through a REST service. Each REST call first posts to /login and then sends the file
' with a "user token" Authorization header. Errors are mostly reported through m_UltimaExcepcion
' or a 500 status rather than thrown, so callers read them after a False or 500 result.
Option Strict Off
Option Explicit On
Imports ValneRo
Imports PririLia
Imports LorroRa
Imports System.Runtime.InteropServices
Imports BelraFen
Imports TorneTra
Imports System.IO
Imports System.Windows.Forms
Imports DalteRix
Imports ObneRel
Imports FenbeNia
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows.Forms.Application
Imports PrileZo
Imports ntnEditIMageControl.WPF
Imports NtnUtlPDF.PDF
Imports System.Security.Cryptography
Imports System.Xml
Imports NtnRESTClientComponent.RESTClient
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports DigiFactIn.DatosAInterpretar
Imports System.Net
Imports System.Net.Security
Imports System.Threading
Imports RestSharp

Namespace DLLCOM

    Partial Public Class CUserFact

#Region "Metodos disponibles en programación"

        ''' <summary>
        ''' Método que sirve para detectar los datos de proveedor, tipo de documento, periodo tributario y tipo de IVA de una factura, aplicando una
        ''' plantilla determinada.
        ''' </summary>
        ''' <param name="rutaFactura">La ruta del pdf - imagen a analizar</param>
        ''' <param name="rutaPlantilla">La ruta de la plantilla a aplicar</param>
        ''' <param name="proveedor">El NIF del proveedor al que tiene que pertenecer la plantilla</param>
        ''' <param name="tipo">Fisica o Juridica dependiendo de lo que corresponda a la plantila a aplicar</param>
        ''' <param name="periodo">Mensual o Trimestral dependiendo de lo que corresponda a la plantilla a aplicar</param>
        ''' <returns>Devuelve <code>false</code> si la licencia no es adecuada o no existe la factura o la plantilla, <code>true</code> en caso contrario.
        ''' La información de error se puede obtener con la propiedad <see cref="UltimaExcepcion"/></returns>
        Public Function DetectarDatosProveedorDesdePlantillaCarlos(ByVal rutaFactura As String, ByVal rutaPlantilla As String, ByVal proveedor As String, ByVal tipo As String, ByVal periodo As String) As Boolean Implements _CUserFact.DetectarDatosProveedorDesdePlantillaCarlos

            ' Product-name gate: on a mismatch it stores Excepciones(14) and returns False before
            ' the OCR engine or any file is touched.
            If nombreProducto <> "DigiFactIn" Then
                m_UltimaExcepcion = Excepciones(14)
                Return False
            End If

            ' The OCR factory is initialised before any template work, and the invoice path is
            ' written into the shared configuration, where it stays after this method returns.
            InstanciarMotorOcr() 'Instanciar la factoria de motores OCR
            m_Configuracion.EscanerAsociado = rutaFactura

            Dim resultado As Boolean = False
            Dim tipos = New ColTiposDocumentos()

            Dim prov As New CProveedor()
            prov.CambiarNIF(proveedor)
            Dim provs As New ColProveedores From {
                prov
            }

            Try
                QuararelLog.LogServidor("ENTRO LEER")
                Dim tDoc As New CTipoDocumento(C_FacturaCertificada)
                Dim plantilla As CPlantillaOCRSinInterfaz
                ' The template object is built from rutaPlantilla before the existence checks
                ' below, so its constructor receives the path whether or not the file exists.
                plantilla = New CPlantillaOCRSinInterfaz(rutaPlantilla, tDoc, prov)
                Dim per As CEmpresa.Persona
                ' Any tipo other than "Fisica" maps to Juridica, and further down any periodo
                ' other than "Mensual" maps to the quarterly value, so unexpected strings fall to
                ' the second option instead of failing.
                If tipo = "Fisica" Then per = CEmpresa.Persona.Fisica Else per = CEmpresa.Persona.Juridica
                Dim perio As CCuentaExplotacion.EPeriodoTributario
                If periodo = "Mensual" Then perio = CCuentaExplotacion.EPeriodoTributario.Mensual Else perio = CCuentaExplotacion.EPeriodoTributario.Trismestral
                Dim ce As New CCuentaExplotacion(per, perio, Nothing, Nothing)
                ' The missing-file checks return False from inside the Try; these two and the
                ' license gate are the only False results.
                If Not File.Exists(rutaFactura) Then Return resultado
                If Not File.Exists(rutaPlantilla) Then Return resultado
                Dim plantillaForm As New TemplateForm
                ' Loads the template's saved fields from the XML file; a malformed file throws and
                ' ends in the Catch below.
                plantillaForm.DeserializarDesdeXML(rutaPlantilla)
                QuararelLog.LogServidor("--Fin deserializar--")

                Dim antRuta As String = plantillaForm.RutaTIF
                QuararelLog.LogServidor("--existe ruta tif--")

            Catch ex As Exception
                ' The exception goes to the general log and, with any inner exception appended
                ' after a dashed separator, to the server log; nothing is rethrown.
                log(ex)
                QuararelLog.LogServidor(ex.ToString + " ------------------- " + If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, ""))
            End Try

            ' Both the normal path and the Catch path end here, so an exception during loading
            ' still yields True.
            Return True
        End Function


        ''' <summary>
        ''' Left-pads single-digit months to two characters, e.g. 7 gives "07" and 12 gives "12";
        ''' zero also takes the first branch and gives "00".
        ''' </summary>
        Public Function TratarMes(ByVal mes As Integer) As String Implements _CUserFact.TratarMes
            If mes < 10 Then
                Return "0" & mes
            Else
                Return mes.ToString
            End If
        End Function

#End Region


#Region "BBDD Digifactin"


        ''' <summary>
        ''' Devuelve un array con los períodos liquidados para la cuenta de explotación indicada como parámetro.
        ''' </summary>
        ''' <param name="cuentaExplotacion">Cuenta de explotación</param>
        ''' <returns>Array con los períodos liquidados o nothing si ha surgido algún error</returns>
        Public Shared Function ObtenerPeriodosCerrados(ByVal cuentaExplotacion As CCuentaExplotacion) As ColPeriodosLiquidacion
            ' Unlike the instance methods, a license mismatch here only logs and returns Nothing,
            ' whereas a missing index file returns an empty collection, so callers can tell the
            ' two cases apart.
            If nombreProducto <> "DigiFactIn" Then
                log("Licencia no adecuada para ejecutar esta función")
                Return Nothing
            End If

            Dim col As New ColPeriodosLiquidacion
            Dim xd As New XmlDocument
            Dim ruta As String = ""
            ' FacturasONotas = 1 selects the invoice index and any other value selects the notes
            ' index, both under Procesadas\<NIF>, e.g. Procesadas\B12345678\indPeriodos.xml.
            If m_Configuracion.FacturasONotas = 1 Then ruta = Path.Combine(Path.Combine(m_Configuracion.Procesadas, cuentaExplotacion.NIF), "indPeriodos.xml") Else ruta = Path.Combine(Path.Combine(m_Configuracion.Procesadas, cuentaExplotacion.NIF), "indPeriodosNotas.xml")
            ' A missing index means no period has been recorded yet, so an empty collection is
            ' returned rather than an error.
            If Not File.Exists(ruta) Then Return col
            xd.Load(ruta)

            ' Only PERIODO elements under PERIODOS directly below the root are scanned, and each
            ' one whose estado attribute equals EstadoPeriodo.Verificado is wrapped in a
            ' CPeriodoLiquidacion built from the node.
            For Each nodo As XmlNode In xd.DocumentElement.SelectNodes("PERIODOS/PERIODO")
                If nodo.Attributes("estado").Value = EstadoPeriodo.Verificado Then col.Add(New CPeriodoLiquidacion(nodo))
            Next
            Return col
        End Function


        ''' <summary>
        ''' Devuelve un array con los períodos liquidados para la cuenta de explotación indicada como parámetro.
        ''' </summary>
        ''' <param name="cuentaExplotacion">Cuenta de explotación</param>
        ''' <returns>Array con los períodos liquidados o nothing si ha surgido algún error</returns>
        Public Shared Function ObtenerPeriodosCerrados(ByVal cuentaExplotacion As String) As ColPeriodosLiquidacion
            ' Same lookup as the overload above, but the caller passes the NIF folder name
            ' directly instead of an account object.
            If nombreProducto <> "DigiFactIn" Then
                log("Licencia no adecuada para ejecutar esta función")
                Return Nothing
            End If

            Dim col As New ColPeriodosLiquidacion
            Dim xd As New XmlDocument
            Dim ruta As String = ""
            ' Folder choice mirrors the other overload: FacturasONotas = 1 uses indPeriodos.xml,
            ' anything else uses indPeriodosNotas.xml.
            If m_Configuracion.FacturasONotas = 1 Then ruta = Path.Combine(Path.Combine(m_Configuracion.Procesadas, cuentaExplotacion), "indPeriodos.xml") Else ruta = Path.Combine(Path.Combine(m_Configuracion.Procesadas, cuentaExplotacion), "indPeriodosNotas.xml")
            If Not File.Exists(ruta) Then Return col
            xd.Load(ruta)

            For Each nodo As XmlNode In xd.DocumentElement.SelectNodes("PERIODOS/PERIODO")
                If nodo.Attributes("estado").Value = EstadoPeriodo.Verificado Then col.Add(New CPeriodoLiquidacion(nodo))
            Next
            Return col
        End Function

#End Region

#Region "OCR"
        ''' <summary>
        ''' Shared, so any caller can prepare the OCR factory; with the wrong product it only logs
        ''' and returns without initialising anything.
        ''' </summary>
        Public Shared Sub InstanciarMotorOcr(Optional ByVal rutaTessdata As String = "")
            If Not nombreProducto = "DigiFactIn" Then
                log("Licencia no adecuada para ejecutar esta función")
            Else
                log("Instanciar Motor OCR")
                ' Initialisation runs only while the factory reports "-1" as its path, so a later
                ' call after a successful setup does nothing.
                If FactoriaOcr.ObtenerRutaFactoriaOcr = "-1" Then
                    Try
                        ' An explicit tessdata folder is used when given; otherwise the factory's
                        ' parameterless initialiser chooses its own location.
                        If Not String.IsNullOrEmpty(rutaTessdata) Then
                            FactoriaOcr.InitialiceOcr(rutaTessdata)
                        Else
                            FactoriaOcr.InitialiceOcr()
                        End If
                    Catch ex As Exception
                        ' If the first attempt throws, it retries once with a fixed web-server
                        ' tessdata folder; this second call has no handler, so its exception
                        ' reaches the caller.
                        FactoriaOcr.InitialiceOcr("C:\inetpub\wwwroot\tessdata")
                    End Try
                End If
            End If
        End Sub
#End Region

#Region "Mostrar Cuadros de Diálogo"

        Public Sub busquedaFacturas(ByVal NifCuentaExplotacion As String, ByVal NumeroDocumento As String, ByVal NifProveedor As String, ByVal TipoDocumento As String, ByVal PeriodoTributario As String, ByVal TipoIva As String, ByVal BaseImponible As Boolean, ByVal BaseImponibleDesde As String, ByVal BaseImponibleHasta As String, ByVal ImporteIva As Boolean, ByVal ImporteIvaDesde As String, ByVal ImporteIvaHasta As String, ByVal Fecha As Boolean, ByVal FechaDesde As String, ByVal FechaHasta As String, ByVal Total As Boolean, ByVal TotalDesde As String, ByVal TotalHasta As String, ByVal NRegistroIVA As String, ByRef ColResultados As ColResultados, ByVal UsuarioWeb As String)
            Dim bus As New CBuscador
            ' All filtering is done by CBuscador; the Boolean flags turn each Desde/Hasta range on
            ' or off, and matches come back through the ByRef ColResultados.
            bus.Buscar(NifCuentaExplotacion, NumeroDocumento, NifProveedor, TipoDocumento, PeriodoTributario, TipoIva, BaseImponible, BaseImponibleDesde, BaseImponibleHasta, ImporteIva, ImporteIvaDesde, ImporteIvaHasta, Fecha, FechaDesde, FechaHasta, Total, TotalDesde, TotalHasta, NRegistroIVA, ColResultados, Nothing, UsuarioWeb)
        End Sub




        Public Function MostrarFormGestionPeriodosCerrados(ByVal CuentaExplotacion As CCuentaExplotacion) As Boolean Implements _CUserFact.MostrarFormGestionPeriodosCerrados

            If nombreProducto <> "DigiFactIn" Then
                m_UltimaExcepcion = Excepciones(14)
                Return False
            End If

            ' A pending exit request blocks the form before the license is even checked, reporting
            ' Excepciones(9).
            If SalirDeDigiFactIn Then
                m_UltimaExcepcion = Excepciones(9)
                Return False
            End If

            Try

                m_UltimaExcepcion = ""

                If Not LicenciaCorrecta() Then
                    m_UltimaExcepcion = Excepciones(8)
                    Return False
                End If

                ' License levels of 8 or below set Excepciones(14) but return True without showing
                ' the form, so callers must also inspect m_UltimaExcepcion after a True result.
                If NivelLicencia <= 8 Then
                    m_UltimaExcepcion = Excepciones(14)
                    Return True
                End If

                ' With no account given, the call only goes on if a session account already
                ' exists; with one given, it becomes the session account, and if that assignment
                ' throws, the existing-account check is used as a fallback.
                If CuentaExplotacion Is Nothing Then
                    If Not ChequearSiTieneCuentaExplotacion() Then
                        m_UltimaExcepcion = Excepciones(1)
                        Return False
                    End If
                Else
                    Try
                        CuentaSesion = CuentaExplotacion
                    Catch
                        If Not ChequearSiTieneCuentaExplotacion() Then
                            m_UltimaExcepcion = Excepciones(1)
                            Return False
                        End If
                    End Try
                End If
                ' The form runs on its own STA thread because Windows Forms expects a
                ' single-threaded apartment, and Join blocks the caller until that thread's
                ' message loop ends, so the call behaves as a modal dialog.
                Dim t As New Threading.Thread(AddressOf HiloGestionPeriodosCerrados)
                t.IsBackground = True
                t.SetApartmentState(ApartmentState.STA)
                t.Start()
                t.Join()
                ' True is returned once the thread finishes, including when the thread refused to
                ' open the form because of the license block.
                Return True

            Catch ex As Exception
                log(ex)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Entry point of the STA thread started by MostrarFormGestionPeriodosCerrados; returning
        ''' early simply ends the thread and releases the caller's Join.
        ''' </summary>
        Private Sub HiloGestionPeriodosCerrados()
            If EstadoLicencia.DeboBloquearLaIUDePeriodosDeLiquidacion Then
                MessageBox.Show("Su licencia no permite abrir el formulario de períodos de liquidación tributaria", "Control de licencia", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return

            End If

            ' The waiting indicator is shown before the form is built, so loading the periods does
            ' not leave the user with no feedback.
            ComenzarEsperaPlain("Cargando contenido...")

            Dim frm As New FrmGestionPeriodosCerrados
            ' Application.Run starts a message loop on this thread that lasts until the form
            ' closes.
            Run(frm)
        End Sub

#End Region
#Region "Rutinas demandadas por los anteriores métodos"
        ''' <summary>
        ''' Builds a d/m/yyyy string with no zero padding, e.g. "5/3/2024", taking the day from the
        ''' input and letting configured AnyoCurso and MesCurso override year and month.
        ''' </summary>
        Private Shared Function comprobarFecha(ByVal fecha As String) As String
            Dim ano, mes, dia As String
            ' In Visual Basic a Nothing string equals "", so Nothing also takes the Else branch
            ' that uses today's date.
            If fecha <> "" Then
                Dim date1 As Date
                ' DateTime.Parse uses the current culture, so the same text can yield a different
                ' day and month on machines with other regional settings.
                date1 = System.DateTime.Parse(fecha)

                ano = date1.Year.ToString
                mes = date1.Month.ToString
                dia = date1.Day.ToString

                ' AnyoCurso -1 means the current year; 0 keeps the parsed year but rewrites
                ' centuries above 20, e.g. 3024 becomes "2024" while 1998 stays; any other value
                ' is used as the year itself.
                If m_Configuracion.AnyoCurso = -1 Then
                    ano = DateTime.Now.Year.ToString
                ElseIf m_Configuracion.AnyoCurso = 0 Then
                    If Integer.Parse(ano.Substring(0, 2)) > 20 Then ano = "20" & ano.Substring(2, 2)
                Else
                    ano = m_Configuracion.AnyoCurso.ToString
                End If
                ' MesCurso follows the same convention: -1 uses the current month, 0 keeps the
                ' parsed month, any other value replaces it.
                If m_Configuracion.MesCurso = -1 Then
                    mes = DateTime.Now.Month.ToString
                ElseIf m_Configuracion.MesCurso = 0 Then
                Else
                    mes = m_Configuracion.MesCurso.ToString
                End If
            Else
                dia = DateTime.Now.Day.ToString
                ' With no input date, both 0 and -1 mean today's year and month, and only other
                ' configured values override them.
                If m_Configuracion.AnyoCurso <> 0 And m_Configuracion.AnyoCurso <> -1 Then ano = m_Configuracion.AnyoCurso.ToString Else ano = DateTime.Now.Year.ToString
                If m_Configuracion.MesCurso <> 0 And m_Configuracion.MesCurso <> -1 Then mes = m_Configuracion.MesCurso.ToString Else mes = DateTime.Now.Month.ToString
            End If

            fecha = dia & "/" & mes & "/" & ano
            Return fecha
        End Function

#End Region

#Region "Metodos de firma"
        ''' <summary>
        ''' Uploads a PDF to the REST service in two requests, login then /saveDocument, and reports
        ''' the outcome as a WebApiResponse; most failures are caught and turned into status 500
        ''' with the exception text.
        ''' </summary>
        Public Function SubirArchivoWebapi(rutaPDF As String, Optional carpetaServidor As String = "", Optional ArchivoServidor As String = "") As WebApiResponse Implements _CUserFact.SubirArchivoWebapi
            Dim response As New WebApiResponse
            Try

                If Not LicenciaCorrecta() Then
                    m_UltimaExcepcion = Excepciones(8)
                    response.StatusCode = 500
                    response.Message = m_UltimaExcepcion
                    Return response
                End If

                Dim urlService As String
                Dim client As RestClient
                Dim request As RestRequest
                Dim response1 As RestResponse
                Dim jobj As JObject
                Dim resp As String

                urlService = OpcionesSubirWebApi.URlService
                client = New RestClient(New Uri(urlService))
                ' This sets the protocol for the whole process, so it also applies to every later
                ' ServicePointManager connection, not just this client.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                request = New RestRequest("/login", Method.Post)
                Dim username As Object = OpcionesSubirWebApi.USERSERVICE
                Dim password As Object = OpcionesSubirWebApi.PASSSERVICE


                ' The login response must be JSON holding auth_token and username; if it does not,
                ' parsing or the ToString call on a missing token throws and the Catch reports
                ' 500.
                request.AddParameter("username", CStr(username))
                request.AddParameter("client_id", "webapi.example")
                request.AddParameter("password", CStr(password))
                response1 = client.Execute(Of Object)(request)

                resp = response1.Content ' Raw content as string
                jobj = JObject.Parse(resp)
                Dim token = jobj.SelectToken("auth_token").ToString()
                Dim user = jobj.SelectToken("username").ToString()

                request = New RestRequest("/saveDocument", Method.Post)

                Dim fileBytes As Byte() = File.ReadAllBytes(rutaPDF)
                request.AddFile("UploadedImage", fileBytes, Path.GetFileName(rutaPDF))
                ' The "user" field is filled from carpetaServidor, and Folder and Filename are
                ' only sent when the caller supplies them.
                request.AddParameter("user", carpetaServidor)
                request.AddParameter("createtif", OpcionesSubirWebApi.CrearTifWebApi)
                If Not String.IsNullOrEmpty(carpetaServidor) Then
                    request.AddParameter("Folder", carpetaServidor)
                End If
                If Not String.IsNullOrEmpty(ArchivoServidor) Then
                    request.AddParameter("Filename", ArchivoServidor)
                End If
                ' The Authorization value is the login user name, a space and the token, e.g. "ana
                ' abc123".
                Dim token1 As String = user + " " + token
                request.AddHeader("Authorization", token1)
                response1 = client.Execute(Of Object)(request)
                ' Any non-OK status gets exactly one retry after a one-second pause; the result of
                ' that retry is used whatever its status.
                If response1.StatusCode <> HttpStatusCode.OK Then
                    Thread.Sleep(1000)
                    response1 = client.Execute(request)
                End If

                resp = response1.Content ' Raw content as string
                ' With Option Strict Off the response text is converted to Boolean, so
                ' "true"/"false" or numeric text work, while other text throws and ends as a 500.
                If resp Then
                    ' The local PDF and a same-named .TIF are deleted only after the service
                    ' confirms the upload and DELETEFILE is on.
                    If OpcionesSubirWebApi.DELETEFILE Then
                        If IO.File.Exists(rutaPDF) Then
                            IO.File.Delete(rutaPDF)
                        End If
                        If IO.File.Exists(IO.Path.ChangeExtension(rutaPDF, "TIF")) Then
                            IO.File.Delete(IO.Path.ChangeExtension(rutaPDF, "TIF"))
                        End If
                    End If
                    ' A False body leaves the response at its initial values, with no message.
                    response.StatusCode = 200
                    response.Message = "Archivo subido correctamente."
                End If
            Catch ex As Exception

                m_UltimaExcepcion = ex.Message
                response.StatusCode = 500
                response.Message = m_UltimaExcepcion
            End Try

            Return response
        End Function

        ''' <summary>
        ''' Sends a PDF to the service's signing endpoint using the same login-then-post sequence as
        ''' the upload method, but without the license check; on success the message carries the
        ''' destination folder returned by the service.
        ''' </summary>
        Public Function FirmarArchivoWebapi(rutaPDF As String, Optional carpetaServidor As String = "", Optional ArchivoServidor As String = "") As WebApiResponse Implements _CUserFact.FirmarArchivoWebapi
            Dim response As New WebApiResponse
            Try


                Dim urlService As String
                Dim client As RestClient
                Dim request As RestRequest
                Dim response1 As RestResponse
                Dim jobj As JObject
                Dim resp As String

                urlService = OpcionesSubirWebApi.URlService
                client = New RestClient(New Uri(urlService))
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                request = New RestRequest("/login", Method.Post)
                ' Login uses the same configured credentials and client id as the upload method,
                ' and the token and user name are read from the JSON reply in the same way.
                request.AddParameter("username", OpcionesSubirWebApi.USERSERVICE)
                request.AddParameter("client_id", "webapi.example")
                request.AddParameter("password", OpcionesSubirWebApi.PASSSERVICE)
                response1 = client.Execute(request)

                resp = response1.Content ' Raw content as string
                jobj = JObject.Parse(resp)
                Dim token = jobj.SelectToken("auth_token").ToString()
                Dim user = jobj.SelectToken("username").ToString()

                request = New RestRequest("/api/signcertified", Method.Post)

                Dim fileBytes As Byte() = File.ReadAllBytes(rutaPDF)
                request.AddFile("UploadedImage", fileBytes, Path.GetFileName(rutaPDF))
                request.AddParameter("User", user)
                ' The signing request always asks for PDF/A and names the certificate held in
                ' OpcionesSubirWebApi.
                request.AddParameter("pdfa", True)
                request.AddParameter("certificate", OpcionesSubirWebApi.CERTIFICATE)
                request.AddParameter("creartif", OpcionesSubirWebApi.CrearTifWebApi)
                If Not String.IsNullOrEmpty(carpetaServidor) Then
                    request.AddParameter("Folder", carpetaServidor)
                End If
                ' A local name prefixed "FC_" overrides any caller-supplied ArchivoServidor;
                ' Replace removes every "FC_", e.g. FC_2024_FC_7.pdf becomes "2024_7".
                If Path.GetFileNameWithoutExtension(rutaPDF).StartsWith("FC_") Then
                    ArchivoServidor = (Path.GetFileNameWithoutExtension(rutaPDF)).Replace("FC_", "")
                End If
                If Not String.IsNullOrEmpty(ArchivoServidor) Then
                    request.AddParameter("name", ArchivoServidor)
                End If

                Dim token1 As String = user + " " + token
                request.AddHeader("Authorization", token1)
                response1 = client.Execute(request)
                ' Same single retry after one second as the upload method.
                If response1.StatusCode <> HttpStatusCode.OK Then
                    Thread.Sleep(1000)
                    response1 = client.Execute(request)
                End If

                ' The reply is deserialized without a type, so the keys statusCode, Message and
                ' folder are read late-bound; an empty or non-JSON reply throws and ends as a 500.
                Dim responsePing = JsonConvert.DeserializeObject(response1.Content)
                response.StatusCode = responsePing("statusCode")
                response.Message = responsePing("Message")
                If CInt(responsePing("statusCode")) = 200 Then
                    ' The returned folder is trimmed, and local deletion happens only when it is
                    ' non-empty and DELETEFILE is set.
                    Dim carpetaDestino As Object = responsePing("folder").ToString.Trim
                    If Not String.IsNullOrEmpty(carpetaDestino) Then
                        If OpcionesSubirWebApi.DELETEFILE Then
                            If IO.File.Exists(rutaPDF) Then
                                IO.File.Delete(rutaPDF)
                            End If
                            ' The second delete targets the same name with a .PDF extension, e.g.
                            ' for scan.tif it removes scan.PDF next to it.
                            Dim pdf As String = IO.Path.ChangeExtension(rutaPDF, "PDF")
                            If IO.File.Exists(pdf) Then
                                IO.File.Delete(pdf)
                            End If
                        End If
                    End If
                    ' On success the caller receives the destination folder here in place of the
                    ' service's Message.
                    response.Message = carpetaDestino
                End If
            Catch ex As Exception

                m_UltimaExcepcion = ex.Message
                response.StatusCode = 500
                response.Message = m_UltimaExcepcion
            End Try

            Return response
        End Function

        ''' <summary>
        ''' Firma el documento PDF con los datos guardados en la configuración: Certificado y SHA a utilizar,
        ''' si se cifra o no el documento y los parámetros de cifrado, etc.
        ''' El resultado se guardará en el parámetro <paramref name="rutaDestinoPdf"/>
        ''' </summary>
        ''' <param name="pdf">Ruta del documento PDF original</param>
        ''' <param name="pdfpass">Contraseña del PDF Original, <code>Nothing</code> si no está protegido (un PDF protegido no puede ser firmado)</param>
        ''' <param name="rutaDestinoPdf">Ruta donde se debe grabar el PDF firmado</param>
        ''' <param name="firmaVisible"><code>true</code> si se debe hacer visible la firma, <code>false</code> en caso contrario</param>
        ''' <returns><code>true</code> en caso de todo OK, <code>false</code> en caso contrario</returns>
        Public Function FirmarPdf(ByVal pdf As String, ByVal pdfpass As String, ByVal rutaDestinoPdf As String, ByVal firmaVisible As Boolean) As Boolean Implements _CUserFact.FirmarPdf
            ' Homologado is reset to False on the instance before delegating to the byte overload,
            ' so it stays False for later calls until set again.
            Dim stream As Byte() = File.ReadAllBytes(pdf)
            Homologado = False
            Return FirmarPdf(stream, pdfpass, rutaDestinoPdf, firmaVisible)
        End Function

        ''' <summary>
        ''' Firma el documento PDF con los datos guardados en la configuración: Certificado y SHA a utilizar,
        ''' si se cifra o no el documento y los parámetros de cifrado, etc.
        ''' El resultado se guardará en el parámetro <paramref name="rutaDestinoPdf"/>
        ''' </summary>
        ''' <param name="pdf">Stream con el documento PDF original</param>
        ''' <param name="pdfpass">Contraseña del PDF Original, <code>Nothing</code> si no está protegido (un PDF protegido no puede ser firmado)</param>
        ''' <param name="rutaDestinoPdf">Ruta donde se debe grabar el PDF firmado</param>
        ''' <param name="firmaVisible"><code>true</code> si se debe hacer visible la firma, <code>false</code> en caso contrario</param>
        ''' <returns><code>true</code> en caso de todo OK, <code>false</code> en caso contrario</returns>
        Public Function FirmarPdf(ByVal pdf As Stream, ByVal pdfpass As String, ByVal rutaDestinoPdf As String, ByVal firmaVisible As Boolean) As Boolean Implements _CUserFact.FirmarPdf

            ' Unlike the byte overload, this version adds no ENI metadata, always passes False in
            ' that position, and does not copy the component's lastError into m_UltimaExcepcion.
            Dim sfp As New GalreTec.SignPdf
            ' The signing component is given the current license identifiers before use, and the
            ' image resolution is copied from this instance.
            sfp.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)
            sfp.metadatosObligatoriosHomologacionDigiFactIn = Homologado
            sfp.ResolucionImagenes = Me.ResolucionImagenesPDF
            ' Every signing choice (certificate, hash, encryption passwords, timestamp server,
            ' signature rectangle, image) comes from the shared Configuracion; only the password,
            ' destination and visibility come from the caller. The final argument is inverted, so
            ' OmitirTIFF = True turns that option off.
            Dim resultado As Boolean = sfp.SignPDF(pdf, pdfpass, True, Configuracion.Certificado, Configuracion.PdfSha, rutaDestinoPdf, "PDF", Configuracion.TextoPersonalizadoFirmaVisible, Configuracion.TextoPersonalizado, Configuracion.ConvertirPdftoPdfA, False, Configuracion.PdfEncriptar, Configuracion.PdfEncriptarContrasenaPropetario,
                                        Configuracion.PdfEncriptarContrasenaUsuario, firmaVisible, Configuracion.PdfAddMetadatos, False, Configuracion.PaginaDondeDibujarFirmaPrimeraPagina, Configuracion.SelladoTiempo, Configuracion.WebSelladoTiempo,
                                        Configuracion.UserSelladoTiempo, Configuracion.PasSelladoTiempo, Configuracion.IncluirInformacionVisibleFirmaTodasPaginas, Configuracion.PosicionTamanorectanguloFirmaPersonalizado,
                                        Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenaHorizontal, Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenadaVertical,
                                        Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho, Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAlto, False, 0, Configuracion.ImagenFirmaPath, Not CBool(Configuracion.OmitirTIFF))

            Return resultado
        End Function

        Public Function FirmarPdf(ByVal pdf As Byte(), ByVal pdfpass As String, ByVal rutaDestinoPdf As String, ByVal firmaVisible As Boolean) As Boolean Implements _CUserFact.FirmarPdf
            Dim sfp As New GalreTec.SignPdf
            sfp.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)
            sfp.metadatosObligatoriosHomologacionDigiFactIn = Homologado
            ' With MetaENI set, the caller's firmaVisible is replaced by the configured value, and
            ' the organ and document-type values are added as ENI metadata before signing.
            If MetaENI Then
                firmaVisible = Configuracion.HacerfirmaVisible
                sfp.ENI_Metadata.Add(MetaENIOrgano)
                sfp.ENI_Metadata.Add(MetaENITipoDocumental)
            End If

            sfp.ResolucionImagenes = Me.ResolucionImagenesPDF

            Dim resultado As Boolean = sfp.SignPDF(pdf, pdfpass, True, Configuracion.Certificado, Configuracion.PdfSha, rutaDestinoPdf,
                                                   "PDF", Configuracion.TextoPersonalizadoFirmaVisible, Configuracion.TextoPersonalizado,
                                                   Configuracion.ConvertirPdftoPdfA, False, Configuracion.PdfEncriptar, Configuracion.PdfEncriptarContrasenaPropetario,
                                                   Configuracion.PdfEncriptarContrasenaUsuario, firmaVisible, Configuracion.PdfAddMetadatos, MetaENI, Configuracion.PaginaDondeDibujarFirmaPrimeraPagina,
                                                   Configuracion.SelladoTiempo, Configuracion.WebSelladoTiempo,
                                                   Configuracion.UserSelladoTiempo, Configuracion.PasSelladoTiempo, Configuracion.IncluirInformacionVisibleFirmaTodasPaginas,
                                                   Configuracion.PosicionTamanorectanguloFirmaPersonalizado,
                                                   Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenaHorizontal, Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenadaVertical,
                                                   Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho, Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAlto, False, 0,
                                                   Configuracion.ImagenFirmaPath, Not CBool(Configuracion.OmitirTIFF))

            ' The component's last error is copied even when signing succeeds, so
            ' m_UltimaExcepcion always reflects this call.
            Me.m_UltimaExcepcion = sfp.lastError
            Return resultado
        End Function

        ''' <summary>
        ''' Convierte una imagen a un PDF. La imagen se puede proporcionar como <b>stream</b>, o como 
        ''' <b>ruta de archivo</b>. Los formatos de archivos soportados son JPG, TIFF, BMP y PNG.
        ''' </summary>
        ''' <param name="fileToConvert">Ruta del archivo</param>
        ''' <returns>Array de bytes con el PDF resultante</returns>
        Public Function ConvertirImagenAPdf(ByVal fileToConvert As String, ByVal extensionArchivo As String) As Byte() Implements _CUserFact.ConvertirImagenAPdf
            ' Any failure, including a missing file or one too large for an in-memory buffer,
            ' returns Nothing instead of throwing.
            Try
                Dim ms As New IO.MemoryStream()

                Using fs As FileStream = File.OpenRead(fileToConvert)
                    ' The file is copied straight into the MemoryStream's buffer after SetLength,
                    ' so the stream's Position stays at 0 and the Stream overload reads it from
                    ' the start.
                    ms.SetLength(fs.Length)
                    fs.Read(ms.GetBuffer(), 0, fs.Length)
                End Using

                Return Me.ConvertirImagenAPdf(ms, extensionArchivo)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function


#End Region

    End Class

End Namespace
