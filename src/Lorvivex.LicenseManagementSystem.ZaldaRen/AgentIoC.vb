' Builds a single shared Unity container from the "unity" section of an AgentUnity.Config file,
' searching several locations in turn. Creating the Instance field runs the private constructor,
' which fills the shared Container, so Container holds a configured container once the class has
' been initialized. The loader fields _Map, _Config and _Section are shared across all search
' attempts, and each attempt overwrites _Section.
Imports System.Configuration
Imports Microsoft.Practices.Unity
Imports Microsoft.Practices.Unity.Configuration
Imports System.Runtime.InteropServices
Imports System.IO

<Global.System.Runtime.InteropServices.ComVisible(False)>
Public NotInheritable Class AgentIoC
    ''' <summary>
    ''' The eagerly created singleton, whose construction triggers the configuration search.
    ''' </summary>
    Public Shared ReadOnly Instance As New AgentIoC
    Public Shared Container As IUnityContainer
    Dim _configurationFilePath As String = "\IoC\AgentUnity.Config"
    Dim _secundaryConfigurationFilePath As String = "\AgentUnity.Config"

    Dim _Map As New ExeConfigurationFileMap
    Dim _Config As Configuration
    Dim _Section As New UnityConfigurationSection


    Private Sub New()
        Container = GetContainer()
    End Sub
#Region "Private Functions"

    Private Function GetContainer() As IUnityContainer
        TryLoadSectionFromPath(_configurationFilePath)
        ' Each fallback runs only when the prior attempt left _Section Nothing; because
        ' TryLoadSectionFromPath rethrows every exception, a load error stops the search rather
        ' than moving on to the next location.
        If IsNothing(_Section) Then TryLoadSectionFromPath(_secundaryConfigurationFilePath)
        If IsNothing(_Section) Then
            ' With ALLUSERSPROFILE set to C:\ProgramData this gives
            ' C:\ProgramData\Lorvivex\licenses\IoC\AgentUnity.Config.
            Dim allMachineUsersPath = Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & "\Lorvivex\licenses" & _configurationFilePath
            TryLoadSectionFromPath(allMachineUsersPath)
        End If
        If IsNothing(_Section) Then
            Dim commonLocalData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lorvivex\licenses" & _configurationFilePath
            TryLoadSectionFromPath(commonLocalData)
        End If
        If IsNothing(_Section) Then

            MsgBox("Exception: File not found in " & _configurationFilePath & " Or " & _secundaryConfigurationFilePath)
            Throw New FileNotFoundException("File not found in " & _configurationFilePath & " Or " & _secundaryConfigurationFilePath)
        End If

        Dim UnityContainer As New UnityContainer
        Try
            ' Applies the container element named "container" from the loaded section; any failure
            ' is shown to the user and rethrown unchanged.
            _Section.Configure(UnityContainer, "container")
        Catch ex As Exception
            Dim s = ""
            If Not IsNothing(ex.InnerException) Then
                s = ex.InnerException.Message
            End If
            MsgBox("GetContainer: " & Environment.NewLine & ex.Message & Environment.NewLine & s)
            Throw
        End Try

        Return UnityContainer
    End Function
    Private Sub TryLoadSectionFromPath(Path As String)
        Try
            _Map.ExeConfigFilename = Path
            _Config = ConfigurationManager.OpenMappedExeConfiguration(_Map, ConfigurationUserLevel.None)
            Dim intermediate = _Config.GetSection("unity")
            _Section = intermediate
        Catch ex As Exception
            Dim s = ""
            If Not IsNothing(ex.InnerException) Then
                s = ex.InnerException.Message
            End If
            MsgBox("tryLoad: " & Environment.NewLine & ex.Message & Environment.NewLine & s & Environment.NewLine & "existe:" & File.Exists(Path).ToString)
            Throw
        End Try

    End Sub
#End Region
End Class
