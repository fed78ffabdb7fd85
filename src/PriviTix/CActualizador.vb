' Checks for, downloads and launches updates for the program, using settings read from a local XML
' file whose element names map to the public fields. The constructor loads those settings and
' replaces the version with the file version of the installed library when it can be found.
' ComprobarVersion looks the current version up in a remote XML list and fills Actualizacion.
' ActualizarVersion then downloads the file on the calling thread while a progress form runs on
' its own STA thread, and hands the file to an external updater. Errors are reported as codes 0,
' 1, 2 or 500, with text kept in m_UltimaExcepcion.
Imports System.Xml

Class CActualizador
    Public ArchivoActualizacion As String
    Public XmlComprobacion As String = ""
    Public WebComprobacion As String = ""
    Public NombrePrograma As String = ""
    Public UltimaComprobacion As String = "0"
    Public RutaActualizador As String = ""
    Public PeriodoEspera As String = "7"
    Public PeriodoMaximo As String = "182"
    Public Version As String = "0"
    Public DirectorioDescarga As String = ""
    Public Actualizacion As E_Actualizacion

    ''' <summary>
    ''' Messages indexed by result code: 0 success, 1 download could not start, 2 web page could not
    ''' open.
    ''' </summary>
    Private Excepciones() As String = {"Éxito", "No se ha podido iniciar la descarga", "No se ha podido abrir la página web"}
    Private m_UltimaExcepcion As String
    Private ExcepcionYaComentada As Boolean

    ''' <summary>
    ''' Read-once: the Finally clears the stored message after it is returned, so a second read
    ''' gives an empty string.
    ''' </summary>
    Public ReadOnly Property UltimaExcepcion() As String
        Get
            Try
                Return m_UltimaExcepcion
            Finally
                m_UltimaExcepcion = ""
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Code 500 stands for a message that is not in the table and returns the stored text. Any
    ''' other code outside 0 to 2 throws IndexOutOfRangeException.
    ''' </summary>
    Public Function CasoExcepcion(ByVal Codigo As Integer) As String
        If Codigo = 500 Then
            Return m_UltimaExcepcion
        Else
            Return Excepciones(Codigo)
        End If
    End Function
    ''' <summary>
    ''' An empty or null string returns Nothing, which as Integer is 0, the success code. A known
    ''' message returns its index. Any other text is stored and reported as code 500.
    ''' </summary>
    Public Function CasoExcepcion(ByVal strExcepcion As String) As Integer
        If String.IsNullOrEmpty(strExcepcion) Then Return Nothing
        Dim indice As Integer = Array.IndexOf(Excepciones, strExcepcion)
        If indice > -1 Then
            Return indice
        End If
        m_UltimaExcepcion = strExcepcion
        Return 500
    End Function

    ''' <summary>
    ''' Settings are loaded only when the path is non-empty and the file exists. Otherwise every
    ''' field keeps its default and ArchivoActualizacion stays Nothing.
    ''' </summary>
    Sub New(ByVal archActualizacion As String)
        If archActualizacion.Length > 0 AndAlso IO.File.Exists(archActualizacion) Then
            ArchivoActualizacion = archActualizacion
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(ArchivoActualizacion)
            ' Only direct children of the root are read. Unknown element names are ignored, and a
            ' repeated name overwrites the earlier value.
            For Each xmlNodo As XmlNode In xmlDoc.DocumentElement.ChildNodes
                Select Case xmlNodo.Name
                    Case "XMLCOMPROBACION"
                        XmlComprobacion = xmlNodo.InnerText
                    Case "WEBCOMPROBACION"
                        WebComprobacion = xmlNodo.InnerText
                    Case "NOMBREPROGRAMA"
                        NombrePrograma = xmlNodo.InnerText
                    Case "ULTIMACOMPROBACION"
                        UltimaComprobacion = xmlNodo.InnerText
                    Case "RUTAACTUALIZADOR"
                        RutaActualizador = xmlNodo.InnerText
                    Case "PERIODOESPERA"
                        PeriodoEspera = xmlNodo.InnerText
                    Case "PERIODOMAXIMO"
                        PeriodoMaximo = xmlNodo.InnerText
                    Case "VERSION"
                        Version = xmlNodo.InnerText
                    Case "DIRECTORIODESCARGA"
                        DirectorioDescarga = xmlNodo.InnerText
                End Select
            Next

            Dim regDirInstPrograma As String
            Dim rutes As String
            Try
                ' The registry lookup gives the install folder. Any failure, or a missing value,
                ' leaves the library path empty, so the version from the XML is kept.
                regDirInstPrograma = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\LorviVex\" & My.Resources.C_APPLICATION_NAME_CONFIG, "PATH", "")
                If Not IsNothing(regDirInstPrograma) Then
                    rutes = System.IO.Path.Combine(regDirInstPrograma, "PriviTix.dll")
                Else
                    rutes = String.Empty
                End If
            Catch
                rutes = String.Empty
            End Try

            Dim strVersion As String = String.Empty
            Try
                If Not String.IsNullOrEmpty(rutes) AndAlso IO.File.Exists(rutes) Then
                    Dim oVer As System.Diagnostics.FileVersionInfo = FileVersionInfo.GetVersionInfo(rutes)
                    strVersion = oVer.FileMajorPart.ToString & "." & oVer.FileMinorPart.ToString & "." & oVer.FileBuildPart.ToString & "." & oVer.FilePrivatePart.ToString
                    Version = strVersion
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs a check only when at least PeriodoEspera days have passed since UltimaComprobacion. An
    ''' unparseable date maps to Date.MinValue, so the check always runs. The final False converts
    ''' to 0.
    ''' </summary>
    Public Function ComprobacionAutomatica() As Integer
        If Now.Subtract(TimeStampToDate(UltimaComprobacion)).Days >= PeriodoEspera Then
            If ComprobarVersion() Then
                Return ActualizarVersion(False, False)
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' XmlComprobacion is passed to XmlDocument.Load, which accepts a file path or a URL. When it
    ''' cannot be loaded, the user may be offered the web page if PeriodoMaximo days have passed.
    ''' </summary>
    Public Function ComprobarVersion() As Boolean
        Dim xmlDoc As New XmlDocument
        Try
            xmlDoc.Load(XmlComprobacion)
        Catch ex As Exception
            ComprobarSiTiempoMaximo()
            Return False
        End Try
        ' Finds the ACTUALIZACION element under the VERSION entry whose id equals the current
        ' version. Its presence means an update exists for this exact version.
        Dim xmlNodo As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("//VERSIONES/VERSION[@id='" & Version & "']/ACTUALIZACION")
        If xmlNodo IsNot Nothing Then
            ' Each child element is required: a missing one makes Item return Nothing and throws
            ' on InnerXml.
            Actualizacion.Version = xmlNodo.Item("VERSION").InnerXml
            Actualizacion.Fichero = xmlNodo.Item("FICHERO").InnerXml
            Actualizacion.Hash = xmlNodo.Item("HASH").InnerXml
            Actualizacion.Fecha = xmlNodo.Item("FECHA").InnerXml
            Actualizacion.Descripcion = xmlNodo.Item("DESCRIPCION").InnerXml
            Actualizacion.EsperarTerminar = xmlNodo.Item("ESPERARTERMINAR").InnerXml
            Return True
        Else
            ' No update for this version, so today's date is written to the settings file as eight
            ' digits, year, month and day, the format TimeStampToDate reads. The in-memory
            ' UltimaComprobacion is left unchanged.
            Dim xmlDoc2 As New XmlDocument
            xmlDoc2.Load(ArchivoActualizacion)
            xmlDoc2.DocumentElement.Item("ULTIMACOMPROBACION").InnerText = Format(Now, "yyyyMMdd")
            xmlDoc2.Save(ArchivoActualizacion)
            Return False
        End If
    End Function
    Public Function AbrirPaginaComprobacion() As Integer
        Try
            ' Opens the check page with the current version as the version query parameter.
            Process.Start(WebComprobacion & "?version=" & Version)
        Catch ex As Exception
            m_UltimaExcepcion = CasoExcepcion(2)
            Return 2
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Returns 0 (False) without checking when a process whose name starts with the fixed updater
    ''' prefix is running. The user is only offered to close this program.
    ''' </summary>
    Public Function ActualizarBajoDemanda(ByVal reiniciar As Boolean, ByVal mostrarProgreso As Boolean) As Integer

        For Each proceso In Process.GetProcesses
            If proceso.ProcessName.ToLower.StartsWith("digifactin.updater") Then

                If MessageBox.Show("Para continuar con la actualización es necesario cerrar el programa" & vbCrLf & vbCrLf & "¿Desea cerrar el programa ahora?", "Actualización de " & NombrePrograma, MessageBoxButtons.YesNo) = vbYes Then
                    Application.Exit()
                End If
                Return False

            End If
        Next

        If ComprobarVersion() Then
            Return ActualizarVersion(reiniciar, mostrarProgreso)
        End If
        Return False
    End Function
    ''' <summary>
    ''' Acts only when ComprobarVersion has set Actualizacion.Fichero. A successful download and
    ''' launch returns 0, and a failed download returns 1 with message 1 stored.
    ''' </summary>
    Private Function ActualizarVersion(ByVal reiniciar As Boolean, ByVal mostrarProgreso As Boolean) As Integer
        If Not Actualizacion.Fichero Is Nothing Then
            If Descargar() Then
                If Not usuarioEsAdministradorDeWindows() Then
                    MsgBox("A continuación, para actualizar " & Me.NombrePrograma & " debe introducir la contraseña de un usuario Administrador", MsgBoxStyle.Exclamation, "Actualización de " & Me.NombrePrograma)
                End If
                ' The updater receives four quoted arguments in this order: downloaded file path,
                ' EsperarTerminar, reiniciar, mostrarProgreso. Booleans become "True" or "False".
                Process.Start(RutaActualizador, ControlChars.Quote & System.IO.Path.Combine(DirectorioDescarga, IO.Path.GetFileName(Actualizacion.Fichero)) & ControlChars.Quote & " " & ControlChars.Quote & Actualizacion.EsperarTerminar & ControlChars.Quote & " " & ControlChars.Quote & reiniciar & ControlChars.Quote & " " & ControlChars.Quote & mostrarProgreso & ControlChars.Quote)
                If Actualizacion.EsperarTerminar Then
                    MessageBox.Show("Para continuar con la actualización es necesario cerrar el programa", "Actualización de " & Me.NombrePrograma, MessageBoxButtons.OK)
                End If
                Return 0
            End If
            ComprobarSiTiempoMaximo()
            m_UltimaExcepcion = Excepciones(1)
            Return 1
        End If
        Return 0
    End Function
    Public Function ActualizarVersion() As Integer
        Return ActualizarVersion(False, False)
    End Function
    ''' <summary>
    ''' Only the settings file changes. The PeriodoEspera field keeps its value until a new instance
    ''' reads the file. Any load or save error returns False.
    ''' </summary>
    Public Function CambiarPeriodoEspera(ByVal nDias As UShort) As Boolean
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(ArchivoActualizacion)
            xmlDoc.DocumentElement.Item("PERIODOESPERA").InnerText = nDias
            xmlDoc.Save(ArchivoActualizacion)
            Return True
        Catch
            Return False
        End Try
    End Function

    Private Delegate Sub DownloadProgressDelegate(ByVal percProgress As Integer)
    ''' <summary>
    ''' WithEvents lets cancelaDescarga handle the form's cancel event. The form lives on
    ''' HFormDescarga's thread, not the download thread.
    ''' </summary>
    Private WithEvents fdescarga As FrmProgresoDescarga
    ''' <summary>
    ''' Set from the form thread and read by the download loop after each block.
    ''' </summary>
    Private cancelarDescarga As Boolean = False
    Private HFormDescarga As System.Threading.Thread
    ''' <summary>
    ''' Signalled once the form and its window handle exist, so Descargar does not start sending
    ''' progress too early.
    ''' </summary>
    Private formDescargaLista As New System.Threading.ManualResetEvent(False)

    ''' <summary>
    ''' When localPath has no file name part, for example a folder ending in a separator, the name
    ''' from the URI is appended. All errors, including cancellation, are rethrown as
    ''' ApplicationException with the original as inner exception.
    ''' </summary>
    Private Sub Download(
            ByVal uri As [String],
            ByVal localPath As [String],
            ByVal progressDelegate As DownloadProgressDelegate)
        Dim file As System.IO.Stream
        Dim resourceLength As Long
        Dim strLocalPath As String
        Try
            Dim resourceUri As New Uri(uri)
            Dim fileName As String = System.IO.Path.GetFileName(resourceUri.LocalPath)
            If System.IO.Path.GetFileName(localPath).Length = 0 Then
                strLocalPath = System.IO.Path.Combine(localPath, fileName)
            Else
                strLocalPath = localPath
            End If
            ' This first request is used only to read ContentLength for the percentage. The data
            ' itself is read by the second request below.
            Using resource As System.Net.WebResponse = System.Net.WebRequest.Create(uri).GetResponse()
                file = resource.GetResponseStream()
                resourceLength = resource.ContentLength
            End Using
        Catch ex As Exception
            Throw New ApplicationException(String.Format(
                "Error conectando a la URI (Exception={0})", ex.Message), ex)
        End Try
        Dim numberOfDataTransfers As Integer = 0
        Dim totalDataTransfered As Integer = 0
        Dim reader As System.IO.Stream = Nothing
        Dim writer As System.IO.Stream = Nothing
        Dim percentProgress As Integer
        Try
            Using wc As New System.Net.WebClient()
                reader = wc.OpenRead(New Uri(uri))
                writer = New System.IO.FileStream(strLocalPath,
                                                  System.IO.FileMode.Create, System.IO.FileAccess.Write,
                                                  System.IO.FileShare.None)
                ' 2 MB read buffer (1024 × 2048 = 2,097,152 bytes).
                Dim b As Byte() = New Byte(1024 * 2048 - 1) {}
                Dim percentProgressOld As Integer = 0
                numberOfDataTransfers = reader.Read(b, 0, b.Length)
                While numberOfDataTransfers > 0
                    totalDataTransfered += numberOfDataTransfers
                    writer.Write(b, 0, numberOfDataTransfers)
                    ' Example: 1,048,576 of 4,194,304 bytes gives 25. If the server reports no
                    ' length, ContentLength is -1, the percentage is negative and no progress is
                    ' reported.
                    percentProgress = CInt(CDbl(totalDataTransfered) * 100 / CDbl(resourceLength))
                    ' Reports only increases, so the form is updated at most once per whole
                    ' percent.
                    If percentProgress > percentProgressOld Then
                        percentProgressOld = percentProgress
                        If progressDelegate IsNot Nothing Then
                            progressDelegate(percentProgressOld)
                        End If
                    End If
                    numberOfDataTransfers = reader.Read(b, 0, b.Length)

                    If Me.cancelarDescarga Then
                        Throw New ApplicationException("Descarga cancelada")
                    End If
                End While
            End Using
        Catch ex As Exception
            Throw New ApplicationException(String.Format(
                "Error descargando el fichero (Exception={0})", ex.Message), ex)
        Finally
            If reader IsNot Nothing Then reader.Close()
            If writer IsNot Nothing Then writer.Close()
        End Try
        ' Reached only on success. On failure, Descargar's Catch closes the form.
        Me.cerrarFormDescarga()
    End Sub
    Private Sub hiloAbrirFormDescarga()
        Dim f As FrmProgresoDescarga = Nothing
        Try
            f = New FrmProgresoDescarga
            ' Reading Handle forces the window handle to be created, so InvokeRequired and Invoke
            ' work from the download thread before the form is shown.
            Dim h As IntPtr = f.Handle
            Me.fdescarga = f
        Finally
            ' Set in Finally so Descargar's WaitOne returns even if creating the form throws.
            Me.formDescargaLista.Set()
        End Try
        ' Runs the form's message loop on this thread until the form closes.
        Application.Run(f)
    End Sub
    Private Delegate Sub _actualizarFormDescarga(ByVal porcentaje As Integer)
    ''' <summary>
    ''' Called on the download thread. It re-invokes itself on the form's thread so the controls are
    ''' only touched there.
    ''' </summary>
    Private Sub actualizarFormDescarga(ByVal porcentaje As Integer)
        If Not Me.fdescarga Is Nothing Then
            If Me.fdescarga.InvokeRequired Then
                Dim d As New _actualizarFormDescarga(AddressOf actualizarFormDescarga)
                Me.fdescarga.Invoke(d, New Object() {porcentaje})
            Else
                Me.fdescarga.ProgressBar1.Value = porcentaje
                Me.fdescarga.lbPorcentaje.Text = porcentaje & " % completado"
            End If
        End If
    End Sub
    Private Delegate Sub _cerrarFormDescarga()
    ''' <summary>
    ''' Uses the same marshalling as actualizarFormDescarga. Closing the form ends Application.Run
    ''' and so its thread.
    ''' </summary>
    Private Sub cerrarFormDescarga()
        If Not Me.fdescarga Is Nothing Then
            If Me.fdescarga.InvokeRequired Then
                Dim d As New _cerrarFormDescarga(AddressOf cerrarFormDescarga)
                Me.fdescarga.Invoke(d)
            Else
                Me.fdescarga.Close()
            End If
        End If
    End Sub
    Private Sub cancelaDescarga() Handles fdescarga.descargaCancelada
        cancelarDescarga = True
    End Sub
    Private Function Descargar() As Boolean
        Try
            ' Clears any earlier cancellation before a new download.
            Me.cancelarDescarga = False
            ' Código para abrir y controlar el formulario de progreso en un thread
            Me.HFormDescarga = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf hiloAbrirFormDescarga))
            ' A background thread does not keep the process alive, and STA is required for Windows
            ' Forms.
            Me.HFormDescarga.IsBackground = True
            Me.HFormDescarga.SetApartmentState(Threading.ApartmentState.STA)
            ' Reset before Start, so WaitOne waits for this run's form and not an earlier signal.
            Me.formDescargaLista.Reset()
            Me.HFormDescarga.Start()
            Me.formDescargaLista.WaitOne()
            ' Saves to DirectorioDescarga under the file name taken from the update URL, the same
            ' path later passed to the updater.
            Download(Actualizacion.Fichero, System.IO.Path.Combine(DirectorioDescarga, System.IO.Path.GetFileName(Actualizacion.Fichero)), AddressOf actualizarFormDescarga)
        Catch ex As Exception
            cerrarFormDescarga()
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Expects "yyyyMMdd": characters 0-3 year, 4-5 month, 6-7 day. Anything shorter or invalid
    ''' returns Date.MinValue, which counts as a very old check.
    ''' </summary>
    Private Function TimeStampToDate(ByVal strTimeStamp As String) As Date
        Try
            Return New Date(Integer.Parse(strTimeStamp.Substring(0, 4)), Integer.Parse(strTimeStamp.Substring(4, 2)), Integer.Parse(strTimeStamp.Substring(6, 2)))
        Catch
        End Try
        Return Date.MinValue
    End Function
    ''' <summary>
    ''' Runs after a failed check or download, and offers the check page only when PeriodoMaximo
    ''' days (182 by default) have passed since the last recorded check.
    ''' </summary>
    Private Sub ComprobarSiTiempoMaximo()
        If Now.Subtract(TimeStampToDate(UltimaComprobacion)).Days >= PeriodoMaximo Then
            If MessageBox.Show("Es posible que haya nuevas actualizaciones de " & NombrePrograma & vbCrLf & vbCrLf & "Si desea comprobarlo pulse aceptar" & vbCrLf & "le dirigirá a la página web de " & NombrePrograma, "Actualización de " & NombrePrograma, MessageBoxButtons.OKCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then AbrirPaginaComprobacion()
        End If
    End Sub
    ''' <summary>
    ''' Counts Administrator, Power User or System Operator membership as enough. Otherwise the user
    ''' is told admin credentials will be asked for.
    ''' </summary>
    Private Function usuarioEsAdministradorDeWindows() As Boolean
        My.User.InitializeWithWindowsUser()
        If My.User.IsAuthenticated Then
            If My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) OrElse _
                    My.User.IsInRole(ApplicationServices.BuiltInRole.PowerUser) OrElse _
                    My.User.IsInRole(ApplicationServices.BuiltInRole.SystemOperator) Then
                Return True
            End If
        End If
        Return False
    End Function
End Class
