Namespace Agente

    ''' <summary>
    ''' This computer's licence id, as the licence agent gives it ("GiveMeMyIdComputer").
    ''' </summary>
    Public Class ClsUniqueID

        ''' <summary>
        ''' "" when the agent cannot be loaded.
        ''' </summary>
        Public Function GetUniqueID() As String
            Dim agente As New ClsAgente
            If agente.State <> AgentStateEnum.OK Then
                SimpleLog.Log("El agente de licencias no está disponible: " & agente.State.ToString)
                Return String.Empty
            End If
            Return agente.InvokeFunction("GiveMeMyIdComputer", New String(5) {}).Message
        End Function

    End Class

End Namespace
