Imports System.IO
Imports Xunit
Imports PriviTix
Imports PriviTix.DLLCOM

''' <summary>
''' 044's configuration (CConfiguracion over Configuracion.xml in the user's configuration folder), the options form
''' that saves it, and the restore of a configuration file that can no longer be reached from its backup.
''' </summary>
<Collection("PriviTix")>
Public Class PriviTixConfiguracionTests
    Implements IDisposable

    Private ReadOnly _archivo As String = M_Utilidades.ObtenerArchivoConfiguracion()
    Private ReadOnly _original As String = File.ReadAllText(_archivo)

    Public Sub New()
        EstadoLicencia.YaComprobado = True
        EstadoLicencia.PermisoEjecutar = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.WriteAllText(_archivo, _original)
        CUserFact.m_Configuracion = New CConfiguracion()
    End Sub

    <Fact>
    Public Sub Opciones_LoGuardadoSeCargaEnElSiguienteInicio()
        CUserFact.m_Configuracion = New CConfiguracion()
        Dim antes = CUserFact.m_Configuracion.PdfEncriptar
        Dim frm As New FrmOpciones()
        PriviTixComTests.CerrandoMensajes(Sub()
                                              frm.Show()
                                              CType(frm.Controls.Find("chkEncriptacion", True).Single, CheckBox).Checked = Not antes
                                              CType(frm.Controls.Find("cmbTipoDocumento", True).Single, ComboBox).SelectedIndex = 0
                                              CType(frm.Controls.Find("btnGuardarCambios", True).Single, Button).PerformClick()
                                              frm.Close()
                                          End Sub)

        Assert.Equal(Not antes, New CConfiguracion().PdfEncriptar)
    End Sub

    <Fact>
    Public Sub ArchivoInaccesible_SeRestauraDeLaCopiaDeSeguridad()
        Dim dir = Path.Combine(Path.GetTempPath(), "PriviTixCfg" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Dim proveedores = Path.Combine(dir, "proveedores.xml")
        File.WriteAllText(proveedores, "<PROVEEDORES/>")
        Dim cfg As New CConfiguracion()
        CUserFact.m_Configuracion = cfg
        Assert.Equal(0, cfg.CambiarXMLConfigProveedores(proveedores))
        cfg.GuardarCambios()
        Dim copias As New ControlCopiasSeguridad()
        If copias.ExisteBackUp(ControlCopiasSeguridad.TipoCopiaSeguridad.PROVEEDORES) Then File.Delete(copias.RutaUltimaCopiaSeguridad(ControlCopiasSeguridad.TipoCopiaSeguridad.PROVEEDORES))
        Dim cargada As New CConfiguracion() ' loading it makes today's backup, on its own thread
        Dim espera = Date.Now.AddSeconds(10)
        While Not copias.ExisteBackUp(ControlCopiasSeguridad.TipoCopiaSeguridad.PROVEEDORES) AndAlso Date.Now < espera
            Threading.Thread.Sleep(100)
        End While
        File.Delete(proveedores)

        Dim vistos As New List(Of String)
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.OfType(Of FrmNoConfiguracion).Where(Function(x) x.Visible).ToList()
                                   vistos.Add(f.Name)
                                   f.rbContinuarRecuperar.Checked = True
                                   f.btnAceptar.PerformClick()
                               Next
                           End Sub
        t.Start()
        Dim restaurada As New CConfiguracion()
        t.Stop()

        Assert.Single(vistos)
        Assert.Equal(proveedores, restaurada.XMLConfigProveedores)
        Assert.Equal("<PROVEEDORES />", Xml.Linq.XElement.Load(proveedores).ToString())
    End Sub

    <Fact>
    Public Sub Actualizacion_SeCompruebaYSeDescargaDelServidor()
        Dim dir = Path.Combine(Path.GetTempPath(), "PriviTixAct" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "web"))
        File.WriteAllBytes(Path.Combine(dir, "web", "setup.exe"), {1, 2, 3, 4})
        Dim servidor = UpdateServer.UpdateServer.Start(Path.Combine(dir, "web"), 0)
        Dim url = "http://127.0.0.1:" & servidor.Port & "/"
        ' The version checked is the one of the PriviTix.dll installed beside the program (here, the tests').
        Dim instalada = FileVersionInfo.GetVersionInfo(GetType(CUserFact).Assembly.Location)
        File.WriteAllText(Path.Combine(dir, "web", "versiones.xml"), "<VERSIONES><VERSION id=""" & String.Join(".", instalada.FileMajorPart, instalada.FileMinorPart, instalada.FileBuildPart, instalada.FilePrivatePart) & """><ACTUALIZACION><VERSION>4.1</VERSION><FICHERO>" & url & "setup.exe</FICHERO>" &
                          "<HASH></HASH><FECHA>20240101</FECHA><DESCRIPCION>Nueva</DESCRIPCION><ESPERARTERMINAR>False</ESPERARTERMINAR></ACTUALIZACION></VERSION></VERSIONES>")
        Dim updater = M_Utilidades.ObtenerArchivoActualizacion()
        Dim original = File.ReadAllText(updater)
        Dim opciones = System.Xml.Linq.XElement.Parse(original)
        opciones.Element("XMLCOMPROBACION").Value = url & "versiones.xml"
        opciones.Element("DIRECTORIODESCARGA").Value = dir
        opciones.Element("RUTAACTUALIZADOR").Value = "/bin/true"
        opciones.Save(updater)
        Try
            Dim cfg As New CConfiguracion()
            Assert.Equal(0, cfg.ComprobarVersion())
            Dim resultado As Integer = -1
            PriviTixComTests.CerrandoMensajes(Sub() resultado = cfg.ActualizarVersion())
            Assert.Equal(0, resultado)
            Assert.Equal({1, 2, 3, 4}, File.ReadAllBytes(Path.Combine(dir, "setup.exe")).Select(Function(b) CInt(b)))
        Finally
            File.WriteAllText(updater, original)
            servidor.Stop()
        End Try
    End Sub
End Class
