' Loads a document image into the WPF image editor and manages the OCR zones drawn on it, one page
' at a time. asignarArchivo resets all OCR state and opens the image. IrA changes page and swaps
' that page's zones. CargarAnotaciones and GuardarAnotaciones read and write the per-page zone
' file and a per-page XML template that other code reads. The methods share m_Anotaciones (one
' entry per page), the _LZonasPlaV4Pagina cache, ZonasOcrRecalculadas and the selected file path.
' Zones must be cleared before a page's annotations load, because CargarAnotaciones does nothing
' while the editor still holds zones. OCR of a selected region runs on background STA threads.
Imports System.Drawing.Imaging
Imports System.Threading
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.VisualBasic.CallType
Imports System.IO
Imports System.Windows.Input
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.ValidationType
Imports TorneTra
Imports torneTra.Recortar
Imports garlaVik
Imports System.Web


Partial Friend Class CntrlEditImaging
    Inherits UserControl

    ''' <summary>
    ''' For the three certified or electronic document types, this rebuilds the TIFF from its PDF
    ''' when needed and reads the PDF text layer. It then loads the image and resets OCR state. It
    ''' returns True only when the editor accepted the path, and False when the file is absent, the
    ''' editor rejected the path or an exception occurred.
    ''' </summary>
    Public Function asignarArchivo(strDirArchivo As String, Vcertificada As Boolean, Optional TipoDoc As DLLCOM.CTipoDocumento = Nothing) As Boolean
        QuararelLog.LogServidor("Asignar Archivo")
        QuararelLog.LogServidor(strDirArchivo)
        Try

            If TipoDoc IsNot Nothing AndAlso ((TipoDoc.Tipo = "Factura Electrónica" OrElse TipoDoc.Tipo = "Nota de Gasto Certificada") OrElse TipoDoc.Tipo = "Factura Certificada") Then
                Dim strRutaPDFDelTiff As String = ControlArchivoOrigenPorTipoDocumento.GetRutaPDFdesdeTIFF(strDirArchivo)
                ' The TIFF is regenerated only when it does not exist yet and the PDF it comes
                ' from does.
                If Not File.Exists(strDirArchivo) And ControlArchivoOrigenPorTipoDocumento.ExistePDFdelTIFF(strRutaPDFDelTiff) Then
                    Dim oUserFact = New DLLCOM.CUserFact
                    oUserFact.CrearTifDesdePdf(strRutaPDFDelTiff, strDirArchivo, "")
                End If
                TextoPDF = ""
                Dim strNombre = System.IO.Path.GetFileNameWithoutExtension(strRutaPDFDelTiff)
                ' Length above 3 means at least four characters, so both Substring calls are in
                ' range. For example, "FC_120" matches the first prefix and "FSC_9" matches the
                ' second.
                If TipoDoc.Tipo = "Factura Electrónica" OrElse (strNombre.Length > 3 AndAlso (strNombre.Substring(0, 3) = "FC_" OrElse strNombre.Substring(0, 4) = "FSC_")) Then
                    Dim ospdf = New GalreTec.SignPdf
                    TextoPDF = ospdf.getTextLayerFromPDF(strRutaPDFDelTiff, "")
                End If
            Else
                TextoPDF = ""
            End If

            ' Clears every OCR result from the previous document, so zone reads and invoice-number
            ' lookups cannot use stale data. It also copies the configured engine choices into the
            ' shared static options.
            If File.Exists(strDirArchivo) Then
                bOCRRealizadoTodasPaginas = False
                _ResultJsonOCRCompleto = New List(Of ResultJsonPagOcrCognitivo.ResultJsonPageOCR)
                _CurrentResultQueryJsonOcrCompleto = New usemelleTia
                ResultadoOCRCompleto = String.Empty
                DLLCOM.CUserFact.ResultadoFormRecognition = Nothing
                DLLCOM.CUserFact.opcUsarOCRCognitivo = DLLCOM.CUserFact.m_Configuracion.UtilizarOCRcognitivo
                DLLCOM.CUserFact.opcUsarFormRecognition = DLLCOM.CUserFact.m_Configuracion.UtilizarOCRFormRecognizer
                DLLCOM.CUserFact.opcGetConceptosFormRecognition = DLLCOM.CUserFact.m_Configuracion.GetConceptosOCRFormRecognizer

                ' False means this file is not treated as generated here, so LimpiarGuardarSalir
                ' and LimpiarImagen will not delete it.
                bCreadaByN = False
                If Not String.IsNullOrEmpty(EditImageWpf.CurrentImagenPath) Then
                    EditImageWpf.CurrentImagenPath = ""
                End If
                strDirArchiSeleccionado = strDirArchivo
                ' The zoom is set before the path is assigned, so the last zoom the user chose
                ' applies to the newly loaded image.
                EditImageWpf.AjusteImagenAlCargar = UltimoZoomSeleccionado
                EditImageWpf.CurrentImagenPath = strDirArchiSeleccionado
                If Not String.IsNullOrEmpty(EditImageWpf.CurrentImagenPath) Then
                    Try
                    Catch
                    End Try
                    Try
                        ' Zones from the previous document must be removed first. Otherwise
                        ' CargarAnotaciones below would skip loading this page's zones.
                        EliminarMarcasOCR()
                    Catch
                    End Try
                    Dim npags = TotalPaginas
                    ' Navigation starts at page 1. Previous is always disabled, and Next is
                    ' enabled only when there is more than one page.
                    tslbNumeropagina.Text = "1/" & EditImageWpf.TotalPaginas
                    If EditImageWpf.TotalPaginas = 1 Then
                        CmdPagSiguiente.Enabled = False
                    Else
                        CmdPagSiguiente.Enabled = True
                    End If
                    CmdPagAnterior.Enabled = False
                    LiberarCursor()
                    CargarAnotaciones(EditImageWpf.PaginaActual)

                    tsBarControles.Enabled = True
                    LiberarCursor()
                    Return True
                Else
                    tsBarControles.Enabled = False
                    LiberarCursor()
                    Return False
                End If

            End If

        Catch ex As Exception
            M_Global.Log(ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Replaces the whole annotation collection and, if an image is loaded, reloads the current
    ''' page's zones. Those zones load only if the editor currently holds none.
    ''' </summary>
    Public Function AsignarArchivoAnotaciones(anotaciones As ColAnotaciones) As Boolean
        Try

            m_Anotaciones = Nothing
            m_Anotaciones = anotaciones

            If Not String.IsNullOrEmpty(EditImageWpf.CurrentImagenPath) Then
                CargarAnotaciones(EditImageWpf.PaginaActual)
            End If

        Catch ex As Exception
            M_Global.Log(ex)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Removes the zones from the editor only. m_Anotaciones and the zone files on disk are left
    ''' untouched.
    ''' </summary>
    Public Function LimpiarAnotaciones() As Boolean
        Try
            If Not String.IsNullOrEmpty(EditImageWpf.CurrentImagenPath) Then
                Try
                    EliminarMarcasOCR()
                Catch
                End Try
            End If
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns False when no image is loaded or the page is beyond the page count. Asking for the
    ''' current page returns True and does nothing. After a change, the counter and buttons are
    ''' updated; for example, going to page 3 of 3 enables Previous and disables Next.
    ''' </summary>
    Public Function IrA(pagina As Integer, Optional PedirGuardarCambios As Boolean = True) As Boolean

        If String.IsNullOrEmpty(EditImageWpf.CurrentImagenPath) Then Return False
        If EditImageWpf.TotalPaginas < pagina Then Return False
        Dim pag_Anterior = EditImageWpf.PaginaActual
        Try
            If pag_Anterior <> pagina Then

                ' In normal mode, the owner is first asked to save, then this page's zones are
                ' replaced with the target page's. With cognitive OCR and a minimal template, the
                ' zones stay and only their visibility switches: only total zones show on the
                ' totals page, and totals are hidden elsewhere.
                If Not (DLLCOM.CUserFact.opcUsarOCRCognitivo AndAlso EsPlantillaMinima) Then
                    If PedirGuardarCambios Then RaiseEvent GuardarPlantillaCambioPagina()
                    EliminarMarcasOCR()
                    EditImageWpf.CargarPagina(pagina)
                    CargarAnotaciones(pagina)
                Else
                    EditImageWpf.CargarPagina(pagina)
                    If Not DLLCOM.CUserFact.PaginaTotal = pagina Then
                        EditImageWpf.ZonasVisibilidad = EnumZonasVisibilidad.OcultarZonasTotales
                    Else
                        EditImageWpf.ZonasVisibilidad = EnumZonasVisibilidad.MostrarSoloZonasTotales
                    End If
                End If


                tslbNumeropagina.Text = EditImageWpf.PaginaActual & "/" & EditImageWpf.TotalPaginas
                CmdPagAnterior.Enabled = pagina > 1
                CmdPagSiguiente.Enabled = pagina < EditImageWpf.TotalPaginas
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            Return False
        End Try
        Return True

    End Function

    Private Sub EditImageWpfHost_DblClick(sender As Object, e As EventArgs)
        Try
            MsgBox("Dible cclick")
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    Private Sub EditImageWpf_PulsadaKey(eKey As Key, index As Integer)

        If eKey = System.Windows.Input.Key.Delete AndAlso index > 0 Then
        End If

    End Sub


    ''' <summary>
    ''' Zone creation is forwarded as CreadaZona only while the select pointer is visible. Otherwise
    ''' the new zones are discarded, as the existing note explains.
    ''' </summary>
    Private Sub EditImageWpf_HeCreadoZona()
        Try
            If Not tsbtnPunteroSeleccionar.Visible Then
                'Necesario porque al hacer el zoom crea y borra una zona y provoca aquí la
                'ejecución del código.
                EditImageWpf.BorrarTodasZonas()
                LiberarCursor()
            Else
                RaiseEvent CreadaZona()
            End If
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Moving a zone and resizing it both surface as the same ZonaMovida event.
    ''' </summary>
    Private Sub EditImageWpf_ZonasMovidas()
        RaiseEvent ZonaMovida()
    End Sub

    Private Sub EditImageWpf_ZonasCambiadastamanno()
        RaiseEvent ZonaMovida()
    End Sub

    ''' <summary>
    ''' Skipped when cognitive OCR is enabled. Otherwise the bitmap is handed to a background STA
    ''' thread, so recognition does not block the UI and does not keep the process alive on exit.
    ''' </summary>
    Private Sub EditImageWpf_BitmapRecSeleccionado(eBMP As Bitmap)
        Try
            If DLLCOM.CUserFact.opcUsarOCRCognitivo Then Exit Sub
            Dim ThOCR As New System.Threading.Thread(AddressOf OCRBitmapRecSeleccionado)
            ThOCR.IsBackground = True
            ThOCR.SetApartmentState(ApartmentState.STA)
            ThOCR.Start(eBMP)
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the bitmap path, this always starts a worker thread, whatever the OCR mode. The
    ''' rectangle is passed as the thread's start argument.
    ''' </summary>
    Private Sub EditImageWpf_LeerZonaRecSeleccionado(ZonaRect As Rectangle)
        Try
            Dim ThOCR As New System.Threading.Thread(AddressOf LeerZonaRecSeleccionadoCognitivo)
            ThOCR.IsBackground = True
            ThOCR.SetApartmentState(ApartmentState.STA)
            ThOCR.Start(ZonaRect)
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Runs on the worker thread. A stored Form Recognizer result takes priority over the full-page
    ''' cognitive OCR result.
    ''' </summary>
    Private Sub LeerZonaRecSeleccionadoCognitivo(ZonaRect As Rectangle)
        Try
            'Se prioriza el formRecognition
            If DLLCOM.CUserFact.ResultadoFormRecognition IsNot Nothing Then
                Dim xOcrForm = New UseQueryFormRecognizer(DLLCOM.CUserFact.ResultadoFormRecognition)
                xOcrForm.LeerTextoPortapapeles(ZonaRect)
            Else
                If Not IsNothing(_ResultJsonOCRCompleto) Then CurrentResultQueryJsonOcrCompleto.LeerTextoPortapapeles(ZonaRect)
            End If

        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the engine from the cognitive OCR option. The standard engine is restricted to
    ''' exactly the configured standard filter set.
    ''' </summary>
    Private Sub OCRBitmapRecSeleccionado(eBMP As Bitmap)
        Try

            Dim lRelFiltros As OCRMultiple.RelacionConjuntoFiltrosEstandar = OCRMultiple.RelacionConjuntoFiltrosEstandar.ExactamenteEstos

            If DLLCOM.CUserFact.opcUsarOCRCognitivo Then
                Dim ocrCognitivo As New usezalvaLin()
                ocrCognitivo.ProcesarOcrConResultadoAlPortapapeles(eBMP)
            Else
                FactoriaOcr.ProcesarOcrConResultadoAlPortapapeles(eBMP, lRelFiltros)
            End If

        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Unloads the image and deletes the selected file unconditionally. LimpiarGuardarSalir and
    ''' LimpiarImagen, by contrast, delete only a file flagged by bCreadaByN.
    ''' </summary>
    Public Sub LimpiarSalir()
        Try
            EditImageWpf.CurrentImagenPath = ""
            tsBarControles.Enabled = False
            IO.File.Delete(strDirArchiSeleccionado)
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only while an image is loaded, so calling it twice has no further effect.
    ''' </summary>
    Public Sub LimpiarGuardarSalir()
        Try

            If EditImageWpf.CurrentImagenPath <> "" Then
                EditImageWpf.CurrentImagenPath = ""
                If bCreadaByN Then IO.File.Delete(strDirArchiSeleccionado)
                tsBarControles.Enabled = False
            End If
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as LimpiarGuardarSalir: unload, delete the file only if bCreadaByN, disable the
    ''' toolbar.
    ''' </summary>
    Public Sub LimpiarImagen()
        Try
            If EditImageWpf.CurrentImagenPath <> "" Then
                EditImageWpf.CurrentImagenPath = ""
                If bCreadaByN Then IO.File.Delete(strDirArchiSeleccionado)
                tsBarControles.Enabled = False
            End If
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    Private Sub tsbtnAyuda_Click(sender As Object, e As EventArgs) Handles tsbtnAyuda.Click
        RaiseEvent ClickAyuda()

    End Sub

    ''' <summary>
    ''' Linear search that returns the first annotation for the page, or Nothing when there is none
    ''' or no collection. If two entries share a page, the first one wins.
    ''' </summary>
    Public Function ObtenerAnotaciones(Pagina As Integer) As CAnotacion
        If m_Anotaciones IsNot Nothing Then
            For Each anotacion In m_Anotaciones
                If anotacion.Pagina = Pagina Then
                    Return anotacion
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' With zones present, this saves the page's zone file, registers the annotation and optionally
    ''' rewrites the page's XML template and cache entry. With no zones, it deletes those files and
    ''' drops the page's cache and annotation entries.
    ''' </summary>
    Public Sub GuardarAnotaciones(pagina As Integer, Optional ByVal GenerarZonasV4 As Boolean = True)
        QuararelLog.LogServidor("GuardarAnotaciones")
        Dim strnPagina As String = ""
        ' Page 1 has no suffix and page n uses n-1. For example, template "plant" on page 3 gives
        ' "plant2" plus the zone extension and "plant2.xml".
        If pagina > 1 Then
            strnPagina = (pagina - 1).ToString
        End If
        ' Without a template path, the user is told and nothing is saved or deleted.
        If RutaPlantillaActual = "" Then
            MessageBox.Show("No se ha encontrado nombre para la plantilla", "Error Guardando anotaciones", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If


        Dim Rnombrefichero As String
        'Obtener el nombre de fichero correcto
        Dim anotacionPagina = ObtenerAnotaciones(pagina)

        ' The file name is always rebuilt from the template path, and an existing annotation is
        ' updated to point at it.
        If anotacionPagina Is Nothing Then
            Rnombrefichero = RutaPlantillaActual & strnPagina.Trim & EditImageWpf.cteExtensionArchivosZonas
        Else
            Rnombrefichero = anotacionPagina.RutaAnotacioneV4
            Rnombrefichero = RutaPlantillaActual & strnPagina.Trim & EditImageWpf.cteExtensionArchivosZonas
            anotacionPagina.RutaAnotacioneV4 = Rnombrefichero
        End If
        QuararelLog.LogServidor(Rnombrefichero)

        ' ruta de Xml con los datos de la plantilla para uso exclusivo de OCR
        Dim RFicheroXml As String = RutaPlantillaActual & strnPagina.Trim & ".xml"
        ' A missing XML forces generation even when the caller passed False, so every saved page
        ' keeps an XML template.
        If GenerarZonasV4 = False AndAlso Not IO.File.Exists(RFicheroXml) Then
            GenerarZonasV4 = True
        End If

        If ContieneMarcasOCR() Then
            QuararelLog.LogServidor(pagina.ToString)
            Try
                ' ZonasOcrRecalculadas is zero-based, so page 1 is index 0.
                ZonasOcrRecalculadas(pagina - 1) = False
                ' The editor's template path must be set before GuardarZonas, which is called with
                ' an empty argument.
                EditImageWpf.PathPalntilla = Rnombrefichero
                EditImageWpf.GuardarZonas("")
                ' A new annotation is recorded only when a collection exists.
                If anotacionPagina Is Nothing Then
                    If m_Anotaciones IsNot Nothing Then
                        Dim oAnotacion As New CAnotacion(pagina)
                        oAnotacion.RutaAnotacioneV4 = Rnombrefichero
                        m_Anotaciones.Add(oAnotacion)
                    End If
                Else
                End If
                If GenerarZonasV4 Then

                    'Guardar las datos de la plantilla en un XML
                    Dim nuevaplantillaV4page As New PlantillaXmlV4
                    nuevaplantillaV4page.ZonasSobreImagen = EditImageWpf.ListaZonas

                    ' Cut points cached for this page are reused. If that entry has none, one
                    ' Indeterminado is added per zone so the counts match; for example, 4 zones
                    ' give 4 entries.
                    If Not IsNothing(LZonasPlaV4Pagina) Then
                        If LZonasPlaV4Pagina.Count > 0 Then
                            'Si se va a guardar ZonasV4 y había una configuración de puntos de cortes gurdada se carga
                            For Each xItem In _LZonasPlaV4Pagina
                                If xItem.PaginaZonas = pagina Then
                                    If xItem.ZonasPuntoCorte Is Nothing Then
                                        Dim num = nuevaplantillaV4page.ZonasSobreImagen.Count
                                        For i As Integer = 1 To num
                                            nuevaplantillaV4page.ZonasPuntoCorte.Add(OCRMultiple.RelacionConjuntoFiltrosEstandar.Indeterminado)
                                        Next
                                    Else
                                        nuevaplantillaV4page.ZonasPuntoCorte = xItem.ZonasPuntoCorte
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    nuevaplantillaV4page.PaginaZonas = pagina
                    nuevaplantillaV4page.NumeroZonas = EditImageWpf.NumeroZonas
                    nuevaplantillaV4page.NumeroTotalPaginas = EditImageWpf.TotalPaginas
                    nuevaplantillaV4page.NombrePlantilla = Path.GetFileName(RutaPlantillaActual)
                    nuevaplantillaV4page.FechaModificacion = FormatDateTime(Now, DateFormat.ShortDate)
                    ' Bounds of the invoice number on the page. This is an empty rectangle when
                    ' there is no number or no OCR result to search.
                    Dim rect = ObtenerRectanguloNumeroFactura()
                    nuevaplantillaV4page.LeftCuadroMasIzda = rect.Left
                    nuevaplantillaV4page.TopCuadroMasArriba = rect.Top
                    nuevaplantillaV4page.RightCuadroMasDcha = rect.Right
                    nuevaplantillaV4page.BottomCuadroMasAbajo = rect.Bottom
                    nuevaplantillaV4page.AltoZonaBusqueda = rect.Height

                    nuevaplantillaV4page.SerializaraXML(RFicheroXml)
                    ' The XML is written before the cache changes. Removing the page's old entry
                    ' and then adding the new one keeps at most one cached template per page.
                    If _LZonasPlaV4Pagina Is Nothing Then
                        _LZonasPlaV4Pagina = New List(Of PlantillaXmlV4)
                    Else
                        For Each xItem In _LZonasPlaV4Pagina
                            If xItem.PaginaZonas = pagina Then
                                _LZonasPlaV4Pagina.Remove(xItem)
                                Exit For
                            End If
                        Next
                    End If
                    _LZonasPlaV4Pagina.Add(nuevaplantillaV4page)
                End If
            Catch ex As Exception
                ' Failures here are only logged to the server, not shown or rethrown, so the
                ' caller cannot tell a save failed.
                QuararelLog.LogServidor(ex.ToString & "---" & ex.InnerException?.ToString())
            End Try

        Else
            ' No zones left, so this page's files are deleted permanently. The companion file
            ' inserts "Coord" before the extension, for example "plant2Coord" plus the extension.
            ZonasOcrRecalculadas(pagina - 1) = False
            If File.Exists(Rnombrefichero) Then
                My.Computer.FileSystem.DeleteFile(Rnombrefichero, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
            End If

            Rnombrefichero = Rnombrefichero.Replace(EditImageWpf.cteExtensionArchivosZonas, "Coord" & EditImageWpf.cteExtensionArchivosZonas)

            If File.Exists(Rnombrefichero) Then
                My.Computer.FileSystem.DeleteFile(Rnombrefichero, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
            End If
            If File.Exists(RFicheroXml) Then
                My.Computer.FileSystem.DeleteFile(RFicheroXml, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
            End If
            If _LZonasPlaV4Pagina Is Nothing Then
                _LZonasPlaV4Pagina = New List(Of PlantillaXmlV4)
            Else
                For Each xItem In _LZonasPlaV4Pagina
                    If xItem.PaginaZonas = pagina Then
                        _LZonasPlaV4Pagina.Remove(xItem)
                        Exit For
                    End If
                Next
            End If

            If m_Anotaciones IsNot Nothing Then
                For Each anotacion In m_Anotaciones
                    If anotacion.Pagina = pagina Then
                        m_Anotaciones.Remove(anotacion)

                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the Form Recognizer result is consulted. An empty rectangle is returned when that
    ''' engine is off or has no result.
    ''' </summary>
    Public Function ObtenerRectanguloPrimeraPalabraOCR() As Rectangle

        Dim rect As New Rectangle
        If DLLCOM.CUserFact.opcUsarFormRecognition Then
            If DLLCOM.CUserFact.ResultadoFormRecognition IsNot Nothing Then
                Dim xOcrForm = New UseQueryFormRecognizer(DLLCOM.CUserFact.ResultadoFormRecognition)
                rect = xOcrForm.FindRectanguloPrimerParrafo()
            End If
        End If
        Return rect
    End Function


    ''' <summary>
    ''' Form Recognizer is preferred and cognitive OCR is the fallback. With no invoice number or
    ''' neither result available, an empty rectangle comes back.
    ''' </summary>
    Public Function ObtenerRectanguloNumeroFactura() As Rectangle
        Dim rect As New Rectangle
        Dim encontrado As Boolean
        If String.IsNullOrEmpty(DLLCOM.CUserFact.Numero) Then Return rect
        If DLLCOM.CUserFact.opcUsarFormRecognition AndAlso DLLCOM.CUserFact.ResultadoFormRecognition IsNot Nothing Then
            Dim xOcrForm = New UseQueryFormRecognizer(DLLCOM.CUserFact.ResultadoFormRecognition)
            rect = xOcrForm.FindRectanguloPorValor(DLLCOM.CUserFact.Numero, encontrado, False)
        ElseIf DLLCOM.CUserFact.opcUsarOCRCognitivo AndAlso Not IsNothing(CurrentResultQueryJsonOcrCompleto) Then
            rect = CurrentResultQueryJsonOcrCompleto.FindRectanguloPorValor(DLLCOM.CUserFact.Numero, encontrado, False)
        End If
        Return rect
    End Function
    ''' <summary>
    ''' Rewrites only the page's XML from the cached template and leaves the zone file alone. The
    ''' old XML is deleted first, ignoring errors, so if no cache entry matches the page, no XML
    ''' remains.
    ''' </summary>
    Public Sub GuardarPerfilesOCRPlantillaXML(pagina As Integer)
        QuararelLog.LogServidor("GuardarAnotaciones Perfiles OCR")
        Dim Rnombrefichero As String
        Dim scPagina As String


        If ContieneMarcasOCR() Then
            scPagina = ""
            If pagina > 1 Then
                scPagina = (pagina - 1).ToString
            End If
            If RutaPlantillaActual = "" Then
                MessageBox.Show("No se ha encontrado nombre para la plantilla", "Error Guardando anotaciones", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If


            QuararelLog.LogServidor(Rnombrefichero)
            QuararelLog.LogServidor(pagina.ToString)
            Try
                Dim nombreFXML = RutaPlantillaActual & scPagina.Trim & ".xml"
                If IO.File.Exists(nombreFXML) Then
                    Try
                        Kill(nombreFXML)
                    Catch ex As Exception
                    End Try
                End If
                'Guardar las datos de la plantilla en un XML

                For Each xItem In LZonasPlaV4Pagina
                    If xItem.PaginaZonas = pagina Then
                        xItem.SerializaraXML(nombreFXML)
                    End If

                Next

            Catch ex As Exception
                QuararelLog.LogServidor(ex.ToString & "---" & ex.InnerException?.ToString())
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Loads only when the editor has no zones, so callers clear zones first. A successfully loaded
    ''' page is marked as not recalculated.
    ''' </summary>
    Public Sub CargarAnotaciones(pagina As Integer)

        QuararelLog.LogServidor("Cargar Anotaciones")
        If Not ContieneMarcasOCR() Then
            Dim oAnotacion As CAnotacion
            oAnotacion = ObtenerAnotaciones(pagina)
            If oAnotacion IsNot Nothing Then
                Try
                    EditImageWpf.LoadZonas(oAnotacion.RutaAnotacioneV4, True)
                    ZonasOcrRecalculadas(pagina - 1) = False
                Catch ex As Exception
                    QuararelLog.LogServidor(ex.ToString & "---" & ex.InnerException?.ToString())
                    M_Global.Log(ex)
                End Try
            End If
        End If
    End Sub

    Public Function UltimaMarcaOCR() As Integer
        ' Zero-based index of the last zone, or -1 when there are none.
        Return EditImageWpf.NumeroZonas - 1
    End Function
    ''' <summary>
    ''' Returns False when there is no editor. An exception reports True, so GuardarAnotaciones will
    ''' then try to save rather than delete the page's files.
    ''' </summary>
    Public Function ContieneMarcasOCR() As Boolean
        QuararelLog.LogServidor("Contiene Marcas OCR")
        If EditImageWpf Is Nothing Then Return False

        Try
            Return EditImageWpf.NumeroZonas > 0
        Catch ex As Exception
            Return True
        End Try
    End Function

    Public Sub EliminarMarcasOCR()
        Try
            If ContieneMarcasOCR() Then
                ' Deleting from the highest index down keeps the remaining indexes valid while
                ' zones are removed. BorrarTodasZonas then clears anything left.
                For i As Integer = UltimaMarcaOCR() To 0 Step -1
                    BorrarMarcaOCR(i)
                Next
                EditImageWpf.BorrarTodasZonas()
            End If
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The zone is selected before deletion, which also records its index in nAnotacionesOCR.
    ''' Nothing happens without a loaded image.
    ''' </summary>
    Public Sub BorrarMarcaOCR(index As Integer)
        Try
            If String.IsNullOrEmpty(EditImageWpf.CurrentImagenPath) Then Exit Sub

            SeleccionarMarcaOCR(index)
            EditImageWpf.BorrarZonaIndex(index)
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub


    ''' <summary>
    ''' nAnotacionesOCR keeps the last selected zone index. It is updated only if the editor's
    ''' selection call does not throw.
    ''' </summary>
    Public Sub SeleccionarMarcaOCR(index As Integer)
        Try
            If String.IsNullOrEmpty(EditImageWpf.CurrentImagenPath) Then Exit Sub

            EditImageWpf.SeleccionarZonaIndex(index)
            nAnotacionesOCR = index
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

End Class
