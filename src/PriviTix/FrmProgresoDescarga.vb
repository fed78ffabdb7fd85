Public Class FrmProgresoDescarga

    Public Event descargaCancelada()

    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' This only signals. Closing the form and stopping the download are left to subscribers.
        RaiseEvent descargaCancelada()

    End Sub
End Class
