' Collects the starting company's name and tax ID and registers it as an account in the shared
' CUserFact.m_CuentasExplotacion collection. The handlers share CuentaInicio and guardado. "More
' data" creates or reuses CuentaInicio and edits it. Configuring picks the default account from
' saved settings. The checkbox fills the fields from DatosAcompletarDuranteLaCarga. The accept
' button persists the collection unless the editor already saved it.
Imports System.Windows.Forms
Imports GartaRia
Imports System.Threading
Imports System.ServiceModel.Channels
Imports PriviTix.DLLCOM


Friend Class FrmInicio


    Sub New()

        ' Llamada necesaria para el diseñador.
        Me.InitializeComponent()

        terminarEsperaPlain()
        ' Loaded here so later handlers add to the stored accounts; the result may be Nothing,
        ' which the button handlers check before adding.
        CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    ''' <summary>
    ''' Account being built by this form; set by "more data", configure or the checkbox, and
    ''' discarded on accept unless guardado is True.
    ''' </summary>
    Private CuentaInicio As DLLCOM.CCuentaExplotacion

    ''' <summary>
    ''' Becomes True only when the account editor reports saved changes; on accept it decides
    ''' whether CuentaInicio is kept and the collection rewritten.
    ''' </summary>
    Private guardado As Boolean = False

    ''' <summary>
    ''' Supplied by the caller and copied into the fields and collection when CheckBox1 is checked.
    ''' </summary>
    Public Property DatosAcompletarDuranteLaCarga As DLLCOM.CCuentaExplotacion


    Private Sub btnMasDatos_Click(sender As Object, e As EventArgs) Handles btnMasDatos.Click



        ' Both values are required because they are the constructor arguments of the new account.
        If String.IsNullOrEmpty(txtNombreEmpresa.Text) Then
            MessageBox.Show("Debe introducir el Nombre de la empresa para poder añadir más datos", My.Resources.C_APPLICATION_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If String.IsNullOrEmpty(txtNifEmpresa.Text) Then
            MessageBox.Show("Debe introducir el Nif de la empresa para poder añadir más datos", My.Resources.C_APPLICATION_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Only the first click creates and adds the account, so repeated clicks reopen the same
        ' object instead of adding duplicates; later edits to the text boxes do not reach it.
        If CuentaInicio Is Nothing Then
            CuentaInicio = New DLLCOM.CCuentaExplotacion(DLLCOM.CEmpresa.Persona.Juridica _
                                               , DLLCOM.CCuentaExplotacion.EPeriodoTributario.Trismestral _
                                               , txtNifEmpresa.Text _
                                               , txtNombreEmpresa.Text)
            If CUserFact.m_CuentasExplotacion Is Nothing Then
                CUserFact.m_CuentasExplotacion = New DLLCOM.ColCuentasExplotacion
            End If
            CUserFact.m_CuentasExplotacion.Add(CuentaInicio)
        End If
        Dim frmEdCuenta As New FrmEdCuentasExplotacion(CuentaInicio, False)
        frmEdCuenta.StartPosition = FormStartPosition.CenterParent

        ' The editor changes CuentaInicio in place, so on OK the text boxes are refreshed from it.
        If frmEdCuenta.ShowDialog() = DialogResult.OK Then
            txtNifEmpresa.Text = CuentaInicio.NIF
            txtNombreEmpresa.Text = CuentaInicio.Nombre
            If frmEdCuenta.bCambiosGuardados Then
                guardado = True

            End If
        End If
        frmEdCuenta.Dispose()

    End Sub

    Private Sub btnConfigurar_Click(sender As Object, e As EventArgs) Handles btnConfigurar.Click
        ' The options form runs its own message loop on a separate STA thread; Join blocks this
        ' handler until it closes, so the code below reads the configuration it left.
        Dim t As New Threading.Thread(AddressOf Me.HiloConfigurar)
        t.IsBackground = True
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        t.Join()
        If CUserFact.m_Configuracion IsNot Nothing AndAlso CUserFact.m_CuentasExplotacion IsNot Nothing AndAlso CUserFact.m_CuentasExplotacion.Count > 0 Then
            ' A non-empty CuentaPorDefecto is used as the key into the collection; otherwise the
            ' first account is taken.
            If Not String.IsNullOrEmpty(CUserFact.m_Configuracion.CuentaPorDefecto) Then
                Me.CuentaInicio = CUserFact.m_CuentasExplotacion.Item(CUserFact.m_Configuracion.CuentaPorDefecto)
            Else
                Me.CuentaInicio = CUserFact.m_CuentasExplotacion.Item(0)
            End If
        ElseIf CUserFact.m_CuentasExplotacion IsNot Nothing AndAlso CUserFact.m_CuentasExplotacion.Count > 0 Then
            Me.CuentaInicio = CUserFact.m_CuentasExplotacion.Item(0)

        End If
        If CuentaInicio IsNot Nothing Then
            txtNifEmpresa.Text = CuentaInicio.NIF
            txtNombreEmpresa.Text = CuentaInicio.Nombre
        End If
    End Sub

    Public Sub HiloConfigurar()
        If EstadoLicencia.DeboBloquearLaIUDeOpciones Then
            MessageBox.Show("Su licencia no permite abrir el configurador", "Control de licencia", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Dim f As New FrmOpciones
        ' The second RemoveAt(2) removes the tab that shifted into index 2. For example, tabs A,
        ' B, C, D become A, B, D and then A, B.
        If NivelLicencia > 8 Then
            f.TbControl.TabPages.RemoveAt(2)
            If Not EstadoLicencia.VersionNotasDeDespacho Then
                f.TbControl.TabPages.RemoveAt(2)
            End If
        End If
        f.TopMost = True
        Application.Run(f)
    End Sub


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' Without a saved edit the account is dropped, so the block below rebuilds it from the
        ' text boxes.
        If Not guardado Then
            CuentaInicio = Nothing ' Nos salimos sin guardar
        End If

        If Not guardado OrElse CUserFact.m_CuentasExplotacion Is Nothing OrElse CUserFact.m_CuentasExplotacion.Count = 0 Then
            If String.IsNullOrEmpty(txtNombreEmpresa.Text) Then
                MessageBox.Show("Debe introducir el Nombre de la empresa para poder añadir más datos", My.Resources.C_APPLICATION_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            If String.IsNullOrEmpty(txtNifEmpresa.Text) Then
                MessageBox.Show("Debe introducir el Nif de la empresa para poder añadir más datos", My.Resources.C_APPLICATION_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            If CuentaInicio Is Nothing Then
                ' Reloading from storage discards accounts added in memory by "more data" before
                ' the new account is appended.
                CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion
                CuentaInicio = New DLLCOM.CCuentaExplotacion(DLLCOM.CEmpresa.Persona.Juridica _
                                                   , DLLCOM.CCuentaExplotacion.EPeriodoTributario.Trismestral _
                                                   , txtNifEmpresa.Text _
                                                   , txtNombreEmpresa.Text)
                ' Marks the account created on this path before it is saved.
                CuentaInicio.Annadido = 1
                If CUserFact.m_CuentasExplotacion Is Nothing Then
                    CUserFact.m_CuentasExplotacion = New DLLCOM.ColCuentasExplotacion

                End If
                CUserFact.m_CuentasExplotacion.Add(CuentaInicio)
            End If
            M_Utilidades.GuardarCuentasExplotacion(CUserFact.m_CuentasExplotacion)
        End If
        ' OK is returned on every path that passes validation, whether or not a save ran.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub FrmInicio_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Font size is half the panel height; a 60-pixel panel gives 30.
        Label7.Font = New Drawing.Font("Segoe UI", CInt(Panel1.Height / 2), FontStyle.Bold)
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        Dim chk As CheckBox
        chk = CType(sender, CheckBox)
        Try
            ' Checking adds the supplied account and unchecking removes it and clears the fields;
            ' any exception, such as an unset property or a Nothing collection, only shows a
            ' message asking for manual entry.
            If chk.Checked Then
                Me.txtNifEmpresa.Text = DatosAcompletarDuranteLaCarga.NIF
                Me.txtNombreEmpresa.Text = DatosAcompletarDuranteLaCarga.Nombre
                Me.CuentaInicio = DatosAcompletarDuranteLaCarga
                CUserFact.m_CuentasExplotacion.Add(Me.CuentaInicio)
            Else
                txtNifEmpresa.Text = String.Empty
                txtNombreEmpresa.Text = String.Empty
                CUserFact.m_CuentasExplotacion.Remove(CuentaInicio)
                Me.CuentaInicio = Nothing
            End If
        Catch ex As Exception
            MessageBox.Show("Se ha producido un error al obtner los datos de la cuenta de explotación, por favor introduzca estos datos a mano")
        End Try

    End Sub
End Class
