''' <summary>
''' Splash form that shows whether the process is 64- or 32-bit and a startup title. cerrar closes
''' and disposes it from any thread, falling back to a direct close if marshalling fails.
''' </summary>
Class FrmSplashScreen
    Delegate Sub _generico()

    Public Sub New()
        InitializeComponent()

        If System.Environment.Is64BitProcess Then 'Miro si estoy en 64
            lPlatform.Text = "x64"
        Else
            lPlatform.Text = "x86"
        End If

        lTitulo.Text = "Iniciando " & My.Resources.C_APPLICATION_NAME

        System.Windows.Forms.Application.EnableVisualStyles()
    End Sub

    Public Sub changeLabel(Text)
        lTitulo.Text = Text
    End Sub

    Public Sub cerrar()
        If Me.InvokeRequired Then 'Tengo que llamar al procedimiento desde un thread diferente
            Try
                ' Invoke reruns cerrar on the form's own thread, where InvokeRequired is False, so
                ' it reaches the direct Close and Dispose branch.
                Dim d As New _generico(AddressOf cerrar)
                Me.Invoke(d)
            Catch ex As Exception
                Me.Close()
                Me.Dispose()
            End Try
        Else
            Me.Close()
            Me.Dispose()
        End If
    End Sub

    Private Sub lTitulo_Click(sender As Object, e As EventArgs) Handles lTitulo.Click

    End Sub
End Class
