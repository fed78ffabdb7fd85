' Answers whether a program may run by asking a licensing Agent. Negative numbers or an empty name
' return False at once. Otherwise the name and the three numbers are passed as strings to the
' agent's late-bound InvokeFunction, and its Response is converted with CBool.
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

Public Class PdfNetLicControlador
    Const NombreMetodo As String = "CanIRun"
    Private Function CreateAgent() As Agent
        Return New Agent()
    End Function
    Public Function Comprobar(ByVal versionId As Integer, ByVal MayorVersion As Integer, ByVal ModeId As Integer, ByVal ProgramName As String) As Boolean
        If versionId < 0 OrElse MayorVersion < 0 OrElse ModeId < 0 OrElse String.IsNullOrEmpty(ProgramName) Then
            Return False
        End If
        Dim agente = CreateAgent()
        Dim listaArgumentosMetodoAgente = New List(Of String)()
        listaArgumentosMetodoAgente.Add(ProgramName)
        listaArgumentosMetodoAgente.Add(versionId.ToString())
        listaArgumentosMetodoAgente.Add(MayorVersion.ToString())
        listaArgumentosMetodoAgente.Add(ModeId.ToString())
        Return CBool(CObj(agente).InvokeFunction(NombreMetodo, listaArgumentosMetodoAgente.ToArray()).Response)
    End Function

End Class
