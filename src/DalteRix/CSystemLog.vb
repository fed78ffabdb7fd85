' Keeps one XML log document in shared fields. The constructor loads it from the configured file
' and GuardarXML rewrites that file after each change. IniciarLog opens a LOG element for a
' program run, optionally with a DLL child, and returns a CRegFuncion record attached to it.
' ContinuarLog either starts a new top-level record under the current LOG element or nests one
' inside the open record. EnviarLogs mails the XML file with machine details and falls back to a
' zip on the desktop, returning codes that CasoExcepcion turns into text.
Imports System.Linq
Imports System.IO
Imports System.DirectoryServices
Imports System.Net.Mail
Imports System.Xml

Public Class CSystemLog
    Implements IDisposable

    ''' <summary>
    ''' Shared and computed when the type is first used, so DirectorioConfiguracionUsuario creates
    ''' the per-user configuration folder before any instance exists; M_Global.Log appends its
    ''' plain-text entries to this path.
    ''' </summary>
    Public Shared LogSistema As String = IO.Path.Combine(M_Global.DirectorioConfiguracionUsuario(), "Registro.log")
    ''' <summary>
    ''' One document shared by every instance: each constructor reloads it, and every IniciarLog and
    ''' ContinuarLog call edits and saves this same object.
    ''' </summary>
    Public Shared xmlConfiguracion As XmlDocument = New XmlDocument
    ''' <summary>
    ''' Shared, so the configuration passed to the latest constructor call replaces it for all
    ''' instances, and GuardarXML saves to its ArchivoLog.
    ''' </summary>
    Public Shared Configuracion As CConfiguracion
    Public Shared LogIniciado As Boolean
    ''' <summary>
    ''' The LOG element from the most recent IniciarLog call on any instance; ContinuarLog adds DLL
    ''' elements and top-level records under it, so IniciarLog has to run first.
    ''' </summary>
    Public Shared NodoLog As XmlNode
    ''' <summary>
    ''' Per-instance DLL element; Nothing when records go straight under NodoLog.
    ''' </summary>
    Private NodoDLLLog As XmlNode
    ''' <summary>
    ''' Current top-level record; ContinuarLog nests into it while it is open and replaces it once
    ''' Cerrado is set.
    ''' </summary>
    Private oRegFuncion As CRegFuncion
    ''' <summary>
    ''' The index in this table is the result code: 0 success, 1 cancelled by the user, 2 mail
    ''' failed and a zip was left on the desktop. EnviarLogs returns these codes, plus 500 for any
    ''' other message.
    ''' </summary>
    Private Excepciones As String() = {"Éxito",
                                            "Acción cancelada por el usuario",
                                            "No ha podido enviarse el correo, se ha dejado un archivo zip en el escritorio para enviar"}

    Private m_UltimaExcepcion As String
    Public ReadOnly Property UltimaExcepcion As String
        Get
            Try
                ' The Finally runs after the return value has been taken, so the message can be
                ' read once; an immediate second read gives an empty string.
                Return m_UltimaExcepcion
            Finally
                m_UltimaExcepcion = ""
            End Try
        End Get
    End Property

    Public Function CasoExcepcion(Codigo As Integer) As String
        If Codigo = 500 Then
            ' 500 returns the stored text without clearing it, unlike UltimaExcepcion; any other
            ' code outside 0 to 2 raises an IndexOutOfRangeException.
            Return m_UltimaExcepcion
        Else
            Return Excepciones(Codigo)
        End If
    End Function

    Public Function CasoExcepcion(strExcepcion As String) As Integer
        ' Null or empty text counts as success. Matching against the table is exact and
        ' case-sensitive, and unknown text is stored so it can be read back: "Disk full" gives
        ' 500, and CasoExcepcion(500) then returns "Disk full".
        If String.IsNullOrEmpty(strExcepcion) Then Return 0
        Dim Indice As Integer = Array.IndexOf(Excepciones, strExcepcion)
        If Indice > -1 Then
            Return Indice
        Else
            m_UltimaExcepcion = strExcepcion
            Return 500
        End If
    End Function

    ''' <summary>
    ''' Crea una instancia de CSystemSystem con la configuración guardada por defecto
    ''' </summary>
    ''' <param name="pConfig">Instancia de configuración del SystemLog</param>
    Public Sub New(pConfig As CConfiguracion)
        QuararelLog.LogServidor("Nuevo Sistem Log")

        ' Nothing gives a default configuration.
        If (pConfig Is Nothing) Then
            Configuracion = New CConfiguracion
        Else
            Configuracion = pConfig
        End If


        'COMPROBACION TAMAÑO DE LOG
        If (File.Exists(Configuracion.ArchivoLog)) Then
            Try
                Dim oInfoArchivo As IO.FileInfo = New IO.FileInfo(Configuracion.ArchivoLog)
                Dim bContinuar As Boolean = True
                ' TamañoMáximoLogMantenimiento is in kilobytes, so the limit is 512 * 1024 =
                ' 524288 bytes. A larger file is renamed aside with a timestamp, the existence
                ' check below then finds no file, and a fresh default document is started. A
                ' failed rename is ignored and the large file is loaded as it is.
                If oInfoArchivo.Length > (M_Global.TamañoMáximoLogMantenimiento * 1024) Then
                    File.Move(Configuracion.ArchivoLog, Path.Combine(Path.GetDirectoryName(Configuracion.ArchivoLog), "MantenimientoXML - " & Format(Now, "yyyyMMddHHmmss") & ".xml"))
                End If
            Catch
            End Try
        End If

        If (File.Exists(Configuracion.ArchivoLog)) Then
            Try
                xmlConfiguracion.Load(Configuracion.ArchivoLog)
            Catch ex As Exception
                'El archivo está dañado. Se le hace un backup
                Try
                    ' A file that does not parse is copied aside with a timestamp inserted, so
                    ' "Log.xml" becomes "Log.<yyyyMMddThhmmssfff>.xml". It is then replaced by the
                    ' default document from resources; a failure during this recovery is
                    ' swallowed.
                    File.Copy(Configuracion.ArchivoLog, Configuracion.ArchivoLog.Replace("xml", Format(Now, "yyyyMMddThhmssfff") & ".xml"))
                    File.Delete(Configuracion.ArchivoLog)
                    xmlConfiguracion.LoadXml(My.Resources.LogMantenimiento)
                    xmlConfiguracion.Save(Configuracion.ArchivoLog)
                Catch ex2 As Exception
                End Try
            End Try
        Else
            ' cargamos la configuración por defecto
            xmlConfiguracion.LoadXml(My.Resources.LogMantenimiento)
            ' The default template is saved at once, so the file exists for later loads and for
            ' the mail attachment.
            xmlConfiguracion.Save(Configuracion.ArchivoLog)
        End If
    End Sub

    ''' <summary>
    ''' Leaves all shared state untouched, so it depends on an earlier New(pConfig) having set
    ''' Configuracion and loaded xmlConfiguracion; otherwise GuardarXML throws.
    ''' </summary>
    Public Sub New()
    End Sub

    Friend Enum TiposClases
        DLL
        CLSMDL
        FUNCION
    End Enum

    ''' <summary>
    ''' Inicia el sistema de logs
    ''' </summary>
    ''' <param name="StrPrograma">Nombre de la aplicación</param>
    ''' <param name="NombreDLL">Nombre de la DLL/Modulo(o null si no hay DLL)</param>
    ''' <param name="NombreClase">Nombre de la clase/Modulo</param>
    ''' <param name="NombreFuncion">Funcion que ha iniciado el log</param>
    ''' <returns></returns>
    ''' <remarks>Utilizar cuando no se tiene la "sesión" de log iniciada</remarks>
    Public Function IniciarLog(StrPrograma As String, NombreDLL As String, NombreClase As String, NombreFuncion As String, Parametros As ColParametros, NotasFuncion As String) As CRegFuncion
        Try
            ' DocumentElement("LOGS") is the first LOGS child element of the root. If the loaded
            ' document lacks it the call throws, the Catch writes the error to the text log, and
            ' the method returns Nothing. Each call appends a new LOG element, so one file
            ' collects many runs.
            NodoLog = xmlConfiguracion.DocumentElement("LOGS").AppendChild(xmlConfiguracion.CreateElement("LOG"))
            NodoLog.Attributes.Append(xmlConfiguracion.CreateAttribute("programa"))
            NodoLog.Attributes.Append(xmlConfiguracion.CreateAttribute("nivel"))
            NodoLog.Attributes.Append(xmlConfiguracion.CreateAttribute("fecha"))
            NodoLog.Attributes("programa").Value = StrPrograma
            NodoLog.Attributes("nivel").Value = Configuracion.NivelARegistrar
            ' The date, and the DLL hour below, use the current culture's short formats.
            NodoLog.Attributes("fecha").Value = Date.Today.ToShortDateString
            ' Reset so that a DLL element from an earlier call on this instance is not reused
            ' under the new LOG element.
            NodoDLLLog = Nothing
            If Not String.IsNullOrEmpty(NombreDLL) Then
                NodoDLLLog = NodoLog.AppendChild(xmlConfiguracion.CreateElement("DLL"))
                NodoDLLLog.Attributes.Append(xmlConfiguracion.CreateAttribute("nombre"))
                NodoDLLLog.Attributes.Append(xmlConfiguracion.CreateAttribute("hora"))
                NodoDLLLog.Attributes("nombre").Value = NombreDLL
                NodoDLLLog.Attributes("hora").Value = Now.ToShortTimeString
            End If


            LogIniciado = True
            ' Saved before the record is created, so the new LOG element reaches disk even if the
            ' CRegFuncion constructor throws.
            GuardarXML()

            ' Records go under the DLL element when one was made, otherwise directly under LOG.
            ' The record is kept in oRegFuncion so that later ContinuarLog calls can nest into it.
            If Not NodoDLLLog Is Nothing Then
                oRegFuncion = New CRegFuncion(NodoDLLLog, NombreClase, NombreFuncion, Parametros, NotasFuncion)
            Else
                oRegFuncion = New CRegFuncion(NodoLog, NombreClase, NombreFuncion, Parametros, NotasFuncion)
            End If

            Return oRegFuncion
        Catch ex As Exception
            Log(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Inicia o continua un log en una función
    ''' </summary>
    ''' <param name="nombreDLL">Nombre de la DLL/Modulo(o null si no hay DLL)</param>
    ''' <param name="NombreClase">Nombre de la clase/Modulo</param>
    ''' <param name="NombreFuncion">Funcion que ha iniciado el log</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ContinuarLog(nombreDLL As String, NombreClase As String, NombreFuncion As String, Parametros As ColParametros, NotasFuncion As String) As CRegFuncion
        If oRegFuncion Is Nothing OrElse oRegFuncion.Cerrado Then
            ' No hemos iniciado log o ya se ha cerrado la anterior
            If (NodoDLLLog Is Nothing) OrElse NodoDLLLog.Attributes("nombre").Value <> nombreDLL Then
                If Not String.IsNullOrEmpty(nombreDLL) Then
                    NodoDLLLog = NodoLog.AppendChild(xmlConfiguracion.CreateElement("DLL"))
                    NodoDLLLog.Attributes.Append(xmlConfiguracion.CreateAttribute("nombre"))
                    NodoDLLLog.Attributes.Append(xmlConfiguracion.CreateAttribute("hora"))
                    NodoDLLLog.Attributes("nombre").Value = nombreDLL
                    NodoDLLLog.Attributes("hora").Value = Now.ToShortTimeString
                Else
                    NodoDLLLog = Nothing
                End If
            End If

            LogIniciado = True
            GuardarXML()

            If Not NodoDLLLog Is Nothing Then
                oRegFuncion = New CRegFuncion(NodoDLLLog, NombreClase, NombreFuncion, Parametros, NotasFuncion)
            Else
                oRegFuncion = New CRegFuncion(NodoLog, NombreClase, NombreFuncion, Parametros, NotasFuncion)
            End If

            Return oRegFuncion
        Else
            ' While the top-level record is open, the new record becomes a child of the record
            ' that UltimoRegistroActivo returns. oRegFuncion keeps pointing at the top-level
            ' record, and the nested one is only returned.
            Dim oRegFuncionPadre As CRegFuncion = oRegFuncion.UltimoRegistroActivo
            Return oRegFuncionPadre.RegFuncionIn(NombreClase, NombreFuncion, Parametros, NotasFuncion)
        End If
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Saves the shared document; a failure goes to the text log instead of being thrown to
            ' the caller.
            GuardarXML()
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Public Function EnviarLogs(NombreContacto As String, EmailContacto As String, TelefonoContacto As String, EmpresaContacto As String, Observaciones As String) As Integer
        Dim strNombrePC As String = ""
        Dim strDominio As String = ""
        Dim strSO As String = ""
        Dim strMemoria As String = ""
        Dim strCPUModel As String = ""
        Dim strDescripcionSO As String = ""

        ' Each probe has its own Try, so a failing probe leaves its field empty while the rest are
        ' still gathered.
        Try : strNombrePC = My.Computer.Name.ToUpper
        Catch : End Try
        ' Uses the machine's Active Directory domain, falling back to the user's logon domain when
        ' that query throws.
        Try : strDominio = DirectoryServices.ActiveDirectory.Domain.GetComputerDomain.Name.ToUpper
        Catch
            Try : strDominio = System.Environment.UserDomainName.ToUpper
            Catch : End Try
        End Try
        Try : strSO = My.Computer.Info.OSPlatform & " " & My.Computer.Info.OSVersion & " " & Environment.OSVersion.ServicePack
        Catch : End Try
        ' Bytes are divided by 1024^2 and rounded, so 8589934592 bytes gives "8192 MB".
        Try : strMemoria = CStr(Decimal.Round(My.Computer.Info.TotalPhysicalMemory / 1024 ^ 2)) & " MB"
        Catch : End Try
        Try
            Using oClaveCPU As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("HARDWARE\DESCRIPTION\System\CentralProcessor\0")
                ' A name that already mentions a frequency (any "HZ", compared in upper case) is
                ' used as it is. Otherwise the registry's ~MHz value is appended, so a plain name
                ' with ~MHz 2400 gives "<name> 2400 MHZ". A missing key or value throws and leaves
                ' the field empty.
                If oClaveCPU.GetValue("ProcessorNameString").ToString.Trim.ToUpper.Contains("HZ") Then
                    strCPUModel = oClaveCPU.GetValue("ProcessorNameString").ToString.Trim
                Else
                    strCPUModel = oClaveCPU.GetValue("ProcessorNameString").ToString.Trim & " " & Val(oClaveCPU.GetValue("~MHz")) & " MHZ"
                End If
            End Using

        Catch : End Try
        Try : strDescripcionSO = My.Computer.Info.OSFullName & " " & Environment.OSVersion.ServicePack
        Catch : End Try


        Dim mmMensaje As MailMessage = New MailMessage()
        Dim smSmtp As SmtpClient = New SmtpClient()
        mmMensaje.To.Add("soporte@empresa.example")
        mmMensaje.From = New MailAddress("info@empresa.example", "Log DigiFactIn")
        mmMensaje.SubjectEncoding = System.Text.Encoding.UTF8
        mmMensaje.BodyEncoding = System.Text.Encoding.UTF8
        mmMensaje.IsBodyHtml = True
        mmMensaje.Subject = "Logs DigiFactIn de " & NombreContacto & " "
        ' User fields and machine details are concatenated into an HTML table; the zip fallback
        ' writes this same body to a file.
        mmMensaje.Body = "<html>" &
            " <body>" &
            " <h3> Informacion del PC: </h3>" &
            " <table>" &
            "     <tr>" &
            "         <td> Empresa: </td>" &
            "         <td> " & EmpresaContacto & "</td>" &
            "     </tr>" &
            "     <tr>" &
            "         <td> Contacto: </td>" &
            "         <td> " & NombreContacto & "</td>" &
            "     </tr>" &
            "     <tr>" &
            "         <td> Teléfono: </td>" &
            "         <td> " & TelefonoContacto & "</td>" &
            "     </tr>" &
            "     <tr>" &
            "         <td> Email: </td>" &
            "         <td> " & EmailContacto & "</td>" &
            "     </tr>" &
            "     <tr>" &
            "         <td> Observaciones: </td>" &
            "         <td> " & Observaciones & "</td>" &
            "     </tr>" &
            "     <tr>" &
            "         <td> Nombre PC: </td>" &
            "         <td> " & strNombrePC & "</td>" &
            "     </tr>" &
            "     <tr>" &
            "         <td> Dominio: </td>" &
            "         <td> " & strDominio & "</td>" &
            "     </tr>" &
            "     <tr>" &
            "         <td> Sistema Operativo: </td>" &
            "         <td> " & strSO & "</td>" &
            "     </tr>" &
            "     <tr>" &
            "         <td> Ram: </td>" &
            "         <td> " & strMemoria & "</td>" &
            "     </tr>" &
            "     <tr>" &
            "         <td> CPU: </td>" &
            "         <td> " & strCPUModel & "</td>" &
            "     </tr>" &
            "     <tr>" &
            "         <td> Descripción SO: </td>" &
            "         <td> " & strDescripcionSO & "</td>" &
            "     </tr>" &
            "     <tr>" &
            "         <td> Teléfono de Contacto: </td>" &
            "         <td> " & TelefonoContacto & "</td>" &
            "     </tr>" &
            "     <tr>" &
            "         <td> Email Contacto: </td>" &
            "         <td> " & EmailContacto & "</td>" &
            "     </tr>" &
            " </table></body></html>"
        ' The attachment reads the XML file on disk, so what is sent is the state last saved by
        ' GuardarXML, not unsaved changes in xmlConfiguracion.
        mmMensaje.Attachments.Add(New Attachment(Configuracion.ArchivoLog))

        smSmtp.UseDefaultCredentials = False
        smSmtp.DeliveryMethod = SmtpDeliveryMethod.Network
        smSmtp.DeliveryMethod = SmtpDeliveryMethod.Network
        Dim pass As String = "<SMTP_PASSWORD>"
        Dim user As String = "<SMTP_USER>"
        smSmtp.Credentials = New System.Net.NetworkCredential(user, pass)
        ' The server of the application's configuration (system.net/mailSettings) is used where one is set.
        If String.IsNullOrEmpty(smSmtp.Host) Then smSmtp.Host = "smtp.empresa.example"


        Try
            ' Success returns 0; the outer Finally still disposes the message, which also releases
            ' the attached file, and the client before the caller gets the value.
            smSmtp.Send(mmMensaje)
            Return 0
        Catch ex As Exception
            ' Any sending error takes this path: 2 once the zip is written, or 500 with the zip
            ' error's message stored for CasoExcepcion(500) or UltimaExcepcion.
            Dim myZipFile As ICSharpCode.SharpZipLib.Zip.ZipFile = Nothing
            Try
                Dim strArchivoZip As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "envia a info@empresa.example .zip")
                Dim arrStrArchivos(1) As String
                myZipFile = ICSharpCode.SharpZipLib.Zip.ZipFile.Create(strArchivoZip)
                myZipFile.Password = "<ZIP_PASSWORD>"
                ' BeginUpdate and CommitUpdate group the additions so the archive is written at
                ' commit, and the password set just before applies to the added entries.
                myZipFile.BeginUpdate()

                arrStrArchivos(0) = ArchivoControl()
                ' A temporary file that receives the HTML body, so the zip carries the same
                ' information as the mail that could not be sent.
                arrStrArchivos(1) = IO.Path.Combine(IO.Path.GetTempPath(), "info")

                Dim writer As StreamWriter = New StreamWriter(New IO.FileStream(arrStrArchivos(1), FileMode.Create))

                writer.Write(mmMensaje.Body)
                writer.Close()

                For Each Archivo As String In arrStrArchivos
                    ' Entries are named by file name without extension, so the XML log goes in
                    ' without its .xml suffix.
                    myZipFile.Add(New ICSharpCode.SharpZipLib.Zip.StaticDiskDataSource(Archivo), Path.GetFileNameWithoutExtension(Archivo))
                Next
                myZipFile.Add(New ICSharpCode.SharpZipLib.Zip.StaticDiskDataSource(Configuracion.ArchivoLog), Path.GetFileNameWithoutExtension(Configuracion.ArchivoLog))
                myZipFile.CommitUpdate()

                myZipFile.Close()
                Return 2
            Catch ex2 As Exception
                m_UltimaExcepcion = ex2.Message
                Return 500
            Finally
                ' Closes the archive when an addition or the commit failed; on success it has
                ' already been closed above.
                If myZipFile IsNot Nothing Then myZipFile.Close()
            End Try
        Finally
            ' Runs on every path, including the returns inside the Catch.
            mmMensaje.Dispose()
            smSmtp.Dispose()
        End Try

    End Function

    Private Function ArchivoControl() As String
        ' Creates or truncates a file named cntrlOBMEZA in the temp folder, writes one fixed line
        ' to it, and returns its path for the zip.
        Dim objStrCntrlObmeza As StreamWriter = New StreamWriter(New IO.FileStream(IO.Path.Combine(IO.Path.GetTempPath(), "cntrlOBMEZA"), FileMode.Create))
        objStrCntrlObmeza.WriteLine("NTNSYSTEMLOG")
        objStrCntrlObmeza.Close()
        Return (IO.Path.Combine(IO.Path.GetTempPath(), "cntrlOBMEZA"))
    End Function
End Class
