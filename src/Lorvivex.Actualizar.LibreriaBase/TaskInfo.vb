''' <summary>
''' Names a task with installation and machine GUID lists that start empty; Selective defaults to
''' True.
''' </summary>
Public Class TaskInfo
    Public Property Name As String
    Public Property Selective As Boolean = True

    Public Property InstallationGUIDs As List(Of String) = New List(Of String)
    Public Property MachineGUIDs As List(Of String) = New List(Of String)

End Class
