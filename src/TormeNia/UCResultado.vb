Public Class UCResultado

    Public Sub New(ByVal Plug As String, ByVal it As PririLia.CItem)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        txtPlugin.Text = Plug
        txtResumenResultado.Text = it.Texto
        ' DirectCast throws unless Valor is a String or Nothing.
        txtResultado.Text = DirectCast(it.Valor, String)
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

End Class
