''' <summary>
''' Modal prompt showing a caller-given message and title; callers read txtEntrada after ShowDialog
''' returns.
''' </summary>
Public Class FrmInputBox

    Public Sub New(ByVal Mensaje As String, ByVal Titulo As String)
        InitializeComponent()
        Me.lblMensaje.Text = Mensaje
        Me.Text = Titulo
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' Empty text leaves DialogResult unset, so the form stays open.
        If Not String.IsNullOrEmpty(Me.txtEntrada.Text) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Returns No rather than Cancel, so callers test for OK.
        Me.DialogResult = Windows.Forms.DialogResult.No
    End Sub

End Class
