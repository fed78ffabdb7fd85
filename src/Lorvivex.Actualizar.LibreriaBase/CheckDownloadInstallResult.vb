Public Class CheckDownloadInstallResult
    'True si necesita actualizar Lorvivex Updater; False en otro caso
    Public Property MustUpdate As Boolean = False
    ''' <summary>
    ''' Defaults describe a failure. ErrorCode stays UnkownError unless a caller sets another
    ''' value.
    ''' </summary>
    Public Property ErrorCode As CheckDownloadinstallResultEnum = CheckDownloadinstallResultEnum.UnkownError
    Public Property ErrorMessage As String = String.Empty
    Public Property Message As String = String.Empty
    Public Property MustQuit As Boolean = False
End Class
