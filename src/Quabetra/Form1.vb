Imports System.Windows.Forms.DialogResult
Public Class Form1

    ''' <summary>
    ''' Shared so other code can reach the single waiting screen without holding its own reference.
    ''' </summary>
    Public Shared EsperaPlain As Form1

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Sub New()
        MyBase.New

        ' Esta llamada es requerida por el Diseñador de Windows Forms.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Application.EnableVisualStyles()
    End Sub

    Public Delegate Sub _generico()
    Public Sub cerrar()

        ' Close and Dispose must run on the UI thread, so a call from another thread is marshalled
        ' back through Invoke.
        If Me.InvokeRequired Then
            Try
                Dim d As New _generico(AddressOf cerrar)

                Me.Invoke(d)


            Catch ex As Exception
                ' If marshalling fails, the form is closed from the calling thread instead.
                Me.Close()
                MyBase.Dispose()
            End Try
        Else
            Me.Close()
            MyBase.Dispose()
        End If
    End Sub

    Public Sub changeLabel(Text As String)
        Me.Label1.Text = Text
    End Sub

End Class
