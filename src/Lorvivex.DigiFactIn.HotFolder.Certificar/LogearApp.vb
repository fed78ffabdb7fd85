' Writes timestamped log lines either to a log beside the processed document or to a general log
' under the user's application-data folder, and opens a document's log on request. Every write
' opens, writes and closes the file. Failures while logging are swallowed, so logging never
' interrupts processing. The application-data folder is created on first use and its path is
' cached in sRutaConfiguracion.
Imports System.IO

Module LogearApp
    Dim bFirmaVisible As Boolean
    Private Const rutaConfiguracion As String = "Lorvivex\DigiFactIn.HotFolder\"
    Private SNumCertificado As String = ""
    Private sRutaConfiguracion As String = ""
    Private NombreLog As String = "LogDigiFactInHotFolder"
    Public Sub AñadirLog(ByVal strcad As String, Optional NomArchOrigen As String = "")
        Try
            Dim fs As FileStream
            Dim Ruta As String = ""
            strcad = System.DateTime.Now.ToString + " " + strcad

            If NomArchOrigen <> "" Then
                ' ChangeExtension swaps the document's extension: "C:\in\fact.pdf" becomes
                ' "C:\in\fact.LogDigiFactInHotFolder.txt", the same name AbrirArchivolog looks
                ' for.
                Ruta = System.IO.Path.ChangeExtension(NomArchOrigen, NombreLog & ".txt")
            Else
                Ruta = RutaLog()
                ' The current date and time, stripped of "/" and ":", are added to the base name,
                ' so each distinct timestamp text produces a separate log file.
                Ruta = Ruta.Replace(".txt", "") + System.DateTime.Now.ToString.Replace("/", "").Replace(":", "") + ".txt"
            End If

            If IO.File.Exists(Ruta) Then
                fs = New FileStream(Ruta, FileMode.Append)
            Else
                fs = New FileStream(Ruta, FileMode.Create)
            End If

            Dim escribeFichero As Byte() = System.Text.Encoding.UTF8.GetBytes(strcad & vbCrLf)
            fs.Write(escribeFichero, 0, escribeFichero.Length)
            fs.Close()

        Catch ex As Exception

        End Try
    End Sub

    Public Sub AbrirArchivolog(archsel As String)
        Try
            If Not String.IsNullOrEmpty(archsel) Then
                archsel = System.IO.Path.ChangeExtension(archsel, NombreLog & ".txt")
                If IO.File.Exists(archsel) Then
                    ' Opens the log with the program the shell associates with .txt files.
                    System.Diagnostics.Process.Start(archsel)
                Else
                    MessageBox.Show("No se encuentra o no existe el log del documento:" & archsel, "DigiFactIn.HotFolder", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Exit Sub
                End If
            Else
                MessageBox.Show("Seleccione un documento.", "DigiFactIn.HotFolder", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "DigiFactIn.HotFolder", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End Try
    End Sub

    Public Sub AñadirConfig(ByVal strcad As String)
        Try
            Dim NomFich As String = ""
            Dim fs As FileStream

            NomFich = RutaLog()
            If IO.File.Exists(NomFich) Then
            End If

            ' FileMode.Create truncates, so each call replaces the whole content of the file at
            ' RutaLog.
            fs = New FileStream(NomFich, FileMode.Create)

            Dim escribeFichero As Byte() = System.Text.Encoding.UTF8.GetBytes(strcad)
            fs.Write(escribeFichero, 0, escribeFichero.Length)
            fs.Close()
        Catch ex As Exception

        End Try
    End Sub

    Function RutaConfiguracionAppdata() As String
        Dim Ruta As String = ""
        ' After the first call this returns the cached path and skips the directory check.
        If Not String.IsNullOrEmpty(sRutaConfiguracion) Then
            Return sRutaConfiguracion
        End If
        Ruta = IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), rutaConfiguracion)
        If Not System.IO.Directory.Exists(Ruta) Then
            System.IO.Directory.CreateDirectory(Ruta)
        End If
        sRutaConfiguracion = Ruta
        Return Ruta
    End Function

    Function RutaLog() As String
        Return IO.Path.Combine(RutaConfiguracionAppdata(), NombreLog & ".txt")
    End Function

End Module
