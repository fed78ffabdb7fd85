Imports System.Threading
Imports System.Windows.Forms
Imports Xunit
Imports PriviTix
Imports PriviTix.DLLCOM

<Collection("PriviTix")>
Public Class PriviTixTests
    Implements IDisposable

    Private ReadOnly _xdgConfigHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    ''' <summary>The run's user folder comes back after each test (Mono keeps its certificate stores there).</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _xdgConfigHome)
    End Sub

    ''' <summary>
    ''' A fresh user folder (XDG_CONFIG_HOME is where Mono puts %APPDATA%), so each test starts
    ''' without Configuracion.xml.
    ''' </summary>
    Private Shared Sub CarpetaUsuarioNueva()
        Dim carpeta As String = IO.Path.Combine(IO.Path.GetTempPath(), "PriviTixTests_" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(carpeta)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", carpeta)
        CUserFact.m_Configuracion = Nothing
    End Sub

    ''' <summary>Runs accion as a new user whose program starts in a new process (CarpetaUsuarioNueva); then the run's user folder comes back.</summary>
    Friend Shared Sub ComoUsuarioNuevo(accion As Action)
        Dim carpetaDeLaEjecucion As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
        CarpetaUsuarioNueva()
        Try
            accion()
        Finally
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", carpetaDeLaEjecucion)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the action on an STA thread while another thread closes every message box it opens,
    ''' and returns their titles.
    ''' </summary>
    Private Shared Function CerrandoMensajes(accion As Action) As List(Of String)
        Dim titulos As New List(Of String)
        Dim fallo As Exception = Nothing
        Dim hecho As Boolean = False
        Dim cerrador As New Thread(Sub()
                                       While Not hecho
                                           Thread.Sleep(300)
                                           For Each f As Form In FormulariosAbiertos().ToList()
                                               Try
                                                   f.EndInvoke(Publicar(f, Sub()
                                                                               titulos.Add(f.Text)
                                                                               f.Close()
                                                                           End Sub))
                                               Catch
                                               End Try
                                           Next
                                       End While
                                   End Sub) With {.IsBackground = True}
        Dim trabajo As New Thread(Sub()
                                      Try
                                          accion()
                                      Catch ex As Exception
                                          fallo = ex
                                      End Try
                                  End Sub)
        trabajo.SetApartmentState(ApartmentState.STA)
        cerrador.Start()
        trabajo.Start()
        trabajo.Join()
        hecho = True
        If fallo IsNot Nothing Then Throw New Exception("Falló en el hilo STA", fallo)
        Return titulos
    End Function

    <Fact>
    Public Sub NuevoCUserFact_CargaLaConfiguracionYTerminaEnLaNegativaDeLicencia()
        CarpetaUsuarioNueva()
        ' The installation's key with no Modalidad value (none is made): the licence check refuses, as on an install
        ' without a licence; without the key it would stop earlier, at reading the modality.
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\LORVIVEX\DigiFactIn 4").Dispose()
        ' The licence state as at a fresh start (other tests of the collection go behind the check).
        EstadoLicencia.YaComprobado = False
        EstadoLicencia.PermisoEjecutar = False
        Dim usuario As CUserFact = Nothing
        ' The licence check refuses (no licence installed here); its message box is closed.
        CerrandoMensajes(Sub() usuario = New CUserFact())
        Assert.True(IO.File.Exists(IO.Path.Combine(Environment.GetEnvironmentVariable("XDG_CONFIG_HOME"), "Lorvivex", "DigiFactIn 4", "Configuracion.xml")))
        Assert.False(usuario.MostrarFormPanelPrincipal(Nothing))
        Assert.Equal(usuario.CasoExcepcion(8), usuario.UltimaExcepcion)
    End Sub

    <Fact>
    Public Sub CConfiguracion_GuardaYVuelveACargarLasOpciones()
        CarpetaUsuarioNueva()
        Dim cfg As New CConfiguracion()
        Assert.True(IO.Directory.Exists(cfg.Procesadas))
        cfg.ExportarCSV = 1
        cfg.SelladoTiempo = E_TipoSellado.TimeStamping
        cfg.SelladoTiempo = 7
        cfg.GuardarCambios()
        Dim leida As New CConfiguracion()
        Assert.Equal(1, leida.ExportarCSV)
        Assert.Equal(CInt(E_TipoSellado.TimeStamping), leida.SelladoTiempo)
    End Sub

    <Fact>
    Public Sub Almacen_GuardaYLeeProveedoresYCuentas()
        CarpetaUsuarioNueva()
        CUserFact.m_Configuracion = New CConfiguracion()
        Dim proveedores As New ColProveedores
        proveedores.Add(New CProveedor(CEmpresa.Persona.Juridica, CProveedor.Residencia.Residente, "B12345674", "Papelería Sur"))
        M_Utilidades.GuardarProveedores(proveedores)
        Dim cuentas As New ColCuentasExplotacion
        cuentas.Add(New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "A58818501", "Cuenta Norte"))
        M_Utilidades.GuardarCuentasExplotacion(cuentas)

        Assert.Equal("Papelería Sur", M_Utilidades.ObtenerProveedores().Item("B12345674").Nombre)
        Dim cuenta As CCuentaExplotacion = M_Utilidades.ObtenerCuentasExplotacion().Item("A58818501")
        Assert.Equal(CCuentaExplotacion.EPeriodoTributario.Mensual, cuenta.PeriodoTributario)
        Assert.True(M_Utilidades.ChequearSiTieneCuentaExplotacion())
    End Sub

    <Fact>
    Public Sub FrmPanel_SeAbreTrasLaLicenciaConLosBotonesDeSuNivel()
        CarpetaUsuarioNueva()
        CerrandoMensajes(Sub()
                             CUserFact.m_Configuracion = New CConfiguracion()
                             For Each nivel As ENivelLicencia In {ENivelLicencia.Buscador, ENivelLicencia.Completa}
                                 M_Global.NivelLicencia = nivel
                                 Using panel As New FrmPanel()
                                     panel.Show()
                                     Application.DoEvents()
                                     Assert.Equal(nivel > ENivelLicencia.Buscador, panel.CmdProcesarFact.Enabled)
                                     Assert.True(panel.CmdBuscar.Enabled)
                                     panel.Close()
                                 End Using
                             Next
                         End Sub)
    End Sub

    <Fact>
    Public Sub Utilidades_ComprobacionesDeCifYNombreDeArchivo()
        Assert.True(M_Utilidades.Verificar_CIF("B12345674"))
        Assert.False(M_Utilidades.Verificar_CIF("B12345675"))
        Assert.Equal("B12345674", M_Utilidades.LimpiarCaracteresCIF("es b-1234.5674"))
        Assert.False(M_Utilidades.comprobarNombreArchivo("COM1"))
        Assert.True(M_Utilidades.comprobarNombreArchivo("Factura_2024"))
    End Sub

    ''' <summary>
    ''' The job's close of a waiting window (terminarEsperaPlain) can come before the window's own thread has shown it:
    ''' the window then closes as it loads, on its thread, and ShowDialog returns.
    ''' </summary>
    <Fact>
    Public Sub FrmEspera_CerradaAntesDeMostrarseSeCierraEnSuHilo()
        Dim espera As FrmEsperaPlain = Nothing
        Dim construida As New ManualResetEventSlim, cerrada As New ManualResetEventSlim
        Dim fallo As Exception = Nothing
        Dim hilo As New Thread(Sub()
                                   espera = New FrmEsperaPlain
                                   construida.Set()
                                   cerrada.Wait()
                                   Try
                                       espera.ShowDialog()
                                   Catch ex As Exception
                                       fallo = ex
                                   End Try
                               End Sub) With {.IsBackground = True}
        hilo.SetApartmentState(ApartmentState.STA)
        hilo.Start()
        construida.Wait()
        espera.cerrar()
        cerrada.Set()
        Assert.True(hilo.Join(10000))
        Assert.Null(fallo)
        Assert.True(espera.IsDisposed)
    End Sub

    ''' <summary>A chassis number after a colon and before a line break is stored without those delimiters.</summary>
    <Fact>
    Public Sub ExtraerNumBastidor_GuardaElNumeroSinSusDelimitadores()
        Assert.True(M_Global.ExtraerNumBastidor("Bastidor:WVWZZZ1JZ3W386752" & vbCrLf))
        Assert.Equal("WVWZZZ1JZ3W386752", M_Global.BuscarMejorBastidor())
    End Sub

    ''' <summary>A connector's result row without the connector's name is still built.</summary>
    <Fact>
    Public Sub UCEnviadosPlugin_FilaDeUnResultadoSinNombreDeConector()
        Dim doc As New Xml.XmlDocument
        doc.LoadXml("<CONECTOR exito=""0""/>")
        Using fila As New UCEnviadosPlugin(doc.DocumentElement, CType(Nothing, CFactura), False)
            Assert.Equal("No Enviado - ", fila.lbPlugin.Text)
        End Using
    End Sub

    ''' <summary>A destination name with an upper-case extension that already exists gets a new name.</summary>
    <Fact>
    Public Sub GetRutaPdfCertificado_NoDevuelveUnPdfEnMayusculasQueYaExiste()
        Dim carpeta As String = IO.Path.Combine(IO.Path.GetTempPath(), "PriviTixTests_" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(carpeta)
        Dim existente As String = IO.Path.Combine(carpeta, "FACTURA.PDF")
        IO.File.WriteAllText(existente, "")
        Dim ruta As String = New ProcesarArchivoHotFolderHelper().GetRutaPdfCertificado("FC", carpeta, "FACTURA.PDF")
        Assert.NotEqual(existente, ruta)
        Assert.False(IO.File.Exists(ruta))
    End Sub
End Class
