' Shows a waiting form on its own STA background thread, so the calling thread keeps working while
' the form stays responsive, and closes it later. ComenzarEsperaPlain stores the label text,
' starts AbrirEsperaPlain on that thread, and blocks until the shared event is set.
' terminarEsperaPlain closes whatever form i holds.
Imports System.Threading
Public Module EsperaPlain
    Public i As New FrmEsperaPlain

    Dim EsperaPlainLabelText As String = ""
    Dim EsperaPlainMostrada As New ManualResetEvent(False)
    'Así para que me deje ponerle mensajes de espera diferentes según el momento del trámite.

    Public Function ComenzarEsperaPlain(Optional labeltext As String = "Cargando contenido...") As Boolean
        If i IsNot Nothing Then
            terminarEsperaPlain()
        End If
        EsperaPlainLabelText = labeltext

        Dim mthread As New Thread(New ThreadStart(AddressOf AbrirEsperaPlain))
        mthread.IsBackground = True
        mthread.SetApartmentState(ApartmentState.STA)
        EsperaPlainMostrada.Reset()
        mthread.Start()
        ' Blocks until the form's Shown handler or the Catch block sets the event. If the Catch
        ' did not set it, a failure to open the form would leave the caller waiting forever.
        EsperaPlainMostrada.WaitOne()
        Return True
    End Function

    Public Sub AbrirEsperaPlain()
        Try
            i = New FrmEsperaPlain()
            i.TopMost = False
            i.changeLabel(EsperaPlainLabelText)
            AddHandler i.Shown, Sub(sender As Object, e As System.EventArgs) EsperaPlainMostrada.Set()
            i.ShowDialog()
        Catch ex As Exception
            EsperaPlainMostrada.Set()
            Try
                terminarEsperaPlain()
            Catch ex2 As Exception

            End Try
        End Try
    End Sub

    Public Sub terminarEsperaPlain()
        If Not i Is Nothing Then
            i.cerrar()
            ' Resets the stored text, so text from one wait does not carry over to the next.
            EsperaPlainLabelText = "Cargando..."
        End If
    End Sub
End Module
