' Toolbar handlers for the image-editing control, each driving the hosted EditImageWpf viewer
' through its CurrentImagenPath, CurrentBitmap, page and zone members. Most handlers first check
' that CurrentImagenPath is not empty, then act and send exceptions to Log rather than letting
' them reach the form. Several handlers raise events such as EliminadoDocumento,
' EliminadasZonasOCR and AbiertoConWord so the host can react. Printing is split between
' tsbtnImprimir_Click, which loads the file and starts the job, and the PrintPage handler, which
' draws one TIFF frame per call using the shared m_Image, m_PageCount and m_CurrentPage fields.
' The constructor sets the shared state and wires the viewer's events.
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.IO
Imports Microsoft.Office.Interop


Imports PriviTix.DLLCOM

Imports garlaVik


Partial Friend Class CntrlEditImaging
    Inherits System.Windows.Forms.UserControl

    Private Sub tsbtnCrearZonaOCR_Click(sender As System.Object, e As System.EventArgs) Handles tsbtnCrearZonaOCR.Click
        Try
            ' An empty path means no image is loaded, so there is nothing to draw an OCR zone on.
            If EditImageWpf.CurrentImagenPath = "" Then
                MsgBox("No hay cargada ninguna imagen sobre la que crear Zona OCR", MsgBoxStyle.Information, "Lorvivex.-Crear Zona OCR")
                Exit Sub
            End If
            ' Only switches the viewer's cursor mode; the zone itself is created later, when the
            ' user draws it in the viewer.
            Me.EditImageWpf.SelectModeCursorAction(EnumControlEditImage.selectOCR)
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    Public Sub HabilitarOCR()
        Try
            ' Runs the same path as clicking the OCR-zone button, including the empty-path check
            ' and its message box.
            tsbtnCrearZonaOCR_Click(Me, New EventArgs)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    Private Sub tsbtnEliUltimaZona_Click(sender As System.Object, e As System.EventArgs) Handles tsbtnEliUltimaZona.Click
        Try
            'Buscamos la última marca de OCR
            nAnotacionesOCR = UltimaMarcaOCR()

            ' The handler only records the result of UltimaMarcaOCR in nAnotacionesOCR and raises
            ' the event; the host is left to act on it.
            RaiseEvent EliminadaUltimaZona()

        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub tsbtnEliTodasZonas_Click(sender As System.Object, e As System.EventArgs) Handles tsbtnEliTodasZonas.Click
        Try

            ' The "nothing to delete" message is shown only when there are neither OCR marks nor
            ' viewer zones; if either exists the user is asked to confirm.
            If Not ContieneMarcasOCR() Then
                If EditImageWpf.NumeroZonas = 0 Then
                    MessageBox.Show("En la página actual no hay zonas que eliminar.", _
                                    "DigiFactIn. Eliminar todas las zonas de la página", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            End If
            If MessageBox.Show("Esto eliminará todas las zonas OCR de la página activa" & vbCrLf & vbCrLf & _
                           "¿Está seguro que las desea eliminar? " & vbCrLf & "Recuerde esta acción es irreversible        ", _
                   "DigiFactIn Advertencias", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Exceptions from either deletion path are swallowed here, so EliminadasZonasOCR
                ' is raised whenever the user answered Yes.
                Try
                    If Not ContieneMarcasOCR() Then
                        'No hay marca OCR
                        Me.EditImageWpf.BorrarTodasZonas()
                    Else
                        'Tiene marca ocr
                        EliminarMarcasOCR()
                    End If
                Catch
                End Try
                RaiseEvent EliminadasZonasOCR()
            End If

        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub tsbtnVerOcultarZonas_Click(sender As System.Object, e As System.EventArgs) Handles tsbtnVerOcultarZonas.Click
        Try

            ' bZonasVisibles mirrors what the viewer shows and starts True in the constructor, so
            ' the first click hides the zones and the next click shows them all.
            If bZonasVisibles Then
                Me.EditImageWpf.ZonasVisibilidad = EnumZonasVisibilidad.Ocultas
            Else
                Me.EditImageWpf.ZonasVisibilidad = EnumZonasVisibilidad.MostrarTodas
            End If
            bZonasVisibles = Not bZonasVisibles
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub tsbtnSeleccionarTodasZonas_Click(sender As System.Object, e As System.EventArgs) Handles tsbtnSeleccionarTodasZonas.Click
        Try
            Me.EditImageWpf.SeleccionarTodasZonas()
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub tsbtnPunteroSeleccionar_Click(sender As System.Object, e As System.EventArgs) Handles tsbtnPunteroSeleccionar.Click
        Try
            Me.EditImageWpf.SelectModeCursorAction(EnumControlEditImage.selectionMode)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub tsbtnCopiarPortaPapeles_Click(sender As System.Object, e As System.EventArgs) Handles tsbtnCopiarPortaPapeles.Click
        Try
            ' Replaces the clipboard contents with the bitmap currently shown.
            Clipboard.SetImage(Me.EditImageWpf.CurrentBitmap)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub tsbtnCopiarComoTexto_Click(sender As System.Object, e As System.EventArgs) Handles tsbtnCopiarComoTexto.Click
        Try
            ' Puts the viewer in TextPaint mode; any text capture happens in the viewer when the
            ' user draws a region.
            Me.EditImageWpf.SelectModeCursorAction(EnumControlEditImage.TextPaint)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub tsbtnEliminar_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tsbtnEliminar.Click
        Try
            If Me.EditImageWpf.CurrentImagenPath = "" Then
                MsgBox("No hay cargada ninguna imagen sobre la que hacer recorte", MsgBoxStyle.Information, "Lorvivex.-Recortar Imágen")
                Exit Sub
            End If

            ' Choosing No, or closing the dialog, leaves the file untouched.
            If MsgBox("¿Está seguro de eliminar el archivo " & strDirArchiSeleccionado, MsgBoxStyle.DefaultButton2 _
             + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "CONFIRME ELIMINACIÓN ARCHIVO") = MsgBoxResult.No Then Exit Sub

            Dim nombreArchivo As String = Me.EditImageWpf.CurrentImagenPath
            ' The viewer's path is cleared before the delete and stays cleared even if File.Delete
            ' fails, so after this point the control shows no document.
            Me.EditImageWpf.CurrentImagenPath = ""
            Try
                File.Delete(nombreArchivo)
                RaiseEvent EliminadoDocumento()
            Catch ex As Exception
                MessageBox.Show("No se ha podido eliminar la imagen " & vbCrLf & vbCrLf & ex.Message, "No se puede eliminar el archivo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Log(ex)
            End Try

        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub tsbtnGuardarCambios_Click(sender As System.Object, e As System.EventArgs) Handles tsbtnGuardarCambios.Click
        Try
            If Me.EditImageWpf.CurrentImagenPath = "" Then
                MsgBox("No hay cargada ninguna imagen donde guardar los cambios", MsgBoxStyle.Information, "Lorvivex.-Guardar Cambios")
                Exit Sub
            End If

            ' Writes over the loaded file in place; with no format argument, the bitmap's own
            ' format is used rather than one picked from the extension.
            Me.EditImageWpf.CurrentBitmap.Save(Me.EditImageWpf.CurrentImagenPath)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub tsbtnGuardarComo_Click(sender As System.Object, e As System.EventArgs) Handles tsbtnGuardarComo.Click
        Try

            If Me.EditImageWpf.CurrentImagenPath = "" Then
                MsgBox("No hay cargada ninguna imagen para guardar", MsgBoxStyle.Information, "Lorvivex.-Guardar como... ")
                Exit Sub
            End If

            Dim SaveFileDialog1 As New SaveFileDialog
            SaveFileDialog1.Title = "Indique directorio y nombre de archivo"
            SaveFileDialog1.Filter = "Imagen TIFF (*.tif)|*.tif|Imagen JPEG (*.jpg)|*.jpg|Imagen BMP (*.bmp)|*.bmp"
            If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The file is written in the format of the filter picked (1-based), not the image's own.
                Me.EditImageWpf.CurrentBitmap.Save(SaveFileDialog1.FileName, New ImageFormat() {ImageFormat.Tiff, ImageFormat.Jpeg, ImageFormat.Bmp}(SaveFileDialog1.FilterIndex - 1))
            End If


        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub tsbtnInsertarEnWord_Click(sender As System.Object, e As System.EventArgs) Handles tsbtnInsertarEnWord.Click
        Try
            Dim wordApp As Object
            Dim paginaUsuario As Int32
            Try
                ' GetObject with an empty path attaches to a Word instance that is already running
                ' and throws if there is none, which leads to CreateObject starting a new one.
                wordApp = GetObject(, "Word.Application")
            Catch
                Try
                    wordApp = CreateObject("Word.Application")
                Catch ex As Exception

                    Log(ex)
                    MessageBox.Show("No tienes instalado Office" & vbCrLf & vbCrLf & "Para utilizar esta característica es necesario tener Microsoft Office en su equipo", _
                                   "Lorvivex.-Insertar en Word", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End Try

            End Try

            ' Late binding through Object: every wordApp call below is resolved at run time, and
            ' the Word enum values are used only as numbers.
            If wordApp Is Nothing Then
                Log("FrmVisorFacturas. Línea 373: Posiblemente no tiene instalado Word")
                MessageBox.Show("No tienes instalado Office" & vbCrLf & vbCrLf & "Para utilizar esta característica es necesario tener Microsoft Office en su equipo", _
                            "Lorvivex informa", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' A running Word with no open document has no Selection to paste into, so a blank
            ' document is added first.
            If wordApp.documents.Count = 0 Then wordApp.documents.Add()
            ' The user's page is saved so the viewer can be put back on it after the loop moves
            ' through every page.
            paginaUsuario = Me.EditImageWpf.PaginaActual

            ' Pages are 1-based here; each pass switches the viewer to page x, copies that page's
            ' bitmap to the clipboard and pastes it as a new centred paragraph.
            For x As Int32 = 1 To Me.EditImageWpf.TotalPaginas
                EditImageWpf.PaginaActual = x
                Clipboard.SetImage(Me.EditImageWpf.CurrentBitmap)
                wordApp.Selection.TypeParagraph()
                ' An exactly-spaced paragraph would clip the pasted picture to the line height, so
                ' that rule is changed to single spacing.
                If wordApp.Selection.ParagraphFormat.LineSpacingRule = Word.WdLineSpacing.wdLineSpaceExactly Then
                    wordApp.Selection.ParagraphFormat.LineSpacingRule = Word.WdLineSpacing.wdLineSpaceSingle
                End If
                wordApp.Selection.ParagraphFormat.Alignment = Word.WdParagraphAlignment.wdAlignParagraphCenter
                wordApp.Selection.Paste()
                ' The label and navigation buttons follow the page being exported, e.g. on page 2
                ' of 3 the label reads "2/3" and both buttons are enabled.
                Me.tslbNumeropagina.Text = EditImageWpf.PaginaActual & "/" & EditImageWpf.TotalPaginas
                CmdPagAnterior.Enabled = EditImageWpf.PaginaActual > 1
                CmdPagSiguiente.Enabled = EditImageWpf.PaginaActual < EditImageWpf.TotalPaginas
            Next
            EditImageWpf.PaginaActual = paginaUsuario

            ' Word is shown only after all pages are pasted, so the user does not see it while the
            ' document is being filled.
            wordApp.Visible = True
            RaiseEvent AbiertoConWord()
        Catch ex As Exception

            Log(ex)
            MessageBox.Show("Error" & ex.Message, "Lorvivex DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' Runs whether the export succeeded, failed or exited early from inside the Try.
            GC.Collect()

        End Try

    End Sub

    Private Sub tsbtnEditarImagen_Click(sender As System.Object, e As System.EventArgs) Handles tsbtnEditarImagen.Click
        Try

            If Me.EditImageWpf.CurrentImagenPath = "" Then
                MsgBox("No hay cargada ninguna imagen para abrir", MsgBoxStyle.Information, "Lorvivex.-Abrir Imagen")
                Exit Sub
            End If
            Dim proceso As New System.Diagnostics.Process
            ' With a document path as FileName, the shell opens it in the program registered for
            ' its extension.
            proceso.StartInfo.FileName = Me.EditImageWpf.CurrentImagenPath
            proceso.Start()
        Catch ex As Exception

            MessageBox.Show("Error" & ex.Message, "Lorvivex DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub tsbtnReescanear_Click(sender As System.Object, e As System.EventArgs) Handles tsbtnReescanear.Click
        Try

            ' The licence checks run in order, and the first one that blocks shows its message and
            ' ends the handler before any scanner is created.
            If EstadoLicencia.DeboBloquearDigitalizacionNoCertificada = True Then
                MsgBox("Su licencia solo le permite digitalizar documentos certificados." & vbCrLf & "No puede volver a digitalizar este documento.", MsgBoxStyle.Critical, "Control de Licencia")
                Exit Sub
            End If

            ' LiteBloqueada is consulted only when MaxDocumentos is positive; zero or a negative
            ' value skips this check.
            If Not EstadoLicencia.MaxDocumentos <= 0 Then
                If LiteBloqueada Then
                    MsgBox("No se ha podido digitalizar la imagen", MsgBoxStyle.Critical, "DigiFactIn está bloqueado")
                    Exit Sub
                End If
            End If

            If EstadoLicencia.DeboInformarEstadoPrograma = True Then
                If ControlPorPuestoBloqueado = True Then
                    MsgBox("No se ha podido digitalizar la imagen", MsgBoxStyle.Critical, "DigiFactIn está bloqueado")
                    Exit Sub
                End If
            End If

            'Adquirimos una imagen y la pasamos al visor
            If Me.EditImageWpf.CurrentImagenPath = "" Then
                MsgBox("No hay cargada ninguna imagen que volver a escanear", MsgBoxStyle.Information, "Lorvivex.-ReEscanear imagen")
                Exit Sub
            End If

            Dim nombreArchivo As String = Me.EditImageWpf.CurrentImagenPath
            ' The path is cleared while the scanner writes to the same file and set back
            ' afterwards, so the viewer points at the rescanned image.
            Me.EditImageWpf.CurrentImagenPath = ""


            Dim CntrlScan As Quabetra.ScanDoc


            ' With no scanner configured, ScanDoc is built with True; otherwise it is built with
            ' the configured scanner name.
            If String.IsNullOrEmpty(DLLCOM.CUserFact.m_Configuracion.EscanerAsociado) Then
                CntrlScan = New Quabetra.ScanDoc(True)
            Else
                CntrlScan = New Quabetra.ScanDoc(DLLCOM.CUserFact.m_Configuracion.EscanerAsociado)
            End If

            Call CntrlScan.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)

            EstablecerConfiguracionFirmaVisible.Establecer(CntrlScan)
            CntrlScan.OmitirTiff = CUserFact.m_Configuracion.OmitirTIFF

            ' The stored settings are numbers: USarTwain32 counts as on for any nonzero value,
            ' while MostrarDriverTwain and Duplex must be exactly 1.
            CntrlScan.UsarTwain32 = (CUserFact.m_Configuracion.USarTwain32 <> 0)
            CntrlScan.MostrarUI = (CUserFact.m_Configuracion.MostrarDriverTwain = 1)
            ' Duplex is set only when the device reports support for it; otherwise ActivarDuplex
            ' keeps its default.
            If CntrlScan.SoportaDuplex Then
                CntrlScan.ActivarDuplex = (CUserFact.m_Configuracion.Duplex = 1)
            End If


            ' A positive return from Adquirir is treated as failure; the error is logged and
            ' shown, but the old path is still restored below.
            If (CntrlScan.Adquirir(nombreArchivo) > 0) Then
                'Limitaciones: es la versión básica o no disponemos de escáner
                Log(CntrlScan.UltimoError)
                MessageBox.Show(CntrlScan.UltimoError(), "Lorvivex.- Reescanear la imagen")
            End If

            Me.EditImageWpf.CurrentImagenPath = nombreArchivo
            Me.EditImageWpf.PaginaActual = 1
            ' The viewer is put back on page 1, so the "previous" button's state is not changed
            ' here, and "next" is enabled only when there is more than one page.
            tslbNumeropagina.Text = "1" & "/" & Me.EditImageWpf.TotalPaginas
            If Me.EditImageWpf.TotalPaginas = 1 Then
                CmdPagSiguiente.Enabled = False
            Else
                CmdPagSiguiente.Enabled = True
            End If


            ' The same positive-MaxDocumentos condition as the earlier check decides whether this
            ' scan is counted in the local control XML.
            If Not EstadoLicencia.MaxDocumentos <= 0 Then
                incrementarDigitalizacionesLite(1, xmlFicControlLiteLocal, xmlFicControlLiteBD, pathFicheroControlLiteLocal(), pathFicheroControlLiteBD())
                ' Starting at index 3 of the second top-level node, each child's num,
                ' docdigitalizados and docregistrados attributes are written to the log.
                For i As Integer = 3 To xmlFicControlLiteLocal.ChildNodes(1).ChildNodes.Count - 1
                    Log("Áño: " & xmlFicControlLiteLocal.ChildNodes(1).ChildNodes(i).Attributes("num").Value & _
                        " Numero de digitalizaciones: " & xmlFicControlLiteLocal.ChildNodes(1).ChildNodes(i).Attributes("docdigitalizados").Value & _
                        " - Numero de registros: " & xmlFicControlLiteLocal.ChildNodes(1).ChildNodes(i).Attributes("docregistrados").Value)
                Next
            End If

            If EstadoLicencia.DeboInformarEstadoPrograma = True Then
                IncrementarDigitalizacionesPorPuesto(1, xmlFicControlPorPuesto, pathFicheroControlPorPuesto())
            End If


        Catch ex As Exception
            Log(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Declared WithEvents so that each new PrintDocument assigned in tsbtnImprimir_Click is wired
    ''' to printDocument_PrintPage through its Handles clause.
    ''' </summary>
    Dim WithEvents imprimirDoc As PrintDocument


    Private Sub tsbtnImprimir_Click(sender As System.Object, e As System.EventArgs) Handles tsbtnImprimir.Click
        Try
            If String.IsNullOrEmpty(strDirArchiSeleccionado) Then
                MsgBox("No hay cargado ningún documento que se pueda imprimir", MsgBoxStyle.Information, "Lorvivex.-Imprimir documento")
                Exit Sub
            End If
            ' The image is read from strDirArchiSeleccionado, not from the viewer's bitmap, and
            ' stays open until it is disposed after printing.
            m_Image = Image.FromFile(strDirArchiSeleccionado)
            ' Counting frames along the Page dimension gives the number of pages in a multi-page
            ' TIFF; PrintPage uses it to decide when to stop.
            m_PageCount = m_Image.GetFrameCount(FrameDimension.Page)
            imprimirDoc = New PrintDocument()
            Dim filePrintDialog As New PrintDialog
            filePrintDialog.Document = imprimirDoc

            ' Controls.Owner is the parent control itself, so this compares the names of the
            ' parent and its own parent.
            If Me.Parent.Controls.Owner.Name <> "FrmVisorFacturas" AndAlso Me.Parent.Controls.Owner.Parent.Name <> "pnDisplay" Then
                ' Looks up btnRegistrar inside pnDerecha on the grandparent; if that button is
                ' missing or is not a Button, BtnRegistrar is Nothing and the enable/disable steps
                ' are skipped.
                Dim BtnRegistrar = TryCast(Me.Parent.Controls.Owner.Parent.Controls("pnDerecha").Controls("btnRegistrar"), Windows.Forms.Button)
                If filePrintDialog.ShowDialog = DialogResult.OK Then
                    If BtnRegistrar IsNot Nothing Then BtnRegistrar.Enabled = False

                    ' Print runs the PrintPage handler once per page before returning, so
                    ' btnRegistrar stays disabled for the whole job.
                    imprimirDoc.Print()
                    If BtnRegistrar IsNot Nothing Then BtnRegistrar.Enabled = True
                End If

            Else
                If filePrintDialog.ShowDialog = DialogResult.OK Then
                    imprimirDoc.Print()
                End If
            End If
            ' m_CurrentPage is set back to 0 so the next print job starts from the first frame.
            m_CurrentPage = 0
            imprimirDoc.Dispose()
            m_Image.Dispose()
        Catch ex As Exception
            MessageBox.Show("Error" & ex.Message, "Lorvivex DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Log(ex)
        End Try
    End Sub

    Public Sub seleccionarImagen(ByVal pagina As Integer)
        Try
            ' pagina is 1-based while frame indexes are 0-based, so page 1 selects frame 0.
            EditImageWpf.CurrentBitmap.SelectActiveFrame(FrameDimension.Page, pagina - 1)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub printDocument_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles imprimirDoc.PrintPage

        Try
            ' The frame shown depends on m_CurrentPage, which advances by one with each call of
            ' this handler.
            m_Image.SelectActiveFrame(FrameDimension.Page, m_CurrentPage)

            Using stream = New MemoryStream()
                ' The active frame is re-encoded to a stream and loaded again, so bmp holds only
                ' that page and can be drawn and disposed on its own.
                m_Image.Save(stream, ImageFormat.Tiff)
                Dim bmp As Bitmap = CType(Image.FromStream(stream), Bitmap)
                ' Drawn at its own size from the top-left corner of the page, with no scaling to
                ' the margins.
                e.Graphics.DrawImage(bmp, 0, 0)
                bmp.Dispose()
            End Using

            m_CurrentPage += 1

            ' Example: a 3-page TIFF gives m_PageCount 3; after the third page m_CurrentPage is 3,
            ' HasMorePages becomes False and the job ends.
            e.HasMorePages = m_CurrentPage < m_PageCount
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Public Sub New()
        ' These fields are set before InitializeComponent, so they already hold their starting
        ' values when the designer code runs.
        bZonasVisibles = True
        bOCRRealizadoTodasPaginas = False
        YaseHechoOCRCognitivoPorZonas = 0
        nMarcaCercada = -1
        UltimoZoomSeleccionado = EnumAjusteImagen.AjustarPagina
        pUnirConceptos = String.Empty
        pResultadoOCRConceptos = New TorneTra.ResultadoOcr()
        _ResultJsonOCRCompleto = New List(Of ResultJsonPagOcrCognitivo.ResultJsonPageOCR)
        _CurrentResultQueryJsonOcrCompleto = New usemelleTia()
        Try
            InitializeComponent()
            ' Licence levels 0 to 8 disable the rescan button from the start.
            If NivelLicencia >= 0 AndAlso NivelLicencia <= 8 Then tsbtnReescanear.Enabled = False
            ' The viewer's events are wired by AddHandler after InitializeComponent, because
            ' EditImageWpf exists only once the designer code has run.
            AddHandler EditImageWpf.HeCreadoZona, AddressOf EditImageWpf_HeCreadoZona
            AddHandler EditImageWpf.HePulsadoTecla, AddressOf EditImageWpf_PulsadaKey
            AddHandler EditImageWpf.BitmapRecSeleccionado, AddressOf EditImageWpf_BitmapRecSeleccionado
            AddHandler EditImageWpf.ZonaRecSeleccionado, AddressOf EditImageWpf_LeerZonaRecSeleccionado
            AddHandler EditImageWpf.ZonasMovidas, AddressOf EditImageWpf_ZonasMovidas
            AddHandler EditImageWpf.ZonasCambiadastamanno, AddressOf EditImageWpf_ZonasCambiadastamanno
        Catch ex As Exception
        End Try
    End Sub

    Public Sub LiberarCursor()
        Try
            ' Runs the same handler as the scroll-pointer toolbar button.
            tsbtnPunteroScroll_Click(Me, New EventArgs)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Public Sub CursortoSeleccion()
        Try
            ' Runs the same handler as the selection-pointer toolbar button, putting the viewer in
            ' selectionMode.
            tsbtnPunteroSeleccionar_Click(Me, New EventArgs)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Public Function asignarArchivo(ByVal strDirArchivo As String) As Boolean
        ' Short form that calls the full overload with False and Nothing for its other two
        ' arguments.
        Return asignarArchivo(strDirArchivo, False, Nothing)
    End Function

#Region "Zonas de recorte"

#End Region


End Class
