' Enumerates the result codes an agent operation can report, from failures and refusals to a
' granted operation.
Namespace Agente

    Public Enum EnumResponseCode
        ''' <summary>
        ''' Holds value 0, so an unassigned EnumResponseCode reads as NothingValue.
        ''' </summary>
        NothingValue
        IOFail
        UnauthorizedAccess
        WebserviceTimeOut
        AgentNotFound
        ProblemSerializingLicenseFile
        ThisFileIsNotForMe
        Unauthorized
        OperationGranted
        CancelledByUser
        WebOperations
        NotImplementedRequest
        PreactivatedKeyRejected
        LicenseFileNotFound
        YouHaveNotRights
    End Enum

End Namespace
