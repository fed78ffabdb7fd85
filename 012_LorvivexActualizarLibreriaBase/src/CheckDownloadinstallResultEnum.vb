Public Enum CheckDownloadinstallResultEnum
    OK
    CheckUpdatesError
    DownloadError
    InstallError
    UnkownError
    UserCancelled
End Enum
