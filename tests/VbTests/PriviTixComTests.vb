' Drives CUserFact the way an outside caller would. It runs against a web API server that each
' test instance starts on a random port from 20000 to 39999, and the server's URL and credentials
' are written into the current user's WebService registry key. The constructor also marks the
' licence check as already run and allowing execution; Dispose stops the server, removes the
' registry values and clears both flags, so each test begins and ends in the same shared state.
' Tests build CUserFact through Crear, which sets a full licence level and closes message boxes.
' CerrandoMensajes and CerrandoVentanas are also used by the configuration tests to keep windows
' from blocking.
Imports System.IO
Imports Xunit
Imports PriviTix
Imports PriviTix.DLLCOM

''' <summary>
''' The calls other programs make on 044's CUserFact: the web API calls against stubs/WebApi (HKCU\Software\LorviVex\WebService
''' points at it) and the hot-folder path; run from behind the licence check (EstadoLicencia as the check leaves it).
''' </summary>
<Collection("PriviTix")>
Public Class PriviTixComTests
    Implements IDisposable

    ''' <summary>
    ''' Registry key that receives the service URL, user and password, and the SIGN value that the
    ''' signing tests add. Dispose opens the same key relative to HKEY_CURRENT_USER to remove them.
    ''' </summary>
    Private Const Clave As String = "HKEY_CURRENT_USER\Software\LorviVex\WebService"
    ''' <summary>
    ''' A new GUID in N format for each instance keeps repeated or parallel runs from sharing files.
    ''' The folder holds the server's storage and every generated PDF and image.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "PriviTixCom" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Its Url is what CUserFact reads back from the registry, and its Carpeta is where uploaded
    ''' files are stored, so tests can check the files there.
    ''' </summary>
    Private ReadOnly _servidor As WebApi.Servidor

    Public Sub New()
        Directory.CreateDirectory(_dir)
        ' Random.Next excludes its upper bound, so the port lies between 20000 and 39999.
        Dim puerto = New Random().Next(20000, 40000)
        _servidor = New WebApi.Servidor(puerto, Path.Combine(_dir, "servidor"), "ana", "secreto")
        _servidor.Iniciar()
        ' These values must be written before any CUserFact is created, because that is where it
        ' finds the service. User and password match the ones the server was started with.
        My.Computer.Registry.SetValue(Clave, "URLSERVICE", _servidor.Url)
        My.Computer.Registry.SetValue(Clave, "USERSERVICE", "ana")
        My.Computer.Registry.SetValue(Clave, "PASSSERVICE", "secreto")
        ' With both flags set, code behind the licence check behaves as if the check had already
        ' run and allowed execution.
        EstadoLicencia.YaComprobado = True
        EstadoLicencia.PermisoEjecutar = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _servidor.Detener()
        ' The key is opened writable. The null-conditional call skips everything when the key is
        ' absent, and passing False makes a missing value no error, so SIGN is removed whether or
        ' not a test set it.
        Using k = My.Computer.Registry.CurrentUser.OpenSubKey("Software\LorviVex\WebService", True)
            For Each v In {"URLSERVICE", "USERSERVICE", "PASSSERVICE", "SIGN"}
                k?.DeleteValue(v, False)
            Next
        End Using
        ' EstadoLicencia is shared by every test in the collection, so the flags go back to their
        ' unset state.
        EstadoLicencia.YaComprobado = False
        EstadoLicencia.PermisoEjecutar = False
    End Sub

    ''' <summary>Runs accion, closing each message box it opens; returns their texts.</summary>
    Friend Shared Function CerrandoMensajes(accion As Action) As List(Of String)
        ' The texts are collected from the timer handler, which runs on this same thread, so the
        ' list needs no lock.
        Dim textos As New List(Of String)
        ' A WinForms Timer ticks through the calling thread's message loop. It therefore only
        ' fires while accion pumps messages, as a modal message box does.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               ' Every 200 ms, each visible form not defined in an xunit assembly
                               ' is recorded and closed. Taking a ToList snapshot first keeps
                               ' closing a form from changing the collection being walked.
                               For Each f As Form In FormulariosAbiertos().Where(Function(x) x.Visible AndAlso Not x.GetType().Assembly.FullName.StartsWith("xunit")).ToList()
                                   ' Each entry is the form's type name, a colon, then the values
                                   ' of its private instance String fields joined by a vertical
                                   ' bar. This captures a box's text without knowing its layout.
                                   textos.Add(f.GetType().Name & ": " & String.Join("|", f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f)))))
                                   f.Close()
                               Next
                           End Sub
        t.Start()
        Try
            accion()
        Finally
            ' Stopping in Finally keeps the timer from closing later windows if accion throws. The
            ' exception still reaches the caller.
            t.Stop()
        End Try
        Return textos
    End Function

    ''' <summary>Runs accion while another thread closes each window that opens (also on the STA threads of the MostrarForm* calls); returns their type names.</summary>
    Friend Shared Function CerrandoVentanas(accion As Action) As List(Of String)
        ' Each window type seen is listed once; the list is written only by the closer thread
        ' while accion runs.
        Dim vistas As New List(Of String)
        Dim hecho As Boolean = False
        ' A separate thread is used rather than a timer, so it also reaches windows running on
        ' other STA threads, whose message loops a timer on this thread never sees. It polls every
        ' 300 ms until hecho is set.
        Dim cerrador As New Threading.Thread(Sub()
                                                 While Not hecho
                                                     Threading.Thread.Sleep(300)
                                                     Try
                                                         For Each f In FormulariosAbiertos().Where(Function(x) x.Visible AndAlso x.IsHandleCreated).ToList()
                                                             SyncLock vistas
                                                                 If Not vistas.Contains(f.GetType().Name) Then vistas.Add(f.GetType().Name)
                                                             End SyncLock
                                                             ' Close is handed to Publicar together with the form
                                                             ' rather than called here, because this thread does
                                                             ' not own the form's handle.
                                                             Publicar(f, AddressOf f.Close)
                                                         Next
                                                     Catch ex As InvalidOperationException ' the list changed meanwhile
                                                     End Try
                                                 End While
                                             End Sub) With {.IsBackground = True}
        cerrador.Start()
        Try
            accion()
        Finally
            ' Setting hecho ends the loop within one sleep even if accion throws. Because the
            ' thread is a background thread, it never holds the process open.
            hecho = True
        End Try
        Return vistas
    End Function

    ''' <summary>
    ''' Writes a PDF with one paragraph per page into the test folder and returns its path. paginas
    ''' sets the page count: the hot-folder test passes 4 and later checks for four pages.
    ''' </summary>
    Private Function CrearPdf(nombre As String, Optional paginas As Integer = 1) As String
        Dim ruta = Path.Combine(_dir, nombre)
        Dim doc As New iTextSharp.text.Document()
        Using fs = File.Create(ruta)
            iTextSharp.text.pdf.PdfWriter.GetInstance(doc, fs)
            doc.Open()
            For i = 1 To paginas
                doc.Add(New iTextSharp.text.Paragraph("Factura, página " & i))
                doc.NewPage()
            Next
            ' The document is closed inside the Using block, so the writer flushes the whole PDF
            ' before the file stream is disposed.
            doc.Close()
        End Using
        Return ruta
    End Function

    <Fact>
    Public Sub LoginYCertificados_DelServicio()
        ' A correct password gives a non-empty token, which the certificates call then accepts. A
        ' wrong password gives an empty string, and an unknown token gives an empty list rather
        ' than an exception.
        Dim token = CUserFact.LoginWebApi(_servidor.Url, "ana", "secreto")
        Assert.NotEqual("", token)
        Dim certificados = CUserFact.CertificatesWebApi(_servidor.Url, "ana", token)
        Assert.Single(certificados)
        Assert.Equal("", CUserFact.LoginWebApi(_servidor.Url, "ana", "otra"))
        Assert.Empty(CUserFact.CertificatesWebApi(_servidor.Url, "ana", "falso"))
    End Sub

    ''' <summary>
    ''' Every test builds CUserFact this way: a full licence level and a licence control from the
    ''' modality reader are set first, because the constructor works with whatever these globals
    ''' hold. The constructor may show message boxes, so it runs inside CerrandoMensajes.
    ''' </summary>
    Private Shared Function Crear(Optional nombre As String = "DigiFactIn") As CUserFact
        M_Global.NivelLicencia = ENivelLicencia.Completa
        M_Global.ControlLicencia = New ControlLicencias(New LectorDeModalidad().ObtenerModalidad())
        Dim cuf As CUserFact = Nothing
        CerrandoMensajes(Sub() cuf = New CUserFact(nombre))
        Return cuf
    End Function

    <Fact>
    Public Sub EnvioWebapiPDF_SubeElArchivoYLoFirmaElServicio()
        Dim cuf = Crear()
        Dim pdf = CrearPdf("FC_12.pdf")
        ' 200 means success. The third argument names the stored file, so it lands as
        ' lote\doc1.pdf under the server folder.
        Assert.Equal(200, cuf.EnvioWebapiPDF(pdf, "lote", "doc1"))
        Assert.True(File.Exists(Path.Combine(_servidor.Carpeta, "lote", "doc1.pdf")))
        ' The same name again: the service refuses it.
        Assert.NotEqual(200, cuf.EnvioWebapiPDF(pdf, "lote", "doc1"))

        ' The second instance is built after SIGN is set, so the value is already in the registry
        ' when that constructor runs.
        My.Computer.Registry.SetValue(Clave, "SIGN", True)
        Dim firmante = Crear()
        ' No document name is passed, so the stored name comes from the file name: FC_12.pdf ends
        ' up as 12.pdf under firmados.
        Assert.Equal(200, firmante.EnvioWebapiPDF(pdf, "firmados"))
        ' A name starting with FC_ gives the server name.
        Dim reader As New iTextSharp.text.pdf.PdfReader(Path.Combine(_servidor.Carpeta, "firmados", "12.pdf"))
        ' The first signature in the stored file must verify, which shows the service signed the
        ' uploaded PDF.
        Assert.True(reader.AcroFields.VerifySignature(reader.AcroFields.GetSignatureNames()(0)).Verify())
        ' Sending the same file again to the same folder returns 1970 instead of 200.
        Assert.Equal(1970, firmante.EnvioWebapiPDF(pdf, "firmados"))
    End Sub

    <Fact>
    Public Sub HotFolder_ElServicioFirmaElPdfAsegurado()
        My.Computer.Registry.SetValue(Clave, "SIGN", True)
        Dim cuf = Crear("DigiFactIn.Digitalizar")
        ' The hot-folder call takes the PDF's bytes, a four-page batch. The fourth argument is
        ' empty here and a single output file is expected; the next test puts a splitting option
        ' in that position. The last argument is unique, so runs cannot collide.
        Dim salida = cuf.ProcesarArchivoHotFolder(File.ReadAllBytes(CrearPdf("lote.pdf", 4)), "<CLAVE_CANAL_SEGURO>", "FC", "", "", 200, "HF_" & Guid.NewGuid.ToString("N") & ".pdf")

        ' UltimaExcepcion is the failure message, so a run that produced no file shows why.
        Assert.True(salida.Count = 1, cuf.UltimaExcepcion)
        Assert.Equal(200, cuf.EnvioWebapiPDF(salida(0), "hotfolder"))
        Dim reader As New iTextSharp.text.pdf.PdfReader(Path.Combine(_servidor.Carpeta, "hotfolder", Path.GetFileName(salida(0))))
        Assert.Equal(4, reader.NumberOfPages)
        Assert.True(reader.AcroFields.VerifySignature(reader.AcroFields.GetSignatureNames()(0)).Verify())
        ' After this run, the hot-folder licence data reads as the two strings False and 0.
        Assert.Equal({"False", "0"}, cuf.GetDataLicenseHotFolder())
    End Sub

    <Fact>
    Public Sub HotFolder_SepararYFirmarAquiPideLicencia()
        Dim cuf = Crear("DigiFactIn.Digitalizar")
        Dim salida As List(Of String) = Nothing
        ' Splitting by page count needs a licence this setup lacks. The call returns an empty list
        ' and records the reason in UltimaExcepcion instead of throwing, and any box it shows is
        ' closed.
        CerrandoMensajes(Sub() salida = cuf.ProcesarArchivoHotFolder(File.ReadAllBytes(CrearPdf("lote.pdf", 4)), "<CLAVE_CANAL_SEGURO>", "FC", "numeropaginas2", "", 200, "HF_lote.pdf"))

        Assert.Empty(salida)
        Assert.Contains("No tiene licencia", cuf.UltimaExcepcion)
        ' Both variables start opposite to the expected results, so the asserts prove that the
        ' calls assigned them.
        Dim firmado As Boolean = True
        Dim convertido As Byte() = {}
        CerrandoMensajes(Sub()
                             ' Local signing and image conversion are refused the same way: one
                             ' returns False, the other Nothing.
                             firmado = cuf.FirmarPdf(CrearPdf("suelto.pdf"), "", Path.Combine(_dir, "suelto_firmado.pdf"), False)
                             convertido = cuf.ConvertirImagenAPdf(CrearImagen(), "png")
                         End Sub)
        Assert.False(firmado)
        Assert.Null(convertido)
    End Sub

    ''' <summary>
    ''' Draws a CODE_128 barcode of codigo into a 600 by 200 PNG named after the code. The barcode
    ''' reader then has a known value to return.
    ''' </summary>
    Private Function CrearImagen(Optional codigo As String = "FAC-2024-0001") As String
        Dim ruta = Path.Combine(_dir, codigo & ".png")
        Dim escritor As New ZXing.BarcodeWriter With {.Format = ZXing.BarcodeFormat.CODE_128, .Options = New ZXing.Common.EncodingOptions With {.Width = 600, .Height = 200}}
        Using bmp = escritor.Write(codigo)
            bmp.Save(ruta, Drawing.Imaging.ImageFormat.Png)
        End Using
        Return ruta
    End Function

    <Fact>
    Public Sub CodigoDeBarras_LicenciaYOpciones_DesdeOtroPrograma()
        Dim cuf = Crear()
        ' Reading the barcode from the PNG's bytes returns exactly the encoded text.
        Assert.Equal("FAC-2024-0001", cuf.SepararDocumentoPorCodigodeBarras(File.ReadAllBytes(CrearImagen())))

        ' The licence JSON reports MaxDocumentos as LimiteDocumentos and the level as Tipo. The
        ' limit goes back to zero afterwards because EstadoLicencia is shared.
        EstadoLicencia.MaxDocumentos = 500
        Dim datos = Newtonsoft.Json.Linq.JObject.Parse(cuf.GetDatosLicencia())
        Assert.Equal(500, CInt(datos("LimiteDocumentos")))
        Assert.Equal(CInt(ENivelLicencia.Completa), CInt(datos("Tipo")))
        EstadoLicencia.MaxDocumentos = 0

        ' MostrarFormOpciones blocks until the options window, run on its own thread, is closed.
        Dim visto As Form = Nothing
        ' The watcher gives up after 30 seconds, so a window that never appears cannot hang the
        ' test. It polls every 200 ms for an FrmOpciones and closes it through Publicar.
        Dim cerrador As New Threading.Thread(Sub()
                                                 Dim limite = Date.Now.AddSeconds(30)
                                                 While visto Is Nothing AndAlso Date.Now < limite
                                                     visto = FormulariosAbiertos().OfType(Of FrmOpciones).FirstOrDefault()
                                                     Threading.Thread.Sleep(200)
                                                 End While
                                                 If visto IsNot Nothing Then Publicar(visto, AddressOf visto.Close)
                                             End Sub)
        cerrador.Start()
        Assert.True(cuf.MostrarFormOpciones(), cuf.UltimaExcepcion)
        ' Joining after the call ensures the watcher has finished, so visto holds its final value
        ' before it is checked.
        cerrador.Join()
        Assert.NotNull(visto)

        ' New conditions asked of the licence service (options, support tab): refused here, nothing to tell.
        Dim mensaje = ""
        Dim obtenida As Boolean = True
        ' ObtenerLicencia is Shared. Its message box is closed, and mensaje is passed by reference
        ' so the assert can see what it set.
        CerrandoMensajes(Sub() obtenida = CUserFact.ObtenerLicencia(mensaje))
        Assert.False(obtenida)
        Assert.Equal("", mensaje)
    End Sub

    <Fact>
    Public Sub LocalizarProveedor_PorSuNifYPorElTelefonoDeSuDiccionarioEnUnProcesoNuevo()
        PriviTixTests.ComoUsuarioNuevo(Sub()
                                           Crear()
                                           Dim cuentas As New ColCuentasExplotacion
                                           ' One account and one supplier are saved, and the phone
                                           ' 912345678 is mapped in the telephone dictionary to
                                           ' that supplier's tax id.
                                           cuentas.Add(New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "A58818501", "Cuenta Norte"))
                                           M_Utilidades.GuardarCuentasExplotacion(cuentas)
                                           Dim proveedores As New ColProveedores
                                           proveedores.Add(New CProveedor(CEmpresa.Persona.Juridica, CProveedor.Residencia.Residente, "B12345674", "Papelería Sur"))
                                           M_Utilidades.GuardarProveedores(proveedores)
                                           M_Utilidades.AnnadirADiccionario(EDiccionario.Telefonos, "912345678", "B12345674")

                                           ' The next start is a new process: nothing of this one is held.
                                           CUserFact.m_Configuracion = Nothing
                                           CUserFact.m_Proveedores = Nothing
                                           CUserFact.m_CuentasExplotacion = Nothing
                                           Dim cuf = Crear()
                                           Dim datos As New BelraFen.clsDatosFacturas
                                           datos.colTelefonos.Add("600000000")
                                           ' An unknown phone finds nothing. Adding the mapped
                                           ' phone to the same data then succeeds, because the
                                           ' dictionary resolves it to B12345674.
                                           Assert.False(cuf.LocalizarProveedor(datos))
                                           datos.colTelefonos.Add("912345678")
                                           Assert.True(cuf.LocalizarProveedor(datos))
                                           Dim porNif As New BelraFen.clsDatosFacturas
                                           ' Data parsed from OCR text that contains a CIF line is
                                           ' found by the tax id alone, with no phone.
                                           porNif.ProcesarResultadoDatosOCR("PAPELERIA SUR" & vbCrLf & "CIF: B12345674" & vbCrLf & "FACTURA F-77")
                                           Assert.True(cuf.LocalizarProveedor(porNif))
                                       End Sub)
    End Sub

    <Fact>
    Public Sub LocalizarProveedor_UnTelefonoDeDosProveedoresNoEligeNinguno()
        PriviTixTests.ComoUsuarioNuevo(Sub()
                                           Crear()
                                           Dim cuentas As New ColCuentasExplotacion
                                           cuentas.Add(New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "A58818501", "Cuenta Norte"))
                                           M_Utilidades.GuardarCuentasExplotacion(cuentas)
                                           Dim proveedores As New ColProveedores
                                           proveedores.Add(New CProveedor(CEmpresa.Persona.Juridica, CProveedor.Residencia.Residente, "B12345674", "Papelería Sur"))
                                           proveedores.Add(New CProveedor(CEmpresa.Persona.Juridica, CProveedor.Residencia.Residente, "A87654323", "Suministros Norte"))
                                           M_Utilidades.GuardarProveedores(proveedores)
                                           M_Utilidades.AnnadirADiccionario(EDiccionario.Telefonos, "912345678", "B12345674")
                                           ' The same phone is mapped to both tax ids.
                                           M_Utilidades.AnnadirADiccionario(EDiccionario.Telefonos, "912345678", "A87654323")
                                           ' The cached configuration, suppliers and accounts are
                                           ' cleared, so the next instance reloads what was just
                                           ' saved.
                                           CUserFact.m_Configuracion = Nothing
                                           CUserFact.m_Proveedores = Nothing
                                           CUserFact.m_CuentasExplotacion = Nothing
                                           Dim datos As New BelraFen.clsDatosFacturas
                                           datos.colTelefonos.Add("912345678")
                                           ' The phone names two suppliers: neither is taken.
                                           Assert.False(Crear().LocalizarProveedor(datos))
                                       End Sub)
    End Sub

    <Fact>
    Public Sub MostrarForm_VentanasSegunNivelYEstado()
        Dim cuf = Crear()
        PriviTixProcesoTests.PrepararSesion()
        Dim cuentas As New ColCuentasExplotacion
        cuentas.Add(New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "A58818501", "Cuenta Norte"))
        M_Utilidades.GuardarCuentasExplotacion(cuentas)
        ' Below the processing level the period windows are refused (14).
        M_Global.NivelLicencia = ENivelLicencia.Buscador
        Assert.True(cuf.MostrarFormVerificarPeriodos())
        Assert.Equal(cuf.CasoExcepcion(14), cuf.UltimaExcepcion)

        M_Global.NivelLicencia = ENivelLicencia.Completa
        Dim abierta As Boolean
        ' Both calls show windows on their own STA threads, which is why CerrandoVentanas is used
        ' rather than the timer helper.
        Dim vistas = CerrandoVentanas(Sub()
                                          abierta = cuf.MostrarFormVerificarPeriodos()
                                          cuf.MostrarFormEditarTiposDocumentos()
                                      End Sub)
        Assert.True(abierta, cuf.UltimaExcepcion)
        Assert.Contains("FrmVerificacionPeriodos", vistas)
        Assert.Contains("FrmEdTiposDocumentos", vistas)

        ' Once the exit was chosen, no window opens (9).
        M_Global.SalirDeDigiFactIn = True
        cuf.MostrarFormEditarProveedores()
        M_Global.SalirDeDigiFactIn = False
        Assert.Equal(cuf.CasoExcepcion(9), cuf.UltimaExcepcion)

        ' The per-seat scan count is kept in the encrypted control file, which cannot be read here (its key is not in the
        ' sources): the count is refused.
        Assert.ThrowsAny(Of Security.Cryptography.CryptographicException)(Function() cuf.incrementarDigitalizaciones(2))
    End Sub

    <Fact>
    Public Sub IncrementarDigitalizaciones_CuentaLosDocumentosDelAnnoParaElArchivoDeControlLite()
        Dim cuf = Crear()
        ' Registered documents of this year (Procesadas\<account>\<year folder>, also in subfolders; the index folder apart) and
        ' those waiting in NoProcesadas.
        Dim anno = Today.Year
        Dim procesadas = Path.Combine(_dir, "Procesadas")
        Dim noProcesadas = Path.Combine(_dir, "NoProcesadas")
        ' Worked from the asserts: 7 digitized are a.tif, b.pdf and otra\d.TIFF from this year,
        ' plus x.tif, y.tiff, w.pdf and Factura\z.tif waiting in NoProcesadas. c.txt, last year's
        ' e.pdf and the index folder's i.pdf are not counted. 3 registered are a.tif, b.pdf and
        ' d.TIFF.
        For Each f In {Path.Combine(procesadas, "A00000000", anno & "-03", "a.tif"), Path.Combine(procesadas, "A00000000", anno & "-03", "b.pdf"),
                       Path.Combine(procesadas, "A00000000", anno & "-03", "c.txt"), Path.Combine(procesadas, "A00000000", anno & "-03", "otra", "d.TIFF"),
                       Path.Combine(procesadas, "A00000000", (anno - 1) & "-12", "e.pdf"), Path.Combine(noProcesadas, "x.tif"), Path.Combine(noProcesadas, "y.tiff"),
                       Path.Combine(noProcesadas, "w.pdf"), Path.Combine(noProcesadas, "Factura", "z.tif"), Path.Combine(procesadas, M_Global.C_DIR_INDX, "i.pdf")}
            Directory.CreateDirectory(Path.GetDirectoryName(f))
            ' Empty files are enough, because only names, extensions and folders enter the counts.
            File.WriteAllBytes(f, {})
        Next
        Dim c As New CConfiguracion()
        ' A fresh configuration becomes CUserFact's and is pointed at both folders. Each Cambiar
        ' call returns 0 on success.
        CUserFact.m_Configuracion = c
        Assert.Equal(0, c.CambiarProcesadas(procesadas))
        Assert.Equal(0, c.CambiarNoProcesadas(noProcesadas))
        ' The state the Lite licence check leaves: a document limit and both control files loaded, with no node for this year yet.
        EstadoLicencia.LimiteDocumentosLite = 100
        EstadoLicencia.MaxDocumentos = 100
        ' Both control documents start the same: not blocked, the database path set to the
        ' processed folder's id, and no ANNO node. The call must therefore create this year's node
        ' in each.
        Dim control = "<CONTROLLITE><BLOQUEADO valor=""0"" /><BASEDATOS ruta=""" & M_Global.ObtenerIDFicheroOCarpeta(procesadas) & """ /><USUARIO id="""" /></CONTROLLITE>"
        M_Global.xmlFicControlLiteLocal = New Xml.XmlDocument()
        M_Global.xmlFicControlLiteLocal.LoadXml(control)
        M_Global.xmlFicControlLiteBD = New Xml.XmlDocument()
        M_Global.xmlFicControlLiteBD.LoadXml(control)
        M_Global.xmlFicControlPorPuesto = Nothing
        Dim local = M_Global.pathFicheroControlLiteLocal()
        ' The real local control file is kept here and restored, or deleted if it did not exist,
        ' in Finally, because the call writes it.
        Dim previo As Byte() = If(File.Exists(local), File.ReadAllBytes(local), Nothing)
        Try
            ' The counts go into the year's node of both control files; then the per-seat control file refuses, as above.
            Assert.ThrowsAny(Of Security.Cryptography.CryptographicException)(Function() cuf.incrementarDigitalizaciones(1))
        Finally
            If previo Is Nothing Then File.Delete(local) Else File.WriteAllBytes(local, previo)
            EstadoLicencia.LimiteDocumentosLite = 0
            EstadoLicencia.MaxDocumentos = 0
        End Try
        ' The in-memory documents are checked after the exception, which shows the counts were
        ' written before the per-seat step failed.
        For Each x In {M_Global.xmlFicControlLiteLocal, M_Global.xmlFicControlLiteBD}
            Dim nodo = x.DocumentElement.SelectSingleNode("ANNO[@num='" & anno & "']")
            Assert.NotNull(nodo)
            Assert.Equal({"7", "3"}, {nodo.Attributes("docdigitalizados").Value, nodo.Attributes("docregistrados").Value})
        Next
    End Sub
End Class
