''' <summary>
''' Module-level logging and path support shared with CSystemLog. Log appends framed text entries to
''' a size-limited plain log in the per-user configuration folder. DirectorioConfiguracionUsuario
''' builds that folder, and GuardarXML writes CSystemLog's shared XML document to the configured
''' file.
''' </summary>
Module M_Global

    ''' <summary>
    ''' Sizes are in kilobytes and multiplied by 1024 where used: 2048 gives 2 MB for the text log,
    ''' and 512 gives 512 KB for the XML log.
    ''' </summary>
    Public Const TamañoMáximoLogSistema As Double = 2048
    Public Const TamañoMáximoLogMantenimiento As Double = 512
    Public Const C_RutaConfiguracion As String = "Lorvivex\ObmezaSystemLog\"

    Public Sub Log(ex As Exception)
        Log(ex.ToString)
    End Sub

    Public Sub Log(Cadena As String)
        Try
            'COMPROBACION TAMAÑO DE LOG
            Try

                Dim oInfoArchivo As IO.FileInfo = New IO.FileInfo(CSystemLog.LogSistema)
                Dim bContinuar As Boolean = True
                ' A missing file throws from Length, and that error is ignored here; the writer
                ' below then creates the file.
                If oInfoArchivo.Length > (M_Global.TamañoMáximoLogSistema * 1024) Then
                    IO.File.Move(CSystemLog.LogSistema, IO.Path.Combine(IO.Path.GetDirectoryName(CSystemLog.LogSistema), "LogSistema - " & Format(Now, "yyyyMMddHHmmss") & ".log"))
                End If
            Catch ex As Exception
            End Try

            Dim writer As IO.StreamWriter = New IO.StreamWriter(CSystemLog.LogSistema, True)

            ' Each entry is a line with the time between 15 slashes, then the message, then a line
            ' of 50 slashes.
            writer.WriteLine(New String("/"c, 15) & Now & New String("/"c, 15))
            writer.WriteLine(Cadena)
            writer.WriteLine(New String("/"c, 50))
            writer.Close()

        Catch
            ' If writing fails the message goes to the console, so a write failure is not thrown
            ' to the caller.
            Console.WriteLine(Cadena & vbNewLine)
        End Try
    End Sub

    Public Function DirectorioConfiguracionUsuario() As String
        Dim RutaDestino As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), C_RutaConfiguracion)

        'Crea la ruta
        If Not IO.Directory.Exists(RutaDestino) Then
            ' The registry value is written only when the folder had to be created.
            IO.Directory.CreateDirectory(RutaDestino)
            Try
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\ObmezaSystemLog\", "CONFIGPATH", RutaDestino, Microsoft.Win32.RegistryValueKind.String)
            Catch ex As Exception
                Log(ex)
            End Try

        End If

        Return RutaDestino
    End Function

    Public Sub GuardarXML()
        ' Writes the whole shared document each time; if Configuracion is Nothing, this check
        ' itself throws.
        If CSystemLog.Configuracion.ArchivoLog Is Nothing Then Throw New Exception("No se puede crear un archivo de Logs")
        CSystemLog.xmlConfiguracion.Save(CSystemLog.Configuracion.ArchivoLog)
    End Sub

End Module
