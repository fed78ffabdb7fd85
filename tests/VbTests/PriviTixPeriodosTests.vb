' Tests the settlement-period features: signing and verifying a period, the period forms' lists,
' CSV export, sending to connectors, ERP import, and the naming of period folders. Each test first
' calls Preparar. It sets shared static state: licence flags, thread culture, XDG_CONFIG_HOME, and
' CUserFact's configuration, accounts and suppliers. Dispose then calls Restablecer after every
' test to put that state back. Registrar writes and indexes invoices before a test signs or lists
' them. Form actions run inside Aceptando, whose background thread answers every modal dialog so
' nothing blocks.
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports PriviTix
Imports PriviTix.DLLCOM
Imports Xunit

''' <summary>
''' Store of 044 made for the period, search and export tests: the configuration with Procesadas in a temporary
''' folder, two accounts, a signing certificate accepted as the options form accepts it, and invoices indexed into
''' their periods as registration indexes them.
''' </summary>
Friend Module AlmacenPriviTix
    ''' <summary>
    ''' Reads from the global account list that Preparar loads from cexp.xml. After Restablecer that
    ''' list is Nothing, so using this before Preparar raises NullReferenceException. In these tests
    ''' this account's periods are single months, e.g. "2024-03".
    ''' </summary>
    Friend ReadOnly Property Cuenta1 As CCuentaExplotacion
        Get
            Return CUserFact.m_CuentasExplotacion.Item("A00000000")
        End Get
    End Property

    ''' <summary>
    ''' The second account in cexp.xml. In these tests its periods are quarters, so an invoice dated
    ''' 9 May 2024 lands in "2024-04--06".
    ''' </summary>
    Friend ReadOnly Property Cuenta2 As CCuentaExplotacion
        Get
            Return CUserFact.m_CuentasExplotacion.Item("99999999R")
        End Get
    End Property

    ''' <summary>
    ''' Runs accion answering every dialog it opens as the user would: 044's own with their accept button, message boxes
    ''' with respuesta, the licence agent's sign-in window with Cancel. Returns the dialogs answered (type name, and the
    ''' text of an error list FrmMensajesError or of a message box).
    ''' </summary>
    Friend Function Aceptando(accion As Action, Optional respuesta As DialogResult = DialogResult.OK) As List(Of String)
        ' Set in the Finally below once accion returns or throws, and polled by the watcher loop
        ' so the watcher stops.
        Dim hecho As Boolean
        ' Filled by the delegates handed to Publicar, one entry per dialog answered, and returned
        ' to the caller.
        Dim errores As New List(Of String)
        ' Watcher loop, every 100 ms: answers modal forms, closes the forms EsperasHuerfanas
        ' returns, and calls Despertar on visible forms. IsBackground keeps a stuck watcher from
        ' holding the test process open.
        Dim hilo As New Thread(Sub()
                                   Do Until hecho
                                       For Each f In FormulariosAbiertos()
                                           ' Only modal forms with a created handle count. The
                                           ' test's own non-modal windows, such as
                                           ' FrmPeriodosLiquidacion, stay open.
                                           If f.Modal AndAlso f.IsHandleCreated Then Publicar(f, Sub()
                                                                                                   ' Checked again inside the delegate, because the
                                                                                                   ' same dialog is seen on every 100 ms pass until it
                                                                                                   ' closes. A dialog that is already disposed or
                                                                                                   ' already has a result is neither recorded nor
                                                                                                   ' answered again.
                                                                                                   If f.IsDisposed OrElse f.DialogResult <> DialogResult.None Then Return
                                                                                                   ' Entry is the type name, ": ", then
                                                                                                   ' FrmMensajesError's TextBox1 text or the private
                                                                                                   ' msgbox_text field. When the form has no such
                                                                                                   ' field, ?. yields Nothing, which concatenates as
                                                                                                   ' empty. An options dialog therefore gives
                                                                                                   ' "FrmOpcEnviaraPlug: ", as the connector test
                                                                                                   ' expects.
                                                                                                   errores.Add(f.GetType().Name & ": " & If(TypeOf f Is FrmMensajesError, CType(f, FrmMensajesError).TextBox1.Text, CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f))))
                                                                                                   ' Dialogs from CUserFact's assembly that have an
                                                                                                   ' accept button are clicked, so their own click
                                                                                                   ' handlers run as for a user.
                                                                                                   If f.AcceptButton IsNot Nothing AndAlso f.GetType().Assembly Is GetType(CUserFact).Assembly Then
                                                                                                       f.AcceptButton.PerformClick()
                                                                                                   Else
                                                                                                       ' Any other dialog gets its DialogResult set
                                                                                                       ' directly, which ends a modal form's ShowDialog.
                                                                                                       ' The licence agent's window always gets Cancel.
                                                                                                       ' Message boxes get respuesta, OK by default.
                                                                                                       f.DialogResult = If(f.GetType().FullName.StartsWith("Lorvivex.LicenseManagementSystem"), DialogResult.Cancel, respuesta)
                                                                                                   End If
                                                                                               End Sub)
                                       Next
                                       For Each f In EsperasHuerfanas()
                                           Publicar(f, AddressOf f.Close)
                                       Next
                                       ' Also the threads of the job's own calls between its windows (FrmEspera.cerrar).
                                       For Each f In FormulariosAbiertos(True).Where(Function(x) x.Visible AndAlso x.IsHandleCreated)
                                           Despertar(f)
                                       Next
                                       ' The poll interval bounds how long a dialog stays open
                                       ' before it is answered.
                                       Thread.Sleep(100)
                                   Loop
                               End Sub) With {.IsBackground = True}
        ' The watcher starts before accion, because a modal dialog opened by accion blocks this
        ' thread until someone answers it.
        hilo.Start()
        Try
            accion()
        Finally
            ' In Finally so the watcher also stops when accion throws, e.g. a failing Assert
            ' inside it.
            hecho = True
        End Try
        Return errores
    End Function

    ''' <summary>
    ''' The arguments of NtnSendToPugBG.exe, started beside the program (IniciarEnvioBG; Mono runs it) for the list file
    ''' lista; the process is ended.
    ''' </summary>
    Friend Function ArgumentosDelEnvioEnSegundoPlano(lista As String) As String()
        ' Full path of the program beside the test binaries. It is matched against whole argument
        ' strings, not substrings.
        Dim programa = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NtnSendToPugBG.exe")
        Dim espera = Stopwatch.StartNew()
        ' Polls for up to 60 seconds, every 100 ms. Returns Nothing if no matching process shows
        ' up in that time.
        Do While espera.Elapsed.TotalSeconds < 60
            For Each p In Process.GetProcesses()
                Dim linea As String() = Nothing
                Try
                    ' /proc/<pid>/cmdline holds the NUL-separated arguments. The trailing NUL is
                    ' trimmed first, so Split leaves no empty last element. A process that exits
                    ' or cannot be read raises IOException, leaves linea Nothing and is skipped.
                    linea = File.ReadAllText("/proc/" & p.Id & "/cmdline").TrimEnd(ChrW(0)).Split(ChrW(0))
                Catch ex As IOException
                End Try
                ' The list file must be the last argument, and the program path must be one
                ' argument, since the runtime that starts it comes first.
                If linea IsNot Nothing AndAlso linea.Last() = lista AndAlso linea.Contains(programa) Then
                    ' Killed so the background sending never actually runs.
                    p.Kill()
                    ' Returns only what follows the program path. For {runtime,
                    ' ...\NtnSendToPugBG.exe, x, lista} the result is {x, lista}.
                    Return linea.Skip(Array.IndexOf(linea, programa) + 1).ToArray()
                End If
            Next
            Thread.Sleep(100)
        Loop
        Return Nothing
    End Function

    ''' <summary>Raises the control's Click, as a click on it does (also where the form keeps it out of sight).</summary>
    Friend Sub Clic(control As Control)
        ' Calls the protected OnClick through reflection, so Click handlers run even where
        ' Button.PerformClick would do nothing because the control can't be selected.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Where the folder connector keeps what it receives today: Documentos\<day> beside the DLL the process loaded (the
    ''' first copy of the connector that a test loaded).
    ''' </summary>
    Friend Function CarpetaRecibidos() As String
        ' First throws InvalidOperationException when no loaded assembly is named ConectorCarpeta,
        ' so call it only after a connector has been loaded.
        Dim conector = AppDomain.CurrentDomain.GetAssemblies().First(Function(a) a.GetName().Name = "ConectorCarpeta")
        ' The day folder uses the current local date. On 5 March 2024 it is
        ' ...\Documentos\2024-03-05.
        Return Path.Combine(Path.GetDirectoryName(conector.Location), "Documentos", Now.ToString("yyyy-MM-dd"))
    End Function

    ''' <summary>
    ''' The thread culture from before Preparar. It stays Nothing until the first Preparar, and in
    ''' that case Restablecer leaves the culture alone.
    ''' </summary>
    Private Cultura As Globalization.CultureInfo
    ''' <summary>
    ''' Captured once, when the module is first used. Restablecer writes it back, and a Nothing
    ''' value removes the variable again.
    ''' </summary>
    Private ReadOnly CarpetaUsuario As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    ''' <summary>Puts back what Preparar set (licence state, culture, configuration and lists), so the other 044 tests meet a fresh start.</summary>
    Friend Sub Restablecer()
        ' The licence goes back to unchecked and not permitted, so a later test doesn't inherit
        ' the granted state.
        EstadoLicencia.YaComprobado = False
        EstadoLicencia.PermisoEjecutar = False
        M_Global.NivelLicencia = Nothing
        M_Global.ControlLicencia = Nothing
        M_Global.nombreProducto = ""
        ' Clearing the lists makes Cuenta1 and Cuenta2 unusable until the next Preparar.
        CUserFact.m_Configuracion = Nothing
        CUserFact.m_CuentasExplotacion = Nothing
        CUserFact.m_Proveedores = Nothing
        CUserFact.m_TiposDocumentos = Nothing
        CUserFact.oGestorPlugins = Nothing
        If Cultura IsNot Nothing Then Thread.CurrentThread.CurrentCulture = Cultura
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", CarpetaUsuario)
    End Sub

    ''' <summary>
    ''' Builds the store and returns its folder. Every test that calls it depends on Dispose calling
    ''' Restablecer afterwards, because all the state it sets is shared and static. The order
    ''' matters: culture and user folder come before the configuration object is built.
    ''' </summary>
    Friend Function Preparar() As String
        ' The state the licence check sets when it grants the licence (the check itself refuses here).
        EstadoLicencia.YaComprobado = True
        EstadoLicencia.PermisoEjecutar = True
        M_Global.NivelLicencia = ENivelLicencia.Completa
        M_Global.ControlLicencia = New ControlLicencias(EnumModalidad.Completa)
        M_Global.nombreProducto = "DigiFactIn"
        ' The culture CUserFact's constructor sets: the store's amounts are written and read with it.
        Cultura = Thread.CurrentThread.CurrentCulture
        ' es-ES uses a decimal comma, which also shapes the numbers Registrar writes into invoice
        ' XML.
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Dim dir = Carpeta()
        ' A new user (XDG_CONFIG_HOME is where Mono puts %APPDATA%): the document types are the ones the program ships.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", dir)
        ' Cleared before CConfiguracion is built, so document types loaded under an earlier test's
        ' user folder aren't kept.
        CUserFact.m_TiposDocumentos = Nothing
        Dim c As New CConfiguracion()
        CUserFact.m_Configuracion = c
        ' Procesadas is the root under which period folders are found, e.g.
        ' Procesadas\99999999R\2024-04--06 in the ERP tests. 0 is asserted as success here and in
        ' the other Cambiar calls.
        Assert.Equal(0, c.CambiarProcesadas(Directory.CreateDirectory(Path.Combine(dir, "Procesadas")).FullName))
        c.SelladoTiempo = 0
        ' Starts with an empty supplier list. Loading it at the next step must come before the
        ' Adds, because Restablecer left m_Proveedores Nothing.
        File.WriteAllText(Path.Combine(dir, "prov.xml"), "<PROVEEDORES/>")
        ' The first account has tipo 1 and periodotributario 0, the second tipo 0 and
        ' periodotributario 1. The tests rely on the first giving monthly folders and the second
        ' quarterly ones.
        File.WriteAllText(Path.Combine(dir, "cexp.xml"), "<CUENTASEXPLOTACION>" &
            "<CUENTAEXPLOTACION tipo=""1"" nif=""A00000000"" nombre=""Empresa Uno"" direccion=""C/ Sol 2"" codpostal=""28001"" ciudad=""Madrid"" provincia=""Madrid"" pais=""ESP - España"" periodotributario=""0"" />" &
            "<CUENTAEXPLOTACION tipo=""0"" nif=""99999999R"" nombre=""Ana Lopez"" direccion=""C/ Luna 3"" codpostal=""8001"" ciudad=""Barcelona"" provincia=""Barcelona"" pais="""" periodotributario=""1"" /></CUENTASEXPLOTACION>")
        ' Loads the empty list into m_Proveedores, so the two Adds below have a list to go into.
        Assert.Equal(0, c.CambiarXMLConfigProveedores(Path.Combine(dir, "prov.xml")))
        ' Two suppliers, in the file as the program writes it.
        CUserFact.m_Proveedores.Add(New CProveedor(CEmpresa.Persona.Juridica, CProveedor.Residencia.Residente, "B11111111", "Papeleria Sur", "C/ Mayor 1", "41001", "Sevilla", "Sevilla") With {.TieneFactReg = True, .FactIvaReducido = 0, .FactIvaSuperReducido = 0})
        CUserFact.m_Proveedores.Add(New CProveedor(CEmpresa.Persona.Fisica, CProveedor.Residencia.Residente, "B22222222", "Juan Perez", "C/ Rio 4", "41002", "Sevilla", "Sevilla", "") With {
            .FactIvaGeneral = 0, .FactIvaSuperReducido = 0, .FactFormatoNumero = "#.##0,00", .FactFormatoFecha = "dd/MM/yyyy", .FactPagTotal = "1", .FiltroOCR = 3, .FactRetencion = 1, .FactPorcentajeRetencion = 15})
        M_Utilidades.GuardarProveedores(CUserFact.m_Proveedores)
        Assert.Equal(0, c.CambiarXMLConfigCuentasExplotacion(Path.Combine(dir, "cexp.xml")))
        ' The certificate file is created in the store folder.
        Dim pfx = CrearPfx(Path.Combine(dir, "firma.pfx"), "")
        ' Assigning the certificate may show dialogs, so it runs in Aceptando. The Assert message
        ' is CUserFact.MensajesError, so a failure shows the program's own error text.
        Aceptando(Sub() Assert.True(c.AsignarCertificado(pfx) = 0, CUserFact.MensajesError))
        Return dir
    End Function

    ''' <summary>Writes the invoice XML that registration leaves beside the document and indexes it in its period.</summary>
    Friend Function Registrar(dir As String, cuenta As CCuentaExplotacion, orden As Integer, nifProveedor As String, numero As String, fecha As Date, base As Double, Optional verificada As Boolean = True) As CPeriodoLiquidacion
        ' Month and year of the invoice date pick the period. The account decides whether it is a
        ' month or a quarter folder.
        Dim periodo As New CPeriodoLiquidacion(cuenta, fecha.Month, fecha.Year)
        ' Path is <period folder>\<supplier NIF>\Factura Certificada\<numero>.xml, and the folders
        ' are created as needed. RutaFactura rebuilds the same path.
        Dim ruta = Path.Combine(Directory.CreateDirectory(Path.Combine(periodo.Directorio, nifProveedor, "Factura Certificada")).FullName, numero & ".xml")
        ' VAT at 21%, rounded to two decimals: base 250 gives 52.5, base 80 gives 16.8.
        Dim iva = Math.Round(base * 0.21, 2)
        ' The PDF sits beside the XML with the same name. Its last write time is the digitization
        ' date the CSV export reports.
        CrearPdf(Path.Combine(Path.GetDirectoryName(ruta), numero & ".pdf"), numero)
        ' Interpolation uses the es-ES culture set by Preparar, so base 250 writes TOTAL as
        ' "302,5" and BASEIMPONIBLE as "250". VERIFICADA is Boolean text ("True" or "False"), and
        ' NUMERO_REGISTRO_IVA is "R" plus orden.
        File.WriteAllText(ruta, $"<DOCUMENTO><CABECERA><RECEPTOR>{cuenta.NIF}</RECEPTOR><PERIODO>{periodo.Fecha}</PERIODO><VERIFICADA>{verificada}</VERIFICADA></CABECERA>" &
                                $"<FACTURA><PDF_FIRMADO>{numero}.pdf</PDF_FIRMADO><ORDEN_RECEPCION>{orden}</ORDEN_RECEPCION><NUMERO_REGISTRO_IVA>R{orden}</NUMERO_REGISTRO_IVA><EMISOR><NIF>{nifProveedor}</NIF></EMISOR>" &
                                $"<FECHA>{fecha:dd/MM/yyyy}</FECHA><NUMEROFACTURA>{numero}</NUMEROFACTURA><TOTAL>{base + iva}</TOTAL><REGISTROIVA><TIPOIVA>21</TIPOIVA><BASEIMPONIBLE>{base}</BASEIMPONIBLE><IMPORTEIVA>{iva}</IMPORTEIVA></REGISTROIVA></FACTURA></DOCUMENTO>")
        Dim doc As New Xml.XmlDocument
        doc.Load(ruta)
        ' Adds the invoice to its period's index. The returned period object lets callers sign or
        ' verify it directly.
        Assert.Equal(0, periodo.indexarFact(doc.DocumentElement, ruta, "Factura Certificada"))
        Return periodo
    End Function

    Friend Function RutaFactura(cuenta As CCuentaExplotacion, fecha As Date, nifProveedor As String, numero As String) As String
        ' Same path as Registrar builds, without writing anything. Used to find each CSV line's
        ' PDF.
        Return Path.Combine(New CPeriodoLiquidacion(cuenta, fecha.Month, fecha.Year).Directorio, nifProveedor, "Factura Certificada", numero & ".xml")
    End Function
End Module

''' <summary>
''' xUnit runs the tests of one collection one at a time. That is required here, because they all
''' share CUserFact's static state and the thread culture.
''' </summary>
<Collection("PriviTix")>
Public Class PriviTixPeriodosTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit disposes the test-class instance after each test, failing ones included, so
    ''' Restablecer runs after every test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Restablecer()
    End Sub

    <Fact>
    Public Sub Firmar_CierraElPeriodoQueVerificaYDejaDeVerificarSiCambiaUnByte()
        Dim dir = Preparar()
        ' March holds F-1 and F-2 and April holds F-3 for the first account. F-4 goes to the
        ' second account's quarter, 2024-04--06.
        Registrar(dir, Cuenta1, 1, "B11111111", "F-1", #3/5/2024#, 100)
        Registrar(dir, Cuenta1, 2, "B22222222", "F-2", #3/20/2024#, 250)
        Registrar(dir, Cuenta1, 3, "B11111111", "F-3", #4/2/2024#, 80)
        Registrar(dir, Cuenta2, 4, "B11111111", "F-4", #5/9/2024#, 40)

        Dim marzo As New CPeriodoLiquidacion(Cuenta1, 3, 2024)
        ' Signing March returns 0. Estado then holds the numeric text of EstadoPeriodo.Verificado,
        ' which is what format "D" produces.
        Assert.Equal(0, marzo.Firmar())
        Assert.Equal(EstadoPeriodo.Verificado.ToString("D"), marzo.Estado)
        Dim cerrado As String = Nothing
        ' RutaDocumentoFirmado fills cerrado by reference with the path of the signed document.
        Assert.Equal(0, marzo.RutaDocumentoFirmado(cerrado))
        ' A new object built from the "3,2024" text verifies from what was written to disk, not
        ' from marzo's in-memory state.
        Assert.True(New CPeriodoLiquidacion(Cuenta1, "3,2024").VerificarFirma())
        ' F-1 and F-2 are now closed, while April's F-3 stays open.
        Assert.Equal(2, marzo.ObtenerFacturasCerradas().Count)
        Assert.Equal(1, New CPeriodoLiquidacion(Cuenta1, 4, 2024).ObtenerFacturasAbiertas().Count)

        ' Changes F-2's base from 250 to 251 in the signed document. "250" is how the Double 250
        ' was written under es-ES.
        File.WriteAllText(cerrado, File.ReadAllText(cerrado).Replace("<BASEIMPONIBLE>250<", "<BASEIMPONIBLE>251<"))
        Assert.False(New CPeriodoLiquidacion(Cuenta1, 3, 2024).VerificarFirma())
    End Sub

    <Fact>
    Public Sub FrmPeriodosLiquidacion_ListaPeriodosAbiertosYCerradosConSuFirma()
        Dim dir = Preparar()
        Registrar(dir, Cuenta1, 1, "B11111111", "F-1", #3/5/2024#, 100)
        Registrar(dir, Cuenta1, 3, "B11111111", "F-3", #4/2/2024#, 80)
        Assert.Equal(0, New CPeriodoLiquidacion(Cuenta1, 3, 2024).Firmar())

        ' Show creates the handles. Choosing the account by its displayed name triggers the load,
        ' and DoEvents lets the queued work run before the grids are read.
        Using f As New FrmPeriodosLiquidacion()
            f.Show()
            f.cmbCuentasExplotacion.SelectedIndex = f.cmbCuentasExplotacion.FindStringExact("Empresa Uno")
            Application.DoEvents()
            ' March is signed, so only April is left among the open periods. The closed grid's
            ' column 2 shows the verification result.
            Assert.Equal({"2024-04"}, f.dgvPeriodos.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray())
            Assert.Equal("2024-03", f.dgvPeriodosCerrados.Rows(0).Cells(0).Value)
            Assert.Equal("Firma Correcta", f.dgvPeriodosCerrados.Rows(0).Cells(2).Value)
        End Using
    End Sub

    <Fact>
    Public Sub FrmPeriodosLiquidacion_ExportaLosTresCsvYGuardaCopiarOMover()
        ' CopiarOMover is saved to this file, so its text is kept and written back in Finally,
        ' whatever the test changes.
        Dim archivo = M_Utilidades.ObtenerArchivoConfiguracion()
        Dim original = File.ReadAllText(archivo)
        Try
            Dim dir = Preparar()
            Dim c = CUserFact.m_Configuracion
            Assert.Equal(0, c.CambiarRutaExportacionCSV(Directory.CreateDirectory(Path.Combine(dir, "csv")).FullName))
            Registrar(dir, Cuenta1, 1, "B11111111", "F-1", #3/5/2024#, 100)
            Registrar(dir, Cuenta1, 2, "B22222222", "F-2", #3/20/2024#, 250)
            Registrar(dir, Cuenta1, 3, "B11111111", "F-3", #4/2/2024#, 80)
            Registrar(dir, Cuenta1, 5, "B22222222", "F-5", #5/7/2024#, 60)
            ' March and May are signed, then F-6 is registered in May. May is then a closed period
            ' with an open invoice and appears in dgvPeriodosSemiCerrados.
            Assert.Equal(0, New CPeriodoLiquidacion(Cuenta1, 3, 2024).Firmar())
            Assert.Equal(0, New CPeriodoLiquidacion(Cuenta1, 5, 2024).Firmar())
            Registrar(dir, Cuenta1, 6, "B22222222", "F-6", #5/9/2024#, 70)

            Using f As New FrmPeriodosLiquidacion()
                f.Show()
                f.cmbCuentasExplotacion.SelectedIndex = f.cmbCuentasExplotacion.FindStringExact("Empresa Uno")
                Application.DoEvents()
                ' Each case is a grid, its export button, and a fragment expected between
                ' semicolons. Closed March exports F-2 as "250.00(21%);52.50": a decimal point and
                ' the rate, despite the es-ES culture.
                For Each caso In {(f.dgvPeriodos, f.btnExportarPeriodosAbiertosCSV, "F-3"), (f.dgvPeriodosCerrados, f.btnExportarPeriodosCerradosCSV, "F-2;250.00(21%);52.50"),
                                  (f.dgvPeriodosSemiCerrados, f.btnExportarPeriodosCerradosConFacturasAbiertasCSV, "F-6")}
                    ' The last column is the row's tick box. Only the first row is exported.
                    caso.Item1.Rows(0).Cells(caso.Item1.Columns.Count - 1).Value = True
                    Aceptando(Sub() Clic(caso.Item2))
                    Assert.Contains(";" & caso.Item3 & ";", File.ReadAllText(Path.Combine(dir, "csv", "ResultadosPeriodos.csv")))
                    ' Each line's digitization date is its own PDF's last write time.
                    For Each l In File.ReadAllLines(Path.Combine(dir, "csv", "ResultadosPeriodos.csv")).Skip(1).Select(Function(x) x.Split(";"c))
                        ' Columns used: l(1) invoice date, l(4) supplier NIF, l(5) number, l(16)
                        ' digitization date. CDate parses the date as dd/MM/yyyy under es-ES, and
                        ' the invariant culture makes the expected separators "/".
                        Assert.Equal(File.GetLastWriteTime(Path.ChangeExtension(RutaFactura(Cuenta1, CDate(l(1)), l(4), l(5)), "pdf")).ToString("dd/MM/yyyy HH:mm", Globalization.CultureInfo.InvariantCulture), l(16))
                    Next
                Next
                ' The last export was semi-closed May, so the file holds May's F-5 and F-6.
                Dim csv = File.ReadAllText(Path.Combine(dir, "csv", "ResultadosPeriodos.csv"))
                Assert.Contains("Empresa Uno;", csv)
                Assert.Contains(";Juan Perez;B22222222;F-5;60.00(21%);12.60;", csv)

                Dim copiar = c.CopiarOMover
                ' The tick is first made to match the saved value, so the click flips it: 0
                ' becomes 1, 1 becomes 0.
                f.tsmnCopiarArchivos.Checked = (copiar = 1)
                f.tsmnCopiarArchivos.PerformClick()
                Assert.Equal(1 - copiar, c.CopiarOMover)
                ' A new CConfiguracion reads the saved file, which shows the change was persisted
                ' and not only held in memory.
                Assert.Equal(1 - copiar, New CConfiguracion().CopiarOMover)
            End Using
        Finally
            File.WriteAllText(archivo, original)
        End Try
    End Sub

    <Fact>
    Public Sub FrmPeriodosLiquidacion_EnviaElPeriodoCerradoALosConectores()
        Dim dir = Preparar()
        Registrar(dir, Cuenta1, 1, "B11111111", "F-1", #3/5/2024#, 100)
        Assert.Equal(0, New CPeriodoLiquidacion(Cuenta1, 3, 2024).Firmar())
        ' The copied connector is loaded into a manager under a fresh unique name, so no sent list
        ' from an earlier run exists.
        Dim conector = FenbeNiaTests.CopiaConector()
        CUserFact.oGestorPlugins = FenbeNiaTests.GestorCargado("Pruebas" & Guid.NewGuid.ToString("N"))
        Assert.Equal(0, CUserFact.oGestorPlugins.AddConector(conector))
        ' Registers a connector user for the first account's NIF, so the signed March period has
        ' somewhere to go.
        Assert.Equal(0, CUserFact.oGestorPlugins.AddUsuarioConector(Cuenta1.NIF, "ana", "dom", "secreto", ""))

        ' The first sending of all (the manager has no sent list yet), with the dialog's default option (only the unsent).
        Using f As New FrmPeriodosLiquidacion()
            f.Show()
            f.cmbCuentasExplotacion.SelectedIndex = f.cmbCuentasExplotacion.FindStringExact("Empresa Uno")
            Application.DoEvents()
            ' The options dialog has no error text, so its entry is just the type name and ": ".
            ' Its accept button keeps the default choice.
            Assert.Contains("FrmOpcEnviaraPlug: ", Aceptando(Sub() Clic(f.btnEnviarPlug)))
            Dim recibidos = CarpetaRecibidos()
            Dim recibido = Function() Directory.Exists(recibidos) AndAlso Directory.GetFiles(recibidos, "PeriodoCerrado*.xml").Any()
            Dim espera = Stopwatch.StartNew()
            ' Waits up to 30 seconds, pumping this thread's messages with DoEvents while the
            ' sending proceeds.
            Do Until recibido() OrElse espera.Elapsed.TotalSeconds > 30
                Application.DoEvents()
                Thread.Sleep(100)
            Loop
            Assert.True(recibido())
            ' The received file is named "PeriodoCerrado.Periodo-" plus the period folder and the
            ' account NIF.
            Assert.Single(Directory.GetFiles(recibidos, "PeriodoCerrado.Periodo-2024-03A00000000.xml"))
            Dim envio = FormulariosAbiertos().OfType(Of FrmEnviaraPlugins)().Single()
            ' EndInvoke on what Publicar returns waits until the sending window has closed, before
            ' Using disposes f.
            envio.EndInvoke(Publicar(envio, Sub() envio.Close()))
        End Using
    End Sub

    <Fact>
    Public Sub Firmar_ReglasDeEstado()
        Dim dir = Preparar()
        Dim abril = Registrar(dir, Cuenta1, 7, "B11111111", "F-7", #4/2/2024#, 80, verificada:=False)
        ' An unverified invoice leaves the period unsigned, and the reason is kept in
        ' UltimaExcepcion.
        Assert.False(abril.VerificarFirma())
        Assert.Equal("El período no ha sido firmado", abril.UltimaExcepcion)
        ' Plain Firmar refuses with 3 because of the unverified invoice. Firmar(True) signs
        ' anyway. A new object for the now-signed period then gets 9.
        Assert.Equal(3, abril.Firmar())
        Assert.Equal(0, abril.Firmar(True))
        Assert.Equal(9, New CPeriodoLiquidacion(Cuenta1, 4, 2024).Firmar(True))
    End Sub

    <Fact>
    Public Sub ObtenerFacturasVerificadas_DejaFueraLaNoVerificadaConRegistroIva()
        Dim dir = Preparar()
        Registrar(dir, Cuenta1, 1, "B11111111", "F-1", #3/5/2024#, 100)
        Registrar(dir, Cuenta1, 2, "B22222222", "F-2", #3/20/2024#, 250, verificada:=False)
        Dim verificadas As New List(Of String)
        ' The callback receives one record per verified invoice, so F-2 with VERIFICADA False is
        ' left out.
        Call New CPeriodoLiquidacion(Cuenta1, 3, 2024).ObtenerFacturasVerificadas(Sub(r) verificadas.Add(r.NumeroDocumento))
        Assert.Equal({"F-1"}, verificadas)
    End Sub

    <Fact>
    Public Sub CFactura_DeUnPeriodoCerradoLeeCadaRegistroIvaConSuBaseYSuCuota()
        Dim dir = Preparar()
        ' GestionPeriodosCerrados 1 is set before CFactura reads the closed document, which holds
        ' a REGISTROSIVA list.
        CUserFact.m_Configuracion.GestionPeriodosCerrados = 1
        Dim ruta = Path.Combine(Directory.CreateDirectory(Path.Combine(dir, "2024-03")).FullName, "PeriodoCerrado.xml")
        File.WriteAllText(ruta, "<CIERRE><RECEPTOR><NIF>A00000000</NIF></RECEPTOR><FACTURAS><FACTURA><ORDEN_RECEPCION>1</ORDEN_RECEPCION><EMISOR><NIF>B11111111</NIF></EMISOR>" &
                                "<FECHA>05/03/2024</FECHA><NUMEROFACTURA>F-1</NUMEROFACTURA><TOTAL>176</TOTAL><REGISTROSIVA><REGISTROIVA><TIPOIVA>21</TIPOIVA><BASEIMPONIBLE>100</BASEIMPONIBLE>" &
                                "<IMPORTEIVA>21</IMPORTEIVA></REGISTROIVA><REGISTROIVA><TIPOIVA>10</TIPOIVA><BASEIMPONIBLE>50</BASEIMPONIBLE><IMPORTEIVA>5</IMPORTEIVA></REGISTROIVA></REGISTROSIVA></FACTURA></FACTURAS></CIERRE>")
        Dim factura As New CFactura(ruta, "Factura Certificada", "F-1")
        ' Each record is Tipo:BaseImponible:IVA, in document order: 21% on 100 gives 21, 10% on 50
        ' gives 5.
        Assert.Equal({"21:100:21", "10:50:5"}, factura.RegistrosIva.Cast(Of CRegistroIva).Select(Function(r) $"{r.Tipo}:{r.BaseImponible}:{r.IVA}").ToArray())
    End Sub

    <Fact>
    Public Sub FrmGestionPeriodosCerrados_ImportaDelErpExportaBorraYFirmaTrasLaLicencia()
        Dim dir = Preparar()
        Dim c = CUserFact.m_Configuracion
        ' NoProcesadas is configured as the parent folder. The PDFs named in pdffirmado sit in its
        ' Factura Certificada subfolder.
        Dim noProcesadas = Directory.CreateDirectory(Path.Combine(dir, "NoProcesadas", "Factura Certificada")).FullName
        Assert.Equal(0, c.CambiarNoProcesadas(Path.GetDirectoryName(noProcesadas)))
        Assert.Equal(0, c.CambiarRutaExportacionCSV(Directory.CreateDirectory(Path.Combine(dir, "csv")).FullName))
        c.GestionPeriodosCerrados = 1
        CrearPdf(Path.Combine(noProcesadas, "E-1.pdf"), "E-1")
        CrearPdf(Path.Combine(noProcesadas, "E-2.pdf"), "E-2")
        Dim erp = Path.Combine(dir, "erp.xml")
        ' Both ERP invoices say periodo 2024-05 for the quarterly account. After import they are
        ' found under 2024-04--06.
        File.WriteAllText(erp, "<FACTURAS><FACTURA periodo=""2024-05"" numerofactura=""E-1"" fecha=""09/05/2024"" total=""121"" numeroregistro=""R1"" baseexenta=""0"" pdffirmado=""E-1.pdf"">" &
                               "<CUENTAEXPLOTACION nif=""99999999R"" /><PROVEEDOR nif=""B11111111"" /><REGISTROSIVA><REGISTROIVA tipo=""21"" iva=""21"" baseimponible=""100"" /></REGISTROSIVA></FACTURA>" &
                               "<FACTURA periodo=""2024-05"" numerofactura=""E-2"" fecha=""20/05/2024"" total=""220"" numeroregistro=""R2"" baseexenta=""0"" pdffirmado=""E-2.pdf"">" &
                               "<CUENTAEXPLOTACION nif=""99999999R"" /><PROVEEDOR nif=""B22222222"" /><REGISTROSIVA><REGISTROIVA tipo=""10"" iva=""20"" baseimponible=""200"" /></REGISTROSIVA></FACTURA></FACTURAS>")

        Dim f As FrmGestionPeriodosCerrados = Nothing
        ' The form's own CUserFact loads the saved configuration; the store's is put back.
        Aceptando(Sub() f = New FrmGestionPeriodosCerrados())
        CUserFact.m_Configuracion = c
        Using f
            Dim importado As Boolean
            Aceptando(Sub() importado = f.ImportarFacturas(erp))
            Assert.True(importado)
            Dim indice = Path.Combine(c.Procesadas, "99999999R", "2024-04--06", "indFacturas.xml")
            Assert.True(File.Exists(indice))
            ' The period index is written by 004's signer, behind its licence check (refused here).
            Dim rutaIndPeriodos = Path.Combine(c.Procesadas, "99999999R", "indPeriodos.xml")
            Assert.False(File.Exists(rutaIndPeriodos))
            Dim indPeriodos As New Xml.XmlDocument
            indPeriodos.LoadXml(Global.PriviTix.My.Resources.ResourceManager.GetString("indPeriodos"))
            Dim facturas As New Xml.XmlDocument
            facturas.Load(indice)
            ' Builds indPeriodos from the resource template for the imported quarter, writing it
            ' to rutaIndPeriodos.
            PruebasPdf.Validado(New GalreTec.SignPdf()).CrearIndPeriodos(indPeriodos, New GalreTec.CCuentaExplotacionSignPDF With {.NIF = "99999999R"}, "2024-04--06", indice, rutaIndPeriodos, facturas, True)
            ' Changing cbSemi makes the form list its periods again, now that indPeriodos exists.
            Aceptando(Sub() f.cbSemi.Checked = Not f.cbSemi.Checked)
            Assert.Equal({"2024-04--06"}, f.dgvPeriodos.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray())
            ' Column 1 holds the period's invoice count: E-1 and E-2.
            Assert.Equal(2, CInt(f.dgvPeriodos.Rows(0).Cells(1).Value))

            Dim marcar = Sub() f.dgvPeriodos.Rows(0).Cells(f.dgvPeriodos.Columns.Count - 1).Value = True
            marcar()
            Aceptando(Sub() Clic(f.btnExportarPeriodosAbiertosCSV))
            Dim csv = File.ReadAllText(Path.Combine(dir, "csv", "ResultadosPeriodos.csv"))
            ' Row layout: date, period, supplier name, NIF, number, base with rate, VAT amount,
            ' empty columns, then total. E-2's amount 20.00 comes from its iva attribute.
            Assert.Contains(vbNewLine & "Ana Lopez;09/05/2024;2024-04--06;Papeleria Sur;B11111111;E-1;100.00(21%);21.00;;;;;;;;121.00;", csv)
            Assert.Contains(vbNewLine & "Ana Lopez;20/05/2024;2024-04--06;Juan Perez;B22222222;E-2;200.00(10%);20.00;;;;;;;;220.00;", csv)
            Assert.Equal(File.GetLastWriteTime(Path.Combine(noProcesadas, "E-1.pdf")).ToString("dd/MM/yyyy HH:mm", Globalization.CultureInfo.InvariantCulture), csv.Split({vbNewLine}, StringSplitOptions.None)(1).Split(";"c)(16))

            marcar()
            ' Signing is refused without a licence. The message is collected from the dialogs, and
            ' no PeriodoCerrado.xml is written.
            Assert.Contains("No tiene licencia", String.Join("", Aceptando(Sub() Clic(f.firmarPeriodo))))
            Assert.False(File.Exists(Path.Combine(c.Procesadas, "99999999R", "2024-04--06", "PeriodoCerrado.xml")))

            marcar()
            Aceptando(Sub() Clic(f.bEliminarPeriodo))
            Assert.False(File.Exists(indice))
            ' After deletion the account's only period reports state "-99" and the grid is empty.
            Assert.Equal("-99", CUserFact.ObtenerPeriodos(Cuenta2).Cast(Of CPeriodoLiquidacion).Single().Estado)
            Assert.Empty(f.dgvPeriodos.Rows)
        End Using
    End Sub

    <Fact>
    Public Sub FrmGestionPeriodosCerrados_ImportaDelErpAlPeriodoDeUnaCuentaMensual()
        Dim dir = Preparar()
        Dim c = CUserFact.m_Configuracion
        Dim noProcesadas = Directory.CreateDirectory(Path.Combine(dir, "NoProcesadas", "Factura Certificada")).FullName
        Assert.Equal(0, c.CambiarNoProcesadas(Path.GetDirectoryName(noProcesadas)))
        CrearPdf(Path.Combine(noProcesadas, "E-1.pdf"), "E-1")
        Dim erp = Path.Combine(dir, "erp.xml")
        File.WriteAllText(erp, "<FACTURAS><FACTURA periodo=""2024-05"" numerofactura=""E-1"" fecha=""09/05/2024"" total=""121"" numeroregistro=""R1"" baseexenta=""0"" pdffirmado=""E-1.pdf"">" &
                               "<CUENTAEXPLOTACION nif=""A00000000"" /><PROVEEDOR nif=""B11111111"" /><REGISTROSIVA><REGISTROIVA tipo=""21"" iva=""21"" baseimponible=""100"" /></REGISTROSIVA></FACTURA></FACTURAS>")
        Dim f As FrmGestionPeriodosCerrados = Nothing
        Aceptando(Sub() f = New FrmGestionPeriodosCerrados())
        CUserFact.m_Configuracion = c
        Using f
            f.cmbCuentasExplotacion.SelectedIndex = f.cmbCuentasExplotacion.FindStringExact("Empresa Uno")
            ' The collected dialog texts become the assertion message, so a failed import shows
            ' why.
            Dim avisos = Aceptando(Sub() Assert.True(f.ImportarFacturas(erp)))
            ' The first account is monthly, so periodo 2024-05 lands in the 2024-05 folder.
            Assert.True(File.Exists(Path.Combine(c.Procesadas, "A00000000", "2024-05", "indFacturas.xml")), String.Join(" ", avisos))
        End Using
    End Sub

    <Fact>
    Public Sub FrmGestionPeriodosCerrados_AvisaDeUnNumeroDeFacturaRepetidoAlImportar()
        Dim dir = Preparar()
        Dim c = CUserFact.m_Configuracion
        Dim noProcesadas = Directory.CreateDirectory(Path.Combine(dir, "NoProcesadas", "Factura Certificada")).FullName
        Assert.Equal(0, c.CambiarNoProcesadas(Path.GetDirectoryName(noProcesadas)))
        ' Writes a PDF and a one-invoice ERP file for the given number and total, and returns the
        ' ERP file's path.
        Dim erp = Function(numero As String, total As Integer)
                      CrearPdf(Path.Combine(noProcesadas, numero & ".pdf"), numero)
                      Dim ruta = Path.Combine(dir, numero & ".xml")
                      File.WriteAllText(ruta, $"<FACTURAS><FACTURA periodo=""2024-05"" numerofactura=""{numero}"" fecha=""09/05/2024"" total=""{total}"" numeroregistro=""R1"" baseexenta=""0"" pdffirmado=""{numero}.pdf"">" &
                                              "<CUENTAEXPLOTACION nif=""99999999R"" /><PROVEEDOR nif=""B11111111"" /><REGISTROSIVA><REGISTROIVA tipo=""21"" iva=""21"" baseimponible=""100"" /></REGISTROSIVA></FACTURA></FACTURAS>")
                      Return ruta
                  End Function
        Dim f As FrmGestionPeriodosCerrados = Nothing
        Aceptando(Sub() f = New FrmGestionPeriodosCerrados())
        CUserFact.m_Configuracion = c
        Using f
            ' First import of E-1 with total 121.
            Aceptando(Sub() Assert.True(f.ImportarFacturas(erp("E-1", 121))))
            Dim carpeta = Path.Combine(c.Procesadas, "99999999R", "2024-04--06")
            ' The period index is written by 004's signer, behind its licence check (refused here).
            Dim indPeriodos As New Xml.XmlDocument
            indPeriodos.LoadXml(Global.PriviTix.My.Resources.ResourceManager.GetString("indPeriodos"))
            Dim facturas As New Xml.XmlDocument
            facturas.Load(Path.Combine(carpeta, "indFacturas.xml"))
            PruebasPdf.Validado(New GalreTec.SignPdf()).CrearIndPeriodos(indPeriodos, New GalreTec.CCuentaExplotacionSignPDF With {.NIF = "99999999R"}, "2024-04--06", Path.Combine(carpeta, "indFacturas.xml"), Path.Combine(c.Procesadas, "99999999R", "indPeriodos.xml"), facturas, True)

            ' The second file repeats the number: the user is asked, and Yes keeps the incoming copy only.
            Assert.Contains("MessageBoxForm: El número de la factura E-1 ya existe en la base de datos. ¿Reemplazar este y todos los datos existentes en esta importación?",
                            Aceptando(Sub() Assert.True(f.ImportarFacturas(erp("E-1", 242)))))
            ' After the repeat, the folder holds a single file whose name begins indFacturas.xml2.
            ' That is the index read here.
            facturas.Load(Directory.GetFiles(carpeta, "indFacturas.xml2*").Single())
            ' Answering Yes leaves one E-1 entry, carrying the incoming total 242.
            Assert.Equal("242", facturas.SelectSingleNode("FACTURAS/FACTURA[@numerofactura='E-1']").Attributes("total").Value)
            Assert.Single(facturas.SelectNodes("FACTURAS/FACTURA[@numerofactura='E-1']").Cast(Of Xml.XmlNode))
        End Using
    End Sub

    <Fact>
    Public Sub PeriodoACarpeta_MesOTrimestreSegunLaCuenta()
        Dim mensual As New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "A00000000", "Empresa Uno")
        Dim trimestral As New CCuentaExplotacion(CEmpresa.Persona.Fisica, CCuentaExplotacion.EPeriodoTributario.Trismestral, "99999999R", "Ana Lopez")
        ' Monthly gives year-month. Quarterly gives the quarter's first and last month: month 6
        ' becomes 2024-04--06, and "12,2024" becomes 2024-10--12.
        Assert.Equal("2024-05", M_Utilidades.PeriodoACarpeta(mensual, 5, 2024))
        Assert.Equal("2024-04--06", M_Utilidades.PeriodoACarpeta(trimestral, 6, 2024))
        Assert.Equal("2024-10--12", M_Utilidades.PeriodoACarpeta(trimestral, "12,2024"))
    End Sub

    <Fact>
    Public Sub FrmPeriodosLiquidacion_SinCuentasAbreConSuAyudaYSinEnvioAPlugins()
        Preparar()
        ' An empty account list, with plugins off. The form is never shown, so its constructor
        ' alone fills the help text and disables sending.
        CUserFact.m_CuentasExplotacion = New ColCuentasExplotacion()
        CUserFact.m_Configuracion.ExtenderPlugins = 0
        Using f As New FrmPeriodosLiquidacion()
            Assert.NotEqual("", f.rtBInfo.Text.Trim())
            Assert.False(f.btnEnviarPlug.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub FrmVerificacionPeriodos_DosCambiosDeCuentaSeguidosListanUnaVezLosPeriodosDeLaUltima()
        Dim dir = Preparar()
        Registrar(dir, Cuenta1, 1, "B11111111", "F-1", #3/5/2024#, 100)
        Assert.Equal(0, New CPeriodoLiquidacion(Cuenta1, 3, 2024).Firmar())
        Using f As New FrmVerificacionPeriodos()
            f.Show()
            ' The second choice comes while the first one's load is still running.
            f.cmbCuentasExplotacion.SelectedItem = f.cmbCuentasExplotacion.Items.Cast(Of ItemEmpresa).Single(Function(i) i.Empresa.NIF = Cuenta2.NIF)
            f.cmbCuentasExplotacion.SelectedItem = f.cmbCuentasExplotacion.Items.Cast(Of ItemEmpresa).Single(Function(i) i.Empresa.NIF = Cuenta1.NIF)
            ' Pumps messages for 4 seconds so both loads finish before the grid is read.
            Dim limite = Date.Now.AddSeconds(4)
            Do While Date.Now < limite
                Application.DoEvents()
                Thread.Sleep(20)
            Loop
            ' Exactly one row: March of the first account, listed once, with no rows duplicated by
            ' the earlier choice.
            Assert.Equal({"2024-03"}, f.dgvPeriodosVerificados.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray())
        End Using
    End Sub
End Class
