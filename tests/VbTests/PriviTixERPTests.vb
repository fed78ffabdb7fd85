' Drives the ERP import and period-signing entry points of CUserFact through their early exits:
' the integer codes returned for an empty path, a missing file, a file with the wrong root element
' and an import whose invoices fail their checks, plus the False results of FirmarPeriodoXML. Each
' test starts from Preparar and sets shared globals such as M_Global.nombreProducto and
' CUserFact.m_Configuracion, which is why the class sits in the PriviTix collection, whose tests
' xUnit runs one at a time.
Imports System.IO
Imports PriviTix
Imports PriviTix.DLLCOM
Imports Xunit

''' <summary>
''' ERP import of 044 (CUserFact.RecuperarDatos*ERP as another program calls it): the checks before the merge.
''' </summary>
<Collection("PriviTix")>
Public Class PriviTixERPTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a fresh instance for each test and disposes it afterwards, so Restablecer runs
    ''' once after every test here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Restablecer()
    End Sub

    <Fact>
    Public Sub RecuperarDatosERP_CodigosDeRutaEsquemaYProducto()
        Dim dir = Preparar()
        Dim uf As CUserFact = Nothing
        Aceptando(Sub() uf = New CUserFact())
        Dim malo = Path.Combine(dir, "malo.xml")
        File.WriteAllText(malo, "<OTRO><FACTURA /></OTRO>")

        ' The codes traced here are 11 for an empty path, 10 for a path with no file behind it,
        ' and 12 for a file whose root is OTRO rather than the expected element.
        Assert.Equal(11, uf.RecuperarDatosDocumentosERP(""))
        Assert.Equal(10, uf.RecuperarDatosDocumentosERP(Path.Combine(dir, "no.xml")))
        Assert.Equal(12, uf.RecuperarDatosDocumentosERP(malo))
        Assert.Equal(11, uf.RecuperarDatosProveedoresERP(""))
        Assert.Equal(12, uf.RecuperarDatosProveedoresERP(malo))
        Assert.Equal(12, uf.RecuperarDatosCuentasExplotacionERP(malo))
        ' Under DigiFactIn.Digitalizar the supplier import returns 0 for the same bad file that
        ' gave 12 above, so the product is checked before the file is read.
        M_Global.nombreProducto = "DigiFactIn.Digitalizar"
        Assert.Equal(0, uf.RecuperarDatosProveedoresERP(malo))
        M_Global.nombreProducto = "DigiFactIn"
    End Sub

    <Fact>
    Public Sub RecuperarDatosDocumentosERP_ControlDeDuplicadosBuscaElPdfJuntoAlXml()
        Dim dir = Preparar()
        Dim c = CUserFact.m_Configuracion
        Dim uf As CUserFact = Nothing
        Aceptando(Sub() uf = New CUserFact())
        ' Puts back the configuration object captured before the constructor ran, so
        ' ControlDuplicados below is set on that same object.
        CUserFact.m_Configuracion = c
        c.ControlDuplicados = M_Constantes.e_Todos
        CrearPdf(Path.Combine(dir, "E-1.pdf"), "E-1")
        Dim erp = Path.Combine(dir, "erp.xml")
        File.WriteAllText(erp, "<FACTURAS><FACTURA periodo=""2024-05"" numerofactura=""E-1"" fecha=""09/05/2024"" total=""121"" numeroregistro=""R1"" pdffirmado=""E-1.pdf"">" &
                               "<CUENTAEXPLOTACION nif=""99999999R"" /><PROVEEDOR nif=""B11111111"" /></FACTURA><FACTURA periodo=""2024-05"" numerofactura=""E-2"" fecha=""10/05/2024"" total=""242"" numeroregistro=""R2"">" &
                               "<CUENTAEXPLOTACION nif=""99999999R"" /><PROVEEDOR nif=""B11111111"" /></FACTURA></FACTURAS>")
        Dim r As Integer
        Aceptando(Sub() r = uf.RecuperarDatosDocumentosERP(erp), DialogResult.No)
        ' Each invoice reaches its own checks: E-1's PDF (beside the XML) is not one the program made, E-2 has none.
        Assert.Equal(16, r)
        ' The relative pdffirmado name is resolved against the XML's own folder, as the full path
        ' in the message shows.
        Assert.Contains("""" & Path.Combine(dir, "E-1.pdf") & """ no ha sido realizado", uf.UltimaExcepcion)
        Assert.Contains("Número: ""E-2""", uf.UltimaExcepcion)

        ' Three invoices on the same PDF: the two earlier copies are dropped, and only the last one meets the checks.
        Dim copia = "<FACTURA periodo=""2024-05"" numerofactura=""E-1"" fecha=""09/05/2024"" total=""121"" numeroregistro=""R1"" pdffirmado=""E-1.pdf""><CUENTAEXPLOTACION nif=""99999999R"" /><PROVEEDOR nif=""B11111111"" /></FACTURA>"
        File.WriteAllText(erp, "<FACTURAS>" & copia & copia & copia & "</FACTURAS>")
        Aceptando(Sub() r = uf.RecuperarDatosDocumentosERP(erp), DialogResult.No)
        Assert.Equal(16, r)
        Assert.Contains("no importados: 1" & vbCrLf, uf.UltimaExcepcion)
    End Sub

    <Fact>
    Public Sub FirmarPeriodoXML_CuentaDesconocidaOtroProductoYLicenciaDelFirmante()
        Dim dir = Preparar()
        Dim c = CUserFact.m_Configuracion
        Dim uf As CUserFact = Nothing
        Aceptando(Sub() uf = New CUserFact())
        CUserFact.m_Configuracion = c
        Dim erp = Text.Encoding.UTF8.GetBytes("<FACTURAS><FACTURA numerofactura=""E-1"" pdffirmado=""E-1.pdf"" /></FACTURAS>")

        ' An unknown NIF gives False, and so does the other product, while Cuenta1 under
        ' DigiFactIn reaches the licence check, whose message comes back from Aceptando.
        Assert.False(uf.FirmarPeriodoXML(erp, "X0000000X", #3/1/2024#))
        M_Global.nombreProducto = "DigiFactIn.Digitalizar"
        Assert.False(uf.FirmarPeriodoXML(erp, Cuenta1.NIF, #3/1/2024#))
        M_Global.nombreProducto = "DigiFactIn"
        Dim firmado As Boolean
        Assert.Contains("No tiene licencia", String.Join("", Aceptando(Sub() firmado = uf.FirmarPeriodoXML(erp, Cuenta1.NIF, #3/1/2024#))))
        Assert.False(firmado)
        ' The refused signing leaves no PeriodoCerrado.xml in the March 2024 period directory of
        ' Cuenta1.
        Assert.False(File.Exists(Path.Combine(New CPeriodoLiquidacion(Cuenta1, 3, 2024).Directorio, "PeriodoCerrado.xml")))
    End Sub
End Class
