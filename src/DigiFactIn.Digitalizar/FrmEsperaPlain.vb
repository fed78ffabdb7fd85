''' <summary>
''' Waiting form whose label is set before it is shown and which can be closed from any thread.
''' </summary>
Public Class FrmEsperaPlain
    Public Delegate Sub _generico()
    Public Shared EsperaPlain As FrmEsperaPlain
    Private Sub FrmEsperaPlain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
    Public Sub New()
        ' Esta llamada es exigida por el diseñador.
        InitializeComponent()
        Application.EnableVisualStyles()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Public Sub cerrar()
        ' From another thread, cerrar re-invokes itself through Invoke on the form's UI thread,
        ' where the Else branch closes and disposes the form. If that Invoke throws, it closes
        ' directly from the calling thread.
        If InvokeRequired Then
            Try
                Dim _generico As New _generico(AddressOf cerrar)
                Invoke(_generico)
                PictureBox1.Dispose()
            Catch ex As Exception
                Me.Close()
                MyBase.Dispose()
            End Try
            Exit Sub
        Else
            Me.Close()
            MyBase.Dispose()
            Exit Sub
        End If
    End Sub
    Public Sub changeLabel(Text As String)
        Label1.Text = Text
    End Sub
End Class
