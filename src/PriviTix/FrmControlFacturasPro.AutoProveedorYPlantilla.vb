' Drives automatic supplier detection and the OCR template attached to the invoice form.
' Auto-detect clears the supplier, runs OCR, then GestionarAutoProveedor calls EncontrarProveedor,
' retries OCR once in one case, and either opens the auto-supplier window on its own STA thread or
' goes straight to reading and interpreting the document. "Correct and keep searching" adds the
' current supplier to ListaNegraProveedores, deletes the dictionary entry that matched it from its
' XML file, may offer its exploitation account, and runs detection again. AsignarPlantilla swaps
' templates: it tears down the old panel, loads the new one and copies its date into the
' settlement-period zone.
Imports System.Xml
Imports DigiFactIn.DatosAInterpretar
Imports PriviTix.DLLCOM

Partial Friend Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any exception is logged and swallowed, so a failure part-way (for example while saving the
    ''' XML) leaves the blacklist entry already added and skips the re-detection at the end.
    ''' </summary>
    Private Sub CorregirSeguirBuscandoToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CorregirSeguirBuscandoToolStripMenuItem.Click
        Dim lErrores As Integer

        Dim nombreArchivoXml As String
        Dim clave As String
        Dim retNodo As XmlNode
        Dim CuentaExplot As CCuentaExplotacion

        Try
            If Proveedor IsNot Nothing Then
                lErrores = 0
                ' The upper bound given to ReDim equals the old length, so the array grows by
                ' exactly one. Two entries (0..1) become 0..2 with the supplier at index 2, and
                ' Nothing becomes a one-element array with the supplier at index 0.
                If ListaNegraProveedores IsNot Nothing Then lErrores = ListaNegraProveedores.Length
                ReDim Preserve ListaNegraProveedores(lErrores)
                ListaNegraProveedores(lErrores) = Proveedor

                ' Removal only happens when detection recorded the value that matched; with an
                ' empty value the supplier is still blacklisted.
                If Not String.IsNullOrEmpty(DatoProvEncontrado.valor) Then 'quitamos la frase encontrada de la lista de frases
                    Dim m_xmld As XmlDocument = New XmlDocument()

                    ' The dictionary kind picks both the XML element name and the file. The
                    ' attribute holding the value is the lowercase of that name, so FRASE means
                    ' <FRASE frase="..." nif="..."> elements in Frases.xml.
                    Select Case DatoProvEncontrado.diccionario
                        Case EAcepcionAutoProv.CCC
                            clave = "CCC"
                            nombreArchivoXml = IO.Path.Combine(CUserFact.m_Configuracion.DirConfigAutoProveedores, "CCCS.xml")
                        Case EAcepcionAutoProv.Email
                            clave = "EMAIL"
                            nombreArchivoXml = IO.Path.Combine(CUserFact.m_Configuracion.DirConfigAutoProveedores, "Emails.xml")
                        Case EAcepcionAutoProv.Frase
                            clave = "FRASE"
                            nombreArchivoXml = IO.Path.Combine(CUserFact.m_Configuracion.DirConfigAutoProveedores, "Frases.xml")
                        Case EAcepcionAutoProv.Nombre
                            clave = "NOMBRE"
                            nombreArchivoXml = IO.Path.Combine(CUserFact.m_Configuracion.DirConfigAutoProveedores, "Nombres.xml")
                        Case EAcepcionAutoProv.Telefono
                            clave = "TELEFONO"
                            nombreArchivoXml = IO.Path.Combine(CUserFact.m_Configuracion.DirConfigAutoProveedores, "Telefonos.xml")
                        Case EAcepcionAutoProv.Web
                            clave = "WEB"
                            nombreArchivoXml = IO.Path.Combine(CUserFact.m_Configuracion.DirConfigAutoProveedores, "Webs.xml")
                    End Select

                    ' If the kind matches none of the six cases, nombreArchivoXml stays Nothing
                    ' and File.Exists returns False, so no file is touched.
                    If IO.File.Exists(nombreArchivoXml) Then
                        m_xmld.Load(nombreArchivoXml)

                        'Recorremos los nodos del árbol quitando la frase de el proveedor actual...
                        For Each nodo As XmlNode In m_xmld.DocumentElement.SelectNodes(clave)
                            ' Both attributes must exist and match exactly (case-sensitive) the
                            ' found value and the current supplier's NIF. Only the first such node
                            ' is removed, even if duplicates exist.
                            If nodo.Attributes IsNot Nothing AndAlso nodo.Attributes(clave.ToLower) IsNot Nothing AndAlso nodo.Attributes("nif") IsNot Nothing AndAlso _
                               nodo.Attributes(clave.ToLower).Value = DatoProvEncontrado.valor AndAlso nodo.Attributes("nif").Value = Proveedor.NIF Then
                                retNodo = nodo
                                Exit For
                            End If
                        Next

                        ' The file is rewritten only when a matching node was found.
                        If retNodo IsNot Nothing Then
                            m_xmld.DocumentElement.RemoveChild(retNodo)
                            m_xmld.Save(nombreArchivoXml)
                        End If
                    End If
                End If

                ' The exploitation account is looked up by the supplier's NIF, and the check below
                ' covers a lookup that yields Nothing.
                CuentaExplot = CUserFact.m_CuentasExplotacion.Item(Proveedor.NIF)
                If CuentaExplot IsNot Nothing Then
                    ' The default button is No, so pressing Enter keeps the current exploitation
                    ' account.
                    If MessageBox.Show("¿Desea poner como cuenta de explotación la empresa detectada como proveedor?", _
                                       "DigiFactIn", _
                                       MessageBoxButtons.YesNo, _
                                       MessageBoxIcon.Question, _
                                       MessageBoxDefaultButton.Button2) = _
                        Windows.Forms.DialogResult.Yes Then
                        CuentaExplotacion = CuentaExplot
                        _cargarCuentasExplotacion_()
                    End If
                End If
                ' Controls are disabled before detection runs again. On the path that does not
                ' open the auto-supplier window, GestionarAutoProveedor re-enables them through
                ' HabilitarControlesFinAutoProveedor.
                HabilitarControlesConImagen(False)
                HabilitacionPanelDerecha(False)

                GestionarAutoProveedor()
            End If

        Catch exc As Exception
            M_Global.Log(exc)
        End Try
    End Sub
    Protected Sub AutoDetectarProveedores()
        ' Imagen holds the loaded document path. When it is Nothing or empty, the user is told and
        ' no OCR starts.
        If IsNothing(cntrlEdImg.Imagen) OrElse cntrlEdImg.Imagen.Length = 0 Then
            MessageBox.Show("No se ha cargado ningún documento")
            Return
        End If
        ' The OCR output file name is cleared before each run so IniciarOCR starts without the
        ' previous run's file.
        Me.ArchOCRAutoProv = String.Empty

        tsstalbImgOCR.Visible = True
        tsstabpOCR.Visible = True
        ' The flag is raised before OCR starts and then overwritten with IniciarOCR's Boolean
        ' result.
        bRealizandoDetectProveedores = True
        ' When a template is attached, it is told that supplier auto-detection is in progress.
        If Not Plantilla Is Nothing Then Plantilla.bAutoDectProv = True
        bRealizandoDetectProveedores = cntrlEdImg.IniciarOCR(False, False, False, "1", False, True, Me.ArchOCRAutoProv, -1)
        quitaravisoOcr()
    End Sub

    ''' <summary>
    ''' Clears and shows the OCR status label and hides the progress indicator. The same three steps
    ''' are repeated inline in GestionarAutoProveedor.
    ''' </summary>
    Private Sub quitaravisoOcr()
        tsstalbImgOCR.Text = String.Empty
        tsstalbImgOCR.Visible = True
        tsstabpOCR.Visible = False
    End Sub

    Private Sub ClickAutoCompletar(ByVal sender As Object, ByVal evt As System.EventArgs) Handles AutoDetectarToolStripMenuItem.Click
        Try
            ' The combo and Proveedor are reset first, so detection starts with no supplier
            ' selected.
            cmbProveedor.SelectedIndex = -1
            cmbProveedor.Text = ""
            Proveedor = Nothing

            HabilitarControlesConImagen(False)
            HabilitacionPanelDerecha(False)

            AutoDetectarProveedores()
            ' Set after the OCR call and cleared again at the end of GestionarAutoProveedor.
            bIniciadoAutoProvOCR = True

            GestionarAutoProveedor()
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    Private Sub GestionarAutoProveedor()
        Dim bMostrarPantallaAutoProv As Boolean
        bMostrarPantallaAutoProv = False

        ' At most two detection attempts are made. A retry happens only when the first fails, the
        ' PDF is not marked as read and TextoPDF has more than 100 characters. With 100 characters
        ' or fewer, the window opens at once.
        If Not EncontrarProveedor() Then
            If Me.cntrlEdImg.PDFLeido = False AndAlso Me.cntrlEdImg.TextoPDF.Length > 100 Then

                ' TextoPDF is emptied before OCR reruns, so the retry cannot take the same branch
                ' again on stale text.
                Me.cntrlEdImg.TextoPDF = ""
                bRealizandoDetectProveedores = cntrlEdImg.IniciarOCR(False, False, False, 1, False, True, Me.ArchOCRAutoProv, -1)

                tsstalbImgOCR.Text = String.Empty
                tsstalbImgOCR.Visible = True
                tsstabpOCR.Visible = False

                ' Unlike AutoDetectarProveedores, the result of the retry's IniciarOCR call is
                ' discarded: both flags are forced to True before the second search.
                bRealizandoDetectProveedores = True
                bIniciadoAutoProvOCR = True
                If Not EncontrarProveedor() Then
                    bMostrarPantallaAutoProv = True

                End If
            Else
                bMostrarPantallaAutoProv = True

            End If
        End If

        ' Setting MostrarSiempreAutoProv to 1 opens the window even when a supplier was found.
        If bMostrarPantallaAutoProv OrElse CUserFact.m_Configuracion.MostrarSiempreAutoProv = 1 Then
            ' The window runs on its own background thread. STA is required for Windows Forms on
            ' that thread, and IsBackground keeps the thread from holding the process open at
            ' exit.
            Dim thAutoProv As New Threading.Thread(AddressOf HAbrirFrmAutoProveedores)
            thAutoProv.IsBackground = True
            thAutoProv.SetApartmentState(Threading.ApartmentState.STA)
            thAutoProv.Start()

        Else
            ' When no window is shown, reading and interpretation run here, followed by
            ' re-enabling the controls.
            LecturaOCREInterpretacion()
            HabilitarControlesFinAutoProveedor()
        End If
        ' This is reset on both branches, including right after the window thread starts and while
        ' that window may still be open.
        bIniciadoAutoProvOCR = False
    End Sub



    ''' <summary>
    ''' Friend entry point that forwards to the private AsignarPlantilla.
    ''' </summary>
    Friend Sub AsignarPlantillaProveedor(ByRef PlantillaNueva As CPlantillaOCR)
        AsignarPlantilla(PlantillaNueva)
    End Sub

    Private Sub AsignarPlantilla(ByRef PlantillaNueva As CPlantillaOCR)
        ' Teardown of the old template. Panel removal and disposal errors are logged and do not
        ' stop the rest of the swap.
        If Not Plantilla Is Nothing Then
            Try
                pnZonas.Controls.Remove(Plantilla.PanelPlantilla)
                Plantilla.PanelPlantilla.Dispose()
                Plantilla.PanelPlantilla = Nothing
            Catch ex As Exception
                M_Global.Log(ex)
            End Try


            ' While markeando is True, the image annotations and the template's annotation list
            ' are kept.
            If Not markeando Then
                cntrlEdImg.LimpiarAnotaciones()
                If Plantilla.AnotacionesImagen IsNot Nothing Then Plantilla.AnotacionesImagen.Clear()
            End If

            Plantilla = Nothing

            ' With the old template gone, the OCR button depends only on LeerImporte being 1 and
            ' an image being loaded. The same rule is reapplied below if a new template is
            ' attached.
            If CUserFact.m_Configuracion.LeerImporte = 1 And cntrlEdImg.Imagen <> "" Then
                btnOCR.Enabled = True
            Else
                btnOCR.Enabled = False
            End If

        End If

        If Not PlantillaNueva Is Nothing Then
            Plantilla = PlantillaNueva
            ' The path is built as folder\name\name without extension, e.g. DireccionEnDisco
            ' "Plant\fac.xml" gives "Plant\fac\fac".
            If Plantilla.Nombre IsNot Nothing Then cntrlEdImg.RutaPlantillaActual = IO.Path.Combine(IO.Path.Combine(IO.Path.GetDirectoryName(Plantilla.DireccionEnDisco), IO.Path.GetFileNameWithoutExtension(Plantilla.DireccionEnDisco)), IO.Path.GetFileNameWithoutExtension(Plantilla.DireccionEnDisco))

            If cntrlEdImg.Imagen <> "" Then
                If CUserFact.m_Configuracion.LeerImporte = 1 Then
                    If Not Proveedor Is Nothing Then
                        If Not M_Global.obDatosFactura Is Nothing Then
                            ' Amounts are read only while the invoice total is still 0, so an
                            ' amount already read is not overwritten.
                            If M_Global.obDatosFactura.resdbTotalFactura = 0 Then
                                LeerImportes(M_Global.obDatosFactura, Proveedor)
                            End If
                        End If
                    End If
                End If
            End If

            ' cargarPlantilla runs first. The form's exploitation account, document type and
            ' supplier are then copied onto the template, the last two only for a minimal
            ' template, before its panel is added.
            Plantilla.cargarPlantilla()
            If Not CuentaExplotacion Is Nothing Then Plantilla.CuentaExplotacion = CuentaExplotacion
            If Plantilla.PlantillaMinima Then
                Plantilla.TipoDocumento = TipoDoc
                Plantilla.Proveedor = Proveedor
            End If
            pnZonas.Controls.Add(Plantilla.PanelPlantilla)

            'ponemos la fecha de la plantilla si se encuentra, y sino ponemos la actual
            Dim FechaReferenciaIva As Date
            ' The period has the form "month,year" without padding, e.g. March 2024 gives
            ' "3,2024". The current month is the fallback when the date zone is empty.
            Dim FechaPla As String = Now.Month & "," & Now.Year

            If Plantilla.m_Zonas IsNot Nothing Then
                For Each z As CZona In Plantilla.m_Zonas
                    ' Only the first date zone is used. The period zone is updated only if a date
                    ' zone exists, and only the first period zone found is changed, marked as an
                    ' automatic entry.
                    If z IsNot Nothing AndAlso z.Dato IsNot Nothing AndAlso z.Dato.Tipo IsNot Nothing AndAlso z.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Fecha Then
                        If z.Dato.Valor IsNot Nothing Then

                            FechaReferenciaIva = CType(z.Dato.Valor, Date)
                            FechaPla = FechaReferenciaIva.Month & "," & FechaReferenciaIva.Year
                        End If


                        For Each zGrupo As CZona In Plantilla.m_Zonas
                            If zGrupo IsNot Nothing AndAlso zGrupo.Dato IsNot Nothing AndAlso zGrupo.Dato.Tipo IsNot Nothing AndAlso zGrupo.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion Then
                                zGrupo.Dato.cambiarValor(FechaPla, CDatoFactura.ETipoIntroduccion.Automatico)
                                Exit For
                            End If
                        Next
                        Exit For
                    End If
                Next
            End If


            If CUserFact.m_Configuracion.LeerImporte = 1 And cntrlEdImg.Imagen <> "" Then
                btnOCR.Enabled = True
            Else
                ' Without amount reading, OCR is offered only if the template has OCR zones and an
                ' image is loaded.
                btnOCR.Enabled = (Plantilla.TieneZonasOCR AndAlso cntrlEdImg.Imagen <> "")
            End If
        End If

    End Sub

    Private Sub Plantilla_AccionCreaPlantilla() Handles Plantilla.AccionCreaPlantilla
        Try
            'cargamos las palntillas existentes
            Dim NombrePlantilla As String

            cargarPlantillas()
            Dim frmSel As FrmSelecZonas
            ' With more than three entries in the template combo, a selection dialog lets the user
            ' pick an existing template or type a new name. Otherwise only a name is asked for,
            ' prefilled as document type, underscore and current year.
            If cmbPlantillas.Items.Count > 3 Then 'mostramos el formulario de selección de zonas
                Dim frmPlantillas As New FrmSelecPlantilla(cntrlEdImg, Proveedor, TipoDoc)

                If frmPlantillas.ShowDialog <> Windows.Forms.DialogResult.OK Then
                    cntrlEdImg.LimpiarAnotaciones()
                    Return
                Else
                    ' Picking an existing template just selects it in the combo by name and
                    ' returns without creating anything.
                    If frmPlantillas.lstBPlantillas.SelectedIndex > -1 Then 'Si la plantilla elegida estaba ya en la base de datos.
                        markeando = False

                        'Mostramos una plantilla existente
                        Try
                            Dim pl As CPlantillaOCR
                            For Each pl In cmbPlantillas.Items
                                If pl.Nombre = frmPlantillas.lstBPlantillas.Text Then
                                    cmbPlantillas.SelectedItem = pl
                                    Exit For
                                End If
                            Next
                        Catch
                            'No hemos elegido nada
                        End Try
                        Return
                    Else
                        If String.IsNullOrEmpty(frmPlantillas.TxtNuevaPla.Text) Then
                            MessageBox.Show("No ha seleccionado ninguna plantilla, " & vbNewLine & "ni ha introducido el nombre de una nueva plantilla. " & vbNewLine & vbNewLine & "Por favor seleccione una plantilla o añada una nueva", "DigiFactIn - Plantillas", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            cntrlEdImg.LimpiarAnotaciones()
                            Exit Sub
                        End If
                        NombrePlantilla = frmPlantillas.TxtNuevaPla.Text
                    End If
                End If
            Else
                Dim frmNombre As New FrmInputBox(My.Resources.Cadenas.TextoPlantillas, My.Resources.Cadenas.TituloPlantilas)
                frmNombre.txtEntrada.Text = TipoDoc.Tipo & "_" & Now.Year
                If frmNombre.ShowDialog <> DialogResult.OK Then
                    Try
                        cntrlEdImg.LimpiarAnotaciones()
                    Catch

                    End Try

                    Exit Sub
                End If
                NombrePlantilla = frmNombre.txtEntrada.Text
            End If

            ' A new template is created only when none is attached or the attached one is minimal.
            ' Otherwise the existing template goes on to the saved/unsaved check below.
            If Plantilla Is Nothing OrElse Plantilla.PlantillaMinima Then 'creamos una nueva plantilla
                Dim nPlantilla As New CPlantillaOCR(cntrlEdImg, NombrePlantilla, TipoDoc, Proveedor)
                AsignarPlantilla(nPlantilla)
            End If

            ' An unsaved template is put at the top of the combo and selected before the zone
            ' dialog opens.
            If Not Plantilla.Guardada Then 'hacemos esto para que se añada la plantilla correctamente.
                cmbPlantillas.Items.Insert(0, Plantilla)
                cmbPlantillas.SelectedIndex = 0
                frmSel = New FrmSelecZonas(Plantilla, True)
                If frmSel.ShowDialog = Windows.Forms.DialogResult.OK Then

                    'detectar si queremos meter los conceptos (clase Item) y sino meter solo el tipo dato, (ejemplo el importe)
                    If Not (Not TypeOf frmSel.TipoDatoSeleccionado Is Item AndAlso _
                    (Not TypeOf frmSel.TipoDatoSeleccionado Is CTipoDato OrElse CType(frmSel.TipoDatoSeleccionado, CTipoDato).idTipoDato = CDatoFactura.ETipoDato.Conceptos)) OrElse _
                    MessageBox.Show("Los campos conceptos se marcan como los últimos de la plantilla" & vbNewLine & vbNewLine & _
                                "Si ya ha marcado todos los demás campos de la plantilla, " & vbNewLine & "puede continuar marcando los distintos campos conceptos" & vbNewLine & vbNewLine & _
                                "si no es así pulse cancelar para marcar todos los demás campos antes", "DigiFactIn", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.OK Then
                        ' Reached without a prompt when the selection is an Item or a CTipoDato
                        ' other than Conceptos. Anything else, including Conceptos, first needs OK
                        ' on the warning about marking concept fields last.
                        Try
                            If TypeOf frmSel.TipoDatoSeleccionado Is Item Then

                                ' For an Item, Valor(1) supplies the tax type and Valor(0) the
                                ' data type of the new manual zone.
                                Dim ti As CTipoIva = CType(frmSel.TipoDatoSeleccionado, Item).Valor(1)
                                Dim td As CTipoDato = CType(frmSel.TipoDatoSeleccionado, Item).Valor(0)
                                Plantilla.AddZona(CZona.ETipoZona.ZonaManual, td, ti, -1, -1)
                            Else
                                Plantilla.AddZona(CZona.ETipoZona.ZonaManual, CType(frmSel.TipoDatoSeleccionado, CTipoDato), -1, -1)
                            End If
                        Catch ex As Exception
                            M_Global.Log(ex)
                        End Try
                    End If
                End If

            Else 'limpiamos el rectangulo
                ' A template that is already saved gets no new zone. Annotations are cleared and
                ' the template is reselected in the combo by name.
                cntrlEdImg.LimpiarAnotaciones()
                Dim pl As CPlantillaOCR
                For Each pl In cmbPlantillas.Items
                    If pl.Nombre = Plantilla.Nombre Then
                        cmbPlantillas.SelectedItem = pl
                        Exit For
                    End If
                Next
            End If


        Catch ex As Exception
            M_Global.Log(ex)

            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' The parameter shadows the field, so Me.Proveedor is needed to store the supplier before the
    ''' supplier list is reloaded.
    ''' </summary>
    Private Sub Plantilla_CambioProveedor(ByVal Proveedor As CProveedor) Handles Plantilla.CambioProveedor
        Try
            Me.Proveedor = Proveedor

            _cargarProveedores_()

        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    Private Sub Plantilla_SeHaGuardadoComo(ByVal nuevoNombre As String) Handles Plantilla.SeHaGuardadoComo
        ' The combo is reloaded before searching, so a template saved under a new name can be
        ' found and selected. The first name match wins.
        cargarComboPlantillas()
        Try
            Dim pl As CPlantillaOCR
            For Each pl In cmbPlantillas.Items
                If pl.Nombre = nuevoNombre Then
                    cmbPlantillas.SelectedItem = pl
                    Exit For
                End If
            Next

        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub


End Class
