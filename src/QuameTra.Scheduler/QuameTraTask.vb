Imports System.IO
Imports Microsoft.VisualBasic

''' <summary>
''' Runs QuameTra with -auto every interval. It skips the first scheduler pass and waits one
''' interval.
''' </summary>
Public Class QuameTraTask
    Inherits LorvivexTaskBase

    Private Const cteProcessname As String = "QuameTra"

    Public Sub New()
        MyBase.New()
        _executeOnFirstRun = False
    End Sub

    ''' <summary>
    ''' Ignores the task list and GUID selection, so this task always runs when due.
    ''' </summary>
    Public Overrides Function ShouldExecute() As Boolean
        Return True
    End Function

    Protected Overrides Sub DoRealWork()
        If Not File.Exists(schedulerMain.QuameTraPath) Then
            RaiseShowMessageEvent(Me,
                                  String.Format("Archivo no encontrado {0}", schedulerMain.QuameTraPath))
            ' A missing executable disables the task instead of rescheduling it.
            Enabled = False
            Exit Sub
        End If

        ' Si QuameTra está en ejecución, esperamos a que termine
        Dim proupd As Process = (From p As Process In
                                 Process.GetProcessesByName(cteProcessname)).FirstOrDefault
        ' If QuameTra is already running, waits for it to finish and skips this run, so a second
        ' instance is never started.
        If proupd IsNot Nothing Then
            RaiseShowMessageEvent(Me, "QuameTra en ejecución. Esperando a que termine ... ")
            proupd.WaitForExit()
            proupd.Close()
            ' Y esperamos a la siguiente
            NextExecutionTime = DateAndTime.Now.AddMinutes(IntervalInMinutes)
            Exit Sub
        End If

        Dim psi As New ProcessStartInfo
        psi.FileName = schedulerMain.QuameTraPath
        psi.Arguments = "-auto"
        RaiseShowMessageEvent(Me, "Iniciando QuameTra ...")

        Dim pro = Process.Start(psi)
        ' Blocks this worker thread until QuameTra exits, so DoWork starts nothing new meanwhile.
        pro.WaitForExit()
        pro.Close()
        ' Y esperamos a la siguiente
        RaiseShowMessageEvent(Me, "QuameTra finalizado")

        NextExecutionTime = DateAndTime.Now.AddMinutes(IntervalInMinutes)
    End Sub
End Class
