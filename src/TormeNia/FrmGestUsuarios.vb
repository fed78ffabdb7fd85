' Lets the user manage the user accounts of one consumer across its plugin connectors, through a
' FenbeNia.CGestPlug manager that is either built and configured here or handed in already loaded.
' Both constructors fill one combo with the manager's users and another with its connectors.
' Choosing a user selects the first connector, which makes the connector handler load that user's
' name, domain and password. The buttons save or delete the user on the selected connector, or add
' a new user through the manager. Both combos are then reloaded. When loading fails, a flag is set
' and the form closes itself once shown.
Imports FenbeNia.CGestPlug
Imports FenbeNia.CConector
Public Class FrmGestUsuarios

    ''' <summary>
    ''' Set by either constructor when the manager cannot be used. The close is deferred to the
    ''' Shown handler, which runs after the constructor has returned.
    ''' </summary>
    Private bCerrarAplicacion As Boolean

    ''' <summary>
    ''' Shared by every handler. It stays Nothing when the second constructor is given an unloaded
    ''' manager.
    ''' </summary>
    Private ObjGestPlug As FenbeNia.CGestPlug

    Sub New(ByVal CodUso As String, ByVal Consumidor As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ObjGestPlug = New FenbeNia.CGestPlug
        ' The result has three cases. A positive value is an error and the form will close. A
        ' negative value is a warning that is shown before loading continues. Zero loads silently.
        Dim iRes As Int32 = ObjGestPlug.CargarConfiguracion(CodUso, Consumidor)
        txtConsumidor.Text = Consumidor
        If iRes > 0 Then
            MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
            bCerrarAplicacion = True
        Else
            If iRes < 0 Then MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ReCargarUsuarios()
            ReCargarPlugins()
        End If
    End Sub

    ''' <summary>
    ''' Reuses a manager configured elsewhere instead of loading configuration from a usage code and
    ''' consumer.
    ''' </summary>
    Sub New(ByVal obGestion As FenbeNia.CGestPlug)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

        If Not obGestion.ConfiguracionCargada Then
            bCerrarAplicacion = True
            MessageBox.Show("Excepción: Gestor de Plugins no Cargado", "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ObjGestPlug = obGestion
            ReCargarUsuarios()
            ReCargarPlugins()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the user combo from the manager. A Nothing or empty collection leaves the combo
    ''' empty, and any exception while adding items is swallowed.
    ''' </summary>
    Private Sub ReCargarUsuarios()
        cmbCodUsuarios.Items.Clear()
        Dim ColUsuarios As PririLia.ColItem
        ObjGestPlug.UsuariosAsociados(ColUsuarios)

        Try
            If Not ColUsuarios Is Nothing Then
                If ColUsuarios.Count > 0 Then
                    For Each Usuario In ColUsuarios
                        cmbCodUsuarios.Items.Add(Usuario)
                    Next
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the connector combo the same way from the manager's associated connectors.
    ''' </summary>
    Private Sub ReCargarPlugins()
        cmbPluginUsuario.Items.Clear()
        Dim ColPlugin As PririLia.ColItem
        ObjGestPlug.ConectoresAsociados(ColPlugin)

        Try
            If Not ColPlugin Is Nothing Then
                If ColPlugin.Count > 0 Then
                    For Each Plugin In ColPlugin
                        cmbPluginUsuario.Items.Add(Plugin)
                    Next
                End If
            End If
        Catch
        End Try

    End Sub

    Private Sub FrmGestUsuarios_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If bCerrarAplicacion = True Then Me.Close()
    End Sub

    Private Sub btnAddUsuario_Click(sender As System.Object, e As System.EventArgs) Handles btnAddUsuario.Click

        ' The prompt quotes the manager's consumer name so the user knows which consumer gets the
        ' new entry.
        Dim ObjNuevoUsuario As New FrmInputBox("Indique el nombre o código de usuario para el consumidor: """ & ObjGestPlug.Consumidor & """", "Nombre/Código de Usuario")
        ObjNuevoUsuario.BackColor = Me.BackColor
        If ObjNuevoUsuario.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The reserved word is compared case-insensitively, so "usuarios" or "Usuarios" is
            ' also rejected.
            If ObjNuevoUsuario.txtEntrada.Text.ToUpper = "USUARIOS" Then
                MsgBox("Nombre o Código de Usuario no válido", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "El Usuario no ha sido añadido")
            Else
                ' The new user is registered with only its code. The other four values are empty
                ' until saved per connector with Modificar.
                ObjGestPlug.AddUsuarioConector(ObjNuevoUsuario.txtEntrada.Text, "", "", "", "")
                ReCargarUsuarios()
                ' Selecting the last item raises SelectedIndexChanged, which fills the user group
                ' for the new user. This relies on the reloaded list putting the new user last.
                cmbCodUsuarios.SelectedItem = cmbCodUsuarios.Items(cmbCodUsuarios.Items.Count - 1)
            End If
        End If

    End Sub

    Private Sub cmbCodUsuarios_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbCodUsuarios.SelectedIndexChanged
        If Not cmbCodUsuarios.SelectedItem Is Nothing Then
            grpUsuario.Enabled = True
            'Con este código me aseguro que siempre se recarga el primer registro para que el combo esté inicializado.
            txtCodUsuario.Text = CType(cmbCodUsuarios.SelectedItem, PririLia.CItem).Texto
            ' Resetting to -1 first ensures that setting index 0 counts as a change even when 0
            ' was already selected. The connector handler then reloads the fields for the newly
            ' chosen user.
            cmbPluginUsuario.SelectedIndex = -1
            If cmbPluginUsuario.Items.Count > 0 Then cmbPluginUsuario.SelectedIndex = 0
            '-----------------------
        Else
            grpUsuario.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Reads the current user's data from the chosen connector into the text boxes. It does nothing
    ''' until a user code is present.
    ''' </summary>
    Private Sub cmbPluginUsuario_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbPluginUsuario.SelectedIndexChanged
        If Not cmbPluginUsuario.SelectedItem Is Nothing Then
            If Not String.IsNullOrEmpty(txtCodUsuario.Text) Then
                With CType(cmbPluginUsuario.SelectedItem, PririLia.CItem)
                    Dim Plugin As FenbeNia.CConector = CType(.Valor, FenbeNia.CConector)
                    ' Without data for this user in the connector the fields are cleared, so the
                    ' previous connector's values are not kept.
                    If Plugin.CargarUsuario(txtCodUsuario.Text, txtNombre.Text, txtDominio.Text, txtPassword.Text) <> 0 Then
                        txtNombre.Text = ""
                        txtDominio.Text = ""
                        txtPassword.Text = ""
                    End If
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the four text box values only to the currently selected connector. Other connectors
    ''' keep their own data for this user.
    ''' </summary>
    Private Sub btnModificar_Click(sender As System.Object, e As System.EventArgs) Handles btnModificar.Click
        If Not cmbPluginUsuario.SelectedItem Is Nothing Then
            If Not String.IsNullOrEmpty(txtCodUsuario.Text) Then
                With CType(cmbPluginUsuario.SelectedItem, PririLia.CItem)
                    Dim Plugin As FenbeNia.CConector = CType(.Valor, FenbeNia.CConector)
                    Plugin.GuardarUsuario(txtCodUsuario.Text, txtNombre.Text, txtDominio.Text, txtPassword.Text)
                    MsgBox("El usuario ha sido modificado correctamente", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "Usuario modificado")
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the user only from the selected connector, then reloads the users. If any remain,
    ''' the last one is selected. Otherwise every field, including the consumer box, is cleared and
    ''' the group is disabled.
    ''' </summary>
    Private Sub btnEliminarUsuario_Click(sender As Object, e As System.EventArgs) Handles btnEliminarUsuario.Click
        If Not cmbPluginUsuario.SelectedItem Is Nothing Then
            If Not String.IsNullOrEmpty(txtCodUsuario.Text) Then
                With CType(cmbPluginUsuario.SelectedItem, PririLia.CItem)
                    Dim Plugin As FenbeNia.CConector = CType(.Valor, FenbeNia.CConector)
                    Plugin.EliminarUsuario(txtCodUsuario.Text)
                    ReCargarUsuarios()
                    If cmbCodUsuarios.Items.Count > 0 Then
                        cmbCodUsuarios.SelectedItem = cmbCodUsuarios.Items(cmbCodUsuarios.Items.Count - 1)
                    Else
                        cmbCodUsuarios.SelectedIndex = -1
                        cmbCodUsuarios.Text = ""
                        txtCodUsuario.Text = ""
                        txtConsumidor.Text = ""
                        txtNombre.Text = ""
                        txtDominio.Text = ""
                        txtPassword.Text = ""
                        grpUsuario.Enabled = False
                    End If
                End With
            End If
        End If
    End Sub

    Private Sub btnAyuda_Click(sender As System.Object, e As System.EventArgs) Handles btnAyuda.Click
        Try
            Dim FileHelp As String
            ' The help page is looked up by form name under the common program files folder. For
            ' example, this form would resolve to Lorvivex/Bin/Ayuda/FrmGestUsuarios.htm there.
            FileHelp = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "Lorvivex/Bin/Ayuda/" & Me.Name & ".htm")
            If Not System.IO.File.Exists(FileHelp) Then
                System.Windows.Forms.MessageBox.Show("No se ha podido localizar el archivo de ayuda asociado a este formulario", "Lorvivex Gestión de Plugins", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Else
                System.Diagnostics.Process.Start(FileHelp)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Excepcion " & Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Escape and F1 are handled here without passing them to the base class. F1 reuses the help
    ''' button handler. Every other key goes to the default dialog processing.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        Select Case keyData
            Case Windows.Forms.Keys.Escape
                Me.Close()
            Case Windows.Forms.Keys.F1
                btnAyuda_Click(btnAyuda, New System.EventArgs)
            Case Else
                Return MyBase.ProcessDialogKey(keyData)
        End Select
    End Function

    Private Sub BtnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click

    End Sub
End Class
