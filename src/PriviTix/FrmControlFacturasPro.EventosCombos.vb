' Drives the document-type, template and supplier combo boxes of the invoice control form, and
' loads the tax rates for an invoice data object from the configuration and the supplier's flags.
' Each combo's TextChanged handler sends empty text to its LostFocus handler. LostFocus either
' reselects the current object when the typed text matches it, offers to register unmatched text,
' or clears the form state for that combo. The handlers share the form state TipoDoc, Proveedor
' and Plantilla, and the guards markeando, bEditandoProveedor and RecargarPlantillaCambioProvedor.
' Picking a supplier by name selects the same supplier in the NIF combo, and picking one by NIF
' selects it in the name combo. Once both a document type and a supplier are set, the template
' list is refilled through rellenarlistaplantillas.
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Xml.Serialization
Imports BelraFen
Imports Com.Ntntw.EditImageControl
Imports TorneTra
Imports ObneRel
Imports System.Media
Imports System.Security.Permissions
Imports System.Net.Mime.MediaTypeNames
Imports System.Drawing
Imports System.Runtime.InteropServices

Imports PriviTix.DatosAInterpretar
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports PriviTix.DLLCOM
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Imports FenbeNia
Imports System.Diagnostics.Eventing
Imports System.Security.Cryptography


Partial Friend Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Sets the General, Reducido and SuperReducido rates, the exempt-base flag and the withholding
    ''' rate on objetoDatosFactura, then calls ProcesarMonedas. A supplier whose four Fact flags are
    ''' all 0 only gets the General rate set. Otherwise each rate flagged 1 gets its configured
    ''' value and each unflagged rate is set to 0.
    ''' </summary>
    Private Sub LeerImportes(ByRef objetoDatosFactura As clsDatosFacturas, Prov As CProveedor)

        Dim fechaTipoIva As Date = #1/1/1900#

        ' With a current year configured, rates are read with Valor at day 1 of the current month,
        ' or of month 1 when MesCurso is not positive. For example, year Y with MesCurso 7 reads
        ' rates at day 1 of month 7 of Y.
        If CUserFact.m_Configuracion.AnyoCurso > 0 Then
            If CUserFact.m_Configuracion.MesCurso > 0 Then
                fechaTipoIva = New Date(CUserFact.m_Configuracion.AnyoCurso, CUserFact.m_Configuracion.MesCurso, 1)
            Else
                fechaTipoIva = New Date(CUserFact.m_Configuracion.AnyoCurso, 1, 1)
            End If

            ' All configured types are visited, and the first branch that matches wins for each
            ' entry. If the list holds the same Tipo twice, the later entry overwrites the earlier
            ' one. Tipo is compared exactly and case-sensitively against the three names.
            For Each tipoIva As CTipoIva In CUserFact.m_Configuracion.TiposIVA
                ' En caso de que no sea un proveedor específico, cogemos el Iva General
                If Prov.FactIvaGeneral = 0 AndAlso Prov.FactIvaReducido = 0 AndAlso Prov.FactIvaSuperReducido = 0 AndAlso Prov.FactBaseExenta = 0 Then
                    If tipoIva.Tipo = "General" Then
                        objetoDatosFactura.cteTipoIVAGeneral = tipoIva.Valor(fechaTipoIva)
                        ' Stops at the first General entry, so the Reducido and SuperReducido
                        ' fields keep whatever values they already held.
                        Exit For
                    End If
                Else
                    ' Example: a supplier with only FactIvaReducido = 1 gets General = 0 from the
                    ' ElseIf below, Reducido = its configured rate, and SuperReducido = 0.
                    If tipoIva.Tipo = "General" AndAlso Prov.FactIvaGeneral = 1 Then
                        objetoDatosFactura.cteTipoIVAGeneral = tipoIva.Valor(fechaTipoIva)
                    ElseIf tipoIva.Tipo = "Reducido" AndAlso Prov.FactIvaReducido = 1 Then
                        objetoDatosFactura.cteTipoIVAReducido = tipoIva.Valor(fechaTipoIva)
                    ElseIf tipoIva.Tipo = "SuperReducido" AndAlso Prov.FactIvaSuperReducido = 1 Then
                        objetoDatosFactura.cteTipoIVASuperReducido = tipoIva.Valor(fechaTipoIva)
                        ' En caso de que un proveedor específico solo tenga un Iva, ponemos el resto a cero
                    ElseIf tipoIva.Tipo = "General" Then
                        objetoDatosFactura.cteTipoIVAGeneral = 0
                    ElseIf tipoIva.Tipo = "Reducido" Then
                        objetoDatosFactura.cteTipoIVAReducido = 0
                    ElseIf tipoIva.Tipo = "SuperReducido" Then
                        objetoDatosFactura.cteTipoIVASuperReducido = 0
                    End If
                End If
            Next

        Else
            ' En este caso no hay año en curso, sin embargo hay que tomar los tipos IVA para las facturas que no
            ' tienen fecha
            If CUserFact.m_Configuracion.TiposIVA IsNot Nothing Then
                ' Uses the same selection rules as the dated branch above, but reads ValorActual
                ' because there is no reference date.
                For Each tipoIva As CTipoIva In CUserFact.m_Configuracion.TiposIVA
                    ' En caso de que no sea un proveedor específico, cogemos el Iva General
                    If Prov.FactIvaGeneral = 0 AndAlso Prov.FactIvaReducido = 0 AndAlso Prov.FactIvaSuperReducido = 0 AndAlso Prov.FactBaseExenta = 0 Then
                        If tipoIva.Tipo = "General" Then
                            objetoDatosFactura.cteTipoIVAGeneral = tipoIva.ValorActual
                            Exit For
                        End If
                    Else
                        If tipoIva.Tipo = "General" AndAlso Prov.FactIvaGeneral = 1 Then
                            objetoDatosFactura.cteTipoIVAGeneral = tipoIva.ValorActual
                        ElseIf tipoIva.Tipo = "Reducido" AndAlso Prov.FactIvaReducido = 1 Then
                            objetoDatosFactura.cteTipoIVAReducido = tipoIva.ValorActual
                        ElseIf tipoIva.Tipo = "SuperReducido" AndAlso Prov.FactIvaSuperReducido = 1 Then
                            objetoDatosFactura.cteTipoIVASuperReducido = tipoIva.ValorActual
                            ' En caso de que un proveedor específico solo tenga un Iva, ponemos el resto a cero
                        ElseIf tipoIva.Tipo = "General" Then
                            objetoDatosFactura.cteTipoIVAGeneral = 0
                        ElseIf tipoIva.Tipo = "Reducido" Then
                            objetoDatosFactura.cteTipoIVAReducido = 0
                        ElseIf tipoIva.Tipo = "SuperReducido" Then
                            objetoDatosFactura.cteTipoIVASuperReducido = 0

                        ElseIf CUserFact.m_Configuracion.SeleccionTipoImpuestos = "IGIC" Then
                            objetoDatosFactura.cteTipoIVASuperReducido = 0
                            objetoDatosFactura.cteTipoIVAReducido = 0
                        End If
                    End If
                Next
            End If
        End If


        ' Any non-zero FactBaseExenta marks the invoice as having an exempt base.
        If Prov.FactBaseExenta = 0 Then
            objetoDatosFactura.FacturaConBaseExenta = False
        Else
            objetoDatosFactura.FacturaConBaseExenta = True
        End If

        ' Withholding needs FactRetencion to be exactly 1. Any other value, including other
        ' non-zero ones, gives a rate of 0.
        If Prov.FactRetencion = 1 Then
            objetoDatosFactura.cteTipoRetencion = Prov.FactPorcentajeRetencion
        Else
            objetoDatosFactura.cteTipoRetencion = 0
        End If

        ' Runs after every rate and the withholding have been assigned, so it works with their
        ' final values.
        objetoDatosFactura.ProcesarMonedas()

    End Sub

    ''' <summary>
    ''' Clearing the text runs the LostFocus logic at once, so TipoDoc and the template list are
    ''' reset without waiting for focus to leave. Non-empty text is left for LostFocus to validate.
    ''' </summary>
    Private Sub ComboTipoDocumento_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
    Handles cmbTipoDocumento.TextChanged

        Try
            If cmbTipoDocumento.Text.Length = 0 Then
                ComboTipoDocumento_LostFocus(cmbTipoDocumento, New EventArgs)
                Exit Sub
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, _
            "Panel de Control DigiFactIn", _
            MessageBoxButtons.OK, _
            MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps TipoDoc equal to the selected item. A DirectCast failure on a foreign item type lands
    ''' in the Catch and is shown to the user. Template list changes only happen when IntegracionSap
    ''' is 0.
    ''' </summary>
    Private Sub ComboTipoDocumento_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) _
    Handles cmbTipoDocumento.SelectedIndexChanged

        Try
            If cmbTipoDocumento.SelectedItem Is Nothing Then
                If Proveedor IsNot Nothing AndAlso CUserFact.m_Configuracion.IntegracionSap = 0 Then
                    cmbPlantillas.SelectedIndex = -1
                    cmbPlantillas.Items.Clear()
                End If
                TipoDoc = Nothing
            Else
                TipoDoc = DirectCast(cmbTipoDocumento.SelectedItem, CTipoDocumento)
                If CUserFact.m_Configuracion.IntegracionSap = 0 Then
                    ' While markeando is set, the template list is not reloaded and keeps its
                    ' current entries.
                    If Proveedor IsNot Nothing AndAlso Not markeando Then
                        Call rellenarlistaplantillas()
                    End If
                End If
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, _
            "Panel de Control DigiFactIn", _
            MessageBoxButtons.OK, _
            MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when focus leaves the combo, and TextChanged also calls it directly with empty text.
    ''' Text that matches no item either reselects the current TipoDoc or prompts for registration.
    ''' Empty text clears TipoDoc and the templates.
    ''' </summary>
    Private Sub ComboTipoDocumento_LostFocus(sender As System.Object, e As System.EventArgs) _
    Handles cmbTipoDocumento.LostFocus

        Try

            If cmbTipoDocumento.SelectedItem Is Nothing AndAlso Not String.IsNullOrEmpty(cmbTipoDocumento.Text) Then

                ' Si el texto es el mismo que el seleccionado, retomar la selección
                If TipoDoc IsNot Nothing Then
                    ' The name is compared ignoring case, and the item is then found by reference
                    ' (Is). This restores the exact current instance rather than another entry
                    ' with an equal name. Exit Sub skips the registration prompt.
                    If cmbTipoDocumento.Text.ToUpper = TipoDoc.Tipo.ToUpper Then
                        For Each tip As CTipoDocumento In cmbTipoDocumento.Items
                            If tip Is TipoDoc Then
                                cmbTipoDocumento.SelectedItem = tip
                                Exit Sub
                            End If
                        Next

                    End If
                End If
                ' En este punto hay una entrada que no se ha podido casar con ningún tipo de documento de nuestra relación
                If MessageBox.Show("No se ha registrado ningún tipo de documento con ese nombre" & vbCrLf & "¿Desea darlo de alta en la base de datos", _
                "DigiFactIn", _
                    MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question, _
                    MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then

                    ' No is the default button. Clearing the text raises TextChanged with empty
                    ' text, which re-enters this handler through its empty-text branch and clears
                    ' TipoDoc.
                    cmbTipoDocumento.Text = ""
                    Exit Sub
                Else

                    ' Three reserved type names cannot be registered. The checks are exact,
                    ' case-sensitive string comparisons against the typed text.
                    If cmbTipoDocumento.Text = "Factura Certificada" Then
                        MessageBox.Show("Tipo de Documento no insertable", _
                        "Factura Certificada", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
                        cmbTipoDocumento.Text = ""
                        Exit Sub
                    End If
                    If cmbTipoDocumento.Text = "Nota de Gasto Certificada" Then
                        MessageBox.Show("Tipo de Documento no insertable", _
                        "Nota de Gasto Certificada", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
                        cmbTipoDocumento.Text = ""
                        Exit Sub
                    End If

                    If cmbTipoDocumento.Text = "Factura Electrónica" Then
                        MessageBox.Show("Tipo de Documento no insertable", _
                        "Factura Electrónica", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
                        cmbTipoDocumento.Text = ""
                        Exit Sub
                    End If

                    ' Appends the typed name as a new CTipoDocumento to the shared list, then
                    ' calls cargarTiposDocumentos to reload the combo.
                    CUserFact.m_TiposDocumentos.Add(New CTipoDocumento(cmbTipoDocumento.Text))
                    cargarTiposDocumentos()

                End If
            Else
                ' Reached when an item is selected or the text is empty. Only the empty case
                ' resets state.
                If String.IsNullOrEmpty(cmbTipoDocumento.Text) Then
                    TipoDoc = Nothing
                    cmbTipoDocumento.SelectedIndex = -1

                    If Proveedor IsNot Nothing AndAlso CUserFact.m_Configuracion.IntegracionSap = 0 Then
                        cmbPlantillas.SelectedIndex = -1
                        cmbPlantillas.Items.Clear()
                    End If
                End If

            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, _
            "Panel de Control DigiFactIn", _
            MessageBoxButtons.OK, _
            MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' String items act as commands. "Cargar Plantilla existente" loads a saved template and
    ''' "Añadir Nueva Plantilla" creates a named one. Any other string builds a template from the
    ''' document type alone. CPlantillaOCR items become the current template, and an empty selection
    ''' clears it.
    ''' </summary>
    Private Sub ComboPlantillas_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) _
    Handles cmbPlantillas.SelectedIndexChanged

        Dim newPlantilla As FrmCargarPlantillas

        Try
            If cmbPlantillas.SelectedItem IsNot Nothing Then
                If TypeOf cmbPlantillas.SelectedItem Is String Then
                    If cmbPlantillas.SelectedItem = "Cargar Plantilla existente" Then

                        ' Both commands need an image in cntrlEdImg. Resetting SelectedIndex to -1
                        ' re-enters this handler with no selection, which assigns Nothing again
                        ' and leaves no command entry selected.
                        If cntrlEdImg.Imagen = "" Then
                            MsgBox("No hay ninguna imagen cargada, para realizar OCR.", MsgBoxStyle.Information, "Lorvivex. OCR")
                            AsignarPlantilla(Nothing)
                            cmbPlantillas.SelectedIndex = -1
                            Exit Sub
                        End If

                        ' When a supplier is known, its NIF is passed to the load dialog.
                        If Proveedor IsNot Nothing Then
                            newPlantilla = New FrmCargarPlantillas(Proveedor.NIF)
                        Else
                            newPlantilla = New FrmCargarPlantillas
                        End If

                        If newPlantilla.ShowDialog = Windows.Forms.DialogResult.OK Then
                            ' MensajesError is emptied before the template is built, so any text
                            ' found afterwards comes from that construction. Non-empty text means
                            ' the load failed: the template is dropped and the errors are shown.
                            CUserFact.MensajesError = ""
                            AsignarPlantilla(New CPlantillaOCR(cntrlEdImg, newPlantilla.rutaPlantilla, TipoDoc, Proveedor, True))
                            If CUserFact.MensajesError.Length > 0 Then
                                AsignarPlantilla(Nothing)
                                M_Global.MostrarErrores()
                                Exit Sub
                            Else
                                Dim contenidoPlantilla As Boolean

                                ' If a template with the same name is already listed, the list is
                                ' left unchanged, so the same name is never inserted twice.
                                If Plantilla IsNot Nothing Then
                                    contenidoPlantilla = nombreContenidoEnPlantillas(Plantilla.Nombre)
                                End If

                                If Not contenidoPlantilla Then
                                    ' Selecting the inserted item re-enters this handler with a
                                    ' CPlantillaOCR. Because Plantilla already is that instance,
                                    ' the identity check further down skips reassigning it.
                                    cmbPlantillas.Items.Insert(0, Plantilla)
                                    cmbPlantillas.SelectedItem = Plantilla
                                End If
                            End If

                        End If

                    ElseIf cmbPlantillas.SelectedItem = "Añadir Nueva Plantilla" Then

                        If cntrlEdImg.Imagen = "" Then
                            MsgBox("No hay ninguna imagen cargada, para realizar OCR.", MsgBoxStyle.Information, "Lorvivex. OCR")
                            AsignarPlantilla(Nothing)
                            cmbPlantillas.SelectedIndex = -1
                            Exit Sub
                        End If

                        Dim basemname As String
                        Dim mname As String
                        Dim i As Integer

                        ' The proposed name is Tipo_Year, then Tipo_Year_0, Tipo_Year_1 and so on
                        ' until it is unused, with i starting at 0. Example: with T_Y and T_Y_0
                        ' listed, the loop tries T_Y_0 and then T_Y_1, and proposes T_Y_1.
                        basemname = TipoDoc.Tipo & "_" & Now.Year
                        mname = basemname
                        Do While nombreContenidoEnPlantillas(mname)

                            mname = basemname & "_" & i
                            i = i + 1
                        Loop

                        Dim Caption As New FrmInputBox(My.Resources.Cadenas.TextoPlantillas, My.Resources.Cadenas.TituloPlantilas)
                        Caption.txtEntrada.Text = mname
                        ' Cancelling the dialog creates nothing and leaves the command entry
                        ' selected.
                        If Caption.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            mname = Caption.txtEntrada.Text

                            ' Asks again until comprobarNombreArchivo accepts the name. Cancelling
                            ' any retry exits with no template created.
                            Do While M_Utilidades.comprobarNombreArchivo(mname) = False

                                MsgBox("El nombre de la plantilla no es válido, porque es igual al nombre de un dispositivo de Windows" & vbCrLf & vbCrLf & "Introduzca otro nombre para la plantilla", MsgBoxStyle.Exclamation, "Nombre de plantilla no válido")
                                Caption = New FrmInputBox(My.Resources.Cadenas.TextoPlantillas, My.Resources.Cadenas.TituloPlantilas)
                                Caption.txtEntrada.Text = mname
                                If Caption.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
                                mname = Caption.txtEntrada.Text
                            Loop

                            ' After the loop, Caption.txtEntrada.Text equals mname, so the
                            ' accepted name is the one used.
                            AsignarPlantilla(New CPlantillaOCR(cntrlEdImg, Caption.txtEntrada.Text, TipoDoc, Proveedor))

                            ' The new template goes to the top of the list and is selected, and
                            ' OCR is then enabled on the image control for it.
                            cmbPlantillas.Items.Insert(0, Plantilla)
                            cmbPlantillas.SelectedItem = Plantilla

                            cntrlEdImg.HabilitarOCR()

                        End If

                    Else
                        ' Any other string item builds a template from the document type name
                        ' alone.
                        AsignarPlantilla(New CPlantillaOCR(cntrlEdImg, TipoDoc.Tipo))
                    End If
                Else


                    ' Object items are ignored while markeando is set, and also when they are
                    ' already the current template.
                    If Not markeando Then
                        If Not Plantilla Is cmbPlantillas.SelectedItem Then
                            ' 20130918 Modificar nombre de la plantilla minima si la cambian.
                            ' Para ello primeramente se debe guardar la actual.
                            If Plantilla IsNot Nothing AndAlso Not Plantilla.Guardada AndAlso Not Plantilla.PlantillaMinima Then
                                ' Before switching away from an unsaved, non-minimal template, the
                                ' rename/save dialog is offered. Cancel marks the template
                                ' Guardada so it is not offered again. Other results leave
                                ' Guardada as the dialog set it.
                                Dim modnombre As New FrmPlantillaMod(Plantilla)
                                Dim ret = modnombre.ShowDialog()

                                If ret = Windows.Forms.DialogResult.Cancel Then
                                    Plantilla.Guardada = True
                                End If
                            End If

                            ' SelectedItem is an Object here and is passed to AsignarPlantilla
                            ' through implicit conversion.
                            AsignarPlantilla(cmbPlantillas.SelectedItem)

                        End If
                    End If
                End If
            Else
                AsignarPlantilla(Nothing)

            End If

        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, _
            "Panel de Control DigiFactIn", _
            MessageBoxButtons.OK, _
            MessageBoxIcon.Information)

        End Try

    End Sub
    ''' <summary>
    ''' Scans the listed CPlantillaOCR items for an exact, case-sensitive name match and skips
    ''' string command entries. If the scan throws, the error is logged and False is returned.
    ''' </summary>
    Private Function nombreContenidoEnPlantillas(nuevoNombre As String) As Boolean
        Try
            For Each elemento As Object In cmbPlantillas.Items
                If TypeOf elemento Is CPlantillaOCR Then
                    If DirectCast(elemento, CPlantillaOCR).Nombre = nuevoNombre Then
                        Return True
                    End If
                End If
            Next
        Catch ex As Exception
            M_Global.Log(ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Empty text is passed to LostFocus. Text containing an asterisk is treated as a search
    ''' pattern and opens the supplier search dialog instead of being validated as a name.
    ''' </summary>
    Private Sub ComboProveedor_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
    Handles cmbProveedor.TextChanged

        Try
            If cmbProveedor.Text.Length = 0 Then
                ComboProveedor_LostFocus(cmbProveedor, New EventArgs)
                Exit Sub
            End If


            If cmbProveedor.Text.Contains("*") Then

                Dim frmBuscar As New FrmBuscarProveedor()
                ' The X value lines the dialog's right edge up with the form's right edge. The Y
                ' value places it below the combo, adding a fixed 22 pixels to the form and combo
                ' offsets.
                frmBuscar.Location = New Point( _
                    Bounds.X + Bounds.Width - frmBuscar.Bounds.Width, _
                    Location.Y + 22 + cmbProveedor.Location.Y + cmbProveedor.Bounds.Height)
                frmBuscar.txtPatternProv.Text = cmbProveedor.Text
                ' Clearing the text re-enters this handler with empty text. Through LostFocus this
                ' clears Proveedor and both supplier selections before the dialog opens.
                cmbProveedor.Text = ""

                ' The search runs before the dialog is shown, so results for the typed pattern are
                ' already listed when it opens.
                frmBuscar.btnBuscar_Click(frmBuscar, New EventArgs)

                If frmBuscar.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The match is by reference, so only a ProvSelec instance held by one of the
                    ' combo's ItemEmpresa entries gets selected. If none matches, the selection
                    ' stays empty.
                    For Each it As ItemEmpresa In cmbProveedor.Items
                        If it.Empresa Is frmBuscar.ProvSelec Then
                            cmbProveedor.SelectedItem = it
                            Exit For
                        End If
                    Next
                End If

            End If

        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, _
            "Panel de Control DigiFactIn", _
            MessageBoxButtons.OK, _
            MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same three outcomes as the document-type LostFocus handler, but Yes opens
    ''' supplier editing with the typed name instead of adding a list entry.
    ''' </summary>
    Private Sub ComboProveedor_LostFocus(sender As System.Object, e As System.EventArgs) _
    Handles cmbProveedor.LostFocus

        Try
            If cmbProveedor.SelectedItem Is Nothing AndAlso Not String.IsNullOrEmpty(cmbProveedor.Text) Then

                If Proveedor IsNot Nothing Then
                    If cmbProveedor.Text.ToUpper = Proveedor.Nombre.ToUpper Then
                        For Each prov As ItemEmpresa In cmbProveedor.Items
                            If prov.Empresa Is Proveedor Then
                                cmbProveedor.SelectedItem = prov
                                Exit Sub
                            End If
                        Next
                    End If
                End If

                ' En este punto hay una entrada que no se ha podido casar con ningún proveedor de nuestra relación
                If MessageBox.Show("No se ha registrado ningún proveedor con ese nombre" & vbCrLf & "¿Desea darlo de alta en la base de datos?", _
                                   "DigiFactIn", _
                                   MessageBoxButtons.YesNo, _
                                   MessageBoxIcon.Question, _
                                   MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    cmbProveedor.Text = ""
                    Exit Sub
                Else
                    EditarProveedores(cmbProveedor.Text)
                End If
            Else
                ' Emptying the name also clears the NIF combo, so the two combos never disagree
                ' after a clear.
                If String.IsNullOrEmpty(cmbProveedor.Text) Then
                    Proveedor = Nothing
                    cmbProveedor.SelectedIndex = -1
                    cmbProveedorNIF.SelectedIndex = -1
                End If
            End If

        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, _
                            "Panel de Control DigiFactIn", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing while bEditandoProveedor is set. RecargarPlantillaCambioProvedor works as a
    ''' one-shot skip: when it is False, the reload is skipped once and the flag is set back to
    ''' True.
    ''' </summary>
    Private Sub ComboProveedor_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) _
    Handles cmbProveedor.SelectedIndexChanged

        Try
            If Not bEditandoProveedor Then
                If cmbProveedor.SelectedItem IsNot Nothing Then
                    If TypeOf cmbProveedor.SelectedItem Is ItemEmpresa Then

                        ' SelectedItem is an Object, so Empresa is reached through late binding.
                        ' The TypeOf check above ensures it is an ItemEmpresa.
                        Proveedor = cmbProveedor.SelectedItem.Empresa
                        ' When the index changes, setting the NIF combo raises its
                        ' SelectedIndexChanged. That handler also reads and may reset
                        ' RecargarPlantillaCambioProvedor before control returns here.
                        cmbProveedorNIF.SelectedItem = Proveedor
                        If TipoDoc IsNot Nothing AndAlso RecargarPlantillaCambioProvedor Then
                            Call rellenarlistaplantillas()
                        Else
                            RecargarPlantillaCambioProvedor = True
                        End If

                    End If
                Else
                    Proveedor = Nothing
                End If
            End If

        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, _
            "Panel de Control DigiFactIn", _
            MessageBoxButtons.OK, _
            MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub ComboProveedorNIF_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
    Handles cmbProveedorNIF.TextChanged
        ' Empty text runs the LostFocus logic at once, clearing the supplier from both combos.
        If cmbProveedorNIF.Text.Length = 0 Then
            ComboProveedorNIF_LostFocus(cmbProveedorNIF, New EventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Works like the name combo's LostFocus handler, but matches the typed text against
    ''' Proveedor.NIF, ignoring case, and finds the item by reference.
    ''' </summary>
    Private Sub ComboProveedorNIF_LostFocus(sender As System.Object, e As System.EventArgs) _
    Handles cmbProveedorNIF.LostFocus

        Try
            If cmbProveedorNIF.SelectedItem Is Nothing AndAlso Not String.IsNullOrEmpty(cmbProveedorNIF.Text) Then

                If Proveedor IsNot Nothing Then
                    If cmbProveedorNIF.Text.ToUpper = Proveedor.NIF.ToUpper Then
                        For Each prov As CProveedor In cmbProveedorNIF.Items
                            If prov Is Proveedor Then
                                cmbProveedorNIF.SelectedItem = prov
                                Exit Sub
                            End If
                        Next
                    End If
                End If

                If MessageBox.Show("No se ha registrado ningún proveedor con ese NIF" & vbCrLf & "¿Desea darlo de alta en la base de datos?", _
                "DigiFactIn", _
                    MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question, _
                    MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    cmbProveedorNIF.Text = ""
                    Exit Sub
                Else
                    ' Passes the typed NIF together with two True values in an Object array, where
                    ' the name handler passes only the text.
                    EditarProveedores(New Object() {cmbProveedorNIF.Text, True, True})
                End If


            Else
                ' Emptying the NIF clears Proveedor and both combos' selections.
                If String.IsNullOrEmpty(cmbProveedorNIF.Text) Then
                    Proveedor = Nothing
                    cmbProveedorNIF.SelectedIndex = -1
                    cmbProveedor.SelectedIndex = -1
                End If

            End If

        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, _
            "Panel de Control DigiFactIn", _
            MessageBoxButtons.OK, _
            MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Sets Proveedor from the NIF item and selects the matching name entry by reference. With no
    ''' Exit For, the last matching entry wins. While bEditandoProveedor is set, nothing happens.
    ''' </summary>
    Private Sub ComboProveedorNIF_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) _
    Handles cmbProveedorNIF.SelectedIndexChanged

        Try
            If Not bEditandoProveedor Then
                If cmbProveedorNIF.SelectedItem IsNot Nothing Then
                    If TypeOf cmbProveedorNIF.SelectedItem Is CProveedor Then
                        Proveedor = cmbProveedorNIF.SelectedItem

                        For Each it As ItemEmpresa In cmbProveedor.Items
                            If it.Empresa Is Proveedor Then
                                cmbProveedor.SelectedItem = it
                            End If
                        Next

                        ' 20131122 Hay que ofrecer la opción de guardar la plantilla mínima para los proveedores
                        ' cuando cambien el proveedor
                        If Not IsNothing(Plantilla) AndAlso Not Plantilla.PlantillaMinima AndAlso Not Plantilla.Guardada Then
                            ' Offers to save an unsaved, non-minimal template before the supplier
                            ' change reloads the list. Cancel marks it Guardada so the offer is
                            ' not repeated.
                            Dim modnombre As New FrmPlantillaMod(Plantilla)
                            Dim ret = modnombre.ShowDialog()
                            If ret = Windows.Forms.DialogResult.Cancel Then
                                Plantilla.Guardada = True
                            End If
                        End If

                        ' Uses the same one-shot rule as the name combo: a False flag skips this
                        ' reload and is set back to True.
                        If TipoDoc IsNot Nothing AndAlso RecargarPlantillaCambioProvedor Then
                            Call rellenarlistaplantillas()
                        Else
                            RecargarPlantillaCambioProvedor = True
                        End If

                    End If

                Else
                    Proveedor = Nothing
                End If
            End If

        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, _
            "Panel de Control DigiFactIn", _
            MessageBoxButtons.OK, _
            MessageBoxIcon.Information)
        End Try
    End Sub

End Class
