' Registers the document shown in the form and moves through the batch of scanned images. The
' register handler makes sure an account, supplier and document type are chosen and builds the
' invoice. It checks for a PDF certificate when the type needs one, fills blank template fields
' with defaults and runs the invoice checks. It then registers the invoice with the current TIFF,
' updates the shared supplier and data-type lists and the plugin queue, and calls
' ContinuarDocSiguiente. itImagenes indexes the parallel arrays ImagenesTIFF, CertificadoPDF and
' ImagenesRealizadas, and itImgPasada grows by one per registered image. ContinuarDocSiguiente
' clears per-document state, picks an unfinished image, loads it and refreshes counters and
' buttons; the Siguiente/Anterior handlers move the index first and call it in browsing mode.
Imports DigiFactIn.DatosAInterpretar
Imports PririLia
Imports DalteRix
Imports LorroRa
Imports GartaRia

Imports System.IO

Partial Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form

    'Implementación estilo Factura Electrónica

    Private Sub btnRegistrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRegistrar.Click
        Try
            Dim codError As Integer
            Dim errorDatosValidacion As Boolean
            ' The shared error text is cleared first, because every check below appends to it and
            ' MostrarErrores shows whatever has built up during this attempt.
            DLLCOM.CUserFact.MensajesError = ""
            ' With no account set, a dialog picks one. Its choice goes into the NIF combo, into
            ' the account combo (matching the ItemEmpresa whose Empresa equals it) and onto an
            ' existing invoice. Cancelling the dialog abandons registration.
            If CuentaExplotacion Is Nothing Then
                Dim fcee As New FrmEdCuentasExplotacion(True)
                If fcee.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Me.cmbCuentasExplotacionNIF.SelectedItem = fcee.cmbCuentasExplotacion.SelectedItem
                    CuentaExplotacion = CType(cmbCuentasExplotacionNIF.SelectedItem, DLLCOM.CCuentaExplotacion)
                    If Factura IsNot Nothing Then Factura.m_CuentaExplotacion = CuentaExplotacion
                    For Each ce As ItemEmpresa In cmbCuentasExplotacion.Items
                        If CType(ce.Empresa, DLLCOM.CCuentaExplotacion) = CuentaExplotacion Then
                            cmbCuentasExplotacion.SelectedItem = ce
                        End If
                    Next
                Else
                    Exit Sub
                End If
            End If

            ' The invoice is built only once per document and needs an account, a supplier and a
            ' document type. Under VersionNotasDeDespacho the messages ask for an Empresa and a
            ' Modelo instead.
            If Factura Is Nothing Then
                If CuentaExplotacion Is Nothing Then
                    If Not EstadoLicencia.VersionNotasDeDespacho Then
                        MessageBox.Show("Debe seleccionar una Cuenta de Explotación", "DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show("Debe seleccionar una Empresa", "DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Exit Sub
                End If
                If Proveedor Is Nothing Then
                    If Not EstadoLicencia.VersionNotasDeDespacho Then
                        MessageBox.Show("Debe seleccionar un Proveedor", "DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show("Debe seleccionar un Modelo", "DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Exit Sub
                End If
                If TipoDoc Is Nothing Then
                    MessageBox.Show("Debe seleccionar un Tipo de Documento", "DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                ' The invoice is created with the template's data collection, alongside the
                ' account, supplier and document type checked above.
                Factura = New DLLCOM.CFactura(CuentaExplotacion, Proveedor, TipoDoc, Plantilla.ColDatos)
            End If
            ' certificadoFact stays empty for document types that need no certificate and is
            ' passed to Registrar as it is.
            Dim certificadoFact As String = ""
            If TipoDoc = "Factura Certificada" Or TipoDoc = "Nota de Gasto Certificada" Or TipoDoc = "Factura Electrónica" Then
                ' CertificadoPDF is indexed in step with the images, so Length > itImagenes guards
                ' the lookup. For example, with 3 certificates and itImagenes = 3 the certificate
                ' counts as missing.
                If Not CertificadoPDF Is Nothing AndAlso CertificadoPDF.Length > itImagenes Then
                    certificadoFact = CertificadoPDF(itImagenes)
                Else
                    DLLCOM.CUserFact.MensajesError = "No se ha encontrado el Certificado en PDF de la imagen, por tanto, no se puede registrar este documento como ""Factura Certificada"""
                    ' A missing certificate calls quitarFacturaCertificada, shows the error and
                    ' stops registration.
                    quitarFacturaCertificada()
                    MostrarErrores()
                    Exit Sub
                End If
            End If
            ' Each zone is tested against the ElseIf chain, and the first matching branch decides.
            ' A blank Numero-type field aborts with the missing-bastidor text, and a blank
            ' Fecha-type field aborts with the missing-invoice-number text, both taken from
            ' CasoExcepcion.
            errorDatosValidacion = False
            For Each zo As CZona In Plantilla.Zonas
                If zo.Dato.Valor Is Nothing AndAlso zo.Dato.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.Numero Then
                    DLLCOM.CUserFact.MensajesError = "No se puede registrar el Documento debido a: " & vbCrLf & _
                                                            Factura.Datos.CasoExcepcion(DatosAInterpretar.ECaso.Num_Bastidor_Inexistente) & vbCrLf & _
                                                            DLLCOM.CUserFact.MensajesError
                    MostrarErrores()
                    Exit Sub
                ElseIf EstadoLicencia.VersionNotasDeDespacho AndAlso zo.Dato.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.Numero AndAlso _
                    (Not Len(zo.Dato.Valor) = 17 Or Not IsNumeric(Strings.Right(CStr(zo.Dato.Valor), 5))) Then
                    ' Only reached with a non-blank value, since blanks were caught above. In
                    ' notes mode a value that is not 17 characters long, or whose last 5
                    ' characters are not numeric, asks for confirmation. For example, "ABC123" has
                    ' length 6 and prompts. No is the default button and cancels.
                    Dim errorNumBast As Boolean = False
                    errorNumBast = MsgBox("El Número de Bastidor parece incorrecto. ¿Desea Continuar?", MsgBoxStyle.Information Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "¿Desea Continuar?") = MsgBoxResult.No
                    If errorNumBast Then
                        Exit Sub
                    End If
                ElseIf zo.Dato.Valor Is Nothing AndAlso zo.Dato.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.Fecha Then
                    DLLCOM.CUserFact.MensajesError = "No se puede registrar el Documento debido a: " & vbCrLf & _
                                                            Factura.Datos.CasoExcepcion(DatosAInterpretar.ECaso.Num_Factura_Inexistente) & vbCrLf & _
                                                            DLLCOM.CUserFact.MensajesError
                    MostrarErrores()
                    Exit Sub
                ElseIf zo.Dato.Valor Is Nothing AndAlso Not zo.Dato.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.Numero AndAlso Not zo.Dato.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.Fecha AndAlso Not zo.Dato.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.PeriodoLiquidacion AndAlso Not zo.Dato.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.NumeroRegistroIVA Then
                    If zo.Dato.Tipo.tipoValor = DLLCOM.CTipoDato.ETipoValor.Moneda OrElse zo.Dato.Tipo.tipoValor = DLLCOM.CTipoDato.ETipoValor.Porcentaje Then
                        codError = zo.Dato.cambiarValor(0.0, DLLCOM.CDatoFactura.ETipoIntroduccion.Calculo)
                        If codError > 0 Then
                            DLLCOM.CUserFact.MensajesError = DLLCOM.CUserFact.MensajesError & zo.Dato.Tipo.TextoExtendido & vbTab & zo.Dato.UltimaExcepcion & vbCrLf
                        End If
                        errorDatosValidacion = True
                    ElseIf zo.Dato.Tipo.tipoValor = DLLCOM.CTipoDato.ETipoValor.Numero Then
                        codError = zo.Dato.cambiarValor(0, DLLCOM.CDatoFactura.ETipoIntroduccion.Calculo)
                        If codError > 0 Then
                            DLLCOM.CUserFact.MensajesError = DLLCOM.CUserFact.MensajesError & zo.Dato.Tipo.TextoExtendido & vbTab & zo.Dato.UltimaExcepcion & vbCrLf
                        End If
                        errorDatosValidacion = True
                    ElseIf zo.Dato.Tipo.tipoValor = DLLCOM.CTipoDato.ETipoValor.Cadena Then
                        ' String defaults do not set errorDatosValidacion, so blank text fields
                        ' alone never raise the default-values warning.
                        If zo.Dato.Tipo.TextoExtendido <> "LineasDetalle" Then
                            codError = zo.Dato.cambiarValor("", DLLCOM.CDatoFactura.ETipoIntroduccion.Calculo)
                            If codError > 0 Then
                                DLLCOM.CUserFact.MensajesError = DLLCOM.CUserFact.MensajesError & zo.Dato.Tipo.TextoExtendido & vbTab & zo.Dato.UltimaExcepcion & vbCrLf
                            End If
                        End If
                    ElseIf zo.Dato.Tipo.tipoValor = DLLCOM.CTipoDato.ETipoValor.Fecha Then
                        codError = zo.Dato.cambiarValor(Date.Today, DLLCOM.CDatoFactura.ETipoIntroduccion.Calculo)
                        If codError > 0 Then
                            DLLCOM.CUserFact.MensajesError = DLLCOM.CUserFact.MensajesError & zo.Dato.Tipo.TextoExtendido & vbTab & zo.Dato.UltimaExcepcion & vbCrLf
                        End If
                        errorDatosValidacion = True
                    End If
                ElseIf zo.Dato.Tipo.TextoExtendido = "LineasDetalle" Then
                    If zo.CntrlZona.LineasDetalleCajaControles IsNot Nothing Then
                        zo.Dato.CntrlDato.LineasDetalleCajaControles = zo.CntrlZona.LineasDetalleCajaControles
                    Else
                        If Not DLLCOM.CUserFact.ResultadoFormRecognition Is Nothing Then
                            zo.Dato.CntrlDato.LineasDetalleCajaControles = DLLCOM.CUserFact.ResultadoFormRecognition.Lines
                        End If
                    End If
                End If
            Next
            ' datosValidados is handed to Registrar. It turns False when a dialog reports the data
            ' as not validated, or when the amounts do not balance.
            Dim datosValidados As Boolean = True
            If errorDatosValidacion Then
                ' Both messages are prepended to the accumulated errors; the advice about OCR
                ' zones is left out when the template reads OCR through the clipboard.
                If Plantilla.OCRXPortapapeles Then
                    DLLCOM.CUserFact.MensajesError = "Se han introducido valores por defecto a los campos creados para esta plantilla, de tipo numérico y de fecha, que ha dejado en blanco." & vbCrLf & _
                                        DLLCOM.CUserFact.MensajesError
                Else
                    DLLCOM.CUserFact.MensajesError = "Se han introducido valores por defecto a los campos creados para esta plantilla, de tipo numérico y de fecha, que ha dejado en blanco." & vbCrLf & _
                                                        "Al dejar zonas OCR en blanco, puede que los datos leídos por OCR sean incorrectos. " & vbCrLf & _
                                                        "Se recomienda que utilice OCR Minucioso para esta plantilla, ubicado en Opc. Plantilla. " & vbCrLf & _
                                            DLLCOM.CUserFact.MensajesError
                End If
                ' Cancelling this dialog abandons registration. OK continues, and registers as
                ' unvalidated when the dialog's DatosValidados is False.
                Dim Fme As New FrmMensajesError(True, False)
                If Fme.ShowDialog = DialogResult.OK Then
                    If Not Fme.DatosValidados Then
                        datosValidados = False
                    End If
                Else
                    Exit Sub
                End If
            End If
            ' The check result decides the next step. An existing document number, a missing
            ' bastidor or a missing invoice number blocks registration. Unbalanced amounts
            ' register as unvalidated without asking. A counter alert or a number already used by
            ' a transferred invoice asks the user. Any other result continues unchanged.
            Dim caso As Integer = Factura.Datos.ComprobarFactura(False, True)
            Select Case caso
                Case DatosAInterpretar.ECaso.Num_Factura_Documento_Existente, DatosAInterpretar.ECaso.Num_Bastidor_Inexistente, DatosAInterpretar.ECaso.Num_Factura_Inexistente
                    DLLCOM.CUserFact.MensajesError = "No se puede registrar el Documento debido a: " & vbCrLf & _
                                                           Factura.Datos.CasoExcepcion(caso) & vbCrLf & _
                                                           DLLCOM.CUserFact.MensajesError
                    MostrarErrores()
                    Exit Sub
                Case DatosAInterpretar.ECaso.Importes_No_CuadradosBI_IVA_RE_RT_TOT
                    datosValidados = False
                Case DatosAInterpretar.ECaso.Alerta_Contador_DC, DatosAInterpretar.ECaso.Num_Factura_Documento_Existente_Factura_Traspasada
                    DLLCOM.CUserFact.MensajesError = "Al comprobar los datos del documento se ha detectado lo siguiente: " & vbCrLf & _
                                                       Factura.Datos.CasoExcepcion(caso) & vbCrLf & _
                                            DLLCOM.CUserFact.MensajesError
                    ' Same handling as the earlier dialog: cancel abandons, OK may clear
                    ' datosValidados.
                    Dim fme As New FrmMensajesError(True, True)
                    If fme.ShowDialog = DialogResult.OK Then
                        If Not fme.DatosValidados Then
                            datosValidados = False
                        End If
                    Else
                        Exit Sub
                    End If
            End Select
            ' An unsaved, non-minimal template opens the modification dialog before registering;
            ' its dialog result is not used.
            If Not Plantilla Is Nothing AndAlso Not Plantilla.PlantillaMinima AndAlso Not Plantilla.Guardada Then
                Dim Fpmod As New FrmPlantillaMod(Plantilla)
                Fpmod.ShowDialog()
            End If
            ' The editor lets go of the current image before Registrar receives its path and
            ' before the file is deleted below.
            cntrlEdImg.LiberarCurrentImagen()
            ' On success the invoice joins the shared m_Facturas (created on first use) and the
            ' TIFF is deleted. The slot is marked done, and itImgPasada grows so the remaining
            ' total shown by ContinuarDocSiguiente shrinks by one.
            If Factura.Registrar(ImagenesTIFF(itImagenes), certificadoFact, datosValidados) Then
                'Se ha registrado la Factura.
                If DLLCOM.CUserFact.m_Facturas Is Nothing Then
                    DLLCOM.CUserFact.m_Facturas = New DLLCOM.ColFacturas
                End If
                DLLCOM.CUserFact.m_Facturas.Add(Factura)
                If File.Exists(ImagenesTIFF(itImagenes)) Then
                    File.Delete(ImagenesTIFF(itImagenes))
                End If
                ImagenesRealizadas(itImagenes) = True
                itImgPasada += 1
                ' Errors while clearing the editor are swallowed, so the already registered
                ' invoice still leads to the next document.
                Try
                    cntrlEdImg.LimpiarAnotaciones()
                    cntrlEdImg.LimpiarSalir()
                Catch
                End Try
                ' The supplier's first registration sets TieneFactReg, merges the list from
                ' ObtenerProveedores into m_Proveedores, skipping any entry whose NIF or name is
                ' already there, and saves the merged list.
                If Proveedor.TieneFactReg = False Then
                    Proveedor.TieneFactReg = True
                    Dim listaProvRSE As DLLCOM.ColProveedores = ObtenerProveedores()

                    For Each proveedorRSE As DLLCOM.CProveedor In listaProvRSE
                        If DLLCOM.CUserFact.m_Proveedores.Contains(proveedorRSE.NIF) = False AndAlso ColeccionContieneProveedorConNombre(DLLCOM.CUserFact.m_Proveedores, proveedorRSE.Nombre) = False Then
                            DLLCOM.CUserFact.m_Proveedores.Add(proveedorRSE)
                        End If
                    Next
                    GuardarProveedores(DLLCOM.CUserFact.m_Proveedores)
                End If
                Dim bnuevosTipos = False
                ' Data types with id above 36 are marked Usado on first use; only a change
                ' triggers the save below.
                For Each zo As CZona In Plantilla.Zonas
                    If zo.Dato.Tipo.idTipoDato > 36 Then
                        If zo.Dato.Tipo.Usado = False Then
                            zo.Dato.Tipo.Usado = True
                            bnuevosTipos = True
                        End If
                    End If
                Next
                If bnuevosTipos Then
                    ' A fresh ColTiposDatos is walked, and created types whose enXML key is absent
                    ' from m_TiposDatos are added before saving.
                    Dim tiposDatos As DLLCOM.ColTiposDatos = New DLLCOM.ColTiposDatos
                    For Each tpt As DLLCOM.CTipoDato In tiposDatos
                        If tpt.DatoCreado AndAlso DLLCOM.CUserFact.m_TiposDatos.Item(tpt.enXML) Is Nothing Then DLLCOM.CUserFact.m_TiposDatos.Add(tpt)
                    Next
                    DLLCOM.CUserFact.m_TiposDatos.GuardarTiposDatos()
                End If

                ' The collection is new, so its Count is always 0 here and the plugin manager
                ' fills it every time.
                Dim ConectoresDisponibles As New ColItem
                If (ConectoresDisponibles.Count = 0) Then DLLCOM.CUserFact.oGestorPlugins.ConectoresAsociados(ConectoresDisponibles)

                ' Certified or electronic documents, with plugins extended and run on registration
                ' and at least one connector, send this single invoice through the plugin form. A
                ' result form then shows the XML of the last document sent. Exceptions are only
                ' logged, so the move to the next document still happens.
                If (Factura.TipoDocumento.Tipo = "Factura Certificada" Or _
                    Factura.TipoDocumento.Tipo = "Nota de Gasto Certificada" Or _
                        Factura.TipoDocumento.Tipo = "Factura Electrónica") AndAlso _
                    DLLCOM.CUserFact.m_Configuracion.ExtenderPlugins = 1 AndAlso DLLCOM.CUserFact.m_Configuracion.EjecutarPluginsAlRegistrar = 1 AndAlso Not ConectoresDisponibles Is Nothing AndAlso ConectoresDisponibles.Count > 0 Then
                    Try
                        Dim cols As New DLLCOM.ColFacturas
                        cols.Add(Factura)
                        Dim fep As New FrmEnviaraPlugins(True, True, cols)
                        fep.ShowDialog()
                        Dim resultado As System.Xml.XmlNode = DLLCOM.CUserFact.oGestorPlugins.ResultadoUltimoDocEnviado
                        Dim FInfo As New FrmCorrectResultYGestPlug(CuentaExplotacion.NIF, Factura.NumeroFactura, Proveedor.NIF, Factura.TipoDocumento.Tipo, Factura.PeriodoLiquidacion, Factura, resultado)
                        ' The "#" placeholder in the label text is replaced by the invoice number.
                        FInfo.lbInfo.Text = FInfo.lbInfo.Text.Replace("#", Factura.NumeroFactura)
                        FInfo.ShowDialog()
                    Catch ex As Exception
                        Log(ex.ToString)
                    End Try
                Else
                    ' With plugins extended but not run on registration, certified or electronic
                    ' invoices are queued in factAEnviar. The normal report is shown in this
                    ' branch whether or not the invoice was queued.
                    If DLLCOM.CUserFact.m_Configuracion.ExtenderPlugins = 1 AndAlso _
                    DLLCOM.CUserFact.m_Configuracion.EjecutarPluginsAlRegistrar = 0 AndAlso _
                    (Factura.TipoDocumento = "Factura Certificada" Or _
                    Factura.TipoDocumento = "Nota de Gasto Certificada" Or Factura.TipoDocumento = "Factura Electrónica") Then
                        DLLCOM.CUserFact.factAEnviar.Add(Factura)
                    End If
                    InformeNormal()
                End If
                ' Registration success moves on; a failed Registrar shows the errors and keeps the
                ' same document loaded.
                ContinuarDocSiguiente()
            Else
                MostrarErrores()
            End If
        Catch ex As Exception
            Log(ex)
            ' Any exception's message is appended to the accumulated errors before they are shown.
            DLLCOM.CUserFact.MensajesError = DLLCOM.CUserFact.MensajesError & vbCrLf & ex.Message
            MostrarErrores()
        End Try
    End Sub

    ''' <summary>
    ''' Reads Factura, CuentaExplotacion and Proveedor, so it must run before ContinuarDocSiguiente
    ''' sets Factura to Nothing.
    ''' </summary>
    Public Sub InformeNormal()
        Dim FInfo As New FrmCorrectResult(CuentaExplotacion.NIF, Factura.NumeroFactura, Proveedor.NIF, Factura.TipoDocumento.Tipo, Factura.PeriodoLiquidacion, Factura)
        FInfo.lbInfo.Text = FInfo.lbInfo.Text.Replace("#", Factura.NumeroFactura)
        FInfo.ShowDialog()
    End Sub

    ''' <summary>
    ''' The parameterless form is the post-registration path: it searches for another unfinished
    ''' image instead of trusting the current index.
    ''' </summary>
    Private Sub ContinuarDocSiguiente()
        ContinuarDocSiguiente(False)
    End Sub

    Private Sub ContinuarDocSiguiente(ByVal bNavegando As Boolean)
        Dim itcmbplantilla, itcmbprov As Integer
        Try
            ' Per-document state is reset. The selected template and supplier indexes are saved
            ' first so the template can be restored after the new image loads. Failures here are
            ' only logged.
            ListaNegraProveedores = Nothing
            Try
                cntrlEdImg.TextoPDF = ""
                DLLCOM.CUserFact.ResultadoFormRecognition = Nothing
                cntrlEdImg.YaseHechoOCRCognitivoPorZonas = 0
                itcmbplantilla = Me.cmbPlantillas.SelectedIndex
                itcmbprov = Me.cmbProveedorNIF.SelectedIndex
                For Each it In cmbPlantillas.Items
                    If TypeOf it Is DLLCOM.CPlantillaOCR Then
                        CType(it, DLLCOM.CPlantillaOCR).LimpiarDatos()
                    End If
                Next
                ' When the first template entry is selected, the current Plantilla is cleared as
                ' well as the listed templates.
                If cmbPlantillas.SelectedIndex = 0 Then Plantilla.LimpiarDatos()

                If Not Factura Is Nothing Then
                    Factura = Nothing
                    obDatosFactura = Nothing
                End If

                obDatosFactura = Nothing
                DLLCOM.CUserFact.Numero = String.Empty : DLLCOM.CUserFact.Fecha = String.Empty
                ' Garbage collection is forced after the references to the invoice and its data
                ' have been dropped.
                System.GC.Collect()
            Catch ex As Exception
                Log(ex)
            End Try
            Dim hayMas As Boolean

            ' When browsing, the caller has already moved itImagenes, so any index within
            ' ImagenesTIFF counts. Otherwise the search goes forward, then backward, for an
            ' unfinished image. For example, with done flags [T,F,T,F] and itImagenes = 2, the
            ' forward pass picks 3; if 3 were done, the backward pass picks 1. With none left,
            ' finalizarDigiAndOCR runs.
            If bNavegando Then
                If itImagenes < ImagenesTIFF.Length Then hayMas = True
            Else
                Try
                    If itImagenes < ImagenesRealizadas.Length Then
                        For k As Integer = itImagenes + 1 To ImagenesRealizadas.Length - 1
                            If Not ImagenesRealizadas(k) Then
                                itImagenes = k
                                hayMas = True
                                ' Exit Try leaves both loops at once, keeping the first unfinished
                                ' index found.
                                Exit Try
                            End If
                        Next
                    End If
                    If itImagenes > 0 Then
                        For k As Integer = itImagenes - 1 To 0 Step -1
                            If Not ImagenesRealizadas(k) Then
                                itImagenes = k
                                hayMas = True
                                Exit Try
                            End If
                        Next
                    End If
                Catch ex As Exception
                    Log(ex)
                End Try
            End If

            If hayMas Then
                ' For certified types (electronic ones excluded here), a next image without a
                ' certificate asks the user. Yes skips it through btnSaltarDoc_Click. No calls
                ' this method again, which searches onward from this index. Either way this call
                ' loads nothing.
                If (CertificadoPDF Is Nothing OrElse CertificadoPDF.Length <= itImagenes OrElse CertificadoPDF(itImagenes) Is Nothing) AndAlso (TipoDoc = "Factura Certificada" OrElse TipoDoc = "Nota de Gasto Certificada") Then
                    Select Case MessageBox.Show("Atención, está procesando documentos certificados, pero el documento a cargar a continuación no ha sido digitalizado correctamente." & ControlChars.Cr & ImagenesTIFF(itImagenes) & ControlChars.Cr & ControlChars.Cr & "¿Desea Descartar el documento?" & ControlChars.Cr & "Pulse Sí, para descartar el documento" & ControlChars.Cr & "Pulse No, para continuar con el siguiente documento.", "ATENCIÓN DOCUMENTO NO CERTIFICADO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        Case Windows.Forms.DialogResult.Yes
                            btnSaltarDoc_Click(Nothing, Nothing)
                        Case Windows.Forms.DialogResult.No
                            ContinuarDocSiguiente(False)
                    End Select
                    Exit Sub
                End If
                ' On a fresh load without SAP integration and with auto-detection on, controls
                ' stay disabled while the supplier is detected. bIniciadoAutoProvOCR is True only
                ' during GestionarAutoProveedor. Otherwise the controls are simply enabled.
                cntrlEdImg.asignarArchivo(ImagenesTIFF(itImagenes), True, TipoDoc)
                If Not bNavegando Then
                    If DLLCOM.CUserFact.m_Configuracion.IntegracionSap = 0 Then
                        If DLLCOM.CUserFact.m_Configuracion.AutoDetectarProveedores = 1 Then
                            HabilitarControlesConImagen(False)
                            HabilitacionPanelDerecha(False)
                            AutoDetectarProveedores()

                            bIniciadoAutoProvOCR = True
                            GestionarAutoProveedor()
                            bIniciadoAutoProvOCR = False
                        Else
                            HabilitarControlesSinImagen(True)

                        End If
                    Else
                        HabilitarControlesSinImagen(True)
                    End If
                Else
                    ' While browsing, the OCR button follows the template's OCR zones when
                    ' LeerImporte is 0 and is always enabled when it is 1.
                    If Not Plantilla Is Nothing And DLLCOM.CUserFact.m_Configuracion.LeerImporte = 0 Then
                        Me.btnOCR.Enabled = Plantilla.TieneZonasOCR
                    ElseIf DLLCOM.CUserFact.m_Configuracion.LeerImporte = 1 Then
                        Me.btnOCR.Enabled = True
                    End If
                    HabilitarControlesSinImagen(True)
                End If
                ' The previous template is restored only if the supplier selection did not change
                ' and auto-detection is off.
                If cmbProveedorNIF.SelectedIndex = itcmbprov AndAlso Not DLLCOM.CUserFact.m_Configuracion.AutoDetectarProveedores = 1 Then
                    cmbPlantillas.SelectedIndex = itcmbplantilla      'no cambia de modelo al cambiar los documentos
                End If
                ' itLabel counts unfinished images up to and including the current one, giving its
                ' 1-based position among those left. For example, with done flags [T,F,F] and
                ' itImagenes = 2, itLabel is 2 and the total is 3 - 1 = 2, shown as "2/2".
                Dim itLabel As Integer
                For k As Integer = 0 To ImagenesRealizadas.Length - 1
                    If Not ImagenesRealizadas(k) Then
                        itLabel += 1
                        If k = itImagenes Then Exit For
                    End If
                Next
                Me.lbNumDocs.Text = itLabel & "/" & ImagenesTIFF.Length - itImgPasada
                Me.numFacturaActual.Text = Convert.ToString(itLabel)
                Me.numFacturaTotal.Text = Convert.ToString(ImagenesTIFF.Length - itImgPasada)
                ' Both buttons are disabled first, because HabilitarBotonesNavegacion only ever
                ' enables them.
                btnDocSiguiente.Enabled = False
                btnDocAnterior.Enabled = False
                HabilitarBotonesNavegacion()
                If DLLCOM.CUserFact.m_Configuracion.DocDigitizer Then

                    ' With DocDigitizer, the invoice is taken from m_Facturas at the position
                    ' among remaining images, so that list must line up with the unfinished
                    ' images.
                    Factura = DLLCOM.CUserFact.m_Facturas.Item(itLabel - 1)
                    RellenarCamposDesdeDocDigitizer()
                End If
                ' With SAP integration or in notes mode, OCR starts automatically on fresh loads
                ' with its button disabled, but not while browsing.
                If DLLCOM.CUserFact.m_Configuracion.IntegracionSap = 1 OrElse EstadoLicencia.VersionNotasDeDespacho Then
                    If Not bNavegando Then
                        btnOCR.Enabled = False
                        btnOCR_Click(btnOCR, New EventArgs)
                    End If
                End If
            Else
                finalizarDigiAndOCR()
            End If
        Catch ex As Exception
            ' Errors are stored as the current error text, shown to the user and logged.
            DLLCOM.CUserFact.MensajesError = ex.Message
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A button is enabled only when an unfinished image exists in its direction from itImagenes.
    ''' </summary>
    Public Sub HabilitarBotonesNavegacion()
        Try
            If Not ImagenesRealizadas Is Nothing Then
                If itImagenes < ImagenesRealizadas.Length Then
                    For k As Integer = itImagenes + 1 To ImagenesRealizadas.Length - 1
                        If Not ImagenesRealizadas(k) Then
                            btnDocSiguiente.Enabled = True
                            Exit For
                        End If
                    Next
                End If
                If itImagenes > 0 Then
                    For k As Integer = itImagenes - 1 To 0 Step -1
                        If Not ImagenesRealizadas(k) Then
                            btnDocAnterior.Enabled = True
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves to the nearest unfinished image after the current one; if none exists, the index stays
    ''' and the current image reloads in browsing mode.
    ''' </summary>
    Private Sub DocumentoSiguiente(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDocSiguiente.Click
        For k As Integer = itImagenes + 1 To ImagenesRealizadas.Length - 1
            If Not ImagenesRealizadas(k) Then
                itImagenes = k
                Exit For
            End If
        Next
        ContinuarDocSiguiente(True)
    End Sub

    ''' <summary>
    ''' Mirror of DocumentoSiguiente, searching backward toward index 0.
    ''' </summary>
    Private Sub DocumentoAnterior(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDocAnterior.Click
        For k As Integer = itImagenes - 1 To 0 Step -1
            If Not ImagenesRealizadas(k) Then
                itImagenes = k
                Exit For
            End If
        Next
        ContinuarDocSiguiente(True)
    End Sub

End Class
