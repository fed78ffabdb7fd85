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
            Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(f) TypeOf f Is FrmControlFacturasPro)

            ' Leaving (tray menu Salir) asks first; closing the question (not Yes) keeps the panel.
            mensajes = PriviTixComTests.CerrandoMensajes(Sub() panel.tsmnSalir.PerformClick())
            Assert.Contains(mensajes, Function(m) m.Contains("salir de DigiFactIn"))
            Assert.True(panel.Visible)
        End Using
    End Sub
End Class
