' Handles the skip, delete and finish actions of the invoice control form, for one document or for
' the whole batch. The single-document handlers first release the image held by cntrlEdImg. They
' then move or delete the TIFF at ImagenesTIFF(itImagenes) and its matching certified PDF, mark
' that slot in ImagenesRealizadas, increment itImgPasada and hand over to ContinuarDocSiguiente.
' The batch handlers clear the viewer, the document type list, the ImagenesTIFF and CertificadoPDF
' arrays, the counters and the navigation controls. finalizarDigiAndOCR also passes the pending
' invoices in factAEnviar to M_Global.IniciarEnvioBG when connectors exist and the plugin settings
' allow it.
Imports DigiFactIn.DatosAInterpretar
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports ObmezaFrormRecognitionNETF
Imports ObmezaConectores
Imports PririLia
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports Lorvivex.LicenseManagementSystem.ZaldaRen
Imports BelraFen
Imports GartaRia.M_Arrays

Partial Friend Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form


    'Variable que contiene las imagenes en tiff

    Private Sub btnSaltarDoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaltarDoc.Click
        Try
            ' The empty-image warning only fires when sender is not Nothing, so a call made with
            ' sender Nothing and no image goes straight to the confirmation dialog.
            If cntrlEdImg.Imagen = "" AndAlso (Not sender Is Nothing) Then
                MsgBox("No tiene abierto ningún documento que procesar.", MsgBoxStyle.Information, "Ningún Documento Abierto")
                HabilitarControlesSinImagen(False)
                HabilitarControlesObtenerImagen()

            Else
                If MsgBox("¿Está seguro de descartar este Documento?" + ControlChars.Cr + "Se descartará el procesamiento del Documento actual," + vbCrLf +
                                 " y se moverá el archivo de imagen a la carpeta de Descartados.",
                           MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2,
                           "¿Desea Descartar sin eliminar este Documento?") = MsgBoxResult.Yes Then

                    Dim RutaDocDescartado As String
                    ' With a known document type and a real sender, the target is
                    ' NoProcesadas\Descartados\<TipoDoc.Tipo>; otherwise it is
                    ' NoProcesadas\Descartados\NoCertificados. Each level goes through CreaRuta
                    ' before the next one is combined.
                    If Not TipoDoc Is Nothing AndAlso (Not sender Is Nothing) Then
                        RutaDocDescartado = CreaRuta(Path.Combine(CreaRuta(Path.Combine(DLLCOM.CUserFact.m_Configuracion.NoProcesadas, "Descartados")), TipoDoc.Tipo))
                    Else
                        RutaDocDescartado = CreaRuta(Path.Combine(CreaRuta(Path.Combine(DLLCOM.CUserFact.m_Configuracion.NoProcesadas, "Descartados")), "NoCertificados"))
                    End If
                    ' The file name comes from the current time with unpadded hours and minutes,
                    ' so 9:05:07 gives a time part of "T9_5_07" followed by ".tif".
                    RutaDocDescartado = Path.Combine(RutaDocDescartado, Format(Now(), "yyyy-MM-ddTH_m_ss") & ".tif")


                    cntrlEdImg.IrA(1, True)
                    cntrlEdImg.LimpiarAnotaciones()

                    Try
                        'Me quito el fichero de en medio
                        cntrlEdImg.LiberarCurrentImagen()
                        ' LiberarCurrentImagen runs before the move so the viewer no longer has
                        ' the TIFF open. If the move fails, the error is only logged, and the
                        ' document is still counted as done further down.
                        File.Move(ImagenesTIFF(itImagenes), RutaDocDescartado)
                    Catch ex As Exception
                        M_Global.Log(ex)
                    End Try

                    cntrlEdImg.LimpiarSalir()

                    'Una vez liberado el fichero, movemos la certificada si la hubiera.
                    If Not CertificadoPDF Is Nothing Then
                        ' The certified PDF is moved only after LimpiarSalir. It lands beside the
                        ' discarded TIFF under the same base name, so a TIFF named X.tif gets a
                        ' companion X.pdf.
                        If File.Exists(CertificadoPDF(itImagenes)) Then
                            Try
                                File.Move(CertificadoPDF(itImagenes),
                                          Path.Combine(Path.GetDirectoryName(RutaDocDescartado),
                                                      Path.GetFileNameWithoutExtension(RutaDocDescartado) & ".pdf"))
                            Catch ex As Exception
                                M_Global.Log(ex)
                            End Try
                        End If
                    End If


                    ' These lines run whether or not the file moves succeeded, so the batch always
                    ' advances past a discarded document.
                    ImagenesRealizadas(Me.itImagenes) = True
                    itImgPasada += 1
                    ContinuarDocSiguiente()

                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ControFacturasPro.CmdDescartarsineliminar_Click", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub btnEliminarDoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminarDoc.Click
        Try

            ' IsNullOrEmpty treats Nothing and "" the same way, and this handler does not depend
            ' on sender, so the warning also appears when it is called with sender Nothing.
            If String.IsNullOrEmpty(cntrlEdImg.Imagen) Then
                MsgBox("No tiene abierto ningún documento que procesar.", MsgBoxStyle.Information, "Ningún Documento Abierto")
            Else
                If MsgBox("¿Está seguro de eliminar este Documento?" + ControlChars.Cr + "Se descartará el reconocimiento del Documento actual," + vbCrLf +
                                 " y se eliminará el archivo de imagen actual.",
                           MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2,
                           "¿Desea Eliminar este Documento ?") = MsgBoxResult.Yes Then

                    cntrlEdImg.IrA(1, True)

                    Try
                        'Me quito el fichero de en medio
                        cntrlEdImg.LiberarCurrentImagen()
                        ' The TIFF is deleted outright rather than moved, so unlike the skip
                        ' handler no copy is kept under Descartados.
                        File.Delete(ImagenesTIFF(itImagenes))
                    Catch ex As Exception
                        M_Global.Log(ex)
                    End Try

                    cntrlEdImg.LimpiarSalir()
                    If Not CertificadoPDF Is Nothing Then
                        If File.Exists(CertificadoPDF(itImagenes)) Then
                            Try
                                ' The certified PDF is deleted only if it still exists; a failed
                                ' delete is logged and does not stop the move to the next
                                ' document.
                                File.Delete(CertificadoPDF(itImagenes))
                            Catch ex As Exception
                                M_Global.Log(ex)
                            End Try
                        End If
                    End If

                    ImagenesRealizadas(Me.itImagenes) = True

                    itImgPasada += 1
                    ContinuarDocSiguiente()

                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ControFacturasPro.CmdDescartar_Click", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub btnMasEliminar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMasEliminar.Click
        Try


            ' Opens the context menu inside pnDerecha at the X of btnMasEliminar, just below the
            ' clicked button. A sender that is not a Button makes DirectCast throw, and that error
            ' is logged and shown.
            cnMenuEliminar.Show(pnDerecha, btnMasEliminar.Location.X, DirectCast(sender, Button).Location.Y + DirectCast(sender, Button).Size.Height)


        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub tsmnEliminarDocumentos_Click(sender As Object, e As EventArgs) Handles tsmnEliminarDocumentos.Click
        Try
            ' The reset below matches finalizarDigiAndOCR(True, True), except that this handler
            ' never starts the background sending of queued invoices.
            If MessageBox.Show("¿Realmente desea eliminar todos los documentos sin procesar del lote actual?", "Eliminar Documentos Sin Procesar", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then

                cntrlEdImg.LimpiarAnotaciones()
                cntrlEdImg.LimpiarSalir()

                cmbTipoDocumento.Items.Clear()
                cargarTiposDocumentos()

                'Eliminamos todos los ficheros de imagen.
                If Not ImagenesTIFF Is Nothing Then
                    ' Errors on individual files are swallowed so that one locked or missing file
                    ' does not stop the rest from being deleted.
                    For Each sImg As String In ImagenesTIFF
                        Try
                            File.Delete(sImg)
                        Catch
                        End Try
                    Next
                End If
                ' The array is dropped after the loop; CertificadoPDF is reset further down, after
                ' its own files are deleted.
                ImagenesTIFF = Nothing


                If Not CertificadoPDF Is Nothing Then
                    For Each sImg As String In CertificadoPDF
                        Try
                            File.Delete(sImg)
                        Catch
                        End Try
                    Next

                End If


                'Reestablecemos todos los botones sin imagen
                HabilitarControlesSinImagen(False)
                HabilitarControlesObtenerImagen(True)

                CertificadoPDF = Nothing
                ' itImagenes goes back to 0 so the next batch starts indexing ImagenesTIFF and
                ' CertificadoPDF from the first slot.
                itImagenes = 0
                bOCRCompletado = False
                bRegistrarPosOCR = False

                reColocarFacturaCertificada()

                btnDocSiguiente.Visible = False
                btnDocSiguiente.Enabled = False
                btnDocAnterior.Visible = False
                btnDocAnterior.Enabled = False
                ListaNegraProveedores = Nothing

                lbNumDocs.Visible = False
                numFacturaActual.Visible = False
                numFacturaTotal.Visible = False


                If Not Plantilla Is Nothing Then
                    rellenarlistaplantillas(True)
                End If

                If Not M_Global.obDatosFactura Is Nothing Then
                    M_Global.obDatosFactura = Nothing
                End If


            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub btnFinalizarLote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFinalizarLote.Click
        Try

            ' Nothing in this handler sets the flag to True, so both paths call
            ' finalizarDigiAndOCR(False), which resolves to finalizarDigiAndOCR(False, False).
            Dim bEliminarDemas As Boolean = False

            ' In Visual Basic, comparing a Nothing string with "" using = yields True, so this
            ' branch also covers an image that was never set.
            If cntrlEdImg.Imagen = "" Then
                MsgBox("No tiene abierto ningún documento que procesar", MsgBoxStyle.Information, "Ningún Documento Abierto")
                ' Because bEliminarDemas is False, the files are kept and the current image goes through
                ' LimpiarGuardarSalir instead of LimpiarSalir.
                finalizarDigiAndOCR(bEliminarDemas)
                Return
            End If

            If MessageBox.Show("¿Realmente desea finalizar el procesado de documentos?" & vbCrLf & vbCrLf &
                               "Se dejarán de procesar todos los Documentos pendientes.",
                               "DigiFactIn Finalizar Lote",
                             MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then

                ' The recognition result is cleared before the batch is finished and the viewer's
                ' OCR text is cleared after it, and only when the user confirms.
                DLLCOM.CUserFact.ResultadoFormRecognition = Nothing
                finalizarDigiAndOCR(bEliminarDemas)
                cntrlEdImg.ResultadoOCRCompleto = ""
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ControFacturasPro.CmdSalir_Click", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps every file on disk but closes the current image with LimpiarSalir instead of saving
    ''' it.
    ''' </summary>
    Private Sub finalizarDigiAndOCR()
        finalizarDigiAndOCR(False, True)
    End Sub

    ''' <summary>
    ''' One flag drives both decisions: True deletes all batch files and discards the current image,
    ''' and False keeps the files and saves the image through LimpiarGuardarSalir.
    ''' </summary>
    Private Sub finalizarDigiAndOCR(ByVal EliminarDemas As Boolean)
        finalizarDigiAndOCR(EliminarDemas, EliminarDemas)
    End Sub

    ''' <summary>
    ''' Eliminar decides whether the TIFF and PDF files are deleted from disk. EliminarActual
    ''' decides whether the viewer closes the current image with LimpiarSalir or
    ''' LimpiarGuardarSalir.
    ''' </summary>
    Private Sub finalizarDigiAndOCR(ByVal Eliminar As Boolean, ByVal EliminarActual As Boolean)
        cntrlEdImg.LimpiarAnotaciones()
        If EliminarActual Then
            cntrlEdImg.LimpiarSalir()
        Else
            cntrlEdImg.LimpiarGuardarSalir()
        End If

        cmbTipoDocumento.Items.Clear()
        cargarTiposDocumentos()

        Dim colConectores As ColItem

        'Eliminamos todos los ficheros de imagen.
        If Eliminar Then
            If Not ImagenesTIFF Is Nothing Then
                ' Errors on individual files are ignored so the loop always reaches every path in
                ' the array.
                For Each sImg As String In ImagenesTIFF
                    Try
                        File.Delete(sImg)
                    Catch
                    End Try
                Next
            End If
        End If
        ' The array is cleared whether or not its files were deleted, so kept files are no longer
        ' tracked by the form.
        ImagenesTIFF = Nothing

        If Eliminar Then
            If Not CertificadoPDF Is Nothing Then
                For Each sImg As String In CertificadoPDF
                    Try
                        File.Delete(sImg)
                    Catch
                    End Try
                Next
            End If
        End If

        'Reestablecemos todos los botones sin imagen
        HabilitarControlesSinImagen(False)
        HabilitarControlesObtenerImagen(True)

        CertificadoPDF = Nothing
        itImagenes = 0
        bOCRCompletado = False
        bRegistrarPosOCR = False

        reColocarFacturaCertificada()

        btnDocSiguiente.Visible = False
        btnDocSiguiente.Enabled = False
        btnDocAnterior.Visible = False
        btnDocAnterior.Enabled = False
        ListaNegraProveedores = Nothing

        lbNumDocs.Visible = False
        numFacturaActual.Visible = False
        numFacturaTotal.Visible = False

        If Not Plantilla Is Nothing Then
            rellenarlistaplantillas(True)
        End If

        If Not M_Global.obDatosFactura Is Nothing Then
            M_Global.obDatosFactura = Nothing
        End If

        ' colConectores is always new here, so its Count is 0 and ConectoresAsociados is always
        ' called to fill it.
        colConectores = New ColItem()
        If colConectores.Count = 0 Then
            DLLCOM.CUserFact.oGestorPlugins.ConectoresAsociados(colConectores)
        End If

        ' Invoices are sent at this point only when ExtenderPlugins is 1,
        ' EjecutarPluginsAlRegistrar is 0 and at least one connector was found. The invoice
        ' collections must also be present and factAEnviar must hold at least one item.
        If DLLCOM.CUserFact.m_Configuracion.ExtenderPlugins = 1 AndAlso DLLCOM.CUserFact.m_Configuracion.EjecutarPluginsAlRegistrar = 0 AndAlso Not colConectores Is Nothing AndAlso colConectores.Count > 0 Then
            If Not DLLCOM.CUserFact.m_Facturas Is Nothing AndAlso Not DLLCOM.CUserFact.factAEnviar Is Nothing AndAlso DLLCOM.CUserFact.factAEnviar.Count > 0 Then
                M_Global.IniciarEnvioBG(True, DLLCOM.CUserFact.factAEnviar)
                ' The queue is cleared right after sending starts, so the next batch does not send
                ' the same invoices again.
                DLLCOM.CUserFact.factAEnviar.Clear()
            End If
        End If
    End Sub


End Class
