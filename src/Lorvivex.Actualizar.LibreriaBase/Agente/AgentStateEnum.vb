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
        Todo_chill_en_el_agente = OK
    End Enum
End Namespace
