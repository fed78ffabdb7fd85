' Lets the user browse, add, edit and mark for deletion the suppliers held in
' CUserFact.m_Proveedores, or in CUserFact.ProveedoresSesion when a session list is passed to the
' constructor. Two combos list the same CProveedor objects, one by NIF and one by name. Their
' SelectedIndexChanged handlers load the chosen supplier into prov and the edit controls, using
' the bNoCambiarCuenta flag so neither handler re-enters the other. Every field handler writes
' straight into prov and sets bCambiosProvSelec, while the Enter handlers record the first
' original value in the ...Anterior fields so PonerValoresAnterioresEnProveedorModif can roll
' unsaved edits back. New and deleted suppliers gather in provannadidos and proveliminados until
' btnGuardar_Click merges them into the in-memory lists, persists them with GuardarProveedores and
' closes the form.
Imports System.IO
Imports System.Xml
Imports PriviTix.DLLCOM
Imports GartaRia

Friend Class FrmEdProveedores
    ''' <summary>
    ''' Suppliers created with btnAnnadir during this session. They are listed in the combos at
    ''' once, but reach the master or session list only when btnGuardar_Click copies them. The
    ''' duplicate NIF and name checks scan this list as well as CUserFact.m_Proveedores.
    ''' </summary>
    Friend provannadidos As ColProveedores
    ''' <summary>
    ''' Suppliers confirmed for deletion (Eliminado = 1). A non-empty list makes btnGuardar_Click
    ''' rebuild the lists from the combo items, and after writing it removes these entries from the
    ''' stored dictionary.
    ''' </summary>
    Friend proveliminados As ColProveedores

    Private bInicializando As Boolean = True
    Private AutoCompletando As Boolean
    ''' <summary>
    ''' Re-entrancy guard shared by the combo handlers. While it is True, the selection and
    ''' lost-focus handlers of both combos return at once, so setting one combo from inside the
    ''' other's handler does not run the full load twice.
    ''' </summary>
    Private bNoCambiarCuenta As Boolean
    ''' <summary>
    ''' Set by additions and deletions. Together with bCambiosProvSelec it makes FormClosing ask
    ''' whether to save.
    ''' </summary>
    Private bHayCambios As Boolean
    ''' <summary>
    ''' True while the form is in new-supplier mode. In this mode the next btnAnnadir click
    ''' registers the supplier instead of starting a new one, btnEliminar acts as Cancel, and the
    ''' field handlers skip change tracking.
    ''' </summary>
    Private bAddUnItem As Boolean
    ''' <summary>
    ''' True while the controls are being filled from a supplier, so the change handlers update prov
    ''' without setting Modificado or showing the modified banner. It starts True and stays so until
    ''' the first load finishes.
    ''' </summary>
    Private bCargandoProveedores As Boolean = True
    ''' <summary>
    ''' Set by any field handler when an existing supplier is edited. It gates the rollback in
    ''' PonerValoresAnterioresEnProveedorModif and the duplicate-name check at save.
    ''' </summary>
    Private bCambiosProvSelec As Boolean = False
    ''' <summary>
    ''' Read by the caller after the form closes, to learn whether supplier data was altered. It is
    ''' also set from the accounts dialog, by NIF changes and by imports.
    ''' </summary>
    Friend bCambiosGuardados As Boolean = False
    Private bLimpiarProveedoresSesion As Boolean = False
    Friend bVisualizacionNIFNombreCambiada As Boolean = False
    ''' <summary>
    ''' Supplier shown before the current selection. Its unsaved edits are rolled back when the
    ''' selection moves away from it.
    ''' </summary>
    Private ProvAnterior As CProveedor
    ''' <summary>
    ''' Original values of the supplier being edited. Nothing (for strings) or -1 (for integers)
    ''' means no value has been recorded yet, so only the first Enter records one and later
    ''' keystrokes cannot overwrite it.
    ''' </summary>
    Private NombreAnterior As String
    Private DireccionAnterior As String = Nothing
    Private CodPostalAnterior As String = Nothing
    Private CiudadAnterior As String = Nothing
    Private ProvinciaAnterior As String = Nothing
    ''' <summary>
    ''' These two hold combo indexes, not stored codes; the rollback converts them back into Tipo
    ''' and TipoResidencia values.
    ''' </summary>
    Private IndTipoPersonaAnterior As Integer = -1
    Private IndTipoResidenciaAnterior As Integer = -1
    Private PaisAnterior As String = Nothing
    Private FactIvaGeneralAnterior As Integer = -1
    Private FactIvaReducidoAnterior As Integer = -1
    Private FactIvaSuperReducidoAnterior As Integer = -1
    Private FactBaseExentaAnterior As Integer = -1
    Private FactRetencionAnterior As Integer = -1
    Private FactPorcentajeRetencionAnterior As Integer = -1
    Private FactFormatoNumeroAnterior As String = Nothing
    Private FactFormatoFechaAnterior As String = Nothing
    Private FactPagTotalAnterior As String = Nothing
    ''' <summary>
    ''' Formats chosen in the format dialogs while no supplier exists yet; btnAnnadir_Click passes
    ''' them to the new CProveedor.
    ''' </summary>
    Private FormatoNumero As String = ""
    Private FormatoFecha As String = ""
    Private selectedIndexAnterior As Integer = 0

    Private Const seleccioneProveedor As String = "Seleccione Proveedor a Modificar"

    ''' <summary>
    ''' TextBoxes whose next TextChanged must be ignored because the code, not the user, is clearing
    ''' them. Each handler consumes the mark by calling SetTextboxNotNull at its end.
    ''' </summary>
    Private camposnulos As List(Of TextBox) = New List(Of TextBox)

    ''' <summary>
    ''' Supplier shown in the edit controls. The change handlers write straight into this shared
    ''' object, so edits take effect in memory at once and rollback depends on the ...Anterior
    ''' fields. It is Nothing while a new supplier is being entered, which makes every field handler
    ''' do nothing.
    ''' </summary>
    Private prov As CProveedor
    ''' <summary>
    ''' When True, saving requires a selected supplier, and the save button is relabelled for
    ''' choosing one.
    ''' </summary>
    Private bForzarSeleccion As Boolean

    ''' <summary>Comprueba si el textbox en cuestión esta "inactivo" cuando se detecta</summary>
    ''' <remarks>Se utiliza para evitar los procedimientos en los que salta un evento TextChanged por asignación de forma calculada. Sirve para situaciones en que se le asigna un valor a otro textbox 
    ''' dependiendo del valor introducido en el primer texbox</remarks>
    Private Function IsTextboxNull(textbox As TextBox) As Boolean

        Return camposnulos.Contains(textbox)
    End Function

    ''' <summary>Establece que el textbox esta "inactivo"</summary>
    Private Sub SetTextboxNull(textbox As TextBox)
        ' The box is added only once, so a single SetTextboxNotNull clears the mark completely. If
        ' the box is already empty, assigning "" raises no TextChanged, and the mark stays in
        ' place until the next change to that box.
        If Not camposnulos.Contains(textbox) Then
            camposnulos.Add(textbox)
        End If
    End Sub

    ''' <summary>Establece que el textbox esta "activo"</summary>
    Private Sub SetTextboxNotNull(textbox As TextBox)
        If camposnulos.Contains(textbox) Then
            camposnulos.Remove(textbox)
        End If
    End Sub

    ''' <summary>
    ''' Shared tail of every constructor. It positions the form, fills the fixed combos, loads the
    ''' country list and the suppliers, selects the first supplier or starts add mode, applies the
    ''' NIF/name display preference, and applies the single-supplier lock.
    ''' </summary>
    Private Sub inicializacion()
        Dim anchoPantalla As Integer
        Dim altoPantalla As Integer

        Dim maxancho As Integer
        Dim maxalto As Integer

        anchoPantalla = Screen.PrimaryScreen.WorkingArea.Width
        altoPantalla = Screen.PrimaryScreen.WorkingArea.Height
        ' Places the form's bottom-right corner 20 px inside the primary working area. With a
        ' 1920x1040 area and a 600x500 form, Location becomes (1300, 520).
        maxancho = anchoPantalla - 20
        maxalto = altoPantalla - 20

        Dim NuevaPosicion As New Point(maxancho, maxalto)
        NuevaPosicion.X = NuevaPosicion.X - Me.Width
        NuevaPosicion.Y = NuevaPosicion.Y - Me.Height
        Me.Location = NuevaPosicion
        TopMost = True

        ' Item values give the Tipo codes (Juridica 1, Fisica 0), so combo index 0 means Tipo 1
        ' and index 1 means Tipo 0. Every index mapping in this form relies on this order.
        cmbTipoPersona.Items.Add(New Item("Juridica", 1))
        cmbTipoPersona.Items.Add(New Item("Fisica", 0))

        ' In the order Residente, Union Europea, Extranjero the values are 2, 1 and 0, so index i
        ' maps to TipoResidencia 2 - i. Every IIf mapping in this form assumes this order.
        cmbTipoResidencia.Items.Add(New Item("Residente", 2))
        cmbTipoResidencia.Items.Add(New Item("Union Europea", 1))
        cmbTipoResidencia.Items.Add(New Item("Extranjero", 0))

        provannadidos = New ColProveedores
        proveliminados = New ColProveedores

        Try
            Dim xmlPaises As New Xml.XmlDocument
            ' The country list is copied from the embedded resource to the user's configuration
            ' folder the first time and read from that copy afterwards, so edits to that file are
            ' kept. Any failure is only logged, which can leave cmbPais empty or partly filled.
            If Not IO.File.Exists(Path.Combine(DirectorioConfiguracionUsuario, "codigopaises.xml")) Then
                xmlPaises.LoadXml(My.Resources.codigopaises)
                xmlPaises.Save(Path.Combine(DirectorioConfiguracionUsuario, "codigopaises.xml"))
            Else
                xmlPaises.Load(Path.Combine(DirectorioConfiguracionUsuario, "codigopaises.xml"))
            End If
            For Each xn As XmlNode In xmlPaises.DocumentElement.ChildNodes
                ' Text and value are both "code - name". Suppliers store the same string in Pais,
                ' and selection matches on Texto.
                cmbPais.Items.Add(New Item(xn.Attributes("codigo").Value & " - " & xn.Attributes("nombre").Value, xn.Attributes("codigo").Value & " - " & xn.Attributes("nombre").Value))
            Next
        Catch ex As Exception
            Log(ex)
        End Try

        'Cargar los proveedores si es necesario
        If CUserFact.m_Proveedores Is Nothing Then
            ' The stored list is loaded only when none is in memory; later openings reuse the
            ' in-memory list as it stands.
            CUserFact.m_Proveedores = ObtenerProveedores()
        End If


        ' When present, the session list replaces the master list in the combos. Suppliers flagged
        ' Modificado are drawn red; the others are black here and cyan in the master-list branch
        ' below.
        If CUserFact.ProveedoresSesion IsNot Nothing Then
            For Each proveedor As CProveedor In CUserFact.ProveedoresSesion
                cmbProveedores.Items.Add(proveedor)
                If proveedor.Modificado > 0 Then
                    cmbProveedoresNombre.Items.Add(New ItemEmpresa(proveedor, Color.Red))
                Else
                    cmbProveedoresNombre.Items.Add(New ItemEmpresa(proveedor, Color.Black))
                End If
            Next
        Else
            For Each proveedor As CProveedor In CUserFact.m_Proveedores
                cmbProveedores.Items.Add(proveedor)
                If proveedor.Modificado > 0 Then
                    cmbProveedoresNombre.Items.Add(New ItemEmpresa(proveedor, Color.Red))

                Else
                    cmbProveedoresNombre.Items.Add(New ItemEmpresa(proveedor, Color.Cyan))
                End If
            Next

        End If

        ' With no suppliers, the form opens straight in add mode.
        If cmbProveedores IsNot Nothing AndAlso cmbProveedores.Items.Count > 0 Then
            cmbProveedores.SelectedIndex = 0
        Else
            HabilitarElementos(True)
            btnAnnadir_Click(btnAnnadir, New EventArgs)
        End If

        ' Applies the saved NIF/name display preference; PorNombreToolStripMenuItem_Click toggles
        ' the same controls and writes the setting back.
        If CUserFact.m_Configuracion.MostrarPorNombre = 1 Then
            cmbProveedores.Visible = False
            cmbProveedores.Enabled = False
            lbNombreNif.Text = "Por Nombre"
            tsmnPorNombre.Text = "Por Nif"
            cmbProveedoresNombre.Visible = True
            cmbProveedoresNombre.Enabled = True
            cmbProveedoresNombre.Focus()
        Else
            cmbProveedores.Visible = True
            cmbProveedores.Enabled = True
            cmbProveedores.Focus()
            lbNombreNif.Text = "Por NIF"
            tsmnPorNombre.Text = "Por Nombre"
            cmbProveedoresNombre.Visible = False
            cmbProveedoresNombre.Enabled = False
        End If



        btnDatos.Visible = True

        ' A session holding exactly one supplier (set up by the session constructor) locks
        ' navigation, adding, deleting and importing, so only that supplier can be edited. Any
        ' other session list blocks importing only.
        If CUserFact.bNoMasProveedores AndAlso cmbProveedores.Items.Count = 1 Then
            btnAnnadir.Enabled = False
            btnEliminar.Enabled = False
            btnBuscar.Enabled = False
            cmbProveedores.Enabled = False
            cmbProveedoresNombre.Enabled = False
            btnNombreNif.Enabled = False
            lbNombreNif.Enabled = False
            rctNombreNif.Enabled = False
            btnImportarProveedores.Enabled = False

        ElseIf CUserFact.ProveedoresSesion IsNot Nothing Then
            btnImportarProveedores.Enabled = False
        End If

        ' The count overwrites the label after the first selection has run; later selections reuse
        ' lDesde for the deleted and modified banners.
        lDesde.Text = CUserFact.m_Proveedores.Count.ToString

        bInicializando = False


    End Sub

    ''' <summary>
    ''' Default path: builds the designer controls and runs the shared initialisation against the
    ''' current master or session list.
    ''' </summary>
    Public Sub New()

        ' Se requiere esta llamada al Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Application.EnableVisualStyles()

        inicializacion()

    End Sub

    ''' <summary>
    ''' Chains to New() and then, when a selection is forced, relabels btnGuardar with the placement
    ''' text and image.
    ''' </summary>
    Sub New(forzarSeleccion As Boolean)
        Me.New()
        bInicializando = True
        bForzarSeleccion = forzarSeleccion
        If forzarSeleccion Then
            btnGuardar.Image = My.Resources.Colocar
            btnGuardar.TextImageRelation = TextImageRelation.TextBeforeImage
            btnGuardar.Text = My.Resources.Cadenas.CambiaGuardaAColocar

        End If
        bInicializando = False
        Me.TopMost = True
    End Sub


    ''' <summary>
    ''' Preselects the given supplier. Setting SelectedItem runs
    ''' cmbProveedores_SelectedIndexChanged, which loads it into the controls.
    ''' </summary>
    Sub New(proveedor As CProveedor, forzarSeleccion As Boolean)

        ' This call is required by the designer.
        Me.New(forzarSeleccion)

        ' Add any initialization after the InitializeComponent() call.
        Me.bInicializando = True
        If proveedor IsNot Nothing Then
            cmbProveedores.SelectedItem = proveedor
        End If
        Me.bInicializando = False
    End Sub

    Sub New(Nuevo As String, forzarSeleccion As Boolean)
        Me.New(forzarSeleccion)

        Me.bInicializando = True

        ' Cleared first because inicializacion may already have entered add mode when the list was
        ' empty. With the flag False, btnAnnadir_Click always takes its start-adding branch rather
        ' than trying to register.
        Me.bAddUnItem = False
        btnAnnadir_Click(btnAnnadir, New EventArgs)
        ' Assigned after btnAnnadir_Click because that call clears txtNombre, so the prefilled
        ' value must come last.
        txtNombre.Text = Nuevo
        Me.bInicializando = False
    End Sub

    Sub New(Nuevo As String, esNif As Boolean, forzarSeleccion As Boolean)

        ' This call is required by the designer.
        Me.New(forzarSeleccion)
        Me.bInicializando = True

        ' Add any initialization after the InitializeComponent() call.
        Me.bAddUnItem = False

        ' Starts add mode as the name-only overload does, then prefills the NIF box when esNif is
        ' True and the name box otherwise.
        btnAnnadir_Click(btnAnnadir, New EventArgs)
        If esNif Then
            txtNif.Text = Nuevo
        Else
            txtNombre.Text = Nuevo
        End If

        Me.bInicializando = False
    End Sub


    ''' <summary>
    ''' Opens the form over a given session list. With Nothing, it reloads the master list when none
    ''' is loaded or when a single-supplier lock is still active, and drops any session list.
    ''' Otherwise it merges the session suppliers into a freshly loaded master list before the
    ''' shared initialisation runs.
    ''' </summary>
    Public Sub New(Proveedores As ColProveedores)

        ' Se requiere esta llamada al Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Application.EnableVisualStyles()


        If Proveedores Is Nothing Then
            If CUserFact.m_Proveedores Is Nothing OrElse CUserFact.bNoMasProveedores Then
                CUserFact.bNoMasProveedores = False
                CUserFact.m_Proveedores = ObtenerProveedores()
            End If
            CUserFact.ProveedoresSesion = Nothing
        Else
            ' Makes FormClosed clear the session list and the lock again when this form goes away.
            Me.bLimpiarProveedoresSesion = True
            CUserFact.ProveedoresSesion = Proveedores
            'Primero, cargar los proveedores fijos en /documents/congifuser/proveeodres.xml
            CUserFact.m_Proveedores = ObtenerProveedores()
            'Segundo, Sustituir los proveedores cargados en el archivo .NFE por los pasados a sesion
            Dim encontrados(CUserFact.ProveedoresSesion.Count - 1) As Boolean
            Dim indice As Integer = 0
            Dim bCambios As Boolean
            ' Each session supplier replaces, at the same index, a master entry that is the very
            ' same object (reference comparison). A session supplier with no such entry is
            ' appended and triggers a save. encontrados has one slot per session supplier, indexed
            ' by indice in iteration order.
            For Each provSesion As CProveedor In CUserFact.ProveedoresSesion
                Dim i As Integer = 0
                For Each prove As CProveedor In CUserFact.m_Proveedores
                    If provSesion Is prove Then
                        CUserFact.m_Proveedores.Replace(i, provSesion)
                        encontrados(indice) = True
                    End If
                    i += 1
                Next

                If Not encontrados(indice) Then
                    CUserFact.m_Proveedores.Add(provSesion)
                    bCambios = True
                End If
                indice += 1
            Next
            If bCambios Then
                GuardarProveedores(CUserFact.m_Proveedores)
            End If
            'En el momento en que un proveedor de la sesión pasa a ser la función FirmaFactura, estamos en la situación
            'en que ya NO se pueden añadir más
            If CUserFact.ProveedoresSesion.Count = 1 Then
                ' Exactly one session supplier sets bNoMasProveedores, which inicializacion then
                ' uses to lock the form to that supplier.
                CUserFact.bNoMasProveedores = True
            End If
        End If

        inicializacion()


    End Sub

    ''' <summary>
    ''' Runs on both Enter and LostFocus. If the NIF combo holds typed text that matches no item, it
    ''' offers to register it: No clears the text, and Yes starts add mode and copies the text into
    ''' txtNif. MessageBox.Show returns a DialogResult; comparing it with MsgBoxResult works because
    ''' both enumerations give Yes 6 and No 7.
    ''' </summary>
    Private Sub cmbProveedores_LostFocus(sender As System.Object, e As System.EventArgs) Handles cmbProveedores.LostFocus, cmbProveedores.Enter
        If Me.bNoCambiarCuenta Then
            Exit Sub
        End If
        Me.bNoCambiarCuenta = True
        Try
            If (Me.cmbProveedores.SelectedItem Is Nothing AndAlso Not String.IsNullOrEmpty(Me.cmbProveedores.Text)) Then
                Dim res As MsgBoxResult
                res = MessageBox.Show("No se ha registrado ningún proveedor con ese nif" & vbNewLine & "¿Desea darlo de alta en la base de datos", "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If res = MsgBoxResult.No Then
                    Me.cmbProveedores.Text = ""
                    Exit Sub
                Else
                    Me.btnAnnadir_Click(Me.btnAnnadir, New EventArgs)
                    ' The combo's own text survives btnAnnadir_Click, which hides the combo and
                    ' clears txtNif, so the typed value is still there to copy.
                    Me.txtNif.Text = Me.cmbProveedores.Text
                End If
            End If
        Finally
            ' Released in Finally so the early Exit Sub on No cannot leave both combos locked.
            Me.bNoCambiarCuenta = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the edited name of proveedor is already used by a different object in
    ''' provannadidos or the master list (exact, case-sensitive match), and then puts NombreAnterior
    ''' back into it. It checks only when bCambiosProvSelec is True, and a Nothing supplier just
    ''' clears that flag through ByRef. Example: renaming A to the name of existing B shows a
    ''' warning and restores A's old name.
    ''' </summary>
    Private Function MismoNombreEnModificacionProv(ByRef proveedor As CProveedor, ByRef NombreAnterior As String, ByRef bCambiosProvSelec As Boolean) As Boolean
        Dim MismoNombre As Boolean = False
        'Comprueba si al modificar el nombre no nos encontramos con el mismo nombre en otro proveedor

        If bCambiosProvSelec Then
            If proveedor Is Nothing Then
                bCambiosProvSelec = False
            Else

                For Each provannadido As CProveedor In provannadidos
                    If provannadido.Nombre = proveedor.Nombre AndAlso provannadido IsNot proveedor Then
                        MismoNombre = True
                        ' Skips the master-list scan once a clash is found among the new
                        ' suppliers.
                        GoTo FinDeMismoNombre
                    End If
                Next
                For Each provExistente As CProveedor In CUserFact.m_Proveedores
                    If provExistente.Nombre = proveedor.Nombre AndAlso provExistente IsNot proveedor Then
                        MismoNombre = True
                        Exit For
                    End If
                Next
            End If
        End If
FinDeMismoNombre:
        If MismoNombre Then
            MsgBox("Ya existe un proveedor registrado en la base de datos con el mismo Nombre", MsgBoxStyle.Exclamation, "No se ha podido modificar el Nombre")
            proveedor.Nombre = NombreAnterior
        End If
        Return MismoNombre
    End Function

    'Si hemos realizado algún que otro cambio a un proveedor que hemos seleccionado en la listcombox
    Private Sub PonerValoresAnterioresEnProveedorModif(ByRef provmodif As CProveedor)

        ' Rolls provmodif back to every recorded original value and resets each one to its empty
        ' marker (Nothing or -1), so the next supplier starts with none recorded. It does nothing
        ' unless bCambiosProvSelec is set, and clears that flag afterwards. It is called with the
        ' previous supplier after a selection change, and with the current one when closing
        ' without saving.
        If bCambiosProvSelec Then
            If Not (provmodif Is Nothing) Then
                If NombreAnterior IsNot Nothing Then
                    provmodif.Nombre = NombreAnterior
                    NombreAnterior = Nothing
                End If
                If DireccionAnterior IsNot Nothing Then
                    provmodif.Direccion = DireccionAnterior
                    DireccionAnterior = Nothing
                End If
                If CodPostalAnterior IsNot Nothing Then
                    provmodif.codPostal = CodPostalAnterior
                    CodPostalAnterior = Nothing
                End If
                If CiudadAnterior IsNot Nothing Then
                    provmodif.Ciudad = CiudadAnterior
                    CiudadAnterior = Nothing
                End If
                If ProvinciaAnterior IsNot Nothing Then
                    provmodif.Provincia = ProvinciaAnterior
                    ProvinciaAnterior = Nothing
                End If
                If IndTipoPersonaAnterior <> -1 Then
                    ' The recorded value is a combo index: index 1 (Fisica) restores Tipo 0, and
                    ' any other index restores Tipo 1.
                    provmodif.Tipo = IIf(IndTipoPersonaAnterior = 1, 0, 1)
                    IndTipoPersonaAnterior = -1
                End If
                If IndTipoResidenciaAnterior <> -1 Then
                    ' Converts the index to TipoResidencia: 0 gives 2, 2 gives 0 and 1 gives 1,
                    ' the inverse of the load mapping.
                    provmodif.TipoResidencia = IIf(IndTipoResidenciaAnterior = 0, 2, IIf(IndTipoResidenciaAnterior = 2, 0, 1))
                    IndTipoResidenciaAnterior = -1
                End If
                If PaisAnterior IsNot Nothing Then
                    provmodif.Pais = PaisAnterior
                    PaisAnterior = Nothing
                End If

                If FactIvaGeneralAnterior <> -1 Then
                    provmodif.FactIvaGeneral = FactIvaGeneralAnterior
                    FactIvaGeneralAnterior = -1
                End If
                If FactIvaReducidoAnterior <> -1 Then
                    provmodif.FactIvaReducido = FactIvaReducidoAnterior
                    FactIvaReducidoAnterior = -1
                End If
                If FactIvaSuperReducidoAnterior <> -1 Then
                    provmodif.FactIvaSuperReducido = FactIvaSuperReducidoAnterior
                    FactIvaSuperReducidoAnterior = -1
                End If
                If FactBaseExentaAnterior <> -1 Then
                    provmodif.FactBaseExenta = FactBaseExentaAnterior
                    FactBaseExentaAnterior = -1
                End If
                If FactRetencionAnterior <> -1 Then
                    provmodif.FactRetencion = FactRetencionAnterior
                    FactRetencionAnterior = -1
                End If
                If FactPorcentajeRetencionAnterior <> -1 Then
                    provmodif.FactPorcentajeRetencion = FactPorcentajeRetencionAnterior
                    FactPorcentajeRetencionAnterior = -1
                End If
                If FactFormatoNumeroAnterior IsNot Nothing Then
                    provmodif.FactFormatoNumero = FactFormatoNumeroAnterior
                    FactFormatoNumeroAnterior = Nothing
                End If
                If FactFormatoFechaAnterior IsNot Nothing Then
                    provmodif.FactFormatoFecha = FactFormatoFechaAnterior
                    FactFormatoFechaAnterior = Nothing
                End If
                If FactPagTotalAnterior IsNot Nothing Then
                    provmodif.FactPagTotal = FactPagTotalAnterior
                    FactPagTotalAnterior = Nothing
                End If
                bCambiosProvSelec = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the supplier chosen in the NIF combo into all edit controls and keeps the name combo
    ''' in step. It then rolls back any unsaved edits of the supplier shown before. The guard flag
    ''' makes the nested name-combo selection return at once.
    ''' </summary>
    Private Sub cmbProveedores_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbProveedores.SelectedIndexChanged

        Dim bCambiosProvSelecAnt As Boolean
        Dim bHayCambiosAnt As Boolean
        Dim NombreAnteriorAnt As String
        Dim DireccionAnteriorAnt As String
        Dim CodPostalAnteriorAnt As String
        Dim CiudadAnteriorAnt As String
        Dim ProvinciaAnteriorAnt As String
        Dim IndTipoPersonaAnteriorAnt As Integer
        Dim IndTipoResidenciaAnteriorAnt As Integer
        Dim PaisAnteriorAnt As String
        Dim FactFormatoNumeroAnteriorAnt As String
        Dim FactFormatoFechaAnteriorAnt As String
        Dim FactPagTotalAnteriorAnt As String
        Dim FactIvaGeneralAnteriorAnt As Integer
        Dim FactIvaReducidoAnteriorAnt As Integer
        Dim FactIvaSuperReducidoAnteriorAnt As Integer
        Dim FactBaseExentaAnteriorAnt As Integer
        Dim FactRetencionAnteriorAnt As Integer
        Dim FactPorcentajeRetencionAnteriorAnt As Integer

        If Me.bNoCambiarCuenta Then Exit Sub
        Me.bNoCambiarCuenta = True
        Try
            If cmbProveedores.SelectedItem IsNot Nothing Then

                ' In add mode prov is Nothing and ProvAnterior was already set by
                ' btnAnnadir_Click, so it is kept.
                If Me.bAddUnItem = False Then
                    ProvAnterior = prov
                End If
                prov = cmbProveedores.SelectedItem

                HabilitarElementos(True)

                'Habilitamos el relleno automático del formulario
                For Each itemNombre As ItemEmpresa In Me.cmbProveedoresNombre.Items
                    ' Selecting the matching ItemEmpresa keeps the name combo in step; its handler
                    ' sees the guard and returns without loading.
                    If DirectCast(itemNombre.Empresa, CProveedor) Is Me.prov Then
                        Me.cmbProveedoresNombre.SelectedItem = itemNombre
                    End If
                Next

                'Guardamos los estados anteriores que me hayan podido cambiar
                bCambiosProvSelecAnt = bCambiosProvSelec
                ' The state is saved here because filling the controls below fires the TextChanged
                ' and CheckedChanged handlers, which set bCambiosProvSelec and can record
                ' NombreAnterior. Those side effects come from the load, not from the user, and
                ' must not overwrite the previous supplier's rollback data.
                bHayCambiosAnt = bHayCambios
                NombreAnteriorAnt = NombreAnterior
                DireccionAnteriorAnt = DireccionAnterior
                CodPostalAnteriorAnt = CodPostalAnterior
                CiudadAnteriorAnt = CiudadAnterior
                ProvinciaAnteriorAnt = ProvinciaAnterior
                IndTipoPersonaAnteriorAnt = IndTipoPersonaAnterior
                IndTipoResidenciaAnteriorAnt = IndTipoResidenciaAnterior
                PaisAnteriorAnt = PaisAnterior
                FactFormatoNumeroAnteriorAnt = FactFormatoNumeroAnterior
                FactFormatoFechaAnteriorAnt = FactFormatoFechaAnterior
                FactPagTotalAnteriorAnt = FactPagTotalAnterior
                FactIvaGeneralAnteriorAnt = FactIvaGeneralAnterior
                FactIvaReducidoAnteriorAnt = FactIvaReducidoAnterior
                FactIvaSuperReducidoAnteriorAnt = FactIvaSuperReducidoAnterior
                FactBaseExentaAnteriorAnt = FactBaseExentaAnterior
                FactRetencionAnteriorAnt = FactRetencionAnterior
                FactPorcentajeRetencionAnteriorAnt = FactPorcentajeRetencionAnterior

                ' Suppresses Modificado marking and the red banner while the load drives the
                ' change handlers.
                bCargandoProveedores = True

                Me.txtNombre.Text = prov.Nombre
                txtNif.Text = prov.NIF
                txtDireccion.Text = prov.Direccion
                txtCodPostal.Text = prov.codPostal
                txtCiudad.Text = prov.Ciudad
                txtProvincia.Text = prov.Provincia
                txtPagTotal.Text = prov.FactPagTotal
                txtPorcentajeRetencion.Text = prov.FactPorcentajeRetencion
                ' The country is matched by the full "code - name" text; an unknown value leaves
                ' the previous country selected.
                For Each entry As Item In cmbPais.Items
                    If entry.Texto = prov.Pais Then
                        cmbPais.SelectedItem = entry
                        Exit For
                    End If
                Next

                MostrarPaginaYFiltroOCR(prov)

                ' Fisica maps to index 1 and anything else to Juridica at index 0. For residence,
                ' Extranjero maps to 2, Residente to 0 and the rest to Union Europea at 1.
                Me.cmbTipoPersona.SelectedIndex = IIf(prov.Tipo = CEmpresa.Persona.Fisica, 1, 0)
                Me.cmbTipoResidencia.SelectedIndex = IIf(prov.TipoResidencia = CProveedor.Residencia.Extranjero, 2, IIf(prov.TipoResidencia = CProveedor.Residencia.Residente, 0, 1))


                ' Only 1 and 0 are acted on; any other stored value leaves the checkbox as it was
                ' for the previous supplier.
                If prov.FactIvaGeneral = 1 Then
                    chkIVAGeneral.Checked = True
                ElseIf prov.FactIvaGeneral = 0 Then
                    chkIVAGeneral.Checked = False
                End If
                If prov.FactIvaReducido = 1 Then
                    chkIVAReducido.Checked = True
                ElseIf prov.FactIvaReducido = 0 Then
                    chkIVAReducido.Checked = False
                End If

                If prov.FactIvaSuperReducido = 1 Then
                    chkIVASuperReducido.Checked = True
                ElseIf prov.FactIvaSuperReducido = 0 Then
                    chkIVASuperReducido.Checked = False
                End If


                If prov.FactBaseExenta = 1 Then
                    chkBaseExenta.Checked = True
                ElseIf prov.FactBaseExenta = 0 Then
                    chkBaseExenta.Checked = False
                End If
                ' The retention percentage box is editable only when retention applies.
                If prov.FactRetencion = 1 Then
                    chkFacturaRetencion.Checked = True
                    txtPorcentajeRetencion.Enabled = True
                ElseIf prov.FactRetencion = 0 Then
                    chkFacturaRetencion.Checked = False
                    txtPorcentajeRetencion.Enabled = False
                End If
                btnDatos.Enabled = True
                btnCCC.Enabled = True
                btnEliminar.Enabled = True

                'Reponemos los estados anteriores y continuamos

                bCambiosProvSelec = bCambiosProvSelecAnt
                bHayCambios = bHayCambiosAnt
                NombreAnterior = NombreAnteriorAnt
                DireccionAnterior = DireccionAnteriorAnt
                CodPostalAnterior = CodPostalAnteriorAnt
                CiudadAnterior = CiudadAnteriorAnt
                ProvinciaAnterior = ProvinciaAnteriorAnt
                IndTipoPersonaAnterior = IndTipoPersonaAnteriorAnt
                IndTipoResidenciaAnterior = IndTipoResidenciaAnteriorAnt
                PaisAnterior = PaisAnteriorAnt
                FactIvaGeneralAnterior = FactIvaGeneralAnteriorAnt
                FactIvaReducidoAnterior = FactIvaReducidoAnteriorAnt
                FactIvaSuperReducidoAnterior = FactIvaSuperReducidoAnteriorAnt
                FactFormatoNumeroAnterior = FactFormatoNumeroAnteriorAnt
                FactFormatoFechaAnterior = FactFormatoFechaAnteriorAnt
                FactPagTotalAnterior = FactPagTotalAnteriorAnt
                FactPorcentajeRetencionAnterior = FactPorcentajeRetencionAnteriorAnt

                ' A previous supplier that was just marked for deletion keeps its pending edits
                ' instead of being rolled back.
                If (bCambiosProvSelec AndAlso proveliminados.Contains(Me.ProvAnterior)) Then
                    bCambiosProvSelec = False
                End If
                ' Rolls back the supplier that was shown before this selection, using the restored
                ' values and flag.
                PonerValoresAnterioresEnProveedorModif(Me.ProvAnterior)

                bCargandoProveedores = False
            ElseIf Me.cmbProveedoresNombre.SelectedIndex = -1 Then
                Me.btnDatos.Enabled = False
                Me.btnCCC.Enabled = False
                Me.btnEliminar.Enabled = False
            End If

        Finally
            Me.bNoCambiarCuenta = False
            Me.selectedIndexAnterior = Me.cmbProveedores.SelectedIndex
        End Try
        ' Shows the deletion banner for a supplier marked Eliminado; this runs after the guard has
        ' been released.
        If prov.Eliminado <> 0 Then
            Me.lDesde.Text = "Este proveedor se va a eliminar"
            Me.lDesde.BackColor = Color.Red
        Else
            Me.lDesde.Text = ""
            Me.lDesde.BackColor = Color.Transparent
        End If
    End Sub

    ''' <summary>
    ''' Same offer as the NIF combo makes, but for typed names. No also disables the Tag = 1
    ''' controls, and Yes starts add mode and copies the text into txtNombre.
    ''' </summary>
    Private Sub cmbProveedoresNombre_LostFocus(sender As System.Object, e As System.EventArgs) Handles cmbProveedoresNombre.LostFocus
        If Me.bNoCambiarCuenta Then
            Exit Sub
        End If
        Me.bNoCambiarCuenta = True
        Try
            If (Me.cmbProveedoresNombre.SelectedItem Is Nothing AndAlso Not String.IsNullOrEmpty(Me.cmbProveedoresNombre.Text)) Then
                Dim res As MsgBoxResult
                res = MessageBox.Show("No se ha registrado ningún proveedor con ese nombre" & vbNewLine & "¿Desea darlo de alta en la base de datos", "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If res = MsgBoxResult.No Then
                    HabilitarElementos(False)
                    Me.cmbProveedoresNombre.Text = ""
                    Exit Sub
                Else
                    Me.btnAnnadir_Click(Me.btnAnnadir, New EventArgs)
                    Me.txtNombre.Text = Me.cmbProveedoresNombre.Text

                End If

            End If
        Finally
            Me.bNoCambiarCuenta = False
        End Try
    End Sub

    ''' <summary>
    ''' Name-combo counterpart of cmbProveedores_SelectedIndexChanged. It takes the supplier from
    ''' the ItemEmpresa, fills the controls, restores the saved state and rolls back the previous
    ''' supplier. It then paints the modified or normal colours according to Modificado.
    ''' </summary>
    Private Sub cmbProveedoresNombre_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbProveedoresNombre.SelectedIndexChanged

        Dim bCambiosProvSelecAnt As Boolean
        Dim bHayCambiosAnt As Boolean
        Dim NombreAnteriorAnt As String
        Dim DireccionAnteriorAnt As String
        Dim CodPostalAnteriorAnt As String
        Dim CiudadAnteriorAnt As String
        Dim ProvinciaAnteriorAnt As String
        Dim IndTipoPersonaAnteriorAnt As Integer
        Dim IndTipoResidenciaAnteriorAnt As Integer
        Dim PaisAnteriorAnt As String
        Dim FactFormatoNumeroAnteriorAnt As String
        Dim FactFormatoFechaAnteriorAnt As String
        Dim FactPagTotalAnteriorAnt As String
        Dim FactIvaGeneralAnteriorAnt As Integer
        Dim FactIvaReducidoAnteriorAnt As Integer
        Dim FactIvaSuperReducidoAnteriorAnt As Integer
        Dim FactBaseExentaAnteriorAnt As Integer
        Dim FactRetencionAnteriorAnt As Integer
        Dim FactPorcentajeRetencionAnteriorAnt As Integer

        If Me.bNoCambiarCuenta Then Exit Sub
        Me.bNoCambiarCuenta = True
        Try
            If Me.cmbProveedoresNombre.SelectedItem IsNot Nothing Then

                If Not Me.bAddUnItem Then
                    ProvAnterior = prov
                End If
                prov = DirectCast(Me.cmbProveedoresNombre.SelectedItem, ItemEmpresa).Empresa

                HabilitarElementos(True)

                ' bNoCambiarCuenta is set, so cmbProveedores_SelectedIndexChanged returns at once.
                ' This handler therefore fills the fields and restores the previous supplier's
                ' values itself.
                Me.cmbProveedores.SelectedItem = prov

                'Guardamos los estados anteriores que me hayan podido cambiar
                bCambiosProvSelecAnt = bCambiosProvSelec
                bHayCambiosAnt = bHayCambios
                NombreAnteriorAnt = NombreAnterior
                DireccionAnteriorAnt = DireccionAnterior
                CodPostalAnteriorAnt = CodPostalAnterior
                CiudadAnteriorAnt = CiudadAnterior
                ProvinciaAnteriorAnt = ProvinciaAnterior
                IndTipoPersonaAnteriorAnt = IndTipoPersonaAnterior
                IndTipoResidenciaAnteriorAnt = IndTipoResidenciaAnterior
                PaisAnteriorAnt = PaisAnterior
                FactFormatoNumeroAnteriorAnt = FactFormatoNumeroAnterior
                FactFormatoFechaAnteriorAnt = FactFormatoFechaAnterior
                FactPagTotalAnteriorAnt = FactPagTotalAnterior
                FactIvaGeneralAnteriorAnt = FactIvaGeneralAnterior
                FactIvaReducidoAnteriorAnt = FactIvaReducidoAnterior
                FactIvaSuperReducidoAnteriorAnt = FactIvaSuperReducidoAnterior
                FactBaseExentaAnteriorAnt = FactBaseExentaAnterior
                FactRetencionAnteriorAnt = FactRetencionAnterior
                FactPorcentajeRetencionAnteriorAnt = FactPorcentajeRetencionAnterior

                bCargandoProveedores = True

                Me.txtNombre.Text = prov.Nombre
                Me.txtNif.Text = prov.NIF
                Me.txtDireccion.Text = prov.Direccion
                Me.txtCodPostal.Text = prov.codPostal
                Me.txtCiudad.Text = prov.Ciudad
                Me.txtProvincia.Text = prov.Provincia
                Me.txtPagTotal.Text = prov.FactPagTotal
                Me.txtPorcentajeRetencion.Text = prov.FactPorcentajeRetencion

                For Each entry As Item In cmbPais.Items
                    If entry.Texto = prov.Pais Then
                        cmbPais.SelectedItem = entry
                        Exit For
                    End If
                Next

                MostrarPaginaYFiltroOCR(prov)

                Me.cmbTipoPersona.SelectedIndex = IIf(prov.Tipo = CEmpresa.Persona.Fisica, 1, 0)
                Me.cmbTipoResidencia.SelectedIndex = IIf(prov.TipoResidencia = CProveedor.Residencia.Extranjero, 2, IIf(prov.TipoResidencia = CProveedor.Residencia.Residente, 0, 1))

                If prov.FactIvaGeneral = 1 Then
                    chkIVAGeneral.Checked = True
                ElseIf prov.FactIvaGeneral = 0 Then
                    chkIVAGeneral.Checked = False
                End If
                If prov.FactIvaReducido = 1 Then
                    chkIVAReducido.Checked = True
                ElseIf prov.FactIvaReducido = 0 Then
                    chkIVAReducido.Checked = False
                End If

                If prov.FactIvaSuperReducido = 1 Then
                    chkIVASuperReducido.Checked = True
                ElseIf prov.FactIvaSuperReducido = 0 Then
                    chkIVASuperReducido.Checked = False
                End If


                If prov.FactBaseExenta = 1 Then
                    chkBaseExenta.Checked = True
                ElseIf prov.FactBaseExenta = 0 Then
                    chkBaseExenta.Checked = False
                End If
                If prov.FactRetencion = 1 Then
                    chkFacturaRetencion.Checked = True
                    txtPorcentajeRetencion.Enabled = True
                ElseIf prov.FactRetencion = 0 Then
                    chkFacturaRetencion.Checked = False
                    txtPorcentajeRetencion.Enabled = False
                End If
                btnDatos.Enabled = True
                btnCCC.Enabled = True
                btnEliminar.Enabled = True

                bCargandoProveedores = False


                'Reponemos los estados anteriores y continuamos
                bCambiosProvSelec = bCambiosProvSelecAnt
                bHayCambios = bHayCambiosAnt
                NombreAnterior = NombreAnteriorAnt
                DireccionAnterior = DireccionAnteriorAnt
                CodPostalAnterior = CodPostalAnteriorAnt
                CiudadAnterior = CiudadAnteriorAnt
                ProvinciaAnterior = ProvinciaAnteriorAnt
                IndTipoPersonaAnterior = IndTipoPersonaAnteriorAnt
                IndTipoResidenciaAnterior = IndTipoResidenciaAnteriorAnt
                PaisAnterior = PaisAnteriorAnt
                FactFormatoNumeroAnterior = FactFormatoNumeroAnteriorAnt
                FactFormatoFechaAnterior = FactFormatoFechaAnteriorAnt
                FactPagTotalAnterior = FactPagTotalAnteriorAnt
                FactIvaGeneralAnterior = FactIvaGeneralAnteriorAnt
                FactIvaReducidoAnterior = FactIvaReducidoAnteriorAnt
                FactIvaSuperReducidoAnterior = FactIvaSuperReducidoAnteriorAnt
                FactPorcentajeRetencionAnterior = FactPorcentajeRetencionAnteriorAnt

                If (bCambiosProvSelec AndAlso proveliminados.Contains(Me.ProvAnterior)) Then
                    bCambiosProvSelec = False
                End If
                PonerValoresAnterioresEnProveedorModif(Me.ProvAnterior)

                ' The colour follows the stored Modificado flag, so a supplier edited earlier
                ' stays highlighted whenever it is reselected.
                If prov.Modificado > 0 Then
                    notificarModificado(prov)
                Else
                    notificarNormal(prov)

                End If

            ElseIf Me.cmbProveedores.SelectedIndex = -1 Then
                Me.btnDatos.Enabled = False
                Me.btnCCC.Enabled = False
                Me.btnEliminar.Enabled = False
            End If

        Finally
            Me.bNoCambiarCuenta = False

        End Try

    End Sub

    ''' <summary>
    ''' Doubles as Cancel while adding: it restores the normal buttons and labels, puts the selected
    ''' supplier back into the controls (or selects the last one if there is no selection) and
    ''' leaves add mode. Otherwise it marks the selected supplier for deletion after confirmation.
    ''' </summary>
    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click
        If Me.bAddUnItem Then
            btnEliminar.Text = "Eliminar"
            btnEliminar.Image = My.Resources.prohibitivo
            btnGuardar.Enabled = True
            btnBuscar.Enabled = True
            btnCCC.Enabled = True
            btnDatos.Enabled = True
            btnCCC.Enabled = True
            lbNombreNif.Visible = True
            btnNombreNif.Visible = True
            btnNif.Enabled = True
            txtNif.ReadOnly = True
            btnAnnadir.Text = My.Resources.Cadenas.AddProveedor
            cmbProveedores.Visible = True
            cmbProveedoresNombre.Visible = True
            lbTitulo.Text = seleccioneProveedor
            ' prov was Nothing during add mode, so the selected supplier is put back into prov and
            ' the fields are refilled from it.
            If cmbProveedores.SelectedItem IsNot Nothing Then
                prov = cmbProveedores.SelectedItem
                If cmbProveedoresNombre.Text <> prov.Nombre Then cmbProveedoresNombre.Text = prov.Nombre
                txtNombre.Text = prov.Nombre
                txtNif.Text = prov.NIF
                txtDireccion.Text = prov.Direccion
                txtCodPostal.Text = prov.codPostal
                txtCiudad.Text = prov.Ciudad
                txtProvincia.Text = prov.Provincia
                For Each entry As Item In cmbPais.Items
                    If entry.Texto = prov.Pais Then
                        cmbPais.SelectedItem = entry
                        Exit For
                    End If
                Next
                cmbTipoPersona.SelectedIndex = IIf(prov.Tipo = CEmpresa.Persona.Fisica, 1, 0)
                cmbTipoResidencia.SelectedIndex = IIf(prov.TipoResidencia = CProveedor.Residencia.Extranjero, 2, IIf(prov.TipoResidencia = CProveedor.Residencia.Residente, 0, 1))
            Else
                If cmbProveedores.Items.Count > 0 Then
                    ' With no selection it falls back to the last item; setting SelectedItem runs
                    ' the selection handler, which fills the controls.
                    cmbProveedores.SelectedItem = cmbProveedores.Items(cmbProveedores.Items.Count - 1)
                    prov = cmbProveedores.SelectedItem
                End If
            End If
            Me.bAddUnItem = False
        Else
            If cmbProveedores.SelectedItem IsNot Nothing Then

                'Comprobar si el proveedor a eliminar
                'tiene facturas implicadas
                If DirectCast(cmbProveedores.SelectedItem, CProveedor).TieneFactReg Then
                    ' Suppliers with registered invoices cannot be deleted. When
                    ' EstadoLicencia.VersionNotasDeDespacho is set, the same entries are called
                    ' models in the messages.
                    If Not EstadoLicencia.VersionNotasDeDespacho Then
                        MsgBox("Este proveedor tiene facturas registradas", MsgBoxStyle.Exclamation, "No se puede eliminar el proveedor")
                    Else
                        MsgBox("Este modelo tiene notas de despacho registradas", MsgBoxStyle.Exclamation, "No se puede eliminar el modelo")
                    End If
                    Exit Sub
                End If
                Dim mensaje As String
                Dim titulo As String
                If Not EstadoLicencia.VersionNotasDeDespacho Then
                    mensaje = "Se va a eliminar un Proveedor" & vbNewLine & "¿Está seguro que desea eliminar " & ControlChars.Quote & cmbProveedores.SelectedItem.ToString & ControlChars.Quote & "?"
                    titulo = "Eliminar Proveedores"
                Else
                    mensaje = "Se va a eliminar un Modelo" & vbNewLine & "¿Está seguro que desea eliminar " & ControlChars.Quote & cmbProveedoresNombre.SelectedItem.ToString & ControlChars.Quote & "?"
                    titulo = "Eliminar Modelos"
                End If
                ' Deletion is only a mark: Eliminado = 1 plus an entry in proveliminados. The
                ' object leaves the stored data when btnGuardar_Click rebuilds the lists.
                If MessageBox.Show(mensaje, titulo, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.OK Then
                    'Cambiamos el estado del proveedor a eliminado.
                    DirectCast(cmbProveedores.SelectedItem, CProveedor).Eliminado = 1
                    proveliminados.Add(cmbProveedores.SelectedItem)

                    ' Edits to a supplier being deleted are no longer tracked for rollback or for
                    ' the name check.
                    bCambiosProvSelec = False

                    'Miramos si el proveedor añadido en esta sesión contiene el proveedor
                    If provannadidos.Contains(CType(cmbProveedores.SelectedItem, CProveedor)) Then
                        provannadidos.Remove(cmbProveedores.SelectedItem)
                        'Lo eliminamos del registro de proveedores
                        DirectCast(cmbProveedores.SelectedItem, CProveedor).Annadido = 0
                    End If

                    ' Indexes are captured first because clearing the selections below resets
                    ' SelectedIndex to -1.
                    Dim tempindex1 As Integer = cmbProveedores.SelectedIndex
                    Dim tempindex2 As Integer = cmbProveedoresNombre.SelectedIndex

                    'Eliminamos el proveedor de la listcombox
                    cmbProveedores.SelectedIndex = -1
                    cmbProveedoresNombre.SelectedIndex = -1
                    ' When DesdeBD() is True the items stay listed, and selecting one shows the
                    ' deletion banner. Otherwise they are removed from both combos, so the rebuild
                    ' at save leaves them out.
                    If Not DesdeBD() Then
                        If tempindex1 > -1 Then
                            cmbProveedores.Items.RemoveAt(tempindex1)
                        End If
                        If tempindex2 > -1 Then
                            cmbProveedoresNombre.Items.RemoveAt(tempindex2)
                        End If
                    End If

                    'Activamos los valores nulos para evitar los "TextChanged" no deseados
                    SetTextboxNull(txtNombre)
                    ' prov still refers to the deleted supplier, so each box is marked null before
                    ' clearing, which keeps its TextChanged handler from writing blanks into it.
                    ' txtNif needs no mark because its handler ignores empty text.
                    Me.txtNombre.Text = ""
                    Me.txtNif.Text = ""
                    SetTextboxNull(txtDireccion)
                    txtDireccion.Text = ""
                    SetTextboxNull(txtCodPostal)
                    txtCodPostal.Text = ""
                    SetTextboxNull(txtCiudad)
                    txtCiudad.Text = ""
                    SetTextboxNull(txtProvincia)
                    txtProvincia.Text = ""
                    For Each entry As Item In cmbPais.Items
                        If entry.Texto = "ESP - España" Then
                            cmbPais.SelectedItem = entry
                            Exit For
                        End If
                    Next


                    'Guardamos los cambios
                    bHayCambios = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps only the characters Char.IsNumber accepts: "B-12.345" gives "12345", and input with no
    ''' digits gives an empty string.
    ''' </summary>
    Private Function quitarCaracteresNoNumericos(ByVal cadena As String) As String
        Dim res As String = ""
        For Each caracter As Char In cadena
            If Char.IsNumber(caracter) Then
                res = res & caracter
            End If
        Next
        Return res
    End Function

    ''' <summary>
    ''' Two-step handler. The first click switches to add mode: it hides the combos, clears the
    ''' fields, sets defaults, and sets prov to Nothing so no handler touches an existing supplier.
    ''' The second click validates the typed data, builds a new CProveedor, lists and selects it,
    ''' and returns to normal mode.
    ''' </summary>
    Private Sub btnAnnadir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnadir.Click
        If Me.bAddUnItem = False Then
            lbNombreNif.Visible = False
            cmbProveedores.Visible = False
            cmbProveedoresNombre.Visible = False
            lbTitulo.Text = "Introduzca Nuevo Proveedor"

            btnEliminar.Text = "Cancelar"
            btnEliminar.Image = My.Resources.cancelar
            btnEliminar.Enabled = True

            btnGuardar.Enabled = False
            btnBuscar.Enabled = False
            btnCCC.Enabled = False
            btnDatos.Enabled = False
            btnCCC.Enabled = False
            btnGuardar.Enabled = False

            SetTextboxNull(txtNombre)
            txtNombre.Text = ""
            txtNif.ReadOnly = False
            btnNif.Enabled = False
            btnNombreNif.Visible = False

            txtNif.Text = ""
            SetTextboxNull(txtDireccion)
            txtDireccion.Text = ""
            SetTextboxNull(txtCodPostal)
            txtCodPostal.Text = ""
            SetTextboxNull(txtCiudad)
            txtCiudad.Text = ""
            SetTextboxNull(txtProvincia)
            txtProvincia.Text = ""
            bAddUnItem = True
            prov = Nothing

            ' Defaults for a new supplier: general VAT on and the others off, no retention, page
            ' option 0, OCR filter 0, "ESP - España", and index 0 of both type combos (Juridica,
            ' Residente).
            chkIVAGeneral.Checked = True
            chkIVAReducido.Checked = False
            chkIVASuperReducido.Checked = False
            chkBaseExenta.Checked = False
            chkFacturaRetencion.Checked = False
            txtPorcentajeRetencion.Text = "0"
            cmbPagina.SelectedIndex = 0
            cmbFiltroOCR.SelectedIndex = 0

            For Each entry As Item In cmbPais.Items
                If entry.Texto = "ESP - España" Then
                    cmbPais.SelectedItem = entry
                    Exit For
                End If
            Next

            cmbTipoPersona.SelectedIndex = 0
            cmbTipoResidencia.SelectedIndex = 0

            ' The sender's text changes to the register label; btnImportarProveedores_Click later
            ' compares the text with the add label to detect add mode.
            DirectCast(sender, Button).Text = My.Resources.Cadenas.RegProveedor
        Else

            ' Remembers the supplier selected before adding. The selection handler keeps
            ' ProvAnterior while bAddUnItem is True, so this value is what it rolls back.
            ProvAnterior = cmbProveedores.SelectedItem
            ' In VersionNotasDeDespacho mode the NIF is generated as the largest digits-only value
            ' of any NIF in both lists, plus one. Example: NIFs "M-003" and "7" give 3 and 7, so
            ' the new NIF is "8".
            If EstadoLicencia.VersionNotasDeDespacho Then
                Dim maxnif As Integer = 0
                If CUserFact.m_Proveedores IsNot Nothing Then
                    For Each provExistente As CProveedor In CUserFact.m_Proveedores
                        Dim nifanalizado As Integer = quitarCaracteresNoNumericos(provExistente.NIF)
                        If nifanalizado > maxnif Then
                            maxnif = nifanalizado
                        End If
                    Next
                End If
                If provannadidos IsNot Nothing Then
                    For Each provNuevo As CProveedor In provannadidos
                        Dim nifanalizado As Integer = quitarCaracteresNoNumericos(provNuevo.NIF)
                        If nifanalizado > maxnif Then
                            maxnif = nifanalizado
                        End If
                    Next
                End If
                maxnif = maxnif + 1
                txtNif.Text = maxnif.ToString
            End If

            If String.IsNullOrEmpty(txtNif.Text) Then
                MessageBox.Show("Debe introducir el NIF del proveedor", "No se ha introducido NIF", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ElseIf (String.IsNullOrEmpty(txtNombre.Text)) Then
                If Not EstadoLicencia.VersionNotasDeDespacho Then
                    MessageBox.Show("Debe introducir el Nombre del proveedor", "No se ha introducido Nombre", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    MessageBox.Show("Debe introducir el Nombre del modelo", "No se ha introducido Nombre", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Else
                ' A value that passes neither Verificar_CIF nor Verificar_NIF can still be kept if
                ' the user confirms. The check is skipped in VersionNotasDeDespacho mode.
                If Not EstadoLicencia.VersionNotasDeDespacho AndAlso Not Verificar_CIF(txtNif.Text) Then
                    If Not Verificar_NIF(txtNif.Text) Then
                        If MessageBox.Show("El NIF que se ha introducido parece no ser correcto" & vbNewLine & vbNewLine & "¿Desea asignar este NIF a pesar de que no sea correcto?", "Asignación de NIF de Proveedor", MessageBoxButtons.YesNo) = MsgBoxResult.No Then
                            Exit Sub
                        End If
                    End If
                End If
                'Antes de guardar el nuevo proveedor verificar que no existen en provannadidos ni en m_proveedores
                If CUserFact.m_Proveedores IsNot Nothing Then
                    ' Duplicate test: NIFs are compared upper-cased with dashes removed, or
                    ' against the NIFCIF-normalised input, and names are compared exactly.
                    ' Example: typed "b-1234" clashes with a stored "B1234". The first clash stops
                    ' the registration and leaves the form in add mode.
                    For Each proveedor As CProveedor In CUserFact.m_Proveedores
                        Dim valor As String = proveedor.NIF.ToUpper.Replace("-", "")
                        If valor = txtNif.Text.ToUpper.Replace("-", "") OrElse valor = M_Arrays.NIFCIF(txtNif.Text) Then
                            MsgBox("Ya existe un proveedor registrado en la base de datos con el mismo NIF", MsgBoxStyle.Exclamation, "El proveedor no se ha registrado en la base de datos")
                            Exit Sub
                        ElseIf proveedor.Nombre = txtNombre.Text Then
                            If Not EstadoLicencia.VersionNotasDeDespacho Then
                                MsgBox("Ya existe un proveedor registrado en la base de datos con el mismo Nombre", MsgBoxStyle.Exclamation, "El proveedor no se ha registrado en la base de datos")
                            Else
                                MsgBox("Ya existe un modelo registrado en la base de datos con el mismo Nombre", MsgBoxStyle.Exclamation, "El modelo no se ha registrado en la base de datos")
                            End If
                            Exit Sub
                        End If

                    Next
                End If
                If provannadidos IsNot Nothing Then
                    ' Repeats the same test against the suppliers added earlier in this session.
                    For Each proveedor As CProveedor In provannadidos
                        Dim valor As String = proveedor.NIF.ToUpper.Replace("-", "")
                        If valor = txtNif.Text.ToUpper.Replace("-", "") OrElse valor = M_Arrays.NIFCIF(txtNif.Text) Then
                            MsgBox("Ya existe un proveedor registrado en la base de datos con el mismo NIF", MsgBoxStyle.Exclamation, "El proveedor no se ha registrado en la base de datos")
                            Exit Sub
                        ElseIf proveedor.Nombre = txtNombre.Text Then
                            If Not EstadoLicencia.VersionNotasDeDespacho Then
                                MsgBox("Ya existe un proveedor registrado en la base de datos con el mismo Nombre", MsgBoxStyle.Exclamation, "El proveedor no se ha registrado en la base de datos")
                            Else
                                MsgBox("Ya existe un modelo registrado en la base de datos con el mismo Nombre", MsgBoxStyle.Exclamation, "El modelo no se ha registrado en la base de datos")
                            End If
                            Exit Sub
                        End If
                    Next
                End If

                Dim texto As String = Nothing

                Dim validacionIVAGeneral As Integer
                Dim validacionIVAReducido As Integer
                Dim validacionIVASuperReducido As Integer
                Dim filtroocr As Integer
                Dim porcentajeRetencion As Double
                ' The percentage must parse as a number before anything is created; the value is
                ' later stored with CInt.
                If Not Double.TryParse(txtPorcentajeRetencion.Text, porcentajeRetencion) Then
                    MsgBox("Solo puede introducir numeros", MsgBoxStyle.Exclamation, "Error al introducir la retención")
                    Exit Sub
                End If


                If cmbPais.SelectedItem IsNot Nothing Then
                    texto = DirectCast(cmbPais.SelectedItem, Item).Texto
                End If

                If chkIVAGeneral.Checked Then
                    validacionIVAGeneral = 1
                Else
                    validacionIVAGeneral = 0
                End If

                If chkIVAReducido.Checked Then
                    validacionIVAReducido = 1
                Else
                    validacionIVAReducido = 0
                End If

                If chkIVASuperReducido.Checked Then
                    validacionIVASuperReducido = 1
                Else
                    validacionIVASuperReducido = 0
                End If

                ' Converts the combo index to a FiltroOCR value: index 0 gives 0, index 1 gives
                ' 10, and index k from 2 to 10 gives k - 1 (index 3 gives 2).
                ' MostrarPaginaYFiltroOCR applies the inverse.
                Select Case cmbFiltroOCR.SelectedIndex
                    Case 0
                        filtroocr = 0
                    Case 1
                        filtroocr = 10
                    Case 2
                        filtroocr = 1
                    Case 3
                        filtroocr = 2
                    Case 4
                        filtroocr = 3
                    Case 5
                        filtroocr = 4
                    Case 6
                        filtroocr = 5
                    Case 7
                        filtroocr = 6
                    Case 8
                        filtroocr = 7
                    Case 9
                        filtroocr = 8
                    Case 10
                        filtroocr = 9
                End Select

                ' The NIF is stored in its NIFCIF-normalised form. Person type and residence come
                ' from the Item values, and the formats come from the form-level fields chosen
                ' before the supplier existed.
                prov = New CProveedor(DirectCast(cmbTipoPersona.SelectedItem, Item).Valor, DirectCast(cmbTipoResidencia.SelectedItem, Item).Valor, M_Arrays.NIFCIF(txtNif.Text), txtNombre.Text, txtDireccion.Text, txtCodPostal.Text, txtCiudad.Text, txtProvincia.Text, texto, validacionIVAGeneral, validacionIVAReducido, validacionIVASuperReducido, FormatoNumero, FormatoFecha, txtPagTotal.Text, filtroocr)
                txtNif.ReadOnly = True
                btnNif.Enabled = True
                btnNombreNif.Visible = True
                If chkFacturaRetencion.Checked = True Then
                    prov.FactRetencion = 1
                Else
                    prov.FactRetencion = 0
                End If
                prov.FactPorcentajeRetencion = CInt(txtPorcentajeRetencion.Text)
                provannadidos.Add(prov)
                cmbProveedores.Items.Add(prov)
                prov.Annadido = 1
                ' Selecting while bAddUnItem is still True runs the selection handler without
                ' overwriting ProvAnterior. The ItemEmpresa is created only afterwards, so the
                ' name combo is updated by hand below.
                cmbProveedores.SelectedItem = prov

                'Cargamos el proveedor recién añadido en el ComboBox de nombres
                Dim NewProvEmp As New ItemEmpresa(prov, Color.Black)
                cmbProveedoresNombre.Items.Add(NewProvEmp)
                cmbProveedoresNombre.SelectedItem = NewProvEmp

                cmbProveedores.Visible = True
                cmbProveedoresNombre.Visible = True

                btnEliminar.Text = "Eliminar"
                btnEliminar.Image = My.Resources.prohibitivo
                btnGuardar.Enabled = True
                btnBuscar.Enabled = True
                btnCCC.Enabled = True
                btnDatos.Enabled = True
                btnCCC.Enabled = True
                btnImportarProveedores.Enabled = True
                lbTitulo.Text = seleccioneProveedor
                lbNombreNif.Visible = True
                lbTitulo.Visible = True

                DirectCast(sender, Button).Text = My.Resources.Cadenas.AddProveedor
                bAddUnItem = False
                ' Closing without saving will prompt, because the new supplier lives only in
                ' provannadidos so far.
                bHayCambios = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Validates the form, merges pending additions, deletions and edits into the in-memory lists,
    ''' persists them when the stored list loaded successfully, and then closes with OK.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        If bForzarSeleccion Then
            If cmbProveedores.SelectedItem Is Nothing Then
                MessageBox.Show("Debe seleccionar un Proveedor", "Selección de Proveedor")
                Return
            End If
        End If
        ' NIF and name are required only when a supplier is selected.
        If cmbProveedores.SelectedItem IsNot Nothing Then
            If String.IsNullOrEmpty(txtNif.Text) Then
                MessageBox.Show("Debe introducir el NIF del proveedor", "No se ha introducido NIF", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            ElseIf (String.IsNullOrEmpty(txtNombre.Text)) Then
                MessageBox.Show("Debe introducir el Nombre del proveedor", "No se ha introducido Nombre", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If
        ' An empty page setting is set to "1", the value for page option 0.
        If prov IsNot Nothing AndAlso prov.FactPagTotal = "" Then
            prov.FactPagTotal = "1"
        End If
        ' A duplicate name is reverted to NombreAnterior, but saving continues.
        If Me.bCambiosProvSelec Then
            MismoNombreEnModificacionProv(Me.prov, Me.NombreAnterior, Me.bCambiosProvSelec)
        End If
        'Se guarda el Proveedor para la siguiente utilización en Sesión
        'Guardamos los cambios en memoria (Diccionario de Proveedores de DigiFactIn )
        If CUserFact.ProveedoresSesion Is Nothing Then
            ' Without a session list, any deletion rebuilds m_Proveedores from the NIF combo
            ' items. Those items already include this session's additions, and also the marked
            ' suppliers when DesdeBD() kept them listed. With additions only, the new suppliers
            ' are appended.
            If proveliminados.Count > 0 Then
                CUserFact.m_Proveedores.Clear()
                For Each Proveedor As CProveedor In cmbProveedores.Items
                    CUserFact.m_Proveedores.Add(Proveedor)
                Next
                bCambiosGuardados = True
            ElseIf provannadidos.Count > 0 Then
                For Each provNuevo As CProveedor In provannadidos
                    CUserFact.m_Proveedores.Add(provNuevo)
                Next

                bCambiosGuardados = True
            Else
                If Me.bCambiosProvSelec Then
                    bCambiosGuardados = True
                End If
            End If
        Else
            ' With a session list, deletions rebuild the session list from the combo and remove
            ' the marked suppliers from the master list.
            If proveliminados.Count > 0 Then
                CUserFact.ProveedoresSesion.Clear()
                For Each Proveedor As CProveedor In cmbProveedores.Items
                    CUserFact.ProveedoresSesion.Add(Proveedor)

                Next
                For Each Proveedor As CProveedor In proveliminados
                    CUserFact.m_Proveedores.Remove(Proveedor)

                Next

                bCambiosGuardados = True
            End If

            If provannadidos.Count > 0 Then
                ' Additions always go into the master list. They go into the session list only
                ' when no rebuild happened, because a rebuilt session list already holds them from
                ' the combo.
                If proveliminados.Count = 0 Then
                    For Each provNuevo As CProveedor In provannadidos
                        CUserFact.ProveedoresSesion.Add(provNuevo)
                        CUserFact.m_Proveedores.Add(provNuevo)

                    Next
                Else
                    For Each provNuevo As CProveedor In provannadidos
                        CUserFact.m_Proveedores.Add(provNuevo)
                    Next
                End If

                bCambiosGuardados = True
            End If

            If Me.bCambiosProvSelec Then
                bCambiosGuardados = True
            End If
        End If

        ' Persists only when the stored list loaded earlier (ConfProveedores). Stored suppliers
        ' that are missing from memory by NIF and name, and are not deleted, are merged back
        ' before writing, so writing does not drop them. More than 100 stored suppliers brings up
        ' a wait indicator.
        If ConfProveedores AndAlso bCambiosGuardados Then
            Dim lstProveedoresGuardarCambios As ColProveedores = ObtenerProveedores()
            If lstProveedoresGuardarCambios.Count > 100 Then
                TopMost = False
                ComenzarEsperaPlain("Cargando contenido...")
            End If

            Dim contador As Integer = 0
            'Se añaden los proveedores guardados que no estén en memoria ni se hayan eliminado
            For Each prov1 As CProveedor In lstProveedoresGuardarCambios
                If Not proveliminados.Contains(prov1.NIF) AndAlso Not CUserFact.m_Proveedores.Contains(prov1.NIF) AndAlso Not ColeccionContieneProveedorConNombre(CUserFact.m_Proveedores, prov1.Nombre) Then
                    CUserFact.m_Proveedores.Add(prov1)
                End If
                contador += 1
            Next

            GuardarProveedores(CUserFact.m_Proveedores)
            ' Deleted suppliers leave the stored dictionary only after the merged list has been
            ' written.
            EliminarProveedoresDelDiccionario(proveliminados)

        ElseIf Not ConfProveedores Then
            MsgBox("No se guardarán los nuevos proveedores creados porque anteriormente no se han podido cargar los proveedores desde el archivo de configuración", MsgBoxStyle.Critical, "Error al guardar la configuración")
        End If


        ' Mono raises FormClosing as soon as DialogResult is set, so the change flags are cleared before it.
        bHayCambios = False

        bCambiosProvSelec = False
        ' DialogResult is OK even when nothing changed; callers read bCambiosGuardados to learn
        ' whether anything was altered.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.TopMost = True
        terminarEsperaPlain()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Records the combo index the first time the box is entered for an existing supplier; -1 means
    ''' nothing has been recorded yet.
    ''' </summary>
    Private Sub cmbTipoPersona_Enter(sender As Object, e As EventArgs) Handles cmbTipoPersona.Enter
        If Not prov Is Nothing Then
            If Not Me.cmbTipoPersona.SelectedItem Is Nothing Then
                If Me.IndTipoPersonaAnterior = -1 AndAlso Me.bAddUnItem = False Then
                    Me.IndTipoPersonaAnterior = cmbTipoPersona.SelectedIndex
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the choice into prov at once (index 1 gives Tipo 0, otherwise 1). During a load
    ''' bCambiosProvSelec is still set here, which is why the selection handlers save and restore it
    ''' around the load.
    ''' </summary>
    Private Sub cmbTipoPersona_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoPersona.SelectedIndexChanged
        If Not prov Is Nothing Then

            If Not Me.cmbTipoPersona.SelectedItem Is Nothing Then
                prov.Tipo = IIf(Me.cmbTipoPersona.SelectedIndex = 1, 0, 1)
                If Me.bAddUnItem = False Then
                    Me.bCambiosProvSelec = True
                    If Not Me.bCargandoProveedores Then
                        prov.Modificado = 1
                        notificarModificado(prov)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub cmbTipoResidencia_Enter(sender As Object, e As EventArgs) Handles cmbTipoResidencia.Enter
        If Not prov Is Nothing Then
            If Not Me.cmbTipoResidencia.SelectedItem Is Nothing Then
                If Me.IndTipoResidenciaAnterior = -1 AndAlso Me.bAddUnItem = False Then
                    Me.IndTipoResidenciaAnterior = cmbTipoResidencia.SelectedIndex
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like the person-type handler, with index i giving TipoResidencia 2 - i. Any exception
    ''' is reported and logged instead of leaving the event handler.
    ''' </summary>
    Private Sub cmbTipoResidencia_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoResidencia.SelectedIndexChanged
        Try


            If Not prov Is Nothing Then
                If Not Me.cmbTipoResidencia.SelectedItem Is Nothing Then
                    If TypeOf prov Is CProveedor Then
                        prov.TipoResidencia = IIf(Me.cmbTipoResidencia.SelectedIndex = 0, 2, IIf(Me.cmbTipoResidencia.SelectedIndex = 2, 0, 1))
                        If Me.bAddUnItem = False Then
                            Me.bCambiosProvSelec = True
                            If Not Me.bCargandoProveedores Then
                                prov.Modificado = 1
                                notificarModificado(prov)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Advertencia("ha ocurrido un error inexperado")
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking an editable field pastes the clipboard text after quitarCaracteresRaros.
    ''' txtNif's double-click also reaches CambiarNif: a read-only NIF goes through that dialog, and
    ''' an editable NIF (in add mode) is pasted here.
    ''' </summary>
    Private Sub txtNif_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNombre.DoubleClick, txtDireccion.DoubleClick, txtCodPostal.DoubleClick, txtProvincia.DoubleClick, txtNif.DoubleClick, txtCiudad.DoubleClick
        If Not DirectCast(sender, TextBox).ReadOnly AndAlso Clipboard.ContainsText Then
            DirectCast(sender, TextBox).Text = M_Arrays.quitarCaracteresRaros(Clipboard.GetText())
        End If

    End Sub


    ''' <summary>
    ''' Changing an existing supplier's NIF goes through a confirmation dialog, prefilled from the
    ''' clipboard and made 105 px taller to fit its text. Assigning the result to txtNif fires
    ''' txtNif_TextChanged, which makes the actual change.
    ''' </summary>
    Private Sub CambiarNif(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNif.DoubleClick, btnNif.Click
        If txtNif.ReadOnly Then
            Dim frm As New FrmInputBox("Cambiar el NIF de Proveedor supone modificaciones de gran envergadura en DigiFactIn." & vbNewLine & vbNewLine & "Si se ha Firmado un Período de Liquidación Tributaria que contenga documentos emitidos por este Proveedor, se duplicará este Proveedor para evitar incongruencias con los datos Firmados." & vbNewLine & vbNewLine & "Si desea continuar introduzca el NIF y pulse Aceptar.", "Cambio de NIF de Proveedor")
            If Clipboard.ContainsText Then
                frm.txtEntrada.Text = M_Arrays.quitarCaracteresRaros(Clipboard.GetText())
            End If
            frm.TopMost = True
            frm.Height += 105
            If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtNif.Text = frm.txtEntrada.Text
                If Not bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
            End If
            frm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Applies a NIF typed or pasted for the shown supplier. Differences only in letter case are
    ''' ignored, and a value already held in either list is refused and the box reset.
    ''' </summary>
    Private Sub txtNif_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNif.TextChanged
        If prov Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(txtNif.Text) Then
            Exit Sub
        End If

        Dim nifAnterior As String = prov.NIF
        Dim bCambiado As Boolean = False

        If txtNif.Text.ToUpper <> prov.NIF.ToUpper Then

            If (Not CUserFact.m_Proveedores.Contains(txtNif.Text) AndAlso Not CUserFact.m_Proveedores.Contains(txtNif.Text.ToUpper) AndAlso Not provannadidos.Contains(txtNif.Text)) AndAlso Not provannadidos.Contains(txtNif.Text.ToUpper) Then
                Dim valor As Integer
                ' A CambiarNIF result of 0 means the change was accepted. A result of 2 leads to a
                ' confirmation and a forced retry with True, and any other result leaves the
                ' change unapplied.
                valor = prov.CambiarNIF(txtNif.Text)
                If Not bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
                If valor = 2 Then
                    If MessageBox.Show("El NIF que se ha introducido parece no ser correcto" & vbNewLine & vbNewLine & "¿Desea asignar este NIF a pesar de que no sea correcto?", "Cambio de NIF de Proveedor", MessageBoxButtons.YesNo) = MsgBoxResult.Yes Then
                        If prov.CambiarNIF(txtNif.Text, True) = 0 Then
                            bCambiado = True
                        End If
                    Else
                        ' Declining puts the old NIF back; the re-entered handler sees the same
                        ' NIF and does nothing.
                        txtNif.Text = nifAnterior
                        If Not bCargandoProveedores Then
                            prov.Modificado = 0
                        End If
                    End If
                ElseIf valor = 0 Then
                    bCambiado = True
                End If
                ' After a change, a master-list supplier that still carries the old NIF is added
                ' to both combos, and the entry with the new NIF is selected.
                If bCambiado Then
                    For Each otroprov As CProveedor In CUserFact.m_Proveedores
                        If otroprov.NIF = nifAnterior Then
                            cmbProveedores.Items.Add(otroprov)
                            cmbProveedoresNombre.Items.Add(New ItemEmpresa(otroprov, Color.Black))
                            Exit For
                        End If
                    Next
                    bCambiosGuardados = True
                    For Each oProv As CProveedor In cmbProveedores.Items
                        If oProv.NIF.ToUpper = txtNif.Text.ToUpper Then
                            cmbProveedores.SelectedItem = oProv
                            Exit For
                        End If
                    Next

                End If
                ' Shows the NIF as CProveedor stores it; the nested TextChanged finds it equal and
                ' returns.
                txtNif.Text = prov.NIF
            Else
                MsgBox("Ya existe un proveedor registrado en la base de datos con el mismo NIF", MsgBoxStyle.Exclamation, "No se puede asignar ese NIF")
                txtNif.Text = prov.NIF
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the name into prov. NombreAnterior takes the name combo's text, which still shows the
    ''' name from before the edit, for use by the duplicate-name rollback.
    ''' </summary>
    Private Sub txtNombre_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNombre.TextChanged
        If Not (Me.prov Is Nothing) AndAlso Not Me.IsTextboxNull(txtNombre) Then

            Me.prov.Nombre = Me.txtNombre.Text
            If Me.bAddUnItem = False Then
                Me.bCambiosProvSelec = True
                If Not Me.bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
                Me.NombreAnterior = cmbProveedoresNombre.Text

            End If
        End If
        SetTextboxNotNull(txtNombre)
    End Sub

    ''' <summary>
    ''' Records only the first original address. The null mark skips the moment right after the code
    ''' has cleared the box.
    ''' </summary>
    Private Sub txtDireccion_Enter(sender As Object, e As EventArgs) Handles txtDireccion.Enter
        If Not (prov Is Nothing) AndAlso Not IsTextboxNull(txtDireccion) Then
            'repetimos, solo al principio guardamos el valor, no vamos cambiando el antiguo.
            If Me.DireccionAnterior Is Nothing AndAlso Me.bAddUnItem = False Then
                Me.DireccionAnterior = txtDireccion.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pattern shared by the field handlers: write into prov, mark the supplier edited unless
    ''' adding, set Modificado unless loading, then consume the box's null mark.
    ''' </summary>
    Private Sub txtDireccion_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDireccion.TextChanged
        If Not (Me.prov Is Nothing) AndAlso Not IsTextboxNull(txtDireccion) Then


            Me.prov.Direccion = Me.txtDireccion.Text
            If Me.bAddUnItem = False Then
                Me.bCambiosProvSelec = True
                If Not Me.bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
            End If
        End If

        SetTextboxNotNull(txtDireccion)

    End Sub

    Private Sub txtCodPostal_Enter(sender As Object, e As EventArgs) Handles txtCodPostal.Enter
        If Not (Me.prov Is Nothing) AndAlso Not IsTextboxNull(txtCodPostal) Then
            'repetimos, solo al principio guardamos el valor, no vamos cambiando el antiguo.
            If Me.CodPostalAnterior Is Nothing AndAlso Me.bAddUnItem = False Then
                Me.CodPostalAnterior = txtCodPostal.Text
            End If
        End If
    End Sub

    Private Sub txtCodPostal_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCodPostal.TextChanged
        ' The value is filtered through EsNumero first; assigning Text here re-enters this handler
        ' whenever the filter changes the value.
        txtCodPostal.Text = EsNumero(txtCodPostal.Text, True, True)
        If Not (Me.prov Is Nothing) AndAlso Not IsTextboxNull(txtCodPostal) Then


            Me.prov.codPostal = Me.txtCodPostal.Text
            If Me.bAddUnItem = False Then
                Me.bCambiosProvSelec = True
                If Not Me.bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
            End If
        End If
        SetTextboxNotNull(txtCodPostal)

    End Sub

    Private Sub txtCiudad_Enter(sender As Object, e As EventArgs) Handles txtCiudad.Enter
        If Not (Me.prov Is Nothing) AndAlso Not IsTextboxNull(txtCiudad) Then
            'repetimos, solo al principio guardamos el valor, no vamos cambiando el antiguo.
            If Me.CiudadAnterior Is Nothing AndAlso Me.bAddUnItem = False Then
                Me.CiudadAnterior = txtCiudad.Text
            End If
        End If
    End Sub

    Private Sub txtCiudad_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCiudad.TextChanged
        If Not (Me.prov Is Nothing) AndAlso Not IsTextboxNull(txtCiudad) Then


            Me.prov.Ciudad = Me.txtCiudad.Text
            If Me.bAddUnItem = False Then
                Me.bCambiosProvSelec = True
                If Not Me.bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
            End If
        End If
        SetTextboxNotNull(txtCiudad)

    End Sub

    Private Sub txtProvincia_Enter(sender As Object, e As EventArgs) Handles txtProvincia.Enter
        If Not (Me.prov Is Nothing) AndAlso Not IsTextboxNull(txtProvincia) Then
            'repetimos, solo al principio guardamos el valor, no vamos cambiando el antiguo.
            If Me.ProvinciaAnterior Is Nothing AndAlso Me.bAddUnItem = False Then
                Me.ProvinciaAnterior = txtProvincia.Text
            End If
        End If
    End Sub

    Private Sub txtProvincia_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtProvincia.TextChanged
        If Not (Me.prov Is Nothing) AndAlso Not IsTextboxNull(txtProvincia) Then


            Me.prov.Provincia = Me.txtProvincia.Text
            If Me.bAddUnItem = False Then
                Me.bCambiosProvSelec = True
                If Not Me.bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
            End If
        End If
        SetTextboxNotNull(txtProvincia)
    End Sub

    ''' <summary>
    ''' Records the displayed "code - name" text on the first entry.
    ''' </summary>
    Private Sub cmbPais_Enter(sender As Object, e As EventArgs) Handles cmbPais.Enter
        If Not (Me.prov Is Nothing) AndAlso Me.cmbPais.SelectedItem IsNot Nothing Then
            'repetimos, solo al principio guardamos el valor, no vamos cambiando el antiguo.
            If Me.PaisAnterior Is Nothing AndAlso Me.bAddUnItem = False Then
                Me.PaisAnterior = cmbPais.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the displayed "code - name" text as Pais; this combo has no null mark.
    ''' </summary>
    Private Sub cmbPais_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPais.TextChanged
        If Not (Me.prov Is Nothing) AndAlso Me.cmbPais.Text IsNot Nothing Then


            Me.prov.Pais = Me.cmbPais.Text
            If Me.bAddUnItem = False Then
                Me.bCambiosProvSelec = True
                If Not Me.bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the session constructor sets this flag, so other openings leave the shared session
    ''' state untouched.
    ''' </summary>
    Private Sub FrmEdProveedores_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If Me.bLimpiarProveedoresSesion Then
            CUserFact.ProveedoresSesion = Nothing
            CUserFact.bNoMasProveedores = False
        End If
    End Sub

    ''' <summary>
    ''' Only closes by the user prompt. Yes cancels the close, runs the save, and allows the close
    ''' only if saving ended with DialogResult OK, so a validation failure keeps the form open. No
    ''' rolls back the current supplier's edits and replaces the in-memory master list with the
    ''' stored one.
    ''' </summary>
    Private Sub FrmEdProveedores_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            If Me.bHayCambios Or Me.bCambiosProvSelec Then
                'si es así, mostramos el mensaje de "¿Desea guardar los cambios?" a modo de confirmación. 
                If MessageBox.Show("Hay cambios por guardar" & vbNewLine & "Desea guardar los cambios que se han efectuado", "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                    e.Cancel = True
                    btnGuardar_Click(Me, New EventArgs)
                    e.Cancel = (DialogResult <> System.Windows.Forms.DialogResult.OK)

                Else
                    PonerValoresAnterioresEnProveedorModif(prov)

                    CUserFact.m_Proveedores = ObtenerProveedores()

                End If

            End If
        End If
    End Sub

    Private Sub FrmEdProveedores_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Opens the accounts dialog for the shown supplier; its saved flag is carried into
    ''' bCambiosGuardados.
    ''' </summary>
    Private Sub btnCCC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCCC.Click
        If Not (Me.prov Is Nothing) Then


            Dim frm = New FrmCuentas(Me.prov, "")
            frm.ShowDialog()
            If frm.bCambiosGuardados Then
                Me.bCambiosGuardados = True
            End If
            frm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' The search dialog opens over this form. On OK its ProvSelec becomes the selection, which
    ''' loads it through the selection handler.
    ''' </summary>
    Private Sub btnBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscar.Click
        Dim frm = New FrmBuscarProveedor

        frm.Location = New Point(Me.Location.X, Me.Location.Y)
        frm.TopMost = Me.TopMost

        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.cmbProveedores.SelectedItem = frm.ProvSelec
        End If
        frm.Dispose()
    End Sub

    Private Sub pctAyuda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PctAyuda.Click

        MostrarAyuda("Manuales\5.2.- Proveedores.pdf")

        Me.PctAyuda.BackColor = Color.Transparent
        Me.PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub pctAyuda_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PctAyuda.MouseEnter
        ' Hover highlight for the help icon; Click and MouseLeave restore the plain look.
        Me.PctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)
        Me.PctAyuda.BorderStyle = BorderStyle.FixedSingle
        Me.PctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PctAyuda.MouseLeave
        Me.PctAyuda.BackColor = Color.Transparent
        Me.PctAyuda.BorderStyle = BorderStyle.None
    End Sub
    ''' <summary>
    ''' Escape closes the form, with the unsaved-changes prompt, and F1 opens the help manual. Other
    ''' keys keep the default handling.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            Me.Close()
            Return True
        ElseIf keyData = Keys.F1 Then
            pctAyuda_Click(PctAyuda, New EventArgs)
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
        Return False
    End Function

#Region " Selección por Nombre o NIF "
    ''' <summary>
    ''' Clicking the label or its frame behaves like the arrow button.
    ''' </summary>
    Private Sub Nombre_Nif_click(sen As Object, e As EventArgs) Handles rctNombreNif.Click, lbNombreNif.Click
        Button1_Click(sen, e)
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNombreNif.Click
        If btnNombreNif.Enabled Then
            ' The menu opens just under the label.
            ctMenuXNif.Show(Me, New Point(lbNombreNif.Left, lbNombreNif.Top + lbNombreNif.Height))
        End If
    End Sub

    ''' <summary>
    ''' Switches between the NIF and name combos, saves the choice in the configuration at once, and
    ''' sets bVisualizacionNIFNombreCambiada for the caller.
    ''' </summary>
    Private Sub PorNombreToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmnPorNombre.Click
        If cmbProveedores.Visible Then
            cmbProveedores.Visible = False
            cmbProveedores.Enabled = False
            lbNombreNif.Text = "Por Nombre"
            tsmnPorNombre.Text = "Por Nif"
            cmbProveedoresNombre.Visible = True
            cmbProveedoresNombre.Enabled = True
            cmbProveedoresNombre.Focus()
            CUserFact.m_Configuracion.MostrarPorNombre = 1
        Else
            cmbProveedores.Visible = True
            cmbProveedores.Enabled = True
            cmbProveedores.Focus()
            lbNombreNif.Text = "Por NIF"
            tsmnPorNombre.Text = "Por Nombre"
            cmbProveedoresNombre.Visible = False
            cmbProveedoresNombre.Enabled = False
            CUserFact.m_Configuracion.MostrarPorNombre = 0
        End If
        lbNombreNif.Visible = True
        bVisualizacionNIFNombreCambiada = True
        CUserFact.m_Configuracion.GuardarCambios()

    End Sub
#End Region

    ''' <summary>
    ''' Opens the per-supplier automatic configuration dialog with the same TopMost setting as this
    ''' form.
    ''' </summary>
    Private Sub btnDatos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDatos.Click
        If Not (Me.prov Is Nothing) Then
            Dim frm = New FrmConfigAutoProveedores(Me.prov)
            frm.TopMost = Me.TopMost
            frm.ShowDialog()
            frm.Dispose()

        End If
    End Sub

    ''' <summary>
    ''' Toggles only the direct children of the form whose Tag equals 1; controls inside containers
    ''' are not reached.
    ''' </summary>
    Private Sub HabilitarElementos(ByVal habilitacion As Boolean)
        For Each ctrl As Control In Me.Controls
            If ctrl.Tag = 1 Then
                ctrl.Enabled = habilitacion
            End If
        Next
    End Sub
    ''' <summary>
    ''' Imports suppliers from a chosen XML file through a new CUserFact; a result above 0 reports
    ''' UltimaExcepcion and stops. On success both combos are cleared and refilled from the master
    ''' list plus this session's additions, add mode is left, and the first supplier is selected.
    ''' </summary>
    Private Sub btnImportarProveedores_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportarProveedores.Click

        Dim bCargado As Boolean = False
        Dim fileDialog As New OpenFileDialog()
        fileDialog.Filter = "Archivos XML (*.xml)|*.xml|Todos los archivos (*.*)|*.*"
        fileDialog.Title = "Seleccionar archivo para importar "
        If fileDialog.ShowDialog() = DialogResult.OK Then
            'Se ha seleccionado ya el archivo

            'creamos nueva instancia de userfact sin leernos los datos.
            Dim clsUser As New CUserFact

            If clsUser.RecuperarDatosProveedoresERP(fileDialog.FileName) > 0 Then
                Advertencia(clsUser.UltimaExcepcion)
                fileDialog.Dispose()
                Exit Sub
            End If
            cmbProveedores.Items.Clear()
            cmbProveedoresNombre.Items.Clear()
            bCargado = True

        End If
        fileDialog.Dispose()

        If bCargado Then
            If CUserFact.m_Proveedores Is Nothing Then
                CUserFact.m_Proveedores = ObtenerProveedores()
            End If
            For Each proveedor As CProveedor In CUserFact.m_Proveedores
                cmbProveedores.Items.Add(proveedor)
                cmbProveedoresNombre.Items.Add(New ItemEmpresa(proveedor, Color.Black))
            Next

            If provannadidos.Count > 0 Then
                For Each proveedor As CProveedor In provannadidos
                    cmbProveedores.Items.Add(proveedor)
                    cmbProveedoresNombre.Items.Add(New ItemEmpresa(proveedor, Color.Black))
                Next
            End If

            bCambiosGuardados = True
        End If
        ' The add button's text differs from the add label only in add mode, so this block
        ' restores normal mode after an import.
        If btnAnnadir.Text <> My.Resources.Cadenas.AddProveedor AndAlso cmbProveedores IsNot Nothing AndAlso cmbProveedores.Items.Count > 0 Then
            Me.cmbProveedores.Visible = True
            Me.cmbProveedoresNombre.Visible = True
            btnEliminar.Text = "Eliminar"
            btnEliminar.Image = My.Resources.prohibitivo
            btnGuardar.Enabled = True
            btnBuscar.Enabled = True
            btnCCC.Enabled = True
            lbNombreNif.Text = seleccioneProveedor
            lbTitulo.Text = seleccioneProveedor
            Me.btnNombreNif.Visible = True
            Me.btnAnnadir.Text = My.Resources.Cadenas.AddProveedor
            bAddUnItem = False
        End If

        If cmbProveedores IsNot Nothing AndAlso cmbProveedores.Items.Count > 0 Then cmbProveedores.SelectedIndex = 0

        If bCargado Then
            TopMost = False
            MessageBox.Show("Importación de proveedores terminada", "Importación de proveedores")
            TopMost = True
        End If
    End Sub

    ''' <summary>
    ''' A non-empty m_proveedores_real means a backup copy of the suppliers is in use, so the user
    ''' is warned that changes will have no effect.
    ''' </summary>
    Private Sub FrmEdProveedores_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If Not String.IsNullOrEmpty(CUserFact.m_Configuracion.m_proveedores_real) Then
            Advertencia("Se está trabajando usando una copia de seguridad de ""Proveedores""" & vbNewLine & " Las modificaciones que se registren, ahora no tendrán ningún efecto")
        End If
        cmbProveedoresNombre.Focus()
    End Sub

    Private Sub chkIVAGeneral_Enter(sender As Object, e As EventArgs) Handles chkIVAGeneral.Enter

        If Not (Me.prov Is Nothing) Then
            'repetimos, solo al principio guardamos el valor, no vamos cambiando el antiguo.
            If Me.FactIvaGeneralAnterior = -1 AndAlso Me.bAddUnItem = False Then
                If chkIVAGeneral.Checked Then
                    Me.FactIvaGeneralAnterior = 1
                Else
                    Me.FactIvaGeneralAnterior = 0
                End If
            End If
        End If
    End Sub

    Private Sub chkIVAGeneral_CheckedChanged(sender As Object, e As EventArgs) Handles chkIVAGeneral.CheckedChanged
        If Not (Me.prov Is Nothing) Then
            If chkIVAGeneral.Checked Then
                prov.FactIvaGeneral = 1
            Else
                prov.FactIvaGeneral = 0
            End If
            If Me.bAddUnItem = False Then
                Me.bCambiosProvSelec = True
                If Not Me.bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
            End If
        End If
    End Sub

    Private Sub chkIVAReducido_Enter(sender As Object, e As EventArgs) Handles chkIVAReducido.Enter
        If Not (Me.prov Is Nothing) Then

            'repetimos, solo al principio guardamos el valor, no vamos cambiando el antiguo.
            If Me.FactIvaReducidoAnterior = -1 AndAlso Me.bAddUnItem = False Then
                If chkIVAReducido.Checked Then
                    Me.FactIvaReducidoAnterior = 1
                Else
                    Me.FactIvaReducidoAnterior = 0
                End If
            End If
        End If
    End Sub

    Private Sub chkIVAReducido_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkIVAReducido.CheckedChanged

        If Not (Me.prov Is Nothing) Then

            If chkIVAReducido.Checked Then
                prov.FactIvaReducido = 1
            Else
                prov.FactIvaReducido = 0
            End If
            If Me.bAddUnItem = False Then
                Me.bCambiosProvSelec = True
                If Not Me.bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
            End If
        End If
    End Sub

    Private Sub chkIVASuperReducido_Enter(sender As Object, e As EventArgs) Handles chkIVASuperReducido.Enter
        If Not (Me.prov Is Nothing) Then

            'repetimos, solo al principio guardamos el valor, no vamos cambiando el antiguo.
            If Me.FactIvaSuperReducidoAnterior = -1 AndAlso Me.bAddUnItem = False Then
                If chkIVASuperReducido.Checked Then
                    Me.FactIvaSuperReducidoAnterior = 1
                Else
                    Me.FactIvaSuperReducidoAnterior = 0
                End If
            End If
        End If
    End Sub

    Private Sub chkIVASuperReducido_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkIVASuperReducido.CheckedChanged
        If Not (Me.prov Is Nothing) Then

            If chkIVASuperReducido.Checked Then
                prov.FactIvaSuperReducido = 1
            Else
                prov.FactIvaSuperReducido = 0
            End If
            If Me.bAddUnItem = False Then
                Me.bCambiosProvSelec = True
                If Not Me.bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
            End If
        End If
    End Sub

    Private Sub txtPagTotal_TextChanged(sender As Object, e As EventArgs) Handles txtPagTotal.TextChanged
        If Not (Me.prov Is Nothing) AndAlso Not IsTextboxNull(txtPagTotal) Then

            prov.FactPagTotal = Me.txtPagTotal.Text
            If Me.bAddUnItem = False Then
                Me.bCambiosProvSelec = True
                If Not Me.bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
            End If
        End If
        SetTextboxNotNull(txtPagTotal)
    End Sub


    'Cargamos el Icono del Formulario.
    Private Sub FrmEdProveedores_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' The icon and colour come from the configuration. Any failure is logged and skips the
        ' rest of this method, including the layout changes below.
        Dim rutaDigiFactIn As String = PathDigiFactIn()
        Try

            Dim stringfullpath As String = Path.Combine(rutaDigiFactIn, CUserFact.m_Configuracion.Icono)
            Dim ic As New Icon(stringfullpath)
            Me.Icon = ic
            Dim cc As New ColorConverter
            Me.BackColor = cc.ConvertFromString(CUserFact.m_Configuracion.ColorDeFondo)

            Me.BackColor = Color.WhiteSmoke

            ' In VersionNotasDeDespacho mode the entries are models. The tax, NIF and address
            ' controls are hidden, and the form shrinks by 180 px with the buttons and frame moved
            ' up to match. The name box moves 48 px up and 40 px left and grows 40 px wider.
            If EstadoLicencia.VersionNotasDeDespacho Then
                'Ocultarlos
                Me.lbTipoPersona.Visible = False
                Me.cmbTipoPersona.Visible = False
                Me.lbTipoResidencia.Visible = False
                Me.cmbTipoResidencia.Visible = False
                Me.rctNombreNif.Visible = False
                Me.lbNombreNif.Visible = False
                Me.btnNombreNif.Visible = False
                Me.Text = "Modelos"
                lbTitulo.Text = "Seleccione Modelo a Modificar"
                Me.btnImportarProveedores.Text = "&Importar Modelos"
                Me.lbTieneFactReg.Visible = False
                Me.chkIVAGeneral.Visible = False
                Me.chkIVAReducido.Visible = False
                Me.chkIVASuperReducido.Visible = False
                Me.btnCCC.Visible = False
                Me.lbNif.Visible = False
                Me.btnNif.Visible = False
                Me.txtNif.Visible = False
                Me.lbDireccion.Visible = False
                Me.txtDireccion.Visible = False
                Me.lbCodPostal.Visible = False
                Me.txtCodPostal.Visible = False
                Me.lbCiudad.Visible = False
                Me.txtCiudad.Visible = False
                Me.lbProvincia.Visible = False
                Me.txtProvincia.Visible = False
                Me.lbPais.Visible = False
                Me.cmbPais.Visible = False
                'Hay que moverlos hacia arriba 

                Me.btnDatos.Location = New Point(btnCCC.Location.X, btnCCC.Location.Y)
                cmbProveedoresNombre.Location = New Point(20, 37)
                Dim tamañofinal As New Size(328, 22)
                cmbProveedoresNombre.Size = tamañofinal
                Dim deltapixeles As Integer = 180
                Dim tamañorecuadro As New Size(Me.bordeDatos.Size.Width, Me.bordeDatos.Size.Height - deltapixeles)
                Me.bordeDatos.Size = tamañorecuadro
                Me.LineShape2.EndPoint = New Point(Me.LineShape2.EndPoint.X, Me.LineShape2.EndPoint.Y - deltapixeles)
                Me.btnImportarProveedores.Location = New Point(btnImportarProveedores.Location.X, btnImportarProveedores.Location.Y - deltapixeles)
                Me.btnGuardar.Location = New Point(btnGuardar.Location.X, btnGuardar.Location.Y - deltapixeles)
                Dim tamano As New Size(Me.Size.Width, Me.Size.Height - deltapixeles)
                Me.Size = tamano
                lbNombre.Location = New Point(lbNombre.Location.X, lbNombre.Location.Y - 48)
                txtNombre.Location = New Point(txtNombre.Location.X - 40, txtNombre.Location.Y - 48)
                Dim tamañoTxtNombre As New Size(txtNombre.Width + 40, txtNombre.Height)
                txtNombre.Size = tamañoTxtNombre

            End If
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Edits the number format of the shown supplier, or of the pending new supplier through
    ''' FormatoNumero when none is shown; the form field is updated in both cases.
    ''' </summary>
    Private Sub btnAsignarFormatoNumero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAsignarFormatoNumero.Click
        Dim frmFmtNum As FrmFormatoNumero
        If Not IsNothing(prov) Then
            frmFmtNum = New FrmFormatoNumero(prov.FactFormatoNumero)
        Else
            frmFmtNum = New FrmFormatoNumero(FormatoNumero)
        End If
        If frmFmtNum.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Me.FormatoNumero = frmFmtNum.formatoNumero
            If Not Me.prov Is Nothing Then



                Me.prov.FactFormatoNumero = frmFmtNum.formatoNumero
                If Me.bAddUnItem = False Then
                    Me.bCambiosProvSelec = True
                    If Not Me.bCargandoProveedores Then
                        prov.Modificado = 1
                        notificarModificado(prov)
                    End If
                End If
            End If
        End If
        frmFmtNum.Dispose()
    End Sub

    ''' <summary>
    ''' Same as the number-format button, but for the date format.
    ''' </summary>
    Private Sub btnAsignarFormatoFecha_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAsignarFormatoFecha.Click
        Dim n As FrmFormatoFecha
        If Not IsNothing(prov) Then
            n = New FrmFormatoFecha(prov.FactFormatoFecha)
        Else
            n = New FrmFormatoFecha(FormatoFecha)
        End If
        If n.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Me.FormatoFecha = n.formatoFecha
            If Not Me.prov Is Nothing Then


                Me.prov.FactFormatoFecha = n.formatoFecha
                If Me.bAddUnItem = False Then
                    Me.bCambiosProvSelec = True
                    If Not Me.bCargandoProveedores Then
                        prov.Modificado = 1
                        notificarModificado(prov)
                    End If
                End If
            End If
        End If
        n.Dispose()
    End Sub

    ''' <summary>
    ''' Page option: index 0 stores "1" and index 1 stores "-1". Index 2 stores the typed page
    ''' number, shows its box, and turns a leftover "-1" into "1". The GoTo jumps to the shared
    ''' change tracking.
    ''' </summary>
    Private Sub cmbPagina_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbPagina.SelectedIndexChanged
        If Not IsNothing(prov) Then

            If cmbPagina.SelectedIndex = 0 Then
                prov.FactPagTotal = "1"
                lbNPagina.Visible = False
                txtPagTotal.Visible = False
                GoTo terminoCodigoSubPrograma
            End If
            If cmbPagina.SelectedIndex = 1 Then
                prov.FactPagTotal = "-1"
                lbNPagina.Visible = False
                txtPagTotal.Visible = False
                GoTo terminoCodigoSubPrograma
            End If
            If txtPagTotal.Text = "-1" Then
                txtPagTotal.Text = "1"
            End If

            Me.prov.FactPagTotal = Me.txtPagTotal.Text
            lbNPagina.Visible = True
            txtPagTotal.Visible = True
terminoCodigoSubPrograma:
            If Me.bAddUnItem = False Then
                ' Editing an existing supplier's page option also clears obDatosFactura.
                obDatosFactura = Nothing
                Me.bCambiosProvSelec = True
                If Not Me.bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enables the percentage box even in add mode, before any supplier exists.
    ''' </summary>
    Private Sub chkFacturaRetencion_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFacturaRetencion.CheckedChanged
        If chkFacturaRetencion.Checked Then
            txtPorcentajeRetencion.Enabled = True
        Else
            txtPorcentajeRetencion.Enabled = False
        End If
        If Not (Me.prov Is Nothing) Then

            If chkFacturaRetencion.Checked Then
                prov.FactRetencion = 1
            Else
                prov.FactRetencion = 0
            End If
            If Me.bAddUnItem = False Then
                Me.bCambiosProvSelec = True
                If Not Me.bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
            End If
        End If
    End Sub

    Private Sub chkBaseExenta_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBaseExenta.CheckedChanged
        If Not (Me.prov Is Nothing) Then

            If chkBaseExenta.Checked Then
                prov.FactBaseExenta = 1
            Else
                prov.FactBaseExenta = 0
            End If
            If Me.bAddUnItem = False Then
                Me.bCambiosProvSelec = True
                If Not Me.bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the retention percentage with CInt once it parses as a number. An unparsable value
    ''' only shows a message, yet the supplier is still marked edited.
    ''' </summary>
    Private Sub _TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPorcentajeRetencion.TextChanged

        If Not (Me.prov Is Nothing) AndAlso Not IsTextboxNull(txtPorcentajeRetencion) Then

            Dim txtValue As String
            Dim doubleValue As Double = 0

            txtValue = txtPorcentajeRetencion.Text
            If Double.TryParse(txtValue, doubleValue) Then
                prov.FactPorcentajeRetencion = CInt(txtPorcentajeRetencion.Text)
            Else
                MsgBox("Solo puede introducir numeros", MsgBoxStyle.Exclamation, "Error al introducir la retención")
            End If
            If Me.bAddUnItem = False Then
                Me.bCambiosProvSelec = True
                If Not Me.bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
            End If
        End If
        SetTextboxNotNull(txtPorcentajeRetencion)
    End Sub

    ''' <summary>Shows the supplier's page setting and OCR filter in their combos.</summary>
    Private Sub MostrarPaginaYFiltroOCR(prov As CProveedor)
        'activar el checkbox de páginas en el proveedor
        Select Case prov.FactPagTotal
            ' Values other than "1", "-1" and "2" leave the page combo as it was.
            Case "1"
                cmbPagina.SelectedIndex = 0
                lbNPagina.Visible = False
                txtPagTotal.Visible = False
            Case "-1"
                cmbPagina.SelectedIndex = 1
                lbNPagina.Visible = False
                txtPagTotal.Visible = False
            Case "2"
                cmbPagina.SelectedIndex = 2
                lbNPagina.Visible = True
                txtPagTotal.Visible = True
        End Select
        ' Inverse of the index-to-value mapping: FiltroOCR 0 sits at index 0, 10 at index 1, and k
        ' from 1 to 9 at index k + 1, so 4 selects index 5.
        Select Case prov.FiltroOCR
            Case 0
                cmbFiltroOCR.SelectedIndex = 0
            Case 1
                cmbFiltroOCR.SelectedIndex = 2
            Case 2
                cmbFiltroOCR.SelectedIndex = 3
            Case 3
                cmbFiltroOCR.SelectedIndex = 4
            Case 4
                cmbFiltroOCR.SelectedIndex = 5
            Case 5
                cmbFiltroOCR.SelectedIndex = 6
            Case 6
                cmbFiltroOCR.SelectedIndex = 7
            Case 7
                cmbFiltroOCR.SelectedIndex = 8
            Case 8
                cmbFiltroOCR.SelectedIndex = 9
            Case 9
                cmbFiltroOCR.SelectedIndex = 10
            Case 10
                cmbFiltroOCR.SelectedIndex = 1
        End Select
    End Sub

    ''' <summary>
    ''' Stores the filter value for the selected index, using the mapping shown in btnAnnadir_Click,
    ''' and tracks the edit.
    ''' </summary>
    Private Sub cmbFiltroOCR_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFiltroOCR.SelectedIndexChanged
        If Not (Me.prov Is Nothing) Then
            Select Case cmbFiltroOCR.SelectedIndex
                Case 0
                    prov.FiltroOCR = 0
                Case 1
                    prov.FiltroOCR = 10
                Case 2
                    prov.FiltroOCR = 1
                Case 3
                    prov.FiltroOCR = 2
                Case 4
                    prov.FiltroOCR = 3
                Case 5
                    prov.FiltroOCR = 4
                Case 6
                    prov.FiltroOCR = 5
                Case 7
                    prov.FiltroOCR = 6
                Case 8
                    prov.FiltroOCR = 7
                Case 9
                    prov.FiltroOCR = 8
                Case 10
                    prov.FiltroOCR = 9
            End Select
            If Me.bAddUnItem = False Then
                Me.bCambiosProvSelec = True
                If Not Me.bCargandoProveedores Then
                    prov.Modificado = 1
                    notificarModificado(prov)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the modified banner and paints red the text of every control in the two group boxes
    ''' that has the same type as txtCiudad.
    ''' </summary>
    Private Sub notificarModificado(ByVal proveedor As CProveedor)

        lDesde.Text = "Este proveedor ha sido modificado"
        lDesde.BackColor = Color.DarkRed
        lDesde.ForeColor = Color.White
        lDesde.Visible = True
        For Each c As Control In GroupBox2.Controls

            If c.GetType Is txtCiudad.GetType Then
                c.ForeColor = Color.Red
            End If
        Next
        For Each c As Control In GroupBox1.Controls

            If c.GetType Is txtCiudad.GetType Then
                c.ForeColor = Color.Red
            End If
        Next
    End Sub

    ''' <summary>
    ''' Undoes notificarModificado: hides the banner and returns those controls to black.
    ''' </summary>
    Private Sub notificarNormal(ByVal proveedor As CProveedor)

        lDesde.Text = ""
        lDesde.BackColor = Color.Transparent
        lDesde.ForeColor = Color.Black
        lDesde.Visible = False
        For Each c As Control In GroupBox2.Controls

            If c.GetType Is txtCiudad.GetType Then
                c.ForeColor = Color.Black
            End If
        Next
        For Each c As Control In GroupBox1.Controls

            If c.GetType Is txtCiudad.GetType Then
                c.ForeColor = Color.Black
            End If
        Next
    End Sub

End Class
