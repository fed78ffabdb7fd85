' Reacts to marks drawn on cntrlEdImg by making sure a supplier, document type and OCR template
' exist, opening a dialog for each one that is missing. Once those exist, it asks which data type
' the mark holds and adds it to Plantilla as a zone, with extra format dialogs for number and date
' fields. It also runs two splitter buttons through MouseDown, MouseMove, MouseUp and MouseClick:
' the flags set on MouseDown and MouseMove keep a drag from also counting as a click. Other
' helpers take three named types out of the shared m_TiposDocumentos list and put them back, and
' keep rctPnZonas framing pnZonas. Form fields shared across these handlers include markeando,
' bContinuaMarcando, Plantilla, Proveedor and TipoDoc.
Imports System.Security.Principal


Imports TorneTra
Imports TiffImage

Imports System.Runtime.InteropServices

Imports ValneRo


Imports System.Type
Imports Microsoft.VisualBasic.PowerPacks
Imports ObmezaDocDigitizer

Partial Friend Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form

#Region "  ----------------- VARIABLES -----------------------  "



#End Region


#Region "  ------------------ EVENTOS SOBRE CRTRLEDIMG  ------------------- "
    ''' <summary>
    ''' Runs when cntrlEdImg raises MarcadaZona. It is a chain of guards: each missing prerequisite
    ''' (supplier, document type, template) is settled through a dialog, and cancelling usually
    ''' clears the annotations and returns, dropping the mark. The mark becomes a zone only once
    ''' Plantilla exists, is not Guardada and is not Terminada.
    ''' </summary>
    Private Sub MarcadaZonaOCR() Handles cntrlEdImg.MarcadaZona
        Try
            ' markeando stays True for the whole run. The Finally block resets it on every exit,
            ' including the early Exit Sub paths.
            markeando = True
            bContinuaMarcando = False


            ' With no supplier, the supplier editor opens and the method returns without turning
            ' the mark into a zone. bContinuaMarcando = True records that the mark was interrupted
            ' for this reason.
            If IsNothing(Proveedor) Then
                EditarProveedores(Nothing)
                bContinuaMarcando = True
                Exit Sub
            End If

            ' The chosen index is copied straight from the dialog's list into cmbTipoDocumento
            ' after reloading. It only picks the right type if both lists hold the types in the
            ' same order.
            If IsNothing(TipoDoc) Then
                Dim fTiposDocumentos As New FrmEdTiposDocumentos(True)
                fTiposDocumentos.lbTitulo.Text = My.Resources.Cadenas.SelectDocument

                If fTiposDocumentos.ShowDialog <> Windows.Forms.DialogResult.OK Then

                    cntrlEdImg.LimpiarAnotaciones()
                    Exit Sub

                End If
                cargarTiposDocumentos()
                cmbTipoDocumento.SelectedIndex = fTiposDocumentos.lstBTiposDocumentos.SelectedIndex

            End If

            ' A template counts as missing when there is none or it is PlantillaMinima.
            ' cargarPlantillas refills cmbPlantillas first, so the count test below sees the
            ' current items.
            If Plantilla Is Nothing OrElse Plantilla.PlantillaMinima Then
                cargarPlantillas()

                Dim NPlantilla As String
                ' With more than three combo items the user may pick an existing template or name
                ' a new one. With three or fewer, only a new name is asked for. For example, 4
                ' items opens FrmSelecPlantilla and 3 opens FrmInputBox.
                If cmbPlantillas.Items.Count > 3 Then
                    Dim fSelecPlantilla As New FrmSelecPlantilla(cntrlEdImg, Proveedor, TipoDoc)

                    If fSelecPlantilla.ShowDialog <> Windows.Forms.DialogResult.OK Then

                        cntrlEdImg.LimpiarAnotaciones()
                        Exit Sub
                    End If
                    ' Picking an existing template only selects it in the combo and returns, so
                    ' the mark is not added as a zone. markeando is cleared before the selection
                    ' changes, not only in Finally.
                    If fSelecPlantilla.lstBPlantillas.SelectedIndex > -1 Then
                        markeando = False
                        Dim P As DLLCOM.CPlantillaOCR
                        Try
                            ' P is typed as CPlantillaOCR, so an item of another type throws
                            ' InvalidCastException. The empty Catch swallows it and ends the
                            ' search with nothing selected.
                            For Each P In cmbPlantillas.Items
                                If P.Nombre = fSelecPlantilla.lstBPlantillas.Text Then
                                    cmbPlantillas.SelectedItem = P
                                    Exit For
                                End If
                            Next
                        Catch
                        End Try
                        Exit Sub
                    Else
                        ' If the user neither selects a template nor types a new name, a warning
                        ' is shown, the mark is cleared and nothing is created.
                        If (String.IsNullOrEmpty(fSelecPlantilla.TxtNuevaPla.Text)) Then
                            MessageBox.Show("No ha seleccionado ninguna plantilla, " & vbCrLf & "ni ha introducido el nombre de una nueva plantilla. " & vbCrLf & vbCrLf & "Por favor seleccione una plantilla o añada una nueva", "DigiFactIn - Plantillas", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                            cntrlEdImg.LimpiarAnotaciones()
                            Exit Sub
                        Else
                            NPlantilla = fSelecPlantilla.TxtNuevaPla.Text
                        End If
                    End If
                Else
                    Dim fInput As New FrmInputBox(My.Resources.Cadenas.TextoPlantillas, My.Resources.Cadenas.TituloPlantilas)
                    ' The proposed name is TipoDoc.Tipo, an underscore and the four-digit current
                    ' year. For example, Tipo "X" gives "X_" followed by the year.
                    fInput.txtEntrada.Text = TipoDoc.Tipo & "_" & Now.Year
                    If fInput.ShowDialog <> Windows.Forms.DialogResult.OK Then

                        ' Here an exception from clearing annotations is swallowed. On the other
                        ' cancel paths it would leave the handler through the outer Try/Finally.
                        Try
                            cntrlEdImg.LimpiarAnotaciones()
                        Catch
                        End Try

                        Exit Sub
                    End If
                    NPlantilla = fInput.txtEntrada.Text

                End If

                ' NPlantilla has been assigned on every path that reaches this point, because
                ' every other branch exits. The new template is bound to cntrlEdImg with the
                ' chosen name, type and supplier, and AsignarPlantilla installs it.
                If Plantilla Is Nothing OrElse Plantilla.PlantillaMinima Then
                    Dim P As New DLLCOM.CPlantillaOCR(cntrlEdImg, NPlantilla, TipoDoc, Proveedor)
                    AsignarPlantilla(P)

                End If
                ' A template already marked Guardada takes no new zone from this mark. The
                ' annotations are cleared and the combo entry with the same Nombre is selected
                ' instead. Any casting error in that search is ignored.
                If Plantilla.Guardada Then

                    cntrlEdImg.LimpiarAnotaciones()
                    Try
                        Dim P As DLLCOM.CPlantillaOCR
                        For Each P In cmbPlantillas.Items
                            If P.Nombre = Plantilla.Nombre Then
                                cmbPlantillas.SelectedItem = P
                                Exit For
                            End If
                        Next
                    Catch
                    End Try
                    Exit Sub
                Else
                    ' An unsaved template is inserted at index 0 and selected, so it shows first
                    ' in cmbPlantillas.
                    cmbPlantillas.Items.Insert(0, Plantilla)
                    cmbPlantillas.SelectedIndex = 0

                End If
            End If


            ' Only a template that is not Terminada takes new zones. A finished one skips straight
            ' to HabilitarOCR and leaves the mark as drawn.
            If Not Plantilla.Terminada Then
                Dim f As New FrmSelecZonas(Plantilla)

                ' Cancelling the zone-type dialog deletes only the last OCR mark (UltimaMarcaOCR),
                ' so earlier marks stay.
                If f.ShowDialog <> Windows.Forms.DialogResult.OK Then
                    cntrlEdImg.BorrarMarcaOCR(cntrlEdImg.UltimaMarcaOCR())
                Else
                    ' OrElse short-circuits. An Item, or a CTipoDato other than Conceptos, goes
                    ' ahead directly. The warning box appears only when both tests fail, and its
                    ' default button is Cancel (Button2), so only an explicit OK adds the zone.
                    If TypeOf f.TipoDatoSeleccionado Is [Item] OrElse (TypeOf f.TipoDatoSeleccionado Is DLLCOM.CTipoDato AndAlso DirectCast(f.TipoDatoSeleccionado, DLLCOM.CTipoDato).idTipoDato <> DLLCOM.CDatoFactura.ETipoDato.Conceptos) OrElse MessageBox.Show("Los campos conceptos se marcan como los últimos de la plantilla" + vbCrLf + vbCrLf + "Si ya ha marcado todos los demás campos de la plantilla, " + vbCrLf + "puede continuar marcando los distintos campos conceptos" + vbCrLf + vbCrLf + "si no es así pulse cancelar para marcar todos los demás campos antes", "DigiFactIn", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.OK Then
                        Try
                            ' The mark number and current page are read before AddZona, so the
                            ' zone points at the mark just drawn and at the page it is on.
                            Dim nMarcaOCR As Short = cntrlEdImg.UltimaMarcaOCR
                            Dim nPagina As Integer = cntrlEdImg.PaginaActual
                            ' An Item carries the CTipoDato in Valor(0) and the CTipoIva in
                            ' Valor(1), and uses the AddZona overload that takes the VAT type. No
                            ' format dialog follows for these zones.
                            If TypeOf f.TipoDatoSeleccionado Is [Item] Then
                                Dim Iva As DLLCOM.CTipoIva = CType(CType(f.TipoDatoSeleccionado, Item).Valor(1), DLLCOM.CTipoIva)
                                Dim td As DLLCOM.CTipoDato = CType(CType(f.TipoDatoSeleccionado, Item).Valor(0), DLLCOM.CTipoDato)
                                Plantilla.AddZona(CZona.ETipoZona.ZonaOCR, td, Iva, nMarcaOCR, nPagina)
                            Else
                                Dim z As CZona = Plantilla.AddZona(CZona.ETipoZona.ZonaOCR, CType(f.TipoDatoSeleccionado, DLLCOM.CTipoDato), nMarcaOCR, nPagina)
                                ' For Numero zones, unless VersionNotasDeDespacho is set, the
                                ' supplier's FactFormatoNumero is copied into the new field when
                                ' it is non-empty and some zone titled "Nº Doc." has an empty
                                ' value. FrmFormato then opens to edit that format.
                                If (z.Dato.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.Numero) Then
                                    If EstadoLicencia.VersionNotasDeDespacho = False Then
                                        'TENEMOS PRIMERO QUE BUSCAR SI SE HA PUESTO YA EL NUMERO DE FACTURA PARA PONER EL MISMO FORMATO
                                        If z.Plantilla.Proveedor.FactFormatoNumero <> "" Then
                                            For Each zon As CZona In z.Plantilla.Zonas
                                                ' And and Or evaluate both sides, but the inner
                                                ' AndAlso keeps ToString from running on a Nothing
                                                ' Valor.
                                                If zon.Dato.Tipo.Texto = "Nº Doc." And (IsNothing(zon.Dato.Valor) Or (Not IsNothing(zon.Dato.Valor) AndAlso zon.Dato.Valor.ToString = "")) Then
                                                    z.Dato.m_Formato = z.Plantilla.Proveedor.FactFormatoNumero
                                                    Exit For
                                                End If
                                            Next
                                        End If


                                        ' The dialog works directly on z.Dato and its result is
                                        ' not checked, so any edits it makes are kept even on
                                        ' cancel.
                                        Dim f1 As New FrmFormato(z.Dato)
                                        f1.ShowDialog()
                                    End If
                                ElseIf (z.Dato.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.Fecha) Then
                                    ' For Fecha zones the format starts as the field's current
                                    ' Formato. It may be replaced by the supplier's
                                    ' FactFormatoFecha under the same empty-value rule, using
                                    ' zones titled "Fecha".
                                    Dim fechaFormato As String = z.Dato.Formato
                                    If EstadoLicencia.VersionNotasDeDespacho = False Then
                                        'TENEMOS PRIMERO QUE BUSCAR SI SE HA PUESTO YA LA FECHA PARA PONER EL MISMO FORMATO
                                        If z.Plantilla.Proveedor.FactFormatoFecha <> "" Then
                                            For Each zon As CZona In z.Plantilla.Zonas
                                                If zon.Dato.Tipo.Texto = "Fecha" And (IsNothing(zon.Dato.Valor) Or (Not IsNothing(zon.Dato.Valor) AndAlso zon.Dato.Valor.ToString = "")) Then
                                                    fechaFormato = z.Plantilla.Proveedor.FactFormatoFecha
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                        Dim f1 As New FrmFormatoFecha(fechaFormato)
                                        f1.ShowDialog()
                                        ' formatoFecha is written back whatever button closes
                                        ' FrmFormatoFecha. Under VersionNotasDeDespacho the date
                                        ' format is left untouched.
                                        z.Dato.m_Formato = f1.formatoFecha

                                    End If
                                End If
                            End If

                            ' btnOCR is enabled only after the zone is added without error.
                            ' Exceptions are logged and leave the button's state as it was.
                            btnOCR.Enabled = True
                        Catch ex As Exception
                            Log(ex)
                        End Try
                    Else
                        ' Declining the Conceptos warning removes the last mark, so the user can
                        ' mark other fields first.
                        cntrlEdImg.BorrarMarcaOCR(cntrlEdImg.UltimaMarcaOCR())
                    End If
                End If
                f.Dispose()
            End If
            ' Reached by every path that does not return early, including a finished template and
            ' a cancelled zone dialog.
            cntrlEdImg.HabilitarOCR()


        Finally
            ' Resetting the flag is wrapped so a failure here is logged instead of escaping the
            ' handler.
            Try
                markeando = False
            Catch ex As Exception
                Log(ex)
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Handles CreadaZona with the same prerequisite and zone-adding flow as MarcadaZonaOCR. The
    ''' differences: the zone-type dialog is not disposed here, and Plantilla.Guardada is set to
    ''' False after HabilitarOCR.
    ''' </summary>
    Private Sub CreadaZonaOCR() Handles cntrlEdImg.CreadaZona

        Try
            markeando = True
            bContinuaMarcando = False

            If IsNothing(Proveedor) Then
                EditarProveedores(Nothing)
                bContinuaMarcando = True
                Exit Sub
            End If


            If IsNothing(TipoDoc) Then
                Dim fTiposDocumentos As New FrmEdTiposDocumentos(True)
                fTiposDocumentos.lbTitulo.Text = My.Resources.Cadenas.SelectDocument

                If fTiposDocumentos.ShowDialog <> Windows.Forms.DialogResult.OK Then

                    cntrlEdImg.LimpiarAnotaciones()
                    Exit Sub

                End If
                cargarTiposDocumentos()
                cmbTipoDocumento.SelectedIndex = fTiposDocumentos.lstBTiposDocumentos.SelectedIndex

            End If

            If Plantilla Is Nothing OrElse Plantilla.PlantillaMinima Then
                cargarPlantillas()

                Dim NPlantilla As String
                If cmbPlantillas.Items.Count > 3 Then
                    Dim fSelecPlantilla As New FrmSelecPlantilla(cntrlEdImg, Proveedor, TipoDoc)

                    If fSelecPlantilla.ShowDialog <> Windows.Forms.DialogResult.OK Then

                        cntrlEdImg.LimpiarAnotaciones()
                        Exit Sub
                    End If
                    If fSelecPlantilla.lstBPlantillas.SelectedIndex > -1 Then
                        markeando = False
                        Dim P As DLLCOM.CPlantillaOCR
                        Try
                            ' As in MarcadaZonaOCR, a non-template item throws here and the empty
                            ' Catch ends the search silently.
                            For Each P In cmbPlantillas.Items
                                If P.Nombre = fSelecPlantilla.lstBPlantillas.Text Then
                                    cmbPlantillas.SelectedItem = P
                                    Exit For
                                End If
                            Next
                        Catch
                        End Try
                        Exit Sub
                    Else
                        If (String.IsNullOrEmpty(fSelecPlantilla.TxtNuevaPla.Text)) Then
                            MessageBox.Show("No ha seleccionado ninguna plantilla, " & vbCrLf & "ni ha introducido el nombre de una nueva plantilla. " & vbCrLf & vbCrLf & "Por favor seleccione una plantilla o añada una nueva", "DigiFactIn - Plantillas", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                            cntrlEdImg.LimpiarAnotaciones()
                            Exit Sub
                        Else
                            NPlantilla = fSelecPlantilla.TxtNuevaPla.Text
                        End If
                    End If
                Else
                    Dim fInput As New FrmInputBox(My.Resources.Cadenas.TextoPlantillas, My.Resources.Cadenas.TituloPlantilas)
                    fInput.txtEntrada.Text = TipoDoc.Tipo & "_" & Now.Year
                    If fInput.ShowDialog <> Windows.Forms.DialogResult.OK Then

                        Try
                            cntrlEdImg.LimpiarAnotaciones()
                        Catch
                        End Try

                        Exit Sub
                    End If
                    NPlantilla = fInput.txtEntrada.Text


                End If

                If Plantilla Is Nothing OrElse Plantilla.PlantillaMinima Then
                    Dim P As New DLLCOM.CPlantillaOCR(cntrlEdImg, NPlantilla, TipoDoc, Proveedor)
                    AsignarPlantilla(P)

                End If


                If Plantilla.Guardada Then

                    cntrlEdImg.LimpiarAnotaciones()
                    Try
                        Dim P As DLLCOM.CPlantillaOCR
                        For Each P In cmbPlantillas.Items
                            If P.Nombre = Plantilla.Nombre Then
                                cmbPlantillas.SelectedItem = P
                                Exit For
                            End If
                        Next
                    Catch
                    End Try
                    Exit Sub
                Else
                    cmbPlantillas.Items.Insert(0, Plantilla)
                    cmbPlantillas.SelectedIndex = 0

                End If
            End If


            If Not Plantilla.Terminada Then
                Dim f As New FrmSelecZonas(Plantilla)

                If f.ShowDialog <> Windows.Forms.DialogResult.OK Then
                    cntrlEdImg.BorrarMarcaOCR(cntrlEdImg.UltimaMarcaOCR())
                Else
                    ' The same short-circuit applies: only a Conceptos selection, or one that is
                    ' neither Item nor CTipoDato, triggers the confirmation box.
                    If TypeOf f.TipoDatoSeleccionado Is [Item] OrElse (TypeOf f.TipoDatoSeleccionado Is DLLCOM.CTipoDato AndAlso DirectCast(f.TipoDatoSeleccionado, DLLCOM.CTipoDato).idTipoDato <> DLLCOM.CDatoFactura.ETipoDato.Conceptos) OrElse MessageBox.Show("Los campos conceptos se marcan como los últimos de la plantilla" + vbCrLf + vbCrLf + "Si ya ha marcado todos los demás campos de la plantilla, " + vbCrLf + "puede continuar marcando los distintos campos conceptos" + vbCrLf + vbCrLf + "si no es así pulse cancelar para marcar todos los demás campos antes", "DigiFactIn", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.OK Then
                        Try
                            Dim nMarcaOCR As Short = cntrlEdImg.UltimaMarcaOCR
                            Dim nPagina As Integer = cntrlEdImg.PaginaActual
                            If TypeOf f.TipoDatoSeleccionado Is [Item] Then
                                Dim Iva As DLLCOM.CTipoIva = CType(CType(f.TipoDatoSeleccionado, Item).Valor(1), DLLCOM.CTipoIva)
                                Dim td As DLLCOM.CTipoDato = CType(CType(f.TipoDatoSeleccionado, Item).Valor(0), DLLCOM.CTipoDato)
                                Plantilla.AddZona(CZona.ETipoZona.ZonaOCR, td, Iva, nMarcaOCR, nPagina)
                            Else
                                Dim z As CZona = Plantilla.AddZona(CZona.ETipoZona.ZonaOCR, CType(f.TipoDatoSeleccionado, DLLCOM.CTipoDato), nMarcaOCR, nPagina)
                                If (z.Dato.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.Numero) Then
                                    If EstadoLicencia.VersionNotasDeDespacho = False Then
                                        'TENEMOS PRIMERO QUE BUSCAR SI SE HA PUESTO YA EL NUMERO DE FACTURA PARA PONER EL MISMO FORMATO
                                        If z.Plantilla.Proveedor.FactFormatoNumero <> "" Then
                                            For Each zon As CZona In z.Plantilla.Zonas
                                                If zon.Dato.Tipo.Texto = "Nº Doc." And (IsNothing(zon.Dato.Valor) Or (Not IsNothing(zon.Dato.Valor) AndAlso zon.Dato.Valor.ToString = "")) Then
                                                    z.Dato.m_Formato = z.Plantilla.Proveedor.FactFormatoNumero
                                                    Exit For
                                                End If
                                            Next
                                        End If


                                        Dim f1 As New FrmFormato(z.Dato)
                                        f1.ShowDialog()
                                    End If
                                ElseIf (z.Dato.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.Fecha) Then
                                    Dim fechaFormato As String = z.Dato.Formato
                                    If EstadoLicencia.VersionNotasDeDespacho = False Then
                                        'TENEMOS PRIMERO QUE BUSCAR SI SE HA PUESTO YA LA FECHA PARA PONER EL MISMO FORMATO
                                        If z.Plantilla.Proveedor.FactFormatoFecha <> "" Then
                                            For Each zon As CZona In z.Plantilla.Zonas
                                                If zon.Dato.Tipo.Texto = "Fecha" And (IsNothing(zon.Dato.Valor) Or (Not IsNothing(zon.Dato.Valor) AndAlso zon.Dato.Valor.ToString = "")) Then
                                                    fechaFormato = z.Plantilla.Proveedor.FactFormatoFecha
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                        Dim f1 As New FrmFormatoFecha(fechaFormato)
                                        f1.ShowDialog()
                                        z.Dato.m_Formato = f1.formatoFecha

                                    End If
                                End If
                            End If

                            btnOCR.Enabled = True
                        Catch ex As Exception
                            Log(ex)
                        End Try
                    Else
                        cntrlEdImg.BorrarMarcaOCR(cntrlEdImg.UltimaMarcaOCR())
                    End If
                End If
            End If

            cntrlEdImg.HabilitarOCR()
            ' Runs only when no early exit happened, including when the template is Terminada and
            ' no zone was added. It flags the template as unsaved after a created mark.
            Plantilla.Guardada = False

        Finally
            Try
                markeando = False
            Catch ex As Exception
                Log(ex)
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Moves MarcadaZonaOCR onto the thread that owns cntrlEdImg. From another thread, Invoke calls
    ''' this same method back through the _generico delegate and blocks until it finishes. On the
    ''' owner thread InvokeRequired is False, so MarcadaZonaOCR runs directly.
    ''' </summary>
    Private Sub _marcadaZonaOCR_()
        If cntrlEdImg.InvokeRequired Then
            Dim d As New _generico(AddressOf _marcadaZonaOCR_)
            cntrlEdImg.Invoke(d)
        Else
            MarcadaZonaOCR()
        End If
    End Sub

    ''' <summary>
    ''' A click toggles the info panel. At width 0 it restores C_Tamaño_Info with the button at
    ''' C_Tope_Info; otherwise it collapses rtBInfo and bordeInfo to 0 and moves the button to
    ''' rtBInfo.Left. It is skipped when a drag has moved the bar since MouseDown.
    ''' </summary>
    Private Sub btnDesplazamiento_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseClick
        If Not bYaDesplazado Then
            If rtBInfo.Width = 0 Then
                btnDesplazamiento.Left = C_Tope_Info
                rtBInfo.Width = C_Tamaño_Info
                bordeInfo.Width = C_Tamaño_BordeInfo
            Else

                rtBInfo.Width = 0

                bordeInfo.Width = 0
                btnDesplazamiento.Left = rtBInfo.Left
            End If
            ' pnDisplay moves to just right of the button and its width changes by the opposite
            ' amount, so its right edge stays put. For example, if Left goes from 300 to 250,
            ' RstAncho is 50 and Width grows by 50.
            Dim RstAncho As Integer = pnDisplay.Left
            pnDisplay.Left = btnDesplazamiento.Left + btnDesplazamiento.Width

            RstAncho = RstAncho - pnDisplay.Left
            pnDisplay.Width += RstAncho
        End If
    End Sub


    ''' <summary>
    ''' While dragging, the cursor's screen X minus the form's Location.X gives a position measured
    ''' from the form's outer left edge. The bar moves only while that position lies between
    ''' rtBInfo.Left and C_Tope_Info.
    ''' </summary>
    Private Sub btnDesplazamiento_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseMove
        If bDesplazarBarra Then
            Dim PosX As Integer = Windows.Forms.Cursor.Position.X

            If PosX - Me.Location.X < C_Tope_Info AndAlso Not PosX - Me.Location.X < rtBInfo.Left Then
                btnDesplazamiento.Left = PosX - Me.Location.X
                ' The info panel shrinks by the distance the button sits left of C_Tope_Info. For
                ' example, 40 px left gives rtBInfo.Width = C_Tamaño_Info − 40, and bordeInfo
                ' shrinks by the same 40.
                Dim Desplazamiento As Integer = C_Tope_Info - btnDesplazamiento.Left
                rtBInfo.Width = C_Tamaño_Info - Desplazamiento
                bordeInfo.Width = C_Tamaño_BordeInfo - Desplazamiento

                Dim RstAncho As Integer = pnDisplay.Left
                pnDisplay.Left = btnDesplazamiento.Left + btnDesplazamiento.Width

                RstAncho = RstAncho - pnDisplay.Left
                pnDisplay.Width += RstAncho

                ' Set so the MouseClick that follows this drag does not also toggle the panel.
                bYaDesplazado = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' MouseDown clears the drag-happened flag and starts tracking. MouseUp stops tracking, and
    ''' MouseClick then checks bYaDesplazado.
    ''' </summary>
    Private Sub btnDesplazamiento_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseDown
        bYaDesplazado = False
        bDesplazarBarra = True
    End Sub

    Private Sub btnDesplazamiento_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseUp
        bDesplazarBarra = False

    End Sub


    ''' <summary>
    ''' A click only collapses pnDerecha to C_MinimoTamañoPnDerecha, keeping its right edge fixed;
    ''' widening it needs a drag. For example, width 300 and minimum 100 shift Left by 200 and set
    ''' Width to 100.
    ''' </summary>
    Private Sub btnDesplazamiento1_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento1.MouseClick
        If Not bYaDesplazado1 Then
            If pnDerecha.Width > C_MinimoTamañoPnDerecha Then 'Colapsar panel

                pnDerecha.Left += pnDerecha.Width - C_MinimoTamañoPnDerecha
                pnDerecha.Width = C_MinimoTamañoPnDerecha

                Dim posAnteriorBoton As Integer = btnDesplazamiento1.Left
                ' The button sits 7 px left of the collapsed panel, and pnDisplay widens by
                ' exactly how far the button moved.
                btnDesplazamiento1.Left = pnDerecha.Left - 7

                pnDisplay.Width += btnDesplazamiento1.Left - posAnteriorBoton

            End If
        End If
    End Sub

    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over this frequently fired handler. The drag is
    ''' accepted only when the space right of the cursor exceeds the panel minimum, the panel plus
    ''' the gap is at least that minimum, and the cursor is more than 200 px right of
    ''' pnDisplay.Left.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub btnDesplazamiento1_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento1.MouseMove
        If bDesplazarbarra1 Then

            Dim PosX As Integer = Windows.Forms.Cursor.Position.X
            If Me.Width - (PosX - Me.Location.X) > C_MinimoTamañoPnDerecha Then
                If pnDerecha.Width + (Me.Width - (btnDesplazamiento1.Left + btnDesplazamiento1.Width)) >= C_MinimoTamañoPnDerecha Then
                    ' This keeps pnDisplay wider than 200 px, because its width becomes the
                    ' button's Left minus pnDisplay.Left.
                    If PosX - Me.Location.X - pnDisplay.Left > 200 Then
                        btnDesplazamiento1.Left = PosX - Me.Location.X
                        pnDisplay.Width = btnDesplazamiento1.Left - pnDisplay.Left

                        pnDerecha.Left = btnDesplazamiento1.Left + btnDesplazamiento1.Width
                        ' pnDerecha fills from just right of the button to 10 px short of the form
                        ' width. For example, form width 1000 with the button ending at 700 gives
                        ' Width 290.
                        pnDerecha.Width = Me.Width - 10 - (btnDesplazamiento1.Left + btnDesplazamiento1.Width)

                        bYaDesplazado1 = True
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub btnDesplazamiento1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento1.MouseDown
        bYaDesplazado1 = False
        bDesplazarbarra1 = True

    End Sub

    ''' <summary>
    ''' Errors from deselecting the combos are ignored so the drag flag is always cleared
    ''' afterwards.
    ''' </summary>
    Private Sub btnDesplazamiento1_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento1.MouseUp

        Try
            M_Utilidades.DeseleccionarCombos(Me)
        Catch

        End Try
        bDesplazarbarra1 = False

    End Sub
    ''' <summary>
    ''' Takes three named document types out of both cmbTipoDocumento and the shared
    ''' m_TiposDocumentos. If the current TipoDoc is one of them, the combo first falls back to
    ''' index 0. One Try covers all three, so an exception on one silently skips the ones after it.
    ''' </summary>
    Private Sub quitarFacturaCertificada()
        Try
            Dim Ft As DLLCOM.CTipoDocumento = DLLCOM.CUserFact.m_TiposDocumentos.Item("Factura Certificada")
            If Ft IsNot Nothing Then
                ' Is compares references, so the reset happens only when TipoDoc is the very
                ' instance held in the collection.
                If TipoDoc IsNot Nothing AndAlso TipoDoc Is Ft Then
                    cmbTipoDocumento.SelectedText = ""
                    cmbTipoDocumento.SelectedIndex = 0
                End If
                cmbTipoDocumento.Items.Remove(Ft)
                DLLCOM.CUserFact.m_TiposDocumentos.Remove(Ft)
            End If

            Ft = DLLCOM.CUserFact.m_TiposDocumentos.Item("Nota de Gasto Certificada")
            If Ft IsNot Nothing Then
                If TipoDoc IsNot Nothing AndAlso TipoDoc Is Ft Then
                    cmbTipoDocumento.SelectedText = ""
                    cmbTipoDocumento.SelectedIndex = 0
                End If
                cmbTipoDocumento.Items.Remove(Ft)
                DLLCOM.CUserFact.m_TiposDocumentos.Remove(Ft)
            End If

            Dim F As DLLCOM.CTipoDocumento = DLLCOM.CUserFact.m_TiposDocumentos.Item("Factura Electrónica")
            If F IsNot Nothing Then
                If TipoDoc IsNot Nothing AndAlso TipoDoc Is F Then
                    cmbTipoDocumento.SelectedText = ""
                    cmbTipoDocumento.SelectedIndex = 0
                End If
                cmbTipoDocumento.Items.Remove(F)
                DLLCOM.CUserFact.m_TiposDocumentos.Remove(F)
            End If
        Catch

        End Try

    End Sub
    ''' <summary>
    ''' Adds back, as new CTipoDocumento instances, any of the three named types missing from
    ''' m_TiposDocumentos. cargarTiposDocumentos then refreshes the combo. A type already present is
    ''' left as is, so repeated calls add no duplicates by name.
    ''' </summary>
    Private Sub reColocarFacturaCertificada()
        If DLLCOM.CUserFact.m_TiposDocumentos.Contains("Factura Certificada") = False Then
            DLLCOM.CUserFact.m_TiposDocumentos.Add(New DLLCOM.CTipoDocumento("Factura Certificada"))
        End If
        If DLLCOM.CUserFact.m_TiposDocumentos.Contains("Nota de Gasto Certificada") = False Then
            DLLCOM.CUserFact.m_TiposDocumentos.Add(New DLLCOM.CTipoDocumento("Nota de Gasto Certificada"))
        End If
        If DLLCOM.CUserFact.m_TiposDocumentos.Contains("Factura Electrónica") = False Then
            DLLCOM.CUserFact.m_TiposDocumentos.Add(New DLLCOM.CTipoDocumento("Factura Electrónica"))
        End If
        cargarTiposDocumentos()
    End Sub


#End Region

    ''' <summary>
    ''' Keeps rctPnZonas one pixel outside pnZonas on every side: the origin is shifted by −1 and
    ''' the size grown by 2. It runs only on size changes, so moving pnZonas alone does not update
    ''' the frame.
    ''' </summary>
    Private Sub pnZonas_SizeChanged(sender As Object, e As EventArgs) Handles pnZonas.SizeChanged
        rctPnZonas.Left = pnZonas.Left - 1
        rctPnZonas.Width = pnZonas.Width + 2
        rctPnZonas.Top = pnZonas.Top - 1
        rctPnZonas.Height = pnZonas.Height + 2

    End Sub
End Class
