' Prepares the invoice-processing form for a run and resets it on close. BackgroundStart moves
' itself onto the UI thread, then merges any session suppliers and document types into the stored
' lists (saving them when new entries appear), fills and locks the combos, and picks the operating
' account. If a folder was given, it gathers the .tif files found under it before handing over to
' InicioComun. InicioComun loads the info panel and applies the SAP, plugin and menu settings from
' CUserFact.m_Configuracion. Session state lives in shared CUserFact fields, which FormClosed
' clears so the next opening starts from the full lists.
Imports PriviTix.DLLCOM
Imports System.IO
Partial Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Can be called from any thread. A Nothing argument means "use the full stored list", while a
    ''' non-Nothing list, even an empty one, restricts the session to its entries. The setup steps
    ''' run in a fixed order: suppliers, then document types, then the account, then the folder
    ''' scan, and InicioComun last.
    ''' </summary>
    Public Sub BackgroundStart(ByVal CarpetaProcesar As String, ByVal TiposFacturas As ColTiposDocumentos, ByVal Proveedores As ColProveedores)

        If Me.InvokeRequired Then
            Try
                ' Invoke is synchronous, so a worker-thread caller waits until the whole setup has
                ' run on the UI thread with the same three arguments.
                Dim d As New _BackgroundStart(AddressOf BackgroundStart)
                Me.Invoke(d, New Object() {CarpetaProcesar, TiposFacturas, Proveedores})
            Catch ex As Exception
                Log(ex)
                MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        Else
            Try

                If Proveedores Is Nothing Then
                    'Si llegan con una lista de proveedores (puede ser una lista vacía), la utilizaremos, pero si lo que llega es un puntero a nada 
                    'es porque no me han enviado una lista a trabajar. En ese caso utilizaremos nuestra lista completa de proveedores
                    'Asi evitambos que si por alguna razón no me mandan proveedores después todos los queden desabilitados
                    If CUserFact.m_Proveedores Is Nothing OrElse CUserFact.bNoMasProveedores Then
                        ' The list is reloaded when nothing is cached or when the previous session
                        ' locked to one supplier. The lock flag is cleared here so that
                        ' cargarProveedores leaves the supplier combos enabled.
                        CUserFact.bNoMasProveedores = False
                        CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
                    End If
                    ' Clearing the session list makes cargarProveedores fill the combos from
                    ' m_Proveedores instead.
                    CUserFact.ProveedoresSesion = Nothing
                Else

                    CUserFact.ProveedoresSesion = Proveedores
                    'La lista entrante la guardamos en la lista general de proveedores, por si no se encontrara pà procesar en el listado del usuario 
                    CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores ' varios

                    ' There is one flag per session supplier. For an empty list the upper bound is
                    ' -1, which gives a zero-length array, and the loop below does nothing.
                    Dim bProvActualizado(CUserFact.ProveedoresSesion.Count - 1) As Boolean
                    Dim i As Integer
                    Dim cambiar As Boolean = False
                    i = 0
                    For Each prov As CProveedor In CUserFact.ProveedoresSesion
                        ' These items do not last, because cargarProveedores at the end of this
                        ' block clears both supplier combos and refills them from
                        ' ProveedoresSesion.
                        cmbProveedor.Items.Add(New ItemEmpresa(prov)) 'CProveedor
                        Dim j As Integer = 0
                        For Each el_prov As CProveedor In CUserFact.m_Proveedores
                            ' Suppliers are matched by NIF, so a session supplier equal to a
                            ' stored one replaces it instead of being appended and saved.
                            If prov = el_prov Then
                                ' j holds the position of el_prov, so Replace can address it by
                                ' index. For example, with session [A, B] and stored [X, A], A
                                ' replaces index 1, B finds no match and is appended, and cambiar
                                ' then triggers a save.
                                CUserFact.m_Proveedores.Replace(j, prov)
                                bProvActualizado(i) = True
                                Exit For
                            End If
                            j = j + 1
                        Next
                        If Not bProvActualizado(i) Then
                            ' Only suppliers that match none of the stored ones are added, so the
                            ' stored list is written back only when it actually grew.
                            CUserFact.m_Proveedores.Add(prov)
                            cambiar = True
                        End If
                        i = i + 1
                    Next
                    If cambiar Then
                        M_Utilidades.GuardarProveedores(CUserFact.m_Proveedores)
                    End If
                    If CUserFact.ProveedoresSesion.Count = 1 Then
                        ' A one-supplier session sets this flag, which makes cargarProveedores
                        ' select that supplier and disable its combos and the btnMasProv button.
                        CUserFact.bNoMasProveedores = True
                    End If

                End If

                Call cargarProveedores() ' Carga la lista de Proveedores en el combo correspondiente


                If TiposFacturas Is Nothing Then

                    'Solo si no hay m_TiposDocumentos los obtenemos de la base de datos de usuario ', sino ya los tendremos a true en la clase de CUserFact
                    If CUserFact.m_TiposDocumentos Is Nothing Then
                        ' The True argument is passed on to ObtenerTiposDocumentos. The cached
                        ' list is kept when it already exists, so types loaded earlier in the
                        ' process are reused.
                        CUserFact.m_TiposDocumentos = M_Utilidades.ObtenerTiposDocumentos(True)
                    End If
                    Call cargarTiposDocumentos()
                    CUserFact.TiposDocumentosSesion = Nothing
                Else
                    ' Cargar los que nos pasan 
                    CUserFact.TiposDocumentosSesion = TiposFacturas
                    'Actualizamos nuestra lista general de tipos de facturas antes que nada. Recopilando vienen por el proceso de AutoDetectarTipoFacturas
                    CUserFact.m_TiposDocumentos = M_Utilidades.ObtenerTiposDocumentos(True)
                    Dim tipoDocumento As CTipoDocumento
                    Dim cambiar As Boolean = False
                    Dim j As Integer = 0
                    ' This mirrors the supplier merge, but the indexes swap roles: here j counts
                    ' session types and i counts the position in the stored list.
                    Dim bTipoActualizado(CUserFact.TiposDocumentosSesion.Count - 1) As Boolean
                    For Each tipoDocumento In CUserFact.TiposDocumentosSesion
                        ' cargarTiposDocumentos is not called in this branch, so the combo
                        ' receives exactly the session types added here.
                        cmbTipoDocumento.Items.Add(tipoDocumento)
                        Dim i As Integer
                        i = 0
                        For Each el_tiposdoc As CTipoDocumento In CUserFact.m_TiposDocumentos
                            ' Types are matched with the = operator of CTipoDocumento, as the
                            ' suppliers are with that of CProveedor.
                            If el_tiposdoc = tipoDocumento Then
                                CUserFact.m_TiposDocumentos.Replace(i, tipoDocumento)
                                bTipoActualizado(j) = True
                                Exit For
                            End If
                            i = i + 1
                        Next
                        If Not bTipoActualizado(j) Then
                            CUserFact.m_TiposDocumentos.Add(tipoDocumento)
                            cambiar = True
                        End If
                        j = j + 1
                    Next
                    If cambiar Then
                        M_Utilidades.GuardarTiposDocumentos(CUserFact.m_TiposDocumentos)
                    End If

                    'si es uno
                    If CUserFact.TiposDocumentosSesion.Count = 1 Then
                        ' The configured type is selected only when FindString finds it, otherwise
                        ' the first entry stays selected. The combo is locked either way.
                        cmbTipoDocumento.SelectedIndex = 0
                        ' FindString does a case-insensitive prefix match and returns the first
                        ' item whose text starts with the configured name, or -1 when none does.
                        Dim idxTipo As Integer = cmbTipoDocumento.FindString(CUserFact.m_Configuracion.TipoDocumento)
                        If idxTipo >= 0 Then
                            cmbTipoDocumento.SelectedIndex = idxTipo
                        End If
                        cmbTipoDocumento.Enabled = False
                        btnEdTipoDoc.Enabled = False
                        ' No lo guardamos en base de datos de usuario, la base de datos provienen de un servidor
                    End If
                End If

                If CUserFact.m_CuentasExplotacion Is Nothing Then
                    ' Operating accounts are fetched once and then reused from CUserFact on later
                    ' openings of the form.
                    CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                End If
                Call cargarCuentasExplotacion()


                If CUserFact.CuentaSesion IsNot Nothing Then
                    ' Hay la viene como parametro 

                    For Each item As ItemEmpresa In cmbCuentasExplotacion.Items
                        ' The match is by object identity (Is), so only the same instance held in
                        ' CuentaSesion is selected. Either way, the combo is locked afterwards.
                        If (item.Empresa Is CUserFact.CuentaSesion) Then
                            cmbCuentasExplotacion.SelectedItem = item
                            ' This clears the text highlight that selecting an item leaves in the
                            ' combo's edit box.
                            cmbCuentasExplotacion.SelectionLength = 0
                            Exit For
                        End If
                    Next
                    cmbCuentasExplotacion.Enabled = False
                Else

                    ' Hay que buscar una cuenta ya que no nos la han pasado como parametro 
                    ' Se obtiene la cuentra desde la Configuración
                    ' Que en caso de que el usurio no tenga configuración viene dada por la empresa por defecto 
                    Dim bEsta As Boolean = False
                    If CUserFact.m_Configuracion.CuentaPorDefecto IsNot Nothing Then
                        For Each item As ItemEmpresa In cmbCuentasExplotacion.Items
                            ' The default account is matched by comparing its NIF string with the
                            ' account held in the configuration.
                            If item.Empresa.NIF = CUserFact.m_Configuracion.CuentaPorDefecto Then
                                cmbCuentasExplotacion.SelectedItem = item
                                bEsta = True
                                Exit For
                            End If
                        Next
                    End If

                    If Not bEsta Then
                        ' If the account combo is empty, setting index 0 throws. The outer Catch
                        ' then logs the error and shows it, and the folder scan and InicioComun
                        ' are skipped.
                        cmbCuentasExplotacion.SelectedIndex = 0
                    End If
                    If CUserFact.m_Configuracion.TipoGestion = 0 Then
                        ' With TipoGestion 0 the user cannot switch accounts, whether the default
                        ' was found or the first entry was used.
                        cmbCuentasExplotacion.Enabled = False
                    End If

                End If

                ' Image-dependent controls stay disabled until cargarDocumentos loads something.
                HabilitarControlesSinImagen(False)

                If Not String.IsNullOrEmpty(CarpetaProcesar) Then
                    If Directory.Exists(CarpetaProcesar) Then

                        ' Acquisition and processing buttons are disabled while a folder run is
                        ' being prepared.
                        btnAdquirir.Enabled = False
                        btnProcesarDoc.Enabled = False
                        btnProcesarDir.Enabled = False

                        If Directory.Exists(CarpetaProcesar) Then
                            ' The queue gives a breadth-first walk: the files of the root folder
                            ' come first, then those of each subfolder level in turn. pos keeps
                            ' counting across all folders.
                            Dim directoriosPorProcesar As New Queue(Of String)
                            directoriosPorProcesar.Enqueue(CarpetaProcesar)
                            Dim pos As Integer = 0

                            Do
                                ' Toma el siguiente directorio de la cola
                                Dim directorioActual As String = directoriosPorProcesar.Dequeue

                                ' Obtiene y procesa cada archivo en el directorio actual
                                For Each archivo As String In Directory.GetFiles(directorioActual, "*.tif")

                                    ' With a three-letter extension, the "*.tif" pattern can also
                                    ' match longer extensions such as .tiff. This check keeps only
                                    ' names that really end in .tif, whatever their case.
                                    If archivo.ToLower.EndsWith(".tif") Then
                                        ' Both arrays grow together, one element per file, so
                                        ' ImagenesTIFF(k) and CertificadoPDF(k) always describe
                                        ' the same document. Because pos starts at 0, any longer
                                        ' contents left from an earlier run are dropped.
                                        ReDim Preserve ImagenesTIFF(pos)
                                        ReDim Preserve CertificadoPDF(pos)
                                        ImagenesTIFF(pos) = archivo
                                        ' The companion PDF must sit in the same folder with the
                                        ' same base name. For example, in\f1.tif pairs with
                                        ' in\f1.pdf. When no such file exists, the slot is not
                                        ' written.
                                        If File.Exists(IO.Path.Combine(IO.Path.GetDirectoryName(archivo), Path.GetFileNameWithoutExtension(archivo)) & ".pdf") Then
                                            CertificadoPDF(pos) = IO.Path.Combine(IO.Path.GetDirectoryName(archivo), Path.GetFileNameWithoutExtension(archivo)) & ".pdf"
                                        End If
                                        pos += 1
                                    End If

                                Next

                                ' Agrega subdirectorios a la cola para su procesamiento posterior
                                For Each subDirectorio As String In Directory.GetDirectories(directorioActual)
                                    directoriosPorProcesar.Enqueue(subDirectorio)
                                Next
                            Loop While directoriosPorProcesar.Count > 0
                        Else
                            ' No hay documentos que procesar 
                            CUserFact.MensajesError = "No existen documentos a procesar"
                        End If
                        If ImagenesTIFF IsNot Nothing AndAlso ImagenesTIFF.Length > 0 Then

                            ' The True argument goes to cargarDocumentos, which is called only
                            ' when at least one .tif was collected.
                            Call cargarDocumentos(True)

                        End If

                    End If
                End If

                ' This runs only when every step above succeeded, because an exception jumps to
                ' the Catch and skips it.
                Call InicioComun()
            Catch ex As Exception
                Log(ex)
                MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Finishes the setup after BackgroundStart has filled the combos. ComprobarIntegracionSAP
    ''' depends on m_TiposDocumentos having been loaded, and bIniciado is set in the Finally block
    ''' even when a step fails.
    ''' </summary>
    Public Sub InicioComun()

        Try

            ' The RTF resource is held as a string, so it is turned into UTF-8 bytes and wrapped
            ' in a stream, because LoadFile reads from a file or a stream.
            Dim array() As Byte = System.Text.Encoding.UTF8.GetBytes(My.Resources.ProcesarDocumentos)
            Dim ms As New MemoryStream(array)
            rtBInfo.LoadFile(ms, RichTextBoxStreamType.RichText)

            If CUserFact.m_Configuracion.MostrarInfo = 0 Then
                ' With MostrarInfo 0, a left click on btnDesplazamiento is simulated so that the
                ' form starts in the same state that button produces.
                btnDesplazamiento_MouseClick(Me, New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
            End If


            Call ComprobarIntegracionSAP()


            tsmnAutodetectarProveedores.Checked = CUserFact.m_Configuracion.AutoDetectarProveedores = 1

            ' At most one of the three plugin options is checked. For example, ExtenderPlugins 1
            ' with EjecutarPluginsAlRegistrar 0 checks only the "last invoice" option, and an
            ' ExtenderPlugins value other than 0 or 1 leaves all three unchecked.
            tsmnNoEnviar.Checked = CUserFact.m_Configuracion.ExtenderPlugins = 0
            tsmnEnviarAlRegistrar.Checked = (CUserFact.m_Configuracion.ExtenderPlugins = 1 AndAlso CUserFact.m_Configuracion.EjecutarPluginsAlRegistrar = 1)
            tsmnEnviarAlRegistrarUltimaFactura.Checked = CUserFact.m_Configuracion.ExtenderPlugins = 1 AndAlso CUserFact.m_Configuracion.EjecutarPluginsAlRegistrar = 0
            If EstadoLicencia.VersionNotasDeDespacho Then
                ' In the dispatch-note edition, accounts are labelled as companies and suppliers
                ' as models, and the show-by-NIF option is removed. Otherwise the PDF import
                ' options are removed instead.
                lbCuentaExplotacion.Text = "Empresa"
                lbProveedor.Text = "Modelo"
                cnMenuProveedor.Items.Remove(tsmnMostrarPorNIF)
                tsmnAutodetectarProveedores.Text = "AutoDetectar Modelo"
            Else
                cnMenuAdquirir.Items.Remove(tsmnImportarPDF)
                cnMenuAdquirir.Items.Remove(tsmnImportarPDFsCarpeta)
            End If
            ' This is also called from the Load handler. Here it runs again after the menus above
            ' have been changed.
            GestionLocalizacionBotonera()


        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bIniciado = True
        End Try


    End Sub
    Public Sub ComprobarIntegracionSAP()
        ' Only for IntegracionSap 1. The template ends up in the user's configuration folder, is
        ' loaded as the first, locked entry of the template combo, and fixes the document type to
        ' "Factura Certificada".
        If CUserFact.m_Configuracion.IntegracionSap = 1 Then
            'Desactivamos todo lo que no tenga que ver 
            'Copiamos la plantilla de SAP en la carpeta del usuario incial
            Try
                If File.Exists(IO.Path.Combine(M_Utilidades.PathDigiFactIn(), "Plantilla_SAP")) Then
                    'En la carpeta del usuario si no existe la plantilla la copio
                    File.Copy(IO.Path.Combine(M_Utilidades.PathDigiFactIn(), "Plantilla_SAP"), IO.Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario(), "Plantilla_SAP"))
                End If
            Catch ex As Exception
                Log(ex)
            End Try

            ' When no shared template could be copied, the copy embedded in the resources is
            ' written in its place.
            If Not File.Exists(IO.Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario(), "Plantilla_SAP")) Then
                'En la carpeta del usuario si no existe la plantilla la copio
                Dim fs As System.IO.FileStream = System.IO.File.Open(IO.Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario(), "Plantilla_SAP"), System.IO.FileMode.Create)
                fs.Write(My.Resources.Plantilla_SAP, 0, My.Resources.Plantilla_SAP.Length)
                fs.Close()
            End If
            'Cargar la plantilla de SAP 
            ' Cargamos la información de la plantilla 
            Dim Plantilla As New CPlantillaOCR(Me.cntrlEdImg, IO.Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario(), "Plantilla_SAP"), New CTipoDocumento("Factura Certificada"), Nothing)

            ' The template is inserted at index 0 and the combo is locked, so users cannot pick
            ' another template while SAP integration is on.
            Me.cmbPlantillas.Items.Insert(0, Plantilla)
            Me.cmbPlantillas.SelectedIndex = 0
            Me.cmbPlantillas.Enabled = False
            btnEdPlantillas.Enabled = False

            ' The type is looked up by its name in the stored list, and the same name was used to
            ' build the template above.
            TipoDoc = CUserFact.m_TiposDocumentos.item("Factura Certificada")
            Me.cmbTipoDocumento.SelectedItem = TipoDoc
        End If

    End Sub

    Private Sub FrmControlFacturasPro_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Clearing the session state means that the next BackgroundStart call without lists falls
        ' back to the full stored suppliers and types.
        CUserFact.ProveedoresSesion = Nothing
        CUserFact.bNoMasProveedores = False
        CUserFact.TiposDocumentosSesion = Nothing
    End Sub

    Private Sub FrmControlFacturasPro_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The confirmation only appears when the user closes the form; closes started by code or
        ' by Windows skip it.
        If e.CloseReason = CloseReason.UserClosing Then
            If ImagenesTIFF IsNot Nothing Then
                ' A pending ImagenesTIFF array means a run is in progress. No is the default
                ' button, so pressing Enter keeps the form open.
                If MessageBox.Show("Está seguro que desea cerrar esta aplicación " &
                                   vbCrLf & vbCrLf & "Recuerde que está en medio del procesado de documentos, " &
                                  vbCrLf &
                                  "si cierra la aplicación podría haber pérdida de datos",
                                  "DigiFactIn",
                                  MessageBoxButtons.YesNo,
                                  MessageBoxIcon.Warning,
                                  MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                    e.Cancel = True
                End If
            End If
            If Not e.Cancel Then
                If obDatosFactura IsNot Nothing Then
                    ' The invoice data is released only after the close has been confirmed.
                    obDatosFactura = Nothing
                End If
                Try

                    ' Any exception from the image editor's cleanup is swallowed, so a failure
                    ' there never blocks the close.
                    Me.cntrlEdImg.LimpiarGuardarSalir()
                Catch
                    ' Controlamos el error si no ha estado activado el cntrlEdPDF.Visibie = True
                End Try
            End If
        End If

    End Sub

    Private Sub ControlFacturasPro_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        statusEtiqueta.Text = "Listo"
        ' The title, icon and background come from the configuration. The icon file is looked up
        ' in the program folder.
        Me.Text = CUserFact.m_Configuracion.NombrePrograma & " Procesado Documentos"
        Dim dir As String = M_Utilidades.PathDigiFactIn()
        Try
            Dim file As String = System.IO.Path.Combine(dir, CUserFact.m_Configuracion.Icono)
            Me.Icon = New Icon(file)
            Dim colorConverter As New ColorConverter
            ' ConvertFromString accepts colour names and other formats understood by
            ' ColorConverter. A value it rejects throws, and the error is reported through the
            ' Catch.
            Me.BackColor = colorConverter.ConvertFromString(CUserFact.m_Configuracion.ColorDeFondo)
            GestionLocalizacionBotonera()
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    Private Sub FrmControlFacturasPro_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' Closes the wait indicator once the form is actually on screen.
            M_Global.terminarEsperaPlain()
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' This is the marshaling delegate shared by the two combo-display wrappers below. It matches
    ''' their single Boolean parameter.
    ''' </summary>
    Delegate Sub _genericoConParametroBooleano(ByVal bBool As Boolean)

    ''' <summary>
    ''' This wrapper can be called from any thread. If needed it re-invokes itself on the thread
    ''' that owns cmbProveedor, and then applies the display mode.
    ''' </summary>
    Public Sub _cambiarTipoVisualizacionComboProveedores_(obtenerFoco As Boolean)
        ' Codigo necesario para utilizarlo con varios hilos concurrentemente 
        ' Rellenar los datos del formulario
        Try

            If cmbProveedor.InvokeRequired Then
                Dim d As New _genericoConParametroBooleano(AddressOf _cambiarTipoVisualizacionComboProveedores_)
                ' Invoke blocks the calling thread until the switch has run on the UI thread.
                Me.cmbProveedor.Invoke(d, New Object() {obtenerFoco})
            Else
                Call cambiarTipoVisualizacionComboProveedores(obtenerFoco)
            End If
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' MostrarPorNombre 1 shows the name combo. Any other value shows the NIF combo, and the hidden
    ''' combo is also disabled.
    ''' </summary>
    Private Sub cambiarTipoVisualizacionComboProveedores(obtenerFoco As Boolean)

        tsmnMostrarPorNIF.Checked = CUserFact.m_Configuracion.MostrarPorNombre = 0
        If CUserFact.m_Configuracion.MostrarPorNombre = 1 Then
            Me.cmbProveedorNIF.Visible = False
            Me.cmbProveedorNIF.Enabled = False
            Me.cmbProveedor.Visible = True
            Me.cmbProveedor.Enabled = True
            If obtenerFoco Then
                Me.cmbProveedor.Focus()
            End If
        Else
            Me.cmbProveedorNIF.Visible = True
            Me.cmbProveedorNIF.Enabled = True
            If obtenerFoco Then
                Me.cmbProveedorNIF.Focus()
            End If
            Me.cmbProveedor.Visible = False
            Me.cmbProveedor.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' This does the same thread marshaling as the supplier wrapper, but for the operating-account
    ''' combos.
    ''' </summary>
    Public Sub _cambiarTipoVisualizacionComboCuentasExplotacion_(obtenerFoco As Boolean)
        ' Codigo necesario para utilizarlo con varios hilos concurrentemente 
        ' Rellenar los datos del formulario
        Try

            If cmbCuentasExplotacion.InvokeRequired Then
                Dim d As New _genericoConParametroBooleano(AddressOf _cambiarTipoVisualizacionComboCuentasExplotacion_)
                Me.cmbCuentasExplotacion.Invoke(d, New Object() {obtenerFoco})
            Else
                Call cambiarTipoVisualizacionComboCuentasExplotacion(obtenerFoco)
            End If
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    Private Sub cambiarTipoVisualizacionComboCuentasExplotacion(obtenerFoco As Boolean)

        ' This updates the same tsmnMostrarPorNIF menu item as the supplier helper, so both pairs
        ' of combos follow one setting.
        tsmnMostrarPorNIF.Checked = CUserFact.m_Configuracion.MostrarPorNombre = 0
        If CUserFact.m_Configuracion.MostrarPorNombre = 1 Then
            Me.cmbCuentasExplotacionNIF.Visible = False
            Me.cmbCuentasExplotacionNIF.Enabled = False
            Me.cmbCuentasExplotacion.Visible = True
            Me.cmbCuentasExplotacion.Enabled = True
            If obtenerFoco Then
                Me.cmbCuentasExplotacion.Focus()
            End If
        Else
            Me.cmbCuentasExplotacionNIF.Visible = True
            Me.cmbCuentasExplotacionNIF.Enabled = True
            If obtenerFoco Then
                Me.cmbCuentasExplotacionNIF.Focus()
            End If
            Me.cmbCuentasExplotacion.Visible = False
            Me.cmbCuentasExplotacion.Enabled = False
        End If

    End Sub


    ''' <summary>
    ''' Rebuilds both supplier combos from the session list when there is one, and from the full
    ''' stored list otherwise. It then reselects the autodetected supplier and applies the
    ''' name-or-NIF display mode.
    ''' </summary>
    Private Sub cargarProveedores()
        Try
            Dim proveedorSelect As CProveedor
            proveedorSelect = Nothing
            ' The current supplier is saved before the combos are cleared and restored afterwards,
            ' so the autodetected supplier survives the clear and can be reselected below.
            If Proveedor IsNot Nothing AndAlso (cmbProveedor.Items.Count > 0 OrElse cmbProveedorNIF.Items.Count > 0) Then
                proveedorSelect = Proveedor
            End If
            If cmbProveedor.Items.Count > 0 Then
                cmbProveedor.SelectedIndex = -1
                cmbProveedor.Items.Clear()
            End If
            If cmbProveedorNIF.Items.Count > 0 Then
                cmbProveedorNIF.SelectedIndex = -1
                cmbProveedorNIF.Items.Clear()
            End If
            If proveedorSelect IsNot Nothing Then
                Proveedor = proveedorSelect
            End If

            If CUserFact.ProveedoresSesion IsNot Nothing Then 'si hubiera varios entonces úsdoselos

                'Configurar, si solo se ha enviado uno deshabilitar el comobo y el boton 

                For Each Prov As CProveedor In CUserFact.ProveedoresSesion
                    ' The name combo holds ItemEmpresa wrappers, while the NIF combo holds the
                    ' CProveedor objects themselves.
                    Me.cmbProveedor.Items.Add(New ItemEmpresa(Prov))
                    Me.cmbProveedorNIF.Items.Add(Prov)
                Next

                If cmbProveedor.Items.Count = 1 Then
                    ' A single entry is always selected. It is also locked, together with the
                    ' add-supplier button, only when BackgroundStart flagged a one-supplier
                    ' session.
                    cmbProveedor.SelectedIndex = 0
                    If (CUserFact.bNoMasProveedores) Then
                        Me.cmbProveedor.Enabled = False
                        Me.btnMasProv.Enabled = False
                        Me.cmbProveedorNIF.Enabled = False
                    End If
                Else
                    ' Si se ha autodetectado el proveedor
                    If Proveedor IsNot Nothing Then
                        For Each prov As ItemEmpresa In cmbProveedor.Items
                            ' The supplier is found by object identity, so only the instance
                            ' stored in Proveedor is selected.
                            If prov.Empresa Is Proveedor Then
                                cmbProveedor.SelectedItem = prov
                                Exit For
                            End If
                        Next
                    End If

                End If

            Else ' hay que obtener a todos los proveedores 
                If CUserFact.m_Proveedores IsNot Nothing Then
                    For Each Prov As CProveedor In CUserFact.m_Proveedores
                        Me.cmbProveedor.Items.Add(New ItemEmpresa(Prov)) 'CProveedor
                        Me.cmbProveedorNIF.Items.Add(Prov)
                    Next

                    If cmbProveedor.Items.Count = 1 Then
                        ' When only one supplier is stored, it is selected as well. The lock
                        ' applies only when bNoMasProveedores is set.
                        cmbProveedor.SelectedIndex = 0
                        If (CUserFact.bNoMasProveedores) Then
                            Me.cmbProveedor.Enabled = False
                            Me.btnMasProv.Enabled = False


                        End If
                    Else
                        ' Si se ha autodetectado el proveedor
                        If Proveedor IsNot Nothing Then
                            For Each prov As ItemEmpresa In cmbProveedor.Items
                                If prov.Empresa Is Proveedor Then
                                    cmbProveedor.SelectedItem = prov
                                    Exit For
                                End If
                            Next
                        End If

                    End If

                End If

            End If


            ' This repeats cambiarTipoVisualizacionComboProveedores(True), except that a locked
            ' single supplier stays disabled, so the visible supplier combo always gets focus after loading.
            tsmnMostrarPorNIF.Checked = CUserFact.m_Configuracion.MostrarPorNombre = 0
            If CUserFact.m_Configuracion.MostrarPorNombre = 1 Then
                Me.cmbProveedorNIF.Visible = False
                Me.cmbProveedorNIF.Enabled = False
                Me.cmbProveedor.Visible = True
                ' The combo stays enabled unless a one-supplier lock is in force, which keeps the
                ' lock set above from being undone.
                Me.cmbProveedor.Enabled = Not (CUserFact.bNoMasProveedores AndAlso cmbProveedor.Items.Count = 1)
                Me.cmbProveedor.Focus()
            Else
                Me.cmbProveedorNIF.Visible = True
                Me.cmbProveedorNIF.Enabled = Not (CUserFact.bNoMasProveedores AndAlso cmbProveedor.Items.Count = 1)
                Me.cmbProveedorNIF.Focus()
                Me.cmbProveedor.Visible = False
                Me.cmbProveedor.Enabled = False
            End If

        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try


    End Sub

End Class
