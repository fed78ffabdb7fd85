' Reads the user's XML configuration file and copies each attribute of its options element into
' the matching field or setter of CConfiguracion, then prepares the shared plug-in manager. Cargar
' walks the attributes in file order through one large Select Case. The provider, account, tax,
' document-type and data-type catalogues go through their Cambiar setters, and a setter result of
' 0 starts a backup copy of that catalogue. Folder paths are checked on disk, and replacing a
' missing processed-documents folder through a dialog makes the method write the configuration
' back with GuardarCambios. Afterwards the plug-in manager held in CUserFact is created if absent
' and loads its configuration, and the connectors it lists decide whether ExportarFacturaE is
' turned on.
Imports DalteRix
Imports System.Xml
Imports System.IO
Imports System.Reflection
Imports System.Reflection.MethodBase
Imports System.Runtime.InteropServices
Imports GartaRia.M_General
Imports GartaRia.M_Arrays
Imports GartaRia

Namespace DLLCOM
Partial Public Class CConfiguracion
    'Carga las variables de configuración
    Friend Sub Cargar()
        Dim Atributo As XmlAttribute
        Dim oEnum As IEnumerator
        ' Becomes True only after the user supplies a replacement for a missing
        ' processed-documents folder, and it is the only thing that makes this method save the
        ' configuration at the end.
        Dim ErrorDatos As Boolean = False
        Dim bGuardarCambios As Boolean

        Try

            ' Registers the call for tracing. The returned object must be disposed, which the
            ' inner Finally does even when the method leaves early through Exit Sub or an
            ' exception.
            Dim oRegFuncion As CRegFuncion = M_Global.Registrar(MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod().Name, 1, "Inicia el proceso de cargar las opciones de Configuracion", 1, 265)
            Try

                'Abrimos el fichero XML e iniciamos la estructura.
                Dim oXmlDoc As XmlDocument = New XmlDocument()
                ' The whole file is parsed before any attribute is applied, so a parse error
                ' leaves every setting at its previous value.
                oXmlDoc.Load(M_Utilidades.ObtenerArchivoConfiguracion)
                ' The first configuration of a process is the one the store reads while it loads
                ' (ObtenerProveedores and ObtenerCuentasExplotacion in the Cambiar calls below).
                If CUserFact.m_Configuracion Is Nothing Then CUserFact.m_Configuracion = Me
                'Recorremos todas las opciones obteniendo su nombre y su valor. 
                If oXmlDoc.DocumentElement(C_OPCIONES) IsNot Nothing Then
                    ' Attributes are enumerated in the order they appear in the element, and
                    ' settings are applied in that order. Values changed in the loop, such as
                    ' ExtenderPlugins, are already in place for the plug-in check after it.
                    oEnum = oXmlDoc.DocumentElement(C_OPCIONES).Attributes.GetEnumerator()
                    While (oEnum.MoveNext())
                        Atributo = oEnum.Current()

                        ' A Case matches only when its constant equals the lowercased attribute
                        ' name. An attribute whose name matches no constant falls to the Case Else
                        ' fallback.
                        Select Case Atributo.Name.ToLower
                            Case C_CONFIGURACION_EXTENDIDA
                                ' A return of 0 from CambiarConfiguracionEx starts a backup of the
                                ' extended configuration; any other value leads to no further
                                ' action here.
                                If CambiarConfiguracionEx(Atributo.Value) = 0 Then
                                    Dim aResultado = BackupManager.RealizarCopiaAsync(ControlCopiasSeguridad.TipoCopiaSeguridad.CONFIGURACION_ENTENDIDA, True, True)
                                End If
                            Case C_XML_CONFIG_PROVEEDORES
                                ' The catalogue cases share one pattern. A return of 0 from the
                                ' setter starts a backup of that catalogue, passing the value now
                                ' held by the object. Any other return stores the attribute text
                                ' as read in the matching _real field, for example
                                ' m_proveedores_real here.
                                If CambiarXMLConfigProveedores(Atributo.Value) = 0 Then
                                    'Ahora llamar a realizar copia
                                    Dim aResultado = BackupManager.RealizarCopiaAsync(ControlCopiasSeguridad.TipoCopiaSeguridad.PROVEEDORES, m_XMLConfigProveedores, True)
                                Else
                                    m_proveedores_real = Atributo.Value
                                End If
                            Case C_XML_CONFIG_CUENTAS_EXPLOTACION
                                If CambiarXMLConfigCuentasExplotacion(Atributo.Value) = 0 Then
                                    Dim aResultado = BackupManager.RealizarCopiaAsync(ControlCopiasSeguridad.TipoCopiaSeguridad.CUENTAS_EXPLOTACION, XMLConfigCuentasExplotacion, True)
                                Else
                                    m_cuentas_real = Atributo.Value
                                End If
                            Case C_XML_CONFIG_IMPUESTOOS
                                If CambiarXMLConfigImpuestos(Atributo.Value) = 0 Then
                                    Dim aResultado = BackupManager.RealizarCopiaAsync(ControlCopiasSeguridad.TipoCopiaSeguridad.IMPUESTOS, XMLConfigImpuestos, True)
                                Else
                                    m_impuestos_real = Atributo.Value
                                End If
                            Case C_XML_CONFIG_TIPO_DOCUMENTOS
                                If CambiarXMLConfigTiposDocumentos(Atributo.Value) = 0 Then
                                    Dim aResultado = BackupManager.RealizarCopiaAsync(ControlCopiasSeguridad.TipoCopiaSeguridad.TIPOS_DOCUMENTOS, XMLConfigTiposDocumentos, True)
                                Else
                                    m_tiposdocumentos_real = Atributo.Value
                                End If
                            Case C_XML_CONFIG_TIPO_DATOS
                                If CambiarXMLConfigTiposDatos(Atributo.Value) = 0 Then
                                    Dim aResultado = BackupManager.RealizarCopiaAsync(ControlCopiasSeguridad.TipoCopiaSeguridad.TIPOS_DATOS, XMLConfigTiposDatos, True)
                                Else
                                    m_tiposdatos_real = Atributo.Value
                                End If
                            Case C_PROCESADAS
                                ' During the initial configuration the processed folder is neither
                                ' checked nor applied, so the attribute is ignored entirely. The
                                ' other path group below is instead applied without a check.
                                If Not bConfiguracionInicial Then

                                    Dim valor As String = Atributo.Value
                                    ' Loops until the path exists. Each pass shows the dialog
                                    ' modally, and choosing to continue replaces the path with the
                                    ' typed text, which is checked again on the next pass. For
                                    ' example, typing a folder that does not exist either simply
                                    ' reopens the dialog.
                                    While Not Directory.Exists(valor)
                                        ErrorDatos = False
                                        Dim frmProcesadas As New FrmProcesadasNoLocalizadas(valor)
                                        frmProcesadas.ShowDialog()

                                        If frmProcesadas.rbContinuarConDigiFactIn.Checked Then
                                            valor = frmProcesadas.txtNuevaRuta.Text
                                            ' After the loop this stays True, so the replacement
                                            ' folder is saved by GuardarCambios.
                                            ErrorDatos = True
                                        Else
                                            ' Any other choice sets the exit flag and leaves
                                            ' Cargar at once. Later attributes, the save and the
                                            ' plug-in setup are skipped, while the inner Finally
                                            ' still disposes the trace registration.
                                            SalirDeDigiFactIn = True
                                            Exit Sub
                                        End If
                                    End While
                                    ' Applied only once the path exists, whether it is the
                                    ' original or the last one typed.
                                    CambiarProcesadas(valor)
                                End If

                            Case C_NO_PROCESADAS, C_RUTA_EXPORTACION_CSV, C_RUTA_DE_EXPORTACION_FACTURAE
                                ' Outside the initial configuration a missing folder is not
                                ' applied, so the previous value stays. During the initial
                                ' configuration the value is applied without any check.
                                If Not bConfiguracionInicial AndAlso Not Directory.Exists(Atributo.Value) Then
                                    ' ExcepcionYaComentada makes the warning appear once for the
                                    ' three path attributes together, and for later loads as well
                                    ' as long as the flag stays set.
                                    If Not ExcepcionYaComentada Then
                                        MessageBox.Show("Las rutas de carpetas parecen no estar disponibles" & vbCrLf & vbCrLf &
                                                                       "Se recomienda revisar que se tenga acceso tanto de lectura como escritura" & vbCrLf &
                                                                       "a las distintas rutas que aparecen en la configuración ",
                                                                             My.Resources.ResourceManager.GetString("C_APPLICATION_NAME"),
                                                                             MessageBoxButtons.OK, MessageBoxIcon.Information)

                                        ExcepcionYaComentada = True
                                    End If
                                Else
                                    ' The name is matched a second time to pick which of the three
                                    ' setters receives the checked path.
                                    Select Case Atributo.Name.ToLower
                                        Case C_NO_PROCESADAS
                                            CambiarNoProcesadas(Atributo.Value)
                                        Case C_RUTA_EXPORTACION_CSV
                                            CambiarRutaExportacionCSV(Atributo.Value)
                                        Case C_RUTA_DE_EXPORTACION_FACTURAE
                                            CambiarRutaExportacionFacturaE(Atributo.Value)
                                    End Select
                                End If
                            Case C_PAS_SELLADO_DE_TIEMPO
                                m_PasSelladoTiempo = Atributo.Value
                            Case C_RUTAS_PLANTILLAS
                                CambiarRutasPlantillas(Atributo.Value)
                            Case C_RUTA_GUARDAR_PLANTILLAS
                                CambiarRutaGuardarPlantillas(Atributo.Value)
                            Case C_CERTIFICADO
                                ' An empty certificate value is skipped. A value that
                                ' EsCertificadoAceptado rejects only shows a notice and leaves
                                ' m_certificado as it was.
                                If Atributo.Value.Length > 0 Then
                                    If EsCertificadoAceptado(Atributo.Value) Then
                                        m_certificado = Atributo.Value
                                    Else
                                        MessageBox.Show("El Certificado Digital seleccionado " & vbCrLf &
                                                                       "no se encuentra disponible. " & vbCrLf & vbCrLf &
                                                                       "Se recomienda revisar la configuración de DigiFactIn",
                                                                             My.Resources.ResourceManager.GetString("C_APPLICATION_NAME"),
                                                                             MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    End If
                                End If
                            Case C_DIRCONFIGAUTOPROVEEDORES
                                ' A blank or missing folder falls back to the
                                ' AutoDetectarProveedores folder under the user's configuration
                                ' directory, which is created first if needed. For example, an
                                ' empty attribute ends with that default path set, not an empty
                                ' one.
                                If Atributo.Value Is Nothing OrElse Atributo.Value.Trim.Length = 0 OrElse Not Directory.Exists(Atributo.Value) Then
                                    If Not Directory.Exists(Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario(), "AutoDetectarProveedores")) Then
                                        CreaRuta(Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario(), "AutoDetectarProveedores"))
                                    End If
                                    CambiarDirConfigAutoProveedores(Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario(), "AutoDetectarProveedores"))
                                Else
                                    CambiarDirConfigAutoProveedores(Atributo.Value)
                                End If
                            Case C_SELECCION_TIPO_IMPUESTOS 'ahora simplemente tengo que cargar el valor
                                SeleccionTipoImpuestos = Atributo.Value
                            Case C_MOSTRAR_POR_NOMBRE
                                MostrarPorNombre = Atributo.Value
                            Case C_CUENTA_POR_DEFECTO
                                CuentaPorDefecto = Atributo.Value
                            Case C_EXTENDER_PLUGIN
                                Dim aux As Int32
                                ' TryParse leaves ExtenderPlugins unchanged on text that is not an
                                ' integer, such as "yes", instead of throwing. The next two cases
                                ' behave the same way.
                                If Int32.TryParse(Atributo.Value, aux) Then
                                    ExtenderPlugins = aux
                                End If
                            Case C_EJECUTAR_PLUGINS_AL_REGISTRAR
                                Dim aux As Int32
                                If Int32.TryParse(Atributo.Value, aux) Then
                                    EjecutarPluginsAlRegistrar = aux
                                End If
                            Case C_ORDENZONAS_NOCONTABLES_CONTABLES
                                Dim aux As Int32
                                If Int32.TryParse(Atributo.Value, aux) Then
                                    OrdenZonasNoContablesContables = aux
                                End If
                            Case C_ICONO
                                m_Icono = Atributo.Value
                            Case C_NOMBRE_PROGRAMA
                                NombrePrograma = Atributo.Value
                            Case C_COLORDEFONDO
                                m_ColorDeFondo = Atributo.Value
                            Case C_VERSION
                            ' The version attribute is matched and ignored here, so it never
                            ' reaches the CallByName fallback.
                            Case C_ADVERTENCIASOCR
                                m_AdvertenciasOCR = Atributo.Value
                            Case C_PAGINASEPARADORA
                                m_PaginaSeparadora = Atributo.Value
                            Case C_CONTADOR_SEPARADOR
                                m_contadorseparador = Atributo.Value
                            Case C_USARTWAIN32
                                ' CBool accepts "True" or "False" in any letter case, and numbers,
                                ' where "0" gives False and "1" gives True. Anything else, such as
                                ' an empty string, raises the error handled by the outer Catch.
                                _uSarTwain32 = CBool(Atributo.Value)
                            Case C_NO_MOSTRAR_FORM
                                m_NoMostrarForm = Atributo.Value
                            Case C_COPIAROMOVER
                                m_CopiarOMover = Atributo.Value
                            Case C_FACTURASONOTAS
                                m_FacturasONotas = Atributo.Value
                            Case C_BASEDEDATOS
                                m_basededatos = Atributo.Value
                            Case C_BBDD_CONFIG
                                m_BBDDConfig = Atributo.Value
                            Case C_RECARGARBUSQUEDA
                                m_RecargarBusqueda = Atributo.Value
                            Case C_SELECCIONARCERTIFICADOALESCANEAR
                                m_SeleccionarCertificadoAlEscanear = Atributo.Value
                            Case C_HACERFIRMAVISIBLE
                                _hacerFirmaVisible = CBool(Atributo.Value)
                            Case C_ENI
                                _ENI = CBool(Atributo.Value)
                            Case C_ORGANO
                                _ENI_Organo = Atributo.Value
                            Case C_TIPODOCUMENTAL
                                _ENI_TipoDocumental = Atributo.Value
                            Case C_OCULTARINFORMACIONVALIDEZFIRMAVISBLE
                                _ocultarInformacionValidezEnfirmaVisible = CBool(Atributo.Value)
                            Case C_TEXTOPERSONALIZADOFIRMAVISIBLE
                                _textoPersonalizadoFirmaVisible = Atributo.Value
                            Case C_PAGINADONDEDIBUJARPRIMERAFIRMAPRIMERAPAGINA
                                _paginaDondeDibujarFirmaPrimeraPagina = CBool(Atributo.Value)
                            Case C_PAGINADONDEDIBUJARFIRMAULTIMAPAGINA
                                _paginaDondeDibujarFirmaUltimaPagina = CBool(Atributo.Value)
                            Case C_PAGINADONDEDIBUJARFIRMANUMEROFIJO
                                _paginaDondeDibujarFirmaNumeroFijo = CBool(Atributo.Value)
                            Case C_NUMEROPAGINADIBUJARFIRMA
                                ' Convert.ToDecimal parses with the current culture, so under a
                                ' culture whose decimal separator is a comma, "12,5" reads as
                                ' 12.5. The coordinate and size cases below parse the same way.
                                _numeroPaginaDibujarFirma = Convert.ToDecimal(Atributo.Value)
                            Case C_INCLUIRINFORMACIONVISIBLEFIRMATODASPAGINAS
                                _incluirInformacionVisibleFirmaTodasPaginas = CBool(Atributo.Value)
                            Case C_POSICIONTAMANORECTANGULOFIRMAPORDEFECTO
                                _posicionTamanorectanguloFirmaPorDefecto = CBool(Atributo.Value)
                            Case C_POSICIONTAMANORECTANGULOFIRMAPERSONALIZADO
                                _posicionTamanorectanguloFirmaPersonalizado = CBool(Atributo.Value)
                            Case C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_COORDENADAHORIZONTAL
                                _posicionTamanoRectanguloCoordenadasDimensiones_CoordenaHorizontal = Convert.ToDecimal(Atributo.Value)
                            Case C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_COORDENADAVERTICAL
                                _posicionTamanoRectanguloCoordenadasDimensiones_CoordenadaVertical = Convert.ToDecimal(Atributo.Value)
                            Case C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_DIMENSIONANCHO
                                _posicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho = Convert.ToDecimal(Atributo.Value)
                            Case C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_DIMENSIONALTO
                                _posicionTamanoRectanguloCoordenadasDimensiones_DimensionAlto = Convert.ToDecimal(Atributo.Value)
                            Case C_IMAGENFIRMAPATH
                                _imagenFirmaPath = Atributo.Value
                            Case C_DOCDIGITIZER
                                ' Val never throws on a string. It reads leading digits and stops
                                ' at the first character it cannot use, so "3x" gives 3 and "abc"
                                ' gives 0, always with a period as the decimal separator.
                                m_DocDigitizer = Val(Atributo.Value)
                            Case C_DOCDIGITIZER_URL
                                m_DocDigitizerUrl = Atributo.Value
                            Case C_DOCDIGITIZER_PASS
                                ' Stored encrypted, as the OCR keys; a key saved in plain text before is read as it is.
                                Try
                                    ' If decryption throws, the value is taken as plain text, so
                                    ' no error reaches the outer Catch from this attribute.
                                    m_DocDigitizerPass = M_Encriptar.Decriptar(Atributo.Value, "")
                                Catch
                                    m_DocDigitizerPass = Atributo.Value
                                End Try
                            Case C_DOCDIGITIZER_CONCEPTOS
                                m_DocDigitizerConceptos = Val(Atributo.Value)
                            Case C_PDFENCRIPTAR
                                _pdfEncriptar = CBool(Atributo.Value)
                            Case C_PDFSHA
                                _pdfSha = Atributo.Value
                            Case C_PDFENCRIPTARCONTRASENAPROPETARIO
                                _pdfEncriptarContrasenaPropetario = Atributo.Value
                            Case C_PDFENCRIPTARCONTRASENAUSUARIO
                                _pdfEncriptarContrasenaUsuario = Atributo.Value
                            Case C_PDFADDMETADATOS
                                _pdfAddMetadatos = CBool(Atributo.Value)
                            Case C_CONVERTIRPDFA
                                _convertirPdftoPdfA = CBool(Atributo.Value)
                            Case C_RUTAARCHIVOMETADATOS
                                _rutaArchivoMetadatos = Atributo.Value
                            Case C_TEXTOPERSONALIZADO
                                _textoPersonalizado = Atributo.Value
                            Case C_SeparacionPorCodigoDeBarras
                                ' CInt rounds a tie to the nearest even integer, so "2.5" gives 2
                                ' under a culture with a period decimal separator. Non-numeric
                                ' text throws.
                                m_SeparacionPorCodigoDeBarras = CInt(Atributo.Value)

                            Case C_TipoEsperadoCodigoBarras
                                m_TipoEsperadoCodigoBarras = Atributo.Value
                            Case C_PosicioncodigoBarras
                                m_PosicioncodigoBarras = Atributo.Value
                            Case C_TipoCompresionTif
                                m_tipoCompresionTif = Atributo.Value
                            Case C_MascaraBusquedaCodeBar
                                m_MascaraBusquedaCodeBar = Atributo.Value
                            Case C_TIPO_GESTION
                                m_TipoGestion = Atributo.Value
                            Case C_OMITIR_TIFF
                                m_OmitirTIFF = Atributo.Value
                            Case C_NO_MOSTRAR_AVISO_90
                                m_NoMostrarAviso90 = Atributo.Value
                            Case C_NO_MOSTRAR_AVISO_95
                                m_NoMostrarAviso95 = Atributo.Value
                            Case C_MOSTRAR_AVISO_CADA_DIA
                                m_MostrarAvisoCadaDia = Atributo.Value
                            Case C_UTILIZAR_OCR_COGNITIVO
                                ' An empty value is replaced by "False" on the in-memory attribute
                                ' before the assignment, so the field never receives an empty
                                ' string. The two Form Recognizer flags below do the same.
                                If String.IsNullOrEmpty(Atributo.Value) Then
                                    Atributo.Value = "False"
                                End If
                                _utilizarOCRcognitivo = Atributo.Value
                            Case C_OCR_COGNITIVO_KEY
                                _ocrCognitivoKey = Atributo.Value
                            Case C_OCR_COGNITIVO_EXTREMO
                                _ocrCognitivoExtremo = Atributo.Value
                            Case C_UTILIZAR_OCR_FormRecognizer
                                If String.IsNullOrEmpty(Atributo.Value) Then
                                    Atributo.Value = "False"
                                End If
                                _utilizarOCRFormRecognizer = Atributo.Value
                            Case C_GetConceptos_OCR_FormRecognizer
                                If String.IsNullOrEmpty(Atributo.Value) Then
                                    Atributo.Value = "False"
                                End If
                                _GetConceptosOCRFormRecognizer = Atributo.Value
                            Case C_OCR_FormRecognizer_KEY
                                _OCRFormRecognizerKey = Atributo.Value
                            Case C_OCR_FormRecognizer_EXTREMO
                                _OCRFormRecognizerExtremo = Atributo.Value
                            Case C_MOSTRAR_CUADRO_ZOOM
                                _MostrarCuadroZoomDatos = Atributo.Value
                            Case C_TIPO_DOCUMENTO
                                m_TipoDocumento = Atributo.Value
                            Case Else
                                Try
                                    ' Attributes without a dedicated case are passed by late
                                    ' binding to the member of the same name. An unknown name or a
                                    ' value that cannot be converted is only logged and the loop
                                    ' continues, unlike the typed cases above.
                                    CallByName(Me, Atributo.Name, CallType.Set, Atributo.Value)
                                Catch ex As Exception
                                    Log(ex)
                                End Try
                        End Select
                    End While
                    ' The save below depends only on ErrorDatos. Values changed by the setters
                    ' above, such as the default provider-detection folder, are not saved from
                    ' this method unless a processed-folder replacement also happened.
                    bGuardarCambios = False

                    If NivelLicencia = ENivelLicencia.Lite Then
                    End If

                    If ErrorDatos Then
                        bGuardarCambios = True
                    End If

                    If bGuardarCambios Then
                        GuardarCambios()
                    End If

                End If

                'Gestor de plugins
                If IsNothing(CUserFact.oGestorPlugins) Then
                    ' The plug-in manager lives on CUserFact and is created only once; later loads
                    ' reuse it and only reload its configuration.
                    CUserFact.oGestorPlugins = New FenbeNia.CGestPlug()
                End If

                ' This runs even when the file has no options element, since it sits outside that
                ' check.
                CUserFact.oGestorPlugins.CargarConfiguracion("{8BB9A32C-B347-4db8-8235-D7601122E6FE}", "PriviTix")

                'debemos configurar el exportador
                If (ExtenderPlugins = 1 AndAlso ExportarFacturaE = 0) Then
                    ' debemos comprobar si la licencia contiene el plugins de eurobits
                    Dim pluginlist As New PririLia.ColItem
                    Dim item As New PririLia.CItem
                    ' ConectoresAsociados fills the list, and each item's Valor.Ruta is then read
                    ' as the path of a connector assembly.
                    CUserFact.oGestorPlugins.ConectoresAsociados(pluginlist)
                    Dim encontrado As Boolean = False
                    For Each item In pluginlist
                        ' GetAssemblyName throws if the path is missing or not a .NET assembly.
                        ' Such a connector is logged and skipped, and the search goes on.
                        Dim asm As Reflection.AssemblyName = Nothing
                        Try
                            Dim ruta As String = item.Valor.Ruta.ToString
                            asm = Reflection.AssemblyName.GetAssemblyName(ruta)
                        Catch exRuta As Exception
                            Log(exRuta)
                            Continue For
                        End Try
                        ' The assembly's simple name must match exactly, including case, and the
                        ' first match ends the search.
                        If (asm.Name = "ObmezaConectEurobits") Then
                            encontrado = True
                            Exit For
                        End If
                    Next
                    If (encontrado) Then 'tiene eurobits instalado
                        ' ExportarFacturaE is only raised to 1 here, never lowered. This happens
                        ' only when plug-in extension is on and the option was 0.
                        ExportarFacturaE = 1
                    End If
                End If

                oXmlDoc = Nothing

            Finally
                oRegFuncion.dispose()
            End Try

        Catch ex As Exception
            ' Any failure lands here, including a missing or malformed file, a bad
            ' CBool/CInt/Convert value. Everything read up to that
            ' point stays applied, and the rest of the attributes and the plug-in setup are
            ' skipped.
            Log(ex)
            ' Only this exact message text is thrown on to the caller. Every other error is logged
            ' and swallowed, so callers see a partial load as a normal return.
            If ex.Message = "No se puede acceder a la base de datos DigiFactIn" Then
                Throw ex
            End If
        End Try

    End Sub

End Class
End Namespace
