''' <summary>
''' Lets the user pick when plugins run by mirroring the shared flag EjecutarPluginsAlRegistrar (1
''' means on register, anything else on close) into two radio buttons, and writing 1 or 0 back
''' whenever either button changes.
''' </summary>
Friend Class FrmOpcPlugin
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        If DLLCOM.CUserFact.m_Configuracion.EjecutarPluginsAlRegistrar = 1 Then
            rbAlRegistrar.Checked = True
        Else
            ' Setting Checked here raises the shared handler, so a stored value other than 0 or 1
            ' is rewritten as 0.
            rbAlCerrar.Checked = True
        End If
    End Sub

    Private Sub rbAlRegistrar_CheckedChanged(sender As Object, e As EventArgs) Handles rbAlCerrar.CheckedChanged, _
        rbAlRegistrar.CheckedChanged
        If rbAlCerrar.Checked Then
            DLLCOM.CUserFact.m_Configuracion.EjecutarPluginsAlRegistrar = 0
        Else
            DLLCOM.CUserFact.m_Configuracion.EjecutarPluginsAlRegistrar = 1
        End If
    End Sub

    Private Sub FrmOpcPlugin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = DLLCOM.CUserFact.m_Configuracion.NombrePrograma & " Opciones en Plugins"
    End Sub
End Class
