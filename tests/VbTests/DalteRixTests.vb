' Tests for the DalteRix maintenance logging. CSystemLog writes nested XML records under LOG, DLL
' and FUNCION elements, and keeps only the traces the configured level allows. It rotates or
' remakes an oversized or broken log file. QuararelLog appends to and rotates a text log.
' EnviarLogs mails the logs or leaves a password-protected zip. Each XML test builds its own
' configuration in a fresh temp folder, so their log files never meet. The ColParametros tests pin
' down adding, removing, enumerating and copying.
Imports Xunit
Imports DalteRix

''' <summary>
''' Classes sharing this collection name run one at a time under xUnit, so only one test at a time
''' binds the SMTP server to port 2525.
''' </summary>
<Collection("SmtpServer 2525")>
Public Class DalteRixTests
    ''' <summary>
    ''' A GUID in "N" format gives each call its own folder. The configuration names the logging
    ''' level and puts the XML log file inside that same folder.
    ''' </summary>
    Private Shared Function ConfiguracionTemporal(nivel As Integer) As CConfiguracion
        Dim carpeta As String = IO.Path.Combine(IO.Path.GetTempPath(), "DalteRixTests_" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(carpeta)
        Dim fichero As String = IO.Path.Combine(carpeta, "configuracionMantenimiento.xml")
        IO.File.WriteAllText(fichero, $"<CONFIGURACION><OPCIONES nivelaregistrar=""{nivel}"" archivolog=""{IO.Path.Combine(carpeta, "MantenimientoXML.xml")}"" /></CONFIGURACION>")
        Return New CConfiguracion(fichero)
    End Function

    <Fact>
    Public Sub CSystemLog_RegistraFuncionesYTrazasSegunNivel()
        Dim cfg As CConfiguracion = ConfiguracionTemporal(3)
        Dim log As New CSystemLog(cfg)
        Dim parametros As New ColParametros
        parametros.Add(New CParametro("cuenta", "String", "B1"))
        Dim reg As CRegFuncion = log.IniciarLog("prog.exe", "PriviTix", "CConfiguracion", "Constructor", parametros, "notas")
        ' At level 3, a trace of type 1 is written. The Informacion trace on the next line is not,
        ' as the count of one REGISTRO below checks.
        reg.Escribir(1, "se registra", 1, 10)
        reg.Escribir(TipoTraza.Informacion, "no se registra")
        ' Opened while reg is still undisposed, so its FUNCION is written inside Constructor's
        ' FUNCION, as asserted below.
        Dim hijo As CRegFuncion = log.ContinuarLog("PriviTix", "CUserFact", "Cargar", Nothing, "")
        hijo.dispose()
        reg.dispose()
        ' Both earlier records are disposed, yet this one still lands under the PriviTix DLL
        ' element, which the // search below confirms.
        log.ContinuarLog("PriviTix", "CUserFact", "Otra", Nothing, "").Escribir(1, "otra", 1, 20)

        Dim xml As New Xml.XmlDocument
        xml.Load(cfg.ArchivoLog)
        Dim funcion As Xml.XmlNode = xml.SelectSingleNode("/MANTENIMIENTO/LOGS/LOG[@programa='prog.exe']/DLL[@nombre='PriviTix']/FUNCION[@nombre='Constructor']")
        Assert.NotNull(funcion)
        Assert.Equal("B1", funcion.SelectSingleNode("PARAMETRO[@nombre='cuenta']/@valor").Value)
        Assert.Equal("se registra", funcion.SelectSingleNode("REGISTRO").InnerText)
        Assert.Equal(1, funcion.SelectNodes("REGISTRO").Count)
        Assert.NotNull(funcion.SelectSingleNode("FUNCION[@nombre='Cargar']"))
        Assert.NotNull(xml.SelectSingleNode("//DLL[@nombre='PriviTix']/FUNCION[@nombre='Otra']"))
    End Sub

    <Fact>
    Public Sub CSystemLog_RotaElLogPasadoSuTamanoYRehaceUnoDanado()
        Dim cfg As CConfiguracion = ConfiguracionTemporal(2)
        Dim carpeta As String = IO.Path.GetDirectoryName(cfg.ArchivoLog)
        ' About 513 KB of padding makes the existing log large enough that the constructor
        ' archives it as "MantenimientoXML - *.xml" and starts a fresh file under 1 KB.
        IO.File.WriteAllText(cfg.ArchivoLog, "<MANTENIMIENTO><LOGS>" & New String(" "c, 513 * 1024) & "</LOGS></MANTENIMIENTO>")
        Dim log As New CSystemLog(cfg)
        Assert.Single(IO.Directory.GetFiles(carpeta, "MantenimientoXML - *.xml"))
        Assert.True(New IO.FileInfo(cfg.ArchivoLog).Length < 1024)

        ' The log is cut off mid-document so it no longer parses. The next CSystemLog must still
        ' produce a loadable file with the new record.
        IO.File.WriteAllText(cfg.ArchivoLog, "<MANTENIMIENTO><LOGS>")
        log = New CSystemLog(cfg)
        log.IniciarLog("prog.exe", "", "C", "F", Nothing, "").Escribir(1, "reseeded", 1, 1)
        Dim xml As New Xml.XmlDocument
        xml.Load(cfg.ArchivoLog)
        ' With an empty DLL name, FUNCION sits directly under LOG with no DLL element.
        Assert.NotNull(xml.SelectSingleNode("/MANTENIMIENTO/LOGS/LOG/FUNCION[@nombre='F']"))
        ' The folder held the configuration, the log and the first archive. The remade log leaves
        ' one more file beside them, for four in all.
        Assert.Equal(4, IO.Directory.GetFiles(carpeta).Length)
    End Sub

    <Fact>
    Public Sub QuararelLog_EscribeYRotaElRegistroDeTexto()
        ' LogSistema is a shared fixed path, not a temp folder, so archives from earlier runs are
        ' counted first, and the test checks only the increase.
        Dim carpeta As String = IO.Path.GetDirectoryName(CSystemLog.LogSistema)
        Dim antes As Integer = IO.Directory.GetFiles(carpeta, "LogSistema - *.log").Length
        ' VB array bounds are inclusive, so this is 2 MB plus one byte of zeros. That is enough
        ' for the next write to archive the file first.
        IO.File.WriteAllBytes(CSystemLog.LogSistema, New Byte(2048 * 1024) {})
        QuararelLog.LogServidor("traza de prueba")
        Assert.Equal(antes + 1, IO.Directory.GetFiles(carpeta, "LogSistema - *.log").Length)
        Assert.Contains("traza de prueba", IO.File.ReadAllText(CSystemLog.LogSistema))
    End Sub

    <Fact>
    Public Sub EnviarLogs_EnviaPorSmtpYSinServidorDejaUnZipConClave()
        Dim log As New CSystemLog(ConfiguracionTemporal(2))
        Dim correos As String = IO.Path.Combine(IO.Path.GetTempPath(), "DalteRixCorreos_" & Guid.NewGuid.ToString("N"))
        ' An in-process SMTP server on port 2525 saves each received mail as an .eml file in its
        ' own folder. Detener runs in Finally so the port is freed even when the assertion fails.
        Dim servidor = New SmtpServer.Servidor(2525, correos).Iniciar()
        Try
            ' 0 means the mail was sent. The saved message must name the support recipient and
            ' carry the XML log as an attachment.
            Assert.Equal(0, log.EnviarLogs("Ana", "ana@example.com", "600", "Empresa", "obs"))
        Finally
            servidor.Detener()
        End Try
        Dim correo As String = IO.File.ReadAllText(IO.Directory.GetFiles(correos, "*.eml").Single)
        Assert.Contains("soporte@empresa.example", correo)
        Assert.Contains("MantenimientoXML.xml", correo)

        ' The Desktop folder may be missing on a build machine, and the fallback zip is written
        ' there.
        IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        ' With the server stopped the send fails, EnviarLogs answers 2, and it leaves a zip of
        ' three entries whose first entry is encrypted.
        Assert.Equal(2, log.EnviarLogs("Ana", "ana@example.com", "600", "Empresa", "obs"))
        Dim zip As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "envia a info@empresa.example .zip")
        Using z As New ICSharpCode.SharpZipLib.Zip.ZipFile(zip)
            Assert.Equal(3, CInt(z.Count))
            Assert.True(z(0).IsCrypted)
        End Using
        IO.File.Delete(zip)
    End Sub

    <Fact>
    Public Sub ColParametros_AgregaQuitaYRecorre()
        Dim col As New ColParametros
        Dim a As New CParametro("a", "String", "1"), b As New CParametro("b", "String", "2"), c As New CParametro("c", "String", "3")
        col.Add(a) : col.Add(b) : col.Add(c)
        ' Remove answers True only while the item is present. A second removal of the same item
        ' gives False, and the remaining items keep their order.
        Assert.True(col.Remove(b))
        Assert.False(col.Remove(b))
        Assert.Equal({"1", "3"}, col.Select(Function(p) p.Valor).ToArray)
        col.Clear()
        Assert.Equal(0, col.Count)
        Assert.Empty(col)
    End Sub

    <Fact>
    Public Sub CSystemLog_RegistroSinDllVaAlLogNuevoNoALaDllAnterior()
        Dim cfg As CConfiguracion = ConfiguracionTemporal(3)
        Dim log As New CSystemLog(cfg)
        log.IniciarLog("a.exe", "PriviTix", "C", "ConDll", Nothing, "").dispose()
        ' A program with no DLL opens its own LOG element.
        log.IniciarLog("b.exe", "", "C", "SinDll", Nothing, "").dispose()
        log.ContinuarLog("PriviTix", "C", "ConDll2", Nothing, "").dispose()
        ' A ContinuarLog with no DLL goes to the most recent LOG, b.exe, even though the earlier
        ' PriviTix DLL is under a.exe.
        log.ContinuarLog("", "C", "SinDll2", Nothing, "").dispose()

        Dim xml As New Xml.XmlDocument
        xml.Load(cfg.ArchivoLog)
        Assert.NotNull(xml.SelectSingleNode("/MANTENIMIENTO/LOGS/LOG[@programa='b.exe']/FUNCION[@nombre='SinDll']"))
        Assert.NotNull(xml.SelectSingleNode("/MANTENIMIENTO/LOGS/LOG[@programa='b.exe']/FUNCION[@nombre='SinDll2']"))
    End Sub

    <Fact>
    Public Sub ColParametros_SeCopiaAUnArraySinAlterarse()
        Dim col As New ColParametros
        col.Add(New CParametro("a", "String", "1")) : col.Add(New CParametro("b", "String", "2"))
        ' ToArray gives a copy in insertion order, and the collection still enumerates both values
        ' afterwards.
        Assert.Equal({"a", "b"}, col.ToArray.Select(Function(p) p.Nombre).ToArray)
        Assert.Equal({"1", "2"}, col.Select(Function(p) p.Valor).ToArray)
    End Sub
End Class
