' A Windows Forms user control that wraps an image editor held in EditImageWpf and exposes its
' image path, page count and current page as properties, returning neutral values ("" or 0) while
' no editor exists. The Tipo setter adapts the toolbar to one of three modes by hiding or showing
' buttons. The toolbar handlers turn pages through IrA, rotate and zoom through the editor, and
' keep shared fields such as nMarcaCercada, UltimoZoomSeleccionado and ZonasOcrRecalculadas in
' step with the view. OCR results are kept per page and looked up by the current page.
Imports System.Drawing
Imports ObmezaFrormRecognitionNETF
Imports RalraNix.PDFNetSDK
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System
Imports System.Drawing.Imaging
Imports System.Web
Imports System.Text.Json
Imports TorneTra
Imports TorneTra.respuesta_OCR
Imports TorneTra.objToSend
Imports MeltaVel
Imports garlaVik.ControlEditImageWindows
Imports System.Collections.Generic
Imports BelraFen
Partial Friend Class CntrlEditImaging
    Inherits System.Windows.Forms.UserControl

#Region "Objetos y eventos"
    Public Event MarcadaZona As MarcadaZonaEventHandler
    Public Event ClickAyuda As ClickAyudaEventHandler
    Public Event EliminadaUltimaZona As EliminadaUltimaZonaEventHandler
    Public Event EliminadasZonasOCR As EliminadasZonasOCREventHandler
    Public Event ProgresoOCR As ProgresoOCREventHandler
    Public Event OCRCompleto As OCRCompletoEventHandler
    Public Event AbiertoConWord As AbiertoConWordEventHandler
    Public Event EliminadoDocumento As EliminadoDocumentoEventHandler
    ''' <summary>
    ''' Se ha movido la zona
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ZonaMovida As ZonaMovidaEventHandler
    ''' <summary>
    ''' Se hay modificado el filtro en la zona
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ZonaFiltroModificado As ZonaFiltroModificadoEventHandler
    ''' <summary>
    ''' Cuando se ha hecho click sobre el detectado ocr
    ''' </summary>
    ''' <remarks></remarks>
    Public Event OCrRectangulo As OCrRectanguloEventHandler
    Public Event CreadaZona As CreadaZonaEventHandler
    Public Event GuardarPlantillaCambioPagina As GuardarPlantillaCambioPaginaEventHandler
    ''' <summary>
    ''' Las anotaciones que se han introducido manualmente
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Anotaciones() As ColAnotaciones
        Get
            ' Hands out the stored m_Anotaciones object itself, so callers work on the collection
            ' this control holds rather than on a snapshot.
            Anotaciones = m_Anotaciones
        End Get
    End Property

    Public Property AutomaticoCopiaTexto() As Boolean
        Get
            AutomaticoCopiaTexto = m_AutomaticoCopiaTexto
        End Get
        Set(ByVal value As Boolean)
            m_AutomaticoCopiaTexto = value
        End Set
    End Property

    ''' <summary>
    ''' Gives an empty string, not Nothing, while no editor exists, so callers can compare with ""
    ''' without a null check.
    ''' </summary>
    Public ReadOnly Property Imagen() As String
        Get
            If EditImageWpf Is Nothing Then
                Return ""
            Else
                Return EditImageWpf.CurrentImagenPath
            End If

        End Get
    End Property


    Public ReadOnly Property TotalPaginas() As Integer
        Get
            If EditImageWpf Is Nothing Then
                Return 0
            Else
                ' Reading this property has a side effect: ZonasOcrRecalculadas is resized so its
                ' upper bound equals the page count, keeping existing entries. For example, 5
                ' pages gives indices 0 to 5, so a page number up to 5 fits. If the page count
                ' drops, entries above the new bound are lost.
                ReDim Preserve ZonasOcrRecalculadas(EditImageWpf.TotalPaginas)
                Return EditImageWpf.TotalPaginas
            End If
        End Get
    End Property
    Public ReadOnly Property PaginaActual() As Integer
        Get
            If EditImageWpf Is Nothing Then
                Return 0
            Else
                Return EditImageWpf.PaginaActual
            End If

        End Get
    End Property

    ''' <summary>
    ''' Write-only and additive: each mode sets only the buttons listed in its case, so any button a
    ''' case does not mention keeps the visibility it already had from earlier settings.
    ''' </summary>
    <Category("Apariencia"), DefaultValue(TipoEntrada.ZonasOCR)>
    Public WriteOnly Property Tipo() As TipoEntrada
        Set(ByVal Value As TipoEntrada)
            Select Case Value
                Case Is = TipoEntrada.ZonasOCR
                    tsbtnGuardarCambios.Visible = False
                    tsbtnGuardarComo.Visible = False
                    tssepguardar.Visible = False
                    tsbtnReescanear.Visible = False
                    tsbtnVerTexto.Visible = False
                    tssepReescaneo.Visible = False
                    tsbtnInsertarNota.Visible = False
                    tsbtnInsertarSello.Visible = False
                    tssepnotastif.Visible = False
                    tsbtnEliminar.Visible = False
                    tssepcortarEliminar.Visible = False
                    tsbtnCortar.Visible = False
                    tsbtnAyuda.Visible = False
                    tssepCopiar.Visible = True
                    tsbtnCopiarPortaPapeles.Visible = True
                    tsbtnVerTexto.Visible = True
                    ' With the AS400 Access integration configured, the zone creation and deletion
                    ' buttons are hidden too, which leaves the ZonasOCR mode without zone editing.
                    If DLLCOM.CUserFact.m_Configuracion.IntegracionSap = DLLCOM.CConfiguracion.BbddActiva.AccessAS400 Then
                        tsbtnCrearZonaOCR.Visible = False
                        tsbtnEliUltimaZona.Visible = False
                        tsbtnEliTodasZonas.Visible = False
                        tsbtnVerOcultarZonas.Visible = False
                        tssepZonaOCR.Visible = False
                    End If
                    ' Tuning Toolbar to make it nice without texts
                    tsBarControles.Dock = DockStyle.Bottom
                    bordeCntrlEdit.Top = 1
                    EditImageWpfHost.Top = 0
                ' Viewer mode removes zone editing, selection, cutting, notes and saving, but
                ' copying to the clipboard stays available.
                Case Is = TipoEntrada.Visor
                    tsbtnCrearZonaOCR.Visible = False
                    tsbtnEliUltimaZona.Visible = False
                    tsbtnEliTodasZonas.Visible = False
                    tsbtnVerOcultarZonas.Visible = False
                    tsbtnSeleccionarTodasZonas.Visible = False
                    tssepZonaOCR.Visible = False
                    tsbtnPunteroSeleccionar.Visible = False
                    tsbtnCortar.Visible = False
                    tssepCopiar.Visible = True
                    tsbtnCopiarPortaPapeles.Visible = True
                    tsbtnVerTexto.Visible = False
                    tsbtnInsertarNota.Visible = False
                    tsbtnInsertarSello.Visible = False
                    tssepnotastif.Visible = False
                    tsbtnGuardarCambios.Visible = False
                ' File-selection mode hides more than viewer mode, including Save As and its
                ' separator; it leaves the copy button and its separator visible.
                Case Is = TipoEntrada.SelecArchivo
                    tsbtnCrearZonaOCR.Visible = False
                    tsbtnEliUltimaZona.Visible = False
                    tsbtnEliTodasZonas.Visible = False
                    tsbtnVerOcultarZonas.Visible = False
                    tsbtnSeleccionarTodasZonas.Visible = False
                    tssepZonaOCR.Visible = False
                    tsbtnGuardarCambios.Visible = False
                    tsbtnGuardarComo.Visible = False
                    tssepguardar.Visible = False
                    tsbtnVerTexto.Visible = False
                    tsbtnPunteroSeleccionar.Visible = False
                    tsbtnCortar.Visible = False
                    tssepCopiar.Visible = True
                    tsbtnCopiarPortaPapeles.Visible = True
                    tsbtnVerTexto.Visible = False
                    tsbtnInsertarNota.Visible = False
                    tsbtnInsertarSello.Visible = False
                    tssepnotastif.Visible = False
            End Select
        End Set
    End Property
    Public Property LZonasPlaV4Pagina() As List(Of PlantillaXmlV4)
    Public Property RutaPlantillaActual As String
    Public Property ResultadoOCRCompleto As String
    Public Property ResultJsonOCRCompleto As List(Of ResultJsonPagOcrCognitivo.ResultJsonPageOCR)
    Public Property CurrentResultQueryJsonOcrCompleto() As usemelleTia
        Get
            ' The backing field is cleared and recomputed on every read, so a value given through
            ' the setter is replaced the next time the property is read. _ResultJsonOCRCompleto
            ' must not be Nothing here, or the loop throws. For example, with results for pages 1,
            ' 2 and 3 and PaginaActual = 2, the entry for page 2 is returned. With no match, the
            ' result is Nothing.
            _CurrentResultQueryJsonOcrCompleto = Nothing
            For Each resultPage As ResultJsonPagOcrCognitivo.ResultJsonPageOCR In Me._ResultJsonOCRCompleto
                If resultPage.pagina = PaginaActual Then
                    _CurrentResultQueryJsonOcrCompleto = resultPage.ResultJsonOCR
                    Exit For
                End If
            Next

            Return _CurrentResultQueryJsonOcrCompleto
        End Get
        Set(ByVal value As usemelleTia)
            _CurrentResultQueryJsonOcrCompleto = value
        End Set
    End Property
    Public Property EsPlantillaMinima() As Boolean
    ''' <summary>
    ''' Shared, so this text is a single copy for every instance of this control; two viewers open
    ''' at once read and overwrite the same value. It starts as an empty string, while the instance
    ''' string fields start as Nothing.
    ''' </summary>
    Public Shared Property TextoPDF As String = ""

    Public Property PDFLeido As Boolean
#End Region

#Region "eventos de la barra de herramientas"

    Private Sub CmdPagAnterior_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdPagAnterior.Click
        ' No bounds check happens here: on the first page this passes PaginaActual - 1, and the
        ' range is left to IrA.
        IrA(PaginaActual - 1, True)
    End Sub
    Private Sub CmdPagSiguiente_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdPagSiguiente.Click
        IrA(PaginaActual + 1, True)
    End Sub
    Private Sub tsbtnGirarIzq_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles tsbtnGirarIzq.Click
        Try
            ' If EditImageWpf is Nothing, this access throws and the outer Catch logs it. Only the
            ' left-rotation handler also disables the whole toolbar when no image is loaded.
            If EditImageWpf.CurrentImagenPath = "" Then
                MsgBox("No hay cargada ninguna imagen que rotar", MsgBoxStyle.Information, "Lorvivex.-Rotar Izquierda")
                Me.tsBarControles.Enabled = False
            Else
                Try
                    ' OCR marks are removed before rotating, and annotations for the current page
                    ' are reloaded afterwards. Errors from either step are ignored so that the
                    ' rotation itself still happens.
                    EliminarMarcasOCR()
                Catch ex As Exception

                End Try

                ' Rotate270FlipNone rotates 270 degrees clockwise, which is a quarter turn to the
                ' left.
                EditImageWpf.Rotar(RotateFlipType.Rotate270FlipNone)
                Try
                    CargarAnotaciones(EditImageWpf.PaginaActual)
                Catch ex As Exception

                End Try

            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    Private Sub tsbtnGirarDer_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles tsbtnGirarDer.Click
        Try
            If EditImageWpf.CurrentImagenPath = "" Then
                MsgBox("No hay cargada ninguna imagen que rotar", MsgBoxStyle.Information, "Lorvivex.-Rotar Derecha")
            Else
                Try
                    EliminarMarcasOCR()
                Catch ex As Exception

                End Try

                ' Rotate90FlipNone rotates a quarter turn clockwise. The order of steps matches
                ' the left-rotation handler: clear marks, rotate, reload annotations.
                EditImageWpf.Rotar(RotateFlipType.Rotate90FlipNone)
                Try
                    CargarAnotaciones(EditImageWpf.PaginaActual)
                Catch ex As Exception

                End Try

            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub tsbtnAumentarZoom_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbtnAumentarZoom.Click
        Try
            ' Zooms in by one step. Every zoom change in these handlers then resets nMarcaCercada
            ' to -1, so a mark index recorded at the old scale is not reused.
            EditImageWpf.MasMenosZoom(1)
            nMarcaCercada = -1
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    Private Sub tsbtnDisminuirZoom_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbtnDisminuirZoom.Click
        Try
            ' Zooms out by one step, the mirror of the zoom-in handler.
            EditImageWpf.MasMenosZoom(-1)
            nMarcaCercada = -1
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Despite its name, this handler is wired to tsbtnCancelarZoom. It fits the whole image to the
    ''' view and records that choice in UltimoZoomSeleccionado.
    ''' </summary>
    Private Sub tsbtnAjustarZoom_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbtnCancelarZoom.Click
        Try

            EditImageWpf.AjusteImagenZoom = garlaVik.EnumAjusteImagen.AjustarImagen
            UltimoZoomSeleccionado = garlaVik.EnumAjusteImagen.AjustarImagen
            nMarcaCercada = -1
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub
    Private Sub tsbtnZoomSeleccion_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbtnZoomToSelection.Click
        Try
            ' This only switches the cursor into zoom-to-selection mode. The zoom itself happens
            ' later, when the user marks an area in the editor.
            EditImageWpf.SelectModeCursorAction(garlaVik.EnumControlEditImage.ZoomSeleccion)
            nMarcaCercada = -1
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub


#End Region
End Class
