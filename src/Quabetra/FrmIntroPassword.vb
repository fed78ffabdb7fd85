Public Class FrmIntroPassword
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Add cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    '''Finalizar al pulsar enter
    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Enter in the password box accepts the dialog the same way Aceptar does.
        If e.KeyChar = vbCr Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub


End Class
