''' <summary>
''' Reports whether launching the update failed, the error text, and whether the caller must quit.
''' </summary>
Public Class LaunchUpdateQuameTraResult
    Public Property ErrorProcess As Boolean
    Public Property ErrorMessage As String
    Public Property MustQuit As Boolean
End Class
