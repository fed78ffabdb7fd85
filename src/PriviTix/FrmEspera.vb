''' <summary>
''' Ventana de espera sin bordes con dos textos. M_Global la abre en su propio hilo con
''' Application.Run y la cierra desde otro hilo con cerrar.
''' </summary>
Friend Class FrmEspera
    Inherits System.Windows.Forms.Form

    Public Delegate Sub _generico()

    Friend WithEvents Label1 As New Label With {.Dock = DockStyle.Top, .Height = 40, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font("Segoe UI Semibold", 14.25!, FontStyle.Bold), .Text = "Espere, por favor..."}
    Friend WithEvents Label2 As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

    ' The thread that builds the window and then shows it (ShowDialog or Application.Run).
    Private ReadOnly hilo As System.Threading.Thread = System.Threading.Thread.CurrentThread
    ' Set by a cerrar from another thread before the window has its handle: Load then closes it on its own thread.
    Private cerrarAlCargar As Boolean
    Private ReadOnly cierre As New Object

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(445, 120)
        Me.Controls.Add(Label2)
        Me.Controls.Add(Label1)
    End Sub

    Public Sub changeLabel(Text As String)
        Label1.Text = Text
    End Sub

    ''' <summary>
    ''' Closes and disposes the window on its own thread, from any thread: through Invoke once the window has its handle,
    ''' through Load where its thread has not made it yet (closing it from here then would destroy it under its thread).
    ''' </summary>
    Public Sub cerrar()
        If System.Threading.Thread.CurrentThread Is hilo Then
            Me.Close()
            Me.Dispose()
            Exit Sub
        End If
        SyncLock cierre
            If Not IsHandleCreated Then
                cerrarAlCargar = True
                Exit Sub
            End If
        End SyncLock
        Try
            Invoke(New _generico(AddressOf cerrar))
        Catch ex As InvalidOperationException ' closed meanwhile
        End Try
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        SyncLock cierre
            If cerrarAlCargar Then BeginInvoke(New _generico(AddressOf cerrar))
        End SyncLock
    End Sub
End Class

Friend Class FrmEsperaPlain
    Inherits FrmEspera
End Class

Friend Class FrmEsperaExportarCSV
    Inherits FrmEspera

    Public Sub New()
        Label1.Text = "Exportando a CSV..."
    End Sub
End Class

Friend Class FrmEsperaEnviarAPlugins
    Inherits FrmEspera

    Public Sub New()
        Label1.Text = "Enviando a plugins..."
    End Sub
End Class

Friend Class FrmEsperaExportarFacturaE
    Inherits FrmEspera

    Public Sub New()
        Label1.Text = "Exportando Factura electrónica..."
    End Sub
End Class
