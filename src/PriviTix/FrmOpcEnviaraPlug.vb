Friend Class FrmOpcEnviaraPlug
    Friend botonAceptarPulsado As Boolean = False
    Public bTodosLosDocumentos As Boolean 'True si registra todos los documentos, False si solo los que no se hayan podido registrar antes.
    Public Sub New()
        'Esta llamada es exigida por el diseñador.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
    Private Sub rbAlRegistrar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbEnviarNoEnviados.CheckedChanged, rbEnviarTodos.CheckedChanged
        ' Both buttons raise this when one unchecks, so it reads rbEnviarTodos rather than the
        ' sender; the designer default leaves the flag False.
        If Me.rbEnviarTodos.Checked = True Then
            bTodosLosDocumentos = True
        Else
            bTodosLosDocumentos = False
        End If
    End Sub

    Private Sub FrmOpcEnviaraPlug_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = DLLCOM.CUserFact.m_Configuracion.NombrePrograma & " Enviar Resultados a Plugins"

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' Tells an OK click apart from closing the window another way.
        botonAceptarPulsado = True

    End Sub
End Class
