''' <summary>
''' Carries a download's result code together with an error message and an informational message.
''' </summary>
Public Class DownloadQuameTraResult
    Public Property ErrorMessage As String
    Public Property Message As String
    Public Property DownloadResult As ResultDescargarEnum
End Class
