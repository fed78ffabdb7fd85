' Holds the updater's tunable settings and saves them as XML in the main data directory:
' connectivity-check, download and network-drive retry values, plus a startup flag. LoadOrDefault
' calls LoadFromFile. LoadFromFile first calls ExtractConfToFileIfNotExist, which writes a
' default-valued file when none exists, and then deserializes the file. Any failure in either step
' makes LoadFromFile return Nothing, and LoadOrDefault then falls back to a fresh instance with
' the built-in defaults.
Imports System.IO
Imports System.Xml.Serialization

Public Class QuameTraConfig

    Public Class ConnectivityCheckProperties
        Public Property MaxTries As Integer = 3
        Public Property HttpMiliSecondsTimeOut As Integer = 10000 'The timeout value in milliseconds. The default value is 100,000 milliseconds (100 seconds).
        Public Property FtpMiliSecondsTimeOut As Integer = 10000 'secs (10 secs)
        Public Property MinMiliSecondsToWait As Integer = 60000 * 10 '10 minutes
        Public Property MaxMiliSecondsToWait As Integer = 60000 * 20 '20 minutes
    End Class
    Public Class DownloadProperties
        Public Property MaxTries As Integer = 6
        Public Property MinMiliSecondsToWait As Integer = 60000 * 5 '5 minutes
        Public Property MaxMiliSecondsToWait As Integer = 60000 * 10 '10 minutes
    End Class

    Public Class ReactivateDrivesProperties
        Public Property ReactivateNetworkDrives As Boolean = True
        Public Property MaxTries As Integer = 3
        Public Property MilisecondsToWaitBetweenTries As Integer = 30000
    End Class

    ''' <summary>
    ''' XmlSerializer builds the object through the parameterless constructor, so any element
    ''' missing from the file keeps the initializer value shown here.
    ''' </summary>
    Public Property ConnectivityCheck As New ConnectivityCheckProperties
    Public Property Download As New DownloadProperties
    Public Property ReactivateDrives As New ReactivateDrivesProperties
    Public Property DoNotExecuteAtStartup As Boolean = False

    Public Shared ReadOnly Property DefaultXmlFilePath As String
        Get
            Return Path.Combine(LibreriaBaseMain.MainDataDirectory, "QuameTraConfig.xml")
        End Get
    End Property

    Public Shared Function LoadOrDefault() As QuameTraConfig
        Dim config As QuameTraConfig = LoadFromFile(DefaultXmlFilePath)
        If config Is Nothing Then
            config = New QuameTraConfig()
        End If
        Return config
    End Function

    ''' <summary>
    ''' The existence check always targets DefaultXmlFilePath, whatever xmlFilepath is passed. A
    ''' missing or malformed file, or a failed write of the default file, returns Nothing instead of
    ''' throwing.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal xmlFilepath As String) As QuameTraConfig
        If ExtractConfToFileIfNotExist() = False Then
            Return Nothing
        End If
        Dim config As QuameTraConfig
        Try
            Using sr As New StreamReader(xmlFilepath)
                config = New QuameTraConfig()
                Dim x As New XmlSerializer(config.GetType())
                config = x.Deserialize(sr)
                sr.Close()
                Return config
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True at once if the file already exists, or after the first successful write of a
    ''' default-valued instance. nTry reaches 6 after the fifth failed write, so the method gives up
    ''' with False after five attempts and four waits.
    ''' </summary>
    Public Shared Function ExtractConfToFileIfNotExist() As Boolean
        Dim mConfFilePath As String = DefaultXmlFilePath
        'Preparamos el generador de números aleatorios
        'El generador de numeros aleatorios lo utilizamos para evitar que arranquen varias aplicaciones al a vez, por ejemplo, al encenderse el ordenador.
        Dim waitingControl As New Random
        Dim nTry As Integer = 1

        While File.Exists(mConfFilePath) = False

            SimpleLog.Log("El archivo " & mConfFilePath & " no existe. Intentando extraerlo ...")

            'Extraemos el archivo
            Try
                Using sw As New StreamWriter(mConfFilePath)
                    Dim conf As New QuameTraConfig()
                    Dim x As New XmlSerializer(conf.GetType())
                    x.Serialize(sw, conf)
                    sw.Close()
                End Using
                Exit While
            Catch ex As Exception
                SimpleLog.Log(ex.Message)
                SimpleLog.Log(ex.ToString())
            End Try

            nTry += 1

            If nTry > 5 Then
                Return False
            End If

            ' Next excludes its upper bound, so each wait is 500 to 999 ms. With a debugger
            ' attached, integer division by 10000 turns any such value into 0; for example, 750 \
            ' 10000 = 0.
            Dim msToWait As Integer = waitingControl.Next(500, 1000)
            'Si está en modo debug, hay que reducir los tiempos
            If Debugger.IsAttached Then
                msToWait = msToWait \ 10000
            End If
            Dim nextTime As DateTime = Now.AddMilliseconds(msToWait)
            SimpleLog.Log("Esperando " & (msToWait / 1000) & " segundos. Se volverá a comprobar a las " & nextTime)
            Threading.Thread.Sleep(msToWait)
        End While
        Return True
    End Function

End Class
