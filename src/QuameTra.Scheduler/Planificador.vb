''' <summary>
''' Start form of the scheduler: holds the tasks, lets each one run when it is due (checked on a
''' timer) and lists the messages they show.
''' </summary>
Public Class Planificador
    Inherits Form

    Private ReadOnly _tareas As New List(Of ILorvivexTask) From {
        New QuameTraTask, New NET4Task, New ArchivosAdicionalesTask, New ArchivosAdjuntosInfoTask,
        New ArchivosDigGenTask, New OfficeDowngradeTask, New DisableLeasingTask,
        New ChangeInstallationGuidTask, New CargaMasivaDniTask}
    Private WithEvents _timer As New Timer With {.Interval = 10000}
    Private ReadOnly _lstMensajes As New ListBox With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = "Planificador de tareas Lorvivex"
        Controls.Add(_lstMensajes)
        For Each tarea In _tareas
            AddHandler tarea.ShowMessage, AddressOf ShowMessage
        Next
        _timer.Start()
    End Sub

    Public ReadOnly Property Tareas As List(Of ILorvivexTask)
        Get
            Return _tareas
        End Get
    End Property

    Private Sub _timer_Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        For Each tarea In _tareas.Where(Function(t) t.Enabled)
            Try
                tarea.DoWork(False)
            Catch ex As Exception
                ShowMessage(tarea, ex.Message)
                SimpleLog.Log(ex.ToString)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Tasks raise it from their own threads too.
    ''' </summary>
    Private Sub ShowMessage(sender As Object, message As String)
        If InvokeRequired Then
            BeginInvoke(New Action(Of Object, String)(AddressOf ShowMessage), sender, message)
            Return
        End If
        _lstMensajes.Items.Insert(0, DateTime.Now.ToString("HH:mm:ss") & " " & message)
        SimpleLog.Log(sender.GetType.Name & ": " & message)
    End Sub

End Class
