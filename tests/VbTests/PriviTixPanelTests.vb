Imports Xunit
Imports PriviTix
Imports PriviTix.DLLCOM

''' <summary>
''' 044's main panel FrmPanel: its modules gated by the licence level and the UI-lock flags the licence check sets, and
''' the exit with confirmation; run from behind the check (its state set as the check leaves it).
''' </summary>
<Collection("PriviTix")>
Public Class PriviTixPanelTests
    Implements IDisposable

    Public Sub New()
        EstadoLicencia.YaComprobado = True
        EstadoLicencia.PermisoEjecutar = True
        If CUserFact.m_Configuracion Is Nothing Then CUserFact.m_Configuracion = New CConfiguracion()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        M_Global.NivelLicencia = Nothing
        EstadoLicencia.VersionNotasDeDespacho = False
        EstadoLicencia.DeboBloquearLaIUDeProcesadoDeDocumentos = False
    End Sub

    <Fact>
    Public Sub Panel_ModulosSegunNivelDeLicencia()
        M_Global.NivelLicencia = ENivelLicencia.Buscador
        Using panel As New FrmPanel()
            Assert.False(panel.CmdProcesarFact.Enabled)
            Assert.False(panel.btnPeriodosTributarios.Enabled)
            Assert.True(panel.CmdBuscar.Enabled)
            Assert.True(panel.CmdAbrirConfigurador.Enabled)
        End Using
        M_Global.NivelLicencia = ENivelLicencia.Completa
        EstadoLicencia.VersionNotasDeDespacho = True
        Using panel As New FrmPanel()
            Assert.Equal(CUserFact.m_Configuracion.GestionPeriodosCerrados <> 1, panel.CmdProcesarFact.Enabled)
            Assert.True(panel.btnPeriodosTributarios.Enabled)
            Assert.False(panel.CmdBuscar.Visible)
            Assert.DoesNotContain(panel.tsmnBusqueda, panel.cmsMenu.Items.Cast(Of ToolStripItem))
        End Using
    End Sub

    <Fact>
    Public Sub Panel_BloqueoDeProcesadoYSalidaConConfirmacion()
        M_Global.NivelLicencia = ENivelLicencia.Completa
        EstadoLicencia.DeboBloquearLaIUDeProcesadoDeDocumentos = True
        Using panel As New FrmPanel()
            panel.Show()
            Dim mensajes = PriviTixComTests.CerrandoMensajes(Sub() panel.AbrirControlFacturas())
            Assert.Contains(mensajes, Function(m) m.Contains("procesado de documentos"))
            Assert.DoesNotContain(FormulariosAbiertos(), Function(f) TypeOf f Is FrmControlFacturasPro)

            ' Leaving (tray menu Salir) asks first; closing the question (not Yes) keeps the panel.
            mensajes = PriviTixComTests.CerrandoMensajes(Sub() panel.tsmnSalir.PerformClick())
            Assert.Contains(mensajes, Function(m) m.Contains("salir de DigiFactIn"))
            Assert.True(panel.Visible)
        End Using
    End Sub

    ''' <summary>Pumps the test thread's messages (the module threads call into the panel) until hecho or 30 s.</summary>
    Private Shared Function Esperar(hecho As Func(Of Boolean)) As Boolean
        Dim limite = Date.Now.AddSeconds(30)
        While Not hecho() AndAlso Date.Now < limite
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Return hecho()
    End Function

    <Fact>
    Public Sub Panel_OpcionesEnSuHiloConElPanelEnLaBandeja()
        If CUserFact.oGestorPlugins Is Nothing Then PriviTixComTests.CerrandoMensajes(Sub() CUserFact.m_Configuracion = New CUserFact("DigiFactIn").Configuracion)
        M_Global.NivelLicencia = ENivelLicencia.Completa
        Using panel As New FrmPanel()
            panel.Show()
            Application.DoEvents()
            ' A click on the Opciones module (OnClick: the panel shows its pictures, the buttons are out of sight).
            GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(panel.CmdAbrirConfigurador, {EventArgs.Empty})
            Dim opciones As FrmOpciones = Nothing
            Assert.True(Esperar(Function()
                                    opciones = FormulariosAbiertos().OfType(Of FrmOpciones).FirstOrDefault()
                                    Return opciones IsNot Nothing AndAlso Not panel.CmdAbrirConfigurador.Enabled
                                End Function))
            Assert.False(panel.Visible) ' in the tray meanwhile
            Publicar(opciones, AddressOf opciones.Close)
            Assert.True(Esperar(Function() panel.CmdAbrirConfigurador.Enabled))
            ' Back from the tray icon's menu.
            panel.tsmnMostrar.PerformClick()
            Assert.True(panel.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Panel_ConPeriodosCerradosElProcesadoSigueDeshabilitadoAlVolver()
        M_Global.NivelLicencia = ENivelLicencia.Completa
        Dim gestion = CUserFact.m_Configuracion.GestionPeriodosCerrados
        CUserFact.m_Configuracion.GestionPeriodosCerrados = 1
        EstadoLicencia.DeboBloquearLaIUDeProcesadoDeDocumentos = True
        Try
            Using panel As New FrmPanel()
                panel.Show()
                ' Opened from the tray menu entry, which closed-period management leaves enabled.
                PriviTixComTests.CerrandoMensajes(Sub() panel.AbrirControlFacturas())
                Assert.False(panel.CmdProcesarFact.Enabled)
                Assert.False(panel.pctProcesarFact.Enabled)
            End Using
        Finally
            CUserFact.m_Configuracion.GestionPeriodosCerrados = gestion
        End Try
    End Sub
End Class
