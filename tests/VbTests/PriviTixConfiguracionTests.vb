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
End Class
