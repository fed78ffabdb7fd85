' Edits the administrative centres of one CCuentaExplotacion through a combo of centres, name and
' code text boxes and a synonym list. Edits to the selected centre are written straight onto that
' centre object as the user types. The values it had before are kept in NombreAnterior,
' CodigoAnterior and SinonimosAnteriores, so switching centre, entering add mode or declining to
' save can write them back. New and deleted centres are only staged in two collections and reach
' the account when Guardar is pressed, which then stores every account in the user configuration.
' btnAnnadir toggles between an entry mode, where the combo is disabled and Eliminar acts as
' Cancel, and registering the typed centre.
Imports PriviTix.DLLCOM

Friend Class FrmEdCentrosAdm

    ''' <summary>
    ''' Account whose Centros list is edited; it is replaced or appended to only in
    ''' btnGuardar_Click.
    ''' </summary>
    Private CuentaActual As CCuentaExplotacion

    ''' <summary>
    ''' Centre bound to the text boxes; the TextChanged handlers write into it, and it is Nothing in
    ''' entry mode so typing a new centre touches no existing one.
    ''' </summary>
    Dim Centro_Sel As CCuentaExplotacion.CCentro
    ''' <summary>
    ''' True once a centre has been added or deleted in this session; cleared only on save.
    ''' </summary>
    Dim bHayCambios As Boolean
    ''' <summary>
    ''' True when the selected centre's name, code or synonyms were edited in place and may need
    ''' reverting; typing sets it only while the combo is enabled, so refilling the boxes in entry
    ''' mode or on cancel does not count.
    ''' </summary>
    Private bCambiosCentroSelec As Boolean = False

    ''' <summary>
    ''' Set by btnGuardar_Click when the account's centres were changed; Friend so other code in the
    ''' assembly can read whether anything was stored.
    ''' </summary>
    Friend bCambiosGuardados As Boolean = False
    ''' <summary>
    ''' Centre selected before the current one, recorded on each selection change while the combo is
    ''' enabled, so its pending edit can be undone.
    ''' </summary>
    Dim CentroAnterior As CCuentaExplotacion.CCentro
    Dim NombreAnterior As String
    Dim CodigoAnterior As String = Nothing
    Dim SinonimosAnteriores() As String = Nothing

    ''' <summary>
    ''' Centres created in this session and not yet saved; deleting one of them also removes it
    ''' here.
    ''' </summary>
    Dim centrosannadidos As ColCentrosAdm
    ''' <summary>
    ''' Centres deleted in this session; any entry makes the save rebuild the account's list from
    ''' the combo instead of appending.
    ''' </summary>
    Dim centroseliminados As ColCentrosAdm

    Public Sub New(ByVal cuenta As CCuentaExplotacion)
        ' Llamada necesaria para el Diseñador.
        InitializeComponent()
        Application.EnableVisualStyles()

        Me.CuentaActual = cuenta

        centrosannadidos = New ColCentrosAdm
        centroseliminados = New ColCentrosAdm

        ' With no centres the form opens directly in entry mode and Eliminar is disabled, since
        ' there is nothing to delete.
        If Not CuentaActual.Centros Is Nothing AndAlso CuentaActual.Centros.Length > 0 Then
            For Each centro As CCuentaExplotacion.CCentro In cuenta.Centros
                cmbCentros.Items.Add(centro)
            Next

            If cmbCentros.Items.Count > 0 Then
                ' Raises SelectedIndexChanged, which fills the boxes; CentroAnterior is still
                ' Nothing then, so no revert happens.
                cmbCentros.SelectedIndex = 0

            End If

        Else
            ' btnAnnadir is passed as sender because the handler compares the sender's caption;
            ' with the add caption it switches to entry mode.
            btnAnnadir_Click(btnAnnadir, New EventArgs)
            btnEliminar.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Reports whether another centre, first among the staged additions and then among the
    ''' account's saved centres, already uses the edited centre's code under a different name; on a
    ''' hit it warns and writes CodigoAnterior back. Nothing is checked unless the given flag is
    ''' True, and a Nothing centre clears that flag through ByRef, changing the caller's variable.
    ''' Example: A's code is edited from 10 to 20 while saved centre B named Norte has code 20; B
    ''' matches on code with another name, so the result is True and A.Codigo returns to 10.
    ''' </summary>
    Private Function MismoCodigoEnModificacionCentros(ByRef cex As CCuentaExplotacion, ByRef centro As CCuentaExplotacion.CCentro, ByRef CodigoAnterior As String, ByRef bCambiosCentroSelec As Boolean) As Boolean

        Dim bMismoCod As Boolean = False
        Dim bMismoCex As Boolean = False

        If bCambiosCentroSelec Then

            If centro Is Nothing Then
                bCambiosCentroSelec = False
            Else

                For Each cn As CCuentaExplotacion.CCentro In centrosannadidos
                    If cn.Codigo = centro.Codigo Then
                        If cn.NombreCentro <> centro.NombreCentro Then
                            bMismoCex = True
                            Exit For

                        End If

                    End If

                Next

                If Not bMismoCex Then

                    For Each cn As CCuentaExplotacion.CCentro In cex.Centros
                        If cn.Codigo = centro.Codigo Then
                            If cn.NombreCentro <> centro.NombreCentro Then
                                bMismoCex = True
                                Exit For
                            End If
                        End If
                    Next
                End If

            End If
        End If

        If bMismoCex Then
            MsgBox("Ya existe un centro administrativo para esta cuenta de explotación registrado en la base de datos con el mismo Código", vbExclamation, "No se ha podido modificar el Código")
            centro.Codigo = CodigoAnterior
        End If

        Return bMismoCex

    End Function
    ''' <summary>
    ''' Mirror of the code check with the roles swapped: a conflict is another centre with the same
    ''' name but a different code, and on a hit NombreAnterior is written back. Example: renaming A
    ''' (code 10) to Norte while B is Norte with code 20 gives True.
    ''' </summary>
    Private Function MismoNombreEnModificacionCentros(ByRef cex As CCuentaExplotacion, ByRef centro As CCuentaExplotacion.CCentro, ByRef NombreAnterior As String, ByRef bCambiosCentroSelec As Boolean) As Boolean
        Dim bMismoNom As Boolean = False

        If bCambiosCentroSelec Then

            If centro Is Nothing Then
                bCambiosCentroSelec = False
            Else

                For Each cn As CCuentaExplotacion.CCentro In centrosannadidos
                    If cn.NombreCentro = centro.NombreCentro Then
                        If cn.Codigo <> centro.Codigo Then
                            bMismoNom = True
                            Exit For
                        End If
                    End If
                Next

                If Not bMismoNom Then

                    For Each cn As CCuentaExplotacion.CCentro In cex.Centros
                        If cn.NombreCentro = centro.NombreCentro Then
                            If cn.Codigo <> centro.Codigo Then
                                bMismoNom = True
                                Exit For
                            End If
                        End If
                    Next
                End If

            End If
        End If


        If bMismoNom Then
            MsgBox("Ya existe un centro administrativo para esta cuenta de explotación registrado en la base de datos con el mismo Nombre", vbExclamation, "No se ha podido modificar el Nombre")
            centro.NombreCentro = NombreAnterior

        End If

        Return bMismoNom
    End Function

    ''' <summary>
    ''' Undoes an in-place edit on the given centre: each saved previous value that is not Nothing
    ''' is written back and then cleared, so a second call restores nothing. It acts only while
    ''' bCambiosCentroSelec is set and then resets it, so callers clear the flag first whenever a
    ''' revert must be skipped.
    ''' </summary>
    Private Sub PonerValoresAnterioresEnCentroModif(ByRef centromodif As CCuentaExplotacion.CCentro)

        If bCambiosCentroSelec Then

            If Not centromodif Is Nothing Then

                If Not NombreAnterior Is Nothing Then
                    centromodif.NombreCentro = NombreAnterior
                    NombreAnterior = Nothing
                End If


                If Not CodigoAnterior Is Nothing Then

                    centromodif.Codigo = CodigoAnterior
                    CodigoAnterior = Nothing
                End If

                If Not SinonimosAnteriores Is Nothing Then
                    centromodif.Sinonimos = SinonimosAnteriores
                    SinonimosAnteriores = Nothing
                End If

                bCambiosCentroSelec = False

            End If

        End If

    End Sub
    ''' <summary>
    ''' Keeps the boxes in step with the combo and discards any unsaved edit on the centre left
    ''' behind.
    ''' </summary>
    Private Sub cmbCentros_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCentros.SelectedIndexChanged

        If Not cmbCentros.SelectedItem Is Nothing Then

            ' While the combo is disabled (during cancel) the previous centre is not recorded.
            If (cmbCentros.Enabled) Then CentroAnterior = Centro_Sel

            Centro_Sel = cmbCentros.SelectedItem

            ' Filling the boxes below raises the TextChanged handlers, which set
            ' bCambiosCentroSelec and overwrite NombreAnterior; the saved copies are put back
            ' afterwards so the load is not mistaken for a user edit.
            Dim bCambiosCentroSelecAux As Boolean = bCambiosCentroSelec
            Dim bHayCambiosAux As Boolean = bHayCambios
            Dim NombreAnteriorAux As String = NombreAnterior
            Dim CodigoAnteriorAux As String = CodigoAnterior

            txtNombre.Text = Centro_Sel.NombreCentro
            txtCodigo.Text = Centro_Sel.Codigo

            lstSinonimos.Items.Clear()

            If Not Centro_Sel.Sinonimos Is Nothing Then

                For Each sinonimo As String In Centro_Sel.Sinonimos
                    lstSinonimos.Items.Add(sinonimo)
                Next

            End If

            bCambiosCentroSelec = bCambiosCentroSelecAux
            bHayCambios = bHayCambiosAux
            NombreAnterior = NombreAnteriorAux
            CodigoAnterior = CodigoAnteriorAux

            ' A deleted centre is not reverted: clearing the flag makes the following call do
            ' nothing to it.
            If bCambiosCentroSelec AndAlso centroseliminados.Contains(CentroAnterior) Then
                bCambiosCentroSelec = False
            End If

            ' Switching centres discards any unsaved name, code or synonym edit on the previously
            ' selected centre by writing back the values saved before the edit.
            PonerValoresAnterioresEnCentroModif(CentroAnterior)
            ' Cleared even when no revert ran, so the next centre captures its own previous code
            ' and synonyms afresh.
            CodigoAnterior = Nothing
            SinonimosAnteriores = Nothing


        End If

    End Sub

    ''' <summary>
    ''' Acts as Cancel while in entry mode (combo disabled) and as Delete otherwise.
    ''' </summary>
    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click

        If cmbCentros.Enabled = False Then

            ' Cancel restores the normal captions and buttons and reloads the boxes from the
            ' selected centre; the combo is re-enabled only at the end, so the reload does not set
            ' the edit flag.
            btnEliminar.Text = "Eliminar"
            btnEliminar.Image = My.Resources.prohibitivo
            btnGuardar.Enabled = True
            BtnAdd.Enabled = True
            btnQuitar.Enabled = True
            btnAnnadir.Text = My.Resources.Cadenas.AddProveedor

            If Not cmbCentros.SelectedItem Is Nothing Then
                Centro_Sel = cmbCentros.SelectedItem
                txtCodigo.Text = Centro_Sel.Codigo
                txtNombre.Text = Centro_Sel.NombreCentro

                lstSinonimos.Items.Clear()

                If Not Centro_Sel.Sinonimos Is Nothing Then

                    For Each sinonimo As String In Centro_Sel.Sinonimos
                        lstSinonimos.Items.Add(sinonimo)
                    Next

                End If
            ElseIf cmbCentros.Items.Count > 0 Then

                ' Selecting raises SelectedIndexChanged while the combo is still disabled, which
                ' fills the boxes without recording a previous centre.
                cmbCentros.SelectedItem = cmbCentros.Items(cmbCentros.Items.Count - 1)
                Centro_Sel = cmbCentros.SelectedItem

            End If
            cmbCentros.Enabled = True

        Else
            If Not cmbCentros.SelectedItem Is Nothing Then
                If MessageBox.Show(("Se va a eliminar un Centro" & vbCrLf & "¿Está seguro que desea eliminar """ & cmbCentros.SelectedItem.ToString & """?"), "Eliminar Centro", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.OK Then

                    ' The centre is staged for removal and its pending edit flag dropped, so no
                    ' later revert writes into it.
                    centroseliminados.Add(cmbCentros.SelectedItem)
                    bCambiosCentroSelec = False

                    ' A centre added in this session never reached the account, so it is also
                    ' withdrawn from the staged additions.
                    If centrosannadidos.Contains(CType(cmbCentros.SelectedItem, CCuentaExplotacion.CCentro)) Then
                        centrosannadidos.Remove(cmbCentros.SelectedItem)
                    End If

                    cmbCentros.Items.Remove(cmbCentros.SelectedItem)
                    txtCodigo.Text = ""
                    txtNombre.Text = ""

                    bHayCambios = True

                    lstSinonimos.Items.Clear()

                    cmbCentros.Text = ""

                    ' The next selection fills the boxes; with the list empty the form falls back
                    ' to entry mode, as in the constructor.
                    If cmbCentros.Items.Count > 0 Then
                        cmbCentros.SelectedIndex = 0
                    Else
                        btnAnnadir_Click(btnAnnadir, New EventArgs)
                        btnEliminar.Enabled = False

                    End If


                End If
            End If


        End If

    End Sub

    ''' <summary>
    ''' The sender's caption decides the step: the add caption enters entry mode, any other caption
    ''' registers the typed centre.
    ''' </summary>
    Private Sub btnAnnadir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnadir.Click

        If CType(sender, Button).Text = My.Resources.Cadenas.AddProveedor Then

            cmbCentros.Enabled = False
            btnEliminar.Text = "Cancelar"
            btnEliminar.Image = My.Resources.cancelar

            btnGuardar.Enabled = False
            BtnAdd.Enabled = False
            btnQuitar.Enabled = False
            txtNombre.Text = ""
            txtCodigo.Text = ""
            lstSinonimos.Items.Clear()
            ' The current centre is reverted before Centro_Sel is cleared; the boxes were emptied
            ' first, and the TextChanged handlers ignore empty text, so emptying them changes no
            ' centre.
            PonerValoresAnterioresEnCentroModif(Centro_Sel)
            Centro_Sel = Nothing
            CType(sender, Button).Text = My.Resources.Cadenas.RegProveedor
        Else

            CentroAnterior = cmbCentros.SelectedItem

            ' Code and name are required; the code is checked first, so with both empty only the
            ' code message appears.
            If String.IsNullOrEmpty(txtCodigo.Text) Then
                MessageBox.Show("Debe introducir el Códgio del Centro", "No se ha introducido Codigo", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ElseIf String.IsNullOrEmpty(txtNombre.Text) Then
                MessageBox.Show("Debe introducir el Nombre del Centro", "No se ha introducido Nombre", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else

                ' Each centre is tested for code before name, and the first centre matching either
                ' stops registration; e.g. typing code 20 and name Sur when a saved centre has
                ' code 30 and name Sur reports the name.
                If Not CuentaActual.Centros Is Nothing Then

                    For Each centro As CCuentaExplotacion.CCentro In CuentaActual.Centros
                        If centro.Codigo = txtCodigo.Text Then
                            MsgBox("Esta cuenta de explotación ya tiene un centro administrativo registrado con el mismo Código", vbExclamation, "El centro administrativo no se ha registrado")
                            Exit Sub
                        ElseIf centro.NombreCentro = txtNombre.Text Then
                            MsgBox("Esta cuenta de explotación ya tiene un centro administrativo registrado con el mismo Nombre", vbExclamation, "El centro administrativo no se ha registrado")
                            Exit Sub
                        End If
                    Next

                End If

                ' Centres staged earlier in the session are not yet in CuentaActual.Centros, so
                ' they are checked separately.
                If Not centrosannadidos Is Nothing Then

                    For Each centro As CCuentaExplotacion.CCentro In centrosannadidos
                        If centro.Codigo = txtCodigo.Text Then
                            MsgBox("Esta cuenta de explotación ya tiene un centro administrativo registrado con el mismo Código", vbExclamation, "El centro administrativo no se ha registrado")
                            Exit Sub
                        ElseIf centro.NombreCentro = txtNombre.Text Then
                            MsgBox("Esta cuenta de explotación ya tiene un centro administrativo registrado con el mismo Nombre", vbExclamation, "El centro administrativo no se ha registrado")
                            Exit Sub
                        End If
                    Next

                End If

                ' Synonyms typed in entry mode live only in the list box and are copied into the
                ' new centre here.
                Centro_Sel = New CCuentaExplotacion.CCentro(txtNombre.Text, txtCodigo.Text)

                If Not lstSinonimos.Items Is Nothing Then

                    For Each sinonimo As String In lstSinonimos.Items

                        Centro_Sel.AddSinonimo(sinonimo)
                    Next

                End If

                centrosannadidos.Add(Centro_Sel)

                bHayCambios = True

                ' The combo is enabled before selecting the new centre, so SelectedIndexChanged
                ' records it as the previous centre and fills the boxes from it.
                cmbCentros.Enabled = True
                cmbCentros.Items.Add(Centro_Sel)
                cmbCentros.SelectedItem = Centro_Sel
                btnEliminar.Text = "Eliminar"
                btnEliminar.Enabled = True
                btnEliminar.Image = My.Resources.prohibitivo
                BtnAdd.Enabled = True
                btnQuitar.Enabled = True
                lstSinonimos.Enabled = True
                btnGuardar.Enabled = True
                CType(sender, Button).Text = My.Resources.Cadenas.AddProveedor


            End If

        End If
    End Sub

    ''' <summary>
    ''' Applies the staged changes to CuentaActual, then stores the accounts in the configuration
    ''' and closes with OK.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click

        ' With any deletion the list is rebuilt from the combo items, which already hold the
        ' surviving saved centres plus the additions; this covers additions too, so the next
        ' branch handles additions alone.
        If centroseliminados.Count > 0 Then

            CuentaActual.Centros = Nothing

            For Each centro As CCuentaExplotacion.CCentro In cmbCentros.Items
                If Not centro Is Nothing Then CuentaActual.AddCentro(centro)
            Next

            bCambiosGuardados = True

        ElseIf centrosannadidos.Count > 0 Then
            ' Only additions: they are appended to the existing list.
            For Each centro As CCuentaExplotacion.CCentro In centrosannadidos
                CuentaActual.AddCentro(centro)
            Next

            bCambiosGuardados = True

        ElseIf bCambiosCentroSelec Then
            'lo unico que ha cambiado es el centro admin seleccionado en el combo. Si que se han hecho todos los guardados, pero debemos
            'de guardar otra cosa:
            bCambiosGuardados = True

        End If

        'Guardamos la configuración
        If ConfCuentasExplotacion AndAlso bCambiosGuardados Then

            ' Accounts from ObtenerCuentasExplotacion are added to the user's collection only when
            ' neither their NIF nor their name is already there, so existing entries are kept.
            Dim ColExplo As ColCuentasExplotacion = ObtenerCuentasExplotacion()

            For Each CEx As CCuentaExplotacion In ColExplo

                If Not CUserFact.m_CuentasExplotacion.Contains(CEx.NIF) AndAlso Not ColeccionContieneCuentaExplotacionConNombre(CUserFact.m_CuentasExplotacion, CEx.Nombre) Then
                    CUserFact.m_CuentasExplotacion.Add(CEx)

                End If

            Next

            GuardarCuentasExplotacion(CUserFact.m_CuentasExplotacion)
        ElseIf Not ConfCuentasExplotacion Then
            ' This warning appears whenever the configuration failed to load, even if nothing was
            ' changed.
            MsgBox("No se guardarán las nuevas cuentas de explotación creadas porque anteriormente no se han podido cargar las cuentas de explotación del archivo de configuración", vbCritical + vbOKOnly, "Error al guardar la configuración")
        End If

        ' The flags are cleared before Close because calling Close from code still raises
        ' FormClosing with UserClosing, which would otherwise prompt about unsaved changes again.
        ' Mono raises it as soon as DialogResult is set, so they are cleared before that too.
        bHayCambios = False
        bCambiosCentroSelec = False
        DialogResult = System.Windows.Forms.DialogResult.OK

        Me.Close()

    End Sub

    Private Sub txtCodigo_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCodigo.Enter
        'Para que guarde el código al pasar de un centro a otro, pero que cuando modifiquemos el código,
        'el codigo no cambie hasta que se haya aplicado a nivel de Base de Datos

        If Not Centro_Sel Is Nothing Then
            ' The code is captured once per centre, while CodigoAnterior is empty, and never in
            ' entry mode, so refocusing the box after edits keeps the original value.
            If Not String.IsNullOrEmpty(txtCodigo.Text) AndAlso String.IsNullOrEmpty(CodigoAnterior) AndAlso cmbCentros.Enabled Then CodigoAnterior = txtCodigo.Text

        End If

    End Sub

    Private Sub txtCodigo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCodigo.TextChanged

        If Not Centro_Sel Is Nothing Then
            ' Empty text is ignored, so clearing the box leaves the centre's last non-empty code
            ' in place.
            If Not String.IsNullOrEmpty(txtCodigo.Text) Then
                Centro_Sel.Codigo = txtCodigo.Text
                If cmbCentros.Enabled Then bCambiosCentroSelec = True


            End If

        End If

    End Sub

    Private Sub txtNombre_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNombre.TextChanged

        If Not Centro_Sel Is Nothing Then

            If Not String.IsNullOrEmpty(txtNombre.Text) Then
                Centro_Sel.NombreCentro = txtNombre.Text
                If cmbCentros.Enabled Then
                    bCambiosCentroSelec = True

                    ' The combo's display text is taken as the name to restore, on every
                    ' keystroke, unlike CodigoAnterior which is captured once on Enter.
                    NombreAnterior = cmbCentros.Text
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Adds a synonym from an input dialog to both the list and the selected centre.
    ''' </summary>
    Private Sub BtnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAdd.Click

        Dim f As New FrmInputBox("Introduzca Sinónimo", "Añadir Sinónimos")

        f.TopMost = Me.TopMost

        If f.ShowDialog = DialogResult.OK Then
            ' Synonyms are saved before the first change to this centre; a centre without synonyms
            ' gets an empty array, so a revert still writes a value back.
            If SinonimosAnteriores Is Nothing Then SinonimosAnteriores = If(Centro_Sel.Sinonimos, New String() {})

            lstSinonimos.Items.Add(f.txtEntrada.Text)
            Centro_Sel.AddSinonimo(f.txtEntrada.Text)
            bCambiosCentroSelec = True
        End If

    End Sub

    Private Sub btnQuitar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitar.Click

        If Not lstSinonimos.SelectedItem Is Nothing Then
            If System.Windows.Forms.MessageBox.Show("Realmente desea quitar el sinónimo " & lstSinonimos.SelectedItem.ToString & " de la lista de sinónimos", "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                ' Saved before the first removal, as in BtnAdd_Click; the list entry goes only if
                ' the centre reports the synonym was removed.
                If SinonimosAnteriores Is Nothing Then SinonimosAnteriores = Centro_Sel.Sinonimos.Clone
                If Centro_Sel.EliminarSinonimo(lstSinonimos.SelectedItem) Then
                    lstSinonimos.Items.Remove(lstSinonimos.SelectedItem)
                    bCambiosCentroSelec = True
                End If
            End If
        End If

    End Sub

    Private Sub FrmEdCentrosAdm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The prompt is shown only for user closes. Answering No reverts a pending name, code or
        ' synonym edit on the current centre.
        If e.CloseReason = CloseReason.UserClosing Then
            If bHayCambios Or bCambiosCentroSelec Then
                If System.Windows.Forms.MessageBox.Show("Hay cambios por guardar" & vbCrLf & "Desea guardar los cambios que se han efectuado", "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Call btnGuardar_Click(Me, New System.EventArgs)
                Else
                    ' Answering No does not cancel the close; the pending edit is reverted and the
                    ' form still closes.
                    PonerValoresAnterioresEnCentroModif(Centro_Sel)

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Opens the centres manual and clears the hover highlight that MouseEnter applied.
    ''' </summary>
    Private Sub pctAyuda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PctAyuda.Click
        MostrarAyuda("Manuales\5.1.1.- Centros.pdf")
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub pctAyuda_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PctAyuda.MouseEnter
        PctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)
        PctAyuda.BorderStyle = BorderStyle.FixedSingle
        ' Hovering also moves focus to the picture.
        PctAyuda.Select()

    End Sub

    Private Sub pctAyuda_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PctAyuda.MouseLeave
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    ''' <summary>
    ''' Escape closes the form through the normal closing path, so the unsaved-changes prompt in
    ''' FormClosing still applies; F1 opens the same help as the picture.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            Close()
            Return True
        ElseIf keyData = Keys.F1 Then
            pctAyuda_Click(PctAyuda, New System.EventArgs)
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If

    End Function

    ''' <summary>
    ''' Applies the configured icon, resolved against the application base path, and the background
    ''' colour; any failure is logged, and since both share one Try, an icon error also leaves the
    ''' default colour.
    ''' </summary>
    Private Sub FrmEdCentrosAdm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim rutaBase = PathDigiFactIn()
        Try

            Dim pathIcono = IO.Path.Combine(rutaBase, CUserFact.m_Configuracion.Icono)
            Dim i As New System.Drawing.Icon(pathIcono)
            Me.Icon = i
            Dim colCon As New ColorConverter
            Me.BackColor = colCon.ConvertFromString(CUserFact.m_Configuracion.ColorDeFondo)
        Catch ex As Exception
            Log(ex)

        End Try
    End Sub


End Class
