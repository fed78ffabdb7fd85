' Handles the options form's controls for timestamp mode, export folders, configuration file
' paths, updates, event logging and OCR behaviour, and writes each change into the shared
' m_Configuracion object. Nearly every handler first checks bInicializado, so values that code
' assigns to controls while the form loads or reloads are not written back; the demo and
' system-time handlers clear and restore that flag around their own control updates. The three
' timestamp radio buttons hand control to one another: a cancelled timestamping dialog selects
' ROA, a failed ROA connection selects system time, and a declined system-time agreement returns
' to ROA. Accepting system time adds a timestamp entry to the EnviarLogs array, and switching to
' ROA clears such entries.
Imports PriviTix.DLLCOM.CUserFact
Imports System.IO


Partial Friend Class FrmOpciones
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Enables the configuration button while timestamping is selected and opens its settings
    ''' dialog. The mode is stored only when that dialog returns OK. Unchecking happens when another
    ''' option is chosen, and it only disables the button.
    ''' </summary>
    Private Sub rdBTimeStamping_CheckedChanged(sender As Object, e As EventArgs) Handles rdBTimeStamping.CheckedChanged
        If bInicializado Then
            If rdBTimeStamping.Checked Then
                btnConfSelladoTiempo.Enabled = True
                Dim f As New FrmSelladoTiempo()
                If (f.ShowDialog() = DialogResult.OK) Then
                    m_Configuracion.SelladoTiempo = E_TipoSellado.TimeStamping
                Else
                    ' Cancelling selects the ROA option instead. Because bInicializado is still
                    ' True, the ROA handler runs, tests the connection, and may in turn move on to
                    ' system time.
                    rdBSincronizacionROA.Checked = True
                End If
            Else
                btnConfSelladoTiempo.Enabled = False

            End If
        End If
    End Sub

    ''' <summary>
    ''' Switching to ROA synchronisation needs M_Global.TratarConexion to return True. If it does
    ''' not, the choice falls back to system time.
    ''' </summary>
    Private Sub rdBSincronizacionROA_CheckedChanged(sender As Object, e As EventArgs) Handles rdBSincronizacionROA.CheckedChanged
        If bInicializado Then
            If rdBSincronizacionROA.Checked Then
                If M_Global.TratarConexion() Then
                    btnConfSelladoTiempo.Enabled = False
                    If EnviarLogs IsNot Nothing Then
                        Dim i As Integer
                        ' Each entry whose tipo is "Sellado de Tiempo" is reset to Nothing rather
                        ' than removed, so the array keeps its length. A reset entry no longer
                        ' matches that tipo, which lets rdBHoraSistema_CheckedChanged append a
                        ' fresh agreement entry later.
                        For i = 0 To EnviarLogs.Length - 1
                            If EnviarLogs(i).tipo = "Sellado de Tiempo" Then
                                EnviarLogs(i) = Nothing
                            End If
                        Next
                    End If
                    m_Configuracion.SelladoTiempo = E_TipoSellado.SincronizacionROA
                Else
                    ' Selecting system time raises its handler, which shows the usage agreement
                    ' before that mode is stored.
                    rdBSincronizacionROA.Checked = False
                    rdBHoraSistema.Checked = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Choosing system time requires the user to accept the agreement shown by FrmAcuerdo.
    ''' Acceptance records it once in EnviarLogs and stores HoraSistema.
    ''' </summary>
    Private Sub rdBHoraSistema_CheckedChanged(sender As Object, e As EventArgs) Handles rdBHoraSistema.CheckedChanged
        If bInicializado Then
            If rdBHoraSistema.Checked Then
                btnConfSelladoTiempo.Enabled = False

                Try
                    Me.Cursor = Cursors.WaitCursor
                    ' The agreement text is a resource string, so it is converted to UTF-8 bytes
                    ' and wrapped in a memory stream, which is what FrmAcuerdo takes.
                    Dim Data() As Byte = System.Text.Encoding.UTF8.GetBytes(My.Resources.AcuerdoUsarHoraSistema)
                    Dim mstream As New System.IO.MemoryStream(Data)
                    Dim frmsellado As New FrmAcuerdo(mstream)
                    If frmsellado.ShowDialog() = DialogResult.OK Then
                        ' Looks for an existing timestamp entry so that accepting a second time
                        ' does not add a duplicate.
                        Dim haceFalta As Boolean = True
                        If EnviarLogs IsNot Nothing Then
                            Dim i As Integer = 0
                            For i = 0 To (EnviarLogs.Length - 1)
                                If EnviarLogs(i).tipo = "Sellado de Tiempo" Then
                                    haceFalta = False
                                    Exit For
                                End If
                            Next
                        End If
                        If haceFalta Then
                            Dim i As Integer
                            ' The new index is the current length, or 0 when the array is Nothing,
                            ' and ReDim Preserve with that upper bound grows the array by one. For
                            ' example, 3 entries give i = 3, a 4-element array, and the new entry
                            ' written at index 3.
                            If EnviarLogs IsNot Nothing Then i = EnviarLogs.Length
                            ReDim Preserve EnviarLogs(i)
                            EnviarLogs(i).tipo = "Sellado de Tiempo"
                            EnviarLogs(i).selladoTiempo = "Hora del sistema"
                            EnviarLogs(i).General = "El usuario ha aceptado tener sincronizado la hora del sistema de su ordenador con la hora oficial del Estado, proporcionada por el Real Observatorio de la Armada"
                        End If

                        m_Configuracion.SelladoTiempo = E_TipoSellado.HoraSistema
                    Else
                        ' Declining the agreement returns to ROA. Its handler does not run here,
                        ' so it cannot fall back to system time again.
                        bInicializado = False
                        rdBSincronizacionROA.Checked = True
                        bInicializado = True
                        m_Configuracion.SelladoTiempo = E_TipoSellado.SincronizacionROA
                    End If
                Finally
                    ' Runs even when the agreement dialog throws, so the wait cursor is always
                    ' restored.
                    Me.Cursor = Cursors.Arrow
                End Try
            End If

        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)
        Dim selladoTiempo As New FrmSelladoTiempo()
        selladoTiempo.ShowDialog()
    End Sub

#Region "Carpetas exportación"

    ''' <summary>
    ''' The folder dialog starts at the user's documents folder, or at the current export path when
    ''' that folder exists. Accepting writes the path into the text box, and its TextChanged handler
    ''' then stores it in the configuration.
    ''' </summary>
    Private Sub btnRutaFacturaE_Click(sender As Object, e As EventArgs) Handles btnRutaFacturaE.Click
        Dim rutadialog As New FolderBrowserDialog()
        rutadialog.SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        rutadialog.ShowNewFolderButton = True
        rutadialog.Description = "Seleccione Carpeta para guardar los archivos Exportados a FacturaE"
        Try
            If Not String.IsNullOrEmpty(txtRutaFacturae.Text) AndAlso IO.Directory.Exists(txtRutaFacturae.Text) Then
                rutadialog.SelectedPath = txtRutaFacturae.Text
            End If
        Catch
        End Try
        ' Cancelling leaves the text box and the stored path untouched.
        If rutadialog.ShowDialog() = DialogResult.OK Then
            txtRutaFacturae.Text = rutadialog.SelectedPath
        End If

    End Sub

    ''' <summary>
    ''' Follows the same flow as the electronic-invoice export button, but for the CSV export path.
    ''' </summary>
    Private Sub btnRutaCSV_Click(sender As Object, e As EventArgs) Handles btnRutaCSV.Click
        Dim rutadialog As New FolderBrowserDialog()
        rutadialog.SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        rutadialog.ShowNewFolderButton = True
        rutadialog.Description = "Seleccione Carpeta para guardar los archivos Exportados a CSV"
        Try
            If Not String.IsNullOrEmpty(txtRutaCSV.Text) AndAlso IO.Directory.Exists(txtRutaCSV.Text) Then
                rutadialog.SelectedPath = txtRutaCSV.Text
            End If
        Catch
        End Try
        If rutadialog.ShowDialog() = DialogResult.OK Then
            txtRutaCSV.Text = rutadialog.SelectedPath
        End If

    End Sub

    ''' <summary>
    ''' Runs on every text change, including each keystroke of a partly typed path and the value set
    ''' by btnRutaFacturaE_Click. The raw text goes to the configuration with no check that the
    ''' folder exists.
    ''' </summary>
    Private Sub txtRutaFacturae_TextChanged(sender As Object, e As EventArgs) Handles txtRutaFacturae.TextChanged
        If bInicializado Then
            m_Configuracion.CambiarRutaExportacionFacturaE(txtRutaFacturae.Text)
        End If
    End Sub

    ''' <summary>
    ''' Stores the CSV export path the same way, on every change of the text box.
    ''' </summary>
    Private Sub txtRutaCSV_TextChanged(sender As Object, e As EventArgs) Handles txtRutaCSV.TextChanged
        If bInicializado Then
            m_Configuracion.CambiarRutaExportacionCSV(txtRutaCSV.Text)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Checked maps to SoloCorreccionDeUsuario and unchecked maps to ACP; this handler sets no
    ''' other value.
    ''' </summary>
    Private Sub chkAutoCorregir_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoCorregir.CheckedChanged
        If bInicializado Then
            If chkAutoCorregir.Checked Then
                m_Configuracion.AutoCorregir = EAutocorregir.SoloCorreccionDeUsuario
            Else
                m_Configuracion.AutoCorregir = EAutocorregir.ACP
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checked stores EIntegracionSap.Sap and unchecked stores ninguna.
    ''' </summary>
    Private Sub chkIntegracionSap_CheckedChanged(sender As Object, e As EventArgs) Handles chkIntegracionSap.CheckedChanged
        If bInicializado Then
            If chkIntegracionSap.Checked Then
                m_Configuracion.IntegracionSap = EIntegracionSap.Sap
            Else
                m_Configuracion.IntegracionSap = EIntegracionSap.ninguna
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the template-folders dialog modally, centred on this form; nothing is read back from
    ''' it here.
    ''' </summary>
    Private Sub btnDirPlantillas_Click(sender As Object, e As EventArgs) Handles btnDirPlantillas.Click
        Dim frmd As New FrmDirPlantillas
        frmd.StartPosition = FormStartPosition.CenterParent
        Call frmd.ShowDialog()
    End Sub

#Region " Pestaña Formatos de archivos"


    ''' <summary>
    ''' The stored month is the list index minus one, so the first item stores -1 and the second
    ''' stores 0.
    ''' </summary>
    Private Sub cmbMesCurso_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbMesCurso.SelectedIndexChanged
        If bInicializado Then
            m_Configuracion.MesCurso = cmbMesCurso.SelectedIndex - 1
        End If
    End Sub

    ''' <summary>
    ''' The text "OCR" stores 0 and "Actual" stores -1. Any other text is stored only when it parses
    ''' as an integer, so a non-numeric entry leaves the previous value in place.
    ''' </summary>
    Private Sub cmbAnyoCurso_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbAnyoCurso.SelectedIndexChanged
        If bInicializado Then
            If cmbAnyoCurso.Text = "OCR" Then
                m_Configuracion.AnyoCurso = 0
            ElseIf cmbAnyoCurso.Text = "Actual" Then
                m_Configuracion.AnyoCurso = -1
            Else
                Dim año As Integer
                If Integer.TryParse(cmbAnyoCurso.Text, año) Then
                    m_Configuracion.AnyoCurso = año
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes the wait indicator once the form is on screen.
    ''' </summary>
    Private Sub FrmOpciones_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        terminarEsperaPlain()
    End Sub

    Private Sub btnArchDemo_Click(sender As Object, e As EventArgs) Handles btnArchDemo.Click
        Try
            ' The message box defaults to No, so only an explicit Yes installs the demo files.
            If MessageBox.Show("¿Esta seguro de instalar los archivos de demostración?" & vbCrLf & vbCrLf & "Recuerde que si después desea realizar un uso normal DigiFactIn a de cambiar de Base de Datos", "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                ComenzarEsperaPlain("Cargando contenido...")
                ' Saves pending changes first, so the external installer receives the current
                ' paths on its command line.
                m_Configuracion.GuardarCambios()
                Dim p As New Process
                p.StartInfo.WindowStyle = ProcessWindowStyle.Maximized
                p.StartInfo.FileName = IO.Path.Combine(M_Utilidades.PathDigiFactIn(), "Demo\ProyectoDemo.exe")
                Log("/procesadas " & m_Configuracion.Procesadas & " /noprocesadas " & m_Configuracion.NoProcesadas & " /plantillas " & m_Configuracion.RutaGuardarPlantillas & " /confprov " & m_Configuracion.XMLConfigProveedores & " /confcuent" & m_Configuracion.XMLConfigCuentasExplotacion)
                ' Each path is wrapped in double quotes so that folders containing spaces arrive
                ' as single arguments; the logged line above shows them without quotes.
                p.StartInfo.Arguments = "/procesadas """ & m_Configuracion.Procesadas & """ /noprocesadas """ & m_Configuracion.NoProcesadas & """ /plantillas """ & m_Configuracion.RutaGuardarPlantillas & """ /confprov """ & m_Configuracion.XMLConfigProveedores & """ /confcuent """ & m_Configuracion.XMLConfigCuentasExplotacion & """"
                p.Start()
                ' Blocks the form until the installer exits, because the configuration is reloaded
                ' straight afterwards.
                p.WaitForExit()
                ' While the configuration is reloaded and controls are refreshed, control handlers
                ' must not write values back, so the flag stays False until the button state is
                ' set.
                bInicializado = False
                ' Cargar rereads the configuration after the installer has finished; of the
                ' controls, only the certificate text box is refreshed here.
                m_Configuracion.Cargar()
                txtCertificado.Text = m_Configuracion.Certificado
                Dim c As DLLCOM.CCuentaExplotacion
                ' The demo button stays enabled only while no account is found for the NIF
                ' "Y000000".
                c = CuentaExplotacionPorNif("Y000000", False)
                If c Is Nothing Then
                    btnArchDemo.Enabled = True
                Else
                    btnArchDemo.Enabled = False
                End If
                bInicializado = True
            End If

        Catch ex As Exception
            ' Restores the flag in case the exception happened after it was cleared. The Finally
            ' block also closes the wait indicator.
            bInicializado = True
            terminarEsperaPlain()
            Advertencia("Excepción: " & ex.Message)
            Log(ex.ToString())
        Finally
            terminarEsperaPlain()
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Escape closes the form and reports the key as handled. F1 opens the configuration manual and
    ''' returns False, so normal key processing continues. Every other key goes to the base form.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            Close()
            Return True
        ElseIf keyData = Keys.F1 Then
            pctAyuda_Click(PctAyuda, New System.EventArgs)
            Return False
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function

    Private Sub pctAyuda_Click(sender As Object, e As EventArgs) Handles PctAyuda.Click
        ' After opening the manual, resets the highlight set by MouseEnter, the same way
        ' MouseLeave does.
        MostrarAyuda("Manuales\5.- Configuracion.pdf")
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub pctAyuda_MouseEnter(sender As Object, e As EventArgs) Handles PctAyuda.MouseEnter
        PctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)
        PctAyuda.BorderStyle = BorderStyle.FixedSingle
        ' Also moves focus to the picture box while the pointer is over it.
        PctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(sender As Object, e As EventArgs) Handles PctAyuda.MouseLeave
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    ''' <summary>
    ''' A result of 0 from ComprobarVersion means an update exists, and its version, date,
    ''' description and whether the program must close are shown. Results 10 and 11 show the last
    ''' exception text. Any other result is reported as no new updates.
    ''' </summary>
    Private Sub btncomprobarVersion_Click(sender As Object, e As EventArgs) Handles btncomprobarVersion.Click

        Select Case m_Configuracion.ComprobarVersion()
            Case 0
                ' IIf returns Object, and both branches are strings, so the text ends in " Sí" or
                ' " No".
                txtActualizaciones.Text = "Nueva Actualizacion: " & vbCrLf &
                                          "Versión: " & m_Configuracion.Actualizador.Actualizacion.Version & vbCrLf &
                                          "Fecha: " & m_Configuracion.Actualizador.Actualizacion.Fecha & vbCrLf &
                                          "Descripción: " & m_Configuracion.Actualizador.Actualizacion.Descripcion & vbCrLf &
                                          "Debe cerrar programa " & IIf(m_Configuracion.Actualizador.Actualizacion.EsperarTerminar, " Sí", " No")
            Case 11, 10 'Error de conexión o activación de la licencia
                ' Here results 10 and 11 only fill the text box, whereas the update button also
                ' shows a message box.
                txtActualizaciones.Text = m_Configuracion.UltimaExcepcion & vbCrLf
            Case Else
                MessageBox.Show("No existen nuevas actualizaciones", "Comprobar versión de actualización", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtActualizaciones.Text = "No existen nuevas actualizaciones." & vbCrLf
        End Select
    End Sub

    ''' <summary>
    ''' Checks the version again before updating, so ActualizarVersion runs only when
    ''' ComprobarVersion returns 0.
    ''' </summary>
    Private Sub btnActualizarVersion_Click(sender As Object, e As EventArgs) Handles btnActualizarVersion.Click
        Select Case m_Configuracion.ComprobarVersion()
            Case 0
                ' A result above 0 from ActualizarVersion is treated as a failure, and the user is
                ' offered the update page instead.
                If m_Configuracion.ActualizarVersion() > 0 Then
                    If MessageBox.Show("Ha ocurrido una excepción " & vbCrLf & m_Configuracion.UltimaExcepcion & vbCrLf & vbCrLf & "¿Desea abrir la página de actualización para actualizarse desde allí?", "Comprobar versión de actualización", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                        m_Configuracion.AbrirPaginaComprobacion()
                    End If

                End If
            Case 11, 10 'Error de conexión o activación de la licencia
                ' Shows the error in a message box and also writes it to the text box below.
                MsgBox(m_Configuracion.UltimaExcepcion, MsgBoxStyle.Exclamation, "Comprobar Licencia")

                txtActualizaciones.Text = m_Configuracion.UltimaExcepcion & vbCrLf

            Case Else
                MessageBox.Show("No existen nuevas actualizaciones", "Comprobar versión de actualización", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtActualizaciones.Text = "No existen nuevas actualizaciones." & vbCrLf
        End Select

    End Sub

    Private Sub btnAbrirPaginaActualizacion_Click(sender As Object, e As EventArgs) Handles btnAbrirPaginaActualizacion.Click
        ' Opens the update page directly, without checking the version first.
        m_Configuracion.AbrirPaginaComprobacion()
    End Sub

#Region "Pestaña Actualización software"
    Private Sub ChkActualizarAutomaticamente_CheckedChanged(sender As Object, e As EventArgs) Handles ChkActualizarAutomaticamente.CheckedChanged
        If bInicializado Then
            ' The setting is stored as 1 or 0 rather than as a Boolean.
            m_Configuracion.ActualizacionAutomatica = IIf(ChkActualizarAutomaticamente.Checked, 1, 0)
        End If
    End Sub

#End Region

#Region "Pestaña Registro de Eventos"
    ''' <summary>
    ''' Logging is stored as 1 or 0, and the level selector is usable only while logging is switched
    ''' on.
    ''' </summary>
    Private Sub chkRegEventos_CheckedChanged(sender As Object, e As EventArgs) Handles chkRegEventos.CheckedChanged
        If bInicializado Then
            m_Configuracion.LogMantenimiento = IIf(chkRegEventos.Checked, 1, 0)
            numdNivelRegistro.Enabled = chkRegEventos.Checked
        End If
    End Sub

    Private Sub numdNivelRegistro_ValueChanged(sender As Object, e As EventArgs) Handles numdNivelRegistro.ValueChanged
        If bInicializado Then
            m_Configuracion.NivelLogMantenimiento = numdNivelRegistro.Value
        End If
    End Sub

#End Region

#Region "Resto de cosas sin clasificar "
    Private Sub chkResultadoOCR_CheckedChanged(sender As Object, e As EventArgs) Handles chkResultadoOCR.CheckedChanged
        If bInicializado Then
            ' Sets the bMostrarTxt flag directly rather than a property of m_Configuracion.
            bMostrarTxt = chkResultadoOCR.Checked
        End If
    End Sub

    Private Sub btnCombinarbaseDeDatos_Click(sender As Object, e As EventArgs) Handles btnCombinarbaseDeDatos.Click
        Try
            ' Only a Yes reply launches the merge tool, which receives the current database folder
            ' from txtCarpetaBase. The application then exits, because the message says the
            ' program must be closed for merging.
            If MessageBox.Show("Para combinar dos bases de datos se requiere cerrar el programa" & vbCrLf & vbCrLf & vbCrLf & "¿Desea cerrar el programa ahora?" & vbCrLf & vbCrLf & "Recuerde si no se cierra DigiFactIn no se podrán combinar las bases de datos", "Combinación de Bases de datos DigiFactIn", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                Dim p As New Process
                p.StartInfo.FileName = IO.Path.Combine(M_Utilidades.PathDigiFactIn(), "DBCombineDgF.exe")
                p.StartInfo.Arguments = "/baseactual " & txtCarpetaBase.Text
                p.Start()
                ' Application.Exit runs right after Start, without waiting for the tool.
                Application.Exit()
            End If
        Catch ex As Exception
            Advertencia("Excepción: " & ex.Message)
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the supplier auto-detection settings modally; chkAutoProveedores_CheckedChanged
    ''' enables this button only when that box gets checked.
    ''' </summary>
    Private Sub btnConfigADP_Click(sender As Object, e As EventArgs) Handles btnConfigADP.Click
        Dim frmAxp As New FrmConfigAutoProveedores()
        frmAxp.ShowDialog()
    End Sub


    ''' <summary>
    ''' The flag is stored as 1 or 0, and the configuration button follows it.
    ''' </summary>
    Private Sub chkAutoProveedores_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoProveedores.CheckedChanged
        If bInicializado Then
            If chkAutoProveedores.Checked Then
                m_Configuracion.AutoDetectarProveedores = 1
                btnConfigADP.Enabled = True
            Else
                m_Configuracion.AutoDetectarProveedores = 0
                btnConfigADP.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps the check box onto the two EImportesAutomaticosOCR values.
    ''' </summary>
    Private Sub chkLeerImportes_CheckedChanged(sender As Object, e As EventArgs) Handles chkLeerImportes.CheckedChanged
        If bInicializado Then
            If chkLeerImportes.Checked Then
                m_Configuracion.LeerImporte = EImportesAutomaticosOCR.Permite_la_lectura
            Else
                m_Configuracion.LeerImporte = EImportesAutomaticosOCR.No_permite_la_lectura
            End If
        End If
    End Sub
    ''' <summary>
    ''' Separator-page mode turns off the ADF start field, the question option and the barcode
    ''' options, clears the stored barcode position and expected type, and enables only the
    ''' separator counter option.
    ''' </summary>
    Private Sub chkPaginaSeparadora_CheckedChanged(sender As Object, e As EventArgs) Handles chkPaginaSeparadora.CheckedChanged
        If bInicializado Then
            If chkPaginaSeparadora.Checked Then
                m_Configuracion.PaginaSeparadora = 1
                numDApartirDe.Value = -1
                numDApartirDe.Enabled = False
                ' Setting Checked raises the target control's CheckedChanged event when the value
                ' changes, so that handler also runs while bInicializado is True.
                ChkPreguntar.Checked = False
                ChkPreguntar.Enabled = False
                chkCodigodebarras.Checked = False
                txtMascara.Enabled = False
                m_Configuracion.PosicioncodigoBarras = String.Empty
                cbPosicionCodigoBarras.Enabled = False
                m_Configuracion.TipoEsperadoCodigoBarras = String.Empty
                cbFormatoCodigoBarras.Enabled = False
                chkContadorSeparador.Enabled = True
            Else
                m_Configuracion.PaginaSeparadora = 0
                ' Leaving separator mode re-enables the start field only when utilizarADF equals
                ' 1.
                numDApartirDe.Enabled = m_Configuracion.utilizarADF = 1
                ChkPreguntar.Enabled = True
                cbPosicionCodigoBarras.Enabled = True
                txtMascara.Enabled = True
                cbFormatoCodigoBarras.Enabled = True
                ' The separator counter is meaningful only in separator mode, so it is disabled
                ' and unchecked here.
                chkContadorSeparador.Enabled = False
                chkContadorSeparador.Checked = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Does nothing before initialization. The chosen folder is passed to changeRutasConfiguracion.
    ''' </summary>
    Private Sub btnSeleccCarpetaConfiguracion_Click(sender As Object, e As EventArgs) Handles btnSeleccCarpetaConfiguracion.Click
        If bInicializado Then
            Dim rutadialog As New FolderBrowserDialog()
            If Not String.IsNullOrEmpty(txtCarpetaConfiguracion.Text) AndAlso IO.Directory.Exists(txtCarpetaConfiguracion.Text) Then
                rutadialog.SelectedPath = txtCarpetaConfiguracion.Text
            End If
            rutadialog.ShowNewFolderButton = True
            rutadialog.Description = "Selecciona carpeta de configuracion"
            Try
                If Not String.IsNullOrEmpty(txtCarpetaConfiguracion.Text) AndAlso IO.Directory.Exists(txtCarpetaConfiguracion.Text) Then
                    rutadialog.SelectedPath = txtCarpetaConfiguracion.Text
                End If
            Catch
            End Try
            If rutadialog.ShowDialog() = DialogResult.OK Then
                ' Cancelling leaves the configuration folder unchanged.
                changeRutasConfiguracion(rutadialog.SelectedPath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' One handler serves four file-path buttons. The sender's Name picks the matching text box,
    ''' and its Tag fills the dialog title.
    ''' </summary>
    Private Sub Click_En_Botones(sender As Object, e As EventArgs) Handles btnSeleccCuentaExplotacion.Click, btnSeleccProveedores.Click, btnSeleccImpuestos.Click, btnSeleccTipoDocumentos.Click
        If bInicializado Then
            Dim openfile As New OpenFileDialog()
            openfile.Filter = "Archivos XML (*.xml)|*.xml|Todos los archivos (*.*)|*.*"
            openfile.Title = "Seleccionar archivo de configuración " & sender.tag()
            Dim txtRuta As TextBox
            Select Case (DirectCast(sender, Button)).Name

                Case btnSeleccCuentaExplotacion.Name
                    txtRuta = txtCuentaExplotacion
                Case btnSeleccProveedores.Name
                    txtRuta = txtProveedores
                Case btnSeleccImpuestos.Name
                    txtRuta = txtImpuestos
                Case btnSeleccTipoDocumentos.Name
                    txtRuta = txtTipoDocumentos
            End Select
            ' Path.GetDirectoryName throws on some malformed paths, and any such failure just
            ' leaves the dialog's default folder.
            Try
                If Not String.IsNullOrEmpty(txtRuta.Text) AndAlso IO.Directory.Exists(Path.GetDirectoryName(txtRuta.Text)) Then
                    openfile.InitialDirectory = Path.GetDirectoryName(txtRuta.Text)
                End If
            Catch
            End Try
            If openfile.ShowDialog() = DialogResult.OK Then
                ' When the user types the name of a file that does not exist yet, the current file
                ' is copied there first, so the new path starts with the same content.
                If Not IO.File.Exists(openfile.FileName) Then
                    IO.File.Copy(txtRuta.Text, openfile.FileName)
                End If
                ' When an existing file is chosen, it replaces the path without any check of its
                ' content.
                txtRuta.Text = openfile.FileName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks the chosen file before switching the data-type path, because data types already used
    ''' in templates must not be lost. The current file is documentoActual and the chosen file
    ''' is documentoEscogido. Only a root named TIPOSTIPODATOS is considered. Any other root leaves
    ''' the path unchanged without a message.
    ''' </summary>
    Private Sub Click_En_BotonSeleccTipoDatos(sender As Object, e As EventArgs) Handles btnSeleccTipoDatos.Click
        If bInicializado Then
            Dim openfile As New OpenFileDialog()
            openfile.Filter = "Archivos XML (*.xml)|*.xml|Todos los archivos (*.*)|*.*"
            openfile.Title = "Seleccionar archivo de configuración " & sender.tag()
            Dim txtRuta As TextBox
            Dim bUsado As Boolean
            txtRuta = TxtTiposDatos
            Try
                If Not String.IsNullOrEmpty(txtRuta.Text) AndAlso IO.Directory.Exists(Path.GetDirectoryName(txtRuta.Text)) Then
                    openfile.InitialDirectory = Path.GetDirectoryName(txtRuta.Text)
                End If
            Catch
            End Try
            If openfile.ShowDialog() = DialogResult.OK Then
                Dim documentoEscogido As System.Xml.XmlDocument
                Try
                    ' A new file name is created by copying the current data-types file and is
                    ' taken over with no comparison.
                    If Not IO.File.Exists(openfile.FileName) Then
                        IO.File.Copy(txtRuta.Text, openfile.FileName)
                        txtRuta.Text = openfile.FileName
                    Else
                        documentoEscogido = New System.Xml.XmlDocument
                        Dim error_config_tipo As Boolean = False
                        ' A file that is not well-formed XML makes Load throw, which lands in the
                        ' Catch below.
                        documentoEscogido.Load(openfile.FileName)
                        Dim xmlcargar As String = openfile.FileName
                        ' Comprobación de que el archivo de configuracion de tipos de datos está vacío para machacar su contenido con el nuevo
                        If documentoEscogido.DocumentElement.Name = "TIPOSTIPODATOS" AndAlso Not bUsado Then
                            Dim documentoActual As New System.Xml.XmlDocument
                            Dim err As Boolean = False

                            ' When the current data-types file cannot be loaded, err skips the
                            ' comparison and the path stays unchanged.
                            If Not M_Global.CargarXML(documentoActual, m_Configuracion.XMLConfigTiposDatos, "archivo de configuración de tipos de datos") Then
                                'estamos cargando un archivo corrupto
                                error_config_tipo = True
                                err = True
                            End If
                            If Not err Then
                                Dim nodoTiposXML As System.Xml.XmlNodeList
                                Dim nTiposDatosActual As Integer
                                Dim nTiposDatosEscogido As Integer
                                Dim nUsadosActual As Integer
                                Dim nUsadosEscogido As Integer
                                ' These XPath queries count every TIPODATO child of a
                                ' TIPOSTIPODATOS element. The usage filter matches only the exact
                                ' attribute text 'True'.
                                nodoTiposXML = documentoActual.DocumentElement.SelectNodes("//TIPOSTIPODATOS/TIPODATO")
                                nTiposDatosActual = nodoTiposXML.Count
                                nTiposDatosEscogido = documentoEscogido.DocumentElement.SelectNodes("//TIPOSTIPODATOS/TIPODATO").Count
                                'NODOS USADOS
                                nUsadosActual = documentoActual.DocumentElement.SelectNodes("//TIPOSTIPODATOS/TIPODATO[@usado='True']").Count
                                nUsadosEscogido = documentoEscogido.DocumentElement.SelectNodes("//TIPOSTIPODATOS/TIPODATO[@usado='True']").Count
                                ' The chosen file is accepted as it is when the current file has
                                ' no types, has no used types, or has identical XML. For example,
                                ' if the current file has 5 types with 2 used and the chosen file
                                ' has 3 types with 0 used, the current file is copied over the
                                ' chosen one before switching. If the chosen file has 1 used type,
                                ' a warning is shown and the path is kept.
                                If nTiposDatosActual = 0 OrElse nUsadosActual = 0 _
                                    OrElse documentoActual.InnerXml = documentoEscogido.InnerXml Then
                                    ' No hay tipos de datos usados o ambos archivos son iguales, por tanto copiamos el que el usuario ha escogido
                                    txtRuta.Text = openfile.FileName
                                    bUsado = True
                                Else
                                    If nTiposDatosEscogido > 0 AndAlso nUsadosEscogido > 0 Then ' Si ya hay tipos usados en el archivo escogido, avisamos de q no se puede cambiar
                                        error_config_tipo = True
                                        MessageBox.Show("No se puede cambiar la ruta de tipos de datos porque ya se han definido y usado en plantillas tipos de datos personalizados", "Ruta de Tipos de Datos No Cambiada", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Else
                                        ' The True argument allows the existing chosen file to be
                                        ' overwritten with the current one.
                                        IO.File.Copy(txtRuta.Text, openfile.FileName, True)
                                        txtRuta.Text = openfile.FileName
                                        bUsado = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Any failure while loading or copying is reported and logged, and the text box
                    ' keeps its previous path.
                    Advertencia("Excepción: " & ex.Message)
                    Log(ex)
                End Try
            End If
        End If
    End Sub
#End Region

End Class
