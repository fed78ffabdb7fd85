''' <summary>
''' Six outcomes numbered zero to five, with OK as zero; the six later names are aliases, e.g.
''' NoError equals OK and UserResultNo equals UserCancelled.
''' </summary>
Public Enum CheckDownloadinstallResultEnum
    OK
    CheckUpdatesError
    DownloadError
    InstallError
    UnkownError
    UserCancelled
    NoError = OK
    ErrorComprobandoActualizaciones = CheckUpdatesError
    ErrorDescargandoActualizaciones = DownloadError
    ErrorInstalandoActualizaciones = InstallError
    ErrorUnexpected = UnkownError
    UserResultNo = UserCancelled
End Enum
