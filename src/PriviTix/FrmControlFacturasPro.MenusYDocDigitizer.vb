' Part of an invoice-processing form that manages panel and button availability, keyboard
' shortcuts, persisted menu options and the loading of documents fetched through FrmDocDigitizer.
' Methods that may run off the UI thread call themselves again through Invoke with the
' parameterless delegate, so control changes always happen on the form's thread. The plugin and
' barcode menu handlers keep their check marks consistent and write the result to
' CUserFact.m_Configuracion, saving immediately. The document import fetches a collection
' asynchronously, builds the parallel ImagenesTIFF and CertificadoPDF arrays, then calls
' cargarDocumentos and copies the current invoice's values into the template zones.
Imports System.IO
Imports System.Runtime.InteropServices.ComTypes
Imports DigiFactIn.DatosAInterpretar
Imports ObmezaAgent.Agente
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports PririLia
Imports PriviTix.DLLCOM
Imports PriviTix.DLLCOM.CDatoFactura
Imports ObmezaDocDigitizerNetF
Imports GarlaVik
Imports GarlaVik.Tools
Imports ObmezaFrormRecognitionNETF
Imports RalraNix
Imports BelraFen
Imports PrileZo
Imports MeltaVel
Imports GalreTec
Imports GartaRia.ObmezaConfiguration
Imports melleTia
Imports prideRix

Partial Friend Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Parameterless delegate that lets the enable/disable methods below re-enter themselves on the
    ''' UI thread through Me.Invoke.
    ''' </summary>
    Private Delegate Sub _generico()
    Private Delegate Sub _BackgroundStart(ByVal CarpetaProcesar As String, ByVal TiposFacturas As ColTiposDocumentos, ByVal Proveedores As ColProveedores)
    Private Delegate Sub _ponerCuentaEx(ByVal cuenta As CCuentaExplotacion)
    Private Delegate Sub _ponerProveedor(ByVal proveedor As CProveedor)

    ''' <summary>
    ''' True enables the right-hand panel and False disables it; both paths are safe to call from a
    ''' worker thread.
    ''' </summary>
    Private Sub HabilitacionPanelDerecha(ByVal b As Boolean)
        If b Then
            HabilitarPDerecha()
        Else
            DeshabilitarPDerecha()
        End If
    End Sub

    Private Sub HabilitarPDerecha()
        ' When called from another thread, the method queues itself on the UI thread and blocks
        ' until it runs there; the second pass finds InvokeRequired False and sets Enabled.
        If Me.pnDerecha.InvokeRequired Then
            Dim d As New _generico(AddressOf HabilitarPDerecha)
            Me.Invoke(d)
        Else
            Me.pnDerecha.Enabled = True
        End If
    End Sub

    Private Sub DeshabilitarPDerecha()
        If Me.pnDerecha.InvokeRequired Then
            Dim d As New _generico(AddressOf DeshabilitarPDerecha)
            Me.Invoke(d)
        Else
            Me.pnDerecha.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The OCR button depends on LeerImporte: with 0 and a template loaded, it follows
    ''' TieneZonasOCR; with 1 it is always enabled; any other value, or 0 with no template, leaves
    ''' it unchanged.
    ''' </summary>
    Private Sub HabilitarOpcionesImagen()
        If Me.InvokeRequired Then
            Dim d As New _generico(AddressOf HabilitarOpcionesImagen)
            Me.Invoke(d)
        Else
            Try
                If Not Plantilla Is Nothing AndAlso CUserFact.m_Configuracion.LeerImporte = 0 Then
                    Me.btnOCR.Enabled = Plantilla.TieneZonasOCR
                ElseIf CUserFact.m_Configuracion.LeerImporte = 1 Then
                    Me.btnOCR.Enabled = True
                End If
                Me.btnSaltarDoc.Enabled = True
                Me.btnEliminarDoc.Enabled = True
                Me.btnFinalizarLote.Enabled = True
                Me.btnRegistrar.Enabled = True
                Me.btnMasRegistrar.Enabled = True
                ' The extra delete option appears only while more than one image remains after the
                ' current position, e.g. 5 images with itImgPasada 3 gives 2 and enables it, while
                ' itImgPasada 4 gives 1 and does not.
                If ImagenesTIFF.Length - itImgPasada > 1 Then Me.btnMasEliminar.Enabled = True
                HabilitarBotonesNavegacion()
            Catch ex As Exception
                Log(ex)
                MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Escape asks for confirmation only while images are loaded, with No as the default button;
    ''' answering No returns True so the key is consumed and the form stays open.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            If Not Me.ImagenesTIFF Is Nothing Then
                If MessageBox.Show("Está seguro que desea cerrar esta aplicación " & vbCrLf & vbCrLf &
                             "Recuerde que está en medio del procesado de documentos, " & vbCrLf &
                             "si cierra la aplicación podría haber pérdida de datos", "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.Yes Then
                    Return True
                End If
            End If
            ' Ends the message loop of the current thread, which closes the form's application
            ' loop without further prompts.
            Application.ExitThread()
            Return True
        ElseIf keyData = (Keys.X Or Keys.Alt) Then
            Me.cmbCuentasExplotacion.Focus()
        ElseIf keyData = Keys.F1 Then
            pctAyuda_Click(pctAyuda, New EventArgs)
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function

    ''' <summary>
    ''' Opens the processing manual and clears the hover highlight set by MouseEnter.
    ''' </summary>
    Private Sub pctAyuda_Click(sender As Object, e As EventArgs) Handles pctAyuda.Click
        MostrarAyuda("Manuales\2.- Procesar documento.pdf")
        Me.pctAyuda.BackColor = System.Drawing.Color.Transparent
        Me.pctAyuda.BorderStyle = BorderStyle.None
    End Sub

    ''' <summary>
    ''' Shows a grey background and border while the pointer is over the help icon; selecting it
    ''' moves focus there.
    ''' </summary>
    Private Sub pctAyuda_MouseEnter(sender As Object, e As EventArgs) Handles pctAyuda.MouseEnter
        Me.pctAyuda.BackColor = System.Drawing.Color.FromArgb(255, 229, 229, 229)
        Me.pctAyuda.BorderStyle = BorderStyle.FixedSingle
        Me.pctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(sender As Object, e As EventArgs) Handles pctAyuda.MouseLeave
        Me.pctAyuda.BackColor = System.Drawing.Color.Transparent
        Me.pctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub btnMasRegistrar_Click(sender As Object, e As EventArgs) Handles btnMasRegistrar.Click
        Try
            ' Drops the registration options menu just below the clicked button, aligned
            ' horizontally with btnRegistrar inside pnDerecha.
            cnMenuRegistrar.Show(pnDerecha, btnRegistrar.Location.X, CType(sender, Button).Location.Y + CType(sender, Button).Size.Height)
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub


    ''' <summary>
    ''' The three send options act as a single choice, and changes are applied only once bIniciado
    ''' is True. Unchecking this item checks the last-invoice item, so one option stays selected.
    ''' EjecutarPluginsAlRegistrar becomes 1 only when this item is checked, and ExtenderPlugins
    ''' becomes 0 only when tsmnNoEnviar is checked; for example, unchecking this item saves 0 and
    ''' 1.
    ''' </summary>
    Private Sub tsmnEnviarAlRegistrar_Click(sender As Object, e As EventArgs) Handles tsmnEnviarAlRegistrar.Click
        Try
            If bIniciado Then
                If tsmnEnviarAlRegistrar.Checked Then
                    tsmnEnviarAlRegistrarUltimaFactura.Checked = False
                    tsmnNoEnviar.Checked = False
                Else
                    tsmnEnviarAlRegistrarUltimaFactura.Checked = True
                    tsmnNoEnviar.Checked = False
                End If
                CUserFact.m_Configuracion.EjecutarPluginsAlRegistrar = IIf(tsmnEnviarAlRegistrar.Checked, 1, 0)
                CUserFact.m_Configuracion.ExtenderPlugins = IIf(tsmnNoEnviar.Checked, 0, 1)
                CUserFact.m_Configuracion.GuardarCambios()
            End If
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub


    ''' <summary>
    ''' Mirror of the handler above: unchecking this item falls back to sending on every
    ''' registration, giving EjecutarPluginsAlRegistrar 1 and ExtenderPlugins 1.
    ''' </summary>
    Private Sub tsmnEnviarAlRegistrarUltimaFactura_Click(sender As Object, e As EventArgs) Handles tsmnEnviarAlRegistrarUltimaFactura.Click
        Try
            If bIniciado Then
                If tsmnEnviarAlRegistrarUltimaFactura.Checked Then
                    tsmnEnviarAlRegistrar.Checked = False
                    tsmnNoEnviar.Checked = False
                Else
                    tsmnEnviarAlRegistrar.Checked = True
                    tsmnNoEnviar.Checked = False
                End If
                CUserFact.m_Configuracion.EjecutarPluginsAlRegistrar = IIf(tsmnEnviarAlRegistrar.Checked, 1, 0)
                CUserFact.m_Configuracion.ExtenderPlugins = IIf(tsmnNoEnviar.Checked, 0, 1)
                CUserFact.m_Configuracion.GuardarCambios()
            End If
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub


    ''' <summary>
    ''' Checking "no send" clears both send options and saves ExtenderPlugins 0. Unchecking it
    ''' restores whichever send option matches the stored EjecutarPluginsAlRegistrar, so the
    ''' previous choice comes back.
    ''' </summary>
    Private Sub tsmnNoEnviar_Click(sender As Object, e As EventArgs) Handles tsmnNoEnviar.Click
        Try
            If bIniciado Then
                If tsmnNoEnviar.Checked Then
                    tsmnEnviarAlRegistrar.Checked = False
                    tsmnEnviarAlRegistrarUltimaFactura.Checked = False
                Else
                    If CUserFact.m_Configuracion.EjecutarPluginsAlRegistrar = 1 Then
                        tsmnEnviarAlRegistrar.Checked = True
                        tsmnEnviarAlRegistrarUltimaFactura.Checked = False
                    Else
                        tsmnEnviarAlRegistrar.Checked = False
                        tsmnEnviarAlRegistrarUltimaFactura.Checked = True
                    End If
                End If
                CUserFact.m_Configuracion.EjecutarPluginsAlRegistrar = IIf(tsmnEnviarAlRegistrar.Checked, 1, 0)
                CUserFact.m_Configuracion.ExtenderPlugins = IIf(tsmnNoEnviar.Checked, 0, 1)
                CUserFact.m_Configuracion.GuardarCambios()
            End If
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by the image editor when it changes page; the template dialog opens modally only for
    ''' a template that is neither saved nor minimal.
    ''' </summary>
    Public Sub ForzarGuardarPlantilla() Handles cntrlEdImg.GuardarPlantillaCambioPagina
        Try
            If Not IsNothing(Plantilla) Then
                If Not Plantilla.Guardada AndAlso Not Plantilla.PlantillaMinima Then
                    Dim f As FrmPlantillaMod = New FrmPlantillaMod(Plantilla)
                    f.ShowDialog()
                End If
            End If
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Barcode separation needs both an expected type and a position. If either is empty,
    ''' separation is forced to 0 and saved, and the menu check mark is left as it is. When enabled,
    ''' the other separation methods are turned off: APartirDE -1, separator page 0, page-number
    ''' option unchecked, and NoMostrarForm set to 1.
    ''' </summary>
    Private Sub tsmnUtilizarCodigoBarras_Click(sender As Object, e As EventArgs) Handles tsmnUtilizarCodigoBarras.Click
        Try
            If bIniciado Then
                If String.IsNullOrEmpty(CUserFact.m_Configuracion.TipoEsperadoCodigoBarras) Then
                    MessageBox.Show("Debe seleccionar un tipo esperado para la localizacion del código de barras.", "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    CUserFact.m_Configuracion.SeparacionPorCodigoDeBarras = 0
                    CUserFact.m_Configuracion.GuardarCambios()
                    Return
                End If

                If String.IsNullOrEmpty(CUserFact.m_Configuracion.PosicioncodigoBarras) Then
                    MessageBox.Show("Debe seleccionar una posicion para localizar el código de barras", "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    CUserFact.m_Configuracion.SeparacionPorCodigoDeBarras = 0
                    CUserFact.m_Configuracion.GuardarCambios()
                    Return
                End If
                CUserFact.m_Configuracion.SeparacionPorCodigoDeBarras = IIf(tsmnUtilizarCodigoBarras.Checked, 1, 0)
                If tsmnUtilizarCodigoBarras.Checked Then
                    CUserFact.m_Configuracion.APartirDE = -1
                    tsmnUtilizarPaginaSeparadora.Checked = False
                    tsmnNumeroPagina.Checked = False
                    CUserFact.m_Configuracion.NoMostrarForm = 1
                    CUserFact.m_Configuracion.PaginaSeparadora = 0
                End If
                CUserFact.m_Configuracion.GuardarCambios()
            End If
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' The Task returned by the async import is not awaited, so the click handler returns at once
    ''' while the import continues on the UI context.
    ''' </summary>
    Private Sub btnDocDigitizer_Click(sender As Object, e As EventArgs) Handles btnDocDigitizer.Click
        ObtenerFacturasDocDigitizer()
    End Sub

    ''' <summary>
    ''' Copies number, date and total from Factura into CUserFact, selects the matching supplier,
    ''' offers to save a pending template, then writes those values into template zones chosen by
    ''' their type label.
    ''' </summary>
    Private Sub RellenarCamposDesdeDocDigitizer()
        CUserFact.Numero = Factura.NumeroFactura
        CUserFact.Fecha = Factura.Fecha
        CUserFact.Total = Factura.Total

        Dim res, res2
        If Not Factura.Proveedor Is Nothing Then
            Proveedor = Factura.Proveedor
            For Each i As ItemEmpresa In Me.cmbProveedor.Items()
                ' Matching uses reference identity (Is), so only the same CProveedor instance is
                ' selected; if several items match, the last one wins.
                If CType(i.Empresa, CProveedor) Is Factura.Proveedor Then Me.cmbProveedor.SelectedItem = i
            Next
            If Not IsNothing(Plantilla) AndAlso Not Plantilla.PlantillaMinima AndAlso Not Plantilla.Guardada Then
                Dim f As FrmPlantillaMod = New FrmPlantillaMod(Plantilla)
                Dim resul = f.ShowDialog()
                ' Cancelling marks the template as saved, so ForzarGuardarPlantilla and this check
                ' do not prompt again for it.
                If resul = Windows.Forms.DialogResult.Cancel Then Plantilla.Guardada = True
            End If
            ' The template list reloads only when a document type is set and the flag is True;
            ' otherwise the flag is reset to True so the next supplier change reloads.
            If Not TipoDoc Is Nothing AndAlso RecargarPlantillaCambioProvedor Then rellenarlistaplantillas() Else RecargarPlantillaCambioProvedor = True
        End If
        ' Zones are matched on Tipo.Texto, except detail lines, which use TextoExtendido; empty
        ' zone entries are skipped.
        For Each dato In Plantilla.Zonas()
            If dato Is Nothing Then Continue For
            If dato.Dato.Tipo.Texto = "Nº Doc." Then
                If Not res OrElse IsNothing(dato.Dato.Valor) Then
                    ' Writes the number as OCR-entered input, or re-marks the zone's existing
                    ' value as OCR in the other branch.
                    dato.Dato.cambiarValor(CUserFact.Numero, PriviTix.DLLCOM.CDatoFactura.ETipoIntroduccion.OCR)
                Else
                    dato.Dato.cambiarValor(dato.Dato.Valor, CDatoFactura.ETipoIntroduccion.OCR)
                End If
            ElseIf dato.Dato.Tipo.Texto = "Fecha" Then
                If Not res2 OrElse IsNothing(dato.Dato.Valor) Then
                    dato.Dato.cambiarValor(CUserFact.Fecha, PriviTix.DLLCOM.CDatoFactura.ETipoIntroduccion.OCR)
                End If
            ElseIf dato.Dato.Tipo.Texto = "Total" Then
                ' The total is written without an introduction type, unlike number and date.
                dato.Dato.cambiarValor(CUserFact.Total)
            ElseIf dato.Dato.Tipo.TextoExtendido = "LineasDetalle" Then
                ' The detail-lines zone receives a fixed marker text; its control lines come from
                ' the form-recognition result only when one exists.
                dato.Dato.cambiarValor("Leídas", PriviTix.DLLCOM.CDatoFactura.ETipoIntroduccion.OCR)
                If Not CUserFact.ResultadoFormRecognition Is Nothing Then dato.Dato.CntrlDato.LineasDetalleCajaControles = CUserFact.ResultadoFormRecognition.Lines()
            End If

        Next

    End Sub

    Private Enum EAcepcionAutoProv As Integer
        Nombre
        Telefono
        Email
        CCC
        Web
        Frase
    End Enum

    ''' <summary>
    ''' Pairs a candidate NIF string with a repeat counter stored as UInt16, limited to 0–65535.
    ''' </summary>
    Private Structure SNifCandidato
        Public nif As String
        Public rep As UInt16
    End Structure

    Private Structure SIdentificadorAutoProv
        Public diccionario As EAcepcionAutoProv
        Public valor As String
    End Structure

    ''' <summary>
    ''' Shows a wait message, fetches documents with Date.MinValue as the argument, builds the image
    ''' arrays, loads them and returns the collection, which is also stored in CUserFact.m_Facturas.
    ''' </summary>
    Private Async Function ObtenerFacturasDocDigitizer() As Task(Of ColFacturas)

        Dim dr As FrmDocDigitizer = New FrmDocDigitizer
        Dim col As ColFacturas
        Dim primerPdf As Boolean = True
        ComenzarEsperaPlain("Obteniendo los documentos")
        col = Await dr.ObtenerDocumentosAsync(Date.MinValue)
        ComenzarEsperaPlain($"Encontrados {col.Count} documentos")
        ' The continuation runs on the UI thread, so this pause keeps the count message visible
        ' but also freezes the form for one second.
        Threading.Thread.Sleep(1000)
        Dim cont
        cont = 0
        Dim descarga As New CUserFact
        If col.Count > 0 Then
            ' Clearing both arrays makes the ReDim Preserve calls below rebuild them from index 0
            ' for this batch.
            Me.ImagenesTIFF = Nothing
            Me.CertificadoPDF = Nothing
            For Each f As CFactura In col.ArrayFacturas
                Dim ruta = f.RutaDocumento
                If ruta.EndsWith(".pdf") Then
                    If Not Me.TipoDoc Is Nothing Then
                        Select Case Me.TipoDoc
                            Case "Factura Certificada", "Nota de Gasto Certificada"
                                ' Certified types accept a PDF only if it carries metadata or a
                                ' secure token. A rejected file shows the accumulated error text,
                                ' clears it, and is skipped before cont advances, so it takes no
                                ' array slot.
                                If ControlArchivoOrigenPorTipoDocumento.DocumentoConMetadatos(ruta) OrElse ControlArchivoOrigenPorTipoDocumento.DocumentoConTokenSeguro(ruta) Then
                                    If Not ControlArchivoOrigenPorTipoDocumento.ExisteTIFFdelPDF(ruta) Then descarga.CrearTifDesdePdf(ruta, ControlArchivoOrigenPorTipoDocumento.GetRutaTIFdesdePDF(ruta), "")
                                    Dim nombre = Path.GetFileNameWithoutExtension(ruta)
                                    ' The text layer is read from only the first PDF whose name
                                    ' starts with FC_ or FSC_; primerPdf blocks later reads.
                                    If nombre.StartsWith("FC_", StringComparison.Ordinal) OrElse nombre.StartsWith("FSC_", StringComparison.Ordinal) Then
                                        If primerPdf = True Then
                                            Dim signpdf As New SignPdf
                                            Me.cntrlEdImg.TextoPDF = signpdf.getTextLayerFromPDF(ruta, "")
                                            primerPdf = False
                                        End If
                                    End If

                                Else
                                    MessageBox.Show(CUserFact.MensajesError & vbCr & "Este archivo no será procesado. Deberá eliminarlo de la carpeta " & Path.GetDirectoryName(ruta), "Archivo Incorrecto para " & Me.TipoDoc.Tipo, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    CUserFact.MensajesError = ""
                                    Continue For
                                End If
                            Case "Factura Electrónica"
                                ' For electronic invoices no TIFF is created; only the first PDF's
                                ' text layer is read.
                                If primerPdf = True Then
                                    Dim signpdf As New SignPdf
                                    Me.cntrlEdImg.TextoPDF = signpdf.getTextLayerFromPDF(ruta, "")
                                    primerPdf = False
                                End If
                            Case Else
                                ' For other document types the TIFF is generated from the PDF only
                                ' if it does not already exist.
                                If Not ControlArchivoOrigenPorTipoDocumento.ExisteTIFFdelPDF(ruta) Then descarga.CrearTifDesdePdf(ruta, ControlArchivoOrigenPorTipoDocumento.GetRutaTIFdesdePDF(ruta), "")
                        End Select
                    End If
                    ' A PDF adds one slot to both arrays, so CertificadoPDF(i) is the source of
                    ' ImagenesTIFF(i). After a TIF at 0 and a PDF at 1, CertificadoPDF(0) stays
                    ' Nothing. With no TipoDoc, the derived TIFF path is stored without creating
                    ' the file.
                    ReDim Preserve Me.ImagenesTIFF(CInt(cont))
                    ReDim Preserve Me.CertificadoPDF(CInt(cont))
                    Me.CertificadoPDF(cont) = ruta
                    Me.ImagenesTIFF(cont) = ControlArchivoOrigenPorTipoDocumento.GetRutaTIFdesdePDF(ruta)
                    cont = cont + 1
                End If
                ' TIF files are matched case-insensitively and fill only ImagenesTIFF, which is
                ' why CertificadoPDF can be shorter or hold Nothing entries.
                If ruta.ToLower.EndsWith(".tif") Then
                    ReDim Preserve Me.ImagenesTIFF(CInt(cont))
                    Me.ImagenesTIFF(cont) = ruta
                    cont = cont + 1
                End If
                If File.Exists(Path.ChangeExtension(ruta, "xml")) Then
                    f = New CFactura(Path.ChangeExtension(ruta, "xml"))
                End If
            Next
        End If
        ' Documents are loaded only when something was fetched; fields are filled only if loading
        ' left a current invoice in Factura.
        If col.Count > 0 Then
            cargarDocumentos(True)
            If Not IsNothing(Factura) Then Me.RellenarCamposDesdeDocDigitizer()
        End If

        ' Stored even when the collection is empty; the wait message then closes.
        CUserFact.m_Facturas = col
        terminarEsperaPlain()
        Return col

    End Function

End Class
