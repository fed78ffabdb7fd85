' Appends the agent's trace. LogToFile writes one timestamped line when AgentConfig says logging
' is on, logRequest formats an agent request into such a line, and Log.LogError adds an ERROR:
' prefix, so all three share one switch and one path.
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts

''' <summary>
''' The agent's trace: written only where a LogMe.log file names the log file in its first line.
''' </summary>
<Global.System.Runtime.InteropServices.ComVisible(False)>
Public Module LogModule

    Public Sub LogToFile(Text As String)
        If Not Main.AgentConfig.Instance.IsLogActive Then Exit Sub
        Try
            ' Any write failure is swallowed and the line is lost, so logging cannot break the
            ' caller.
            IO.File.AppendAllText(Main.AgentConfig.Instance.LogFilePath, Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & Text & Environment.NewLine)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub logRequest(Request As RequestFromAgentInformation)
        ' Only whether an AuthKey was given is logged, as True or False, never the key itself.
        LogToFile("Petición: Producto(Versión) " & Request.IdVersion & " Modo " & Request.IdMode & " Usuario " & Request.ClientUsername &
                  " Clave " & (Not String.IsNullOrEmpty(Request.AuthKey)).ToString & " Demo " & Request.AllowDemo & " Equipo " & Request.ComputerName)
    End Sub

End Module

Namespace Global.Lorvivex.LicenseManagementSystem.LogSystem.Main
    <Global.System.Runtime.InteropServices.ComVisible(False)>
    Public Class Log
        Public Shared Sub LogError(Text As String)
            Global.Lorvivex.LicenseManagementSystem.ZaldaRen.LogModule.LogToFile("ERROR: " & Text)
        End Sub
    End Class
End Namespace
