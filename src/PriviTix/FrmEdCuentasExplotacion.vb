''' <summary>
''' Edits the cuentas de explotación: the user picks one from a NIF list or a name list, edits its
''' fields in place, adds new ones or deletes them. On save the pending changes are merged into
''' DLLCOM.CUserFact.m_CuentasExplotacion and, when M_Utilidades.ConfCuentasExplotacion is set,
''' written out. The two combo boxes hold the same account objects and keep each other's selection
''' in step, and bNoCambiarCuenta stops their handlers from re-entering each other. Field handlers
''' write text straight into CuentaSeleccionada and note earlier values on Enter, so switching away
''' can put those values back when edits were not saved. Additions and deletions wait in
''' cexannadidas and cexeliminadas until btnGuardar_Click, and FormClosing asks to save while any
''' change flag is set.
''' </summary>
Friend Class FrmEdCuentasExplotacion
    ''' <summary>
    ''' Accounts created in this dialog but not yet merged into the global list. btnGuardar_Click
    ''' appends them, btnAnnadir_Click checks them for a duplicate NIF or name, and the account
    ''' limit check counts them.
    ''' </summary>
    Friend cexannadidas As DLLCOM.ColCuentasExplotacion
    ''' <summary>
    ''' Accounts deleted in this session. While it is non-empty, btnGuardar_Click rebuilds the
    ''' global list from the combo items instead of appending, and the merge with stored accounts
    ''' skips their NIFs.
    ''' </summary>
    Friend cexeliminadas As DLLCOM.ColCuentasExplotacion
    ''' <summary>
    ''' While set, a user close is refused with a warning, and from the fourth try on the
    ''' application exits. Closes for other reasons are refused too. btnGuardar_Click clears it
    ''' before it closes the form.
    ''' </summary>
    Public NoPermitirCerrar As Boolean
    ''' <summary>
    ''' Counts the user closes refused while NoPermitirCerrar is set. FormClosing compares it with
    ''' 3.
    ''' </summary>
    Private QuiereCerrar As UShort
    ''' <summary>
    ''' Raised while constructors and programmatic checkbox changes run, so
    ''' chkCuentaPorDefecto_Click ignores them. Each constructor overload sets it again and clears
    ''' it before returning.
    ''' </summary>
    Private bInicializando As Boolean = True
    ''' <summary>
    ''' Re-entrancy guard shared by the LostFocus and SelectedIndexChanged handlers of both combos.
    ''' Each handler returns at once while it is set and clears it in Finally, so a selection one
    ''' combo pushes into the other does not run the other handler.
    ''' </summary>
    Private bNoCambiarCuenta As Boolean
    ''' <summary>
    ''' Set after a delete or a completed add. Together with bCambiosCuentaSelec and
    ''' bCambiosCuentaDefecto it triggers the save prompt in FormClosing.
    ''' </summary>
    Private bHayCambios As Boolean
    ''' <summary>
    ''' True while an account's values are loaded into the controls. The TextChanged handlers still
    ''' copy the values, but they do not mark the account Modificado or paint it red. It starts True
    ''' until the first load finishes.
    ''' </summary>
    Private bCargandoCuenta As Boolean = True
    ''' <summary>
    ''' True between the first and the second click of btnAnnadir. While it is set, field edits do
    ''' not count as changes to an existing account, no earlier values are captured, and btnEliminar
    ''' acts as Cancel.
    ''' </summary>
    Private bAddUnItem As Boolean
    ''' <summary>
    ''' Set by any field handler that changes the selected existing account. It triggers the save
    ''' prompt, and it also tells PonerValoresAnterioresEnCuentaModif that the captured values must
    ''' be written back.
    ''' </summary>
    Private bCambiosCuentaSelec As Boolean = False
    ''' <summary>
    ''' Read by the caller after the dialog closes. It is set when the global list was rebuilt or
    ''' extended, when a NIF was changed, when the centros dialog saved, or when an import ran.
    ''' </summary>
    Friend bCambiosGuardados As Boolean = False
    Private bYaCambiado As Boolean = False
    ''' <summary>
    ''' Set when the NIF/name view toggle is used. The choice is already persisted there; this flag
    ''' only informs the caller.
    ''' </summary>
    Friend bVisualizacionNIFNombreCambiada As Boolean = False
    ''' <summary>
    ''' Set when the default-account checkbox is clicked. Saving writes the configuration and
    ''' discarding reloads it, except when the owner form is named FrmOpciones.
    ''' </summary>
    Friend bCambiosCuentaDefecto As Boolean = False
    ''' <summary>
    ''' The account selected before the current one, taken on each selection change outside add
    ''' mode. The NIF combo handler reverts its unsaved edits.
    ''' </summary>
    Private CuentaAnterior As DLLCOM.CCuentaExplotacion
    ''' <summary>
    ''' Original field values of the selected account, each captured the first time its control is
    ''' entered; the name is instead taken from the name combo's text on every change. Nothing or -1
    ''' means nothing was captured, and PonerValoresAnterioresEnCuentaModif restores only the fields
    ''' holding a value, then resets them.
    ''' </summary>
    Private NombreAnterior As String
    Private DireccionAnterior As String = Nothing
    Private CodPostalAnterior As String = Nothing
    Private CiudadAnterior As String = Nothing
    Private ProvinciaAnterior As String = Nothing
    Private IndTipoPersonaAnterior As Integer = -1
    Private IndPeriodoImpositivoAnterior As Integer = -1
    Private PaisAnterior As String = Nothing
    Private SelectedIndexAnterior As Integer = 0
    'Variable para saber cuales de los campos tienen valor null
    Private camposnulos As New List(Of TextBox)

#Region "Funciones para el manejo de los campos null"
    ''' <summary>
    ''' A marked box is one whose next TextChanged must not be copied into the account. Each
    ''' clearing step marks a box before setting its Text to "", the handler sees the mark and skips
    ''' the copy, then unmarks it. If the box was already empty, no TextChanged fires and the mark
    ''' stays until that box next changes.
    ''' </summary>
    Private Function IsTextboxNull(ByVal textbox As TextBox) As Boolean
        Return camposnulos.Contains(textbox)
    End Function
    Private Sub SetTextboxNull(ByVal textbox As TextBox)
        ' The Contains check keeps each box in the list at most once, so marking twice is
        ' harmless.
        If Not camposnulos.Contains(textbox) Then
            camposnulos.Add(textbox) 'se le pone valor null
        End If
    End Sub

    Private Sub SetTextboxNotNull(ByVal textbox As TextBox)
        If camposnulos.Contains(textbox) Then
            camposnulos.Remove(textbox) 'se le quita el valor null
        End If
    End Sub
#End Region

    ''' <summary>
    ''' The account the controls show and edit. It is Nothing while a new one is being added, and
    ''' the field handlers then do nothing. Callers read it after the dialog closes.
    ''' </summary>
    Public CuentaSeleccionada As DLLCOM.CCuentaExplotacion
    ''' <summary>
    ''' When set, btnGuardar_Click refuses to close until an account is selected in the NIF combo.
    ''' </summary>
    Private bForzarSeleccion As Boolean

    Public Sub New()
        InitializeComponent()
        Application.EnableVisualStyles()
        'Colocar el formulario en esquina inferior derecha
        Dim x As Integer = Screen.PrimaryScreen.WorkingArea.Width
        Dim y As Integer = Screen.PrimaryScreen.WorkingArea.Height
        ' Puts the form 20 pixels in from the lower-right corner of the working area. For example,
        ' a 1920x1040 area and a 400x300 form give a top-left corner of (1500, 720).
        Dim pos As New Point(x - 20, y - 20)
        pos.X -= Width
        pos.Y -= Height()
        Location = pos
        TopMost = True

        ' Added in this order, index 0 is Juridica and index 1 is Fisica. That is the mapping
        ' (Fisica ↔ 1) used wherever Tipo is turned into an index. The values 1 and 0 are what
        ' btnAnnadir_Click casts to CEmpresa.Persona.
        cmbTipoPersona.Items.Add(New Item("Juridica", 1))
        cmbTipoPersona.Items.Add(New Item("Fisica", 0))

        cexannadidas = New DLLCOM.ColCuentasExplotacion
        cexeliminadas = New DLLCOM.ColCuentasExplotacion

        Try
            Dim doc As New Xml.XmlDocument
            ' The country list lives in the user configuration folder. On first use it is created
            ' from the embedded codigopaises resource, and later the saved file is read instead.
            ' Any failure is logged and leaves the list empty or partial.
            If Not IO.File.Exists(IO.Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario, "codigopaises.xml")) Then
                doc.LoadXml(My.Resources.Resources.codigopaises)
                doc.Save(IO.Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario, "codigopaises.xml"))
            Else
                doc.Load(IO.Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario, "codigopaises.xml"))
            End If

            For Each pais As Xml.XmlNode In doc.DocumentElement.ChildNodes
                ' Each country node needs codigo and nombre attributes. Text and value are both
                ' "codigo - nombre", which is the string stored in an account's Pais and matched
                ' by Texto elsewhere in this class.
                cmbPais.Items.Add(New Item(pais.Attributes("codigo").Value & " - " & pais.Attributes("nombre").Value, pais.Attributes("codigo").Value & " - " & pais.Attributes("nombre").Value))
            Next
        Catch ex As Exception
            M_Global.Log(ex)
        End Try

        ' The global list is loaded only when it is still Nothing. Both combos get the same
        ' account objects, so selections are matched by reference across them.
        If DLLCOM.CUserFact.m_CuentasExplotacion Is Nothing Then DLLCOM.CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
        For Each cuenta As DLLCOM.CCuentaExplotacion In DLLCOM.CUserFact.m_CuentasExplotacion
            cmbCuentasExplotacion.Items.Add(cuenta)
            CmbCuentaExplotacionNombre.Items.Add(New ItemEmpresa(cuenta, Color.Black))
        Next
        ' With no accounts, btnAnnadir_Click runs as if clicked and enters add mode. bAddUnItem is
        ' then True, which later keeps btnAnnadir and btnEliminar enabled under the TipoGestion
        ' restrictions.
        If cmbCuentasExplotacion.Items.Count = 0 Then
            'en el caso de que no haya cuentas de explotación añade una automáticamente
            HabilitarElementos(True)
            btnAnnadir.Text = My.Resources.Cadenas.AddCuenta
            btnAnnadir_Click(btnAnnadir, New EventArgs)
        Else
            cmbCuentasExplotacion.SelectedIndex = 0
        End If
        ' MostrarPorNombre = 1 shows the name combo and any other value shows the NIF combo. The
        ' menu item text offers the view that is not shown.
        If DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 1 Then
            cmbCuentasExplotacion.Visible = False
            cmbCuentasExplotacion.Enabled = False
            lbNombreNif.Text = "Por Nombre"
            tsmnPorNombre.Text = "Por Nif"
            CmbCuentaExplotacionNombre.Visible = True
            CmbCuentaExplotacionNombre.Enabled = True
            CmbCuentaExplotacionNombre.Focus()
        Else
            cmbCuentasExplotacion.Visible = True
            cmbCuentasExplotacion.Enabled = True
            cmbCuentasExplotacion.Focus()
            lbNombreNif.Text = "Por NIF"
            tsmnPorNombre.Text = "Por Nombre"
            CmbCuentaExplotacionNombre.Visible = False
            CmbCuentaExplotacionNombre.Enabled = False
        End If
        ' The configured default account is looked up by NIF in the name list. Selecting it there
        ' cascades into the NIF combo through cmbProveedoresNombre_SelectedIndexChanged. If no
        ' default is set or none matches, the first NIF entry is selected.
        If cmbCuentasExplotacion.Items.Count > 0 Then
            Dim bencontrado As Boolean
            If DLLCOM.CUserFact.m_Configuracion.CuentaPorDefecto IsNot Nothing Then
                For Each item As ItemEmpresa In Me.CmbCuentaExplotacionNombre.Items
                    If item.Empresa.NIF = DLLCOM.CUserFact.m_Configuracion.CuentaPorDefecto Then
                        CmbCuentaExplotacionNombre.SelectedItem = item
                        If DLLCOM.CUserFact.m_Configuracion.TipoGestion = 0 OrElse DLLCOM.CUserFact.CuentaSesion IsNot Nothing Then
                            ' Clearing the selection length removes the text highlight left in the
                            ' name combo's edit area.
                            CmbCuentaExplotacionNombre.SelectionLength = 0
                        End If
                        bencontrado = True
                        Exit For
                    End If
                Next
            End If
            If Not bencontrado Then cmbCuentasExplotacion.SelectedIndex = 0
        End If

        If String.IsNullOrEmpty(btnAnnadir.Text) Then btnAnnadir.Text = My.Resources.Cadenas.AddCuenta
        bInicializando = False

        ' Plug-ins stay unavailable unless ExtenderPlugins is enabled in the configuration.
        If DLLCOM.CUserFact.m_Configuracion.ExtenderPlugins = 0 Then
            btnPlugins.Enabled = False
        End If

        ' With TipoGestion 0 or a session account, adding, deleting, switching accounts and
        ' importing are disabled, except that an add already started can still be confirmed or
        ' cancelled.
        If DLLCOM.CUserFact.m_Configuracion.TipoGestion = 0 OrElse DLLCOM.CUserFact.CuentaSesion IsNot Nothing Then
            btnAnnadir.Enabled = bAddUnItem
            btnEliminar.Enabled = bAddUnItem
            CmbCuentaExplotacionNombre.Enabled = False
            cmbCuentasExplotacion.Enabled = False
            btnNombreNif.Enabled = False
            lbNombreNif.Enabled = False
            rctNombreNif.Enabled = False
            btnImportarCuentaEx.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Same as New(), but with forzarSeleccion the first account is selected and the save button is
    ''' relabelled. btnGuardar_Click will then demand a selection before closing.
    ''' </summary>
    Public Sub New(ByVal forzarSeleccion As Boolean)
        Me.New()
        bInicializando = True
        bForzarSeleccion = forzarSeleccion
        If forzarSeleccion Then
            If cmbCuentasExplotacion.Items.Count > 0 Then cmbCuentasExplotacion.SelectedIndex = 0
            btnGuardar.Image = My.Resources.Colocar
            btnGuardar.Text = My.Resources.Cadenas.CambiaGuardaAColocar
        End If
        bInicializando = False
        Me.TopMost = True
    End Sub
    ''' <summary>
    ''' Selects the given account by reference and falls back to the first item when the object is
    ''' not in the list. With TipoGestion 0 or a session account, add and delete are disabled even
    ''' if add mode had started.
    ''' </summary>
    Public Sub New(ByVal cuenta As DLLCOM.CCuentaExplotacion, ByVal forzarSeleccion As Boolean)
        Me.New(forzarSeleccion)
        bInicializando = True
        If cuenta IsNot Nothing Then
            cmbCuentasExplotacion.SelectedIndex = 0
            For Each item As DLLCOM.CCuentaExplotacion In cmbCuentasExplotacion.Items
                If item Is cuenta Then
                    cmbCuentasExplotacion.SelectedItem = item
                    Exit For
                End If
            Next
            If DLLCOM.CUserFact.m_Configuracion.TipoGestion = 0 OrElse DLLCOM.CUserFact.CuentaSesion IsNot Nothing Then
                btnAnnadir.Enabled = False
                btnEliminar.Enabled = False
            End If
        End If
        bInicializando = False
    End Sub
    ''' <summary>
    ''' Opens in add mode with the name box prefilled from Nuevo. The name reaches an account only
    ''' when the add is confirmed, because CuentaSeleccionada is Nothing until then.
    ''' </summary>
    Public Sub New(ByVal Nuevo As String, ByVal forzarSeleccion As Boolean)
        Me.New(forzarSeleccion)
        bInicializando = True
        btnAnnadir_Click(btnAnnadir, New EventArgs)
        txtNombre.Text = Nuevo
        bInicializando = False
    End Sub
    ''' <summary>
    ''' Like the previous overload, but esNif chooses the target box for Nuevo: the NIF box, which
    ''' is editable in add mode, or the name box.
    ''' </summary>
    Public Sub New(ByVal Nuevo As String, ByVal esNif As Boolean, ByVal forzarSeleccion As Boolean)
        Me.New(forzarSeleccion)
        bInicializando = True
        btnAnnadir_Click(btnAnnadir, New EventArgs)
        If esNif Then
            txtNif.Text = Nuevo
        Else
            txtNombre.Text = Nuevo
        End If
        bInicializando = False
    End Sub
    ''' <summary>
    ''' Shows a single account: the NIF combo and the add and delete buttons are hidden, and the
    ''' given account is added to both lists and selected.
    ''' </summary>
    Public Sub New(ByVal CuentaUnicaAEditar As DLLCOM.CCuentaExplotacion)
        Me.New()
        cmbCuentasExplotacion.Visible = False
        btnAnnadir.Visible = False
        btnEliminar.Visible = False
        ' Both lists are sorted, so the account is selected at the index where Add placed it.
        Dim indice As Integer = cmbCuentasExplotacion.Items.Add(CuentaUnicaAEditar)
        Dim indiceNombre As Integer = CmbCuentaExplotacionNombre.Items.Add(New ItemEmpresa(CuentaUnicaAEditar, Color.Black))
        cmbCuentasExplotacion.SelectedIndex = indice
        CmbCuentaExplotacionNombre.SelectedIndex = indiceNombre
        bInicializando = False
    End Sub
    ''' <summary>
    ''' Cuando se cambia de Cuenta de Explotación
    ''' </summary>
    Private Sub cmbCuentasExplotacion_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCuentasExplotacion.LostFocus
        ' Runs when the user leaves the NIF combo with typed text that matches no item. Answering
        ' No, the default button, clears the text. Yes enters add mode and copies the typed text
        ' into the NIF box.
        If bNoCambiarCuenta Then Return
        bNoCambiarCuenta = True
        Try
            'preguntar si quiere crear una nueva Cuenta de Explotación
            If cmbCuentasExplotacion.SelectedItem Is Nothing AndAlso Not String.IsNullOrEmpty(cmbCuentasExplotacion.Text) Then
                If MessageBox.Show("No se ha registrado ninguna cuenta de explotación con ese nif" & vbCrLf & "¿Desea darlo de alta en la base de datos", "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                    cmbCuentasExplotacion.Text = ""
                    Exit Sub
                Else
                    btnAnnadir_Click(btnAnnadir, New EventArgs)
                    txtNif.Text = cmbCuentasExplotacion.Text
                End If
            End If
        Finally
            bNoCambiarCuenta = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when another account object already has the candidate's name, either among the
    ''' pending additions or in the global list. It then warns and puts NombreAnterior back into the
    ''' account. If no account is given, the ByRef flag is cleared, so the caller's
    ''' bCambiosCuentaSelec drops the pending change. It does nothing while the flag is not set.
    ''' </summary>
    Private Function MismoNombreEnModificacionCuenta(ByRef Cuenta As DLLCOM.CCuentaExplotacion, ByRef NombreAnterior As String, ByRef bCambiosCuentaSelec As Boolean) As Boolean
        MismoNombreEnModificacionCuenta = False
        If bCambiosCuentaSelec Then
            If Cuenta IsNot Nothing Then
                For Each cuentaexp In cexannadidas
                    ' Compared by reference with IsNot, so the account never clashes with itself.
                    ' Names must match exactly.
                    If cuentaexp.Nombre = Cuenta.Nombre AndAlso cuentaexp IsNot Cuenta Then
                        MismoNombreEnModificacionCuenta = True
                        Exit For
                    End If
                Next
                If Not MismoNombreEnModificacionCuenta Then
                    For Each cuentaexp In DLLCOM.CUserFact.m_CuentasExplotacion
                        If cuentaexp.Nombre = Cuenta.Nombre AndAlso cuentaexp IsNot Cuenta Then
                            MismoNombreEnModificacionCuenta = True
                            Exit For
                        End If
                    Next
                End If
            Else
                bCambiosCuentaSelec = False 'si deselecciona la cuenta antes de cambiar de Cuenta se entiende que se decide no seguir con la modificación
            End If
        End If
        If MismoNombreEnModificacionCuenta Then
            MsgBox("Ya existe una cuenta de explotación registrada en la base de datos con el mismo Nombre", MsgBoxStyle.Exclamation, "No se ha podido modificar el Nombre")
            Cuenta.Nombre = NombreAnterior
        End If
    End Function
    ''' <summary>
    ''' Writes each captured earlier value back into the account, then resets each capture to
    ''' Nothing or -1 and clears bCambiosCuentaSelec. For the person type, a captured index of 1
    ''' restores Fisica and 0 restores Juridica.
    ''' </summary>
    Private Sub PonerValoresAnterioresEnCuentaModif(ByRef cuentamodif As DLLCOM.CCuentaExplotacion)
        If bCambiosCuentaSelec AndAlso cuentamodif IsNot Nothing Then
            If NombreAnterior IsNot Nothing Then
                cuentamodif.Nombre = NombreAnterior
                NombreAnterior = Nothing
            End If
            If DireccionAnterior IsNot Nothing Then
                cuentamodif.Direccion = DireccionAnterior
                DireccionAnterior = Nothing
            End If
            If CodPostalAnterior IsNot Nothing Then
                cuentamodif.codPostal = CodPostalAnterior
                CodPostalAnterior = Nothing
            End If
            If CiudadAnterior IsNot Nothing Then
                cuentamodif.Ciudad = CiudadAnterior
                CiudadAnterior = Nothing
            End If
            If ProvinciaAnterior IsNot Nothing Then
                cuentamodif.Provincia = ProvinciaAnterior
                ProvinciaAnterior = Nothing
            End If
            If IndTipoPersonaAnterior <> -1 Then
                cuentamodif.Tipo = IIf(IndTipoPersonaAnterior = 1, DLLCOM.CEmpresa.Persona.Fisica, DLLCOM.CEmpresa.Persona.Juridica)
                IndTipoPersonaAnterior = -1
            End If
            If IndPeriodoImpositivoAnterior <> -1 Then
                cuentamodif.PeriodoTributario = IndPeriodoImpositivoAnterior
                IndPeriodoImpositivoAnterior = -1
            End If
            If PaisAnterior IsNot Nothing Then
                cuentamodif.Pais = PaisAnterior
                PaisAnterior = Nothing
            End If
            bCambiosCuentaSelec = False
        End If
    End Sub

    ''' <summary>
    ''' Makes the chosen NIF item the current account, syncs the name combo and the default
    ''' checkbox, loads the fields and enables the account buttons. Loading the fields raises the
    ''' TextChanged handlers, which set bCambiosCuentaSelec and NombreAnterior. Those states are
    ''' therefore saved before the load and put back after it, and then the previous account's
    ''' unsaved edits are reverted.
    ''' </summary>
    Private Sub cmbProveedores_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCuentasExplotacion.SelectedIndexChanged

        If bNoCambiarCuenta Then Return
        bNoCambiarCuenta = True
        Try
            If cmbCuentasExplotacion.SelectedItem IsNot Nothing Then
                ' In add mode CuentaSeleccionada is Nothing, so CuentaAnterior keeps the account
                ' from before add mode instead of being overwritten with Nothing.
                If Not bAddUnItem Then CuentaAnterior = CuentaSeleccionada
                CuentaSeleccionada = cmbCuentasExplotacion.SelectedItem
                HabilitarElementos(True)
                ' The default account is matched by NIF. Setting Checked under bInicializando
                ' keeps chkCuentaPorDefecto_Click, should it run, from treating this as a user
                ' change.
                If DLLCOM.CUserFact.m_Configuracion.CuentaPorDefecto = CuentaSeleccionada.NIF Then
                    Try
                        bInicializando = True
                        chkCuentaPorDefecto.Checked = True
                    Finally
                        bInicializando = False
                    End Try
                Else
                    chkCuentaPorDefecto.Checked = False
                End If
                ' The loop has no Exit For, so if several name items wrap this object, the last
                ' one stays selected. The guard makes the name combo's handler return at once.
                For Each item As ItemEmpresa In Me.CmbCuentaExplotacionNombre.Items
                    If item.Empresa Is CuentaSeleccionada Then
                        CmbCuentaExplotacionNombre.SelectedItem = item
                    End If
                Next

                'Estas variables son para ver si se está cambiando de registro y es distinto nif y/o nombre
                Dim _bCambiosCuentaSelec As Boolean = bCambiosCuentaSelec
                Dim _bHayCambios As Boolean = bHayCambios
                Dim _NombreAnterior As String = NombreAnterior
                Dim _DireccionAnterior As String = DireccionAnterior
                Dim _CodPostalAnterior As String = CodPostalAnterior
                Dim _CiudadAnterior As String = CiudadAnterior
                Dim _ProvinciaAnterior As String = ProvinciaAnterior
                Dim _IndTipoPersonaAnterior As Integer = IndTipoPersonaAnterior
                Dim _IndPeriodoImpositivoAnterior As Integer = IndPeriodoImpositivoAnterior
                Dim _PaisAnterior As String = PaisAnterior

                bCargandoCuenta = True
                txtNombre.Text = CuentaSeleccionada.Nombre
                txtNif.Text = CuentaSeleccionada.NIF
                txtDireccion.Text = CuentaSeleccionada.Direccion
                txtCodPostal.Text = CuentaSeleccionada.codPostal
                txtCiudad.Text = CuentaSeleccionada.Ciudad
                txtProvincia.Text = CuentaSeleccionada.Provincia
                cmbPais.Text = CuentaSeleccionada.Pais
                ' Index 1 stands for Fisica and 0 for Juridica, matching the order in which New()
                ' added the items.
                cmbTipoPersona.SelectedIndex = IIf(CuentaSeleccionada.Tipo = DLLCOM.CEmpresa.Persona.Fisica, 1, 0)
                ' The numeric value of PeriodoTributario is used directly as the combo index, so
                ' the enum values must line up with the order of the combo's items.
                cmbPeriodoImpositivo.SelectedIndex = CuentaSeleccionada.PeriodoTributario
                bCargandoCuenta = False
                'puede que sea un nuevo registro por NIF 
                'en ese caso interesa dejar cargados los campos, pero conservar las variables con los valores del registro seleccionado anteriormente
                'esto sólo puede ocurrir cuando bCambiosCuentaSelec según indica que se ha cambiado el nombre y/o el nif
                'este método se ha modificado para que no sea así

                btnCentros.Enabled = True
                btnDatos.Enabled = True
                btnEliminar.Enabled = True
                If DLLCOM.CUserFact.m_Configuracion.ExtenderPlugins = 1 Then
                    btnPlugins.Enabled = True
                Else
                    btnPlugins.Enabled = False
                End If

                bCambiosCuentaSelec = _bCambiosCuentaSelec
                bHayCambios = _bHayCambios
                NombreAnterior = _NombreAnterior
                DireccionAnterior = _DireccionAnterior
                CodPostalAnterior = _CodPostalAnterior
                CiudadAnterior = _CiudadAnterior
                ProvinciaAnterior = _ProvinciaAnterior
                IndTipoPersonaAnterior = _IndTipoPersonaAnterior
                IndPeriodoImpositivoAnterior = _IndPeriodoImpositivoAnterior
                PaisAnterior = _PaisAnterior
                'Si el registro anterior se ha eliminado no se guardan los cambios
                If bCambiosCuentaSelec AndAlso cexeliminadas.Contains(CuentaAnterior) Then
                    bCambiosCuentaSelec = False
                End If
                ' Acts only while bCambiosCuentaSelec is still set. For example, if the address
                ' was entered as "X" and edited to "Y", picking another account without saving
                ' puts "X" back into the previous account.
                PonerValoresAnterioresEnCuentaModif(CuentaAnterior)
            Else
                'si no se ha seleccionado ninguna cuenta de explotación
                If CmbCuentaExplotacionNombre.SelectedIndex = -1 Then
                    btnCentros.Enabled = False
                    btnDatos.Enabled = False
                    btnEliminar.Enabled = False
                    btnPlugins.Enabled = False
                End If
            End If
        Finally
            bNoCambiarCuenta = False
        End Try
    End Sub

    Private Sub cmbProveedoresNombre_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbCuentaExplotacionNombre.LostFocus
        ' Same prompt as the NIF combo's LostFocus, but for a typed name. Answering No also
        ' disables the Tag-1 controls through HabilitarElementos, and Yes copies the typed name
        ' into the name box.
        If bNoCambiarCuenta Then Return
        bNoCambiarCuenta = True
        Try
            'preguntar si quiere crear una nueva Cuenta de Explotación
            If CmbCuentaExplotacionNombre.SelectedItem Is Nothing AndAlso Not String.IsNullOrEmpty(CmbCuentaExplotacionNombre.Text) Then
                If MessageBox.Show("No se ha registrado ninguna cuenta de explotación con ese nombre" & vbCrLf & "¿Desea darlo de alta en la base de datos", "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                    cmbCuentasExplotacion.Text = ""
                    HabilitarElementos(False)
                    Exit Sub
                Else
                    btnAnnadir_Click(btnAnnadir, New EventArgs)
                    txtNombre.Text = CmbCuentaExplotacionNombre.Text
                End If
            End If
        Finally
            bNoCambiarCuenta = False
        End Try
    End Sub
    ''' <summary>
    ''' Cuando se accede a este método es que se ha cambiado, a través de la lista desplegable, de Cuenta de Explotación.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub cmbProveedoresNombre_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbCuentaExplotacionNombre.SelectedIndexChanged

        ' Mirrors the NIF combo handler. It sets cmbCuentasExplotacion.SelectedItem directly, and
        ' the guard holds off that combo's handler. Afterwards it paints the fields red or black
        ' according to the account's Modificado value.
        If bNoCambiarCuenta Then Return
        bNoCambiarCuenta = True
        Try
            If CmbCuentaExplotacionNombre.SelectedItem IsNot Nothing Then
                If Not bAddUnItem Then CuentaAnterior = CuentaSeleccionada
                CuentaSeleccionada = CType(CmbCuentaExplotacionNombre.SelectedItem, ItemEmpresa).Empresa
                HabilitarElementos(True)
                cmbCuentasExplotacion.SelectedItem = CuentaSeleccionada
                If DLLCOM.CUserFact.m_Configuracion.CuentaPorDefecto = CuentaSeleccionada.NIF Then
                    Try
                        bInicializando = True
                        chkCuentaPorDefecto.Checked = True
                    Finally
                        bInicializando = False
                    End Try
                Else
                    chkCuentaPorDefecto.Checked = False
                End If

                'Estas variables son para ver si se está cambiando de registro y es distinto nif y/o nombre
                Dim _bCambiosCuentaSelec As Boolean = bCambiosCuentaSelec
                Dim _bHayCambios As Boolean = bHayCambios
                Dim _NombreAnterior As String = NombreAnterior
                Dim _DireccionAnterior As String = DireccionAnterior
                Dim _CodPostalAnterior As String = CodPostalAnterior
                Dim _CiudadAnterior As String = CiudadAnterior
                Dim _ProvinciaAnterior As String = ProvinciaAnterior
                Dim _IndTipoPersonaAnterior As Integer = IndTipoPersonaAnterior
                Dim _IndPeriodoImpositivoAnterior As Integer = IndPeriodoImpositivoAnterior
                Dim _PaisAnterior As String = PaisAnterior

                bCargandoCuenta = True
                txtNombre.Text = CuentaSeleccionada.Nombre
                txtNif.Text = CuentaSeleccionada.NIF
                txtDireccion.Text = CuentaSeleccionada.Direccion
                txtCodPostal.Text = CuentaSeleccionada.codPostal
                txtCiudad.Text = CuentaSeleccionada.Ciudad
                txtProvincia.Text = CuentaSeleccionada.Provincia
                cmbPais.Text = CuentaSeleccionada.Pais
                cmbTipoPersona.SelectedIndex = IIf(CuentaSeleccionada.Tipo = DLLCOM.CEmpresa.Persona.Fisica, 1, 0)
                cmbPeriodoImpositivo.SelectedIndex = CuentaSeleccionada.PeriodoTributario
                bCargandoCuenta = False
                'puede que sea un nuevo registro por NIF 
                'en ese caso interesa dejar cargados los campos, pero conservar las variables con los valores del registro seleccionado anteriormente
                'esto sólo puede ocurrir cuando bCambiosCuentaSelec según indica que se ha cambiado el nombre y/o el nif
                'este método se ha modificado para que no sea así

                btnCentros.Enabled = True
                btnDatos.Enabled = True
                btnEliminar.Enabled = True

                If DLLCOM.CUserFact.m_Configuracion.ExtenderPlugins = 1 Then
                    btnPlugins.Enabled = True
                Else
                    btnPlugins.Enabled = False
                End If

                bCambiosCuentaSelec = _bCambiosCuentaSelec
                bHayCambios = _bHayCambios
                NombreAnterior = _NombreAnterior
                DireccionAnterior = _DireccionAnterior
                CodPostalAnterior = _CodPostalAnterior
                CiudadAnterior = _CiudadAnterior
                ProvinciaAnterior = _ProvinciaAnterior
                IndTipoPersonaAnterior = _IndTipoPersonaAnterior
                IndPeriodoImpositivoAnterior = _IndPeriodoImpositivoAnterior
                PaisAnterior = _PaisAnterior
                'Si el registro anterior se ha eliminado no se guardan los cambios
                If bCambiosCuentaSelec AndAlso cexeliminadas.Contains(CuentaAnterior) Then
                    bCambiosCuentaSelec = False
                End If

                ' The field handlers set Modificado to 1, so an account edited earlier in the
                ' dialog is shown red again when it is reselected.
                If CuentaSeleccionada.Modificado > 0 Then
                    notificarModificado(CuentaSeleccionada)
                Else
                    notificarNormal(CuentaSeleccionada)
                End If
            Else
                'si no se ha seleccionado ninguna cuenta de explotación
                If cmbCuentasExplotacion.SelectedIndex = -1 Then
                    btnCentros.Enabled = False
                    btnDatos.Enabled = False
                    btnEliminar.Enabled = False
                    btnPlugins.Enabled = False
                End If
            End If
        Finally
            bNoCambiarCuenta = False
            SelectedIndexAnterior = CmbCuentaExplotacionNombre.SelectedIndex
        End Try
    End Sub

    ''' <summary>
    ''' btnEliminar has two roles. In add mode it is Cancel: it restores the buttons, re-enables
    ''' both combos and reloads the fields from the account still selected in the NIF combo, or else
    ''' selects the last item. Otherwise it deletes the selected account after confirmation and
    ''' refuses to remove the only one listed.
    ''' </summary>
    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click
        If bAddUnItem Then
            btnEliminar.Text = "Eliminar"
            btnEliminar.Image = My.Resources.prohibitivo
            btnGuardar.Enabled = True
            btnCentros.Enabled = True
            btnDatos.Enabled = True
            If DLLCOM.CUserFact.m_Configuracion.ExtenderPlugins = 1 Then
                btnPlugins.Enabled = True
            End If
            btnAnnadir.Text = My.Resources.Cadenas.AddCuenta
            'cargar los datos de la Cuenta de Explotación seleccionada antes de crear otra
            cmbCuentasExplotacion.Enabled = True
            CmbCuentaExplotacionNombre.Enabled = True

            If cmbCuentasExplotacion.SelectedItem IsNot Nothing Then
                ' The fields are set while bAddUnItem is still True, so the TextChanged handlers
                ' copy the values into the account without flagging it as modified.
                CuentaSeleccionada = cmbCuentasExplotacion.SelectedItem
                If CmbCuentaExplotacionNombre.Text <> CuentaSeleccionada.Nombre Then CmbCuentaExplotacionNombre.Text = CuentaSeleccionada.Nombre
                txtNombre.Text = CuentaSeleccionada.Nombre
                txtNif.Text = CuentaSeleccionada.NIF
                txtDireccion.Text = CuentaSeleccionada.Direccion
                txtCodPostal.Text = CuentaSeleccionada.codPostal
                txtCiudad.Text = CuentaSeleccionada.Ciudad
                txtProvincia.Text = CuentaSeleccionada.Provincia
                For Each pais As Item In Me.cmbPais.Items
                    If pais.Texto = CuentaSeleccionada.Pais Then
                        cmbPais.SelectedItem = pais
                        Exit For
                    End If
                Next
                cmbTipoPersona.SelectedIndex = IIf(CuentaSeleccionada.Tipo = DLLCOM.CEmpresa.Persona.Fisica, 1, 0)
                ' Here the index comes from a comparison with Trismestral: 1 for that value and 0
                ' for any other.
                cmbPeriodoImpositivo.SelectedIndex = IIf(CuentaSeleccionada.PeriodoTributario = DLLCOM.CCuentaExplotacion.EPeriodoTributario.Trismestral, 1, 0)
            ElseIf cmbCuentasExplotacion.Items.Count > 0 Then
                ' With nothing selected, the last NIF item is selected, which runs
                ' cmbProveedores_SelectedIndexChanged to load it.
                cmbCuentasExplotacion.SelectedItem = cmbCuentasExplotacion.Items(cmbCuentasExplotacion.Items.Count - 1)
                CuentaSeleccionada = cmbCuentasExplotacion.SelectedItem
            End If
            btnNombreNif.Enabled = True
            txtNif.ReadOnly = True
            lbNombreNif.Enabled = True
            chkCuentaPorDefecto.Enabled = True
            bAddUnItem = False 'se está modificando
        Else
            If cmbCuentasExplotacion.SelectedItem IsNot Nothing Then
                Dim pregunta As String
                Dim titulo As String
                If EstadoLicencia.VersionNotasDeDespacho Then
                    pregunta = "Se va a eliminar una Empresa " & vbCrLf & _
                  "¿Está seguro que desea eliminar " & """" & cmbCuentasExplotacion.SelectedItem.ToString & """" & "?"
                    titulo = "Eliminar Empresa"
                Else
                    pregunta = "Se va a eliminar una Cuenta de Explotación " & vbCrLf & _
                  "¿Está seguro que desea eliminar " & """" & cmbCuentasExplotacion.SelectedItem.ToString & """" & "?"
                    titulo = "Eliminar Cuenta de Explotación"
                End If

                'preguntar si quiere eliminar la cuenta
                If MessageBox.Show(pregunta, titulo, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.OK Then
                    ' At least one account must remain, so with exactly one item listed the delete
                    ' is refused.
                    If cmbCuentasExplotacion.Items.Count = 1 Then
                        If EstadoLicencia.VersionNotasDeDespacho Then
                            MessageBox.Show("No se puede eliminar esta Empresa debido a que es la última Empresa" & vbCrLf & vbCrLf & "Para el funcionamiento de DigiFactIn debe existir al menos una Empresa", "DigiFactIn Empresas", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Else
                            MessageBox.Show("No se puede eliminar esta Cuenta de Explotación debido a que es la última Cuenta de Explotación" & vbCrLf & vbCrLf & "Para el funcionamiento de DigiFactIn debe existir al menos una Cuenta de Explotación", "DigiFactIn Cuentas de Explotación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                        Exit Sub
                    End If
                    ' The object goes into cexeliminadas and, if it was only just added, out of
                    ' cexannadidas, so the pending additions no longer include it.
                    cexeliminadas.Add(cmbCuentasExplotacion.SelectedItem)
                    bCambiosCuentaSelec = False 'ante un borrado de una cuenta no puede haber guardar los datos de la cuenta de explotación
                    If cexannadidas.Contains(CType(cmbCuentasExplotacion.SelectedItem, DLLCOM.CCuentaExplotacion)) Then
                        cexannadidas.Remove(cmbCuentasExplotacion.SelectedItem)
                    End If
                    ' When DesdeBD is set, the account is only flagged Eliminado and stays in both
                    ' lists. Otherwise its items are removed below.
                    If M_SQLite.DesdeBD Then
                        CType(cmbCuentasExplotacion.SelectedItem, DLLCOM.CCuentaExplotacion).Eliminado = 1
                        M_Utilidades.ObtenerCuentasExplotacion()
                    End If

                    ' Both indices are read before clearing, because setting SelectedIndex to -1
                    ' loses them. Clearing the NIF combo first leaves the name combo selected, so
                    ' its handler keeps the buttons. Clearing the name combo next finds both empty
                    ' and disables them.
                    Dim indice As Integer = cmbCuentasExplotacion.SelectedIndex 'guardo el índice
                    Dim indiceNombre As Integer = CmbCuentaExplotacionNombre.SelectedIndex
                    cmbCuentasExplotacion.SelectedIndex = -1

                    CmbCuentaExplotacionNombre.SelectedIndex = -1
                    If Not M_SQLite.DesdeBD Then
                        If indice > -1 Then cmbCuentasExplotacion.Items.RemoveAt(indice)
                        If indiceNombre > -1 Then CmbCuentaExplotacionNombre.Items.RemoveAt(indiceNombre)
                    End If

                    If cmbCuentasExplotacion.Items.Count = 1 Then btnEliminar.Enabled = False

                    bHayCambios = True

                    ' Each box is marked null before it is emptied, so its TextChanged does not
                    ' copy "" into the still-selected account. txtNif needs no mark because its
                    ' handler ignores empty text.
                    SetTextboxNull(txtNombre)
                    txtNombre.Text = ""
                    txtNif.Text = ""
                    SetTextboxNull(txtDireccion)
                    txtDireccion.Text = ""
                    SetTextboxNull(txtCodPostal)
                    txtCodPostal.Text = ""
                    SetTextboxNull(txtCiudad)
                    txtCiudad.Text = ""
                    SetTextboxNull(txtProvincia)
                    txtProvincia.Text = ""
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adding takes two clicks. The first clears the form, locks the account lists and turns
    ''' btnEliminar into Cancel; CuentaSeleccionada becomes Nothing, so typing changes no account.
    ''' The second validates the NIF and name, rejects duplicates and the
    ''' LimiteCuentasExplotacionLite limit, builds the new CCuentaExplotacion from the controls,
    ''' adds it to cexannadidas and both lists, and selects it.
    ''' </summary>
    Private Sub btnAnnadir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnadir.Click
        If Not bAddUnItem Then
            lbNombreNif.Enabled = False
            cmbCuentasExplotacion.Enabled = False
            CmbCuentaExplotacionNombre.Enabled = False
            btnEliminar.Text = "Cancelar"
            btnEliminar.Image = My.Resources.cancelar
            btnEliminar.Enabled = True
            btnCentros.Enabled = False
            btnDatos.Enabled = False
            btnPlugins.Enabled = False
            btnGuardar.Enabled = False
            ' Here bAddUnItem is still False and CuentaSeleccionada still holds the old account.
            ' Each box is therefore marked null first; otherwise clearing it would blank that
            ' account's field.
            SetTextboxNull(txtNombre)
            txtNombre.Text = ""
            txtNif.Text = ""
            txtNif.ReadOnly = False
            btnNif.Enabled = False
            btnNombreNif.Enabled = False
            SetTextboxNull(txtDireccion)
            txtDireccion.Text = ""
            SetTextboxNull(txtCodPostal)
            txtCodPostal.Text = ""
            SetTextboxNull(txtCiudad)
            txtCiudad.Text = ""
            SetTextboxNull(txtProvincia)
            txtProvincia.Text = ""
            bAddUnItem = True 'se está annadiendo un elemento
            CuentaSeleccionada = Nothing
            For Each pais As Item In Me.cmbPais.Items
                ' A new account starts with the country item "ESP - España", type index 0
                ' (Juridica) and period index 1.
                If pais.Texto = "ESP - España" Then
                    cmbPais.SelectedItem = pais
                    Exit For
                End If
            Next
            cmbTipoPersona.SelectedIndex = 0
            cmbPeriodoImpositivo.SelectedIndex = 1
            chkCuentaPorDefecto.Enabled = False

            ' The sender's caption changes to the confirm text, so the sender must be a Button.
            ' Every call in this class passes btnAnnadir.
            CType(sender, Button).Text = My.Resources.Cadenas.RegProveedor
        Else
            ' The account selected before add mode becomes CuentaAnterior before the new one is
            ' selected below.
            CuentaAnterior = cmbCuentasExplotacion.SelectedItem
            If String.IsNullOrEmpty(txtNif.Text) Then
                MessageBox.Show("Debe introducir el NIF de la empresa", "No se ha introducido NIF", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            If String.IsNullOrEmpty(txtNombre.Text) Then
                MessageBox.Show("Debe introducir el Nombre de la empresa", "No se ha introducido Nombre", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            'Comprobar que el NIF esté bien 
            If Not M_Utilidades.Verificar_CIF(txtNif.Text) AndAlso Not M_Utilidades.Verificar_NIF(txtNif.Text) Then
                Dim titulo As String
                If EstadoLicencia.VersionNotasDeDespacho Then
                    titulo = "Asignación de NIF de Empresa"
                Else
                    titulo = "Asignación de NIF de Cuenta de Explotación"
                End If
                If MessageBox.Show("El NIF que se ha introducido parece no ser correcto" & vbCrLf & vbCrLf & "¿Desea asignar este NIF a pesar de que no sea correcto?", titulo, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then Exit Sub
            End If

            'comprobamos que si existe en cuyo caso avisa de que no se va a guardar
            If DLLCOM.CUserFact.m_CuentasExplotacion IsNot Nothing Then
                ' Both the global list and cexannadidas are checked. For NIFs, the stored value is
                ' uppercased with hyphens removed and compared with the typed text treated the
                ' same way and with its NIFCIF form; for example, a stored "ab-12" and a typed
                ' "AB12" clash. A name clash needs an exact match.
                For Each ce As DLLCOM.CCuentaExplotacion In DLLCOM.CUserFact.m_CuentasExplotacion
                    Dim nifsinguion As String
                    nifsinguion = ce.NIF.ToUpper.Replace("-", "")
                    If nifsinguion = txtNif.Text.ToUpper.Replace("-", "") OrElse nifsinguion = GartaRia.M_Arrays.NIFCIF(txtNif.Text) Then
                        If EstadoLicencia.VersionNotasDeDespacho Then
                            MsgBox("Ya existe una empresa registrada en la base de datos con el mismo NIF", MsgBoxStyle.Exclamation, "La empresa no se ha registrado en la base de datos")
                        Else
                            MsgBox("Ya existe una cuenta de explotación registrada en la base de datos con el mismo NIF", MsgBoxStyle.Exclamation, "La cuenta de explotación no se ha registrado en la base de datos")
                        End If
                        Exit Sub
                    ElseIf ce.Nombre = txtNombre.Text Then
                        If EstadoLicencia.VersionNotasDeDespacho Then
                            MsgBox("Ya existe una empresa registrada en la base de datos con el mismo Nombre", MsgBoxStyle.Exclamation, "La empresa no se ha registrado en la base de datos")
                        Else
                            MsgBox("Ya existe una cuenta de explotación registrada en la base de datos con el mismo Nombre", MsgBoxStyle.Exclamation, "La cuenta de explotación no se ha registrado en la base de datos")
                        End If
                        Exit Sub
                    End If
                Next
            End If
            If cexannadidas IsNot Nothing Then
                For Each ce As DLLCOM.CCuentaExplotacion In cexannadidas
                    Dim nifsinguion As String
                    nifsinguion = ce.NIF.ToUpper.Replace("-", "")
                    If nifsinguion = txtNif.Text.ToUpper.Replace("-", "") OrElse nifsinguion = GartaRia.M_Arrays.NIFCIF(txtNif.Text) Then
                        If EstadoLicencia.VersionNotasDeDespacho Then
                            MsgBox("Ya existe una empresa registrada en la base de datos con el mismo NIF", MsgBoxStyle.Exclamation, "La empresa no se ha registrado en la base de datos")
                        Else
                            MsgBox("Ya existe una cuenta de explotación registrada en la base de datos con el mismo NIF", MsgBoxStyle.Exclamation, "La cuenta de explotación no se ha registrado en la base de datos")
                        End If
                        Exit Sub
                    ElseIf ce.Nombre = txtNombre.Text Then
                        If EstadoLicencia.VersionNotasDeDespacho Then
                            MsgBox("Ya existe una empresa registrada en la base de datos con el mismo Nombre", MsgBoxStyle.Exclamation, "La empresa no se ha registrado en la base de datos")
                        Else
                            MsgBox("Ya existe una cuenta de explotación registrada en la base de datos con el mismo Nombre", MsgBoxStyle.Exclamation, "La cuenta de explotación no se ha registrado en la base de datos")
                        End If
                        Exit Sub
                    End If
                Next
            End If

            If DLLCOM.CUserFact.m_CuentasExplotacion IsNot Nothing AndAlso cexannadidas IsNot Nothing AndAlso cexeliminadas IsNot Nothing Then
                ' The limit applies only when LimiteCuentasExplotacionLite is above 0, and it is
                ' checked before the new account is counted. With a limit of 3, two stored
                ' accounts, one pending addition and no deletions give 3 >= 3, so a fourth account
                ' is refused. The three branches differ only in which pending collections are not
                ' Nothing.
                If EstadoLicencia.LimiteCuentasExplotacionLite > 0 AndAlso DLLCOM.CUserFact.m_CuentasExplotacion.Count + cexannadidas.Count - cexeliminadas.Count >= EstadoLicencia.LimiteCuentasExplotacionLite Then
                    MsgBox("Ha llegado al límite de cuentas de explotación para esta versión de DigiFactIn", MsgBoxStyle.Critical, "La cuenta de explotación no se ha registrado en la base de datos")
                    Exit Sub
                End If
            ElseIf DLLCOM.CUserFact.m_CuentasExplotacion IsNot Nothing AndAlso cexannadidas IsNot Nothing Then
                If EstadoLicencia.LimiteCuentasExplotacionLite > 0 AndAlso DLLCOM.CUserFact.m_CuentasExplotacion.Count + cexannadidas.Count >= EstadoLicencia.LimiteCuentasExplotacionLite Then
                    MsgBox("Ha llegado al límite de cuentas de explotación para esta versión de DigiFactIn", MsgBoxStyle.Critical, "La cuenta de explotación no se ha registrado en la base de datos")
                    Exit Sub
                End If
            ElseIf DLLCOM.CUserFact.m_CuentasExplotacion IsNot Nothing Then
                If EstadoLicencia.LimiteCuentasExplotacionLite > 0 AndAlso DLLCOM.CUserFact.m_CuentasExplotacion.Count >= EstadoLicencia.LimiteCuentasExplotacionLite Then
                    MsgBox("Ha llegado al límite de cuentas de explotación para esta versión de DigiFactIn", MsgBoxStyle.Critical, "La cuenta de explotación no se ha registrado en la base de datos")
                    Exit Sub
                End If
            End If
            ' pais stays Nothing when no country item is selected.
            Dim pais As String
            If cmbPais.SelectedItem IsNot Nothing Then
                pais = CType(cmbPais.SelectedItem, Item).Texto
            End If

            ' Processed data may already exist under the NIFCIF form of this NIF. If its
            ' tipoperiodo.xml holds, in the idtipo attribute of TIPO, a period different from the
            ' chosen one, the stored period wins: the combo is switched to it before the account
            ' is built.
            Dim NewPathprocesadas As String = IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, GartaRia.M_Arrays.NIFCIF(txtNif.Text))
            If IO.Directory.Exists(NewPathprocesadas) Then
                If IO.File.Exists(IO.Path.Combine(NewPathprocesadas, "tipoperiodo.xml")) Then
                    Dim tipodeperiodo As Integer = -1
                    Dim xdoctipoperiodo As New Xml.XmlDocument
                    xdoctipoperiodo.Load(IO.Path.Combine(NewPathprocesadas, "tipoperiodo.xml"))
                    tipodeperiodo = CInt(xdoctipoperiodo.DocumentElement.Item("TIPO").Attributes("idtipo").Value)
                    If tipodeperiodo <> cmbPeriodoImpositivo.SelectedIndex Then
                        M_Global.Advertencia("La base de datos continene datos de esta cuenta de explotación con un período de liquidación tributaria distinta al que se intenta añadir." & vbCrLf & "Para evitar posibles errores, se va a mantener el período de liquidación tributaria que está en la base de datos," & vbCrLf & "si lo desea puede modificar este dato más tarde")
                        cmbPeriodoImpositivo.SelectedIndex = tipodeperiodo
                    End If
                End If
            End If

            ' The type comes from the Valor of the selected type item, cast to CEmpresa.Persona.
            ' The period comes from the combo index, and the NIF is stored in its NIFCIF form.
            CuentaSeleccionada = New DLLCOM.CCuentaExplotacion(CType(CType(cmbTipoPersona.SelectedItem, Item).Valor, DLLCOM.CEmpresa.Persona), CType(cmbPeriodoImpositivo.SelectedIndex, DLLCOM.CCuentaExplotacion.EPeriodoTributario), GartaRia.M_Arrays.NIFCIF(txtNif.Text), txtNombre.Text, txtDireccion.Text, txtCodPostal.Text, txtCiudad.Text, txtProvincia.Text, pais)

            txtNif.ReadOnly = True 'Una vez aceptada una Cuenta de Explotación ya no se puede seguir cambiando el NIF
            btnNif.Enabled = True
            btnNombreNif.Enabled = True

            ' DesdeBD also flags the object Annadido. Selecting it in the NIF combo runs that
            ' combo's handler, which loads the fields. bAddUnItem is still True then, so
            ' CuentaAnterior keeps the value set above.
            cexannadidas.Add(CuentaSeleccionada)
            If M_SQLite.DesdeBD Then
                CuentaSeleccionada.Annadido = 1
            End If
            cmbCuentasExplotacion.Items.Add(CuentaSeleccionada)
            Dim itemn As ItemEmpresa = New ItemEmpresa(CuentaSeleccionada, Color.Black)
            CmbCuentaExplotacionNombre.Items.Add(itemn)
            cmbCuentasExplotacion.SelectedItem = CuentaSeleccionada
            CmbCuentaExplotacionNombre.SelectedItem = itemn

            cmbCuentasExplotacion.Enabled = True
            CmbCuentaExplotacionNombre.Enabled = True
            btnEliminar.Enabled = True

            btnEliminar.Text = "Eliminar"
            btnEliminar.Image = My.Resources.prohibitivo
            btnGuardar.Enabled = True
            btnCentros.Enabled = True
            btnDatos.Enabled = True

            If DLLCOM.CUserFact.m_Configuracion.ExtenderPlugins = 1 Then
                btnPlugins.Enabled = True
            End If

            btnImportarCuentaEx.Enabled = True
            chkCuentaPorDefecto.Enabled = True

            CType(sender, Button).Text = My.Resources.Cadenas.AddCuenta
            ' With TipoGestion 0 the new account is saved at once, which closes the dialog.
            If DLLCOM.CUserFact.m_Configuracion.TipoGestion = 0 Then
                btnGuardar_Click(Me, New EventArgs)
            End If
            'Se ha acabado de anadir
            bAddUnItem = False
            bHayCambios = True
        End If
    End Sub
    ''' <summary>
    ''' Este método pretende hacer todo lo que se indica cuando se sale del foco de la cuenta de explotación seleccionada
    ''' en el caso de guardar no sale del foco.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        ' Checks the forced selection, requires a NIF and a name, and vets a renamed account. It
        ' then merges the pending changes into the global list and writes them when
        ' M_Utilidades.ConfCuentasExplotacion is set; otherwise it shows a message that nothing
        ' new will be saved. It closes with DialogResult OK, and any failed check exits without
        ' closing.
        If bForzarSeleccion Then
            If Me.cmbCuentasExplotacion.SelectedItem Is Nothing Then
                If EstadoLicencia.VersionNotasDeDespacho Then
                    MessageBox.Show("Debe seleccionar una Empresa", "Selección de Empresa")
                Else
                    MessageBox.Show("Debe seleccionar una Cuenta de Explotación", "Selección de Cuenta de Explotación")
                End If
                Exit Sub
            End If
        End If
        If cmbCuentasExplotacion.SelectedItem IsNot Nothing Then 'Comprobar que no se registra vacio
            If String.IsNullOrEmpty(txtNif.Text) Then
                MessageBox.Show("Debe introducir el NIF de la empresa", "No se ha introducido NIF", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            If String.IsNullOrEmpty(txtNombre.Text) Then
                MessageBox.Show("Debe introducir el Nombre de la empresa", "No se ha introducido Nombre", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If
        'Comprobamos que no se están duplicando los nombres
        If bCambiosCuentaSelec Then
            ' A name clash is reported and the old name put back, but the save goes on.
            MismoNombreEnModificacionCuenta(CuentaSeleccionada, NombreAnterior, bCambiosCuentaSelec)
        End If
        'Se guardan las Cuentas de Explotación eliminadas
        If cexeliminadas.Count > 0 Then
            DLLCOM.CUserFact.m_CuentasExplotacion.Clear()
            For Each item As DLLCOM.CCuentaExplotacion In cmbCuentasExplotacion.Items
                DLLCOM.CUserFact.m_CuentasExplotacion.Add(item)
            Next
            bCambiosGuardados = True
        ElseIf cexannadidas.Count > 0 Then
            'Se guardan las Cuentas de Explotación annadidas que no se han borrado
            For Each cuentaexp As DLLCOM.CCuentaExplotacion In cexannadidas
                DLLCOM.CUserFact.m_CuentasExplotacion.Add(cuentaexp)
            Next
            bCambiosGuardados = True
        ElseIf bCambiosCuentaSelec Then
            bCambiosGuardados = True
        End If

        ' Before writing, accounts read back from storage are added when their NIF is neither
        ' among the deletions nor in the global list, and their name is not in the global list
        ' either. Stored accounts missing from the in-memory list are thus kept.
        If M_Utilidades.ConfCuentasExplotacion AndAlso bCambiosGuardados Then
            Dim cuentasexpguardadas As DLLCOM.ColCuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
            For Each ce As DLLCOM.CCuentaExplotacion In cuentasexpguardadas
                If Not cexeliminadas.Contains(ce.NIF) AndAlso Not DLLCOM.CUserFact.m_CuentasExplotacion.Contains(ce.NIF) AndAlso Not M_Utilidades.ColeccionContieneCuentaExplotacionConNombre(DLLCOM.CUserFact.m_CuentasExplotacion, ce.Nombre) Then
                    DLLCOM.CUserFact.m_CuentasExplotacion.Add(ce)
                End If
            Next
            M_Utilidades.GuardarCuentasExplotacion(DLLCOM.CUserFact.m_CuentasExplotacion)
        Else
            If Not M_Utilidades.ConfCuentasExplotacion Then
                If EstadoLicencia.VersionNotasDeDespacho Then
                    MsgBox("No se guardarán las nuevas empresas creadas porque anteriormente no se han podido cargar las empresas del archivo de configuración", MsgBoxStyle.Critical, "Error al guardar la configuración")
                Else
                    MsgBox("No se guardarán las nuevas cuentas de explotación creadas porque anteriormente no se han podido cargar las cuentas de explotación del archivo de configuración", MsgBoxStyle.Critical, "Error al guardar la configuración")
                End If
            End If
        End If
        NoPermitirCerrar = False
        ' The Close below raises FormClosing. Clearing these flags first keeps it from asking to
        ' save again. NoPermitirCerrar was cleared above so the close is not refused.
        ' Mono raises it as soon as DialogResult is set, so that is set after them too.
        bHayCambios = False
        bCambiosCuentaSelec = False
        ' The configuration file is saved here only when there is no owner or the owner is not
        ' named FrmOpciones. Otherwise the flag stays set for the caller.
        If bCambiosCuentaDefecto Then
            If Me.Owner Is Nothing OrElse (Me.Owner IsNot Nothing AndAlso Me.Owner.Name <> "FrmOpciones") Then
                bCambiosCuentaDefecto = False
                DLLCOM.CUserFact.m_Configuracion.GuardarCambios()
            End If
        End If
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub


    ''' <summary>
    ''' Captures the type index the first time the combo is entered for an existing account. -1
    ''' means nothing has been captured yet.
    ''' </summary>
    Private Sub cmbTipoPersona_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoPersona.Enter
        If CuentaSeleccionada IsNot Nothing AndAlso cmbTipoPersona.SelectedItem IsNot Nothing AndAlso IndTipoPersonaAnterior = -1 AndAlso Not bAddUnItem Then 'Por si es una nueva guardar el primer valor
            IndTipoPersonaAnterior = cmbTipoPersona.SelectedIndex
        End If
    End Sub

    ''' <summary>
    ''' Writes the chosen type straight into the account, and outside add mode this is a pending
    ''' change. It also fires when the fields are loaded, which is why the selection handlers
    ''' restore bCambiosCuentaSelec afterwards.
    ''' </summary>
    Private Sub cmbTipoPersona_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoPersona.SelectedIndexChanged
        If CuentaSeleccionada IsNot Nothing AndAlso cmbTipoPersona.SelectedItem IsNot Nothing Then 'Si se ha puesto a null o no cargar el combo así cuando no se ha cargado...
            CuentaSeleccionada.Tipo = IIf(cmbTipoPersona.SelectedIndex = 1, DLLCOM.CEmpresa.Persona.Fisica, DLLCOM.CEmpresa.Persona.Juridica)
            If Not bAddUnItem Then bCambiosCuentaSelec = True
        End If
    End Sub

    Private Sub cmbTipoResidencia_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriodoImpositivo.Enter
        If CuentaSeleccionada IsNot Nothing AndAlso cmbPeriodoImpositivo.SelectedItem IsNot Nothing AndAlso IndPeriodoImpositivoAnterior = -1 AndAlso Not bAddUnItem Then
            IndPeriodoImpositivoAnterior = cmbPeriodoImpositivo.SelectedIndex
        End If
    End Sub

    ''' <summary>
    ''' If the account has processed data, meaning a tipoperiodo.xml under Procesadas\NIF, a period
    ''' change must be confirmed in FrmAdvCambioTipoPeriodo. Refusing puts the old index back, which
    ''' raises this handler again; it then stops at the first test because the index equals
    ''' PeriodoTributario. Without processed data the change is applied directly.
    ''' </summary>
    Private Sub cmbTipoResidencia_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriodoImpositivo.SelectedIndexChanged
        'Si se ha seleccionado una Cuenta de Explotación guardo los cambios
        If CuentaSeleccionada IsNot Nothing AndAlso cmbPeriodoImpositivo.SelectedItem IsNot Nothing AndAlso CuentaSeleccionada.PeriodoTributario <> cmbPeriodoImpositivo.SelectedIndex Then
            Dim tienedatos As Boolean
            Dim ppath As String = IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CuentaSeleccionada.NIF)
            If IO.Directory.Exists(ppath) Then
                If IO.File.Exists(IO.Path.Combine(ppath, "tipoperiodo.xml")) Then
                    tienedatos = True
                End If
            End If
            If Not tienedatos Then
                CuentaSeleccionada.PeriodoTributario = CType(cmbPeriodoImpositivo.SelectedIndex, DLLCOM.CCuentaExplotacion.EPeriodoTributario)
                If Not bAddUnItem Then bCambiosCuentaSelec = True
            Else
                Dim frm As New FrmAdvCambioTipoPeriodo(CuentaSeleccionada, CType(cmbPeriodoImpositivo.SelectedIndex, DLLCOM.CCuentaExplotacion.EPeriodoTributario))
                If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    CuentaSeleccionada.PeriodoTributario = CType(cmbPeriodoImpositivo.SelectedIndex, DLLCOM.CCuentaExplotacion.EPeriodoTributario)
                    If Not bAddUnItem Then bCambiosCuentaSelec = True
                Else
                    cmbPeriodoImpositivo.SelectedIndex = CuentaSeleccionada.PeriodoTributario
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only an existing account, whose NIF box is read-only, changes NIF through this prompt. The
    ''' prompt is prefilled with the clipboard text after quitarCaracteresRaros, and accepted text
    ''' goes into txtNif, whose TextChanged handler does the checks and the change. When the box is
    ''' editable, txtNif_DoubleClick pastes instead.
    ''' </summary>
    Private Sub CambiarNif(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNif.DoubleClick, btnNif.Click
        If txtNif.ReadOnly Then
            Dim inputbox As FrmInputBox
            If EstadoLicencia.VersionNotasDeDespacho Then
                inputbox = New FrmInputBox("Para cambiar el NIF de la Empresa, introduzca el NIF y pulse Aceptar.", "Cambio de NIF de Empresa")
            Else
                inputbox = New FrmInputBox("Cambiar el NIF de la Cuenta de Explotación supone modificaciones de gran envergadura en DigiFactIn." & vbCrLf & vbCrLf & "Si se ha Firmado un Período de Liquidación Tributaria que contengan documentos emitidos para esta Cuenta de Explotación, se duplicará esta Cuenta de Explotación para evitar incongruencias con los datos Firmados." & vbCrLf & vbCrLf & "Si desea continuar introduzca el NIF y pulse Aceptar.", "Cambio de NIF de Cuenta de Explotación")
            End If
            If Clipboard.ContainsText Then inputbox.txtEntrada.Text = GartaRia.M_Arrays.quitarCaracteresRaros(Clipboard.GetText)
            inputbox.TopMost = True
            inputbox.Height += 105
            If inputbox.ShowDialog = Windows.Forms.DialogResult.OK Then
                txtNif.Text = inputbox.txtEntrada.Text
            End If
            inputbox.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Ignores empty text and text equal to the current NIF, ignoring case, so putting the old NIF
    ''' back below does not recurse further. Duplicates in the global list and the pending additions
    ''' are checked with the text as typed and uppercased.
    ''' </summary>
    Private Sub txtNif_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNif.TextChanged
        If CuentaSeleccionada Is Nothing Then Return
        If Not String.IsNullOrEmpty(txtNif.Text) Then

            Dim nifanterior As String = CuentaSeleccionada.NIF
            Dim noestaencuentas As Boolean = False
            If txtNif.Text.ToUpper <> CuentaSeleccionada.NIF.ToUpper Then
                'Comprobamos si existe en cuyo caso avisa de que no se va a guardar
                If DLLCOM.CUserFact.m_CuentasExplotacion.Contains(txtNif.Text) OrElse DLLCOM.CUserFact.m_CuentasExplotacion.Contains(txtNif.Text.ToUpper) OrElse cexannadidas.Contains(txtNif.Text) OrElse cexannadidas.Contains(txtNif.Text.ToUpper) Then
                    If EstadoLicencia.VersionNotasDeDespacho Then
                        MsgBox("Ya existe una empresa registrada en la base de datos con el mismo NIF", MsgBoxStyle.Exclamation, "No se puede asignar ese NIF")
                    Else
                        MsgBox("Ya existe una cuenta de explotación registrada en la base de datos con el mismo NIF", MsgBoxStyle.Exclamation, "No se puede asignar ese NIF")
                    End If
                    txtNif.Text = CuentaSeleccionada.NIF
                    Exit Sub
                Else
                    ' CambiarNIF returns InvalidoPorFormato for a badly formed NIF, which the user
                    ' may force by calling it again with True. Any code other than OK leaves
                    ' noestaencuentas False, so the block below does not run.
                    Select Case CuentaSeleccionada.CambiarNIF(txtNif.Text)
                        Case DLLCOM.CCuentaExplotacion.ECodigoCambioNif.InvalidoPorFormato
                            Dim titulo As String
                            If EstadoLicencia.VersionNotasDeDespacho Then
                                titulo = "Cambio de NIF de Empresa"
                            Else
                                titulo = "Cambio de NIF de Cuenta de Explotación"
                            End If
                            If MessageBox.Show("El NIF que se ha introducido parece no ser correcto" & vbCrLf & vbCrLf & "¿Desea asignar este NIF a pesar de que no sea correcto?", titulo, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                If CuentaSeleccionada.CambiarNIF(txtNif.Text, True) = DLLCOM.CCuentaExplotacion.ECodigoCambioNif.OK Then noestaencuentas = True
                            Else
                                txtNif.Text = nifanterior
                            End If
                        Case DLLCOM.CCuentaExplotacion.ECodigoCambioNif.OK
                            noestaencuentas = True
                    End Select
                    ' After a change, the first global account still carrying the old NIF, if
                    ' there is one, is added to both lists. Then the NIF item matching the new NIF
                    ' is selected, which reloads the fields.
                    If noestaencuentas Then
                        For Each ce As DLLCOM.CCuentaExplotacion In DLLCOM.CUserFact.m_CuentasExplotacion
                            If ce.NIF = nifanterior Then
                                cmbCuentasExplotacion.Items.Add(ce)
                                CmbCuentaExplotacionNombre.Items.Add(New ItemEmpresa(ce, Color.Black))
                                Exit For
                            End If
                        Next
                        bCambiosGuardados = True
                        If Not bCargandoCuenta Then 'Para cargar los datos
                            CuentaSeleccionada.Modificado = 1
                            notificarModificado(CuentaSeleccionada)
                        End If
                        For Each ce As DLLCOM.CCuentaExplotacion In cmbCuentasExplotacion.Items
                            If ce.NIF.ToUpper = txtNif.Text.ToUpper Then
                                cmbCuentasExplotacion.SelectedItem = ce
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Name edits go straight into the account unless the box is marked null; in that case the mark
    ''' is only removed. Outside add mode the edit is pending, and NombreAnterior takes the name
    ''' combo's current text. MismoNombreEnModificacionCuenta and
    ''' PonerValoresAnterioresEnCuentaModif put that text back.
    ''' </summary>
    Private Sub txtNombre_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNombre.TextChanged
        If CuentaSeleccionada Is Nothing Then Exit Sub 'Evitar la llamada al no haberse inicializado
        If Not IsTextboxNull(txtNombre) Then
            CuentaSeleccionada.Nombre = txtNombre.Text
            If Not bAddUnItem Then
                If Not bCargandoCuenta Then 'Para cargar los datos
                    CuentaSeleccionada.Modificado = 1
                    notificarModificado(CuentaSeleccionada)
                End If
                bCambiosCuentaSelec = True
                NombreAnterior = CmbCuentaExplotacionNombre.Text
            End If
        End If
        SetTextboxNotNull(txtNombre)
    End Sub

    ''' <summary>
    ''' Like the other Enter handlers, it captures the box's value the first time the box is entered
    ''' for an existing account and skips a box marked null. The capture lasts until
    ''' PonerValoresAnterioresEnCuentaModif resets it.
    ''' </summary>
    Private Sub txtDireccion_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDireccion.Enter
        If CuentaSeleccionada IsNot Nothing Then
            If Not IsTextboxNull(txtDireccion) Then
                If DireccionAnterior Is Nothing AndAlso Not bAddUnItem Then
                    DireccionAnterior = txtDireccion.Text
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as txtNombre_TextChanged, applied to the address. The null mark is cleared at
    ''' the end in every case.
    ''' </summary>
    Private Sub txtDireccion_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDireccion.TextChanged
        If CuentaSeleccionada IsNot Nothing Then
            If Not IsTextboxNull(txtDireccion) Then
                CuentaSeleccionada.Direccion = txtDireccion.Text
                If Not bAddUnItem Then
                    If Not bCargandoCuenta Then 'Para cargar los datos
                        CuentaSeleccionada.Modificado = 1
                        notificarModificado(CuentaSeleccionada)
                    End If
                    bCambiosCuentaSelec = True
                End If
            End If
        End If
        SetTextboxNotNull(txtDireccion)
    End Sub

    Private Sub txtCodPostal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCodPostal.Enter
        If CuentaSeleccionada IsNot Nothing Then
            If Not IsTextboxNull(txtCodPostal) Then
                If CodPostalAnterior Is Nothing AndAlso Not bAddUnItem Then
                    CodPostalAnterior = txtCodPostal.Text
                End If
            End If
        End If
    End Sub

    Private Sub txtCodPostal_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCodPostal.TextChanged
        ' The text is first replaced by what EsNumero returns. Assigning a different string raises
        ' this handler again with the new text.
        txtCodPostal.Text = M_Utilidades.EsNumero(txtCodPostal.Text, True, True)
        If CuentaSeleccionada IsNot Nothing Then
            If Not IsTextboxNull(txtCodPostal) Then
                CuentaSeleccionada.codPostal = txtCodPostal.Text
                If Not bAddUnItem Then
                    If Not bCargandoCuenta Then 'Para cargar los datos
                        CuentaSeleccionada.Modificado = 1
                        notificarModificado(CuentaSeleccionada)
                    End If
                    bCambiosCuentaSelec = True
                End If
            End If
        End If
        SetTextboxNotNull(txtCodPostal)
    End Sub

    Private Sub txtCiudad_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCiudad.Enter
        If CuentaSeleccionada IsNot Nothing Then
            If Not IsTextboxNull(txtCiudad) Then
                If CiudadAnterior Is Nothing AndAlso Not bAddUnItem Then
                    CiudadAnterior = txtCiudad.Text
                End If
            End If
        End If
    End Sub

    Private Sub txtCiudad_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCiudad.TextChanged
        If CuentaSeleccionada IsNot Nothing Then
            If Not IsTextboxNull(txtCiudad) Then
                CuentaSeleccionada.Ciudad = txtCiudad.Text
                If Not bAddUnItem Then
                    If Not bCargandoCuenta Then 'Para cargar los datos
                        CuentaSeleccionada.Modificado = 1
                        notificarModificado(CuentaSeleccionada)
                    End If
                    bCambiosCuentaSelec = True
                End If
            End If
        End If
        SetTextboxNotNull(txtCiudad)
    End Sub

    Private Sub txtProvincia_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProvincia.Enter
        If CuentaSeleccionada IsNot Nothing Then
            If Not IsTextboxNull(txtProvincia) Then
                If ProvinciaAnterior Is Nothing AndAlso Not bAddUnItem Then
                    ProvinciaAnterior = txtProvincia.Text
                End If
            End If
        End If
    End Sub

    Private Sub txtProvincia_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProvincia.TextChanged
        If CuentaSeleccionada IsNot Nothing Then
            If Not IsTextboxNull(txtProvincia) Then
                CuentaSeleccionada.Provincia = txtProvincia.Text
                If Not bAddUnItem Then
                    If Not bCargandoCuenta Then 'Para cargar los datos
                        CuentaSeleccionada.Modificado = 1
                        notificarModificado(CuentaSeleccionada)
                    End If
                    bCambiosCuentaSelec = True
                End If
            End If
        End If
        SetTextboxNotNull(txtProvincia)
    End Sub

    Private Sub cmbPais_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPais.Enter
        If CuentaSeleccionada IsNot Nothing Then
            If cmbPais.SelectedItem IsNot Nothing Then
                If PaisAnterior Is Nothing AndAlso Not bAddUnItem Then
                    PaisAnterior = cmbPais.Text
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the text boxes, the country has no null mark. The only test is that Text is not
    ''' Nothing, so an empty text is copied too.
    ''' </summary>
    Private Sub cmbPais_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPais.TextChanged
        If CuentaSeleccionada IsNot Nothing Then
            If cmbPais.Text IsNot Nothing Then
                CuentaSeleccionada.Pais = cmbPais.Text
                If Not bAddUnItem Then
                    If Not bCargandoCuenta Then 'Para cargar los datos
                        CuentaSeleccionada.Modificado = 1
                        notificarModificado(CuentaSeleccionada)
                    End If
                    bCambiosCuentaSelec = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' For user closes with NoPermitirCerrar set, the first three tries are refused and the fourth
    ''' exits the application (QuiereCerrar goes 0→1→2→3, then 3 &gt;= 3). If anything is unsaved,
    ''' Yes runs the save and keeps the form open unless the save ended with OK. No reverts the
    ''' selected account's edits and reloads the accounts, plus the configuration where it changed.
    ''' Other close reasons are refused only while NoPermitirCerrar is set.
    ''' </summary>
    Private Sub FrmCuentasExplotacion_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            If NoPermitirCerrar Then
                If QuiereCerrar >= 3 Then
                    Application.Exit()
                Else
                    QuiereCerrar += CType(1, UShort)
                    MessageBox.Show("Debe rellenar estos datos si quiere utilizar este programa")
                    e.Cancel = True
                End If
            End If

            ' The condition reduces to bHayCambios Or bCambiosCuentaSelec Or
            ' bCambiosCuentaDefecto.
            If Not (Not bHayCambios AndAlso Not bCambiosCuentaSelec) OrElse bCambiosCuentaDefecto Then
                If MessageBox.Show("Hay cambios por guardar" & vbCrLf & _
                  "Desea guardar los cambios que se han efectuado", "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    ' Cancel is set first, so a save that fails validation leaves the form open. A
                    ' successful save closes the form itself and sets DialogResult to OK, which
                    ' turns Cancel back to False here.
                    e.Cancel = True
                    btnGuardar_Click(Me, New EventArgs)
                    e.Cancel = (DialogResult <> System.Windows.Forms.DialogResult.OK)
                Else
                    PonerValoresAnterioresEnCuentaModif(CuentaSeleccionada)
                    ' Discarding replaces the global list with a fresh load from storage, so
                    ' pending additions are not kept in it.
                    DLLCOM.CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                    If bCambiosCuentaDefecto Then
                        If Me.Owner Is Nothing OrElse (Me.Owner IsNot Nothing AndAlso Me.Owner.Name <> "FrmOpciones") Then
                            DLLCOM.CUserFact.m_Configuracion.Cargar()
                        End If
                    End If
                End If
            End If
        Else
            If NoPermitirCerrar Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the centros editor for the current account and passes its saved-changes flag up to
    ''' this form.
    ''' </summary>
    Private Sub btnCentros_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCentros.Click
        If CuentaSeleccionada IsNot Nothing Then
            Dim ventana As New FrmEdCentrosAdm(CuentaSeleccionada)
            ventana.Location = Me.Location
            ventana.ShowDialog()
            If ventana.bCambiosGuardados Then bCambiosGuardados = True

        End If
    End Sub

    ''' <summary>
    ''' For boxes that are not read-only, a double-click replaces the text with the clipboard text
    ''' after quitarCaracteresRaros. For txtNif this handler shares the event with CambiarNif, and
    ''' ReadOnly decides which of the two acts.
    ''' </summary>
    Private Sub txtNif_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProvincia.DoubleClick, txtNif.DoubleClick, txtNombre.DoubleClick, txtDireccion.DoubleClick, txtCiudad.DoubleClick, txtCodPostal.DoubleClick
        Dim txt As TextBox = CType(sender, TextBox)
        If Not txt.ReadOnly Then
            If Clipboard.ContainsText Then txt.Text = GartaRia.M_Arrays.quitarCaracteresRaros(Clipboard.GetText)
        End If
    End Sub
    Private Sub pctAyuda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PctAyuda.Click
        M_Global.MostrarAyuda("Manuales\5.1.- Cuenta Explotacion.pdf")
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub
    Private Sub pctAyuda_MouseEnter(sender As Object, e As System.EventArgs) Handles PctAyuda.MouseEnter
        PctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)
        PctAyuda.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        PctAyuda.Select()
    End Sub
    Private Sub pctAyuda_MouseLeave(sender As Object, e As System.EventArgs) Handles PctAyuda.MouseLeave
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = System.Windows.Forms.BorderStyle.None
    End Sub
    ''' <summary>
    ''' Esc closes through FormClosing, so the unsaved-changes prompt still applies. F1 opens the
    ''' help and returns False without passing the key to the base handler.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            Me.Close()
            Return True
        ElseIf keyData = Keys.F1 Then
            pctAyuda_Click(PctAyuda, New EventArgs)
            Return False
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    ''' <summary>
    ''' Opens FrmConfigAutoProveedores for the current account with this form's TopMost setting.
    ''' </summary>
    Private Sub btnDatos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDatos.Click
        Dim ventana As New FrmConfigAutoProveedores(CuentaSeleccionada)
        ventana.TopMost = TopMost
        ventana.ShowDialog()
    End Sub

    Private Sub Nombre_Nif_click(ByVal sen As Object, ByVal e As System.EventArgs) Handles rctNombreNif.Click, lbNombreNif.Click
        Button1_Click(sen, e)
    End Sub

    ''' <summary>
    ''' The menu opens just below lbNombreNif, and only while btnNombreNif is enabled. That also
    ''' gates the label and rectangle clicks routed here.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNombreNif.Click
        If btnNombreNif.Enabled Then
            ctMenuXNif.Show(Me, New Point(lbNombreNif.Left, lbNombreNif.Top + lbNombreNif.Height))
        End If
    End Sub

    ''' <summary>
    ''' Swaps the visible account combo and saves MostrarPorNombre to the configuration at once.
    ''' Under TipoGestion 0 the newly shown combo stays disabled.
    ''' </summary>
    Private Sub PorNombreToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmnPorNombre.Click

        If cmbCuentasExplotacion.Visible Then
            cmbCuentasExplotacion.Visible = False
            cmbCuentasExplotacion.Enabled = False
            lbNombreNif.Text = "Por Nombre"
            tsmnPorNombre.Text = "Por Nif"
            CmbCuentaExplotacionNombre.Visible = True
            If DLLCOM.CUserFact.m_Configuracion.TipoGestion <> 0 Then CmbCuentaExplotacionNombre.Enabled = True
            CmbCuentaExplotacionNombre.Focus()
            DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 1
        Else
            cmbCuentasExplotacion.Visible = True
            If DLLCOM.CUserFact.m_Configuracion.TipoGestion <> 0 Then cmbCuentasExplotacion.Enabled = True
            cmbCuentasExplotacion.Focus()
            lbNombreNif.Text = "Por NIF"
            tsmnPorNombre.Text = "Por Nombre"
            CmbCuentaExplotacionNombre.Visible = False
            CmbCuentaExplotacionNombre.Enabled = False
            DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 0
        End If
        bVisualizacionNIFNombreCambiada = True
        DLLCOM.CUserFact.m_Configuracion.GuardarCambios()
    End Sub

    ''' <summary>
    ''' Sets or clears the default account's NIF in the in-memory configuration. It is written to
    ''' file on save, or reloaded on discard, through bCambiosCuentaDefecto.
    ''' </summary>
    Private Sub chkCuentaPorDefecto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCuentaPorDefecto.Click
        If bInicializando Then
            Exit Sub
        End If
        If chkCuentaPorDefecto.Checked Then
            DLLCOM.CUserFact.m_Configuracion.CuentaPorDefecto = CuentaSeleccionada.NIF
        Else
            DLLCOM.CUserFact.m_Configuracion.CuentaPorDefecto = Nothing
        End If
        bCambiosCuentaDefecto = True
    End Sub

    ''' <summary>
    ''' Only direct children of the form are visited, so Tag-1 controls inside containers are not
    ''' affected.
    ''' </summary>
    Private Sub HabilitarElementos(ByVal habilitacion As Boolean)
        For Each elemento As Control In Me.Controls
            If elemento.Tag = 1 Then
                elemento.Enabled = habilitacion
            End If
        Next
    End Sub

    ''' <summary>
    ''' Imports accounts from a chosen file. A RecuperarDatosCuentasExplotacionERP result above 0
    ''' shows UltimaExcepcion and stops. On success both lists are cleared and refilled from the
    ''' global list plus the pending additions. An active add is cancelled even when no file was
    ''' chosen, and the first NIF item is then selected.
    ''' </summary>
    Private Sub btnImportarCuentaEx_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportarCuentaEx.Click
        'Importar desde archivo de configuración de Cuentas de Explotación
        Dim config As DLLCOM.CUserFact
        Dim bCambios As Boolean = False
        Dim ofd As New OpenFileDialog
        ofd.Filter = "Archivos XML (*.xml)|*.xml|Todos los archivos (*.*)|*.*"
        ofd.Title = "Seleccionar archivo para importar "
        If ofd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            config = New DLLCOM.CUserFact
            If config.RecuperarDatosCuentasExplotacionERP(ofd.FileName) > 0 Then
                M_Global.Advertencia(config.UltimaExcepcion)
                Exit Sub
            End If
            cmbCuentasExplotacion.Items.Clear()
            CmbCuentaExplotacionNombre.Items.Clear()
            bCambios = True
        End If
        ' The add button has a different caption only in add mode, so the caption serves as the
        ' add-mode test here.
        If btnAnnadir.Text <> My.Resources.Cadenas.AddCuenta Then
            cmbCuentasExplotacion.Enabled = True
            CmbCuentaExplotacionNombre.Enabled = True
            btnEliminar.Enabled = True
            btnEliminar.Text = "Eliminar"
            btnEliminar.Image = My.Resources.prohibitivo
            btnGuardar.Enabled = True
            btnCentros.Enabled = True
            chkCuentaPorDefecto.Enabled = True
            btnAnnadir.Text = My.Resources.Cadenas.AddCuenta
            bAddUnItem = False
        End If

        If bCambios Then
            If DLLCOM.CUserFact.m_CuentasExplotacion Is Nothing Then DLLCOM.CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
            For Each cuenta As DLLCOM.CCuentaExplotacion In DLLCOM.CUserFact.m_CuentasExplotacion
                cmbCuentasExplotacion.Items.Add(cuenta)
                CmbCuentaExplotacionNombre.Items.Add(New ItemEmpresa(cuenta, Color.Black))

            Next

            If cexannadidas.Count > 0 Then
                For Each cuenta As DLLCOM.CCuentaExplotacion In cexannadidas
                    cmbCuentasExplotacion.Items.Add(cuenta)
                    CmbCuentaExplotacionNombre.Items.Add(New ItemEmpresa(cuenta, Color.Black))
                Next
            End If
            bCambiosGuardados = True
        End If

        If cmbCuentasExplotacion.Items.Count > 0 Then
            cmbCuentasExplotacion.SelectedIndex = 0
        End If

        If bCambios Then
            If EstadoLicencia.VersionNotasDeDespacho Then
                MessageBox.Show("Importación de empresas terminada", "Importación de empresas")
            Else
                MessageBox.Show("Importación de cuentas de explotación terminada", "Importación de cuentas de explotación")
            End If
        End If

    End Sub

    Private Sub FrmEdCuentasExplotacion_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        ' A non-empty m_cuentas_real shows a warning that changes made now will have no effect.
        If Not String.IsNullOrEmpty(DLLCOM.CUserFact.m_Configuracion.m_cuentas_real) Then
            If EstadoLicencia.VersionNotasDeDespacho Then
                M_Global.Advertencia("Se está trabajando usando una copia de seguridad de ""Empresas""" & vbCrLf & " Las modificaciones que se registren, ahora no tendrán ningún efecto")
            Else
                M_Global.Advertencia("Se está trabajando usando una copia de seguridad de ""Cuentas de Explotación""" & vbCrLf & " Las modificaciones que se registren, ahora no tendrán ningún efecto")
            End If

        End If
        CmbCuentaExplotacionNombre.Focus()
    End Sub

    Private Sub btnPlugins_Click(sender As System.Object, e As System.EventArgs) Handles btnPlugins.Click
        Try
            Dim topmosted As Boolean = Me.TopMost
            TopMost = False
            ' Creates the plug-in manager as a COM object by ProgID and shows it for the current
            ' account's NIF. TopMost is lowered while it is shown, and any error is ignored.
            Dim oCAxGestPlug As Object = CreateObject("TormeNia.CAxGestPlug")
            oCAxGestPlug.MostrarFormGestUsuario(DLLCOM.CUserFact.oGestorPlugins, CuentaSeleccionada.NIF)
            TopMost = topmosted
        Catch
        End Try
    End Sub

    Private Sub FrmEdCuentasExplotacion_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' Sets the icon from the configured file. For VersionNotasDeDespacho it also hides the
        ' type, period and NIF/name view controls, relabels the form, and moves the NIF, name and
        ' address rows 40 pixels up. An exception is logged and ends the changes at the point
        ' where it occurred.
        Dim xpath As String = M_Utilidades.PathDigiFactIn
        Try

            Dim ruticono As String = IO.Path.Combine(xpath, DLLCOM.CUserFact.m_Configuracion.Icono)
            Dim iconotmp As New Icon(ruticono)
            Me.Icon = iconotmp

            Dim cc As ColorConverter = New ColorConverter
            MyBase.BackColor = Color.WhiteSmoke

            If EstadoLicencia.VersionNotasDeDespacho Then
                lbTipoPersona.Visible = False
                cmbTipoPersona.Visible = False
                lbPeriodoImpositivo.Visible = False
                cmbPeriodoImpositivo.Visible = False
                rctNombreNif.Visible = False
                lbNombreNif.Visible = False
                btnNombreNif.Visible = False
                Me.Text = "Empresas"
                lbTitulo.Text = "Seleccione Empresa a Modificar"
                chkCuentaPorDefecto.Text = "Empresa Por Defecto"
                btnImportarCuentaEx.Text = "&Importar Empresas"

                CmbCuentaExplotacionNombre.Location = New Point(20, 37)
                CmbCuentaExplotacionNombre.Size = New Size(328, 22)
                bCargandoCuenta = True
                Dim desplazamiento As Integer = 40
                lbNif.Location = New Point(lbNif.Location.X, lbNif.Location.Y - desplazamiento)
                txtNif.Location = New Point(txtNif.Location.X, txtNif.Location.Y - desplazamiento)
                btnNif.Location = New Point(btnNif.Location.X, btnNif.Location.Y - desplazamiento)

                lbNombre.Location = New Point(lbNombre.Location.X, lbNombre.Location.Y - desplazamiento)
                txtNombre.Location = New Point(txtNombre.Location.X, txtNombre.Location.Y - desplazamiento)
                lbDireccion.Location = New Point(lbDireccion.Location.X, lbDireccion.Location.Y - desplazamiento)
                txtDireccion.Location = New Point(txtDireccion.Location.X, txtDireccion.Location.Y - desplazamiento)
                lbCodPostal.Location = New Point(lbCodPostal.Location.X, lbCodPostal.Location.Y - desplazamiento)
                txtCodPostal.Location = New Point(txtCodPostal.Location.X, txtCodPostal.Location.Y - desplazamiento)
                lbCiudad.Location = New Point(lbCiudad.Location.X, lbCiudad.Location.Y - desplazamiento)
                txtCiudad.Location = New Point(txtCiudad.Location.X, txtCiudad.Location.Y - desplazamiento)
                lbProvincia.Location = New Point(lbProvincia.Location.X, lbProvincia.Location.Y - desplazamiento)
                txtProvincia.Location = New Point(txtProvincia.Location.X, txtProvincia.Location.Y - desplazamiento)
                lbPais.Location = New Point(lbPais.Location.X, lbPais.Location.Y - desplazamiento)
                cmbPais.Location = New Point(cmbPais.Location.X, cmbPais.Location.Y - desplazamiento)
                bCargandoCuenta = False

            End If

        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    Private Sub notificarModificado(ByVal cuenta As DLLCOM.CCuentaExplotacion)

        ' Shows the modified banner and turns every field's text red.
        Label1.Text = "Este proveedor ha sido modificado"

        Label1.BackColor = Color.DarkRed
        Label1.ForeColor = Color.White
        Label1.Visible = True

        txtNombre.ForeColor = Color.Red
        txtNif.ForeColor = Color.Red
        txtDireccion.ForeColor = Color.Red
        txtCodPostal.ForeColor = Color.Red
        txtCiudad.ForeColor = Color.Red
        txtProvincia.ForeColor = Color.Red
        cmbPais.ForeColor = Color.Red
        cmbTipoPersona.ForeColor = Color.Red
        cmbPeriodoImpositivo.ForeColor = Color.Red

    End Sub

    Private Sub notificarNormal(ByVal cuenta As DLLCOM.CCuentaExplotacion)

        ' Undoes notificarModificado: hides the banner and sets every field's text back to black.
        Label1.Visible = False

        txtNombre.ForeColor = Color.Black
        txtNif.ForeColor = Color.Black
        txtDireccion.ForeColor = Color.Black
        txtCodPostal.ForeColor = Color.Black
        txtCiudad.ForeColor = Color.Black
        txtProvincia.ForeColor = Color.Black
        cmbPais.ForeColor = Color.Black
        cmbTipoPersona.ForeColor = Color.Black
        cmbPeriodoImpositivo.ForeColor = Color.Black

    End Sub

End Class
