' Options-form handlers that copy the user's choices into the shared settings object
' CUserFact.m_Configuracion and keep dependent controls consistent, for example locking FacturaE
' export when plugin extension finds the ObmezaConectEurobits connector, or disabling the
' separator-page button while barcode separation is on. Several handlers first check bInicializado
' and write nothing until it is set. Some buttons open child dialogs or hand files and tools to
' the shell: the separator-page PDF, the metadata ini and the licence-change program. The splitter
' button uses MouseDown, MouseMove, MouseUp and MouseClick together through the flags
' bDesplazarbarra and bYaDesplazado, so a drag is not also taken as a click.
Imports System.IO
Imports GalreTec
Imports ObmezaDocDigitizerNetF
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Reflection
Imports System.ServiceModel
Imports PririLia
Imports PriviTix.DLLCOM

Partial Class FrmOpciones
    Inherits System.Windows.Forms.Form

    Private Sub btnConfigExtenPlugins_Click(sender As System.Object, e As System.EventArgs) Handles btnConfigExtenPlugins.Click
        'si tengo el TopMost irá debajo de la configuracion del gestor
        Dim bTopMost As Boolean = Me.TopMost
        Me.TopMost = False

        Dim oCAxGestPlug = New TormeNia.CAxGestPlug()
        oCAxGestPlug.MostrarFormOpcionesGestPlug(CUserFact.oGestorPlugins)

        ' Restored only after the plugin manager call returns, so the form gets back whatever
        ' TopMost value it had before.
        Me.TopMost = bTopMost

        ' When extension is on and a connector assembly named ObmezaConectEurobits is present,
        ' FacturaE export is forced on and its box locked, as in chkExtenPlugins_CheckedChanged.
        If CUserFact.m_Configuracion.ExtenderPlugins = 1 Then
            If ExisteConectorEurobits() Then
                CUserFact.m_Configuracion.ExportarFacturaE = 1
                chkFormatoFacturaE.Checked = True
                chkFormatoFacturaE.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>True when one of the associated connectors is the ObmezaConectEurobits assembly.</summary>
    Private Function ExisteConectorEurobits() As Boolean
        ' Fills cols from ConectoresAsociados and reads each item's Valor.Ruta as a file path. A
        ' path whose assembly name cannot be read, such as a missing file or one that is not a
        ' .NET assembly, is logged and skipped, so one bad connector does not end the search. The
        ' loop stops at the first match, and an empty collection gives False.
        Dim cols = New ColItem
        Dim it = New CItem
        CUserFact.oGestorPlugins.ConectoresAsociados(cols)
        For Each it In cols
            Dim rutaPlugin As String = it.Valor.Ruta.ToString()
            Dim nombreEnsamblado As AssemblyName
            Try
                nombreEnsamblado = AssemblyName.GetAssemblyName(rutaPlugin)
            Catch ex As Exception
                Log(ex)
                Continue For
            End Try
            ' Compares only the simple assembly name, case-sensitively, and ignores version and
            ' culture.
            If nombreEnsamblado.Name = "ObmezaConectEurobits" Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Checking sets ExtenderPlugins to 1 and may force and lock FacturaE. Unchecking only unlocks
    ''' the FacturaE box: ExportarFacturaE and the box's tick stay as they were.
    ''' </summary>
    Private Sub chkExtenPlugins_CheckedChanged(sender As Object, e As EventArgs) Handles chkExtenPlugins.CheckedChanged
        If bInicializado Then
            If chkExtenPlugins.Checked Then
                CUserFact.m_Configuracion.ExtenderPlugins = 1

                If ExisteConectorEurobits() Then
                    CUserFact.m_Configuracion.ExportarFacturaE = 1
                    chkFormatoFacturaE.Checked = True
                    chkFormatoFacturaE.Enabled = False
                End If
            Else
                CUserFact.m_Configuracion.ExtenderPlugins = 0
                chkFormatoFacturaE.Enabled = True
            End If
        End If
    End Sub

    Private Sub btnOpcionePlugin_Click(sender As Object, e As EventArgs) Handles btnOpcionePlugin.Click
        Try
            Dim frmPlugin = New FrmOpcPlugin()
            frmPlugin.ShowDialog()
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub FrmOpciones_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = CUserFact.m_Configuracion.NombrePrograma & " Opciones"

        'cargamos el icono y color de fondo desde el ficherao de configuración
        Dim curPath = PathDigiFactIn()
        Dim iconPath As String
        ' The icon and the colour share one Try, so if the icon fails to load, the background
        ' colour is not applied either. The error is logged and the form keeps its designer
        ' defaults.
        Try
            iconPath = Path.Combine(curPath, CUserFact.m_Configuracion.Icono)
            Me.Icon = New Icon(iconPath)

            Dim conv As New ColorConverter
            ' ColorConverter accepts known colour names, "#RRGGBB" hex or "R, G, B" text. Anything
            ' else throws and lands in the Catch below.
            Me.BackColor = conv.ConvertFromString(CUserFact.m_Configuracion.ColorDeFondo)
        Catch ex As Exception
            Log(ex)
            Return
        End Try

    End Sub

    ''' <summary>
    ''' Checks that the PDF exists, then passes it to the shell, so the program associated with .pdf
    ''' files opens it.
    ''' </summary>
    Private Sub btnImprimirPaginaSeparadora_Click(sender As System.Object, e As System.EventArgs) Handles btnImprimirPaginaSeparadora.Click

        Dim hoja As String = System.IO.Path.Combine(PathDigiFactIn(), "PaginaSeparadora.pdf")

        If Not IO.File.Exists(hoja) Then
            MessageBox.Show("No se ha encontrado el documento: " & ControlChars.Cr & hoja, "Hoja Separadora no encontrada", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Process.Start(hoja)

    End Sub

    ''' <summary>
    ''' Prints a two-page job from a multi-frame TIFF that is reloaded on every page. First call:
    ''' currentPage 0, draws frame 0, asks for another page, and currentPage becomes 1. Second call:
    ''' selects frame index 1, draws it, resets currentPage to 0 so the next print starts over, and
    ''' ends the job. The TIFF must have at least two frames. With the default print units of
    ''' hundredths of an inch, 780x1125 is 7.8 by 11.25 inches.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(sender As Object, e As PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Using separadora As Image = Image.FromFile(System.IO.Path.Combine(PathDigiFactIn(), "PaginaSeparadora.tif"))
        If currentPage = 0 Then
            e.Graphics.DrawImage(separadora, 0, 0, 780, 1125)
            e.HasMorePages = True
            currentPage += 1
        Else
            separadora.SelectActiveFrame(FrameDimension.Page, 1)

            e.Graphics.DrawImage(separadora, 0, 0, 780, 1125)
            currentPage = 0
            e.HasMorePages = False
        End If
        End Using

    End Sub

    ''' <summary>
    ''' Runs CambiarTipoLicencia.exe from the program folder and blocks the UI thread until it
    ''' exits. Only then are establecerModalidad and mostrarModalidad called, so they see the tool's
    ''' result.
    ''' </summary>
    Private Sub btnCambiarModalidad_Click(sender As System.Object, e As System.EventArgs) Handles btnCambiarModalidad.Click
        Dim processInfo = New ProcessStartInfo()
        processInfo.WorkingDirectory = PathDigiFactIn()
        processInfo.FileName = "CambiarTipoLicencia.exe"
        Dim processAdmin = Process.Start(processInfo)
        processAdmin.WaitForExit()

        establecerModalidad()
        mostrarModalidad()
    End Sub

    Private Sub chkSeleccionarCertificadoAlEscanear_CheckedChanged(sender As Object, e As EventArgs)
        If bInicializado Then
            If chkSeleccionarCertificadoAlEscanear.Checked = True Then
                CUserFact.m_Configuracion.SeleccionarCertificadoAlEscanear = 1
            Else
                CUserFact.m_Configuracion.SeleccionarCertificadoAlEscanear = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' ShowDialog does not dispose a modal form, so it is disposed explicitly after it closes.
    ''' </summary>
    Private Sub abrirOpcionesFirmaVisibleButton_Click(sender As Object, e As EventArgs) Handles abrirOpcionesFirmaVisibleButton.Click
        Dim fo = New OpcionesFirmaVisibleForm(CUserFact.m_Configuracion)
        fo.ShowDialog()
        fo.Dispose()
    End Sub

    Private Sub btnAbrirMetadatos_Click(sender As Object, e As EventArgs) Handles btnAbrirMetadatos.Click
        Try
            'si no existe la ruta del ini de metadatos la creamos
            If Not Directory.Exists(Path.GetDirectoryName(rutaIniMetadatos())) Then
                Directory.CreateDirectory(Path.GetDirectoryName(rutaIniMetadatos()))
            End If

            'si no existe el archivo extraemos el documento de embebido y lo escribimos en disco
            If Not File.Exists(rutaIniMetadatos()) Then
                Dim thisAssembly As Assembly = Assembly.GetExecutingAssembly()
                ' Looks up the manifest name PriviTix.Metadatos.ini. If no resource has that name,
                ' flujo is Nothing, CopyTo throws, and the message box below shows the error.
                Dim flujo As Stream = thisAssembly.GetManifestResourceStream("PriviTix.Metadatos.ini")

                ' OpenWrite creates the file here, because this branch runs only when it does not
                ' yet exist.
                Using archivo = File.OpenWrite(rutaIniMetadatos())
                    flujo.CopyTo(archivo)
                End Using
            End If
            System.Diagnostics.Process.Start(rutaIniMetadatos())
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Public Function rutaIniMetadatos() As String
        ' Builds %APPDATA%\Lorvivex\<C_APPLICATION_NAME_CONFIG>\Metadatos.Ini.
        Return System.IO.Path.Combine(System.IO.Path.Combine(Environment.GetFolderPath(
          Environment.SpecialFolder.ApplicationData), "Lorvivex", My.Resources.C_APPLICATION_NAME_CONFIG), "Metadatos.Ini")
    End Function

    Private Sub btnEncriptacion_Click(sender As System.Object, e As System.EventArgs) Handles btnEncriptacion.Click
        Dim fc = New FrmConfEncriptacion(CUserFact.m_Configuracion)
        fc.ShowDialog()
        fc.Dispose()
    End Sub

    ''' <summary>
    ''' Passes the folder in txtCarpetaBase and the state the box would take (the opposite of
    ''' Checked) to puedoCambiarGestionPeriodos. On refusal it shows the error and leaves both the
    ''' box and the setting unchanged. Otherwise it flips Checked itself and stores 1 or 0.
    ''' </summary>
    Private Sub chkGestionPeriodosCerrados_Click(sender As System.Object, e As System.EventArgs) Handles chkGestionPeriodosCerrados.Click

        If Not puedoCambiarGestionPeriodos(Me.txtCarpetaBase.Text, Not chkGestionPeriodosCerrados.Checked) Then
            CUserFact.MensajesError = "La estructura de carpetas seleccionada no es correcta para este tipo de gestion de periodos." & vbCrLf &
                "Cambie la ruta de la carpeta PROCESADAS a una vacia o una con una estructura válida y vuelva a intentarlo."
            MostrarErrores()
            Return
        End If

        chkGestionPeriodosCerrados.Checked = Not (chkGestionPeriodosCerrados.Checked)
        CUserFact.m_Configuracion.GestionPeriodosCerrados = IIf(chkGestionPeriodosCerrados.Checked = True, 1, 0)

    End Sub

    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click

        ' Appends with &=, so the text is added after any messages already pending before
        ' MostrarErrores shows them.
        CUserFact.MensajesError &= "Llamando a updater lorvivex..."
        MostrarErrores()

    End Sub

    ''' <summary>
    ''' Collapses the info panel if it is open, or opens it to C_Tamaño_Info if collapsed. pnDisplay
    ''' is then moved to start just right of the button, and its width grows by the distance its
    ''' left edge moved, so its right edge stays put. Example: pnDisplay.Left 300, button Left 100
    ''' and Width 10 give a new Left of 110, sobro 190 and a width 190 larger. After a drag,
    ''' bYaDesplazado makes the click do nothing.
    ''' </summary>
    Private Sub btnDesplazamiento_MouseClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseClick
        If bYaDesplazado Then
            Exit Sub
        End If

        If rtBInfo.Width = 0 Then
            btnDesplazamiento.Left = C_Tope_Info
            rtBInfo.Width = C_Tamaño_Info
        Else
            rtBInfo.Width = 0
            btnDesplazamiento.Left = rtBInfo.Left
        End If

        Dim sobro As Integer = pnDisplay.Left
        pnDisplay.Left = btnDesplazamiento.Left + btnDesplazamiento.Width
        sobro = sobro - pnDisplay.Left
        pnDisplay.Width += sobro
    End Sub

    Private Sub btnDesplazamiento_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseMove

        If Not bDesplazarbarra Then
            Exit Sub
        End If

        ' Cursor.Position is in screen coordinates. Subtracting Me.Location.X gives an X relative
        ' to the form's outer edge, border included, not client coordinates.
        Dim posX As Integer = System.Windows.Forms.Cursor.Position.X

        ' The button moves only while that X lies from rtBInfo.Left up to, but not including,
        ' C_Tope_Info. Outside that range the move is ignored.
        If (posX - Me.Location.X) >= C_Tope_Info Then
            Exit Sub
        End If

        If (posX - Me.Location.X) < rtBInfo.Left Then
            Exit Sub
        End If

        btnDesplazamiento.Left = posX - Me.Location.X

        ' The panel shrinks by the distance the button sits left of C_Tope_Info. A button 20 px
        ' left of C_Tope_Info gives a width of C_Tamaño_Info minus 20.
        Dim resta As Integer = C_Tope_Info - btnDesplazamiento.Left
        rtBInfo.Width = C_Tamaño_Info - resta

        Dim sobro As Integer = pnDisplay.Left
        pnDisplay.Left = btnDesplazamiento.Left + btnDesplazamiento.Width
        sobro = sobro - pnDisplay.Left
        pnDisplay.Width += sobro

        ' Set only when a move passed the range checks, so the MouseClick that follows MouseUp
        ' skips its toggle.
        bYaDesplazado = True

    End Sub

    Private Sub btnDesplazamiento_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseDown
        ' Each press clears the previous drag mark and enables dragging until MouseUp.
        bYaDesplazado = False
        bDesplazarbarra = True
    End Sub

    Private Sub btnDesplazamiento_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseUp
        bDesplazarbarra = False
    End Sub

    Private Sub chkMostrarAdvertenciasOCR_CheckedChanged(sender As Object, e As EventArgs) Handles chkMostrarAdvertenciasOCR.CheckedChanged
        If bInicializado Then
            If chkMostrarAdvertenciasOCR.Checked = True Then
                CUserFact.m_Configuracion.AdvertenciasOCR = 1
            Else
                CUserFact.m_Configuracion.AdvertenciasOCR = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' The Handles clause, not the method name, picks the button: bCopiarCExpABd runs
    ''' ExportarProveedoresABd here, and copiarBd runs ExportarCExpABd below.
    ''' </summary>
    Private Sub copiarProvBd_Click(sender As Object, e As EventArgs) Handles bCopiarCExpABd.Click
        ExportarProveedoresABd()
    End Sub
    Private Sub bCopiarCExpABd_Click(sender As Object, e As EventArgs) Handles copiarBd.Click
        ExportarCExpABd()
    End Sub
    Private Sub chkBBDD_CheckedChanged(sender As Object, e As EventArgs) Handles chkBBDD.CheckedChanged
        If bInicializado Then
            CUserFact.m_Configuracion.Basededatos = IIf(chkBBDD.Checked = True, 1, 0)
        End If
    End Sub
    Private Sub chkCodigodebarras_CheckedChanged(sender As Object, e As EventArgs) Handles chkCodigodebarras.CheckedChanged
        ' Has no bInicializado check, so the setting is written whenever Checked changes,
        ' including when set from code. Barcode separation and the separator page exclude each
        ' other: checking unticks chkPaginaSeparadora, but unchecking does not tick it again.
        CUserFact.m_Configuracion.SeparacionPorCodigoDeBarras = IIf(chkCodigodebarras.Checked = True, 1, 0)
        If chkCodigodebarras.Checked = True Then
            btnImprimirPaginaSeparadora.Enabled = False
            chkPaginaSeparadora.Checked = False
            txtMascara.Enabled = True
            cbPosicionCodigoBarras.Enabled = True
            cbFormatoCodigoBarras.Enabled = True
        Else
            btnImprimirPaginaSeparadora.Enabled = True
            txtMascara.Enabled = False
            cbPosicionCodigoBarras.Enabled = False
            cbFormatoCodigoBarras.Enabled = False
        End If
    End Sub
    Private Sub cbPosicionCodigoBarras_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbPosicionCodigoBarras.SelectedIndexChanged
        ' Stores the selected item itself. SelectedIndex must not be -1, or Items(-1) throws.
        CUserFact.m_Configuracion.PosicioncodigoBarras = cbPosicionCodigoBarras.Items(cbPosicionCodigoBarras.SelectedIndex)
    End Sub
    Private Sub cbFormatoCodigoBarras_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbFormatoCodigoBarras.SelectedIndexChanged
        CUserFact.m_Configuracion.TipoEsperadoCodigoBarras = cbFormatoCodigoBarras.Items(cbFormatoCodigoBarras.SelectedIndex)
    End Sub
    Private Sub bCambiarBaseDatos_Click(sender As Object, e As EventArgs) Handles bCambiarBaseDatos.Click
        If bInicializado Then
            Dim seleccionarArchivoDialog As New OpenFileDialog()
            seleccionarArchivoDialog.Filter = "Archivos de SQLite (*.db)|*.db|Todos los archivos (*.*)|*.*"
            seleccionarArchivoDialog.Title = "Seleccionar archivo de base de datos " & sender.tag

            Try
                ' Starts the dialog in the folder of the current database when that folder exists.
                ' Errors from malformed paths are swallowed, so the dialog just opens with its
                ' default folder.
                If Not String.IsNullOrEmpty(txtBaseDatos.Text) AndAlso Directory.Exists(Path.GetDirectoryName(txtBaseDatos.Text)) Then
                    seleccionarArchivoDialog.InitialDirectory = Path.GetDirectoryName(txtBaseDatos.Text)
                End If
            Catch
            End Try

            If seleccionarArchivoDialog.ShowDialog() = DialogResult.OK Then
                Try
                    ' A file name that does not exist yet gets a copy of the current database and
                    ' is shown in the text box. An existing file is shown and also stored in
                    ' BBDDConfig.
                    If Not File.Exists(seleccionarArchivoDialog.FileName) Then
                        File.Copy(txtBaseDatos.Text, seleccionarArchivoDialog.FileName)
                        txtBaseDatos.Text = seleccionarArchivoDialog.FileName
                    Else
                        txtBaseDatos.Text = seleccionarArchivoDialog.FileName
                        CUserFact.m_Configuracion.BBDDConfig = txtBaseDatos.Text
                    End If
                Catch ex As Exception
                    Log(ex)
                End Try

            End If
        End If
    End Sub

    Private Sub FrmOpciones_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Ctrl+Shift+Alt+B shows or hides the gbBSQLITE group, and Ctrl+Shift+Alt+D shows a
        ' message.
        If e.Control And e.Shift And e.Alt And e.KeyCode = Keys.B Then
            gbBSQLITE.Visible = Not gbBSQLITE.Visible
        End If
        If e.Control And e.Shift And e.Alt And e.KeyCode = Keys.D Then
            MsgBox("¡Has encontrado un EasterEgg!")
        End If
    End Sub

    Private Sub shaComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles shaComboBox.SelectedIndexChanged
        CUserFact.m_Configuracion.PdfSha = shaComboBox.Items(shaComboBox.SelectedIndex)
    End Sub

    Private Sub hacerFirmaVisibleCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles hacerFirmaVisibleCheckBox.CheckedChanged
        ' Detached while it runs, so setting Checked to False below does not re-enter this handler
        ' and ask the question again.
        RemoveHandler hacerFirmaVisibleCheckBox.CheckedChanged, AddressOf hacerFirmaVisibleCheckBox_CheckedChanged
        If hacerFirmaVisibleCheckBox.Checked Then
            Dim mensaje As New FrmMensajeBox("Activar esta característica puede ocultar informacion valiosa de la factura ya que se superpondrá un cuadro de texto sobre ella. ¿Desea activar esta característica?",
                                            "Debe responder una pregunta")

            ' Only OK keeps the box checked. Any other answer unticks it.
            If mensaje.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Else
                hacerFirmaVisibleCheckBox.Checked = False
                abrirOpcionesFirmaVisibleButton.Enabled = False
            End If
        End If
        abrirOpcionesFirmaVisibleButton.Enabled = hacerFirmaVisibleCheckBox.Checked
        AddHandler hacerFirmaVisibleCheckBox.CheckedChanged, AddressOf hacerFirmaVisibleCheckBox_CheckedChanged
    End Sub

    Private Sub btnConfSelladoTiempo_Click(sender As Object, e As EventArgs) Handles btnConfSelladoTiempo.Click
        If bInicializado Then
            ' The dialog opens only when the TimeStamping radio is selected. OK stores
            ' TimeStamping. Any other result switches the radio to ROA synchronisation without
            ' writing SelladoTiempo here.
            If rdBTimeStamping.Checked Then
                btnConfSelladoTiempo.Enabled = True
                Dim frmFormSell = New FrmSelladoTiempo
                If frmFormSell.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    CUserFact.m_Configuracion.SelladoTiempo = E_TipoSellado.TimeStamping
                Else
                    rdBSincronizacionROA.Checked = True
                End If
            Else
                btnConfSelladoTiempo.Enabled = False
            End If

        End If
    End Sub

    Private Sub txtCarpetaConfiguracion_TextChanged(sender As Object, e As EventArgs) Handles txtCarpetaConfiguracion.TextChanged
        ' Fires on every text change, so changeRutasConfiguracion gets each partial path while the
        ' user types.
        changeRutasConfiguracion(sender.Text)
    End Sub
End Class
