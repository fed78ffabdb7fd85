' Checks the exports of stored data: suppliers and operating accounts are copied from their XML
' files into the SQLite file named by BBDDConfig and read back, and a single invoice is written
' out as CSV, as FacturaE XML and as the plain XML beside its document. Each test prepares its
' folder with Preparar and changes static state of CUserFact, and Dispose then calls Restablecer.
' Both classes therefore share the PriviTix collection, so none of their tests overlaps another
' that touches the same state.
Imports System.IO
Imports PriviTix
Imports PriviTix.DLLCOM
Imports Xunit

''' <summary>
''' Exports of 044: suppliers and accounts from their XML files into the SQLite database that M_SQLite opens.
''' </summary>
<Collection("PriviTix")>
Public Class PriviTixExportTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        Restablecer()
    End Sub

    <Fact>
    Public Sub ExportarABd_CreaLasTablasYLasLeeComoLasDelXml()
        Dim dir = Preparar()
        Dim c = CUserFact.m_Configuracion
        ' Pointing BBDDConfig into the test folder puts the database each test creates inside that
        ' folder.
        c.BBDDConfig = Path.Combine(dir, "bbddDigifactin.db")
        ' The supplier file as GuardarProveedores writes it, with a supplier known by NIF and name only.
        CUserFact.m_Proveedores.Add(New CProveedor(CEmpresa.Persona.Juridica, CProveedor.Residencia.Residente, "B33333333", "Sin Direccion"))
        ' Writing the list back puts the added supplier into the XML file, which is what the
        ' export reads, as the second test's edits to that file show.
        M_Utilidades.GuardarProveedores(CUserFact.m_Proveedores)

        Assert.True(M_SQLite.ExportarProveedoresABd())
        Assert.True(M_SQLite.ExportarCExpABd())

        Dim proveedores = M_SQLite.ObtenerProveedoresBBDD()
        ' The three rows are B11111111 and B22222222, which this test does not add, plus B33333333
        ' added above.
        Assert.Equal(3, proveedores.Count)
        Assert.Equal("Papeleria Sur", proveedores.Item("B11111111").Nombre)
        Assert.Equal(15, proveedores.Item("B22222222").FactPorcentajeRetencion)
        Assert.Equal("dd/MM/yyyy", proveedores.Item("B22222222").FactFormatoFecha)
        Dim cuentas = M_SQLite.ObtenerCuentasExplotacionBBDD()
        ' Concatenating with an empty string turns a Nothing NIF into an empty string, so the
        ' comparison cannot meet a null; the array also fixes the order A00000000 then 99999999R.
        Assert.Equal({"A00000000", "99999999R"}, cuentas.Select(Function(x) x.NIF & "").ToArray())
        Assert.Equal("Madrid", cuentas.Item("A00000000").Ciudad)
    End Sub

    <Fact>
    Public Sub ExportarABd_UnNodoSinAtributoDejaLasFilasQueHabia()
        Dim dir = Preparar()
        Dim c = CUserFact.m_Configuracion
        c.BBDDConfig = Path.Combine(dir, "bbddDigifactin.db")
        ' A first successful run fills both tables with two rows each, the baseline that the
        ' failing runs below must leave in place.
        Assert.True(M_SQLite.ExportarProveedoresABd())
        Assert.True(M_SQLite.ExportarCExpABd())
        ' A first node without its nif makes each rebuild fail after the table's delete.
        File.WriteAllText(c.XMLConfigProveedores, File.ReadAllText(c.XMLConfigProveedores).Replace("<PROVEEDORES>", "<PROVEEDORES><PROVEEDOR nombre=""Sin Nif"" />"))
        File.WriteAllText(c.XMLConfigCuentasExplotacion, File.ReadAllText(c.XMLConfigCuentasExplotacion).Replace("<CUENTASEXPLOTACION>", "<CUENTASEXPLOTACION><CUENTAEXPLOTACION nombre=""Sin Nif"" />"))

        Assert.False(M_SQLite.ExportarProveedoresABd())
        Assert.False(M_SQLite.ExportarCExpABd())

        ' Still two rows each, so the delete that ran before the failure does not stay in effect.
        Assert.Equal(2, M_SQLite.ObtenerProveedoresBBDD().Count)
        Assert.Equal(2, M_SQLite.ObtenerCuentasExplotacionBBDD().Count)
    End Sub
End Class

<Collection("PriviTix")>
Public Class PriviTixExportFacturaTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        Restablecer()
    End Sub

    <Fact>
    Public Sub ExportarCSVYFacturaE_LlevanLosValoresDeLaFactura()
        Dim dir = Preparar()
        Registrar(dir, Cuenta1, 2, "B22222222", "F-2", #3/20/2024#, 250)
        Dim factura As New CFactura(RutaFactura(Cuenta1, #3/20/2024#, "B22222222", "F-2"))

        ' On failure the assertion shows CUserFact.MensajesError as its message.
        Assert.True(factura.ExportarCSV(Path.Combine(dir, "f.csv")), CUserFact.MensajesError)
        Dim csv = File.ReadAllText(Path.Combine(dir, "f.csv"))
        Assert.Contains("Cuenta Explotación NIF;A00000000", csv)
        Assert.Contains("Proveedor Nombre;Juan Perez", csv)
        ' A base of 250 at 21% gives VAT of 52.50; the CSV patterns accept either a comma or a
        ' point as decimal separator, while the FacturaE values below are checked with a point
        ' only.
        Assert.Matches("Base Imponible 21;250[,.]00", csv)
        Assert.Matches("Valor IVA 21;52[,.]50", csv)

        Assert.True(factura.ExportarXMLFacturaE(Path.Combine(dir, "f.xml")))
        Dim fe As New Xml.XmlDocument
        fe.Load(Path.Combine(dir, "f.xml"))
        Assert.Equal("F-2", fe.SelectSingleNode("//Invoice/InvoiceHeader/InvoiceNumber").InnerText)
        Assert.Equal("2024-03-20", fe.SelectSingleNode("//Invoice/InvoiceIssueData/IssueDate").InnerText)
        Assert.Equal("A00000000", fe.SelectSingleNode("//BuyerParty/TaxIdentification/TaxIdentificationNumber").InnerText)
        Assert.Equal("Empresa Uno", fe.SelectSingleNode("//BuyerParty/LegalEntity/CorporateName").InnerText)
        Assert.Equal("Juan Perez", fe.SelectSingleNode("//SellerParty/Individual/Name").InnerText)
        Assert.Equal("250.00", fe.SelectSingleNode("//Invoice/TaxesOutputs/Tax/TaxableBase/TotalAmount").InnerText)
        ' 302.50 is the 250 base plus the 52.50 VAT.
        Assert.Equal("302.50", fe.SelectSingleNode("//InvoiceTotals/InvoiceTotal").InnerText)

        ' With three VAT registers each one goes out on a line of its own.
        factura.RegistrosIva.Add(10, 50, 5)
        factura.RegistrosIva.Add(4, 20, 0.8)
        Assert.True(factura.ExportarXMLFacturaE(Path.Combine(dir, "f3.xml")))
        fe.Load(Path.Combine(dir, "f3.xml"))
        Assert.Equal({"Base Imponible 21", "Base Imponible 10", "Base Imponible 4"}, fe.SelectNodes("//Items/InvoiceLine/ItemDescription").Cast(Of Xml.XmlNode).Select(Function(n) n.InnerText).ToArray())
    End Sub

    <Fact>
    Public Sub ExportarXML_ConConceptosDeFormRecognizerLlevaSusLineasDeDetalle()
        Dim dir = Preparar()
        Registrar(dir, Cuenta1, 2, "B22222222", "F-2", #3/20/2024#, 250)
        Dim factura As New CFactura(RutaFactura(Cuenta1, #3/20/2024#, "B22222222", "F-2"))
        factura.ColLineasDetalle.Add("P-1", #3/20/2024#, "Papel", 2, 125, 2, 52.5, 302.5)
        ' The flag is shared static state, so the Finally resets it even when the export fails,
        ' keeping it out of later tests.
        CUserFact.opcGetConceptosFormRecognition = True
        Try
            Assert.True(factura.ExportarXML(), CUserFact.MensajesError)
        Finally
            CUserFact.opcGetConceptosFormRecognition = False
        End Try
        ' The export is written beside the document, under its name.
        Dim xml As New Xml.XmlDocument
        xml.Load(Path.ChangeExtension(factura.RutaDocumento, ".xml"))
        Assert.Equal("Papel", xml.SelectSingleNode("//FACTURA/LINEADETALLE/DESCRIPCION").InnerText)
    End Sub
End Class
