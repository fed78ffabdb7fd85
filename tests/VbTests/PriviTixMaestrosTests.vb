' Exercises the editors for document types, suppliers, operating accounts, administrative centres
' and data types by pressing their buttons in code, then reads back what M_Utilidades or the
' collections stored. Every test starts with PrepararSesion and ends with Restablecer in Dispose,
' so the shared static configuration is set around each one. A modal dialog blocks the click that
' opens it, so its answer is always arranged beforehand. Responder handles a known form type. A
' WinForms timer handles message boxes: its Tick runs inside the dialog's message loop and sets
' DialogResult, which closes the box. Modal combines both for editors that must themselves be
' shown modally.
Imports System.IO
Imports PriviTix
Imports PriviTix.DLLCOM
Imports Xunit

''' <summary>
''' Editors of document types, suppliers, accounts and VAT types, driven through their buttons
''' under Xvfb; a modal dialog they open is answered by a timer, as a user would.
''' </summary>
<Collection("PriviTix")>
Public Class PriviTixMaestrosTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit builds a new instance for each test and disposes it afterwards, so Restablecer
        ' runs after every test here, including a failing one.
        PriviTixProcesoTests.Restablecer()
    End Sub

    <Fact>
    Public Sub FrmEdTiposDocumentos_ConSuIconoAnnadeYGuardaUnTipo()
        PriviTixProcesoTests.PrepararSesion()
        ' A random six-character suffix keeps the name unique, so the final Contains cannot be
        ' satisfied by a type left behind by another run.
        Dim tipo = "Ticket " & Guid.NewGuid.ToString("N").Substring(0, 6)
        Using f As New FrmEdTiposDocumentos()
            f.Show()
            ' The icon the configuration names, read from the program's folder, not Windows Forms' default.
            Using otra As New Form()
                Assert.NotSame(otra.Icon, f.Icon)
            End Using
            ' Arranged before Añadir is clicked, because the input box it opens is modal and the
            ' click does not return until the box closes; setting DialogResult to OK is what
            ' closes it.
            PriviTixProcesoTests.Responder(Of TormeNia.FrmInputBox)(Sub(d)
                                                   d.txtEntrada.Text = tipo
                                                   d.DialogResult = DialogResult.OK
                                               End Sub)
            f.btnAnnadir.PerformClick()
            ' The check below reads the types back through M_Utilidades after the form is
            ' disposed, so it sees what was stored rather than the form's own list.
            f.btnGuardar.PerformClick()
        End Using
        Assert.Contains(tipo, M_Utilidades.ObtenerTiposDocumentos(False).Cast(Of CTipoDocumento).Select(Function(t) t.Tipo))
    End Sub

    <Fact>
    Public Sub ColProveedores_UnaListaHechaDeLaColeccionLlevaSusProveedores()
        PriviTixProcesoTests.PrepararSesion()
        Dim provs As New ColProveedores
        provs.Add(New CProveedor(CEmpresa.Persona.Juridica, CEmpresa.Residencia.Residente, PriviTixProcesoTests.NifProveedor, "SUMINISTROS NORTE SL"))
        provs.Add(New CProveedor(CEmpresa.Persona.Juridica, CEmpresa.Residencia.Residente, "A87654323", "PAPELERIA SUR SA"))
        ' Building a List enumerates the collection, so the order asserted next is the order the
        ' collection yields, which here is insertion order.
        Dim lista As New List(Of CProveedor)(provs)
        Assert.Equal({PriviTixProcesoTests.NifProveedor, "A87654323"}, lista.Select(Function(p) p.NIF))
        ' Item is keyed by NIF, as the lookup of the second supplier by its NIF shows.
        Assert.Equal("PAPELERIA SUR SA", provs.Item("A87654323").Nombre)
    End Sub

    <Fact>
    Public Sub TiposDatos_UnTipoCreadoQuitadoYGuardadoNoVuelveAlCargar()
        Dim raiz = PriviTixProcesoTests.PrepararSesion()
        Dim archivo = Path.Combine(raiz, "tiposdatos.xml")
        ' An empty root element gives a data-type file with no entries, so only what this test
        ' adds can be read back.
        File.WriteAllText(archivo, "<TIPOSTIPODATOS/>")
        Assert.Equal(0, CUserFact.m_Configuracion.CambiarXMLConfigTiposDatos(archivo))
        ' The flag is shared static state, so its old value is kept here and put back in Finally
        ' for the other tests of the collection.
        Dim conceptos = CUserFact.opcGetConceptosFormRecognition
        CUserFact.opcGetConceptosFormRecognition = True
        Try
            Dim tipos As New ColTiposDatos
            ' The second argument is the key used by Item and Contains below: the type is found as
            ' "Pedido", not by its first argument.
            tipos.Add("Pedido cliente", "Pedido", CTipoDato.ETipoValor.Cadena, CTipoDato.ETipoComprobacion.NoInterfiere)
            tipos.GuardarTiposDatos()
            ' A new collection is filled from the saved file, which shows the first save reached
            ' it; Remove must return True for the reloaded entry.
            Dim leidos As New ColTiposDatos
            Assert.True(leidos.Remove(leidos.Item("Pedido")))
            leidos.GuardarTiposDatos()
            ' A third, fresh collection loads again, so this checks that the removal was saved and
            ' not only made in memory.
            Assert.False(New ColTiposDatos().Contains("Pedido"))
        Finally
            CUserFact.opcGetConceptosFormRecognition = conceptos
        End Try
    End Sub

    <Fact>
    Public Sub FrmEdProveedores_RegistraDosProveedoresYLosGuarda()
        PriviTixProcesoTests.PrepararSesion()
        ' Saving an empty collection gives the editor no suppliers to start with.
        M_Utilidades.GuardarProveedores(New ColProveedores)
        Using f As New FrmEdProveedores()
            Modal(f, Sub(d)
                         ' With no suppliers stored the form opens in add mode.
                         d.txtNif.Text = PriviTixProcesoTests.NifProveedor
                         d.txtNombre.Text = "SUMINISTROS NORTE SL"
                         ' This click registers the first supplier and the next one starts a blank
                         ' entry, which is why the count below is two and not three.
                         d.btnAnnadir.PerformClick()
                         d.btnAnnadir.PerformClick()
                         d.txtNif.Text = "A87654323"
                         d.txtNombre.Text = "PAPELERIA SUR SA"
                         d.btnAnnadir.PerformClick()
                         d.btnGuardar.PerformClick()
                     End Sub)
        End Using
        Assert.Equal(2, M_Utilidades.ObtenerProveedores().Count)
        Assert.Equal("PAPELERIA SUR SA", M_Utilidades.ProveedorPorNif("A87654323").Nombre)
        Assert.Equal("SUMINISTROS NORTE SL", M_Utilidades.ProveedorPorNif(PriviTixProcesoTests.NifProveedor).Nombre)
    End Sub

    ''' <summary>
    ''' Opens the editor modal, as the program does; rellenar fills it in and presses Guardar once it shows. A question
    ''' asked meanwhile is answered Yes, as by a user who wants the changes kept.
    ''' </summary>
    Private Shared Sub Modal(Of T As Form)(f As T, rellenar As Action(Of T))
        ' A WinForms timer ticks on this thread through the message loop that ShowDialog runs, so
        ' its handler can reach message boxes while the editor is open.
        Dim preguntas As New Timer With {.Interval = 100}
        AddHandler preguntas.Tick, Sub()
                                       ' Message boxes are picked out by type name; setting
                                       ' DialogResult on a modal form closes it.
                                       For Each m In FormulariosAbiertos().Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
                                           m.DialogResult = DialogResult.Yes
                                       Next
                                   End Sub
        ' Started before ShowDialog, which blocks until the editor closes, and stopped right after
        ' so no later message box in the test is answered.
        preguntas.Start()
        PriviTixProcesoTests.Responder(rellenar)
        f.ShowDialog()
        preguntas.Stop()
    End Sub

    <Fact>
    Public Sub FrmEdCuentasExplotacion_RegistraUnaCuentaYLaGuardaUnaVez()
        PriviTixProcesoTests.PrepararSesion()
        ' Several accounts kept (the options' management type 1): the editor lets the user add one.
        CUserFact.m_Configuracion.TipoGestion = 1
        Dim cuentas As New ColCuentasExplotacion
        cuentas.Add(New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "B11111119", "EMPRESA PRUEBA SL"))
        ' One account is stored first, so the editor opens showing it rather than in add mode; the
        ' first Añadir therefore starts a new entry.
        M_Utilidades.GuardarCuentasExplotacion(cuentas)
        Using f As New FrmEdCuentasExplotacion()
            Modal(f, Sub(d)
                         d.btnAnnadir.PerformClick()
                         d.txtNif.Text = "A58818501"
                         d.txtNombre.Text = "CUENTA NORTE SA"
                         d.btnAnnadir.PerformClick()
                         d.btnGuardar.PerformClick()
                     End Sub)
        End Using
        ' The stored order is the existing account followed by the new one; ToArray lets Equal
        ' compare the two sequences element by element.
        Assert.Equal({"B11111119", "A58818501"}, M_Utilidades.ObtenerCuentasExplotacion().Select(Function(c) c.NIF).ToArray())
        Assert.Equal("CUENTA NORTE SA", M_Utilidades.CuentaExplotacionPorNif("A58818501", True).Nombre)
    End Sub

    <Fact>
    Public Sub ChequearSiTieneCuentaExplotacion_PideLaPrimeraCuentaConFrmInicio()
        PriviTixProcesoTests.PrepararSesion()
        M_Utilidades.GuardarCuentasExplotacion(New ColCuentasExplotacion)
        PriviTixProcesoTests.Responder(Of FrmInicio)(Sub(d)
                                    d.txtNombreEmpresa.Text = "EMPRESA PRUEBA SL"
                                    d.txtNifEmpresa.Text = "B11111119"
                                    d.Button1.PerformClick()
                                End Sub)
        ' With no accounts stored, the check opens FrmInicio, which the handler set just before
        ' fills in and submits; the call then returns True and the typed account is stored.
        Assert.True(M_Utilidades.ChequearSiTieneCuentaExplotacion())
        Assert.Equal("EMPRESA PRUEBA SL", M_Utilidades.CuentaExplotacionPorNif("B11111119", True).Nombre)
    End Sub

    <Fact>
    Public Sub FrmEdCentrosAdm_AnnadeUnCentroALaCuentaYLoGuarda()
        PriviTixProcesoTests.PrepararSesion()
        Dim cuentas As New ColCuentasExplotacion
        cuentas.Add(New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "B11111119", "EMPRESA PRUEBA SL"))
        M_Utilidades.GuardarCuentasExplotacion(cuentas)
        Using f As New FrmEdCuentasExplotacion(True)
            f.Show()
            ' With no centres the editor opens in add mode.
            PriviTixProcesoTests.Responder(Of FrmEdCentrosAdm)(Sub(d)
                                                   d.txtCodigo.Text = "C01"
                                                   d.txtNombre.Text = "CENTRAL MADRID"
                                                   d.btnAnnadir.PerformClick()
                                                   d.btnGuardar.PerformClick()
                                               End Sub)
            ' The accounts editor is shown non-modally, so its clicks return at once; only the
            ' centres editor opened here is modal and needs the handler arranged above.
            f.btnCentros.PerformClick()
            f.btnGuardar.PerformClick()
        End Using
        ' Assert.Single fails on zero or several centres and returns the only one, read from the
        ' account as loaded back after Guardar.
        Dim centro = Assert.Single(M_Utilidades.ObtenerCuentasExplotacion().Item("B11111119").Centros)
        Assert.Equal("C01", centro.Codigo)
        Assert.Equal("CENTRAL MADRID", centro.NombreCentro)
    End Sub

    <Fact>
    Public Sub FrmEdProveedores_CuentaBancariaYCambioDeNifConSuDiccionario()
        Dim raiz = PriviTixProcesoTests.PrepararSesion()
        ' The auto-detection folder must already exist for the setting to be accepted, so it is
        ' created first and its full path is passed.
        CUserFact.m_Configuracion.CambiarDirConfigAutoProveedores(Directory.CreateDirectory(Path.Combine(raiz, "AutoProveedores")).FullName)
        Dim provs As New ColProveedores
        provs.Add(New CProveedor(CEmpresa.Persona.Juridica, CEmpresa.Residencia.Residente, PriviTixProcesoTests.NifProveedor, "SUMINISTROS NORTE SL"))
        M_Utilidades.GuardarProveedores(provs)
        ' The phone is learnt for the old NIF, so the check at the end shows that the NIF change
        ' carried it over.
        M_Utilidades.AnnadirADiccionario(EDiccionario.Telefonos, "912345678", PriviTixProcesoTests.NifProveedor)
        ' The account joins the first eight digits, the control digits computed for those parts
        ' and the ten-digit number, so its control digits match its other parts.
        Dim ccc = "20800001" & M_Global.CalcularDigitosControl("2080", "0001", "0000123456") & "0000123456"
        Using f As New FrmEdProveedores()
            f.Show()
            ' FrmCuentas opens modally from btnCCC; the handler types the account and accepts it.
            PriviTixProcesoTests.Responder(Of FrmCuentas)(Sub(d)
                                              d.cmbCuentas.Text = ccc
                                              d.btnAceptar.PerformClick()
                                          End Sub)
            f.btnCCC.PerformClick()
            ' btnNif asks for the new NIF in a modal input box, which is answered here with OK.
            PriviTixProcesoTests.Responder(Of TormeNia.FrmInputBox)(Sub(d)
                                                   d.txtEntrada.Text = "A87654323"
                                                   d.DialogResult = DialogResult.OK
                                               End Sub)
            f.btnNif.PerformClick()
            f.btnGuardar.PerformClick()
        End Using
        Dim guardados = M_Utilidades.ObtenerProveedores()
        ' Item gives Nothing for a NIF no longer stored, so the old key is gone rather than kept
        ' beside the new one.
        Assert.Null(guardados.Item(PriviTixProcesoTests.NifProveedor))
        Dim prov = guardados.Item("A87654323")
        Assert.Equal("SUMINISTROS NORTE SL", prov.Nombre)
        Assert.Equal(ccc, Assert.Single(prov.Cuentas).Cuenta)
        ' The phone learnt for auto-detection follows the supplier to its new NIF.
        Dim telefonos As New Xml.XmlDocument
        M_Utilidades.CargarDicTelefonos(telefonos)
        ' XPath picks the TELEFONO element for the learnt phone, and its nif attribute must now
        ' hold the new NIF.
        Assert.Equal("A87654323", telefonos.SelectSingleNode("//TELEFONO[@telefono='912345678']").Attributes("nif").Value)
    End Sub

    <Fact>
    Public Sub FrmCuentas_UnaCuentaLeidaConSeparadoresSeGuardaEnCifras()
        PriviTixProcesoTests.PrepararSesion()
        Dim prov As New CProveedor(CEmpresa.Persona.Juridica, CEmpresa.Residencia.Residente, PriviTixProcesoTests.NifProveedor, "SUMINISTROS NORTE SL")
        Dim dc = M_Global.CalcularDigitosControl("2080", "0001", "0000123456")
        ' The account is passed with hyphens between its parts; building the form alone, without
        ' showing it, already selects it with the separators stripped.
        Using f As New FrmCuentas(prov, "2080-0001-" & dc & "-0000123456")
            Assert.Equal("20800001" & dc & "0000123456", f.CuentaSeleccionada.Cuenta)
        End Using
        ' The stripped account is also added to the supplier passed in, and it is the only account
        ' there.
        Assert.Equal("20800001" & dc & "0000123456", Assert.Single(prov.Cuentas).Cuenta)
    End Sub

    <Fact>
    Public Sub FrmEdProveedores_AnnadirOtroNoCambiaLaRetencionDelMostrado()
        PriviTixProcesoTests.PrepararSesion()
        Dim provs As New ColProveedores
        Dim norte As New CProveedor(CEmpresa.Persona.Juridica, CEmpresa.Residencia.Residente, PriviTixProcesoTests.NifProveedor, "SUMINISTROS NORTE SL")
        ' Retention values on the supplier that will be shown; the assertions at the end check
        ' that adding another supplier left them as set here.
        norte.FactRetencion = 1
        norte.FactPorcentajeRetencion = 15
        provs.Add(norte)
        M_Utilidades.GuardarProveedores(provs)
        Using f As New FrmEdProveedores()
            Modal(f, Sub(d)
                         ' The stored supplier is shown; Añadir clears the fields for a new one.
                         d.btnAnnadir.PerformClick()
                         d.txtNif.Text = "A87654323"
                         d.txtNombre.Text = "PAPELERIA SUR SA"
                         d.btnAnnadir.PerformClick()
                         d.btnGuardar.PerformClick()
                     End Sub)
        End Using
        Dim guardado = M_Utilidades.ProveedorPorNif(PriviTixProcesoTests.NifProveedor)
        Assert.Equal(1, guardado.FactRetencion)
        Assert.Equal(15, guardado.FactPorcentajeRetencion)
    End Sub

    <Fact>
    Public Sub FrmEdProveedores_CancelarElAltaSinProveedoresYGuardar()
        PriviTixProcesoTests.PrepararSesion()
        M_Utilidades.GuardarProveedores(New ColProveedores)
        Using f As New FrmEdProveedores()
            f.Show()
            ' With no suppliers stored the form opens in add mode; Cancelar leaves it with none.
            f.btnEliminar.PerformClick()
            f.btnGuardar.PerformClick()
        End Using
        Assert.Equal(0, M_Utilidades.ObtenerProveedores().Count)
    End Sub

    <Fact>
    Public Sub FrmEdCuentasExplotacion_UnicaEmpresaRegistraLaPrimeraCuenta()
        PriviTixProcesoTests.PrepararSesion()
        ' One account kept (the options' management type 0) and none stored yet.
        CUserFact.m_Configuracion.TipoGestion = 0
        M_Utilidades.GuardarCuentasExplotacion(New ColCuentasExplotacion)
        Using f As New FrmEdCuentasExplotacion()
            f.Show()
            ' The editor opens in add mode; registering the account saves it.
            f.txtNif.Text = "B11111119"
            f.txtNombre.Text = "EMPRESA PRUEBA SL"
            ' No Guardar is clicked: with management type 0, Añadir alone has to store the account
            ' for the check below to pass.
            f.btnAnnadir.PerformClick()
        End Using
        Assert.Equal({"B11111119"}, M_Utilidades.ObtenerCuentasExplotacion().Select(Function(c) c.NIF).ToArray())
    End Sub

    <Fact>
    Public Sub FrmEdCentrosAdm_UnCentroNuevoLlevaSuNombreTrasEditarOtro()
        PriviTixProcesoTests.PrepararSesion()
        Dim cuenta As New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "B11111119", "EMPRESA PRUEBA SL")
        cuenta.AddCentro(New CCuentaExplotacion.CCentro("CENTRAL MADRID", "C01"))
        Using f As New FrmEdCentrosAdm(cuenta)
            f.Show()
            ' The shown centre's name is edited, then a new centre is added without saving that edit.
            f.txtNombre.Text = "CENTRAL MADRID NORTE"
            f.btnAnnadir.PerformClick()
            f.txtCodigo.Text = "C02"
            f.txtNombre.Text = "SUCURSAL BILBAO"
            f.btnAnnadir.PerformClick()
            ' Single fails unless exactly one centre has code C02; its name must be the one typed
            ' for it, not the edited name of the centre shown before.
            Dim nuevo = f.cmbCentros.Items.Cast(Of CCuentaExplotacion.CCentro).Single(Function(c) c.Codigo = "C02")
            Assert.Equal("SUCURSAL BILBAO", nuevo.NombreCentro)
        End Using
    End Sub

    <Fact>
    Public Sub FrmEdCentrosAdm_LosSinonimosCambiadosSinGuardarSeDeshacen()
        PriviTixProcesoTests.PrepararSesion()
        Dim cuenta As New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "B11111119", "EMPRESA PRUEBA SL")
        Dim centro As New CCuentaExplotacion.CCentro("CENTRAL MADRID", "C01")
        centro.AddSinonimo("MADRID")
        centro.AddSinonimo("SEDE")
        cuenta.AddCentro(centro)
        ' A synonym is removed (Yes), another added, then the form is closed without saving (No).
        Dim respuestas As New Queue(Of DialogResult)({DialogResult.Yes, DialogResult.No})
        Dim preguntas As New Timer With {.Interval = 100}
        AddHandler preguntas.Tick, Sub()
                                       ' Only boxes still at DialogResult.None are answered, so a
                                       ' box answered on one tick but not yet closed does not take
                                       ' a second answer from the queue.
                                       For Each m In FormulariosAbiertos().Where(Function(x) x.GetType().Name = "MessageBoxForm" AndAlso x.DialogResult = DialogResult.None).ToList()
                                           m.DialogResult = respuestas.Dequeue()
                                       Next
                                   End Sub
        preguntas.Start()
        Using f As New FrmEdCentrosAdm(cuenta)
            f.Show()
            f.lstSinonimos.SelectedItem = "MADRID"
            f.btnQuitar.PerformClick()
            PriviTixProcesoTests.Responder(Of TormeNia.FrmInputBox)(Sub(d)
                                                   d.txtEntrada.Text = "CENTRO"
                                                   d.DialogResult = DialogResult.OK
                                               End Sub)
            ' BtnAdd opens the input box answered above, adding CENTRO to the form's working list.
            f.BtnAdd.PerformClick()
            ' Close asks whether to keep the changes; the queued No discards them, so the centre
            ' object's own synonyms must be left as they were.
            f.Close()
        End Using
        preguntas.Stop()
        ' Equal compares order as well: the original two synonyms in their original order, with
        ' MADRID back and CENTRO absent.
        Assert.Equal({"MADRID", "SEDE"}, centro.Sinonimos)
    End Sub

    <Fact>
    Public Sub FrmEdCuentasExplotacion_MuestraLaCuentaSinNifQueSeLePasa()
        PriviTixProcesoTests.PrepararSesion()
        Dim cuentas As New ColCuentasExplotacion
        cuentas.Add(New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "A58818501", "ALFA SUMINISTROS SL"))
        cuentas.Add(New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "B11111119", "ZETA PAPELERIA SA"))
        M_Utilidades.GuardarCuentasExplotacion(cuentas)
        ' An account without its NIF, as the start passes one to be completed.
        Dim sinNif As New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Mensual, "", "MEDIO SERVICIOS SL")
        Using f As New FrmEdCuentasExplotacion(sinNif)
            ' Assert.Same checks identity: the form selects the very object passed, though its NIF
            ' is empty and the stored accounts hold other NIFs.
            Assert.Same(sinNif, f.CuentaSeleccionada)
        End Using
    End Sub

    <Fact>
    Public Sub FrmEdTiposDocumentos_LaFacturaElectronicaNoSeRenombra()
        PriviTixProcesoTests.PrepararSesion()
        Dim tipos As New ColTiposDocumentos
        tipos.Add(New CTipoDocumento("Factura Electrónica"))
        tipos.Add(New CTipoDocumento("Factura"))
        M_Utilidades.GuardarTiposDocumentos(tipos)
        ' The user accepts whatever opens: the refusal, or a rename prompt with a new name.
        Dim respuestas As New Timer With {.Interval = 100}
        AddHandler respuestas.Tick, Sub()
                                        ' Form.Modal is True for forms shown by ShowDialog, so
                                        ' this answers either the refusal message or the rename
                                        ' input box, filling the latter with a new name first.
                                        For Each m In FormulariosAbiertos().Where(Function(x) x.Modal).ToList()
                                            If TypeOf m Is TormeNia.FrmInputBox Then DirectCast(m, TormeNia.FrmInputBox).txtEntrada.Text = "Factura Digital"
                                            m.DialogResult = DialogResult.OK
                                        Next
                                    End Sub
        respuestas.Start()
        Using f As New FrmEdTiposDocumentos()
            f.Show()
            ' The list holds CTipoDocumento objects, so the item is selected by finding the object
            ' whose Tipo matches.
            f.lstBTiposDocumentos.SelectedItem = f.lstBTiposDocumentos.Items.Cast(Of CTipoDocumento).Single(Function(t) t.Tipo = "Factura Electrónica")
            f.btnCambiar.PerformClick()
            f.btnGuardar.PerformClick()
        End Using
        respuestas.Stop()
        ' The stored types still hold the original name, so no rename was applied even though a
        ' new name was offered.
        Assert.Contains("Factura Electrónica", M_Utilidades.ObtenerTiposDocumentos(False).Cast(Of CTipoDocumento).Select(Function(t) t.Tipo))
    End Sub

End Class
