' Loads the account and document-type selectors, switches the form's buttons between waiting for a
' new batch and working through a loaded one, and runs scanner acquisition from btnAdquirir. A
' scan first passes licence and scanner checks and settles the document type. For certified types
' it then picks or verifies a certificate, optionally syncs time and builds signing metadata. One
' of several acquisition calls, chosen by the separator-page and barcode settings, fills
' ImagenesTIFF and CertificadoPDF, and the form loads those files through cargarDocumentos.
' ImagenesTIFF, itImgPasada and Factura are shared with the enable routines, which reset or read
' them, and errors gathered in CUserFact.MensajesError are shown together by
' M_Global.MostrarErrores at the end of the scan.
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Image
Imports PriviTix.DLLCOM
Imports FenbeNia
Imports PriviTix.CAzure
Imports GartaRia

Imports Newtonsoft.Json
Imports RestSharp

Partial Friend Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Muestra todas las empresas gestionadas por el usuario
    ''' </summary> 
    ''' <remarks></remarks>
    Private Sub cargarCuentasExplotacion()
        Try
            ' Both combos are emptied and refilled from the same list in the same order, so they
            ' stay index-aligned. The name combo holds ItemEmpresa wrappers and the NIF combo
            ' holds the CCuentaExplotacion objects themselves.
            If cmbCuentasExplotacion.Items.Count > 0 Then
                cmbCuentasExplotacion.SelectedIndex = -1
                cmbCuentasExplotacion.Items.Clear()
            End If
            If cmbCuentasExplotacionNIF.Items.Count > 0 Then
                cmbCuentasExplotacionNIF.SelectedIndex = -1
                cmbCuentasExplotacionNIF.Items.Clear()
            End If
            If Not CUserFact.m_CuentasExplotacion Is Nothing Then
                Dim empre As CCuentaExplotacion
                For Each empre In CUserFact.m_CuentasExplotacion
                    cmbCuentasExplotacion.Items.Add(New ItemEmpresa(empre))
                    cmbCuentasExplotacionNIF.Items.Add(empre)
                Next empre
                ' A single account is selected outright, but only in the name combo. With several,
                ' the current CuentaExplotacion is reselected by reference (Is), so an equal but
                ' different instance is not matched and the combo stays without a selection.
                If cmbCuentasExplotacion.Items.Count = 1 Then
                    cmbCuentasExplotacion.SelectedIndex = 0
                Else
                    If Not CuentaExplotacion Is Nothing Then
                        For Each itEmpresa As ItemEmpresa In cmbCuentasExplotacion.Items
                            If itEmpresa.Empresa Is CuentaExplotacion Then
                                cmbCuentasExplotacion.SelectedItem = itEmpresa
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If

            ' MostrarPorNombre picks the visible combo: 1 shows the name combo and any other value
            ' shows the NIF combo, while the menu check mark is on only for exactly 0. Only the
            ' visible combo is enabled and focused.
            tsmnMostrarPorNIF.Checked = IIf(CUserFact.m_Configuracion.MostrarPorNombre = 0, True, False)
            If CUserFact.m_Configuracion.MostrarPorNombre = 1 Then
                cmbCuentasExplotacionNIF.Visible = False
                cmbCuentasExplotacionNIF.Enabled = False
                cmbCuentasExplotacion.Visible = True
                cmbCuentasExplotacion.Enabled = True
                cmbCuentasExplotacion.Focus()
            Else
                cmbCuentasExplotacionNIF.Visible = True
                cmbCuentasExplotacionNIF.Enabled = True
                cmbCuentasExplotacionNIF.Focus()
                cmbCuentasExplotacion.Visible = False
                cmbCuentasExplotacion.Enabled = False
            End If

        Catch ex As Exception
            ' Errors are logged and reported but not rethrown, so the caller continues with
            ' whatever items were added before the failure.
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Try
    End Sub

    Private Sub cargarTiposDocumentos()
        Try
            ' The session list, when present, replaces the full m_TiposDocumentos list rather than
            ' adding to it.
            If cmbTipoDocumento.Items.Count > 0 Then
                cmbTipoDocumento.SelectedIndex = -1
                cmbTipoDocumento.Items.Clear()
            End If

            If Not CUserFact.TiposDocumentosSesion Is Nothing Then
                Dim tp As CTipoDocumento
                For Each tp In CUserFact.TiposDocumentosSesion
                    cmbTipoDocumento.Items.Add(tp)
                Next
            Else
                For Each tp As CTipoDocumento In CUserFact.m_TiposDocumentos
                    cmbTipoDocumento.Items.Add(tp)
                Next
            End If


            ' With no types the combo stays empty and unselected; with exactly one it is chosen
            ' whatever the configured type is.
            If cmbTipoDocumento.Items.Count = 1 Then
                cmbTipoDocumento.SelectedIndex = 0
            ElseIf cmbTipoDocumento.Items.Count > 1 Then
                ' FindStringExact takes the first item whose text equals the configured type,
                ' ignoring case. It returns -1 when none does, which leaves no selection.
                cmbTipoDocumento.SelectedIndex = cmbTipoDocumento.FindStringExact(CUserFact.m_Configuracion.TipoDocumento)
            End If

        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Public Sub HabilitarControlesSinImagen(ByVal SiNo As Boolean)
        Try
            ' All six batch buttons take the same state here; unlike HabilitarControlesConImagen,
            ' btnMasEliminar gets the plain value, and btnOCR and navigation are left untouched.
            btnSaltarDoc.Enabled = SiNo
            btnEliminarDoc.Enabled = SiNo
            btnFinalizarLote.Enabled = SiNo
            btnRegistrar.Enabled = SiNo
            btnMasRegistrar.Enabled = SiNo
            btnMasEliminar.Enabled = SiNo
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ControlFacturasPro.HabilitarControlesSinImagen", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Public Sub HabilitarControlesConImagen(ByVal SiNo As Boolean)
        Try
            ' When enabling, btnOCR turns on whenever LeerImporte is 1 and otherwise follows
            ' Plantilla.TieneZonasOCR. With LeerImporte other than 1 and no Plantilla, btnOCR
            ' keeps its previous state.
            If SiNo = True Then

                If CUserFact.m_Configuracion.LeerImporte = 1 Then
                    btnOCR.Enabled = True
                    If Not Plantilla Is Nothing Then
                        cntrlEdImg.EsPlantillaMinima = Plantilla.PlantillaMinima
                    End If
                Else
                    If Not Plantilla Is Nothing Then
                        cntrlEdImg.EsPlantillaMinima = Plantilla.PlantillaMinima
                        btnOCR.Enabled = Plantilla.TieneZonasOCR
                    End If
                End If
            Else
                btnOCR.Enabled = False
            End If

            btnSaltarDoc.Enabled = SiNo
            btnEliminarDoc.Enabled = SiNo
            btnFinalizarLote.Enabled = SiNo
            btnRegistrar.Enabled = SiNo
            btnMasRegistrar.Enabled = SiNo
            If SiNo Then
                ' btnMasEliminar is switched on only when more than one image lies beyond the pass
                ' index. With 5 images and itImgPasada 3, 5 - 3 = 2 enables it; with itImgPasada 4
                ' the difference is 1 and the button keeps its current state.
                If ImagenesTIFF.Length - itImgPasada > 1 Then
                    btnMasEliminar.Enabled = True
                End If
            Else
                btnMasEliminar.Enabled = False
            End If
            ' Navigation buttons are refreshed only on enable; disabling leaves them as they were.
            If SiNo Then
                HabilitarBotonesNavegacion()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ControlFacturasPro.HabilitarControlesConImagen", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Public Sub HabilitarControlesObtenerImagen(ByVal SiNo As Boolean)
        Try
            btnProcesarDir.Enabled = SiNo
            ' btnAdquirir stays disabled whenever PuedeDigitalizar is False, whatever SiNo says,
            ' and its EnabledChanged handler carries the same state to btnConfAdq.
            btnAdquirir.Enabled = If(M_Global.PuedeDigitalizar = False, False, SiNo)

            ' Acquisition buttons take SiNo and the registration buttons take its opposite, so the
            ' form is either waiting for images or working through a loaded batch.
            btnProcesarDoc.Enabled = SiNo
            btnRegistrar.Enabled = Not SiNo
            btnMasRegistrar.Enabled = Not SiNo

            ' Enabling acquisition discards the current batch. Image arrays, both position
            ' counters and Factura are cleared before a forced collection, so the next scan starts
            ' from index 0.
            If SiNo Then
                Try
                    ImagenesTIFF = Nothing
                    ImagenesRealizadas = Nothing
                    itImgPasada = 0
                    itImagenes = 0
                    Try
                        If Not Factura Is Nothing Then
                            Factura = Nothing
                        End If
                        GC.Collect()
                    Catch ex As Exception
                        M_Global.Log(ex)
                    End Try

                Catch ex As Exception


                End Try


            End If
        Catch ex As Exception
            M_Global.Log(ex)
        End Try


    End Sub

    Public Sub HabilitarControlesObtenerImagen()
        ' Returns the form to waiting for a new batch and drops the current one.
        HabilitarControlesObtenerImagen(True)
    End Sub

    Public Sub DeshabilitarControlesObtenerImagen()
        ' Switches the form to working on a batch; no batch state is reset on this path.
        HabilitarControlesObtenerImagen(False)
    End Sub

    Private Sub btnAdquirir_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdquirir.EnabledChanged
        ' Keeps the settings button in step with btnAdquirir, so any code that disables scanning,
        ' such as a failed scanner check, also disables its settings menu.
        btnConfAdq.Enabled = btnAdquirir.Enabled
    End Sub

    Private Sub btnAdquirir_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdquirir.VisibleChanged
        btnConfAdq.Visible = btnAdquirir.Visible
    End Sub

    Private Sub GestionLocalizacionBotonera()
        btnDocDigitizer.Visible = CUserFact.m_Configuracion.DocDigitizer

    End Sub

    Private Sub btnAdquirir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdquirir.Click

        Try
            ' The lite limit is checked only when the licence caps documents (MaxDocumentos > 0),
            ' and the per-station block only when the licence must report program state. Either
            ' block returns before anything is scanned and before MostrarErrores.
            If EstadoLicencia.MaxDocumentos > 0 Then
                If M_Global.LiteBloqueada = True Then ' supera la licencia lite
                    Call M_Global.Advertencia("No se ha podido digitalizar la imagen, DigiFactIn está bloqueado")
                    Return
                End If
            End If
            If EstadoLicencia.DeboInformarEstadoPrograma = True Then
                If M_Global.ControlPorPuestoBloqueado = True Then
                    Call M_Global.Advertencia("No se ha podido digitalizar la imagen, DigiFactIn está bloqueado")
                    Return
                End If
            End If
            ' A missing compatible scanner disables btnAdquirir, and through its EnabledChanged
            ' handler btnConfAdq too, until something re-enables it.
            If Not M_Global.ComprobarEscaner() Then
                btnAdquirir.Enabled = False
                Call M_Global.Advertencia("No se ha localizado dispositivo de digitalización compatible")
                Return
            End If
        Catch ex As Exception
            ' An exception in these checks is only logged, and the method still goes on to
            ' acquire.
            M_Global.Log(ex)
        End Try
        Try

            ' With LeerImporte 1 and a supplier already typed, only Factura is dropped so the
            ' supplier entry survives for the next document; otherwise the whole screen is reset.
            If (CUserFact.m_Configuracion.LeerImporte = 1) AndAlso (cmbProveedor.Text <> "") Then
                Factura = Nothing
            Else
                reinicializarPantalla()
            End If
            Dim dirArchivos As String
            Try
                ImagenesTIFF = Nothing
                CertificadoPDF = Nothing
                ImagenesRealizadas = Nothing
            Catch ex As Exception
                M_Global.Log(ex)
            End Try

            ' With no document type chosen, the user picks one in a dialog whose list index is
            ' applied to the reloaded combo, so both must list the types in the same order. If
            ' TipoDoc is still Nothing afterwards, the next test throws and the outer Catch
            ' records the message.
            If TipoDoc Is Nothing Then
                Dim frmDoc As New FrmEdTiposDocumentos(True)
                frmDoc.lbTitulo.Text = My.Resources.Cadenas.SelectDocument '"Seleccione Tipo de Documento"
                If frmDoc.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                    Try
                        cntrlEdImg.LimpiarAnotaciones()
                    Catch
                    End Try
                    Exit Sub
                Else
                    cargarTiposDocumentos()
                    cmbTipoDocumento.SelectedIndex = frmDoc.lstBTiposDocumentos.SelectedIndex
                End If
            End If
            ' Electronic invoices are turned away before any scanner object is created, after
            ' clearing annotations left in the editor.
            If TipoDoc.Tipo = "Factura Electrónica" Then
                MessageBox.Show("La factura electrónica no se puede digitalizar, ya que si se ha impreso y se digitaliza se convierte en factura certificada." & vbCr & "Cambie el Tipo de documento", "Error: Tipo de documento Factura Electrónica", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Try
                    cntrlEdImg.LimpiarAnotaciones()
                Catch
                End Try
                Exit Sub
            End If


            ' Clears the text and the zone OCR flag the editor still holds from the previous
            ' document.
            cntrlEdImg.TextoPDF = ""
            cntrlEdImg.YaseHechoOCRCognitivoPorZonas = 0

            Dim resultado
            resultado = False

            ' Scans go to a folder per document type inside NoProcesadas. With NoProcesadas
            ' "C:\Pend" and type "Factura Certificada", Path.Combine gives "C:\Pend\Factura
            ' Certificada", which CreaRuta receives.
            dirArchivos = M_Arrays.CreaRuta(IO.Path.Combine(CUserFact.m_Configuracion.NoProcesadas, TipoDoc.Tipo))
            ' NoMostrarForm 0 shows FrmUtilADF before every scan, and cancelling it ends the click
            ' without scanning; tsmnNumeroPagina toggles this setting.
            If CUserFact.m_Configuracion.NoMostrarForm = 0 Then
                Dim formADF As New FrmUtilADF
                If formADF.ShowDialog() <> DialogResult.OK Then
                    MessageBox.Show("Acción cancelada por el usuario", My.Resources.Resources.ResourceManager.GetString("C_APPLICATION_NAME"))
                    Exit Sub
                End If
            End If
            ' Certified types take the signing path, which needs a certificate, optional time sync
            ' and metadata; every other type goes to plain acquisition.
            If TipoDoc.Tipo = "Factura Certificada" Or TipoDoc.Tipo = "Nota de Gasto Certificada" Or TipoDoc.Tipo = "Factura Electrónica" Then

                ' The certificate dialog opens when no certificate is configured or one must be
                ' picked for each scan. Otherwise the configured certificate must be found on the
                ' machine, or the scan is abandoned with an error.
                If CUserFact.m_Configuracion.Certificado.Length = 0 Or CUserFact.m_Configuracion.SeleccionarCertificadoAlEscanear = 1 Then
                    Dim formCertif As New FrmCertificado
                    If formCertif.ShowDialog <> DialogResult.OK Then
                        MessageBox.Show("Acción cancelada por el usuario", My.Resources.Resources.ResourceManager.GetString("C_APPLICATION_NAME"))
                        Exit Sub
                    End If
                Else
                    If Not M_Global.VerificarExisteCertificado() Then
                        If CUserFact.m_Configuracion.SeleccionarCertificadoAlEscanear = 1 AndAlso String.IsNullOrEmpty(M_Global.CertificadoSeleccionadoAlEscanear) Then
                            Dim frmCert As New FrmCertificado
                            frmCert.lbRazon.Text = "Selección del certificado en esta sesión"
                            If frmCert.ShowDialog <> DialogResult.OK Then
                                MessageBox.Show("Acción cancelada por el usuario", My.Resources.Resources.ResourceManager.GetString("C_APPLICATION_NAME"))
                                Exit Sub
                            End If
                            M_Global.CertificadoSeleccionadoAlEscanear = frmCert.txtCertificado.Text

                        Else
                            CUserFact.MensajesError = "No se ha localizado el certificado en el sistema"
                            M_Global.MostrarErrores()
                            Exit Sub
                        End If
                    End If
                End If

                ' With time stamping on, a nonzero result from SincronizarConROA aborts the scan
                ' after showing the accumulated errors.
                If CUserFact.m_Configuracion.SelladoTiempo = 1 Then
                    If M_Global.SincronizarConROA() <> 0 Then
                        M_Global.MostrarErrores()
                        Return
                    End If
                End If

                ' Dim metadatos(2) gives three entries, indexes 0 to 2, each a title and
                ' description pair passed to every certified acquisition call below.
                Dim metadatos(2) As Quabetra.ScanDoc.TMetadatos
                metadatos(0).Titulo = "Referencia de Homologacion"
                metadatos(0).Descripcion = "0520A319F218D85C"
                metadatos(1).Titulo = "Marca de Hora"
                ' Hour and minute are zero-padded (9:05 gives "T09:05"), and the offset is taken
                ' from the machine's time zone.
                metadatos(1).Descripcion = Format(Now, "yyyy-MM-ddTHH:mmzzz")
                metadatos(2).Titulo = "Software+Version"
                metadatos(2).Descripcion = My.Resources.Resources.ResourceManager.GetString("C_APPLICATION_NAME")

                Dim xScan As Quabetra.ScanDoc
                ' An empty EscanerAsociado builds the scanner with the Boolean constructor;
                ' otherwise the configured scanner name is passed.
                If String.IsNullOrEmpty(CUserFact.m_Configuracion.EscanerAsociado) Then
                    xScan = New Quabetra.ScanDoc(True)
                Else
                    xScan = New Quabetra.ScanDoc(CUserFact.m_Configuracion.EscanerAsociado)
                End If
                xScan.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)

                EstablecerConfiguracionFirmaVisible.Establecer(xScan)

                xScan.OmitirTiff = CUserFact.m_Configuracion.OmitirTIFF
                xScan.UsarTwain32 = If(CUserFact.m_Configuracion.USarTwain32 = 0, False, True)

                ' TipoCompresionTif 0 selects LZW; any other value selects CCITT Group 4, which
                ' stores black and white only.
                If CUserFact.m_Configuracion.TipoCompresionTif = 0 Then
                    xScan.TipoCompresionTif = FreeImageAPI.FREE_IMAGE_SAVE_FLAGS.TIFF_LZW
                Else
                    xScan.TipoCompresionTif = FreeImageAPI.FREE_IMAGE_SAVE_FLAGS.TIFF_CCITTFAX4
                End If
                If TipoDoc.Tipo = "Copia Auténtica (ENI)" Then
                End If
                Try
                    xScan.MostrarUI = If(CUserFact.m_Configuracion.MostrarDriverTwain = 1, True, False)
                Catch ex As Exception
                    M_Global.Log(ex)
                End Try
                ' PaginaSeparacion is set for any PaginaSeparadora above 0, but the separator-page
                ' call runs only for exactly 1 with IntegracionSap 0. A value of 2, for instance,
                ' sets the flag yet goes on to the barcode or plain call.
                xScan.PaginaSeparacion = If(CUserFact.m_Configuracion.PaginaSeparadora > 0, True, False)
                Dim mycontador As New CContadorSeparadorDocumentos
                If CUserFact.m_Configuracion.PaginaSeparadora = 1 AndAlso CUserFact.m_Configuracion.IntegracionSap = 0 Then
                    If CUserFact.m_Configuracion.ContadorSeparador = 1 Then
                        ' When separator counting is on, the counter is requested first, and a
                        ' refusal ends the click without a message.
                        If Not mycontador.SolicitarContador() Then
                            Exit Sub
                        End If
                    End If

                    ' A return above 0 is treated as failure and appends the scanner's last error.
                    ' Otherwise, with PDFs produced and counting on, the counter advances:
                    ' starting at 10 with 3 PDFs, the log records 10 to 12 and 13 is saved for the
                    ' next batch.
                    If xScan.AdquirirLoteCertificarPaginaSeparadora(CUserFact.m_Configuracion.APartirDE, CUserFact.m_Configuracion.Certificado, M_Global.CntCrr, False, metadatos, ImagenesTIFF, CertificadoPDF, dirArchivos, mycontador.Contador) > 0 Then
                        CUserFact.MensajesError = CUserFact.MensajesError & xScan.UltimoError() & vbCrLf
                    Else
                        If CertificadoPDF IsNot Nothing Then
                            If CUserFact.m_Configuracion.ContadorSeparador = 1 Then
                                Dim registro As New LogDigitalizacionPaginaSeparadora
                                registro.ContadorIncial = mycontador.Contador
                                registro.TotalDocumentos = CertificadoPDF.Length
                                mycontador.Contador = mycontador.Contador + registro.TotalDocumentos
                                registro.ContadorFinal = mycontador.Contador - 1
                                mycontador.GuardarContador()
                                registro.FechaHora = Now.ToLongDateString + "_" + Now.ToLongTimeString
                                registro.DocumentosPDF = CertificadoPDF
                                registro.GuardarLog()
                                registro.MostrarLog()

                            End If
                        End If
                    End If
                ElseIf CUserFact.m_Configuracion.SeparacionPorCodigoDeBarras = 1 Then
                    ' Barcode separation sets its configuration and then reapplies the
                    ' visible-signature settings; the return value of this acquisition is not
                    ' checked.
                    xScan.PaginaSeparacionCodigoDeBarras = True
                    xScan.ConfiguracionSeparacionPorCodigoDeBarras = ObtenerConfiguracionCodigoDeBarras.Obtener
                    EstablecerConfiguracionFirmaVisible.Establecer(xScan)
                    xScan.AdquirirLoteCodigoDeBarras(0, ImagenesTIFF, CertificadoPDF, CUserFact.m_Configuracion.Certificado, metadatos, dirArchivos, True)
                Else
                    If xScan.AdquirirLoteCertificar(CUserFact.m_Configuracion.APartirDE, CUserFact.m_Configuracion.Certificado, M_Global.CntCrr, False, metadatos, ImagenesTIFF, CertificadoPDF, dirArchivos, False) > 0 Then
                        CUserFact.MensajesError = CUserFact.MensajesError & xScan.UltimoError() & vbCrLf
                    End If
                End If
            Else
                ' Licences limited to certified documents stop here, before any scanner object is
                ' created.
                If EstadoLicencia.DeboBloquearDigitalizacionNoCertificada Then
                    MsgBox("Su licencia solo le permite digitalizar documentos certificados." & vbCrLf &
                           "Seleccione Factura Certificada como Tipo de Documento.", vbCritical, "Control de Licencia")
                    Exit Sub
                End If

                quitarFacturaCertificada()

                Dim xScan As Quabetra.ScanDoc
                If String.IsNullOrEmpty(CUserFact.m_Configuracion.EscanerAsociado) Then
                    xScan = New Quabetra.ScanDoc(True)
                Else
                    xScan = New Quabetra.ScanDoc(CUserFact.m_Configuracion.EscanerAsociado)
                End If

                xScan.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)

                EstablecerConfiguracionFirmaVisible.Establecer(xScan)
                xScan.OmitirTiff = CUserFact.m_Configuracion.OmitirTIFF
                xScan.UsarTwain32 = If(CUserFact.m_Configuracion.USarTwain32 = 0, False, True)
                Try
                    xScan.MostrarUI = If(CUserFact.m_Configuracion.MostrarDriverTwain = 1, True, False)
                Catch ex As Exception
                    M_Global.Log(ex)
                End Try

                ' Same separator-page flow as the certified branch but without signing, counting
                ' TIFF files instead. Starting at 10 with 4 images, the log records 10 to 13 and
                ' 14 is saved.
                If CUserFact.m_Configuracion.PaginaSeparadora = 1 AndAlso CUserFact.m_Configuracion.IntegracionSap = 0 Then
                    Dim mycontador As New CContadorSeparadorDocumentos
                    If CUserFact.m_Configuracion.ContadorSeparador = 1 Then
                        If Not mycontador.SolicitarContador() Then
                            CUserFact.MensajesError = CUserFact.MensajesError & "Error en el contador de archivos"
                            Exit Sub
                        End If
                    End If
                    Dim resultadoTemp = xScan.AdquirirLotePaginaSeparadora(CUserFact.m_Configuracion.APartirDE, ImagenesTIFF, dirArchivos, mycontador.Contador)
                    If resultadoTemp = 0 Then
                        If CUserFact.m_Configuracion.ContadorSeparador = 1 Then
                            Dim registro As New LogDigitalizacionPaginaSeparadora
                            registro.ContadorIncial = mycontador.Contador
                            registro.TotalDocumentos = ImagenesTIFF.Length
                            mycontador.Contador = mycontador.Contador + registro.TotalDocumentos
                            registro.ContadorFinal = mycontador.Contador - 1
                            mycontador.GuardarContador()
                            registro.FechaHora = Now.ToLongDateString + "_" + Now.ToLongTimeString
                            registro.DocumentosPDF = ImagenesTIFF
                            registro.GuardarLog()
                            registro.MostrarLog()
                        End If
                    End If
                    If resultadoTemp > 0 Then
                        CUserFact.MensajesError = CUserFact.MensajesError & xScan.UltimoError() & vbCrLf
                    End If

                Else
                    ' Plain acquisition, where only a return above 0 is treated as an error.
                    If xScan.AdquirirLote(CUserFact.m_Configuracion.APartirDE, ImagenesTIFF, dirArchivos) > 0 Then
                        CUserFact.MensajesError = CUserFact.MensajesError & xScan.UltimoError() & vbCrLf
                    End If
                End If


            End If
            ' ImagenesTIFF left as Nothing is taken to mean no page was scanned; otherwise the new
            ' images are loaded into the form.
            If ImagenesTIFF Is Nothing Then
                M_Global.Advertencia("No se ha digitalizado imagen alguna,   " & vbCrLf &
                "compruebe que esté bien conectado el dispositivo,   " & vbCrLf &
                "y que haya hojas en el alimentador.   ")
            Else
                cargarDocumentos(False)
            End If

            ' Lite licences add the scanned image count to their counters. Then each child from
            ' index 3 of the second top-level node in the local control XML is logged with its
            ' num, docdigitalizados and docregistrados attributes.
            If (EstadoLicencia.MaxDocumentos > 0) And Not ImagenesTIFF Is Nothing Then
                M_Global.incrementarDigitalizacionesLite(ImagenesTIFF.Length, M_Global.xmlFicControlLiteLocal, M_Global.xmlFicControlLiteBD, M_Global.pathFicheroControlLiteLocal, M_Global.pathFicheroControlLiteBD)
                Dim nodo As Int32 = 0
                For nodo = 3 To M_Global.xmlFicControlLiteLocal.ChildNodes.Item(1).ChildNodes.Count - 1
                    M_Global.Log("Áño: " & M_Global.xmlFicControlLiteLocal.ChildNodes.Item(1).ChildNodes.Item(nodo).Attributes("num").Value & _
                              " Numero de digitalizaciones: " & M_Global.xmlFicControlLiteLocal.ChildNodes.Item(1).ChildNodes.Item(nodo).Attributes("docdigitalizados").Value & _
                              " - Numero de registros: " & M_Global.xmlFicControlLiteLocal.ChildNodes.Item(1).ChildNodes.Item(nodo).Attributes("docregistrados").Value)
                Next
            End If

            ' Per-station licences record the same image count in their own control file.
            If (EstadoLicencia.DeboInformarEstadoPrograma) And Not ImagenesTIFF Is Nothing Then
                M_Global.IncrementarDigitalizacionesPorPuesto(ImagenesTIFF.Length, M_Global.xmlFicControlPorPuesto, M_Global.pathFicheroControlPorPuesto)

            End If
        Catch ex As Exception
            ' Exceptions join MensajesError, so the single MostrarErrores call after the Try shows
            ' them together with the scanner errors gathered above.
            CUserFact.MensajesError = CUserFact.MensajesError & ex.Message
            M_Global.Log(ex)
        End Try

        M_Global.MostrarErrores()
    End Sub

    Private Sub btnConfAdq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfAdq.Click
        ' bIniciado stays False while check marks are set from configuration, so handlers that
        ' test it, such as tsmnNumeroPagina_Click, write nothing back during this sync.
        bIniciado = False
        tsmnNumeroPagina.Checked = CUserFact.m_Configuracion.NoMostrarForm = 0
        tsmnUtilizarCodigoBarras.Checked = CUserFact.m_Configuracion.SeparacionPorCodigoDeBarras <> 0
        tsmnUtilizarPaginaSeparadora.Checked = CUserFact.m_Configuracion.PaginaSeparadora = 1
        tsmnDriverTwain.Checked = CUserFact.m_Configuracion.MostrarDriverTwain = 1
        bIniciado = True
        ' The menu opens just below the clicked button, at btnAdquirir's horizontal position, in
        ' pnDerecha coordinates.
        cnMenuAdquirir.Show(pnDerecha, btnAdquirir.Location.X, CType(sender, Button).Location.Y + CType(sender, Button).Size.Height)
    End Sub

    Private Sub tsmnNumeroPagina_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmnNumeroPagina.Click
        Try
            If bIniciado Then
                ' A checked item means NoMostrarForm 0, so the page dialog shows before each scan.
                ' Checking it also clears separator-page and barcode separation, while unchecking
                ' changes only NoMostrarForm; either way the configuration is saved at once.
                CUserFact.m_Configuracion.NoMostrarForm = IIf(tsmnNumeroPagina.Checked = True, 0, 1)
                If tsmnNumeroPagina.Checked = True Then
                    tsmnUtilizarPaginaSeparadora.Checked = False
                    tsmnUtilizarCodigoBarras.Checked = False
                    CUserFact.m_Configuracion.PaginaSeparadora = 0
                    CUserFact.m_Configuracion.SeparacionPorCodigoDeBarras = 0
                End If
                CUserFact.m_Configuracion.GuardarCambios()
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Try
    End Sub


End Class
