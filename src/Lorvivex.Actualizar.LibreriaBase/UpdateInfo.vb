''' <summary>
''' Describes one available update: product, branch, version, setup URL, two hashes, an optional
''' install date and a priority. The strings default to empty.
''' </summary>
Public Class UpdateInfo
    Public Property Product As String = String.Empty
    Public Property Branch As String = String.Empty
    Public Property Version As String = String.Empty
    Public Property SetupUrl As String = String.Empty
    Public Property Hash As String = String.Empty
    Public Property Sha256 As String = String.Empty
    Public Property InstallOnDate As Date? = Nothing
    Public Property Priority As Integer = 0
End Class
