' Runs the OCR step of the invoice control form, either through the supplier's template zones or
' by reading the whole page. btnOCR_Click is the entry point. It makes sure a document type, an
' operating account and a template exist, starts Plantilla.IniciarOCR, and then, depending on the
' template's number and date zones and the amount-reading setting, calls
' OCR_PaginaCompletaObtenerDatosSinPlantilla to fill the missing fields. That method picks a page
' and one of three OCR engines, parses the text into obDatosFactura, and pushes the amounts into
' the template panel. The handlers share obDatosFactura, CUserFact and Proveedor.FiltroOCR, and
' cntrlEdImg raises the progress and completion events handled at the end.
Imports System.Data.SqlClient
Imports PriviTix.DLLCOM
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices

Imports System.Data.SQLite
Imports System.Net.Mail
Imports RalraNix
Imports System.Threading
Imports FreeImageAPI
Imports FreeImageAPI.Plugins

Imports System.ServiceModel
Imports System.Web.Services.Protocols

Imports System.Security.Cryptography.X509Certificates

Imports System.Security.Cryptography
Imports garlaVik
Imports System.Globalization.CultureInfo
Imports TorneTra

Imports Timer = System.Windows.Forms.Timer


Partial Friend Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads a whole page without template zones: it clears state, picks the page, runs an engine
    ''' unless a result is already cached, parses the text and fills the fields. SoloImportes parses
    ''' amounts only, InicializarPlantilla resets number, date, template data and Factura, and the
    ''' two optional flags are passed on to AsignarDatosOCREnCampos.
    ''' </summary>
    Private Sub OCR_PaginaCompletaObtenerDatosSinPlantilla(SoloImportes As Boolean, InicializarPlantilla As Boolean, Optional ModificarsoloFecha As Boolean = False, Optional ModificarSoloNumero As Boolean = False)
        Try
            tsstalbImgOCR.Text = String.Empty
            tsstalbImgOCR.Visible = True
            tsstabpOCR.Visible = False
            ' A full reset also drops the current Factura. Without one, number and date are
            ' cleared only for a full read, so an amounts-only pass keeps the number and date
            ' already captured.
            If InicializarPlantilla = True Then
                CUserFact.Numero = String.Empty
                CUserFact.Fecha = String.Empty
                Plantilla.LimpiarDatos()
                If Not Factura Is Nothing Then Factura = Nothing
                CUserFact.Numero = String.Empty
                CUserFact.Fecha = String.Empty
            Else
                If SoloImportes = False Then
                    CUserFact.Numero = String.Empty
                    CUserFact.Fecha = String.Empty
                End If
            End If
            ' Cleared so that an exception before the new parser is built leaves no stale amounts
            ' from a previous document.
            obDatosFactura = Nothing

            ' Sets the first progress step from the page count: 4 pages give 25, and 3 pages give
            ' CInt(33.33) = 33.
            OcrProgress(CInt(100 / cntrlEdImg.TotalPaginas))

            ' "-1" or an empty value means the last page. A value above the page count is clamped,
            ' so 7 on a 5-page file gives page 5, while 2 gives page 2. Zero or a negative value
            ' other than "-1" matches no branch, and a non-numeric value makes CInt throw into the
            ' Catch below.
            If Proveedor.FactPagTotal = "-1" OrElse Proveedor.FactPagTotal = "" Then
                CUserFact.PaginaTotal = cntrlEdImg.TotalPaginas
                cntrlEdImg.IrA(CUserFact.PaginaTotal, True)
            ElseIf CInt(Proveedor.FactPagTotal) > 0 Then
                If CInt(Proveedor.FactPagTotal) > cntrlEdImg.TotalPaginas Then
                    CUserFact.PaginaTotal = cntrlEdImg.TotalPaginas
                    cntrlEdImg.IrA(CUserFact.PaginaTotal, True)
                Else
                    CUserFact.PaginaTotal = CInt(Proveedor.FactPagTotal)
                    cntrlEdImg.IrA(CInt(Proveedor.FactPagTotal), True)
                End If
            End If
            ' Engine choice: form recognition when enabled and its result or the page text is
            ' missing; otherwise cognitive OCR when enabled; otherwise the TorneTra OCR. The last
            ' two run only while no form-recognition result exists, so a cached result skips OCR
            ' entirely.
            If CUserFact.opcUsarFormRecognition AndAlso (IsNothing(CUserFact.ResultadoFormRecognition) OrElse String.IsNullOrEmpty(cntrlEdImg.ResultadoOCRCompleto)) Then
                ' Without concept extraction, only the page just navigated to is sent. With it,
                ' Nothing is passed instead of a page list.
                If Not CUserFact.opcGetConceptosFormRecognition Then
                    Dim listapaginas As List(Of String) = New List(Of String)
                    listapaginas.Add(cntrlEdImg.PaginaActual)
                    CUserFact.ResultadoFormRecognition = UseFormRecognize.EnviarFactura(IO.File.ReadAllBytes(cntrlEdImg.Imagen), listapaginas)
                Else
                    CUserFact.ResultadoFormRecognition = UseFormRecognize.EnviarFactura(IO.File.ReadAllBytes(cntrlEdImg.Imagen), Nothing)
                End If
                ' The service response is copied into ResultadoOCRCompleto, so the parsing below
                ' reads the same property whichever engine produced the text.
                If Not CUserFact.ResultadoFormRecognition Is Nothing Then
                    cntrlEdImg.ResultadoOCRCompleto = CUserFact.ResultadoFormRecognition.Response
                End If
            ElseIf CUserFact.opcUsarOCRCognitivo AndAlso IsNothing(CUserFact.ResultadoFormRecognition) Then
                ' Cognitive OCR runs only when the control holds no JSON result yet, so a second
                ' click on the same document reuses it.
                If IsNothing(cntrlEdImg.CurrentResultQueryJsonOcrCompleto) Then
                    ComenzarEsperaPlain("Realizando O.C.R. Cognitivo página " & CUserFact.PaginaTotal.ToString & ", espere por favor,....", "Obteniendo Datos")
                    cntrlEdImg.IniciarOCRCognitivoPaginaCompleta(CUserFact.PaginaTotal, Nothing)
                    terminarEsperaPlain()
                End If
            ElseIf IsNothing(CUserFact.ResultadoFormRecognition) Then
                ComenzarEsperaPlain("OCR página " & CUserFact.PaginaTotal.ToString & ", espere por favor,....", "Obteniendo Datos")

                Dim ListaResultadosAuxiliares As New List(Of TorneTra.ResultadoOcr)
                ' Filter choice. With no saved filter (0 or -1), a number or date format turns on
                ' the date-field search with Indeterminado, and otherwise Enderezamiento is used.
                ' With a saved filter, OCRXPortapapeles turns the search on and switches to
                ' Indeterminado only when a format exists. Without OCRXPortapapeles, the saved
                ' number is cast straight to the enum.
                Dim enumAccion As TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar
                Dim busquedaCampoFecha As Boolean = False
                enumAccion = TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar.Enderezamiento
                If Proveedor.FiltroOCR = 0 OrElse Proveedor.FiltroOCR = -1 Then
                    If Not String.IsNullOrEmpty(Proveedor.FactFormatoNumero) OrElse Not String.IsNullOrEmpty(Proveedor.FactFormatoFecha) Then
                        busquedaCampoFecha = True
                        enumAccion = TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar.Indeterminado
                    Else
                        enumAccion = TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar.Enderezamiento
                    End If
                Else
                    CUserFact.Filtro = Proveedor.FiltroOCR
                    If Plantilla.OCRXPortapapeles Then
                        busquedaCampoFecha = True
                        If Not String.IsNullOrEmpty(Proveedor.FactFormatoNumero) OrElse Not String.IsNullOrEmpty(Proveedor.FactFormatoFecha) Then
                            enumAccion = TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar.Indeterminado
                        End If
                    Else
                        enumAccion = CType(Proveedor.FiltroOCR, TorneTra.OCRMultiple.RelacionConjuntoFiltrosEstandar)
                    End If
                End If
                cntrlEdImg.IniciarOCRPaginaCompleta(CUserFact.PaginaTotal, enumAccion, ListaResultadosAuxiliares, busquedaCampoFecha)
                ' After a date-field search, the filter in enumAccion is stored on the provider
                ' and mirrored into CUserFact.Filtro. The provider list is written to storage
                ' further down when formats exist.
                If busquedaCampoFecha Then
                    Proveedor.FiltroOCR = enumAccion
                    CUserFact.Filtro = Proveedor.FiltroOCR
                End If
                terminarEsperaPlain()
            End If
            ComenzarEsperaPlain("Analizando datos,....", "Obteniendo Datos")
            obDatosFactura = New clsDatosFacturas
            ' An amounts-only pass parses the text with no provider context.
            If SoloImportes Then
                obDatosFactura.ProcesarResultadoDatosOCR(cntrlEdImg.ResultadoOCRCompleto, "")
            Else


                ' Providers with number or date formats prime the parser with those formats and
                ' with the NIF and postal codes of both provider and account, so these can be told
                ' apart in the text. The provider list is then saved, which keeps any filter
                ' change.
                If Not String.IsNullOrEmpty(Proveedor.FactFormatoNumero) OrElse Not String.IsNullOrEmpty(Proveedor.FactFormatoFecha) Then
                    ' A non-zero filter chosen during this session overrides the provider's stored
                    ' one before saving.
                    If CUserFact.Filtro <> 0 AndAlso Proveedor.FiltroOCR <> CUserFact.Filtro Then
                        Proveedor.FiltroOCR = CUserFact.Filtro
                    End If
                    obDatosFactura._DatosInter.useDatosInterpretados.formatoNumero = Proveedor.FactFormatoNumero
                    obDatosFactura._DatosInter.useDatosInterpretados.formatoFecha = Proveedor.FactFormatoFecha

                    obDatosFactura._DatosInter.useDatosInterpretados.CIFProveedor = Proveedor.NIF
                    obDatosFactura._DatosInter.useDatosInterpretados.CIFCuentaExplotacion = CuentaExplotacion.NIF
                    obDatosFactura._DatosInter.useDatosInterpretados.CodPostalProveedor = Proveedor.codPostal
                    obDatosFactura._DatosInter.useDatosInterpretados.CodPostalCuentaExplotacion = CuentaExplotacion.codPostal


                    obDatosFactura.ProcesarResultadoDatosOCR(cntrlEdImg.ResultadoOCRCompleto, "")

                    M_Utilidades.GuardarProveedores(CUserFact.m_Proveedores)
                ElseIf Plantilla.bAutoDectProv Then
                    M_Utilidades.GuardarProveedores(CUserFact.m_Proveedores)
                Else
                    obDatosFactura.ProcesarResultadoDatosOCR(cntrlEdImg.ResultadoOCRCompleto, "")
                End If

                ' Form recognition supplies the invoice id and date directly. Otherwise an empty
                ' string and Date.MinValue are passed in their place.
                If CUserFact.opcUsarFormRecognition AndAlso Not IsNothing(CUserFact.ResultadoFormRecognition) Then
                    AsignarDatosOCREnCampos(ModificarsoloFecha, ModificarSoloNumero, CUserFact.ResultadoFormRecognition.InvoiceId, CUserFact.ResultadoFormRecognition.InvoiceDate)
                Else
                    AsignarDatosOCREnCampos(ModificarsoloFecha, ModificarSoloNumero, "", Date.MinValue)
                End If

            End If
            tsstalbImgOCR.Text = String.Empty
            tsstalbImgOCR.Visible = True
            tsstabpOCR.Visible = False
            If Not IsNothing(obDatosFactura) Then
                ' The form-recognition invoice total replaces TotalMasAlto before LeerImportes
                ' reads the amounts. ImportesAutomaticos and RellenarCampos then refresh the
                ' template panel.
                If CUserFact.opcUsarFormRecognition AndAlso Not CUserFact.ResultadoFormRecognition Is Nothing Then
                    obDatosFactura._DatosInter.TotalMasAlto = CUserFact.ResultadoFormRecognition.InvoiceTotal
                End If
                LeerImportes(obDatosFactura, Proveedor)
                Plantilla.ImportesAutomaticos()
                If Not Plantilla.PanelPlantilla Is Nothing Then Plantilla.PanelPlantilla.RellenarCampos()
            End If
            btnOCR.Enabled = True
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' Runs even after an error: it closes the wait dialog, restores the cursor and
            ' re-enables the image controls.
            terminarEsperaPlain()
            Cursor = Cursors.Arrow
            HabilitarControlesConImagen(True)
        End Try
    End Sub

    ''' <summary>
    ''' Uses two Try blocks. An exception in the first, which covers the document type and the
    ''' amount reading, is logged and shown, but the template OCR in the second block still runs.
    ''' </summary>
    Private Sub btnOCR_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOCR.Click
        Try
            'En estas líneas se comprueba si se ha especificado el tipo de documento, en caso de que no se le pide al usuario
            If (TipoDoc Is Nothing OrElse (cmbTipoDocumento.SelectedIndex = -1 AndAlso cmbTipoDocumento.Text = String.Empty)) Then
                Dim frm As New FrmEdTiposDocumentos(True)
                frm.lbTitulo.Text = My.Resources.Cadenas.SelectDocument

                If frm.ShowDialog <> Windows.Forms.DialogResult.OK Then
                    cntrlEdImg.LimpiarAnotaciones()
                    Exit Sub
                End If
                cargarTiposDocumentos()
                cmbTipoDocumento.SelectedIndex = frm.lstBTiposDocumentos.SelectedIndex
            End If

            ' Whenever a template is loaded and amount reading is configured (LeerImporte = 1), a
            ' full-page read with a full reset runs before any template OCR.
            If Not IsNothing(Plantilla) Or (Not IsNothing(Plantilla) AndAlso Plantilla.PlantillaMinima) Then
                If CUserFact.m_Configuracion.LeerImporte = 1 Then 'Si se ha configurado leer importes en la configuracion.
                    cntrlEdImg.EsPlantillaMinima = Plantilla.PlantillaMinima 'El comportamiento va a ser como si se hubiera marcado en la plantilla como sin OCR
                    cntrlEdImg.TextoPDF = ""
                    OCR_PaginaCompletaObtenerDatosSinPlantilla(False, True)
                End If
            End If


        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        Try
            ' A minimal template stops here, so for it only the full-page read above applies.
            If IsNothing(Plantilla) Then
                Advertencia("No hay plantilla cargada o el proveedor no esta seleccionado")
                Exit Sub
            ElseIf Plantilla.PlantillaMinima Then
                Exit Sub
            End If
            cntrlEdImg.EsPlantillaMinima = False
            CUserFact.MensajesError = ""

            If cntrlEdImg.Imagen = "" Then
                Advertencia("No hay ninguna imagen cargada, para realizar OCR.")
                Exit Sub
            End If
            cntrlEdImg.LiberarCursor()
            ' Without SAP integration, a template with no zones leaves nothing to OCR.
            If CUserFact.m_Configuracion.IntegracionSap = 0 Then
                If Plantilla Is Nothing OrElse Plantilla.Zonas Is Nothing Then
                    Exit Sub
                End If
            End If


            ' Cancelling the account prompt aborts. A chosen account is also attached to an
            ' existing Factura.
            If CuentaExplotacion Is Nothing Then
                Dim frm As New FrmEdCuentasExplotacion(True)

                If frm.ShowDialog <> Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If
                cargarCuentasExplotacion()
                cmbCuentasExplotacion.SelectedIndex = frm.CmbCuentaExplotacionNombre.SelectedIndex
                If Not Factura Is Nothing Then
                    Factura.m_CuentaExplotacion = CuentaExplotacion
                End If
            End If
            ' Only a real button click on an unsaved template offers the template editor.
            ' Cancelling marks the template as saved so the prompt does not repeat.
            If sender Is btnOCR AndAlso Plantilla.PlantillaMinima = False Then
                If Not Plantilla.Guardada Then
                    cntrlEdImg.YaseHechoOCRCognitivoPorZonas = 1
                    Dim frm As New FrmPlantillaMod(Plantilla)


                    If frm.ShowDialog = DialogResult.Cancel Then
                        Plantilla.Guardada = True
                    End If
                End If
            End If
            ' These buttons stay disabled during OCR. OcrComplete re-enables them on error, and
            ' the Finally block calls HabilitarControlesConImagen.
            Try
                btnOCR.Enabled = False
                btnSaltarDoc.Enabled = False
                btnEliminarDoc.Enabled = False
                btnFinalizarLote.Enabled = False
                btnDocAnterior.Enabled = False
                btnDocSiguiente.Enabled = False
                btnMasEliminar.Enabled = False
            Catch ex As Exception

            End Try
            Cursor = Cursors.WaitCursor
            cntrlEdImg.TextoPDF = ""
            ' The result drives the block at the end: 0 clears the status bar, 1 warns that the
            ' template is marked "Sin OCR", and any other value starts the matrix template search.
            Dim resIniciarOCR As Integer = Plantilla.IniciarOCR()

            ' AndAlso binds tighter than OrElse, so this reads: (no accounting zones, or a missing
            ' number or date zone together with OCRXPortapapeles) and LeerImporte = 1. A template
            ' with accounting zones, no date zone and OCRXPortapapeles therefore enters.
            If (Not Plantilla.ContieneZonasContables() OrElse (Not Plantilla.ContieneZonaNumero OrElse Not Plantilla.ContieneZonaFecha) AndAlso Plantilla.OCRXPortapapeles) AndAlso CUserFact.m_Configuracion.LeerImporte = 1 Then


                ' Amounts already parsed (any non-zero base, VAT or total) are reused without new
                ' OCR when the template has both zones.
                If Not obDatosFactura Is Nothing AndAlso (obDatosFactura.resdbBaseGeneral <> 0 OrElse obDatosFactura.resdbImpIVAGeneral <> 0 OrElse obDatosFactura.resdbBaseReducido <> 0 OrElse obDatosFactura.resdbImpIVAReducido <> 0 OrElse obDatosFactura.resdbBaseSuperReducido <> 0 OrElse obDatosFactura.resdbImpIVASuperReducido <> 0 OrElse obDatosFactura.resdbTotalFactura <> 0) AndAlso Plantilla.ContieneZonaNumero AndAlso Plantilla.ContieneZonaFecha Then
                    LeerImportes(obDatosFactura, Proveedor)
                    Plantilla.ImportesAutomaticos()
                    If Not Plantilla.PanelPlantilla Is Nothing Then Plantilla.PanelPlantilla.RellenarCampos()
                ElseIf Plantilla.ContieneZonaNumero AndAlso Plantilla.ContieneZonaFecha Then
                    If Not CUserFact.opcUsarOCRCognitivo Then
                        OCR_PaginaCompletaObtenerDatosSinPlantilla(Plantilla.ContieneZonaNumero AndAlso Plantilla.ContieneZonaFecha, False, Not Plantilla.ContieneZonaFecha, Not Plantilla.ContieneZonaNumero)
                    Else
                        If IsNothing(obDatosFactura) Then
                            obDatosFactura = New clsDatosFacturas
                            obDatosFactura.ProcesarResultadoDatosOCR(cntrlEdImg.ResultadoOCRCompleto, "")
                            LeerImportes(obDatosFactura, Proveedor)
                            Plantilla.ImportesAutomaticos()
                            If Not Plantilla.PanelPlantilla Is Nothing Then Plantilla.PanelPlantilla.RellenarCampos()
                        End If
                    End If
                ElseIf Not Plantilla.ContieneZonaNumero OrElse Not Plantilla.ContieneZonaFecha Then
                    If (Plantilla.OCRXPortapapeles OrElse IsNothing(obDatosFactura)) AndAlso Not CUserFact.opcUsarOCRCognitivo Then
                        OCR_PaginaCompletaObtenerDatosSinPlantilla(Plantilla.ContieneZonaNumero AndAlso Plantilla.ContieneZonaFecha, False, Not Plantilla.ContieneZonaFecha, Not Plantilla.ContieneZonaNumero)
                    Else
                        If Not IsNothing(obDatosFactura) Then
                            ' Under cognitive OCR with data already parsed, fields are assigned
                            ' from that data without new OCR.
                            AsignarDatosOCREnCampos(Not Plantilla.ContieneZonaFecha, Not Plantilla.ContieneZonaNumero, "", Date.MinValue)
                            Plantilla.ImportesAutomaticos()
                            If Not Plantilla.PanelPlantilla Is Nothing Then Plantilla.PanelPlantilla.RellenarCampos()
                        Else
                            If CUserFact.opcUsarOCRCognitivo Then
                                OCR_PaginaCompletaObtenerDatosSinPlantilla(Plantilla.ContieneZonaNumero AndAlso Plantilla.ContieneZonaFecha, False, Not Plantilla.ContieneZonaFecha, Not Plantilla.ContieneZonaNumero)

                            End If
                        End If
                    End If
                ElseIf Not obDatosFactura Is Nothing Then

                    Plantilla.ImportesAutomaticos()
                    If Not Plantilla.PanelPlantilla Is Nothing Then Plantilla.PanelPlantilla.RellenarCampos()
                ElseIf IsNothing(obDatosFactura) Then
                    If Not CUserFact.opcUsarOCRCognitivo Then
                        OCR_PaginaCompletaObtenerDatosSinPlantilla(Plantilla.ContieneZonaNumero AndAlso Plantilla.ContieneZonaFecha, False, Not Plantilla.ContieneZonaFecha, Not Plantilla.ContieneZonaNumero)
                    End If
                Else
                    LeerImportes(obDatosFactura, Proveedor)
                    Plantilla.ImportesAutomaticos()
                    If Not Plantilla.PanelPlantilla Is Nothing Then Plantilla.PanelPlantilla.RellenarCampos()
                End If
            Else
                ' Even without amount reading, a missing number or date zone is filled from a
                ' full-page read before the panel is refreshed.
                If Not Plantilla.PanelPlantilla Is Nothing Then
                    If Not Plantilla.ContieneZonaFecha OrElse Not Plantilla.ContieneZonaNumero Then
                        OCR_PaginaCompletaObtenerDatosSinPlantilla(Plantilla.ContieneZonaNumero AndAlso Plantilla.ContieneZonaFecha, False, Not Plantilla.ContieneZonaFecha, Not Plantilla.ContieneZonaNumero)
                        AsignarDatosOCREnCampos(Not Plantilla.ContieneZonaFecha, Not Plantilla.ContieneZonaNumero, "", Date.MinValue)
                    End If
                    Plantilla.PanelPlantilla.RellenarCampos()
                End If
            End If

            If resIniciarOCR = 0 Then
                tsstalbImgOCR.Text = String.Empty
                tsstalbImgOCR.Visible = True
                tsstabpOCR.Visible = False

            ElseIf resIniciarOCR = 1 Then
                Advertencia("Esta plantilla se ha marcado como " & ControlChars.Quote & "Sin OCR" & ControlChars.Quote)

            Else

                ' The matrix search tries earlier templates back to index 0, then later ones,
                ' stopping at the first IniciarOCR result of 0. The forward loop ends at Count -
                ' 4: with 10 items and item 5 selected, it tries 4 down to 0 and then only 6. If
                ' nothing succeeds, the original selection is restored.
                Dim Contador As Integer = cmbPlantillas.SelectedIndex
                If Plantilla.OCRMatricial Then


                    For AuxInt As Integer = Contador - 1 To 0 Step -1
                        cmbPlantillas.SelectedIndex = AuxInt
                        resIniciarOCR = Plantilla.IniciarOCR()
                        If resIniciarOCR = 0 Then Exit For
                    Next

                    If resIniciarOCR > 0 Then
                        For AuxInt As Integer = Contador + 1 To cmbPlantillas.Items.Count - 4
                            cmbPlantillas.SelectedIndex = AuxInt
                            resIniciarOCR = Plantilla.IniciarOCR()
                            If resIniciarOCR = 0 Then Exit For
                        Next

                    End If

                End If

                If resIniciarOCR > 0 Then cmbPlantillas.SelectedIndex = Contador

            End If

            ' Shows the page holding the template's number zone.
            Plantilla.CtrlEdImg.IrA(Plantilla.NumPaginaZonaNumero, False)
            tsstalbImgOCR.Text = String.Empty
            tsstalbImgOCR.Visible = True
            tsstabpOCR.Visible = False

        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            Cursor = Cursors.Arrow
            ' Controls stay disabled while automatic OCR continues with provider auto-detection
            ' on.
            If Not bContinuaAutoOCR OrElse CUserFact.m_Configuracion.AutoDetectarProveedores = 0 Then HabilitarControlesConImagen(True)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the current page's annotations after the document is opened with Word.
    ''' </summary>
    Private Sub CntrlEditImaging1_AbiertoConWord() Handles cntrlEdImg.AbiertoConWord


        cntrlEdImg.CargarAnotaciones(cntrlEdImg.PaginaActual)
    End Sub

    ''' <summary>
    ''' Progress handler: the first call shows the label and bar, and each call sets the bar's
    ''' value. A value outside the bar's range throws and is only logged.
    ''' </summary>
    Private Sub OcrProgress(i As Integer) Handles cntrlEdImg.ProgresoOCR

        Try
            If i = 100 Then
            End If
            If i < 100 Then
            End If
            If tsstalbImgOCR.Text <> "Realizando OCR" Then
                tsstalbImgOCR.Text = "Realizando OCR"
                tsstabpOCR.Visible = True
            End If
            tsstabpOCR.Value = i
            Refresh()
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Completion handler. Code 0 during provider detection runs the detection path and returns
    ''' without touching the buttons. Code 0 outside detection, or any other code except -12, counts
    ''' as an error and re-enables the buttons. Code -12 only shows its message.
    ''' </summary>
    Private Sub OcrComplete(CodigoEstado As Integer) Handles cntrlEdImg.OCRCompleto
        Dim bEsConErrores As Boolean
        Try
            tsstalbImgOCR.Text = My.Resources.Cadenas.OCRCompleto

            tsstabpOCR.Visible = False
            tsstabpOCR.Value = 0
        Catch ex As Exception
            Log(ex)
        End Try
        Cursor = Cursors.Arrow
        If CodigoEstado = 0 Then

            If bRealizandoDetectProveedores Then
                HabilitacionPanelDerecha(False)
                bRealizandoDetectProveedores = False

                ' If no provider matches, an unread PDF with more than 100 characters of text gets
                ' its text cleared and OCR restarted for auto-detection. If a provider still
                ' cannot be found, the provider form opens on a background STA thread so this
                ' handler can return.
                If Not EncontrarProveedor() Then
                    If Not cntrlEdImg.PDFLeido AndAlso cntrlEdImg.TextoPDF.Length > 100 Then
                        cntrlEdImg.TextoPDF = ""
                        bRealizandoDetectProveedores = cntrlEdImg.IniciarOCR(False, False, False, 1, False, True, ArchOCRAutoProv, -1)
                        quitaravisoOcr()
                        ' A successful restart records that auto-provider OCR has begun and clears
                        ' the detection flag.
                        If bRealizandoDetectProveedores Then
                            bIniciadoAutoProvOCR = True
                            bRealizandoDetectProveedores = False
                        End If
                    End If
                    If Not EncontrarProveedor() Then
                        Dim hilo As New Thread(AddressOf HAbrirFrmAutoProveedores)
                        hilo.IsBackground = True
                        hilo.SetApartmentState(ApartmentState.STA)
                        hilo.Start()
                    End If
                End If
                Exit Sub
            Else
                bEsConErrores = True
            End If

        ElseIf CodigoEstado = -12 Then

            tsstalbImgOCR.Text = "Incidencias en el procesamiento OCR. Al documento no se le puede realizar OCR"
        Else
            bEsConErrores = True
        End If
        If bEsConErrores Then
            ' The OCR button comes back when amount reading is configured, otherwise only if the
            ' template has OCR zones. With no template, it is left as it was.
            If CUserFact.m_Configuracion.LeerImporte = 1 Then
                btnOCR.Enabled = True
            ElseIf Not Plantilla Is Nothing Then
                btnOCR.Enabled = Plantilla.TieneZonasOCR
            End If
            btnSaltarDoc.Enabled = True
            btnEliminarDoc.Enabled = True
            btnFinalizarLote.Enabled = True
            ' Mass delete needs more than one image left past itImgPasada. With 5 images and
            ' itImgPasada 3, 2 remain, so it is enabled.
            If Not ImagenesTIFF Is Nothing AndAlso ImagenesTIFF.Length - itImgPasada > 1 Then
                btnMasEliminar.Enabled = True
            End If
            HabilitarBotonesNavegacion()
        End If

    End Sub

    ''' <summary>
    ''' Parameterless wrapper around MostrarErrores, suitable as a thread start routine.
    ''' </summary>
    Sub HiloMostrarErrores()
        MostrarErrores()
    End Sub

    ''' <summary>
    ''' Shows the OCR text in FrmAmpliacion, run in its own message loop through Application.Run,
    ''' and only when that text is non-empty.
    ''' </summary>
    Private Sub VerResultadosOCR()
        Try

            Dim strDatosOCR As String
            If Not String.IsNullOrEmpty(strDatosOCR) Then
                Dim frmAmp As Form = New FrmAmpliacion(strDatosOCR)
                Application.Run(frmAmp)

            End If

        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Try
    End Sub


End Class
