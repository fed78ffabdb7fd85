' Shows and saves one user's name, domain and password for each connector tied to a consumer. Both
' constructors leave ObjGestPlug ready and then call ReCargarPlugins, which fills the combo with
' connectors; selecting one loads its stored values into the text boxes. The Modify button saves
' them, and the Accept button compares them with the stored values and may hand off to Modify.
' Calls that return an Integer follow one convention: above zero is an error, below zero is a
' warning, and zero is success.
Imports PririLia
Public Class FrmGestUsuario
    ''' <summary>
    ''' Set only when loading the configuration fails inside the constructor; the Shown handler
    ''' reads it and closes the form once it is displayed.
    ''' </summary>
    Private bCerrarAplicacion As Boolean
    ''' <summary>
    ''' Connector manager used by both constructors and by ReCargarPlugins; it must be assigned
    ''' before ReCargarPlugins runs.
    ''' </summary>
    Private ObjGestPlug As FenbeNia.CGestPlug
    ''' <summary>
    ''' Reuses a manager the caller has already configured, so no load result is checked here.
    ''' </summary>
    Public Sub New(ByVal oGest As FenbeNia.CGestPlug, ByVal CodUsuario As String)
        InitializeComponent()
        ObjGestPlug = oGest
        txtCodUsuario.Text = CodUsuario
        txtConsumidor.Text = ObjGestPlug.Consumidor
        ReCargarPlugins()
    End Sub

    Public Sub New(ByVal CodUso As String, ByVal Consumidor As String, ByVal CodUsuario As String)
        InitializeComponent()
        ObjGestPlug = New FenbeNia.CGestPlug
        txtConsumidor.Text = Consumidor
        Dim iResultado As Integer
        iResultado = ObjGestPlug.CargarConfiguracion(CodUso, Consumidor)

        ' A positive result skips filling the form entirely, while a negative one only warns and
        ' then continues exactly as success does.
        If iResultado > 0 Then
            MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
            bCerrarAplicacion = True
        Else
            If iResultado < 0 Then
                MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            txtCodUsuario.Text = CodUsuario
            txtConsumidor.Text = ObjGestPlug.Consumidor
            ReCargarPlugins()
        End If
    End Sub
    Private Sub FrmGestUsuario_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        If bCerrarAplicacion = True Then
            Me.Close()

        End If
    End Sub
    ''' <summary>
    ''' Clearing first means repeated calls never duplicate entries.
    ''' </summary>
    Private Sub ReCargarPlugins()
        cmbPlugins.Items.Clear()
        Dim ColPlugins As ColItem
        ' The collection is filled through the argument, and it may come back as Nothing, which
        ' the checks below handle.
        ObjGestPlug.ConectoresAsociados(ColPlugins)
        Try
            If ColPlugins IsNot Nothing Then
                If ColPlugins.Count > 0 Then
                    For Each SubCriterio As CItem In ColPlugins
                        cmbPlugins.Items.Add(SubCriterio)
                    Next
                End If

            End If

        Catch ex As Exception

        End Try
        ' Moving the selection from -1 to 0 raises SelectedIndexChanged, so the first connector's
        ' user is loaded without an extra call.
        If ColPlugins IsNot Nothing AndAlso cmbPlugins.Items.Count > 0 Then
            cmbPlugins.SelectedIndex = 0
        End If
    End Sub

    Private Sub cmbPlugins_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPlugins.SelectedIndexChanged
        If cmbPlugins.SelectedItem IsNot Nothing Then
            Dim oPlugin As FenbeNia.CConector
            Dim Nombre As String = ""
            Dim Dominio As String = ""
            Dim Password As String = ""
            ' Each combo item is a CItem whose Valor holds the connector.
            oPlugin = CType(cmbPlugins.SelectedItem, CItem).Valor
            ' The fields take the loaded values when loading returns 0. Otherwise they are
            ' cleared.
            If oPlugin.CargarUsuario(txtCodUsuario.Text, Nombre, Dominio, Password) = 0 Then
                txtNombre.Text = Nombre
                txtDominio.Text = Dominio
                txtPassword.Text = Password
            Else
                txtNombre.Text = ""
                txtDominio.Text = ""
                txtPassword.Text = ""
            End If
        End If
    End Sub

    Private Sub btnModificar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModificar.Click
        ' Only the name is required; an empty domain or password is still saved.
        If String.IsNullOrEmpty(txtNombre.Text) Then
            MessageBox.Show("Debe introducir un nombre de usuario para asociarlo al plugin", "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf cmbPlugins.SelectedItem IsNot Nothing Then
            Dim oPlugin As FenbeNia.CConector
            oPlugin = CType(cmbPlugins.SelectedItem, CItem).Valor

            ' For example, a result of 0 shows the success message, while 3 shows the connector's
            ' UltimaExcepcion as an error.
            Select Case oPlugin.GuardarUsuario(txtCodUsuario.Text, txtNombre.Text, txtDominio.Text, txtPassword.Text)
                Case Is > 0
                    MessageBox.Show("Excepción: " & oPlugin.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Case Is < 0
                    MessageBox.Show("Advertencia: " & oPlugin.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case Else
                    MessageBox.Show("El usuario ha sido añadido adecuadamente", "Usuario añadido", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select
        End If
    End Sub

#Region "CargaDeAyuda"
    Private Sub btnAyuda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAyuda.Click
        Try
            ' The help page takes its file name from the form's Name property and sits under the
            ' common program files folder.
            Dim sHelp As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "Lorvivex/Bin/Ayuda/" & Me.Name & ".htm")
            If IO.File.Exists(sHelp) = False Then
                MessageBox.Show("No se ha podido localizar el archivo de ayuda asociado a este formulario", "Lorvivex Gestión de Plugins", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If
            System.Diagnostics.Process.Start(sHelp)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Excepcion " & Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub
    ''' <summary>
    ''' For Escape and F1 the function's return value is never assigned, so it returns its default
    ''' False; every other key goes to the base class.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' cerrar pantalla con ESC
        If keyData = Keys.Escape Then
            Me.Close()
            ' Llamada a la ayuda con F1
        ElseIf keyData = Keys.F1 Then
            btnAyuda_Click(btnAyuda, New System.EventArgs)
        Else
            ProcessDialogKey = MyBase.ProcessDialogKey(keyData)
        End If
    End Function


#End Region

    ''' <summary>
    ''' Decides whether to save by comparing the text boxes with what the connector currently stores
    ''' for this user code.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        If cmbPlugins.SelectedItem IsNot Nothing Then
            Dim oPlugin As FenbeNia.CConector
            Dim Nombre As String = ""
            Dim Dominio As String = ""
            Dim Password As String = ""
            oPlugin = CType(cmbPlugins.SelectedItem, CItem).Valor
            If oPlugin.CargarUsuario(txtCodUsuario.Text, Nombre, Dominio, Password) = 0 Then
                ' When all three fields match the stored values exactly, there is nothing to save
                ' and the handler returns without asking.
                If txtNombre.Text = Nombre AndAlso txtDominio.Text = Dominio AndAlso txtPassword.Text = Password Then
                    Exit Sub
                Else
                    If MessageBox.Show("¿Desea modificar los datos del usuario?", "Formulario Gestión de Usuario", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        btnModificar_Click(btnModificar, New System.EventArgs)
                    End If
                End If
            Else
                ' When loading fails, the question appears only if at least one field has text,
                ' because AndAlso skips the message box when all three are empty.
                If (txtNombre.Text <> "" OrElse txtDominio.Text <> "" OrElse txtPassword.Text <> "") AndAlso MessageBox.Show("¿Desea modificar los datos del usuario?", "Formulario Gestión de Usuario", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    btnModificar_Click(btnModificar, New System.EventArgs)
                End If
            End If

        End If
    End Sub
End Class
