' Loads a licence agent from a DLL in the program's base folder by reflection and records in State
' the first loading step that failed. It then forwards calls to the created IAgent. All loading
' happens once in the constructor. InvokeFunction and CanIUpdate throw unless State ended as OK,
' so callers should check State first.
Imports System.IO
Imports System.Reflection
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces

Namespace Agente

    ''' <summary>
    ''' The licence agent (056), loaded at run time from the LorvivexLicenseManagementSystemZ.dll
    ''' beside the program. State tells how far the loading got; the calls need State OK.
    ''' </summary>
    Public Class ClsAgente

        Public Const AgentFileName As String = "LorvivexLicenseManagementSystemZ.dll"
        Public Const AgentTypeName As String = "Lorvivex.LicenseManagementSystem.ZaldaRen.Main.Agent"

        Private _agent As IAgent
        Public ReadOnly Property State As AgentStateEnum = AgentStateEnum.UnknowError

        Public Sub New()
            Dim agentPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, AgentFileName)
            If Not File.Exists(agentPath) Then
                _State = AgentStateEnum.NotInstalled
                Return
            End If
            Dim agentType As Type
            Try
                agentType = Assembly.LoadFrom(agentPath).GetType(AgentTypeName)
            Catch ex As Exception
                SimpleLog.Log(ex)
                _State = AgentStateEnum.LoadError
                Return
            End Try
            If agentType Is Nothing Then
                _State = AgentStateEnum.TypeNotFound
            ElseIf Not GetType(IAgent).IsAssignableFrom(agentType) Then
                _State = AgentStateEnum.InterfaceNotValid
            Else
                Try
                    ' Needs a public parameterless constructor; any exception from it becomes
                    ' CreationError.
                    _agent = CType(Activator.CreateInstance(agentType), IAgent)
                    _State = AgentStateEnum.OK
                Catch ex As Exception
                    SimpleLog.Log(ex)
                    _State = AgentStateEnum.CreationError
                End Try
            End If
        End Sub

        Public Function InvokeFunction(ByVal functionName As String, ByVal params() As String) As IResponse
            If State <> AgentStateEnum.OK Then Throw New InvalidOperationException("Agente de licencias no disponible: " & State.ToString)
            Return _agent.InvokeFunction(functionName, params)
        End Function

        Public Function CanIUpdate(ByVal productName As String, ByVal mayorVersion As Short, ByVal mode As EnumProductMode) As IResponse
            ' The agent takes only strings: mayorVersion 5 and a mode whose value is 2 are sent as
            ' productName, "5", "2".
            Return InvokeFunction("CanIUpdate", New String() {productName, mayorVersion.ToString, CInt(mode).ToString})
        End Function

    End Class

End Namespace
