' Persists menu toggles to the user configuration, loads scanned TIFF documents into the image
' editor, fills invoice number and date fields from OCR and Form Recognition results, and opens
' the supplier editor on its own thread. cargarDocumentos resets document navigation for a new
' batch and then takes one of three paths: it starts supplier auto-detection, it prompts for
' supplier editing, or it triggers btnOCR. LecturaOCREInterpretacion runs only while supplier
' detection is active. For a minimal template it builds a fresh clsDatosFacturas and hands it to
' AsignarDatosOCREnCampos, which writes into the template zones. CUserFact.Numero, Fecha and Total
' act as scratch values that AsignarDatosOCREnCampos fills, copies into zones and then clears.
Imports PriviTix.DLLCOM
Imports FenbeNia
Imports System.Threading
Imports BelraFen
Imports LorroRa
Imports ObmezaFrormRecognitionNETF
Imports GartaRia
Imports System.Data.SQLite
Imports Microsoft.VisualBasic.ApplicationServices

Imports DigiFactIn
Imports ValneRo
Imports TorneTra
Imports DigiFactIn.DatosAInterpretar
Imports System.Drawing.Imaging
Imports DigiFactIn.DatosAInterpretar.DatosInterpretados
Imports System.Threading.Thread

Partial Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stores the checked state as 1 or 0. Turning separator pages on also turns off page-number
    ''' and barcode separation, in both the menu and the config, so only one splitting mode stays
    ''' active. Turning it off restores nothing. Clicks are ignored until bIniciado is true.
    ''' </summary>
    Private Sub tsmnUtilizarPaginaSeparadora_Click(sender As Object, e As EventArgs) Handles tsmnUtilizarPaginaSeparadora.Click
        Try
            If bIniciado = True Then
                CUserFact.m_Configuracion.PaginaSeparadora = IIf(tsmnUtilizarPaginaSeparadora.Checked, 1, 0)
                If tsmnUtilizarPaginaSeparadora.Checked = True Then
                    CUserFact.m_Configuracion.APartirDE = -1
                    tsmnNumeroPagina.Checked = False
                    tsmnUtilizarCodigoBarras.Checked = False
                    CUserFact.m_Configuracion.NoMostrarForm = 1
                    CUserFact.m_Configuracion.SeparacionPorCodigoDeBarras = 0
                End If
                ' Runs for both states, so unchecking persists PaginaSeparadora = 0.
                CUserFact.m_Configuracion.GuardarCambios()
            End If
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub tsmnDriverTwain_Click(sender As Object, e As EventArgs) Handles tsmnDriverTwain.Click
        Try
            If bIniciado = True Then
                ' The config is written only after initialisation, as with the other menu toggles.
                CUserFact.m_Configuracion.MostrarDriverTwain = IIf(tsmnDriverTwain.Checked, 1, 0)
                CUserFact.m_Configuracion.GuardarCambios()
            End If
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub tsmnAutodetectarProveedores_Click(sender As Object, e As EventArgs) Handles tsmnAutodetectarProveedores.Click
        Try
            If bIniciado = True Then
                CUserFact.m_Configuracion.AutoDetectarProveedores = IIf(tsmnAutodetectarProveedores.Checked, 1, 0)
                CUserFact.m_Configuracion.GuardarCambios()
            End If
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub tsmnMostrarPorNIF_Click(sender As Object, e As EventArgs) Handles tsmnMostrarPorNIF.Click
        Try
            If bIniciado Then
                ' The flag is the inverse of the checkbox: checked (show by NIF) stores 0,
                ' unchecked stores 1.
                CUserFact.m_Configuracion.MostrarPorNombre = IIf(tsmnMostrarPorNIF.Checked, 0, 1)
                ' Exactly one combo of each pair (supplier and operating account) ends up visible
                ' and enabled, so the selection is always read from the visible one.
                If CUserFact.m_Configuracion.MostrarPorNombre = 1 Then
                    cmbProveedorNIF.Visible = False
                    cmbProveedorNIF.Enabled = False
                    cmbProveedor.Visible = True
                    cmbProveedor.Enabled = True

                    cmbCuentasExplotacionNIF.Visible = False
                    cmbCuentasExplotacionNIF.Enabled = False
                    cmbCuentasExplotacion.Visible = True
                    cmbCuentasExplotacion.Enabled = True
                Else
                    cmbProveedorNIF.Visible = True
                    cmbProveedorNIF.Enabled = True
                    cmbProveedor.Visible = False
                    cmbProveedor.Enabled = False

                    cmbCuentasExplotacionNIF.Visible = True
                    cmbCuentasExplotacionNIF.Enabled = True
                    cmbCuentasExplotacion.Visible = False
                    cmbCuentasExplotacion.Enabled = False
                End If

                CUserFact.m_Configuracion.GuardarCambios()
            End If
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' The batch must be non-empty. ImagenesRealizadas gets one slot per document, the document
    ''' index restarts at 0 and the first file goes into the editor. An empty or missing batch ends
    ''' the digitise/OCR session through finalizarDigiAndOCR.
    ''' </summary>
    Private Sub cargarDocumentos(ByVal bMuestraMensajeError As Boolean)
        If Not ImagenesTIFF Is Nothing AndAlso ImagenesTIFF.Length() > 0 Then
            ReDim ImagenesRealizadas(ImagenesTIFF.Length() - 1)
            itImagenes = 0
            cntrlEdImg.asignarArchivo(ImagenesTIFF(0), True, TipoDoc)
            ' With auto-detection off, the image-acquisition controls are disabled. With it on,
            ' the supplier combo is cleared so that detection starts with no supplier selected.
            If CUserFact.m_Configuracion.AutoDetectarProveedores = 0 Then
                HabilitarControlesObtenerImagen(False)
            Else
                cmbProveedor.SelectedIndex = -1
                cmbProveedor.Text = ""
                HabilitarControlesConImagen(False)
                HabilitacionPanelDerecha(False)
            End If
            ' Discards invoice data from any previous document so later steps rebuild it.
            obDatosFactura = Nothing
            Dim bCertificado As Boolean
            If CertificadoPDF Is Nothing OrElse CertificadoPDF(0) Is Nothing Then
                bCertificado = False
            Else
                bCertificado = True
            End If
            ' Without a document type, nothing beyond loading the image happens: no OCR and no
            ' supplier handling, only an optional message.
            If TipoDoc Is Nothing Then
                If bMuestraMensajeError = True Then
                    CUserFact.MensajesError = "Seleccione un Tipo de Documento a procesar."
                End If
            Else
                ' Navigation appears only for more than one document. For example, three files
                ' show "1/3", and the Next button is enabled.
                If Not ImagenesTIFF Is Nothing AndAlso ImagenesTIFF.Length > 1 Then
                    lbNumDocs.Visible = True
                    lbNumDocs.Text = "1/" & CStr(ImagenesTIFF.Length())
                    numFacturaActual.Text = "1"
                    numFacturaTotal.Text = Convert.ToString(ImagenesTIFF.Length())
                    btnDocAnterior.Visible = True
                    btnDocSiguiente.Visible = True
                    btnDocSiguiente.Enabled = True
                End If
                ' Outside SAP integration, the auto-detect path returns right after
                ' GestionarAutoProveedor. That skips the automatic OCR trigger at the end of this
                ' method.
                If CUserFact.m_Configuracion.IntegracionSap = 0 Then
                    If CUserFact.m_Configuracion.AutoDetectarProveedores = 1 Then
                        AutoDetectarProveedores()
                        bIniciadoAutoProvOCR = True
                        bRealizandoDetectProveedores = True
                        GestionarAutoProveedor()
                        Exit Sub
                    End If
                    HabilitarControlesConImagen(True)
                    ' With no supplier chosen, the editor always opens. An empty session list
                    ' takes precedence over an empty global list when choosing which message to
                    ' show.
                    If Proveedor Is Nothing Then
                        If Not CUserFact.ProveedoresSesion Is Nothing AndAlso CUserFact.ProveedoresSesion.Count = 0 Then
                            MessageBox.Show("No se han registrado proveedores en esta sesión" & vbCrLf & "Para poder registrar los documentos es obligatorio tener registrado el proveedor " & vbCrLf & "Para añadir proveeedores, simplemente vaya rellenando la información en el siguiente Formulario", "Proveedores", MessageBoxButtons.OK)
                        ElseIf CUserFact.m_Proveedores.Count = 0 Then
                            MessageBox.Show("No se han registrado proveedores" & vbCrLf & "Para poder registrar los documentos es obligatorio tener registrado el proveedor " & vbCrLf & "Para ello, simplemente vaya rellenando la información en el siguiente Formulario", "Proveedores", MessageBoxButtons.OK)
                        End If
                        EditarProveedores(Nothing)
                    Else
                        ' Reloads the template combo and selects its first entry when no template
                        ' is chosen.
                        If Plantilla Is Nothing OrElse cmbPlantillas.SelectedIndex = -1 Then
                            cargarComboPlantillas()
                            cmbPlantillas.SelectedIndex = 0
                        End If
                    End If
                Else
                    HabilitarControlesSinImagen(True)
                End If
                ' OCR starts without user action under SAP integration or when the licence is the
                ' dispatch-notes version.
                If CUserFact.m_Configuracion.IntegracionSap = 1 OrElse EstadoLicencia.VersionNotasDeDespacho Then
                    btnOCR_Click(btnOCR, New System.EventArgs())
                End If
            End If
        Else
            If bMuestraMensajeError = True Then
                CUserFact.MensajesError = "No existen documentos a procesar"
            End If
            finalizarDigiAndOCR()
        End If
    End Sub
    ''' <summary>
    ''' Acts only during supplier detection. A non-minimal template goes straight to the regular OCR
    ''' button. A minimal template with a supplier runs its own read: supplier-specific detection on
    ''' one page, then generic OCR processing, then zone assignment.
    ''' </summary>
    Private Sub LecturaOCREInterpretacion()

        If bRealizandoDetectProveedores Then

            If Not IsNothing(Plantilla) AndAlso Plantilla.PlantillaMinima = False Then
                btnOCR_Click(btnOCR, New EventArgs)
            ElseIf Not IsNothing(Plantilla) AndAlso Plantilla.PlantillaMinima = True Then
                If Not Proveedor Is Nothing Then
                    tsstalbImgOCR.Visible = True
                    tsstabpOCR.Visible = True

                    Dim DatosComplProv() As CDatoFactura = Nothing
                    Dim intImg As Integer = 1
                    ' Progress is a percentage of pages: page 2 of 4 reports CInt(200 / 4) = 50.
                    ' FactPagTotal picks the page with the supplier data; empty or "-1" means the
                    ' last page. If that number exceeds the page count, the loop ends without
                    ' detection and DatosComplProv stays Nothing.
                    For intImg = 1 To cntrlEdImg.TotalPaginas
                        cntrlEdImg.seleccionarImagen(intImg)
                        OcrProgress(CInt((intImg * 100) / cntrlEdImg.TotalPaginas))
                        CUserFact.PaginaTotal = 1
                        If String.IsNullOrEmpty(Proveedor.FactPagTotal) Then
                            CUserFact.PaginaTotal = cntrlEdImg.TotalPaginas
                        ElseIf Proveedor.FactPagTotal = "-1" Then
                            CUserFact.PaginaTotal = cntrlEdImg.TotalPaginas
                        Else
                            CUserFact.PaginaTotal = CInt(Proveedor.FactPagTotal)
                        End If

                        If intImg = CUserFact.PaginaTotal Then
                            ' Detection uses the currently selected page's bitmap and the OCR
                            ' result of the whole document, then stops the loop.
                            DatosComplProv = CUserFact.DetectarDatosProveedorCompleto(cntrlEdImg.EditImageWpf.CurrentBitmap, Proveedor, CUserFact.PaginaTotal, cntrlEdImg.ResultadoOCRCompleto, Nothing, True, CuentaExplotacion.NIF, "")
                            Exit For
                        End If
                    Next

                    ' The new invoice data is seeded with the supplier's date and number formats
                    ' and with the NIFs and postcodes of both the supplier and the operating
                    ' account. ProcesarResultadoDatosOCR receives these before it runs, so
                    ' CuentaExplotacion must be set at this point.
                    obDatosFactura = New clsDatosFacturas
                    obDatosFactura._DatosInter.useDatosInterpretados.formatoFecha = Proveedor.FactFormatoFecha
                    obDatosFactura._DatosInter.useDatosInterpretados.formatoNumero = Proveedor.FactFormatoNumero
                    obDatosFactura._DatosInter.useDatosInterpretados.CIFProveedor = Proveedor.NIF
                    obDatosFactura._DatosInter.useDatosInterpretados.CIFCuentaExplotacion = CuentaExplotacion.NIF
                    obDatosFactura._DatosInter.useDatosInterpretados.CodPostalProveedor = Proveedor.codPostal
                    obDatosFactura._DatosInter.useDatosInterpretados.CodPostalCuentaExplotacion = CuentaExplotacion.codPostal
                    obDatosFactura.ProcesarResultadoDatosOCR(cntrlEdImg.ResultadoOCRCompleto, "")
                    ' Values found by OCR processing take priority. When set, DatosComplProv must
                    ' hold at least two entries: index 0 fills a missing number, index 1 a missing date.
                    If String.IsNullOrEmpty(obDatosFactura._DatosInter.useDatosInterpretados.OtraFactura) AndAlso DatosComplProv IsNot Nothing Then
                        obDatosFactura._DatosInter.useDatosInterpretados.OtraFactura = DatosComplProv(0).Valor
                    End If
                    If String.IsNullOrEmpty(obDatosFactura._DatosInter.useDatosInterpretados.OtraFecha) AndAlso DatosComplProv IsNot Nothing Then
                        obDatosFactura._DatosInter.useDatosInterpretados.OtraFecha = DatosComplProv(1).Valor
                    End If
                    ' Records the OCR filter used on the supplier and saves the whole supplier
                    ' list so the filter persists.
                    Proveedor.FiltroOCR = CUserFact.Filtro
                    GuardarProveedores(CUserFact.m_Proveedores)
                    tsstalbImgOCR.Text = String.Empty
                    tsstalbImgOCR.Visible = True
                    tsstabpOCR.Visible = False

                    ' Form Recognition's invoice id and date are passed only when the option is on
                    ' and a result exists. Otherwise only the OCR-derived values are assigned.
                    If CUserFact.opcUsarFormRecognition AndAlso Not IsNothing(CUserFact.ResultadoFormRecognition) Then
                        AsignarDatosOCREnCampos(False, False, CUserFact.ResultadoFormRecognition.InvoiceId, CUserFact.ResultadoFormRecognition.InvoiceDate)
                    Else
                        AsignarDatosOCREnCampos(False, False)
                    End If
                    ' Reads amounts for this supplier and lets the template compute automatic
                    ' amounts, only when amount reading is enabled.
                    If CUserFact.m_Configuracion.LeerImporte = 1 Then
                        LeerImportes(obDatosFactura, Proveedor)
                        Plantilla.ImportesAutomaticos()
                    End If
                    ' When Form Recognition gave no invoice id or no date, the regular OCR button
                    ' is run. opcUsarFormRecognition is off during that call and restored
                    ' afterwards.
                    If (Not String.IsNullOrEmpty(cntrlEdImg.TextoPDF) OrElse CUserFact.opcUsarFormRecognition) AndAlso (IsNothing(CUserFact.ResultadoFormRecognition) OrElse String.IsNullOrEmpty(CUserFact.ResultadoFormRecognition.InvoiceId) OrElse
                            IsNothing(CUserFact.ResultadoFormRecognition.InvoiceDate)) Then
                        Dim bUsarFormRecognitionPrevio As Boolean = CUserFact.opcUsarFormRecognition
                        CUserFact.opcUsarFormRecognition = False
                        btnOCR_Click(btnOCR, New EventArgs)
                        CUserFact.opcUsarFormRecognition = bUsarFormRecognitionPrevio
                    Else

                    End If
                Else

                End If
            Else

            End If

        Else

        End If
    End Sub
    ''' <summary>
    ''' Chooses a number and a date and writes them into the template zones. An explicit OtraFactura
    ''' or OtraFecha is used first. Otherwise candidates are ranked by weight, with the lowest
    ''' weight after an ascending sort winning. Form Recognition values, when supplied, override the
    ''' OCR choice. Errors are only logged, so zones may be left partly updated.
    ''' </summary>
    Private Sub AsignarDatosOCREnCampos(Optional ModificarsoloFecha As Boolean = False, Optional ModificarSoloNumero As Boolean = False, Optional NumeroFormRecognize As String = "", Optional FechaFormRecognize As Date = Nothing)
        Try
            Dim informacionacambiar As DatosAInterpretar.DatosInterpretados = obDatosFactura._DatosInter.useDatosInterpretados
            Dim Fechas As New ArrayList
            Dim Pesos As New ArrayList
            Dim PosFecha As New ArrayList
            Dim PosNum As New ArrayList
            ' Number: the explicit value, else the first candidate. An empty candidate list leaves
            ' the previous CUserFact.Numero.
            If Not informacionacambiar.OtraFactura = "" Then
                bRealizandoOCR = True
                CUserFact.Numero = informacionacambiar.OtraFactura
            Else
                If Not informacionacambiar.OtrasFacturas.Count < 1 Then
                    bRealizandoOCR = True
                    CUserFact.Numero = informacionacambiar.OtrasFacturas.Item(0).ToString
                End If
            End If
            If Not informacionacambiar.OtraFecha = "" Then
                bRealizandoOCR = True
                CUserFact.Fecha = comprobarFecha(informacionacambiar.OtraFecha)
            Else
                ' Keeps every date whose weight equals the minimum, along with its position, then
                ' reverses both lists so the last one collected comes first. ult holds the
                ' fallback date given to comprobarTamanioFecha.
                If Not informacionacambiar.OtrasFechas.Count < 1 Then
                    Dim ult As String = ""
                    bRealizandoOCR = True
                    ult = informacionacambiar.OtrasFechas.Item(0).ToString

                    Dim Aorden As ArrayList = CType(informacionacambiar.PesoOtrasFechas.Clone, ArrayList)
                    Aorden.Sort()
                    Dim f As Integer = 0
                    Do While f < informacionacambiar.OtrasFechas.Count
                        If informacionacambiar.PesoOtrasFechas.Item(f) = Aorden.Item(0) Then
                            Fechas.Add(informacionacambiar.OtrasFechas.Item(f))
                            PosFecha.Add(informacionacambiar.PosicionOtrasFechas.Item(f))
                        End If
                        f = f + 1
                    Loop
                    Fechas.Reverse()
                    PosFecha.Reverse()
                    If Not Fechas.Count < 1 Then
                        ult = CStr(Fechas.Item(0))
                    End If

                    ' Collects the minimum-weight number candidates in the same way. This happens
                    ' only on this path, where no explicit date exists, and it can replace the
                    ' number chosen above.
                    Dim AordenNum As ArrayList = CType(informacionacambiar.PesoOtrasFacturas.Clone, ArrayList)
                    AordenNum.Sort()
                    f = 0
                    Do While f < informacionacambiar.PesoOtrasFacturas.Count
                        If informacionacambiar.PesoOtrasFacturas.Item(f) = AordenNum.Item(0) Then
                            Pesos.Add(informacionacambiar.OtrasFacturas.Item(f))
                            PosNum.Add(informacionacambiar.PosicionOtrasFacturas.Item(f))
                        End If
                        f = f + 1
                    Loop
                    'Cuenta la diferencia de valores entre los arrays de Posición del mismo dato
                    If Pesos.Count >= 1 And Fechas.Count > 0 Then
                        Dim DifMenor = 100000
                        Dim PosMenorNum = 0
                        Dim PosMenorFecha = 0
                        Dim contF = 0
                        Do While contF <= Pesos.Count - 1
                            Dim contPos = 0
                            Do While contPos <= PosFecha.Count - 1
                                If Math.Abs(PosNum.Item(contF) - PosFecha.Item(contPos)) < DifMenor And Not Pesos.Item(contF).ToString.Contains(Fechas.Item(contPos)) Then
                                    PosMenorNum = contF
                                    PosMenorFecha = contPos
                                    DifMenor = Math.Abs(PosNum.Item(contF) - PosFecha.Item(contPos))
                                End If
                                contPos += 1
                            Loop
                            contF += 1
                        Loop
                        CUserFact.Numero = Pesos.Item(PosMenorNum).ToString

                        ' comprobarTamanioFecha returns the index into Fechas of the date to use.
                        ' It receives the nearest pair's index, or -1 when there is no number to
                        ' pair with.
                        CUserFact.Fecha = comprobarFecha(CStr(Fechas.Item(comprobarTamanioFecha(Fechas, PosFecha, PosMenorFecha, ult))))

                    Else
                        CUserFact.Fecha = comprobarFecha(CStr(Fechas.Item(comprobarTamanioFecha(Fechas, PosFecha, -1, ult))))
                    End If

                End If
            End If
            ' When the supplier has no number format, Form Recognition's number is taken as is.
            ' Otherwise the first value that matches the format wins, in this order: Form
            ' Recognition's value (normalised when the check returns a value), then the OCR number
            ' (normalised). If neither matches, Form Recognition's raw number is used.
            If Not String.IsNullOrEmpty(NumeroFormRecognize) Then
                Dim bCumpleConPlantilla As Boolean = False
                Dim sNumComprobada As String = ""
                Dim sNumComprobadaOCR As String = ""
                If String.IsNullOrEmpty(Proveedor.FactFormatoNumero) Then
                    CUserFact.Numero = NumeroFormRecognize

                Else
                    Plantilla.comprobarNumeroconFormato(bCumpleConPlantilla, NumeroFormRecognize, sNumComprobada, Proveedor.FactFormatoNumero)
                    If bCumpleConPlantilla Then
                        If Not String.IsNullOrEmpty(sNumComprobada) Then
                            CUserFact.Numero = sNumComprobada
                        Else
                            CUserFact.Numero = NumeroFormRecognize
                        End If
                    Else
                        Plantilla.comprobarNumeroconFormato(bCumpleConPlantilla, CUserFact.Numero, sNumComprobadaOCR, Proveedor.FactFormatoNumero)
                        If bCumpleConPlantilla Then
                            CUserFact.Numero = sNumComprobadaOCR
                        Else
                            CUserFact.Numero = NumeroFormRecognize
                        End If
                    End If
                End If


            End If
            ' An omitted Date parameter is 01/01/0001, so that value means "no date". The accepted
            ' date is stored with CStr, which formats it by the current culture.
            If Not IsNothing(FechaFormRecognize) AndAlso IsDate(FechaFormRecognize) AndAlso FechaFormRecognize <> CType("01/01/0001", Date) Then
                CUserFact.Fecha = CStr(FechaFormRecognize)
            End If

            ' Each zone takes its value by its type. The number zone keeps its own value only when
            ' updating the date alone and a value already exists. The date zone is skipped when
            ' updating the number alone and a value already exists. Detail-line zones are marked
            ' as read and take Form Recognition's lines when available. Every write is tagged as
            ' OCR input.
            For Each obzona In Plantilla.Zonas
                If obzona Is Nothing Then Continue For
                If obzona.Dato.Tipo.Texto = "Nº Doc." Then
                    If ModificarsoloFecha = False OrElse IsNothing(obzona.Dato.Valor) Then
                        obzona.Dato.cambiarValor(CUserFact.Numero, CDatoFactura.ETipoIntroduccion.OCR)
                    Else
                        obzona.Dato.cambiarValor(obzona.Dato.Valor, CDatoFactura.ETipoIntroduccion.OCR)
                    End If
                ElseIf obzona.Dato.Tipo.Texto = "Fecha" Then
                    If ModificarSoloNumero = False OrElse IsNothing(obzona.Dato.Valor) Then
                        If Not String.IsNullOrEmpty(CUserFact.Fecha) Then
                        End If
                        obzona.Dato.cambiarValor(CUserFact.Fecha, CDatoFactura.ETipoIntroduccion.OCR)
                    End If
                ElseIf obzona.Dato.Tipo.TextoExtendido = "LineasDetalle" Then
                    obzona.Dato.cambiarValor("Leídas", CDatoFactura.ETipoIntroduccion.OCR)
                    If Not CUserFact.ResultadoFormRecognition Is Nothing Then
                        obzona.Dato.CntrlDato.LineasDetalleCajaControles = CUserFact.ResultadoFormRecognition.Lines
                    End If
                End If
            Next

            ' The scratch number survives only when cognitive OCR or Form Recognition is in use.
            ' Date and total are always cleared once the zones hold them.
            If CUserFact.opcUsarOCRCognitivo = False AndAlso CUserFact.opcUsarFormRecognition = False Then
                CUserFact.Numero = ""
            End If

            CUserFact.Fecha = ""
            CUserFact.Total = ""
        Catch ex As Exception
            Log(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs ElegirProveedor on a background STA thread, which WinForms needs for its own message
    ''' loop. The call returns at once, so callers such as cargarDocumentos continue while the
    ''' editor is open. A background thread does not keep the process alive.
    ''' </summary>
    Private Sub EditarProveedores(NuevoProv As Object)
        Dim thrEdt As New Thread(New ParameterizedThreadStart(AddressOf ElegirProveedor))
        thrEdt.SetApartmentState(System.Threading.ApartmentState.STA)
        thrEdt.IsBackground = True
        thrEdt.Start(NuevoProv)
    End Sub
    ''' <summary>
    ''' The argument type selects the editor constructor. A non-empty string creates from that
    ''' string and forces a supplier reload. A CProveedor edits that supplier. A three-element array
    ''' with a string first passes (string, bool, bool). Any other array passes (CProveedor, bool).
    ''' Anything else opens the default editor.
    ''' </summary>
    Private Sub ElegirProveedor(NuevoProv As Object)
        Try
            Dim bRecargarCombo As Boolean = False

            bEditandoProveedor = True
            Dim frmEdProv As FrmEdProveedores
            If TypeOf NuevoProv Is String AndAlso Not String.IsNullOrEmpty(CType(NuevoProv, String)) Then
                bRecargarCombo = True
                frmEdProv = New FrmEdProveedores(CType(NuevoProv, String), True)
            ElseIf TypeOf NuevoProv Is CProveedor AndAlso Not NuevoProv Is Nothing Then
                frmEdProv = New FrmEdProveedores(CType(NuevoProv, CProveedor), True)
            ElseIf TypeOf NuevoProv Is System.Array AndAlso CType(NuevoProv, System.Array).Length = 3 AndAlso TypeOf (NuevoProv(0)) Is String Then
                frmEdProv = New FrmEdProveedores(CStr(NuevoProv(0)), CBool(NuevoProv(1)), CBool(NuevoProv(2)))
            ElseIf TypeOf NuevoProv Is System.Array Then
                frmEdProv = New FrmEdProveedores(CType(NuevoProv(0), CProveedor), CBool(NuevoProv(1)))
            Else
                frmEdProv = New FrmEdProveedores(True)

            End If
            ' Application.Run gives the editor a message loop on this thread. If that raises
            ' InvalidOperationException, the form is shown modally instead.
            Try
                System.Windows.Forms.Application.Run(frmEdProv)
            Catch ex As InvalidOperationException
                frmEdProv.ShowDialog()
            Catch ex As Exception
                Log(ex)
            End Try

            ' Suppliers are reloaded after saved edits, or always in the string case.
            If frmEdProv.bCambiosGuardados OrElse bRecargarCombo = True Then
                _cargarProveedores_()
            End If
            If frmEdProv.bVisualizacionNIFNombreCambiada Then
                _cambiarTipoVisualizacionComboCuentasExplotacion_(False)
                _cambiarTipoVisualizacionComboProveedores_(True)
            End If

            bEditandoProveedor = False
            ' After the editor closes, a different selected supplier becomes current. If the
            ' current supplier was deleted, the last listed supplier replaces it. Otherwise, after
            ' saved edits, the supplier selected in the name combo is used.
            If frmEdProv.cmbProveedores.SelectedItem IsNot Nothing AndAlso CType(frmEdProv.cmbProveedores.SelectedItem, CProveedor) IsNot Proveedor Then
                ponerProveedor(CType(frmEdProv.cmbProveedores.SelectedItem, CProveedor))
            ElseIf frmEdProv.bCambiosGuardados AndAlso frmEdProv.cmbProveedores.Items.Count > 0 AndAlso (Proveedor IsNot Nothing AndAlso frmEdProv.proveliminados.Contains(Proveedor.NIF)) Then
                ponerProveedor(CType(frmEdProv.cmbProveedores.Items(frmEdProv.cmbProveedores.Items.Count - 1), CProveedor))
            ElseIf frmEdProv.bCambiosGuardados AndAlso frmEdProv.cmbProveedoresNombre.SelectedItem IsNot Nothing Then
                ponerProveedor(DirectCast(frmEdProv.cmbProveedoresNombre.SelectedItem, ItemEmpresa).Empresa)
            End If

        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' The flag is reset even on errors, and zone marking resumes if it was in progress
            ' when the editor opened.
            bEditandoProveedor = False
            If bContinuaMarcando Then
                _marcadaZonaOCR_()
            End If
        End Try
    End Sub

End Class
