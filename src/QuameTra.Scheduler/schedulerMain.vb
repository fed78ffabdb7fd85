' Starts the scheduler: it records where QuameTra.exe is, then runs the Planificador form until it
' closes.
Imports System.IO
Imports Lorvivex.Actualizar.LibreriaBase.XMLBase
Imports Lorvivex.Actualizar.LibreriaBase
Imports System.Resources

Module schedulerMain

    Public Property QuameTraPath As String = String.Empty
    Public Property DefaultExecutionInterval As Integer = 120

    <STAThread()>
    Sub Main()
        ' QuameTra.exe is expected in this executable's own folder.
        QuameTraPath = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "QuameTra.exe")
        Application.Run(New Planificador())
    End Sub

End Module
