''' <summary>
''' Closes with OK when accepted, and on load paints its background with the configured colour.
''' </summary>
Public Class FrmResultadoContadorSeparador
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub FrmResultadoContadorSeparador_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim colorConv As New ColorConverter
            ' An unparseable colour string throws; it is logged and the default background stays.
            Me.BackColor = DirectCast(colorConv.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo), Color)

        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
End Class
