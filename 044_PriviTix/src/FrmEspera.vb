''' <summary>
''' Ventana de espera sin bordes con dos textos. M_Global la abre en su propio hilo con
''' Application.Run y la cierra desde otro hilo con cerrar.
''' </summary>
Friend Class FrmEspera
    Inherits System.Windows.Forms.Form

    Public Delegate Sub _generico()

    Friend WithEvents Label1 As New Label With {.Dock = DockStyle.Top, .Height = 40, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font("Segoe UI Semibold", 14.25!, FontStyle.Bold), .Text = "Espere, por favor..."}
    Friend WithEvents Label2 As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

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

    Public Sub cerrar()
        If InvokeRequired Then
            Try
                Invoke(New _generico(AddressOf cerrar))
            Catch ex As Exception
                Me.Close()
            End Try
        Else
            Me.Close()
            Me.Dispose()
        End If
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
