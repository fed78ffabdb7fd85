' Scans documents of a chosen document type into a results folder through a scanner object,
' optionally certifying them with a configured certificate, and separately interprets OCR text to
' pick out a total, a document number and a date. The public DigitalizarFacturas overloads all
' delegate to the three-argument version. That version checks licence limits, resolves or
' registers the document type, prepares the output folder and configures the scanner from
' m_Configuracion. It then chooses among four acquisition calls, depending on whether the type is
' certified and whether separator pages or barcode separation are on. Outcomes come back as an
' integer code, with the message left in m_UltimaExcepcion and the produced paths in
' FacturasDigitalizadas. ObtenerDatosCompleto writes its findings into shared fields such as
' Total, Numero and Fecha instead of returning them.
Imports System.Runtime.InteropServices
Imports GartaRia
Imports GartaRia.M_Arrays
Imports ValneRo
Imports Quabetra.ScanDoc.TMetadatos
Imports DigiFactIn.DatosAInterpretar
Imports System.Text


Namespace DLLCOM
    Partial Public Class CUserFact
        '/// <summary>
        '/// Constante de los Tipos definidos como facturas
        '/// </summary>


#Region "Propiedades Públicas"

#End Region

#Region "Variables Privadas"
#End Region

#Region "Variables Privadas"

#End Region


#Region "Variables protegidas "

#End Region

        ''' <summary>
        ''' Returns 0 on success or the scanner's nonzero result. Early exits return 1 for a
        ''' cancelled dialog or missing ENI or counter setup, 8 for licence blocks, 13 when the
        ''' configured certificate is not found, 14 for too low a licence level, 2 when clock
        ''' synchronisation fails, and 500 for upload failures or exceptions. Most exits also set
        ''' m_UltimaExcepcion. Passing Nothing as TipoFactura makes the user pick the type in a
        ''' dialog.
        ''' </summary>
        Public Function DigitalizarFacturas(ByVal TipoFactura As CTipoDocumento, ByVal CarpetaResultados As String, Optional ByVal MetadatoSeguro As Boolean = False) As Integer Implements _CUserFact.DigitalizarFacturas
            ' These two licence gates are independent. A limited-document licence (MaxDocumentos >
            ' 0) is blocked by LiteBloqueada, and per-workstation control is blocked by
            ' ControlPorPuestoBloqueado. Both return 8 with the same message, and neither is
            ' inside the Try block.
            If EstadoLicencia.MaxDocumentos > 0 Then
                If LiteBloqueada Then
                    m_UltimaExcepcion = "No se ha podido digitalizar la imagen, DigiFactIn está bloqueado"
                    Return 8
                End If
            End If
            If EstadoLicencia.DeboInformarEstadoPrograma Then
                If ControlPorPuestoBloqueado Then
                    m_UltimaExcepcion = "No se ha podido digitalizar la imagen, DigiFactIn está bloqueado"
                    Return 8
                End If

            End If

            Dim Resultado As Integer = 0
            Dim verFila As Object = FreeImageAPI.FreeImage.GetVersion()

            ' This is checked before the Try block, so this exit never reaches the catch-all
            ' handler that would turn it into 500.
            If SalirDeDigiFactIn Then
                m_UltimaExcepcion = Excepciones(9)
                Return 9
            End If

            Try
                ' Clearing the field stops a message left by an earlier call from surviving into a
                ' run that succeeds.
                m_UltimaExcepcion = ""

                ' Si la licencia ha caducado.
                If Not LicenciaCorrecta() Then
                    m_UltimaExcepcion = Excepciones(8)
                    Return 8
                End If

                ' Only licence levels above 8 may scan; a level of 8 or lower returns 14.
                If Not NivelLicencia > 8 Then
                    m_UltimaExcepcion = Excepciones(14)
                    Return 14
                End If

                Dim Facturas() As String = Nothing
                ' With no type given, a non-OK close of the selection dialog returns 1. With a
                ' type given, it is compared against the stored list using the type's = operator
                ' and is appended and saved when absent, so a caller-supplied type shows up in
                ' later lists.
                If TipoFactura Is Nothing Then
                    Dim Form As New FrmEdTiposDocumentos(True)
                    Form.lbTitulo.Text = My.Resources.Cadenas.SelectDocument
                    If Not Form.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        m_UltimaExcepcion = Excepciones(1)
                        Return 1
                    Else
                        TipoFactura = CType(Form.lstBTiposDocumentos.SelectedItem, CTipoDocumento)
                    End If
                Else
                    Dim TiposDoc As ColTiposDocumentos = M_Utilidades.ObtenerTiposDocumentos(False)
                    Dim i As Integer = 0
                    Dim TipoExiste As Boolean = False
                    For Each Tipo As CTipoDocumento In TiposDoc
                        If Tipo = TipoFactura Then
                            TipoExiste = True
                            Exit For
                        End If
                    Next
                    If Not TipoExiste Then
                        TiposDoc.Add(TipoFactura)
                        M_Utilidades.GuardarTiposDocumentos(TiposDoc)
                    End If
                End If

                If String.IsNullOrEmpty(CarpetaResultados) Then
                    CarpetaResultados = m_Configuracion.NoProcesadas
                End If

                If Not IO.Directory.Exists(CarpetaResultados) Then
                    Try
                        CarpetaResultados = M_Arrays.CreaRuta(CarpetaResultados)
                    Catch ex As Exception
                        CarpetaResultados = m_Configuracion.NoProcesadas
                    End Try
                End If


                CarpetaResultados = M_Arrays.CreaRuta(IO.Path.Combine(CarpetaResultados, TipoFactura.Tipo))

                Dim Escaner As Quabetra.ScanDoc

                ' An empty EscanerAsociado uses the constructor taking True; any other value opens
                ' the scanner by that name.
                If String.IsNullOrEmpty(m_Configuracion.EscanerAsociado) Then
                    Escaner = New Quabetra.ScanDoc(True)
                Else
                    Escaner = New Quabetra.ScanDoc(m_Configuracion.EscanerAsociado)
                End If

                Escaner.UsarTwain32 = m_Configuracion.USarTwain32 <> 0

                ' A TipoCompresionTif of 0 selects LZW, and every other value selects CCITT Group
                ' 4 fax compression.
                If m_Configuracion.TipoCompresionTif = 0 Then
                    Escaner.TipoCompresionTif = FreeImageAPI.FREE_IMAGE_SAVE_FLAGS.TIFF_LZW
                Else
                    Escaner.TipoCompresionTif = FreeImageAPI.FREE_IMAGE_SAVE_FLAGS.TIFF_CCITTFAX4
                End If
                ' This value can still be overwritten by the web API options applied further down.
                Escaner.CrearPDFMetadatoSeguro = MetadatoSeguro

                EstablecerConfiguracionFirmaVisible.Establecer(Escaner)

                If TipoFactura = "Copia Auténtica (ENI)" Then
                    'Copia Auténtica
                    Escaner.OpcionesENI.ENI = True
                    Dim optEni As New OpcionesFirmaEniForm(m_Configuracion, False)
                    If MostrarMensajes Then
                        If optEni.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then
                            m_UltimaExcepcion = Excepciones(1)
                            Return 1
                        End If
                        optEni.Dispose()
                    End If

                    Escaner.OpcionesENI.Organo = ENI_ObtenerCodigoOrgano(m_Configuracion.ENI_Organo)
                    If String.IsNullOrEmpty(Escaner.OpcionesENI.Organo) Then
                        m_UltimaExcepcion = "Error ENI. No se ha definido el Organo para realizar la Copia Auténtica"
                        Return 1
                    End If
                    Dim DescUnidadTram As String = ENI_ObtenerUnidadOrgano(Escaner.OpcionesENI.Organo)
                    If String.IsNullOrEmpty(DescUnidadTram) Then
                        m_UltimaExcepcion = "Error Metadato ENI. No se ha podido encontrar la Unidad correspondienete al Organo: " & Escaner.OpcionesENI.Organo & vbCr & "Revise el archivo de configuración ENI_Organos.XML"
                        Return 1

                    End If
                    Escaner.OpcionesENI.Organo = "[" & Escaner.OpcionesENI.Organo & "] [" & DescUnidadTram & "]"
                    Escaner.OpcionesENI.TipoDocumental = m_Configuracion.ENI_TipoDocumental
                End If

                Escaner.ValidarLicencia(ControlLicencia._VersionId,
                                    ControlLicencia._MayorVersion,
                                    ControlLicencia._ModeId,
                                    ControlLicencia._ProductName)

                Escaner.OmitirTiff = m_Configuracion.OmitirTIFF
                ' A MostrarDriverTwain of 1 shows the driver's own interface; any other value
                ' hides it.
                Escaner.MostrarUI = m_Configuracion.MostrarDriverTwain = 1

                ' Duplex is only touched when the device supports it; otherwise the scanner keeps
                ' its default. The ADF dialog runs only when the device has an ADF and
                ' NoMostrarForm is 0, and a non-OK close returns 1.
                If Escaner.SoportaDuplex Then Escaner.ActivarDuplex = m_Configuracion.Duplex = 1
                If Escaner.TieneADF And m_Configuracion.NoMostrarForm = 0 Then
                    Dim FrmUtilADF As New FrmUtilADF
                    If Not FrmUtilADF.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        m_UltimaExcepcion = Excepciones(1)
                        Return 1
                    End If
                End If

                ' ActivarADF follows utilizarADF whether or not the device reports an ADF.
                If m_Configuracion.utilizarADF = 1 Then
                    Escaner.ActivarADF = True
                Else
                    Escaner.ActivarADF = False
                End If

                ' These web API options override the MetadatoSeguro argument because they run
                ' after it was applied. Signed upload forces the secure metadata on, while signing
                ' alone forces it off and sets OmitirTiff to 0.
                If OpcionesSubirWebApi.SubirWebApiFirmado Then
                    Escaner.CrearPDFMetadatoSeguro = True
                ElseIf OpcionesSubirWebApi.FirmarWebApi Then
                    Escaner.CrearPDFMetadatoSeguro = False
                    Escaner.OmitirTiff = 0
                End If

                Dim FacturasScaneadas() As String = Nothing

                '///
                '/// Adquirir página teneniendo en cuenta los
                '///
                If TipoFactura = C_FacturaCertificada _
                    Or TipoFactura = "Nota de Gasto Certificada" _
                    Or TipoFactura = "Copia Auténtica (ENI)" _
                    Or TipoFactura = "Factura Electrónica" Then
                    ' The certified path covers C_FacturaCertificada and three literal type names.
                    ' With no certificate configured, the user must choose one in FrmCertificado;
                    ' otherwise the configured certificate must still exist, or the call returns
                    ' 13.
                    If m_Configuracion.certificado.Length = 0 Then
                        Dim formulario As New FrmCertificado()
                        If (Not formulario.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                            m_UltimaExcepcion = Excepciones(1)
                            Return 1
                        End If
                    Else
                        If Not VerificarExisteCertificado() Then
                            m_UltimaExcepcion = Excepciones(13)
                            Return 13
                        End If
                    End If

                    ' Clock synchronisation runs only for the SincronizacionROA stamping mode; any
                    ' nonzero result aborts with 2 before scanning.
                    If m_Configuracion.SelladoTiempo = E_TipoSellado.SincronizacionROA Then
                        ' Sincronizar el equipo con el reloj del ROA
                        If (SincronizarConROA() <> 0) Then
                            m_UltimaExcepcion = Excepciones(2)
                            Return 2
                        End If
                    End If

                    ' Metadatos(2) declares three elements, indexes 0 to 2, each given a title and
                    ' a description that are passed to the certifying acquisition.
                    Dim Metadatos(2) As Quabetra.ScanDoc.TMetadatos
                    ' Leer la referencia de la Homologación
                    Metadatos(0).Titulo = "Referencia de Homologacion"
                    Metadatos(0).Descripcion = "0520A319F218D85C"
                    Metadatos(1).Titulo = "Marca de Hora"
                    ' The offset is taken from the machine. Hours and minutes are zero-padded, so
                    ' 9:05 becomes "T09:05". The colons follow the current culture's time
                    ' separator.
                    Metadatos(1).Descripcion = Format(Now, "yyyy-MM-ddTHH:mmzzz")
                    Metadatos(2).Titulo = "Software+Version"
                    ' The application name is read from the resources by key; a missing key leaves
                    ' this description empty rather than failing.
                    Metadatos(2).Descripcion = My.Resources.Resources.ResourceManager.GetString("C_APPLICATION_NAME")

                    Dim ArchResultado() As String = Nothing
                    Dim ArchivosDest() As String = Nothing
                    If (m_Configuracion.PaginaSeparadora = 1 Or m_Configuracion.SeparacionPorCodigoDeBarras = 1) AndAlso m_Configuracion.IntegracionSap = CConfiguracion.BbddActiva.SQLite Then
                        If m_Configuracion.SeparacionPorCodigoDeBarras Then
                            Escaner.PaginaSeparacionCodigoDeBarras = True
                            ' Enum.Parse throws when the configured barcode type does not name a
                            ' FormatosCodigoBarras member, and the catch block then turns that
                            ' into 500.
                            Escaner.ConfiguracionSeparacionPorCodigoDeBarras = New ConfiguracionSeparacionPorCodigoDeBarras With
                                {
                                   .LocalizacionBusqueda = LocalizacionCodigoDeBarras.General,
                                   .TipoCodigoEsperado = [Enum].Parse(GetType(FormatosCodigoBarras), CodigosDeBarras.ObtenerValorenumeradoTipoCodigoBarras(m_Configuracion.TipoEsperadoCodigoBarras)),
                                   .ExpresionRegular = m_Configuracion.MascaraBusquedaCodeBar
                                }
                        End If
                        ' The counter object is created even when ContadorSeparador is off, so its
                        ' Contador value is always passed to the acquisition. When the counter is
                        ' on, a refused SolicitarContador returns 1. An existing "<Contador>.pdf"
                        ' in the results folder also stops the run; a counter of 120 checks for
                        ' 120.pdf.
                        Dim oCntPagSeparadoraCertificada As New CContadorSeparadorDocumentos
                        If m_Configuracion.PaginaSeparadora = 1 Then
                            If m_Configuracion.ContadorSeparador = 1 Then
                                If Not oCntPagSeparadoraCertificada.SolicitarContador Then
                                    m_UltimaExcepcion = Excepciones(1)
                                    Return 1
                                Else
                                    Dim rutaArchivoContador As String = IO.Path.Combine(CarpetaResultados, $"{oCntPagSeparadoraCertificada.Contador.ToString.Trim}.pdf")
                                    If IO.File.Exists(rutaArchivoContador) Then
                                        m_UltimaExcepcion = $"Error en el contador, el archivo ya existe{vbCr}{rutaArchivoContador}"
                                        Return 1
                                    End If
                                End If

                            End If
                            Escaner.PaginaSeparacion = True
                        End If
                        ' ArchivosDest receives the produced document paths, and FacturasScaneadas
                        ' receives the scanned files; the counter and the DocDigitizer step use
                        ' ArchivosDest.
                        Resultado = Escaner.AdquirirLoteCertificarPaginaSeparadora(m_Configuracion.APartirDE, m_Configuracion.certificado, CntCrr, False, Metadatos, FacturasScaneadas, ArchivosDest, CarpetaResultados, oCntPagSeparadoraCertificada.Contador)

                        ' The counter advances by the number of produced documents, and the log
                        ' records the range used. Starting at 120 with 5 documents gives
                        ' ContadorFinal 124 and saves 125, so the next run's collision check
                        ' starts at 125.pdf.
                        If Resultado = 0 AndAlso ArchivosDest IsNot Nothing Then
                            If m_Configuracion.ContadorSeparador = 1 Then
                                Dim oLogDigitalizacion As New LogDigitalizacionPaginaSeparadora With
                                {
                                  .ContadorIncial = oCntPagSeparadoraCertificada.Contador,
                                  .TotalDocumentos = ArchivosDest.Length
                                }
                                oCntPagSeparadoraCertificada.Contador += oLogDigitalizacion.TotalDocumentos
                                oLogDigitalizacion.ContadorFinal = oCntPagSeparadoraCertificada.Contador - 1
                                oCntPagSeparadoraCertificada.GuardarContador()
                                oLogDigitalizacion.FechaHora = $"{Now.ToLongDateString}_{Now.ToLongTimeString}"
                                oLogDigitalizacion.DocumentosPDF = ArchivosDest
                                oLogDigitalizacion.GuardarLog()
                                oLogDigitalizacion.MostrarLog()
                            End If

                            If Resultado = 0 Then
                                ' A failed web API send counts as an error only when an upload
                                ' option is enabled; otherwise the run continues to the
                                ' DocDigitizer step. Any exception from that step returns 500 with
                                ' the same prefix.
                                Dim EnvioApi = EnvioWebapi(FacturasScaneadas, RutaArchivoWebApi, NombreArchivoWebApi, False)
                                If Not EnvioApi AndAlso (OpcionesSubirWebApi.SubirWebApiFirmado OrElse OpcionesSubirWebApi.FirmarWebApi) Then
                                    m_UltimaExcepcion = "No se han podido subir los documentos." & m_UltimaExcepcion
                                    Return 500
                                Else
                                    Try
                                        If Configuracion.DocDigitizer Then
                                            ComDocDigitizer.EnvioDocDigitizer(ArchivosDest, Configuracion.DocDigitizerUrl, Configuracion.DocDigitizerPass, Configuracion.BBDDConfig)
                                        End If
                                    Catch ex As Exception
                                        m_UltimaExcepcion = "No se han podido subir los documentos." & m_UltimaExcepcion
                                        Return 500
                                    End Try
                                End If
                            End If
                        End If
                        ' This is assigned whatever the scanner returned, even when Resultado is
                        ' nonzero.
                        FacturasDigitalizadas = ArchivosDest

                        ' MensajesError accumulates with a newline per failure, so it is not reset
                        ' here between calls.
                        If Resultado > 0 Then
                            m_UltimaExcepcion = Escaner.UltimoError
                            MensajesError &= Escaner.UltimoError & vbNewLine

                        End If
                    Else
                        ' The last argument is true only when IntegracionSap is AccessAS400.
                        ' ArchResultado receives the output paths used by the DocDigitizer step
                        ' and FacturasDigitalizadas.
                        Resultado = Escaner.AdquirirLoteCertificar(m_Configuracion.APartirDE, m_Configuracion.certificado, CntCrr, False, Metadatos, FacturasScaneadas, ArchResultado, CarpetaResultados, m_Configuracion.IntegracionSap = CConfiguracion.BbddActiva.AccessAS400)

                        If Resultado > 0 Then
                            m_UltimaExcepcion = Escaner.UltimoError
                            MensajesError &= Escaner.UltimoError & vbNewLine
                        End If
                        If Resultado = 0 Then
                            Dim EnvioApi = EnvioWebapi(FacturasScaneadas, RutaArchivoWebApi, NombreArchivoWebApi, False)
                            If Not EnvioApi AndAlso (OpcionesSubirWebApi.SubirWebApiFirmado OrElse OpcionesSubirWebApi.FirmarWebApi) Then
                                m_UltimaExcepcion = "No se han podido subir los documentos." & m_UltimaExcepcion
                                Return 500
                            Else
                                Try
                                    If Configuracion.DocDigitizer Then
                                        ComDocDigitizer.EnvioDocDigitizer(ArchResultado, Configuracion.DocDigitizerUrl, Configuracion.DocDigitizerPass, Configuracion.BBDDConfig)
                                    End If
                                Catch ex As Exception
                                    m_UltimaExcepcion = "No se han podido subir los documentos." & m_UltimaExcepcion
                                    Return 500
                                End Try
                            End If
                        End If
                        FacturasDigitalizadas = ArchResultado

                    End If

                Else
                    ' Licences flagged to allow only certified documents stop here with 8, before
                    ' any scanner acquisition.
                    If EstadoLicencia.DeboBloquearDigitalizacionNoCertificada Then
                        m_UltimaExcepcion = "Su licencia solo le permite digitalizar documentos certificados"
                        Return 8

                    End If
                    If m_Configuracion.SeparacionPorCodigoDeBarras Then
                        Escaner.PaginaSeparacionCodigoDeBarras = True
                        Escaner.ConfiguracionSeparacionPorCodigoDeBarras = New ConfiguracionSeparacionPorCodigoDeBarras With
                        {
                           .LocalizacionBusqueda = LocalizacionCodigoDeBarras.General,
                           .TipoCodigoEsperado = [Enum].Parse(GetType(FormatosCodigoBarras), CodigosDeBarras.ObtenerValorenumeradoTipoCodigoBarras(m_Configuracion.TipoEsperadoCodigoBarras)),
                           .ExpresionRegular = m_Configuracion.MascaraBusquedaCodeBar
                        }
                    End If
                    If m_Configuracion.PaginaSeparadora = 1 AndAlso m_Configuracion.IntegracionSap = CConfiguracion.BbddActiva.SQLite Then
                        Dim oCntPagSeparadoraNoCertificada As New CContadorSeparadorDocumentos
                        If m_Configuracion.ContadorSeparador = 1 Then
                            If Not oCntPagSeparadoraNoCertificada.SolicitarContador Then
                                m_UltimaExcepcion = Excepciones(1)
                                Return 1
                            Else
                                Dim rutaArchivoContador As String = IO.Path.Combine(CarpetaResultados, $"{oCntPagSeparadoraNoCertificada.Contador.ToString.Trim}.pdf")
                                If IO.File.Exists(rutaArchivoContador) Then
                                    m_UltimaExcepcion = $"Error en el contador, el archivo ya existe{vbCr}{rutaArchivoContador}"
                                    Return 1
                                End If
                            End If
                        End If
                        ' On this path the counter advances by FacturasScaneadas.Length, and no
                        ' web API or DocDigitizer send follows.
                        Resultado = Escaner.AdquirirLotePaginaSeparadora(m_Configuracion.APartirDE, FacturasScaneadas, CarpetaResultados, oCntPagSeparadoraNoCertificada.Contador)
                        If Resultado = 0 Then
                            If m_Configuracion.ContadorSeparador = 1 Then
                                Dim oLogDigitalizacion As New LogDigitalizacionPaginaSeparadora With
                                        {
                                          .ContadorIncial = oCntPagSeparadoraNoCertificada.Contador,
                                          .TotalDocumentos = FacturasScaneadas.Length
                                        }
                                oCntPagSeparadoraNoCertificada.Contador += oLogDigitalizacion.TotalDocumentos
                                oLogDigitalizacion.ContadorFinal = oCntPagSeparadoraNoCertificada.Contador - 1
                                oCntPagSeparadoraNoCertificada.GuardarContador()
                                oLogDigitalizacion.FechaHora = $"{Now.ToLongDateString}_{Now.ToLongTimeString}"
                                oLogDigitalizacion.DocumentosPDF = FacturasScaneadas
                                oLogDigitalizacion.GuardarLog()
                                oLogDigitalizacion.MostrarLog()
                            End If
                        End If
                        If Resultado > 0 Then
                            m_UltimaExcepcion = Escaner.UltimoError
                            MensajesError &= Escaner.UltimoError & vbNewLine
                        End If

                    Else
                        ' The web API send here gets empty path and name arguments. The
                        ' DocDigitizer step after it sits outside the Resultado = 0 test, so it
                        ' runs whatever the acquisition returned.
                        Resultado = Escaner.AdquirirLote(m_Configuracion.APartirDE, FacturasScaneadas, CarpetaResultados)
                        If Resultado > 0 Then
                            m_UltimaExcepcion = Escaner.UltimoError
                            MensajesError &= Escaner.UltimoError & vbNewLine
                        End If
                        If Resultado = 0 Then
                            Dim EnvioApi = EnvioWebapi(FacturasScaneadas, "", "", False)
                            If Not EnvioApi AndAlso (OpcionesSubirWebApi.SubirWebApiFirmado OrElse OpcionesSubirWebApi.FirmarWebApi) Then
                                m_UltimaExcepcion = "No se han podido subir los documentos." & m_UltimaExcepcion
                                Return 500
                            End If
                        End If

                        Try
                            If Configuracion.DocDigitizer Then
                                ComDocDigitizer.EnvioDocDigitizer(FacturasScaneadas, Configuracion.DocDigitizerUrl, Configuracion.DocDigitizerPass, Configuracion.BBDDConfig)
                            End If
                        Catch ex As Exception
                            m_UltimaExcepcion = "No se han podido subir los documentos." & m_UltimaExcepcion
                            Return 500
                        End Try
                    End If
                    FacturasDigitalizadas = FacturasScaneadas

                End If

                ' Usage counters grow by the number of scanned files, and only when the scanner
                ' returned a file array. For the limited licence, every child of the second node
                ' from the fourth onward is then logged with its num, docdigitalizados and
                ' docregistrados attributes.
                If EstadoLicencia.MaxDocumentos > 0 Then
                    'si hay documentos y está activa la licencia de digitalización limitada, control de digitalizaciones
                    If Not FacturasScaneadas Is Nothing Then
                        'incrementamos en el numero de documentos procesdos en el numero de digitalizaciones conrolandas en el fichero     
                        incrementarDigitalizacionesLite(FacturasScaneadas.Length, xmlFicControlLiteLocal, xmlFicControlLiteBD, pathFicheroControlLiteLocal, pathFicheroControlLiteBD)
                        'para pruebas
                        For i = 3 To xmlFicControlLiteLocal.ChildNodes(1).ChildNodes.Count - 1
                            Log("Áño: " & xmlFicControlLiteLocal.ChildNodes(1).ChildNodes(i).Attributes("num").Value & " Numero de digitalizaciones: " & xmlFicControlLiteLocal.ChildNodes(1).ChildNodes(i).Attributes("docdigitalizados").Value & " - Numero de registros: " & xmlFicControlLiteLocal.ChildNodes(1).ChildNodes(i).Attributes("docregistrados").Value)
                        Next
                    End If
                End If

                ' The per-workstation counter is incremented the same way, independently of the
                ' limited-licence counter above.
                If EstadoLicencia.DeboInformarEstadoPrograma Then
                    'si hay documentos y está activa la licencia de digitalización limitada, control de digitalizaciones
                    If Not FacturasScaneadas Is Nothing Then
                        'incrementamos en el numero de documentos procesdos en el numero de digitalizaciones conrolandas en el fichero     
                        IncrementarDigitalizacionesPorPuesto(FacturasScaneadas.Length, xmlFicControlPorPuesto, pathFicheroControlPorPuesto)
                    End If
                End If

            Catch ex As Exception
                ' Only this exact message is kept in m_UltimaExcepcion. Any other exception is
                ' logged and returns 500 with m_UltimaExcepcion still holding whatever was set
                ' before the throw.
                If (ex.Message = "No se ha podido acceder al escáner seleccionado") Then
                    m_UltimaExcepcion = ex.Message
                    Return 500
                End If
                Log(ex)
                Return 500
            End Try
            Return Resultado
        End Function

        ''' <summary>
        ''' This wraps the name in a new CTipoDocumento, so an unknown name is added to the stored
        ''' types. The folder defaults to NoProcesadas and secure metadata is off.
        ''' </summary>
        Public Function DigitalizarFacturas(ByVal TipoFactura As String) As Integer Implements _CUserFact.DigitalizarFacturas
            Return DigitalizarFacturas(New CTipoDocumento(TipoFactura), Nothing, False)
        End Function

        ''' <summary>
        ''' This is the same as the one-argument overload, except that the given folder is used when
        ''' it exists or can be created.
        ''' </summary>
        Public Function DigitalizarFacturas(ByVal TipoFactura As String, ByVal CarpetaResultados As String) As Integer Implements _CUserFact.DigitalizarFacturas
            Return DigitalizarFacturas(New CTipoDocumento(TipoFactura), CarpetaResultados, False)
        End Function

        ''' <summary>
        ''' With no type, the selection dialog is shown, and the results go to NoProcesadas.
        ''' </summary>
        Public Function DigitalizarFacturas() As Integer Implements _CUserFact.DigitalizarFacturas
            Return DigitalizarFacturas(Nothing, Nothing, False)
        End Function

        ''' <summary>
        ''' This is Shared and reports through shared fields: PaginaTotal, Total, Numero, Fecha and
        ''' bRealizandoOCR. It returns False when a value needed for the page is not found; Total is
        ''' only sought when pagina equals PaginaTot.
        ''' </summary>
        Private Shared Function ObtenerDatosCompleto(ByVal txtOCR As String, ByVal pagina As Integer, ByVal formatoNumero As String, ByVal formatoFecha As String, ByVal PaginaTot As Integer, Optional CIFProveedor As String = "",
                             Optional CIFCuentaExplotacion As String = "",
                             Optional CodPostalProveedor As String = "",
                             Optional CodPostalCuentaExplotacion As String = "") As Boolean
            PaginaTotal = PaginaTot
            ' Splitting on LF first and retrying on CR when there is a single piece handles both
            ' LF and CR-only text. With CRLF input, each line keeps a trailing CR.
            Dim lines() As String = txtOCR.Split(ControlChars.Lf)
            If lines.Length = 1 Then lines = txtOCR.Split(ControlChars.Cr)

            ' The parser receives all lines up front and is then driven by index. Its Pagina is
            ' set to the total page count, while InterpretarLinea gets the current page.
            Dim dCarac As New DigiFactIn.DatosAInterpretar.DatosInterpretados
            dCarac.Lineas = lines
            dCarac.Pagina = PaginaTotal
            dCarac.formatoFecha = formatoFecha
            dCarac.formatoNumero = formatoNumero
            dCarac.CIFProveedor = CIFProveedor
            dCarac.CIFCuentaExplotacion = CIFCuentaExplotacion
            dCarac.CodPostalProveedor = CodPostalProveedor
            dCarac.CodPostalCuentaExplotacion = CodPostalCuentaExplotacion

            Dim NumLinea As Integer = 0

            Dim Resultado As Boolean
            ' The loop variable is not passed on; only the running index tells the parser which
            ' line to read.
            For Each Linea As String In lines
                dCarac.InterpretarLinea(NumLinea, pagina)
                NumLinea = NumLinea + 1

            Next

            Resultado = True
            If Not IsNothing(dCarac) Then
                ' Each list is sorted so that a value can be taken from its end. On the last page,
                ' Total comes from the end of Numeros when that entry parses above zero, otherwise
                ' from the end of OtrosNumeros; if both are empty, the result is False.
                dCarac.OtrosNumeros.Sort()
                dCarac.Numeros.Sort()
                dCarac.OtrasFechas.Sort()
                If pagina = PaginaTotal Then

                    ' Double.Parse follows the current culture, so the entry's decimal separator
                    ' must match it or this throws.
                    If dCarac.Numeros.Count > 0 AndAlso Double.Parse(dCarac.Numeros(dCarac.Numeros.Count - 1).ToString) > 0 Then
                        Total = dCarac.Numeros(dCarac.Numeros.Count - 1).ToString
                    ElseIf dCarac.OtrosNumeros.Count > 0 Then
                        Total = dCarac.OtrosNumeros(dCarac.OtrosNumeros.Count - 1).ToString
                    ElseIf pagina = PaginaTotal Then
                        Resultado = False
                    End If

                End If

                ' A single OtraFactura wins over the first of OtrasFacturas. When neither exists
                ' and a number format was given, the result is False. When neither exists and no
                ' format was given, Numero keeps the value the shared field already held.
                If dCarac.OtraFactura <> "" Then
                    Numero = dCarac.OtraFactura
                ElseIf dCarac.OtrasFacturas.Count >= 1 Then
                    Numero = dCarac.OtrasFacturas(0).ToString
                ElseIf (formatoNumero <> "") Then
                    Resultado = False
                End If

                ' A single OtraFecha wins over the last of the sorted OtrasFechas, and each passes
                ' through comprobarFecha. Failure is reported only when a date format was given
                ' and Fecha is still empty; otherwise an earlier Fecha is kept.
                If dCarac.OtraFecha <> "" Then
                    bRealizandoOCR = True
                    Fecha = comprobarFecha(dCarac.OtraFecha)
                ElseIf dCarac.OtrasFechas.Count >= 1 Then
                    bRealizandoOCR = True
                    Dim ultimaFecha As String = dCarac.OtrasFechas(dCarac.OtrasFechas.Count - 1).ToString
                    Fecha = comprobarFecha(ultimaFecha)
                ElseIf formatoFecha <> "" And Fecha = "" Then
                    Fecha = comprobarFecha("")
                    Resultado = False
                End If

            End If
            Return Resultado

        End Function


    End Class
End Namespace
