' Writes and reads a one-line encrypted marker file and builds a message that describes the client
' machine. CommFileCreator encrypts a sentence that embeds today's short date. CommFileReader
' decrypts the first line and either parses that date back or compares it against two fixed
' markers. Both sides therefore depend on the same Key, IV and sentence format.
' DigiFactInMessageCreator fills a DigiFactInMessage with the current time, a machine id obtained
' from a license agent, and the raw text of a configuration file.
Imports System.IO
Imports Newtonsoft.Json

Friend Class CommFileCreator
    Public Sub CreateComFile(path As String)
        Dim ValueToWrite As String = GetData()
        ' File.CreateText creates or truncates the file, so this produces the same single line as
        ' OverwriteComFile.
        Dim sw As StreamWriter = File.CreateText(path)
        sw.WriteLine(ValueToWrite)
        sw.Close()
    End Sub

    Public Sub OverwriteComFile(path As String)
        ' False for append means any existing contents are replaced.
        Dim sw As New StreamWriter(path, False)
        Dim ValueToWrite As String = GetData()
        sw.WriteLine(ValueToWrite)
        sw.Close()
    End Sub

    Private Function GetData() As String
        Dim sameToday As Date = Date.Today
        ' The date follows the current culture's short format, and ReadDate expects it as
        ' dd/MM/yyyy separated by '/'.
        Dim sentence As String = "Last Comunication Was ###" + sameToday.ToShortDateString + "###"
        Dim encripted As String = M_Encriptar.Encriptar(sentence, Key, IV)
        Return encripted
    End Function


End Class

Friend Class CommFileReader
    Friend Function ReadDate(Path As String) As Date
        Dim sr As New StreamReader(Path)

        ' Only the first line is read; it must hold text encrypted the same way as GetData's
        ' output.
        Dim encrypted As String = sr.ReadLine()
        sr.Close()
        Dim decrypted As String = M_Encriptar.Decriptar(encrypted, Key, IV)

        ' Removing the prefix and the trailing ### leaves only the date text.
        decrypted = decrypted.Replace("Last Comunication Was ###", String.Empty).Replace("###", String.Empty)
        Dim dateConverted As String() = decrypted.Split(New Char() {"/"c})

        Dim result As Date = Date.Now
        ' Parts are taken as day, month and year and converted from String implicitly; text
        ' without two '/' separators throws an index exception.
        result = New Date(dateConverted(2), dateConverted(1), dateConverted(0))
        Return result
    End Function

    Friend Function IsInstallationFile(Path As String) As Boolean
        Dim sr As New StreamReader(Path)

        Dim encrypted As String = sr.ReadLine()
        sr.Close()
        Dim decrypted As String = M_Encriptar.Decriptar(encrypted, Key, IV)
        ' An exact match after decryption marks the file as an installation marker rather than a
        ' dated communication file.
        Return decrypted = "DEFAULT FILE"
    End Function

    Friend Function IsRestoreFile(Path As String) As Boolean
        Dim sr As New StreamReader(Path)

        Dim encrypted As String = sr.ReadLine()
        sr.Close()
        Dim decrypted As String = M_Encriptar.Decriptar(encrypted, Key, IV)
        Return decrypted = "RESTORE FILE"
    End Function

End Class

Friend Class DigiFactInMessageCreator
    Public Function CreateDigiFactInMessage() As DigiFactInMessage
        Dim result As New DigiFactInMessage
        result.ClientDateTime = Date.Now
        result.ClientIdUnique = GetUniqueID()
        result.Content = getContent()
        Return result
    End Function

    Public Function GetUniqueID() As String
        Dim Agent As Object = New Lorvivex.LicenseManagementSystem.ZaldaRen.Main.Agent
        ' A six-element array (indices 0 to 5) of Nothing values is passed as the argument list.
        Dim arg() As String = New String(5) {}

        ' A late-bound call; the returned object's Message is used as the client id.
        Dim Respuesta As Object = Agent.InvokeFunction("GiveMeMyIdComputer", arg)
        Return Respuesta.Message


    End Function
    ''' <summary>
    ''' Gets a better controlled option for the construction of the message 
    ''' </summary>
    Private Function getContent() As String
        ' Read errors return a fixed text instead of throwing, so CreateDigiFactInMessage always
        ' gets content.
        Try
            If Not File.Exists(ContentPath) Then
                Return "WARNING, INFORMATION FILE NOT FOUND"
            Else
                Dim jsonText As String = File.ReadAllText(ContentPath)
                Return jsonText
            End If
        Catch ex As Exception
            Return "PROBLEM READING INFORMATION FILE"
        End Try
    End Function


    ''' <summary>
    ''' Resolves under the machine-wide application data folder, inside C_RutaConfiguracion.
    ''' </summary>
    Private Property ContentPath As String = System.IO.Path.Combine(
                                        Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                        C_RutaConfiguracion & "\ConfigData01.Dat")
End Class

Friend Class DigiFactInMessage
    Public Property ClientDateTime As Date

    Public Property ClientIdUnique As String

    Public Property Content As String
End Class
