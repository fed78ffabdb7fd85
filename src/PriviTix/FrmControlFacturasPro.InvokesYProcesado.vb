' Part of FrmControlFacturasPro: it keeps combo reloads and selections on the UI thread, runs the
' operating-account editor on its own STA thread, and loads either one chosen document or a whole
' folder tree for processing. Worker-thread callers go through wrappers that call themselves again
' through Invoke with a _generico or typed delegate, so the real work runs on the thread that owns
' the control. Both processing buttons first reset the screen and make sure TipoDoc is set. They
' then fill the shared ImagenesTIFF and CertificadoPDF arrays, clear
' CUserFact.ResultadoFormRecognition so recognition runs again, and finally call cargarDocumentos.
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports PriviTix.DLLCOM
Imports PriviTix.M_Funciones
Imports PriviTix.M_Global
Imports PriviTix.M_Procesos
Imports ObmezaSeparadorMultipáginasG


Imports obmezaEditIMageControl
Imports GalreTec
Imports System.Threading
Imports System.Net.WebRequestMethods
Imports System.Windows.Forms
Imports PriviTix.DllAzure
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form


#Region "Mierdas de mover ClaseProgramaPrincipal"

#Region "Invokes"


    ''' <summary>
    ''' When called off the UI thread, this passes itself to cmbProveedor.Invoke, which waits for
    ''' the call to finish; that second call takes the Else branch and runs cargarProveedores on the
    ''' owning thread. Errors on either path are logged and shown to the user.
    ''' </summary>
    Public Sub _cargarProveedores_()
        Try
            If Me.cmbProveedor.InvokeRequired Then
                Dim d As New _generico(AddressOf _cargarProveedores_)
                Me.cmbProveedor.Invoke(d)
            Else
                cargarProveedores()
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#End Region


#Region "Cuenta de Explotación"


    ''' <summary>
    ''' Starts ElegirCuenta on a new thread and hands NuevaCuenta to it through Thread.Start. The
    ''' thread is STA because it shows a Windows Forms window. As a background thread it does not
    ''' keep the process alive. This method returns at once without waiting for the editor to close.
    ''' </summary>
    Private Sub EditarCuentas(NuevaCuenta)
        Try
            Dim st As New System.Threading.Thread(AddressOf ElegirCuenta)
            st.SetApartmentState(ApartmentState.STA)
            st.IsBackground = True
            st.Start(NuevaCuenta)

        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' NuevaCuenta is late-bound, and its shape picks the editor constructor. A non-empty String
    ''' opens that account and marks the call as a selection of an existing account. A 3-element
    ''' array whose first item is a String uses the three-argument constructor. Any other array
    ''' supplies a CCuentaExplotacion and a Boolean. Nothing or an empty string opens a default
    ''' account.
    ''' </summary>
    Private Sub ElegirCuenta(NuevaCuenta)
        Try
            Dim bSeleccionExistente As Boolean = False
            ' bEditandoCuenta stays True while the editor is open; the Finally block clears it
            ' again even if an exception escapes.
            Me.bEditandoCuenta = True
            Dim frmEdCuentasExpl As FrmEdCuentasExplotacion
            'Asignamos la cuenta de explotacion seleccionada
            If TypeOf NuevaCuenta Is String AndAlso Not String.IsNullOrEmpty(NuevaCuenta) Then
                bSeleccionExistente = True
                frmEdCuentasExpl = New FrmEdCuentasExplotacion(CStr(NuevaCuenta), True)
            ElseIf TypeOf NuevaCuenta Is Array AndAlso NuevaCuenta.length = 3 AndAlso TypeOf NuevaCuenta(0) Is String Then
                frmEdCuentasExpl = New FrmEdCuentasExplotacion(NuevaCuenta(0), NuevaCuenta(1), NuevaCuenta(2))
            ElseIf TypeOf NuevaCuenta Is Array Then
                frmEdCuentasExpl = New FrmEdCuentasExplotacion(CType(NuevaCuenta(0), DLLCOM.CCuentaExplotacion), CBool(NuevaCuenta(1)))
            Else
                'Si no hay cuenta de explotación, creamos una por defecto
                frmEdCuentasExpl = New FrmEdCuentasExplotacion(True)
            End If
            ' Application.Run starts a message loop on this worker thread. If that thread already
            ' has one, InvalidOperationException is thrown and the form is shown modally instead.
            ' Either way the call blocks until the editor closes, so the checks below read its
            ' final state.
            Try
                System.Windows.Forms.Application.Run(frmEdCuentasExpl)
            Catch ex As InvalidOperationException
                frmEdCuentasExpl.ShowDialog()
            Catch ex As Exception
                M_Global.Log(ex)
            End Try


            ' This runs on the worker thread, so the reload goes through the Invoke wrapper and
            ' not through cargarCuentasExplotacion directly.
            If frmEdCuentasExpl.bCambiosGuardados OrElse bSeleccionExistente Then
                _cargarCuentasExplotacion_()
            End If

            ' When the NIF/name display setting changed in the editor, both combos get their
            ' display mode refreshed: the provider combo with False, then the account combo with
            ' True.
            If frmEdCuentasExpl.bVisualizacionNIFNombreCambiada Then
                _cambiarTipoVisualizacionComboProveedores_(False)
                _cambiarTipoVisualizacionComboCuentasExplotacion_(True)
            End If

            Me.bEditandoCuenta = False
            'si la cuenta ha cambiado, la asignamos.
            If Not frmEdCuentasExpl.CmbCuentaExplotacionNombre.SelectedItem Is Nothing AndAlso frmEdCuentasExpl.cmbCuentasExplotacion.SelectedItem IsNot CuentaExplotacion Then
                ponerCuenta(frmEdCuentasExpl.cmbCuentasExplotacion.SelectedItem)
            ElseIf frmEdCuentasExpl.bCambiosGuardados AndAlso Not Me.CuentaExplotacion Is Nothing AndAlso frmEdCuentasExpl.cexeliminadas.contains(Me.cuentaexplotacion.NIF) Then
                If frmEdCuentasExpl.cmbCuentasExplotacion.Items.Count > 0 Then
                    ponerCuenta(frmEdCuentasExpl.cmbCuentasExplotacion.Items(frmEdCuentasExpl.cmbCuentasExplotacion.Items.Count - 1))
                End If
            ElseIf frmEdCuentasExpl.bCambiosGuardados AndAlso Not frmEdCuentasExpl.CmbCuentaExplotacionNombre.SelectedItem Is Nothing Then
                ponerCuenta(frmEdCuentasExpl.cmbCuentasExplotacion.SelectedItem)
            End If
        Finally
            ' After the editor closes, OCR zone marking resumes when bContinuaMarcando was left
            ' set.
            Me.bEditandoCuenta = False
            If bContinuaMarcando Then
                _marcadaZonaOCR_()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same Invoke pattern as the provider loader; cargarCuentasExplotacion only ever runs on the
    ''' thread that owns cmbCuentasExplotacion.
    ''' </summary>
    Private Sub _cargarCuentasExplotacion_()
        Try
            If Me.cmbCuentasExplotacion.InvokeRequired Then
                Dim d As New _generico(AddressOf _cargarCuentasExplotacion_)
                Me.cmbCuentasExplotacion.Invoke(d)
            Else
                cargarCuentasExplotacion()
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#End Region


#Region "Tipo de Documento"

    ''' <summary>
    ''' Marshals cargarTiposDocumentos to the thread that owns cmbTipoDocumento.
    ''' </summary>
    Public Sub _cargarTiposDocumentos_()
        Try
            If Me.cmbTipoDocumento.InvokeRequired Then
                Dim d As New _generico(AddressOf _cargarTiposDocumentos_)
                Me.cmbTipoDocumento.Invoke(d)
            Else
                cargarTiposDocumentos()
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#End Region


#Region "Plantillas"

    ''' <summary>
    ''' Marshals cargarComboPlantillas to the thread that owns cmbPlantillas.
    ''' </summary>
    Public Sub _cargarComboPlantillas_()
        Try
            If Me.cmbPlantillas.InvokeRequired Then
                Dim d As New _generico(AddressOf _cargarComboPlantillas_)
                Me.cmbPlantillas.Invoke(d)
            Else
                cargarComboPlantillas()
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' This checks the form itself instead of a single control. Exceptions thrown by Invoke are
    ''' silently dropped. Exit Sub is needed because the invoked call has already filled the list on
    ''' the UI thread, so the worker thread must not fill it a second time.
    ''' </summary>
    Public Sub _rellenarListaPlantillas_()
        Try
            'lanzamos al thread principal la petición de recargar lstplantillas
            If Me.InvokeRequired Then
                Dim d As New _generico(AddressOf _rellenarListaPlantillas_)
                Try
                    Me.Invoke(d)
                Catch

                End Try

                Exit Sub
            End If
            rellenarlistaplantillas()

        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#End Region


#End Region

    ''' <summary>
    ''' The check uses the combo but the invoke goes to the form; both belong to the UI thread. On
    ''' OK the account list is reloaded and the editor's selected index is copied over. That index
    ''' picks the right account only when both lists hold the accounts in the same order.
    ''' </summary>
    Private Sub _seleccionarCuentaExplotacion_()
        Try
            If Me.cmbCuentasExplotacion.InvokeRequired Then
                Dim d As New _generico(AddressOf _seleccionarCuentaExplotacion_)
                Me.Invoke(d)
            Else
                Dim frmEdCuentasExpl As New FrmEdCuentasExplotacion(True)
                If frmEdCuentasExpl.ShowDialog() = DialogResult.OK Then
                    'si seguarda la cuenta cargar las nuevas cuentas y se selecciona
                    cargarCuentasExplotacion()
                    cmbCuentasExplotacion.SelectedIndex = frmEdCuentasExpl.CmbCuentaExplotacionNombre.selectedindex
                End If

            End If



        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the selection first, then looks for the ItemEmpresa whose Empresa is the same object
    ''' as prov (reference comparison with Is). If nothing matches, the combo is left with no
    ''' selection.
    ''' </summary>
    Public Sub ponerProveedor(ByVal prov As CProveedor)
        If Me.cmbProveedor.InvokeRequired Then
            Dim d As New _ponerProveedor(AddressOf ponerProveedor)
            Me.cmbProveedor.Invoke(d, prov)
        Else
            'parece que había problemas y ha sido necesario poner un SelectedIndex=-1 antes de la selección del proveedor que corresponde
            cmbProveedor.SelectedIndex = -1
            For Each ITM As ItemEmpresa In cmbProveedor.Items
                If ITM.Empresa Is prov Then
                    cmbProveedor.SelectedItem = ITM
                    Exit For
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Copies the selected item's Empresa into Proveedor on the UI thread, reading it late-bound.
    ''' Proveedor keeps its old value when nothing is selected.
    ''' </summary>
    Private Sub reasignarProveedorCombo()
        If Me.cmbProveedor.InvokeRequired Then
            Dim d As New _generico(AddressOf reasignarProveedorCombo)
            Me.cmbProveedor.Invoke(d)
        Else
            If Not cmbProveedor.SelectedItem Is Nothing Then
                Proveedor = cmbProveedor.SelectedItem.Empresa
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same selection method as ponerProveedor, applied to the account combo: reset to -1, then
    ''' select the item whose Empresa is the same object as cuent.
    ''' </summary>
    Public Sub ponerCuenta(ByVal cuent As CCuentaExplotacion)
        If Me.cmbCuentasExplotacion.InvokeRequired Then
            Dim d As New _ponerCuentaEx(AddressOf ponerCuenta)
            Me.cmbCuentasExplotacion.Invoke(d, cuent)
        Else
            'parece que había problemas y ha sido necesario poner un SelectedIndex=-1 antes de la selección del proveedor que corresponde
            cmbCuentasExplotacion.SelectedIndex = -1
            For Each ITM As ItemEmpresa In cmbCuentasExplotacion.Items
                If ITM.Empresa Is cuent Then
                    cmbCuentasExplotacion.SelectedItem = ITM
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Loads a single user-chosen document. If no document type is set, the user must choose one
    ''' first; cancelling that choice clears the image annotations and aborts before the file dialog
    ''' opens.
    ''' </summary>
    Private Sub btnProcesarDoc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnProcesarDoc.Click
        Try
            reinicializarPantalla()
            Dim frmAbDoc As FrmSeleccionarArchivo
            'cargamos el combo de tipos de documentos.
            If TipoDoc Is Nothing Then
                Dim frmEdTipos As New FrmEdTiposDocumentos(True)
                frmEdTipos.lbTitulo.Text = My.Resources.Cadenas.SelectDocument
                If frmEdTipos.ShowDialog() = DialogResult.OK Then
                    cargarTiposDocumentos()
                    ' The list box index is copied straight into the combo, so both must list the
                    ' types in the same order.
                    cmbTipoDocumento.SelectedIndex = frmEdTipos.lstBTiposDocumentos.SelectedIndex
                Else
                    Try
                        ' A failure while clearing annotations is ignored so the cancel path still
                        ' ends cleanly.
                        cntrlEdImg.LimpiarAnotaciones()
                    Catch
                    End Try
                    Exit Sub
                End If
            End If

            'llamamos a un formularios para seleccionar cual es los archivos se quieren procesar
            frmAbDoc = New FrmSeleccionarArchivo(TipoDoc)
            If frmAbDoc.ShowDialog() = DialogResult.OK Then
                ' CertificadoPDF is cleared so no PDF from an earlier batch stays behind. It is
                ' refilled only when a TIFF has a matching PDF and the type is one of the three
                ' certified or electronic types.
                CertificadoPDF = Nothing
                'ControlArchivoOrigenPorTipoDocumento
                If Path.GetExtension(frmAbDoc.rutaImagenTiff).ToUpper().Contains(".TIF") Then
                    If ControlArchivoOrigenPorTipoDocumento.ExistePDFdelTIFF(frmAbDoc.rutaImagenTiff) Then
                        If TipoDoc = "Factura Certificada" OrElse TipoDoc = "Factura Electrónica" OrElse TipoDoc = "Nota de Gasto Certificada" Then


                            ' For the certified types, the array gets one entry holding
                            ' the PDF found beside this TIFF.
                            ReDim Preserve CertificadoPDF(0)
                            CertificadoPDF(0) = ControlArchivoOrigenPorTipoDocumento.GetRutaPDFdesdeTIFF(frmAbDoc.rutaImagenTiff)
                        End If
                    Else
                        If TipoDoc = "Factura Certificada" OrElse TipoDoc = "Factura Electrónica" OrElse TipoDoc = "Nota de Gasto Certificada" Then
                            ' A missing PDF for a certified type only produces a warning;
                            ' processing goes on with the TIFF alone.
                            MessageBox.Show("No se ha encontrado el archivo en formato PDF requerido para este tipo de documento." & vbCr & "Tipo Documento: " & TipoDoc.ToString(), "Archivo Incorrecto", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If
                End If

                ' ReDim Preserve to one element keeps only slot 0, which is overwritten at once,
                ' and itImagenes points at it.
                ReDim Preserve ImagenesTIFF(0)
                ImagenesTIFF(0) = frmAbDoc.rutaImagenTiff
                itImagenes = 0
                'Forzamos el resultad de formrecognizer para se tenga que analizar de nuevo.
                DLLCOM.CUserFact.ResultadoFormRecognition = Nothing
                cargarDocumentos(True)
                ' Accumulated OCR warnings are shown only when AdvertenciasOCR is exactly 1.
                If CUserFact.m_Configuracion.AdvertenciasOCR = 1 Then
                    M_Global.MostrarErrores()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FrmControlFacturasPro.btnProcesarDoc", MessageBoxButtons.OK, MessageBoxIcon.Information)
            M_Global.Log(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Batch mode: gathers every matching file under the unprocessed folder, searching subfolders
    ''' as well. When a type is set, the root becomes that type's subfolder. For example,
    ''' NoProcesadas "D:\NP" with type "Factura Certificada" gives "D:\NP\Factura Certificada".
    ''' </summary>
    Private Sub btnProcesarDir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnProcesarDir.Click
        Try
            If Not CUserFact.MensajesError Is Nothing AndAlso CUserFact.MensajesError.Length > 0 Then
                CUserFact.MensajesError = ""
            End If

            Dim carpetaNoProcesadas As String = CUserFact.m_Configuracion.NoProcesadas
            Dim sMensaje As String = "Está usted seguro de procesar todos los documentos"
            If TipoDoc Is Nothing Then
                Dim frmEdTipos As New FrmEdTiposDocumentos(True)
                frmEdTipos.lbTitulo.Text = My.Resources.Cadenas.SelectDocument
                If frmEdTipos.ShowDialog() = DialogResult.OK Then
                    cargarTiposDocumentos()
                    cmbTipoDocumento.SelectedIndex = frmEdTipos.lstBTiposDocumentos.SelectedIndex
                Else
                    Try
                        cntrlEdImg.LimpiarAnotaciones()
                    Catch
                    End Try
                    Exit Sub
                End If
            End If
            If Not TipoDoc Is Nothing Then
                sMensaje = sMensaje & " del tipo: " & TipoDoc.Tipo & ","
                carpetaNoProcesadas = Path.Combine(carpetaNoProcesadas, TipoDoc.Tipo)
            Else
                sMensaje = sMensaje & ","
            End If
            sMensaje = sMensaje & vbCrLf & "que se encuentran en la carpeta de imágenes NO PROCESADAS." & vbCrLf & " Esta operación puede tardar unos segundos."
            ' Answering No leaves the screen and the arrays untouched; only Yes goes on to reset
            ' state.
            If MessageBox.Show(sMensaje, CUserFact.m_Configuracion.NombrePrograma & " Procesar Directorio", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = DialogResult.No Then Exit Sub
            reinicializarPantalla()
            ImagenesTIFF = Nothing
            CertificadoPDF = Nothing
            'forzamos a que analice todo el contenido de comprobación de imágenes
            Me.cntrlEdImg.TextoPDF = ""

            CUserFact.ResultadoFormRecognition = Nothing
            cntrlEdImg.YaseHechoOCRCognitivoPorZonas = 0

            ' For electronic invoices the user may choose any folder, and the dialog starts at the
            ' base folder. Cancelling the dialog keeps the type subfolder.
            If Not Me.TipoDoc Is Nothing AndAlso TipoDoc.Tipo = "Factura Electrónica" Then
                Dim fbdPath As New FolderBrowserDialog()
                fbdPath.SelectedPath = CUserFact.m_Configuracion.NoProcesadas
                fbdPath.RootFolder = Environment.SpecialFolder.MyComputer
                If fbdPath.ShowDialog() = DialogResult.OK Then
                    carpetaNoProcesadas = fbdPath.SelectedPath
                End If
            End If


            ' Breadth-first walk: each pass takes one folder from the queue, collects its files
            ' and queues its subfolders, and the loop ends when the queue is empty. A missing root
            ' only sets the error message.
            If Directory.Exists(carpetaNoProcesadas) Then
                Dim colaDirectorios As New Queue(Of String)
                colaDirectorios.Enqueue(carpetaNoProcesadas)
                'Y ahora recorremos todos los directorios de colaDirectorios
                Dim indiceArchivosTIFF As Integer = 0
                Me.cntrlEdImg.TextoPDF = ""
                Dim MyCUserFac As New CUserFact()

                Do
                    ' The extension is fixed by the type, so a single run gathers either PDFs or
                    ' TIFFs, never both.
                    Dim strFileExt = "tif"
                    If Not Me.TipoDoc Is Nothing Then
                        If Me.TipoDoc.Tipo = "Factura Electrónica" OrElse Me.TipoDoc.Tipo = "Factura Certificada" OrElse Me.TipoDoc.Tipo = "Nota de Gasto Certificada" Then
                            strFileExt = "pdf"
                        End If
                    End If
                    ' bprimer is reset for each folder, so TextoPDF is taken from the first
                    ' qualifying PDF of each folder, and a later folder overwrites it.
                    Dim bprimer As Boolean = True
                    Dim sCurrentFolder As String = colaDirectorios.Dequeue
                    Dim sarchivos() As String = Directory.GetFiles(sCurrentFolder, "*." & strFileExt)
                    For Each sFile As String In sarchivos
                        If sFile.ToLower.EndsWith(".pdf") Then
                            If Not TipoDoc Is Nothing Then
                                Select Case Me.TipoDoc
                                    Case "Factura Certificada", "Nota de Gasto Certificada"
                                        ' A certified PDF is accepted only if it has metadata or a
                                        ' secure token, and its TIFF is rendered beside it when
                                        ' missing. A rejected file gets a warning, its error text
                                        ' is cleared, and Continue For keeps it out of both
                                        ' arrays.
                                        If ControlArchivoOrigenPorTipoDocumento.DocumentoConMetadatos(sFile) OrElse ControlArchivoOrigenPorTipoDocumento.DocumentoConTokenSeguro(sFile) Then

                                            If Not ControlArchivoOrigenPorTipoDocumento.ExisteTIFFdelPDF(sFile) Then
                                                MyCUserFac.CrearTifDesdePdf(sFile, ControlArchivoOrigenPorTipoDocumento.GetRutaTIFdesdePDF(sFile), "")
                                            End If
                                            Dim strNoAmpliado As String = Path.GetFileNameWithoutExtension(sFile)
                                            ' The text layer is read only for names starting with
                                            ' FC_ or FSC_; the ordinal comparison makes this check
                                            ' case-sensitive.
                                            If strNoAmpliado.StartsWith("FC_", StringComparison.Ordinal) OrElse strNoAmpliado.StartsWith("FSC_", StringComparison.Ordinal) Then
                                                If bprimer Then
                                                    Dim objTextosPdf As New GalreTec.SignPdf()
                                                    Me.cntrlEdImg.TextoPDF = objTextosPdf.getTextLayerFromPDF(sFile, "")
                                                    bprimer = False
                                                End If
                                            End If
                                        Else
                                            MessageBox.Show(CUserFact.MensajesError & vbCr & "Este archivo no será procesado. Deberá eliminarlo de la carpeta " & sCurrentFolder, "Archivo Incorrecto para " & Me.TipoDoc.Tipo, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                            CUserFact.MensajesError = ""
                                            Continue For
                                        End If

                                    Case "Factura Electrónica"
                                        If bprimer Then
                                            Dim objTextosPdf As New GalreTec.SignPdf()
                                            Me.cntrlEdImg.TextoPDF = objTextosPdf.getTextLayerFromPDF(sFile, "")
                                            bprimer = False
                                        End If

                                    Case Else
                                        If Not ControlArchivoOrigenPorTipoDocumento.ExisteTIFFdelPDF(sFile) Then
                                            MyCUserFac.CrearTifDesdePdf(sFile, ControlArchivoOrigenPorTipoDocumento.GetRutaTIFdesdePDF(sFile), "")
                                        End If
                                End Select
                            End If
                            ' Both arrays grow together, so the same index pairs each PDF with its
                            ' TIFF path. For example, the third accepted PDF lands at index 2 in
                            ' both.
                            ReDim Preserve ImagenesTIFF(indiceArchivosTIFF)
                            ReDim Preserve CertificadoPDF(indiceArchivosTIFF)
                            CertificadoPDF(indiceArchivosTIFF) = sFile
                            ImagenesTIFF(indiceArchivosTIFF) = ControlArchivoOrigenPorTipoDocumento.GetRutaTIFdesdePDF(sFile)
                            indiceArchivosTIFF += 1

                        End If
                        ' TIFFs found in tif mode extend only ImagenesTIFF; CertificadoPDF stays
                        ' Nothing from the earlier reset.
                        If sFile.ToLower.EndsWith(".tif") Then
                            ReDim Preserve ImagenesTIFF(indiceArchivosTIFF)
                            ImagenesTIFF(indiceArchivosTIFF) = sFile
                            indiceArchivosTIFF += 1
                        End If

                    Next
                    Dim sarchivosDir() As String = Directory.GetDirectories(sCurrentFolder)
                    For Each sCurrentFolder2 As String In sarchivosDir
                        colaDirectorios.Enqueue(sCurrentFolder2)
                    Next
                Loop While colaDirectorios.Count > 0
            Else
                CUserFact.MensajesError = "No existen documentos a procesar"
            End If


            ' ImagenesTIFF still Nothing means no file was collected, or the folder was missing.
            ' MostrarErrores runs in both branches.
            If IsNothing(ImagenesTIFF) Then
                CUserFact.MensajesError = "No existen documentos a procesar"
            Else
                'llamamos la función cargarDocumentos a pelo
                cargarDocumentos(True)
            End If
            MostrarErrores()
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the current template by passing Nothing to AsignarPlantilla, then drops Factura. Any
    ''' exception is swallowed so the callers can carry on.
    ''' </summary>
    Private Sub reinicializarPantalla()
        Try
            Dim plantilla As CPlantillaOCR = Nothing
            AsignarPlantilla(plantilla)
            Factura = Nothing
        Catch
        End Try
    End Sub


#Region "Controles"

#End Region


End Class
