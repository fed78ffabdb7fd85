' Holds the agent's process-wide settings in a single instance built on first use: candidate file
' locations, the agent id, the computer's unique id and the parameters behind it, and the machine
' and user names. Reads walk a path list in order and return the first file that loads, or
' Nothing. Saves write to every path in the list, log each success, and log a failure only if none
' succeeded. Client data is plainly binary-serialized, while the unique-id history is also
' encrypted and gains one entry per save. Logging turns on only when a marker file names a log
' path.
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Practices.Unity
Imports Lorvivex.LicenseManagementSystem.Misc
Imports Lorvivex.LicenseManagementSystem.Misc.Main

Namespace Main
    <ComVisible(False)>
    Public NotInheritable Class AgentConfig
        ''' <summary>
        ''' Shared field with an initializer and a private constructor, so this is the only instance
        ''' and it is built on first access to the class. An exception in the constructor surfaces
        ''' as TypeInitializationException on that access and on every later one.
        ''' </summary>
        Public Shared ReadOnly Instance As New AgentConfig
        Private ReadOnly _RelativeServicesConfigurationFolder As String = "\ServicesConfig"
        Private ReadOnly _LicenseFileName As String = "obmezaLicenseFile.bin"
        Private ReadOnly _DistributorFileName As String = "Distributor.bin"
        Private ReadOnly _ClientFileName As String = "Client.bin"
        Private ReadOnly _IDUniqueHistoryFileName As String = "IdH.bin"
        Private ReadOnly _Serializer As New Serializer
        Private ReadOnly _Encripter As New Encripter
        ''' <summary>
        ''' Each list is in priority order: reads stop at the first entry that loads, while saves
        ''' visit every entry.
        ''' </summary>
        Property ServicesConfigurationPathList As New List(Of String)
        Property LicenseFileDestinationPathList As New List(Of String)
        Property DistributorFilePathList As New List(Of String)
        Property ClientFilePathList As New List(Of String)
        Property IDUniqueHistoryPathList As New List(Of String)
        Property IDAgent As String
        Property IdUniqueComputer As String
        Property ParametersCreationIdUniqueComputer As Dictionary(Of String, String)
        Property ComputerCurrentUserName As String
        Property ComputerName As String
        Property InternetApplicationPath As String = "https://licenses.example"

        Private Sub New()
            ' Where ALLUSERSPROFILE and CommonApplicationData resolve to the same folder, the
            ' first two entries name the same file, so a save writes it twice. A missing
            ' environment variable becomes an empty string, leaving a path rooted at the current
            ' drive.
            ServicesConfigurationPathList.Add(Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & "\Lorvivex\Licenses\" & _RelativeServicesConfigurationFolder)
            ServicesConfigurationPathList.Add(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lorvivex\Licenses\" & _RelativeServicesConfigurationFolder)
            ServicesConfigurationPathList.Add(Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\Licenses\" & _RelativeServicesConfigurationFolder)
            LicenseFileDestinationPathList.Add(Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & "\Lorvivex\Licenses\" & _LicenseFileName)
            LicenseFileDestinationPathList.Add(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lorvivex\Licenses\" & _LicenseFileName)
            LicenseFileDestinationPathList.Add(Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\Licenses\" & _LicenseFileName)
            DistributorFilePathList.Add(Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & "\Lorvivex\Licenses\" & _DistributorFileName)
            DistributorFilePathList.Add(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lorvivex\Licenses\" & _DistributorFileName)
            DistributorFilePathList.Add(Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\Licenses\" & _DistributorFileName)
            ClientFilePathList.Add(Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & "\Lorvivex\Licenses\" & _ClientFileName)
            ClientFilePathList.Add(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lorvivex\Licenses\" & _ClientFileName)
            ClientFilePathList.Add(Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\Licenses\" & _ClientFileName)
            ' The history has only two locations; the ALLUSERSPROFILE one is not included.
            IDUniqueHistoryPathList.Add(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lorvivex\Licenses\" & _IDUniqueHistoryFileName)
            IDUniqueHistoryPathList.Add(Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\Licenses\" & _IDUniqueHistoryFileName)

            _LogToFilePathList.Add(Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & "\Lorvivex\Licenses\" & _ActivaleLogFileName)
            _LogToFilePathList.Add(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lorvivex\Licenses\" & _ActivaleLogFileName)
            _LogToFilePathList.Add(Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\Licenses\" & _ActivaleLogFileName)
            LogFilePath = GetLogFilePath()
            ' Logging is active only when GetLogFilePath found a non-empty first line.
            IsLogActive = Not String.IsNullOrEmpty(LogFilePath)

            IDAgent = "12"
            ' Computed once, at construction, and kept for the life of the process unless a caller
            ' assigns the property.
            IdUniqueComputer = CalcUniqueComputer()
            ParametersCreationIdUniqueComputer = GetParametersCreationForIdUnique()
            ComputerName = Environment.MachineName
            ComputerCurrentUserName = Environment.UserName
        End Sub

        Private Function CalcUniqueComputer() As String
            Dim SysInfoExtractor = MiscIoC.Container.Resolve(Of ISysInfoExtractor)()
            Return SysInfoExtractor.IdUniqueComputer()
        End Function

        Private Function GetParametersCreationForIdUnique() As Dictionary(Of String, String)
            Dim SysInfoExtractor = MiscIoC.Container.Resolve(Of ISysInfoExtractor)()
            Return SysInfoExtractor.CreationParametersForIdUniqueComputer()
        End Function
#Region "Client"
        ''' <summary>
        ''' Tries each client file in list order, skipping any that is missing or cannot be
        ''' deserialized, so a corrupt copy in the first location falls through to the next. Returns
        ''' Nothing when no copy loads.
        ''' </summary>
        Public Function GetClientData() As DataClient
            Dim DataClient As DataClient
            For Each file As String In ClientFilePathList
                DataClient = TryGetClientDataFromPath(file)
                If Not IsNothing(DataClient) Then Return DataClient
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the whole list from the first readable history file; copies in other locations
        ''' are not merged.
        ''' </summary>
        Public Function GetIdUniqueHistoriy() As List(Of IdUniqueComputerGenerationInfo)
            Dim IdUniqueComputerGenerationInfoList As List(Of IdUniqueComputerGenerationInfo)
            For Each file As String In IDUniqueHistoryPathList
                IdUniqueComputerGenerationInfoList = TryGetIdUniqueHistoryFromPath(file)
                If Not IsNothing(IdUniqueComputerGenerationInfoList) Then
                    Return IdUniqueComputerGenerationInfoList
                End If
            Next
            Return Nothing
        End Function

        Private Function TryGetClientDataFromPath(ByVal fullpath As String) As DataClient
            ' Missing and unreadable files both give Nothing, so callers cannot tell them apart.
            If Not IO.File.Exists(fullpath) Then Return Nothing
            Try
                Dim DataClient As DataClient = _Serializer.BinaryDeserialize(Of DataClient)(fullpath)
                Return DataClient
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Private Function TryGetIdUniqueHistoryFromPath(ByVal fullpath As String) As List(Of IdUniqueComputerGenerationInfo)
            If Not IO.File.Exists(fullpath) Then Return Nothing
            Try
                ' The file is read, decrypted, then deserialized; failure at any of these steps,
                ' such as bytes that do not decrypt, returns Nothing.
                Dim encryptedbytesArray() As Byte = IO.File.ReadAllBytes(fullpath)
                Dim clearBytesArray() As Byte = _Encripter.DecryptBytesArray(encryptedbytesArray)
                Dim IdUniqueComputerGenerationInfoList As List(Of IdUniqueComputerGenerationInfo) = _Serializer.BinaryDeserializeFromByteArray(Of List(Of IdUniqueComputerGenerationInfo))(clearBytesArray)
                Return IdUniqueComputerGenerationInfoList
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Writes the same record, stamped with the current time, to every client path. The
        ''' password goes into DataClient as given and is serialized without Encripter.
        ''' </summary>
        Public Sub SaveClientData(ByVal Name As String, ByVal Pass As String)
            Dim DataClient As New DataClient With {.UserName = Name, .Password = Pass, .CreationDate = Date.Now}
            Dim SaveOK As Boolean = False
            For Each file As String In ClientFilePathList
                Try
                    ' The old file is deleted before the new one is written, so if serialization
                    ' then fails, that location holds no copy. The catch lets the loop go on to
                    ' the next path.
                    If IO.File.Exists(file) Then IO.File.Delete(file)
                    _Serializer.BinarySerialize(file, DataClient)
                    LogModule.LogToFile("SaveClientData-> Datos del usuario guardados en disco en " & file)
                    SaveOK = True
                Catch ex As Exception
                End Try
            Next
            If Not SaveOK Then LogModule.LogToFile("SaveClientData-> Datos del usuario NO pudieron ser guardados en disco ")
        End Sub

        ''' <summary>
        ''' Each location's own history is read and extended separately. For example, with two
        ''' entries in the application-data copy and no roaming copy, the first ends with three and
        ''' the second with one. A file that cannot be read is treated as empty and replaced,
        ''' dropping its earlier entries.
        ''' </summary>
        Public Sub SaveIdUniqueHistory()
            Dim IdUniqueInfo = New IdUniqueComputerGenerationInfo With {.IdUniqueComputer = Me.IdUniqueComputer, .CreationParameters = Me.ParametersCreationIdUniqueComputer, .CreationDate = Date.Now}
            Dim SaveOK As Boolean = False
            For Each file As String In IDUniqueHistoryPathList
                Try
                    Dim IdUniqueHistoryList As List(Of IdUniqueComputerGenerationInfo) = TryGetIdUniqueHistoryFromPath(file)
                    If IdUniqueHistoryList Is Nothing Then IdUniqueHistoryList = New List(Of IdUniqueComputerGenerationInfo)
                    IdUniqueHistoryList.Add(IdUniqueInfo)
                    If IO.File.Exists(file) Then IO.File.Delete(file)
                    ' Serialized to bytes first so the whole list can be encrypted before it is
                    ' written.
                    Dim clearBytesArray() As Byte = _Serializer.BinarySerializeToByteArray(IdUniqueHistoryList)
                    Dim encryptedbytesArray() As Byte = _Encripter.EncryptBytesArray(clearBytesArray)
                    IO.File.WriteAllBytes(file, encryptedbytesArray)
                    LogModule.LogToFile("SaveIdUniqueHistory-> Datos de la generación del Id Único guardados en disco en " & file)
                    SaveOK = True
                Catch ex As Exception
                End Try
            Next
            If Not SaveOK Then LogModule.LogToFile("SaveIdUniqueHistory-> Datos del histórico del ID Único NO pudieron ser guardados en disco ")
        End Sub
#End Region


#Region "LogToFile"
        ''' <summary>
        ''' Declared in this region but, like every field initializer, set up before the constructor
        ''' body adds the marker paths.
        ''' </summary>
        Private ReadOnly _LogToFilePathList As New List(Of String)
        Private ReadOnly _ActivaleLogFileName As String = "LogMe.log"
        Property IsLogActive As Boolean
        Property LogFilePath As String

        ''' <summary>
        ''' The first marker file that exists decides, and its first line is returned as the log
        ''' path. An empty marker gives Nothing from FirstOrDefault and later markers are not tried,
        ''' so logging stays off. No marker at all gives String.Empty.
        ''' </summary>
        Private Function GetLogFilePath() As String
            For Each file As String In _LogToFilePathList
                If IO.File.Exists(file) Then
                    Dim res As String = IO.File.ReadAllLines(file).FirstOrDefault
                    Return res
                End If
            Next
            Return String.Empty
        End Function

#End Region

    End Class
End Namespace
