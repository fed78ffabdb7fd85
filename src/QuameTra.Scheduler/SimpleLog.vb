Class SimpleLog

#Region "Simple File Logger"

    Private Shared _logFilePath As String = String.Empty

    Shared Sub New()

        ' Use the application data folder by default
        Dim ps As Process = process.GetCurrentProcess()
        ' The file name is fixed once, with today's date, when the class is first used. A process
        ' still running after midnight keeps writing to the earlier day's file.
        _logFilePath = IO.Path.Combine(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\QuameTra\Log"), ps.ProcessName + "." + DateTime.Today.ToString("yyyyMMdd") + ".log")
        ' Purging happens once per process, at first use. Later changes to LogFilePath do not
        ' purge the new folder.
        LimpiarLogsAntiguos(7)

    End Sub

    Private Shared Sub LimpiarLogsAntiguos(limiteDiasAntiguedad As Integer)

        Try

            ' This takes every *.log file in the folder, including logs written by other
            ' processes.
            Dim archivos() As String = System.IO.Directory.GetFiles(LogDirectoryPath, "*.log")

            For Each archivo As String In archivos

                Dim fiInfo As New System.IO.FileInfo(archivo)

                ' Age is measured from today's midnight. With a limit of 7, a file last written
                ' eight days ago at 10:00 gives 7.58 and is deleted. One written seven days ago at
                ' 10:00 gives 6.58 and is kept.
                Dim dias = DateTime.Today.Subtract(fiInfo.LastWriteTime).TotalDays

                If dias > limiteDiasAntiguedad Then

                    System.IO.File.Delete(archivo)

                End If

            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Gets the path to the log directory
    ''' </summary>
    Public Shared ReadOnly Property LogDirectoryPath() As String
        Get

            Return System.IO.Path.GetDirectoryName(_logFilePath)
        End Get
    End Property

    ''' <summary>
    ''' Gets/sets the path to the log file
    ''' </summary>
    Public Shared Property LogFilePath() As String
        Get
            Return _logFilePath
        End Get
        Set(value As String)
            ' Changing this only redirects later writes. The purge has already run against the
            ' default folder.
            _logFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' Create a directory or directories. This method traverses the parents until it finds a parent directory that exists, then creates subdirectories as appropriate
    ''' </summary>
    ''' <param name="strDirPath"></param>
    Private Shared Sub CreateDirectoryBubble(strDirPath As String)
        'search our path for an existing directory. Once we have found that
        'directory we create each of the subdirectories.

        If Not System.IO.Directory.Exists(strDirPath) Then
            ' The stack holds the missing levels, deepest first. They are created again from the
            ' topmost missing one downward.
            Dim trackedDirs As New System.Collections.Generic.Stack(Of String)

            While True
                Dim strDirName As String = System.IO.Path.GetDirectoryName(strDirPath)
                If Not System.IO.Directory.Exists(strDirName) Then
                    trackedDirs.Push(strDirPath)
                    strDirPath = strDirName
                Else
                    System.IO.Directory.CreateDirectory(strDirPath)

                    ' A nonzero Count converts to True.
                    If trackedDirs.Count Then
                        strDirPath = trackedDirs.Pop
                    Else
                        Exit While
                    End If
                End If
            End While
        End If
    End Sub

    Public Shared Sub Log(ex As Exception)

        Log(ex.Message)
        ' This writes two lines, each with its own timestamp: a short one, then the full text with
        ' the stack trace.
        Log(ex.ToString())

    End Sub

    ''' <summary>
    ''' Logs a message to the log file
    ''' </summary>
    ''' <param name="strMensaje"></param>
    Public Shared Sub Log(strMensaje As String)

        Try
            ' Frame 1 is whoever called this method. When the call comes through Log(Exception),
            ' the tag shows SimpleLog.Log rather than the original caller.
            Dim method As System.Reflection.MethodBase = New StackTrace().GetFrames()(1).GetMethod()
            ' The timestamp uses the current culture's date format.
            Dim strFullMessage As String = "[" & [DateTime].Now & "]"
            strFullMessage = strFullMessage & "[" & method.DeclaringType.Name & "." & method.Name & "]"

            Dim strLogDir As String = System.IO.Path.GetDirectoryName(_logFilePath)
            'create the log directory if it doesn't already exist
            If Not System.IO.Directory.Exists(strLogDir) Then
                CreateDirectoryBubble(strLogDir)
            End If

            ' The file is opened and closed for every message, so nothing stays locked between
            ' calls.
            Dim objStreamWriter As System.IO.StreamWriter = Nothing
            If Not System.IO.File.Exists(_logFilePath) Then
                'create a new file
                objStreamWriter = New System.IO.StreamWriter(_logFilePath)
            Else
                'append to an existing file
                objStreamWriter = System.IO.File.AppendText(_logFilePath)
            End If
            Dim strLogLine As String = strFullMessage & " " & strMensaje
            objStreamWriter.WriteLine(strLogLine)
            objStreamWriter.Close()
        Catch ex As Exception
            ' empty catch: we don't want exceptions thrown if something fails in the logging
        End Try
    End Sub

#End Region
End Class
