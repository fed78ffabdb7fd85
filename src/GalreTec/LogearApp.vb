' Keeps the application's small on-disk state in one folder under the user's application data
' folder: a timestamped log, a file whose first line holds a certificate value, and a
' visible-signature flag file. RutaConfiguracionAppdata resolves and caches that folder, and the
' file routines build their paths from it. Readers cache what they read in module fields, and the
' matching writers clear those caches so the next read goes back to disk. Errors in these routines
' are swallowed, so failures show only as empty or False results. WriteToEventLog reports to the
' Windows event log instead.
Imports System.IO
Imports System.Text

Module LogearApp

    Private bFirmaVisible As Boolean

    Friend Const rutaConfiguracion As String = "Lorvivex\GalreTec\"

    Private SNumCertificado As String = ""
    Private sRutaConfiguracion As String = ""

    ''' <summary>
    ''' AñadirLog overwrites this whenever it is given a logName, so later calls and RutaLog keep
    ''' using the new name.
    ''' </summary>
    Friend NombreLog As String = "logGalreTec.txt"
    Public bDebug As Boolean = True

    Public Sub AñadirLog(ByVal strcad As String, Optional ByVal logName As String = "")
        Try
            If bDebug Then
                ' For example, logging "Start" appends the current local time, a space, "Start"
                ' and a newline, encoded as UTF-8.
                strcad = DateTime.Now.ToString() & " " & strcad
                If Not String.IsNullOrEmpty(logName) Then
                    NombreLog = logName
                End If
                Dim fic As FileStream
                If File.Exists(System.IO.Path.Combine(RutaConfiguracionAppdata(), NombreLog)) Then
                    fic = New FileStream(System.IO.Path.Combine(RutaConfiguracionAppdata(), NombreLog), FileMode.Append)
                Else
                    fic = New FileStream(System.IO.Path.Combine(RutaConfiguracionAppdata(), NombreLog), FileMode.Create)
                End If
                Dim info As Byte() = System.Text.Encoding.UTF8.GetBytes(strcad & vbNewLine)
                fic.Write(info, 0, info.Length)
                fic.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creating a missing source binds it to logName; if the source already exists, entries go to
    ''' the log it is registered with. Any failure returns False.
    ''' </summary>
    Public Function WriteToEventLog(Entry As String, Optional appName As String = "Lorvivex", Optional eventType As EventLogEntryType = EventLogEntryType.Information, Optional logName As String = "DigiFirmaCertificada") As Boolean
        Dim objEventLog As New EventLog()
        Try
            ' Register the app as an Event Source
            If Not EventLog.SourceExists(appName) Then
                EventLog.CreateEventSource(appName, logName)
            End If

            objEventLog.Source = appName

            objEventLog.WriteEntry(Entry, eventType)
            Return True
        Catch Ex As Exception

            Return False
        Finally
            objEventLog.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Replaces the whole content of the configuration file, apart from the log, with strcad.
    ''' </summary>
    Public Sub AñadirConfig(ByVal strcad As String)
        Try
            ' Clearing the cache makes the next LeerConfig read the new content from disk.
            SNumCertificado = ""
            Dim rutaFic As String = ""
            rutaFic = System.IO.Path.Combine(RutaConfiguracionAppdata(), "ConfigGalreTec.txt")
            If File.Exists(rutaFic) Then
                ' BorrarArchivo clears a read-only attribute first, so an existing read-only file
                ' is still replaced.
                BorrarArchivo(rutaFic)
            End If
            Dim fic As New FileStream(rutaFic, FileMode.Create)
            Dim info As Byte() = System.Text.Encoding.UTF8.GetBytes(strcad)
            fic.Write(info, 0, info.Length)
            fic.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Function IsFileReadOnly(ByVal FileName As String) As Boolean
        Dim theFile As New FileInfo(FileName)
        Return theFile.IsReadOnly
    End Function

    Friend Sub BorrarArchivo(ByVal FileName As String)
        If IsFileReadOnly(FileName) Then
            System.IO.File.SetAttributes(FileName, FileAttributes.Normal)
        End If
        System.IO.File.Delete(FileName)
    End Sub

    Public Function LeerConfig() As String
        Dim sreader As StreamReader
        Dim sCertificadoLeido As String = ""
        Try
            ' Only a non-empty value is cached, so an empty or missing file is read again on every
            ' call.
            If Not String.IsNullOrEmpty(SNumCertificado) Then
                Return SNumCertificado
            End If

            Dim rutaFic = System.IO.Path.Combine(RutaConfiguracionAppdata(), "ConfigGalreTec.txt")
            sreader = New StreamReader(rutaFic, System.Text.Encoding.Default)
            ' Only the first line is used, trimmed; a missing file makes the method return an
            ' empty string.
            sCertificadoLeido = sreader.ReadLine
            If Not String.IsNullOrEmpty(sCertificadoLeido) Then
                sCertificadoLeido = sCertificadoLeido.Trim
                SNumCertificado = sCertificadoLeido
            End If
            sreader.Close()
            sreader.Dispose()
        Catch
        End Try
        Return sCertificadoLeido
    End Function

    Public Sub AñadirConfigFirmaVisible(ByVal BoolValor As Boolean)
        Try
            ' Reset so that LeerConfigFirmaVisible rereads the file written below.
            bFirmaVisible = False
            Dim contenido As String = "0"""
            Dim rutaFic As String = ""
            ' Only the text "1" reads back as True.
            If BoolValor Then
                contenido = "1"
            End If
            rutaFic = RutaConfiguracionAppdata() & "\ConfigControlDigiFirma.txt"
            If File.Exists(rutaFic) Then
                BorrarArchivo(rutaFic)
            End If
            Dim fic As New FileStream(rutaFic, FileMode.Create)
            Dim info As Byte() = System.Text.Encoding.UTF8.GetBytes(contenido)
            fic.Write(info, 0, info.Length)
            fic.Close()
        Catch ex As Exception
        End Try
    End Sub

    Public Function LeerConfigFirmaVisible() As Boolean
        Dim sreader As StreamReader
        Try
            ' Only True is cached: while the flag is False, each call reads the file again, and a
            ' missing or unreadable file gives False.
            If bFirmaVisible Then
                Return bFirmaVisible
            End If

            Dim RutaFic As String = RutaConfiguracionAppdata() & "\ConfigControlDigiFirma.txt"
            sreader = New StreamReader(RutaFic, System.Text.Encoding.Default)
            Dim cad As String = sreader.ReadLine
            sreader.Close()
            sreader.Dispose()
            If cad = "1" Then
                bFirmaVisible = True
                Return True
            End If
            bFirmaVisible = False
            Return False

        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Cached after the first call, and the folder is created if missing. For example, with
    ''' NombreLog unchanged the log ends up under the user's application data folder at
    ''' Lorvivex\GalreTec\logGalreTec.txt.
    ''' </summary>
    Public Function RutaConfiguracionAppdata() As String
        If Not String.IsNullOrEmpty(sRutaConfiguracion) Then
            Return sRutaConfiguracion
        End If
        Dim rutaAppData As String = ""
        rutaAppData = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), rutaConfiguracion)
        If Not Directory.Exists(rutaAppData) Then
            Directory.CreateDirectory(rutaAppData)
        End If
        sRutaConfiguracion = rutaAppData
        Return rutaAppData
    End Function

    ''' <summary>
    ''' Follows NombreLog, so it points at the name set by the last AñadirLog call that passed a
    ''' logName.
    ''' </summary>
    Public Function RutaLog() As String
        Return System.IO.Path.Combine(RutaConfiguracionAppdata(), NombreLog)
    End Function
End Module
