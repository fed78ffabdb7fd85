' Sets up the CUserFact object and runs its hot-folder PDF pipeline. The constructor loads
' configuration, checks the license and the per-workstation control files, may unlock them from a
' one-time restore file, and reports program status online, showing message boxes instead of
' throwing. ProcesarArchivoHotFolder takes a PDF as bytes, works out the output path and ENI
' metadata, then either signs or secures it as one document or splits it into several through
' MeltaVel.Separador, and EnvioWebapiPDF sends a resulting file to the web API. The MetaENI flag
' and the MetaENIOrgano/MetaENITipoDocumental fields are set first and read by every later signing
' or splitting step. Failures are reported through m_UltimaExcepcion, with an empty list or a
' non-200 code as the result.
Imports System.Xml
Imports System.IO
Namespace DLLCOM
Partial Public Class CUserFact
    Private ocrfinis As Int32 = 0

    ''' <summary>
    ''' Messages are picked by position. Index 0 is success, and the constructor uses index 9 when
    ''' the exit flag is set and index 8 when the license check fails, so reordering entries changes
    ''' those messages.
    ''' </summary>
    Private Excepciones() As String = {"Éxito", "Acción cancelada por el usuario", "No se ha podido sincronizar el equipo con el Real Observatorio de la Armada", "El Mes introducido no es correcto", "El Año introducido no es correcto", "No se ha encontrado periodo de liquidación para la fecha indicada", "La imagen del documento contable debe tener al menos una resolución de 200PPP", "No se han encontrado periodos de liquidación", "No se tiene licencia correcta", "La Configuración o Base de Datos de DigiFactIn es inaccesible", "La ruta del archivo introducido no existe", "No se ha introducido ruta de archivo", "El archivo introducido no tiene esquema (XSD) válido", "No se ha localizado el documento en DigiFactIn", "Licencia no adecuada para ejecutar esta función", "No se tiene instalado Adobe Reader", "Alguno de los documentos no se ha importado, debido a un Error.", "El archivo XML introducido no contiene ningún documento"}
    Private waitFlag As Boolean = True
    Private Homologado As Boolean = True
    ''' <summary>
    ''' Set on each call of ProcesarArchivoHotFolder and passed to FirmarPdf and to every Separador
    ''' call, so it must be assigned before any signing or splitting starts.
    ''' </summary>
    Private MetaENI As Boolean = False
    ''' <summary>
    ''' Default image resolution. ProcesarArchivoHotFolder overwrites it on every call with the
    ''' caller's value rounded to two decimals.
    ''' </summary>
    Private ResolucionImagenesPDF As Single = 200
    ''' <summary>
    ''' Constructor de la clase CUserFact
    ''' </summary>
    ''' <param name="nombreProductoPedido">DigiFactIn o DigiFactIn Pyme</param>
    ''' <remarks>Se cargarán los parámetros necesarios para el uso de la aplicación y se comprobar la fecha de desbloqueo de la licencia</remarks>
    Public Sub New(ByVal nombreProductoPedido As String)
        ' Every exception below is logged and shown in a message box rather than rethrown, so the
        ' object is still created even when the license or configuration is bad.
        Try
            FreeImageAPI.FreeImageHelper.Instance()
            M_Global.bMostrarMensajes = MostrarMensajes
            QuararelLog.LogServidor("Inicio PriviTix")
            My.Application.ChangeCulture("es-ES")

            cargarConfiguracionGestorPlugins()


            ' The three OCR option fields are taken from the freshly loaded configuration at this
            ' point.
            m_Configuracion = New CConfiguracion
            opcUsarOCRCognitivo = m_Configuracion.UtilizarOCRcognitivo
            opcUsarFormRecognition = m_Configuracion.UtilizarOCRFormRecognizer
            opcGetConceptosFormRecognition = m_Configuracion.GetConceptosOCRFormRecognizer
            QuararelLog.LogServidor("Cambiar Lenguaje PriviTix")
            ' Checked before the license, so no license or control-file work happens while the
            ' flag is set. InformarEstadoPrograma sets this same flag when the status server
            ' cannot be reached.
            If SalirDeDigiFactIn Then 'Debido a que se está actualizando, y no se debe permitir su uso
                m_UltimaExcepcion = Excepciones(9)
                MsgBox(m_UltimaExcepcion, MsgBoxStyle.Critical)
                Exit Sub
            End If
            QuararelLog.LogServidor("Comprobar Salida de PriviTix")

            m_UltimaExcepcion = ""
            nombreProducto = nombreProductoPedido
            If Not LicenciaCorrecta() Then
                m_UltimaExcepcion = Excepciones(8)
                MsgBox(m_UltimaExcepcion, MsgBoxStyle.Critical)
                Exit Sub
            End If

            QuararelLog.LogServidor("Comprobar cuentas PriviTix")
            'Cuentas Explotación
            If EstadoLicencia.LimiteCuentasExplotacionLite > 0 Then
                If numeroCuentasExplotacionEnXML() > EstadoLicencia.LimiteCuentasExplotacionLite Then
                    MsgBox("Tiene registradas un número mayor de cuentas de explotación que las permitidas en esta versión de DigiFactIn." + vbCrLf + "Solo se mostrarán las " & EstadoLicencia.LimiteCuentasExplotacionLite & " primeras cuentas de explotación.", MsgBoxStyle.Exclamation, "Se ha excedido el número máximo de cuentas de explotación")
                End If
            End If

            QuararelLog.LogServidor("Comprobar Estado del Programa PriviTix")

            ' Runs before unlocking and validation, so older control files get their database path
            ' and user recorded, or are blocked, before the license is judged.
            CompatibilidadSistemaBloqueoAnterior()
            Dim datos As New GestionLicencia.Datos
            datos.RutaProcesadas = Me.Configuracion.Procesadas
            ' A valid restore file unlocks the control files and replaces online validation for
            ' this start. ValidarLicencia is consulted only when no restore file applies, and a
            ' failed validation ends the constructor before the status report.
            If Not DesbloquearPorArchivo() Then
                Dim resultadoValidarLicencia = GestionLicencia.ValidarLicencia(datos)
                If Not resultadoValidarLicencia.Validado Then
                    Select Case resultadoValidarLicencia.Codigo
                        Case PrisaRo.Digifactin.CodigoBloqueo.LicenciaCaducada
                        Case PrisaRo.Digifactin.CodigoBloqueo.DocumentosExcedidos
                        Case Else
                    End Select
                    Exit Sub
                End If
            End If

            InformarEstadoPrograma(GestionLicencia.textoCodifFicControlLiteBD, M_Global.pathFicheroControlPorPuesto)

        Catch ex As Exception
            QuararelLog.LogServidor(ex.ToString)
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            ' Finally also runs after each Exit Sub above and after a caught exception.
            ' terminarEsperaPlain is therefore called whenever the license has a document limit,
            ' however the constructor ended.
            If EstadoLicencia.MaxDocumentos > 0 Then
                terminarEsperaPlain()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Returns True only when the restore file exists and CommFileReader recognises it. A throw
    ''' from IsRestoreFile counts as not recognised, and a missing or unrecognised file leaves all
    ''' control files untouched and returns False.
    ''' </summary>
    Private Function DesbloquearPorArchivo() As Boolean
        Dim strFickey As String = M_Global.pathFicheroRestoreControlPorPuesto
        Dim DesbloqueablePorArchivo As Boolean

        If System.IO.File.Exists(strFickey) Then
            Dim objHelper As New CommFileReader
            Dim soportado As Boolean = False
            Try
                soportado = objHelper.IsRestoreFile(strFickey)
            Catch ex As Exception

            End Try
            If soportado Then

                ' Unlocks the workstation control document, then writes the local control document
                ' to both the local and database-side control paths.
                desbloquearXmlControlPorPuesto(xmlFicControlPorPuesto, GestionLicencia.textoCodifFicControlLiteBD, M_Global.pathFicheroControlPorPuesto)
                desbloquearXmlControlLocal(xmlFicControlLiteLocal, GestionLicencia.textoCodifFicControlLiteBD, M_Global.pathFicheroControlLiteLocal)
                desbloquearXmlControlLocal(xmlFicControlLiteLocal, GestionLicencia.textoCodifFicControlLiteBD, M_Global.pathFicheroControlLiteBD)
                ' Deleting the restore file after unlocking makes it single-use; the next start
                ' falls back to ValidarLicencia.
                System.IO.File.Delete(strFickey)
                DesbloqueablePorArchivo = True
            End If
        End If
        Return DesbloqueablePorArchivo
    End Function
    ''' <summary>
    ''' En versiones anteriores, la primera vez que se ejecutaba DigiFactIn, no se guardaba en el Control por Puesto la Base de Datos y el Usuario.
    ''' Dado que puede dar problemas en el futuro no tener guardado en el Control por Puesto la Base de Datos y el Usuario, se actualiza en esta función.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CompatibilidadSistemaBloqueoAnterior()
        Dim numMaxDigitalizaciones_OKEY As Integer = 0
        Dim numMaxDigitalizaciones_FICHTEMP_OK As Integer = 0
        Dim NumeroDocumentosRegistradosAnno As XmlNode = Nothing
        Dim ficControlPorPuesto As String = pathFicheroControlPorPuesto()
        Dim textoCodifFicControl As String = ""
        Dim valorFechaActualControlPorPuesto As String = ""
        QuararelLog.LogServidor("Compatibilidad: Cargar Archivo Control PriviTix")
        ' Each of the three loads ends the method early when it fails. The compatibility update is
        ' attempted only when the workstation, local and database-side control files all load.
        If Not CargaXmlPuestoDeArchivoControl(xmlFicControlPorPuesto, ficControlPorPuesto, textoCodifFicControl, valorFechaActualControlPorPuesto) Then Exit Sub

        Dim ficControlLiteLocal As String = pathFicheroControlLiteLocal()
        Dim ficControlLiteBD As String = M_Global.pathFicheroControlLiteBD
        Dim textoCodifFicLite As String = ""
        Dim valorFechaActualFicControlLiteLocal As String = ""
        If Not cargaXmlDeArchivoControlLocal(xmlFicControlLiteLocal, ficControlLiteLocal, textoCodifFicLite, valorFechaActualFicControlLiteLocal, xmlFicControlLiteBD, ficControlLiteBD) Then Exit Sub

        Dim textoCodifFicLiteBD As String = ""
        Dim valorFechaActualFicControlLiteBD As String = ""
        If Not cargaXmlDeArchivoControlBD(xmlFicControlLiteBD, ficControlLiteBD, textoCodifFicLiteBD, valorFechaActualFicControlLiteBD, xmlFicControlLiteLocal, ficControlLiteLocal) Then Exit Sub

        If String.IsNullOrEmpty(xmlControlLiteLocal.CONTROLLITE.BASEDATOS.Ruta) Then 'Solo vamos a comprobar esto, si no se ha guardado correctamente la ruta base datos en el archivos de control local
            ' The two digitization counters come from the local control document. Any nonzero
            ' value with no stored database path is treated as altered control files and blocks:
            ' for example, OKEY 0 with FICHTEMP_OK 2 still blocks.
            numMaxDigitalizacionesRegistrosXmlControl(xmlFicControlLiteLocal, numMaxDigitalizaciones_OKEY, numMaxDigitalizaciones_FICHTEMP_OK)

            If numMaxDigitalizaciones_OKEY <> 0 OrElse numMaxDigitalizaciones_FICHTEMP_OK <> 0 Then
                bloqueoPorAlteracionArchivosControl(xmlFicControlLiteLocal, textoCodifFicLite, ficControlLiteLocal, ficControlLiteBD)
                Exit Sub
            Else

                Dim xmlFicControlLite As XmlDocument
                ' The control document is rebuilt by counting documents per year in the Procesadas
                ' folder. Its BASEDATOS ruta is set to the folder's identifier and its USUARIO id
                ' to the current user, and it is saved to both the local and database-side paths.
                ' Both nodes must already exist in the generated document, since their attributes
                ' are written directly.
                xmlFicControlLite = numeroDocumentosRegistDigitPorAnnoLite(Configuracion.Procesadas)

                NumeroDocumentosRegistradosAnno = xmlFicControlLite.DocumentElement.SelectSingleNode("BASEDATOS")
                NumeroDocumentosRegistradosAnno.Attributes("ruta").Value = ObtenerIDFicheroOCarpeta(Configuracion.Procesadas)
                Dim usuarioNode As XmlNode = xmlFicControlLite.DocumentElement.SelectSingleNode("USUARIO")
                usuarioNode.Attributes("id").Value = idUsuarioActual()
                guardarXmlEnArchivoControlLocalYDeBD(xmlFicControlLite, Nothing, ficControlLiteLocal, ficControlLiteBD)

            End If

        End If

    End Sub

    Private Sub InformarEstadoPrograma(ByVal textoCodifFicControlPorPuesto As String, ByVal ficControlPorPuesto As String)
        ' The whole check is skipped unless the license asks for status reporting. The server
        ' response and the connection result are handled separately, so an empty response still
        ' leads to the connection warning below.
        If EstadoLicencia.DeboInformarEstadoPrograma Then
            'Nuevo Mensaje
            QuararelLog.LogServidor("Comprobar proceso PriviTix")
            Dim objComunicacion As New MessageSender()
            Dim xmlResultado As String = ""
            Dim NoHaConectadoAinternet As Boolean = Not objComunicacion.ComunicationProcess(xmlResultado)

            If xmlResultado <> "" Then
                Dim xmlRespuestaWig As New XmlDocument
                xmlRespuestaWig.LoadXml(xmlResultado)

                Dim numeroMensaje As XmlNode = Nothing
                numeroMensaje = xmlFicControlPorPuesto.DocumentElement.SelectSingleNode("BLOQUEADO")
                Dim LicenciaConLimite As Boolean = EstadoLicencia.MaxDocumentos <> 0
                ' Both totals are compared with <=, so reaching the limit exactly already counts
                ' as exceeded. With MaxDocumentos 100, a server total of 100 scanned blocks the
                ' workstation control file.
                Dim ExcedidoLimiteScaneados As Boolean = EstadoLicencia.MaxDocumentos <= Integer.Parse(xmlRespuestaWig.DocumentElement.SelectSingleNode("totalEscaneados").InnerText)
                Dim ExcedidoLimiteIngresados As Boolean = EstadoLicencia.MaxDocumentos <= Integer.Parse(xmlRespuestaWig.DocumentElement.SelectSingleNode("totalRegistrados").InnerText)

                ' A limit of 0 means unlimited, so it never blocks here. In that case, or when
                ' under the limit, a workstation file marked BLOQUEADO valor "1" is unlocked
                ' again.
                If LicenciaConLimite AndAlso (ExcedidoLimiteScaneados Or ExcedidoLimiteIngresados) Then
                    bloqueoPornumeroDocumentosRegistDigitControlPorPuesto(xmlFicControlPorPuesto, textoCodifFicControlPorPuesto, ficControlPorPuesto)
                Else
                    If Not IsNothing(numeroMensaje) Then
                        If numeroMensaje.Attributes("valor").Value = "1" Then
                            desbloquearXmlControlPorPuesto(xmlFicControlPorPuesto, textoCodifFicControlPorPuesto, ficControlPorPuesto) 'Ya que ahora tenemos licencia
                        End If
                    End If
                End If

            End If

            ' Failing to reach the server shows a warning and sets the exit flag, which the
            ' constructor checks before any license work.
            If NoHaConectadoAinternet Then
                MsgBox("El programa necesita conectarse momentáneamente a internet para su correcto funcionamiento." + System.Environment.NewLine + "Conecte el equipo a internet y reinicie la aplicación.", MsgBoxStyle.Exclamation, "Conecte el equipo a internet y reinicie la aplicación")
                SalirDeDigiFactIn = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Certificate validation callback: it accepts a server certificate only when no SSL policy
    ''' errors were reported.
    ''' </summary>
    Private Shared Function callback(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function

    Public ReadOnly Property FirmarWebApi As Boolean Implements _CUserFact.FirmarWebApi
        Get
            ' Read from the current user's registry. A missing key or a missing value both end up
            ' as False through CBool.
            Return CBool(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "SIGN", False))
        End Get
    End Property

    Public ReadOnly Property SubirWebApi As Boolean Implements _CUserFact.SubirWebApi
        Get
            Return CBool(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "SENDSERVICE", False))
        End Get
    End Property
    Public ReadOnly Property ArchivosDigitalizados As String() Implements _CUserFact.ArchivosDigitalizados
        Get
            Return FacturasDigitalizadas
        End Get
    End Property

    Public ReadOnly Property OpcionesSubirWebApi As OpcionesSubidaWebApi Implements _CUserFact.OpcionesSubirWebApi
        Get
            ' Created on first access and then reused, so settings changed on the returned object
            ' persist for later calls on this instance.
            If _OpcionesSubirWebApi Is Nothing Then
                _OpcionesSubirWebApi = New OpcionesSubidaWebApi
            End If
            Return _OpcionesSubirWebApi
        End Get
    End Property
    ''' <summary>
    ''' Returns the written PDF paths, or an empty list on any failure, with the reason in
    ''' m_UltimaExcepcion prefixed by PdfDestino. Only the file name of PdfDestino is used to build
    ''' the output path.
    ''' </summary>
    Public Function ProcesarArchivoHotFolder(ByVal FilePDF() As Byte, ByVal Token As String, tipoDocumento As String, ByVal Separador As String, ByVal PwdEncrip As String, ByVal ResolucionImagenes As Single, ByVal PdfDestino As String, Optional ByVal carpetaDestino As String = "", Optional ByVal EniOrgano As String = "", Optional ByVal EniTipoDocumental As String = "", Optional ByVal AddColetillaPdfCertificado As Boolean = False) As List(Of String) Implements _CUserFact.ProcesarArchivoHotFolder
        Dim ListaArchivos As New List(Of String)
        Dim RutaPdfCertificado As String = ""
        Dim Resultado As New List(Of String)
        Try
            ' For example, 199.996 rounds to 200.
            Me.ResolucionImagenesPDF = Math.Round(ResolucionImagenes, 2)
            Dim ProcesarArchivoHelper As New ProcesarArchivoHotFolderHelper

            Dim nombreArchivoDestino As String = System.IO.Path.GetFileName(PdfDestino)
            Dim usarSubrutaHome As Boolean = True

            RutaPdfCertificado = ProcesarArchivoHelper.GetRutaPdfCertificado(tipoDocumento, carpetaDestino, nombreArchivoDestino)
            If AddColetillaPdfCertificado Then
                ' Path.ChangeExtension replaces ".pdf" with a timestamp plus ".pdf", so
                ' informe.pdf becomes informe.<timestamp>.pdf and repeated calls write distinct
                ' files.
                RutaPdfCertificado = System.IO.Path.ChangeExtension(RutaPdfCertificado, Format(Now, "yyyy-MM-ddThh_m_ss_fff") + ".pdf")
            End If

            Dim TipoDocumento_ As CTipoDocumento = ProcesarArchivoHelper.ConvertirTipoDocumento(tipoDocumento)
            ' Only this document type fills the ENI metadata. Both Asignar methods throw when a
            ' code or default cannot be resolved; that lands in the catch below and returns an
            ' empty list. MetaENI is reset for other types so a previous ENI call does not carry
            ' over.
            If TipoDocumento_.Tipo = "Copia Auténtica (ENI)" Then
                AsignarEniOrgano(EniOrgano)
                AsignarEniTipoDocumental(EniTipoDocumental)
                MetaENI = True
            Else
                MetaENI = False
            End If


            ' Local signing is on by default. It is turned off only when upload-signed is off and
            ' web-API signing is on; the PDF is then only secured with the password, and
            ' EnvioWebapiPDF later sends it through FirmarArchivoWebapi.
            Dim bFirmar As Boolean = True
            If OpcionesSubirWebApi.SubirWebApiFirmado Then
                bFirmar = True
            ElseIf OpcionesSubirWebApi.FirmarWebApi Then
                bFirmar = False
            End If

            'Segun si tiene separador o no
            If Separador = "" Then
                ' An empty separator turns the whole input into one output file; any other value
                ' selects a splitting mode.
                ListaArchivos = ProcesarPDFHotFolder(FilePDF, RutaPdfCertificado, PwdEncrip, bFirmar)
            Else
                ListaArchivos = ProcesarLotePDFHotFolder(FilePDF, TipoDocumento_.Tipo, Separador, RutaPdfCertificado, PwdEncrip, bFirmar)
            End If

            If ListaArchivos.Count > 0 Then
                Resultado = ListaArchivos
            Else
                ' Prepends to whatever message the signing or splitting code left, so that earlier
                ' text stays at the end.
                m_UltimaExcepcion = PdfDestino + "; No se ha podido firmar o securizar el documento. " + m_UltimaExcepcion
            End If
        Catch ex As Exception
            m_UltimaExcepcion = PdfDestino + "; Error ProcesarArchivoHotFolder. " + ex.Message
        End Try

        Return Resultado
    End Function

    ''' <summary>
    ''' Returns 200 when fileToUpload is empty or the response is 200. Otherwise it returns the
    ''' response status, except that a message containing "El archivo ya existe" maps to 1970 so
    ''' callers can tell an already existing file apart.
    ''' </summary>
    Public Function EnvioWebapiPDF(ByVal fileToUpload As String, Optional ByVal carpetaServidor As String = "", Optional ByVal ArchivoServidor As String = "") As Integer Implements _CUserFact.EnvioWebapiPDF
        Dim result As Integer = 0
        If Not String.IsNullOrEmpty(fileToUpload) Then
            Dim response As WebApiResponse = New WebApiResponse

            ' When the file does not exist, nothing is sent and the freshly constructed response
            ' is what gets checked below.
            If System.IO.File.Exists(fileToUpload) Then
                If OpcionesSubirWebApi.FirmarWebApi Then
                    response = FirmarArchivoWebapi(fileToUpload, carpetaServidor, ArchivoServidor)
                Else
                    response = SubirArchivoWebapi(fileToUpload, carpetaServidor, ArchivoServidor)
                End If

            End If
            If response.StatusCode <> 200 Then
                m_UltimaExcepcion = response.StatusCode.ToString + "; " + response.Message
                If Not String.IsNullOrEmpty(response.Message) AndAlso response.Message.Contains("El archivo ya existe") Then
                    result = 1970
                Else
                    result = response.StatusCode
                End If
                Return result
            End If
        End If
        Return 200
    End Function

    ''' <summary>
    ''' Chooses a split mode from the separator text. A value matching no case returns an empty
    ''' list, which ProcesarArchivoHotFolder reports as a failure.
    ''' </summary>
    Private Function ProcesarLotePDFHotFolder(ByVal FilePDF() As Byte, ByVal tipoDocumento As String, ByVal Separador As String, ByVal RutaPdfCertificado As String, ByVal pwd As String, ByVal VFIRMAR As Boolean) As List(Of String)
        Dim ListaArchivos As New List(Of String)
        Dim CodigosBarras As New List(Of String)
        Dim IsCount As Boolean = False
        ' Both the Select Case and the StartsWith checks below use the lowercased value.
        Dim StringSeparador As String = Separador.ToLower
        Select Case StringSeparador
            Case "paginaseparadora"
                ' The exact words select one-sided separator pages (caras 1). "paginaseparadora"
                ' or "contador" followed by any other text selects 2. "contador" also numbers the
                ' outputs from the stored counter.
                ListaArchivos = SepararPDFBytePorSeparadoraPagina(FilePDF, RutaPdfCertificado, 1, pwd, VFIRMAR, CodigosBarras)

            Case "codigobarras"
                ListaArchivos = SepararPDFBytePorCodigodeBarras(FilePDF, RutaPdfCertificado, pwd, VFIRMAR, CodigosBarras)
            Case "contador" 'Alias del "paginaseparadora"
                ListaArchivos = SepararPDFBytePorSeparadoraPagina(FilePDF, RutaPdfCertificado, 1, pwd, VFIRMAR, CodigosBarras, True)
            Case Else
                If StringSeparador.StartsWith("numeropagina") Then
                    ' The page count is what remains after removing "numeropagina" and every "s".
                    ' "NumeroPaginas3" lowercases to "numeropaginas3", becomes "s3", then "3", and
                    ' is passed as 3 to the page-count split. Non-numeric leftovers make CInt
                    ' throw, which ProcesarArchivoHotFolder catches.
                    Dim paginas As String = StringSeparador.Replace("numeropagina", "").Replace("s", "")
                    ListaArchivos = SepararPDFBytePorNumeroPaginas(FilePDF, RutaPdfCertificado, CInt(paginas), pwd, VFIRMAR, CodigosBarras)
                ElseIf StringSeparador.StartsWith("paginaseparadora") Then
                    ListaArchivos = SepararPDFBytePorSeparadoraPagina(FilePDF, RutaPdfCertificado, 2, pwd, VFIRMAR, CodigosBarras)
                ElseIf StringSeparador.StartsWith("contador") Then
                    ListaArchivos = SepararPDFBytePorSeparadoraPagina(FilePDF, RutaPdfCertificado, 2, pwd, VFIRMAR, CodigosBarras, True)
                End If

        End Select

        Return ListaArchivos
    End Function

    ''' <summary>
    ''' Produces at most one file. With signing, the path is listed only if FirmarPdf reports
    ''' success; without signing, the secured bytes are written and the path is listed.
    ''' </summary>
    Private Function ProcesarPDFHotFolder(ByVal FilePDF() As Byte, ByVal RutaPdfCertificado As String, ByVal pwd As String, vFirmar As Boolean) As List(Of String)
        Dim ListaArchivos As New List(Of String)
        Dim IsFirmado As Boolean = True
        If vFirmar Then
            IsFirmado = FirmarPdf(FilePDF, pwd, RutaPdfCertificado, MetaENI)
        Else
            Dim SecureDoc As PrileZo.SecureDoc = New PrileZo.SecureDoc
            Dim docSecured As Byte() = SecureDoc.SecurePDF(FilePDF, pwd)
            IO.File.WriteAllBytes(RutaPdfCertificado, docSecured)

        End If
        If IsFirmado Then
            ListaArchivos.Add(RutaPdfCertificado)
        End If
        Return ListaArchivos
    End Function

    ''' <summary>
    ''' Reloads the organ list from ENI_Organos.XML in the user configuration folder on every call.
    ''' Returns the unit of the first entry whose code matches exactly.
    ''' </summary>
    Private Function ENI_ObtenerUnidadOrgano(CodigoOrgano As String) As String
        Dim RutaFicheroOrganos As String = IO.Path.Combine(DirectorioConfiguracionUsuario(), "ENI_Organos.XML")
        Dim listaOrganos = ReadXMLOrganos(RutaFicheroOrganos)
        Dim dicReemplazos As Organo = listaOrganos.Find(Function(f) f.Codigo = CodigoOrgano)

        Return dicReemplazos.Unidad
    End Function
    ''' <summary>
    ''' Same approach for ENI_TipoDoc.XML, returning the description of the first document type
    ''' whose code matches.
    ''' </summary>
    Private Function ENI_ObtenerTipoDocumental(CodigoTipo As String) As String
        Dim RutaFicheroTiposDoc As String = IO.Path.Combine(DirectorioConfiguracionUsuario(), "ENI_TipoDoc.XML")
        Dim listaTipos = ReadXMLTiposDocumental(RutaFicheroTiposDoc)
        Dim dicReemplazos As TipoDocumental = listaTipos.Find(Function(f) f.Codigo = CodigoTipo)

        Return dicReemplazos.Descripcion
    End Function
    ''' <summary>
    ''' Resolves the document type in three ways. Empty input falls back to the configured default,
    ''' a numeric input such as "12" is treated as a code and looked up, and any other text is used
    ''' as is. Both failure paths throw, so the method only ever returns True.
    ''' </summary>
    Private Function AsignarEniTipoDocumental(Eni_TipoDocumental As String) As Boolean
        Dim ok As Boolean = False
        If Eni_TipoDocumental = "" Then
            Eni_TipoDocumental = m_Configuracion.ENI_TipoDocumental
            If String.IsNullOrEmpty(Eni_TipoDocumental) Then
                ok = False
                Throw New Exception("Error Metadato ENI. No se ha podido indicado el Tipo Documental ni en el nombre del documento, ni en las opciones de DigiFactIn" & ControlChars.Cr & "Revise la configuración.")
            End If
        ElseIf IsNumeric(Eni_TipoDocumental) Then
            'Es un codigo
            Eni_TipoDocumental = ENI_ObtenerTipoDocumental(Eni_TipoDocumental)
            If String.IsNullOrEmpty(Eni_TipoDocumental) Then
                ok = False
                Throw New Exception("Error Metadato ENI. No se ha podido encontrar el Tipo Documental correspondiente al código indicado en el nombre del documento" & ControlChars.Cr & "Revise el archivo de configuración ENI_TipoDoc.XML")
            End If
        Else
            'Es un id oficio o un null
        End If
        MetaENITipoDocumental.Campo = "Tipo Documental"
        MetaENITipoDocumental.Valor = Eni_TipoDocumental
        Return True
    End Function
    ''' <summary>
    ''' Either way ends with both code and unit. Empty input starts from the configured unit and
    ''' looks up its code; otherwise the given code is looked up for its unit. For example, code
    ''' "A01" with unit "Registro" stores Valor "[A01] [Registro]".
    ''' </summary>
    Private Sub AsignarEniOrgano(eni_Organo As String)
        Dim Unidad As String
        If eni_Organo = "" Then

            Unidad = m_Configuracion.ENI_Organo
            eni_Organo = ENI_ObtenerCodigoOrgano(Unidad)
            If eni_Organo = "" Then
                Throw New Exception("Error Metadato ENI. No se ha podido encontrar el Codigo Organo de la unidad: " + Unidad + ControlChars.Cr + "Revise el archivo de configuración ENI_Organos.XML y las opciones de configuración.")
            End If
        Else
            Unidad = ENI_ObtenerUnidadOrgano(eni_Organo)
            If String.IsNullOrEmpty(Unidad) Then
                Throw New Exception("Error Metadato ENI. No se ha podido encontrar la Unidad correspondienete al Organo: " + eni_Organo + ControlChars.Cr + "Revise el archivo de configuración ENI_Organos.XML")
            End If
        End If

        MetaENIOrgano.Campo = "Organo"
        MetaENIOrgano.Valor = "[" & eni_Organo & "] [" & Unidad & "]"

    End Sub

    ''' <summary>
    ''' Each split helper builds its own Separador and gives it the configured certificate. It uses
    ''' the certificate path's folder as the batch directory and validates the license before
    ''' splitting. The ENI fields set by ProcesarArchivoHotFolder go into each split call.
    ''' </summary>
    Private Function SepararPDFBytePorNumeroPaginas(ByVal pdf() As Byte, ByVal RutaPdfCertificado As String, ByVal num As Integer, ByVal Password As String, ByVal Firmar As Boolean, Optional ByVal MetadataAdicional As List(Of String) = Nothing) As List(Of String)
        Dim ListaPDFs As New List(Of String)
        Dim Separador As New MeltaVel.Separador
        Separador.Certificado = Me.Configuracion.Certificado
        Separador.DirectorioLote = IO.Path.GetDirectoryName(RutaPdfCertificado)
        Separador.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)

        ListaPDFs = Separador.PorNumeroDePaginasPDFByte(pdf, RutaPdfCertificado, num, Firmar, asignarParametrosFirma, Password, MetaENI, MetaENIOrgano, MetaENITipoDocumental, MetadataAdicional)

        Return ListaPDFs
    End Function

    Private Function SepararPDFBytePorSeparadoraPagina(ByVal pdf() As Byte, ByVal RutaPdfCertificado As String, ByVal caras As Integer, ByVal Password As String, ByVal firmar As Boolean, Optional ByVal MetadataAdicional As List(Of String) = Nothing, Optional ByVal UsarContador As Boolean = False) As List(Of String)
        Dim ListaPDFs As New List(Of String)
        Dim Separador As New MeltaVel.Separador

        Separador.Certificado = Me.Configuracion.Certificado
        Separador.DirectorioLote = IO.Path.GetDirectoryName(RutaPdfCertificado)
        Separador.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)

        ' The counter stays 0 unless UsarContador is set. With it, the stored value is the
        ' starting number passed to the split.
        Dim Contador As Integer = 0
        Dim cont As New CContadorSeparadorDocumentos
        If UsarContador Then
            cont.ObtenerContador()

            Contador = cont.Contador
        End If

        ListaPDFs = Separador.PorPaginaSeparadoraPDFByte(pdf, RutaPdfCertificado, caras, firmar, asignarParametrosFirma, Password, MetaENI, MetaENIOrgano, MetaENITipoDocumental, MetadataAdicional, Contador)

        ' Advanced by the number of outputs, so a stored 40 and 3 files saves 43. Nothing is saved
        ' when no file was produced.
        If UsarContador AndAlso ListaPDFs.Count > 0 Then
            cont.Contador = cont.Contador + ListaPDFs.Count
            cont.GuardarContador()
        End If
        Return ListaPDFs
    End Function

    Private Function SepararPDFBytePorCodigodeBarras(ByVal pdf() As Byte, ByVal RutaPdfCertificado As String, ByVal Password As String, ByVal firmar As Boolean, Optional ByVal MetadataAdicional As List(Of String) = Nothing) As List(Of String)
        Dim ListaPDFs As New List(Of String)
        Dim Separador As New MeltaVel.Separador
        Separador.Certificado = Me.Configuracion.Certificado
        Separador.DirectorioLote = IO.Path.GetDirectoryName(RutaPdfCertificado)
        Separador.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
        ' Signature properties are computed once here. The barcode type, search location and
        ' regular expression all come from ObtenerConfiguracionCodigoDeBarras.Obtener.
        Dim propsFirma As OpcionesFirma.PropiedadesFirma = Me.asignarParametrosFirma()
        ListaPDFs = Separador.PorCodigoDeBarrasPDFByte(pdf, RutaPdfCertificado, Password, ObtenerConfiguracionCodigoDeBarras.Obtener.TipoCodigoEsperado, ObtenerConfiguracionCodigoDeBarras.Obtener.LocalizacionBusqueda, ObtenerConfiguracionCodigoDeBarras.Obtener.ExpresionRegular, firmar, propsFirma, MetaENI, MetaENIOrgano, MetaENITipoDocumental, MetadataAdicional)

        Return ListaPDFs
    End Function

    ''' <summary>
    ''' Groups license facts: level, document limit, maximum days, expiry and registration dates,
    ''' whether status must be reported, and the registered and digitized counts.
    ''' </summary>
    Private Structure DatosLicencia
        Property Tipo As ENivelLicencia
        Property LimiteDocumentos As Integer
        Property MaxNumeroDias As Integer
        Property FechaCaducidad As Date
        Property FechaAlta As Date
        Property DeboInformar As Boolean
        Property Registrados As Integer
        Property Digitalizados As Integer
    End Structure

    ''' <summary>
    ''' Holds a certificate's name and serial number as two strings.
    ''' </summary>
    Public Structure CertificateWebApi
        Property name As String
        Property serial As String
    End Structure

End Class
End Namespace
