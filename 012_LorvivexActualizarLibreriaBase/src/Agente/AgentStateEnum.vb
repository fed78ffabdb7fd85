Namespace Agente
    Public Enum AgentStateEnum
        NotInstalled
        NotFound
        LoadError
        TypeNotFound
        InterfaceNotValid
        CreationError
        RuntimeError
        UnknowError
        OK
    End Enum
End Namespace
