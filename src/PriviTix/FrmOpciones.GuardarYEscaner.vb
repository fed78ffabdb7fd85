' Holds the options dialog's event handlers, which read and write the shared
' CUserFact.m_Configuracion object. Most checkbox, combo, number and folder handlers write their
' value straight into that object, but only once bInicializado is set. btnGuardarCambios_Click
' copies the remaining control values, persists them with GuardarCambios and reloads the shared
' lists. When the base folder was changed, it also offers to copy the old data and recomputes the
' per-year document control XML. Scanner handlers share the form-level scan instance, and help
' text for each tab is loaded on demand into rtBInfo. Every close of the form ends in
' FrmOpciones_FormClosed, which calls Cargar on the configuration.
Imports PriviTix.DLLCOM
Imports System.ComponentModel
Imports Quabetra
Imports System.Text
Imports TWAINWorkingGroup.TWAIN
Imports LorroRa
Imports PriviTix.Nucleo
Imports System.IO
Imports PriviTix.SepDocs
Imports DigifactinCrypt
Imports GartaRia

Partial Friend Class FrmOpciones
    Inherits System.Windows.Forms.Form

#Region "Cargar ayuda"
    ''' <summary>
    ''' Turns a tab name into its RTF help resource and a help index from 0 to 5, then loads that
    ''' text into rtBInfo. Any name that matches no case falls back to the general help with index
    ''' 0. TbControl_Click reads bAyudaCargada by tab position, so a tab is skipped only when its
    ''' position equals the index set here.
    ''' </summary>
    Private Sub cargarAyuda(nombre As String)
        Dim nAyuda As Integer = 0
        Dim bytesAyuda As Byte()

        ' Every flag is cleared first, so afterwards only the help just loaded is marked as
        ' present.
        For i As Integer = 0 To bAyudaCargada.Length - 1
            bAyudaCargada(i) = False
        Next

        Dim txtAyuda = My.Resources.OpcionesGenerales
        Select Case nombre
            Case Me.tpArchivos.Name
                txtAyuda = My.Resources.OpcionesArchivos
                nAyuda = 1
            Case Me.tpOpAvanzadas.Name
                txtAyuda = My.Resources.OpcionesAvanzadas
                nAyuda = 2
            Case Me.tpEscaner.Name
                txtAyuda = My.Resources.OpcionesEscaner
                nAyuda = 3
            Case Me.tpActualizaciones.Name
                txtAyuda = My.Resources.OpcionesActualizacion
                nAyuda = 4
            Case Me.tpCertificacion.Name
                txtAyuda = My.Resources.OpcionesCertificacion
                nAyuda = 5
        End Select

        ' The resource is a string of RTF markup, so it is encoded to UTF-8 bytes and streamed
        ' into the RichTextBox as RichText rather than plain text.
        bytesAyuda = System.Text.Encoding.UTF8.GetBytes(txtAyuda)
        Dim objStream As New MemoryStream(bytesAyuda)
        rtBInfo.LoadFile(objStream, RichTextBoxStreamType.RichText)
        bAyudaCargada(nAyuda) = True

    End Sub
#End Region
#Region "Botones"

    ''' <summary>
    ''' Shown modally with this form as owner, so it centres over the options dialog.
    ''' </summary>
    Private Sub btnEdDatosEmpresa_Click(sender As Object, e As EventArgs) Handles btnEdDatosEmpresa.Click
        Dim frmCuentas As FrmEdCuentasExplotacion
        frmCuentas = New FrmEdCuentasExplotacion
        frmCuentas.StartPosition = FormStartPosition.CenterParent
        frmCuentas.ShowDialog(Me)
    End Sub

    Private Sub btnEdDatosProveedores_Click(sender As Object, e As EventArgs) Handles btnEdDatosProveedores.Click
        Dim frmProveedores As FrmEdProveedores
        frmProveedores = New FrmEdProveedores
        frmProveedores.StartPosition = FormStartPosition.CenterParent
        frmProveedores.ShowDialog()
    End Sub

    Private Sub btnEdTipoDocs_Click(sender As Object, e As EventArgs) Handles btnEdTipoDocs.Click
        Dim frmTipoDocs As FrmEdTiposDocumentos
        frmTipoDocs = New FrmEdTiposDocumentos

        frmTipoDocs.StartPosition = FormStartPosition.CenterParent
        ' Copies this form's TopMost setting, so the dialog is not hidden behind the options form
        ' when that form is topmost.
        frmTipoDocs.TopMost = Me.TopMost

        frmTipoDocs.ShowDialog()
    End Sub

    ''' <summary>
    ''' The order of steps matters. Control values are copied into the configuration and persisted
    ''' first. Then the waiting period is updated and the shared lists are reloaded. Then queued log
    ''' entries are sent, the base-folder change is handled, and the form closes. An exception after
    ''' GuardarCambios is logged by the outer Catch, and the form then stays open.
    ''' </summary>
    Private Sub btnGuardarCambios_Click(sender As Object, e As EventArgs) Handles btnGuardarCambios.Click
        CUserFact.m_Configuracion.HacerfirmaVisible = hacerFirmaVisibleCheckBox.Checked

        ' This setting is stored as the integer 1 or 0, not as a Boolean.
        If chkSeleccionarCertificadoAlEscanear.Checked Then
            CUserFact.m_Configuracion.SeleccionarCertificadoAlEscanear = 1
        Else
            CUserFact.m_Configuracion.SeleccionarCertificadoAlEscanear = 0
        End If
        CUserFact.m_Configuracion.PdfEncriptar = chkEncriptacion.Checked
        CUserFact.m_Configuracion.PdfAddMetadatos = chkMetadatosArchivo.Checked
        CUserFact.m_Configuracion.ENI = cbMetadatosENI.Checked
        CUserFact.m_Configuracion.ConvertirPdftoPdfA = chkConvertirPDF_A_PDFA.Checked
        ' Both service keys go through M_Encriptar.Encriptar before they are stored, while the
        ' endpoint texts are stored exactly as typed.
        CUserFact.m_Configuracion.OcrCognitivoKey = M_Encriptar.Encriptar(textBox_OcrKey.Text, "")
        CUserFact.m_Configuracion.OcrCognitivoExtremo = textBox_OcrExtremo.Text

        CUserFact.m_Configuracion.OCRFormRecognizerKey = M_Encriptar.Encriptar(TextBoxFormRecognizerKEy.Text, "")
        CUserFact.m_Configuracion.OCRFormRecognizerExtremo = TextBoxOCRFormRecognizer.Text

        ' Tipo is read late-bound from the selected combo item, so an item must be selected when
        ' the user saves.
        CUserFact.m_Configuracion.TipoDocumento = cmbTipoDocumento.SelectedItem.Tipo
        CUserFact.m_Configuracion.MascaraBusquedaCodeBar = txtMascara.Text
        CUserFact.m_Configuracion.DocDigitizer = IIf(cbDocDigitizer.Checked, 1, 0)
        CUserFact.m_Configuracion.DocDigitizerUrl = txtExtremoDocDigitizer.Text
        CUserFact.m_Configuracion.DocDigitizerPass = txtKeyDocDigitizer.Text
        CUserFact.m_Configuracion.DocDigitizerConceptos = IIf(cbDocDigitizerConceptos.Checked, 1, 0)


        ' Persisting happens before the folder work below, which reads m_Configuracion.Procesadas
        ' and already expects the new folder there.
        CUserFact.m_Configuracion.GuardarCambios()

        Try
            Try
                ' The period is changed only when it differs from the current one.
                ' Convert.ToUInt16 throws for values outside 0 to 65535, and the inner Catch logs
                ' that without stopping the rest of the save.
                If Convert.ToDouble(ndUltimaComprobacion.Value) <> CUserFact.m_Configuracion.Actualizador.PeriodoEspera Then
                    CUserFact.m_Configuracion.CambiarPeriodoEspera(Convert.ToUInt16(ndUltimaComprobacion.Value))
                End If

            Catch ex As Exception
                Log(ex)
            End Try

            ' Reloads the shared lists so that edits made in the sub-dialogs opened from this form
            ' are picked up.
            CUserFact.m_CuentasExplotacion = ObtenerCuentasExplotacion()
            CUserFact.m_Proveedores = ObtenerProveedores()
            CUserFact.m_TiposDocumentos = ObtenerTiposDocumentos(False)

            ' Each queued log entry is sent on its own. A failing entry is silently skipped, so it
            ' stops neither the other entries nor the save.
            If EnviarLogs IsNot Nothing Then
                For Each oEnviarLog In EnviarLogs
                    Try
                        XmlLog(oEnviarLog.tipo, oEnviarLog.usuario, oEnviarLog.General, oEnviarLog.selladoTiempo)
                    Catch

                    End Try

                Next
            End If
            Try
                ' bCambiaCarpeta and antProcesadas are set by txtCarpetasProcesadas_TextChanged;
                ' antProcesadas holds the folder in use before the first valid change.
                If (bCambiaCarpeta) Then
                    ' The copy is offered only when the new folder has no "recipient" file. The
                    ' default button is No, so pressing Enter keeps the new folder without
                    ' copying.
                    If Not File.Exists(Path.Combine(txtCarpetaBase.Text, "recipient")) Then
                        If MessageBox.Show("¿Desea copiar la base de datos actual a la nueva ubicación?" & vbCrLf & vbCrLf & "Si desea continuar con esta base de datos en otra ubicación pulse sobre ""Sí""" & vbCrLf & "por el contrario, si desea iniciar una base de datos pulse sobre ""No""", "Cambio de Carpeta Base de DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                            ComenzarEsperaPlain("Cargando contenido...")
                            Try
                                ' The Finally closes the wait dialog even if the directory copy
                                ' throws.
                                M_Arrays.CopiarDirectorio(antProcesadas, txtCarpetaBase.Text)
                            Finally
                                terminarEsperaPlain()
                            End Try
                        End If
                    End If
                    ' The per-year control recount runs only when the licence sets a document
                    ' limit, that is when MaxDocumentos is above zero.
                    If EstadoLicencia.MaxDocumentos > 0 Then

                        ComenzarEsperaPlain("Cargando contenido...")
                        Dim bErrorCargaxml, bMaxRegistrosSuperados As Boolean
                        Dim sLineaAInsertar As String
                        Dim sRutaIndice As String
                        Dim fechaUltimaModifBD, fechaUltimaModifLocal As String
                        Dim xmlFicControlLiteActual, xmlFicControlLiteActualTemp As Xml.XmlDocument

                        ' Waits for the background control thread to finish before the control XML
                        ' variables below are recomputed.
                        If CUserFact.hiloControlLite IsNot Nothing AndAlso CUserFact.hiloControlLite.IsAlive Then CUserFact.hiloControlLite.Join()
                        bErrorCargaxml = False
                        bMaxRegistrosSuperados = False
                        sRutaIndice = Path.Combine(antProcesadas, "indx\000000000000")

                        ' The first pass runs against the old folder. The error and limit flags it
                        ' leaves are kept as a baseline in the next two lines.
                        guardarMaxDocsRegistDigitPorAnnoLite(antProcesadas, xmlFicControlLiteLocal, xmlFicControlLiteBD, bMaxRegistrosSuperados, bErrorCargaxml, sLineaAInsertar,
                                                                 pathFicheroControlLiteLocal(), sRutaIndice)

                        ' These snapshots let the block at the end lock the application only for
                        ' conditions that first appear with the new folder.
                        Dim bErrorCargaxmlOld As Boolean = bErrorCargaxml
                        Dim bMaxRegistrosSuperadosOld As Boolean = bMaxRegistrosSuperados

                        ' Counts the documents in the new folder, because CambiarProcesadas has
                        ' already switched m_Configuracion.Procesadas.
                        xmlFicControlLiteActualTemp = numeroDocumentosRegistDigitPorAnnoLite(CUserFact.m_Configuracion.Procesadas)


                        xmlFicControlLiteActual = maxDocsRegistDigitPorAnnoLite(xmlFicControlLiteLocal, xmlFicControlLiteActualTemp, bMaxRegistrosSuperados, bErrorCargaxml, False, False, CUserFact.m_Configuracion.Procesadas)


                        ' When the new location has no BD control file, its directories are
                        ' created. The combined result then becomes both the local and the BD
                        ' control, and is written to both files.
                        If Not File.Exists(pathFicheroControlLiteBD()) Then

                            'Si el fichero de control BD no existe, cambiamos de carpeta, y ha veces, crearemos la estructura allí, por tanto, debemos crear los subdirectorios
                            crearSubDirectoriosRuta(Path.GetDirectoryName(pathFicheroControlLiteBD()))

                            xmlFicControlLiteLocal = xmlFicControlLiteActual
                            xmlFicControlLiteBD = xmlFicControlLiteActual
                            guardarXmlEnArchivoControlLocalYDeBD(xmlFicControlLiteActual, sLineaAInsertar, pathFicheroControlLiteLocal(), pathFicheroControlLiteBD())
                        Else


                            ' When the BD control file loads, it is merged into the current result
                            ' and both files are rewritten. When it fails to load,
                            ' bErrorCargaxmlOld is forced to True, which suppresses both lock
                            ' messages below.
                            If cargaXmlDeArchivoControlBD(xmlFicControlLiteBD, pathFicheroControlLiteBD(), fechaUltimaModifBD, fechaUltimaModifLocal, xmlFicControlLiteLocal, pathFicheroControlLiteLocal()) Then

                                xmlFicControlLiteActual = maxDocsRegistDigitPorAnnoLite(xmlFicControlLiteActual, xmlFicControlLiteBD, bMaxRegistrosSuperados, bErrorCargaxml, False, False, CUserFact.m_Configuracion.Procesadas)

                                xmlFicControlLiteLocal = xmlFicControlLiteActual
                                xmlFicControlLiteBD = xmlFicControlLiteActual

                                guardarXmlEnArchivoControlLocalYDeBD(xmlFicControlLiteActual, sLineaAInsertar, pathFicheroControlLiteLocal(), pathFicheroControlLiteBD())
                            Else
                                bErrorCargaxmlOld = True
                            End If

                        End If

                        ' Worked cases: an old error flag of False and a new one of True set
                        ' LiteBloqueada and show the inconsistency message. If the error was
                        ' already present before the change, nothing is shown.
                        If bErrorCargaxml AndAlso Not bErrorCargaxmlOld Then
                            LiteBloqueada = True
                            mostrarMensajeBloqueoPorInconsistencia()
                        ElseIf bMaxRegistrosSuperados AndAlso Not bMaxRegistrosSuperadosOld AndAlso Not bErrorCargaxmlOld Then
                            LiteBloqueada = True
                            mostrarMensajeBloqueoPorPasarNumeroRegistros()
                        End If

                        terminarEsperaPlain()
                    End If
                End If

            Catch ex As Exception
                ' The wait dialog is opened only inside the MaxDocumentos branch, so it is closed
                ' here under the same condition.
                If EstadoLicencia.MaxDocumentos > 0 Then
                    terminarEsperaPlain()
                End If
                Log(ex)
            End Try

            ' Closing raises FormClosed, which calls Cargar on the configuration.
            Me.Close()
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
#End Region

#Region "Combos"
    ''' <summary>
    ''' The bInicializado guard makes every handler ignore the change events raised while the form
    ''' fills its controls, so loading does not write values back.
    ''' </summary>
    Private Sub cmbTipoGestion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipoGestion.SelectedIndexChanged
        If Me.bInicializado Then
            CUserFact.m_Configuracion.TipoGestion = Me.cmbTipoGestion.SelectedIndex
        End If
    End Sub
#End Region

#Region "Carpetas"
    ''' <summary>
    ''' The folder is applied only when the text names a directory that exists. Partial paths typed
    ''' along the way are ignored.
    ''' </summary>
    Private Sub txtCarpetaNoProcesadas_TextChanged(sender As Object, e As EventArgs) Handles txtCarpetaNoProcesadas.TextChanged
        If Me.bInicializado Then
            If IO.Directory.Exists(Me.txtCarpetaNoProcesadas.Text) Then
                CUserFact.m_Configuracion.CambiarNoProcesadas(Me.txtCarpetaNoProcesadas.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The previous Procesadas folder is recorded only on the first valid change. After several
    ''' edits, antProcesadas is still the original folder, which the save uses as the copy source
    ''' and for the old-folder count.
    ''' </summary>
    Private Sub txtCarpetasProcesadas_TextChanged(sender As Object, e As EventArgs) Handles txtCarpetaBase.TextChanged
        If Me.bInicializado Then
            If IO.Directory.Exists(Me.txtCarpetaBase.Text) Then
                If Not bCambiaCarpeta Then
                    bCambiaCarpeta = True
                    antProcesadas = CUserFact.m_Configuracion.Procesadas
                End If

                ' The configuration switches at once, before any save, so later code that reads
                ' Procesadas already sees the new folder.
                CUserFact.m_Configuracion.CambiarProcesadas(Me.txtCarpetaBase.Text)

            End If
        End If
    End Sub

    Private Sub CmdSelCarpetaSinProcesar_Click(sender As Object, e As EventArgs) Handles CmdSelCarpetaSinProcesar.Click
        Dim dlg As New FolderBrowserDialog
        dlg.ShowNewFolderButton = True
        dlg.Description = "Seleccione Carpeta para guardar las No Procesadas"

        Try
            ' Preselects the current folder only if it exists. Any exception from the check or the
            ' assignment is swallowed, and the dialog simply opens without a preselection.
            If Not String.IsNullOrEmpty(txtCarpetaNoProcesadas.Text) AndAlso IO.Directory.Exists(txtCarpetaNoProcesadas.Text) Then
                dlg.SelectedPath = txtCarpetaNoProcesadas.Text
            End If
        Catch

        End Try

        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtCarpetaNoProcesadas.Text = dlg.SelectedPath
        End If

    End Sub

    Private Sub CmdSelCarpetaImagen_Click(sender As Object, e As EventArgs) Handles btnCambiarCarpeta.Click
        Dim dlg As New FolderBrowserDialog
        dlg.ShowNewFolderButton = True
        dlg.Description = "Seleccione Carpeta para guardar las Procesadas"

        If Not String.IsNullOrEmpty(Me.txtCarpetaBase.Text) AndAlso IO.Directory.Exists(Me.txtCarpetaBase.Text) Then
            dlg.SelectedPath = Me.txtCarpetaBase.Text
        End If

        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' The chosen folder is accepted only if its structure fits the period-management
            ' setting. Accepting it sets the text, which raises txtCarpetasProcesadas_TextChanged.
            ' On rejection the text box is left unchanged and an error is shown.
            If puedoCambiarGestionPeriodos(dlg.SelectedPath, chkGestionPeriodosCerrados.Checked) Then
                Me.txtCarpetaBase.Text = dlg.SelectedPath
            Else
                CUserFact.MensajesError = "La estructura de carpetas de la ruta seleccionada no coincide con el sistema de gestión de periodos." & vbCrLf & "Selecciona una carpeta vacia o una carpeta con una estructura válida."
                MostrarErrores()
            End If


        End If
    End Sub
#End Region

#Region "Botones"
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
#End Region


#Region "Al Cerrar"
    ''' <summary>
    ''' Runs on every close, whether after saving or after cmdCancel, and calls Cargar on the
    ''' configuration that the handlers changed directly.
    ''' </summary>
    Private Sub FrmOpciones_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        CUserFact.m_Configuracion.Cargar()
    End Sub
#End Region

#Region "TAB Certificados"
    ''' <summary>
    ''' A positive result means failure, and result 5 returns without showing any message. On zero,
    ''' an existing exported file path is put into txtCertificado, which raises
    ''' txtCertificado_TextChanged and so AsignarCertificado.
    ''' </summary>
    Private Sub btnExportCert_Click(sender As Object, e As EventArgs) Handles btnExportCert.Click

        Dim objCertificado As New CertificarDoc
        Dim ResultadoExportacion As Integer

        ResultadoExportacion = objCertificado.ExportarCertificado(Path.Combine(DirectorioConfiguracionUsuario(), "CertificadoAportado.pfx"))

        If ResultadoExportacion > 0 Then
            If ResultadoExportacion <> 5 Then
                MessageBox.Show(objCertificado.UltimoError, "Seleccionar Certificado")
            End If
            Return
        End If
        If File.Exists(Path.Combine(DirectorioConfiguracionUsuario(), "CertificadoAportado.pfx")) Then
            Me.txtCertificado.Text = Path.Combine(DirectorioConfiguracionUsuario(), "CertificadoAportado.pfx")
        End If

    End Sub

    ''' <summary>
    ''' Uses the same result convention as the export: above zero is failure and 5 is silent. On
    ''' success, Certificado is filled through the argument and written to txtCertificado.
    ''' </summary>
    Private Sub btnSelecCert_Click(sender As Object, e As EventArgs) Handles btnSelecCert.Click
        Dim objCertificado As New CertificarDoc
        Dim Certificado As String


        Dim ResultadoSeleccionCertificado As Integer

        ResultadoSeleccionCertificado = objCertificado.SeleccionarCertificado(Certificado)

        If ResultadoSeleccionCertificado > 0 Then
            If ResultadoSeleccionCertificado <> 5 Then
                MessageBox.Show(objCertificado.UltimoError)
            End If
            Return
        End If
        Me.txtCertificado.Text = Certificado

    End Sub

    ''' <summary>
    ''' The scanner licence is validated before the selection box is shown. Any positive result
    ''' shows the scanner's last error.
    ''' </summary>
    Private Sub CmdSeleccionarEscaner_Click(sender As Object, e As EventArgs)
        Dim oScan As New Quabetra.ScanDoc
        oScan.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
        Dim resultado As Integer
        resultado = oScan.MostarCuadroSeleccion()
        If resultado > 0 Then MessageBox.Show(oScan.UltimoError(), "Seleccionar Escáner")
    End Sub
    Private Sub cmdApply_Click(sender As Object, e As EventArgs)
        Dim frmAbout As New FrmAbout
        frmAbout.ShowDialog()
    End Sub

#Region "Certificado"
    Private Sub btnBuscarCertificado_Click(sender As Object, e As EventArgs) Handles btnBuscarCertificado.Click

        Dim dlg As OpenFileDialog


        dlg = New OpenFileDialog
        dlg.Filter = "Certificados PKCS #12 (*.pfx)|*.pfx|Todos los archivos (*.*)|*.*"
        dlg.Title = "Seleccione Certificado a utilizar"
        Try
            ' The dialog starts in the current certificate's folder only if that folder exists.
            ' Exceptions from GetDirectoryName on a malformed path are swallowed.
            If Not String.IsNullOrEmpty(txtCertificado.Text) AndAlso IO.Directory.Exists(IO.Path.GetDirectoryName(txtCertificado.Text)) Then
                dlg.InitialDirectory = IO.Path.GetDirectoryName(txtCertificado.Text)
            End If
        Catch

        End Try
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtCertificado.Text = dlg.FileName
        End If


    End Sub
#End Region

#End Region

    Private Sub btnSelecEscanerAsociado_Click(sender As Object, e As EventArgs) Handles btnSelecEscanerAsociado.Click
        Dim frmSelec As FrmSelecDspUtilizar

        Try
            ' A False result stops here with a warning. An exception from the check is only
            ' logged, and the selection dialog still opens.
            If Not ComprobarEscaner() Then
                Advertencia("No se ha localizado dispositivo de digitalización compatible")
                Return
            End If
        Catch ex As Exception
            Log(ex)
        End Try


        frmSelec = New FrmSelecDspUtilizar()

        If frmSelec.ShowDialog() = DialogResult.OK Then
            ' The device list and control states are refreshed before the chosen scanner name is
            ' stored in the configuration.
            Me.txtEscanerAsociado.Text = frmSelec.DispositivoAUtilizar
            Me.reajustarControles()
            CUserFact.m_Configuracion.EscanerAsociado = Me.txtEscanerAsociado.Text
        End If

    End Sub


#Region "Pestaña escaner"
    ''' <summary>
    ''' Creates a new scan instance on each call, configured with the licence and the 32-bit TWAIN
    ''' option, and lists the TWAIN devices. With no devices, it disables the scanner controls,
    ''' shows the errors and returns False. Otherwise it enables chkShowUI and btnModificarDT and
    ''' returns True; the other controls disabled in the empty case are not re-enabled here.
    ''' </summary>
    Private Function reajustarControles() As Boolean

        Dim dispositivos() As TW_IDENTITY
        reajustarControles = False

        Try
            CUserFact.MensajesError = ""
            scan = New Quabetra.ScanDoc()
            scan.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
            scan.UsarTwain32 = chkUSarTwain32.Checked
            ' A non-zero return records the error but does not stop. dispositivos may then be
            ' Nothing, which the check below handles.
            If scan.ObtenerDispositivos(dispositivos) <> 0 Then
                CUserFact.MensajesError = scan.UltimoError()
                Log("Error al obtener los dispositivos. Función reajustarControles. Error: " & scan.UltimoError())
            End If
            ' Each product name is followed by one space, so two devices named A and B give "A B
            ' ".
            Dim dispositivosDirectos As String = String.Empty
            If Not dispositivos Is Nothing Then
                For Each twD In dispositivos
                    dispositivosDirectos &= twD.ProductName.Get() _
                                            & " "
                Next

            End If

            If dispositivos Is Nothing OrElse dispositivos.Length = 0 Then
                Log("No se ha obtenido ningún dispositivo. No hay dispositivos de digitalización con conexión via Twain en este equipo")
                ' The message is appended to any error already recorded from ObtenerDispositivos.
                CUserFact.MensajesError = CUserFact.MensajesError & "No hay dispositivos de digitalización con conexión via Twain en este equipo"
                MostrarErrores()
                btnSelecEscanerAsociado.Enabled = False
                ChkDuplex.Enabled = False
                chkShowUI.Enabled = False
                numDApartirDe.Enabled = False
                ChkPreguntar.Enabled = False
                btnModificarDT.Enabled = False
                chkPaginaSeparadora.Enabled = False
                btnImprimirPaginaSeparadora.Enabled = False


                Return False
            Else
                chkShowUI.Enabled = True
                btnModificarDT.Enabled = True
                reajustarControles = True
            End If

        Finally
        End Try

    End Function
#End Region

#Region "Ayuda"
    ''' <summary>
    ''' Help is loaded only when the flag for the selected tab position is not yet set. cargarAyuda
    ''' clears the other flags, so returning to an earlier tab loads its help again.
    ''' </summary>
    Private Sub TbControl_Click(sender As Object, e As EventArgs) Handles TbControl.Click
        With TbControl.SelectedTab
            If Not bAyudaCargada(TbControl.SelectedIndex) Then
                cargarAyuda(TbControl.SelectedTab.Name)
            End If
        End With
    End Sub
#End Region

#Region "Modificar Driver Twain"
    Private Sub btnModificarDT_Click(sender As Object, e As EventArgs) Handles btnModificarDT.Click
        ' If the scanner is not yet loaded, the device list is refreshed first, and the handler
        ' stops when no TWAIN device is present.
        If Not bEscanerCargado Then
            If Not reajustarControles() Then Return
        End If
        Try
            Try
                ComenzarEsperaPlain("Cargando contenido...")

                If scan Is Nothing Then
                    scan = New Quabetra.ScanDoc()
                    scan.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
                End If
                scan.UsarTwain32 = chkUSarTwain32.Checked
                ' An empty text or the "Dispositivo por defecto" label both load the default
                ' device, by passing an empty name.
                If String.IsNullOrEmpty(Me.txtEscanerAsociado.Text) OrElse (Me.txtEscanerAsociado.Text = "Dispositivo por defecto") Then
                    scan.cargarDispositivo("")
                Else
                    scan.cargarDispositivo(Me.txtEscanerAsociado.Text)
                End If

            Finally
                terminarEsperaPlain()
            End Try
            ' The wait dialog is closed before the driver dialog opens, so the driver dialog is
            ' not covered by it.
            If scan.ModificaDT Then
                terminarEsperaPlain()
                scan.ModifcarDriverTwain()
            End If

        Catch ex As Exception
            Log(ex)
        Finally
            terminarEsperaPlain()
        End Try

    End Sub
#End Region

#Region "Opciones generales"
    Private Sub CheckedChanged(sender As Object, e As EventArgs)
        If Me.bInicializado Then

        End If

    End Sub

    ''' <summary>
    ''' Zero is skipped. Coming from 1, whose previous value is kept in Tag, the value goes to -1;
    ''' from any other value it goes to 1. For example, stepping down 1 to 0 gives -1, and stepping
    ''' up -1 to 0 gives 1. The assignment raises this handler again with a non-zero value, and that
    ''' nested call stores it in APartirDE.
    ''' </summary>
    Private Sub numDApartirDe_ValueChanged(sender As Object, e As EventArgs) Handles numDApartirDe.ValueChanged

        If Me.bInicializado Then
            If numDApartirDe.Value = 0 Then
                If numDApartirDe.Tag = 1 Then
                    numDApartirDe.Value = -1
                Else
                    numDApartirDe.Value = 1
                End If
            Else
                CUserFact.m_Configuracion.APartirDE = numDApartirDe.Value
            End If
        End If
        ' Tag is updated even before initialisation, so the first user change already has a
        ' previous value to compare with.
        numDApartirDe.Tag = numDApartirDe.Value
    End Sub

    Private Sub ChkNoPreguntar_CheckedChanged(sender As Object, e As EventArgs) Handles ChkPreguntar.CheckedChanged
        If Me.bInicializado Then
            ' The mapping is inverted: a checked box stores 0 in NoMostrarForm, and an unchecked
            ' box stores 1.
            If ChkPreguntar.Checked Then
                CUserFact.m_Configuracion.NoMostrarForm = 0
            Else
                CUserFact.m_Configuracion.NoMostrarForm = 1
            End If
        End If
    End Sub

    Private Sub chkShowUI_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowUI.CheckedChanged
        If Me.bInicializado Then
            CUserFact.m_Configuracion.MostrarDriverTwain = IIf(chkShowUI.Checked, 1, 0)
        End If
    End Sub

    Private Sub ChkDuplex_CheckedChanged(sender As Object, e As EventArgs) Handles ChkDuplex.CheckedChanged
        If Me.bInicializado Then
            CUserFact.m_Configuracion.Duplex = IIf(ChkDuplex.Checked, 1, 0)
        End If
    End Sub


#End Region

#Region "Archivos"
    Private Sub chkOmitirTIFF_CheckedChanged(sender As Object, e As EventArgs) Handles chkOmitirTIFF.CheckedChanged
        If Me.bInicializado Then
            CUserFact.m_Configuracion.OmitirTIFF = IIf(chkOmitirTIFF.Checked, 1, 0)
        End If
    End Sub
#End Region

#Region "Avanzadas"


    ''' <summary>
    ''' A non-empty path is passed to AsignarCertificado. A positive result clears the box, which
    ''' re-enters this handler with empty text that is skipped. It also appends UltimaExcepcion to
    ''' MensajesError and shows the errors. The cursor is reset in Finally even when the assignment
    ''' throws.
    ''' </summary>
    Private Sub txtCertificado_TextChanged(sender As Object, e As EventArgs) Handles txtCertificado.TextChanged
        If Me.bInicializado Then
            Try
                If Not String.IsNullOrEmpty(txtCertificado.Text) Then
                    Me.Cursor = Cursors.WaitCursor
                    If CUserFact.m_Configuracion.AsignarCertificado(txtCertificado.Text) > 0 Then
                        txtCertificado.Text = ""
                        CUserFact.MensajesError = CUserFact.MensajesError & vbCrLf & CUserFact.m_Configuracion.UltimaExcepcion
                        MostrarErrores()
                    End If

                End If
            Finally
                Me.Cursor = Cursors.Arrow
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Opens the fixed web address with the shell's default handler. A failure to launch is only
    ''' logged.
    ''' </summary>
    Private Sub ulbCAS_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)

        Try
            Dim sUrl As String = "http://aeat.es/normlegi/ecomercio/factcert.htm"
            System.Diagnostics.Process.Start(sUrl)

        Catch ex As Exception
            Log(ex)
        End Try

    End Sub
#End Region


#Region "Exportar"
    ''' <summary>
    ''' When the export is enabled and no export path is stored yet, the text box is filled with an
    ''' "Exportados" folder under Procesadas. RutaExportacionFacturaE itself is not assigned in this
    ''' handler.
    ''' </summary>
    Private Sub chkFormatoFacturaE_CheckedChanged(sender As Object, e As EventArgs) Handles chkFormatoFacturaE.CheckedChanged
        If Me.bInicializado Then
            CUserFact.m_Configuracion.ExportarFacturaE = IIf(chkFormatoFacturaE.Checked, 1, 0)
            If chkFormatoFacturaE.Checked Then
                If String.IsNullOrEmpty(CUserFact.m_Configuracion.RutaExportacionFacturaE) Then
                    txtRutaFacturae.Text = Path.Combine(CUserFact.m_Configuracion.Procesadas, "Exportados")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Follows the same rule as the FacturaE export, so both formats default to the same
    ''' "Exportados" folder.
    ''' </summary>
    Private Sub chkFormatoCSV_CheckedChanged(sender As Object, e As EventArgs) Handles chkFormatoCSV.CheckedChanged
        If Me.bInicializado Then
            CUserFact.m_Configuracion.ExportarCSV = IIf(chkFormatoCSV.Checked, 1, 0)

            If chkFormatoCSV.Checked Then
                If String.IsNullOrEmpty(CUserFact.m_Configuracion.RutaExportacionCSV) Then
                    txtRutaCSV.Text = Path.Combine(CUserFact.m_Configuracion.Procesadas, "Exportados")
                End If
            End If
        End If

    End Sub

    Private Sub ulbManualFMNT_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        Try

            ' The existence check uses a forward slash and the launch uses a backslash; Windows
            ' resolves both to the same file. The launch path is quoted so the spaces in the file
            ' name survive.
            If System.IO.File.Exists(System.IO.Path.Combine(PathDigiFactIn(), "manuales/Obtención de certificado.pdf")) Then

                System.Diagnostics.Process.Start("""" & System.IO.Path.Combine(PathDigiFactIn(), "manuales\Obtención de certificado.pdf") & """")
            End If


        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
#End Region


#Region "Información"


    ''' <summary>
    ''' This handler has no bInicializado guard, so it also runs while the form is filling its
    ''' controls. When MostrarInfo is 0, a left click on btnDesplazamiento is simulated to collapse
    ''' the help panel.
    ''' </summary>
    Private Sub chkMostrarInfo_CheckedChanged(sender As Object, e As EventArgs) Handles chkMostrarInfo.CheckedChanged
        CUserFact.m_Configuracion.MostrarInfo = IIf(chkMostrarInfo.Checked, 1, 0)
        If CUserFact.m_Configuracion.MostrarInfo = 0 Then
            btnDesplazamiento_MouseClick(Me, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
        Else
            Me.btnDesplazamiento.Left = C_Tope_Info
            Me.rtBInfo.Width = C_Tamaño_Info
            ' pnDisplay is moved to start right after the button and is widened by the distance
            ' its left edge moved, so its right edge stays put. For example, Left 300 with the
            ' button at 200 and width 20 gives a new Left of 220, so the width grows by 80.
            Dim aux As Integer = Me.pnDisplay.Left
            Me.pnDisplay.Left = (Me.btnDesplazamiento.Left + Me.btnDesplazamiento.Width)
            aux = aux - Me.pnDisplay.Left
            Me.pnDisplay.Width += aux

        End If
    End Sub
#End Region

End Class
