' Enumerates license kinds; None, value 0, is the unset default.
Namespace Agente

    Public Enum EnumlicenseType
        None
        DemoCliente
        FinalCliente
        DemoDistribuidor
        FinalDistribuidor
        DemoIntegrador
        FinalIntegrador
    End Enum
End Namespace
