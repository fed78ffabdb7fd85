' Imports a batch of invoices or expense notes exported by an ERP from an XML file into
' DigiFactIn's processed-documents store, returning a numeric status code and leaving any error
' text in m_UltimaExcepcion. RecuperarDatosDocumentosERP first runs licence and input checks, then
' validates the file against the RecuperarFacturas schema, falling back to a lenient text read
' when only ValidarContraEsquema_String accepts it. After a confirmation dialog it deletes the
' open documents of every open period of each operating account named in the file, optionally
' backing them up. It then imports each FACTURA node, either updating a certified document located
' through its index number or PDF hash, or updating or registering one found by search. Operating
' accounts and suppliers changed along the way are saved once at the end, and on any failure the
' cleanup queued during the import is carried out.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Linq
Imports LorroRa
Imports GartaRia
Imports PrisaRo.PrisaRoClass
Imports DigiFactIn.DatosAInterpretar
Imports RalraNix
Imports System.Windows.Forms
Imports System.Security.Cryptography
Imports iTextSharp.text.pdf
Imports Newtonsoft.Json
Imports RestSharp
Imports ObneRel
Imports garlaVik

Namespace DLLCOM

    Partial Public Class CUserFact


#Region "Interfaz con ERP"

        ''' <summary>
        ''' Status codes: 0 on success, 8 when blocked by licence, 9 when the program is exiting, 10
        ''' for a missing file, 11 for an empty path, 12 for a schema failure, 16 when at least one
        ''' invoice failed, 17 when the file has no FACTURA nodes, 99 when the user cancels, and 500
        ''' for any exception escaping the import. m_UltimaExcepcion is set for every non-zero code
        ''' except 99. Per-invoice messages accumulate in the MensajesError field, which is cleared
        ''' only on the error path.
        ''' </summary>
        Public Function RecuperarDatosDocumentosERP(ArchivoXML As String) As Integer Implements _CUserFact.RecuperarDatosDocumentosERP
            ' A product other than DigiFactIn is rejected, yet the return value is 0, the same as
            ' success, so callers can tell these apart only through m_UltimaExcepcion.
            If nombreProducto <> "DigiFactIn" Then
                m_UltimaExcepcion = Excepciones(14)
                Return 0
            End If
            ' The lock flag is consulted only for licences with a document limit above zero; with
            ' a limit of 0 the LiteBloqueada check is skipped.
            If EstadoLicencia.MaxDocumentos > 0 Then
                If LiteBloqueada Then
                    m_UltimaExcepcion = "No se han podido recuperar los datos, DigiFactIn está bloqueado"
                    Return 8
                End If
            End If
            ' Per-seat control applies only when the licence requires reporting program state;
            ' both licence blocks return code 8 with the same message.
            If EstadoLicencia.DeboInformarEstadoPrograma Then
                If ControlPorPuestoBloqueado Then
                    m_UltimaExcepcion = "No se han podido recuperar los datos, DigiFactIn está bloqueado"
                    Return 8
                End If
            End If
            ' Checked once, before the file is touched; setting SalirDeDigiFactIn later does not
            ' interrupt an import already in progress.
            If SalirDeDigiFactIn = True Then
                m_UltimaExcepcion = Excepciones(9)
                Return 9
            End If

            ' The path checks run in this order: an empty or Nothing path gives 11 before
            ' File.Exists is tried, and a missing file gives 10.
            If String.IsNullOrEmpty(ArchivoXML) Then
                m_UltimaExcepcion = Excepciones(11)
                Return 11
            End If

            If File.Exists(ArchivoXML) = False Then
                m_UltimaExcepcion = Excepciones(10)
                Return 10
            End If

            Dim LegadoXML As Boolean = False
            ' Strict validation is tried first; if it fails, ValidarContraEsquema_String is tried
            ' and a pass there marks the file as legacy, which changes how it is loaded below.
            ' Only a file failing both returns 12.
            If ValidarContraEsquema(ArchivoXML, My.Resources.RecuperarFacturas) = False Then
                LegadoXML = True
                If ValidarContraEsquema_String(ArchivoXML, My.Resources.RecuperarFacturas) = False Then
                    m_UltimaExcepcion = Excepciones(12)
                    Return 12
                End If
            End If
            Try
                Dim doc As New XmlDocument
                If LegadoXML Then
                    Dim auxStr As String
                    Dim fstemp As Stream = New FileStream(ArchivoXML, FileMode.Open)
                    ' VB array bounds are inclusive, so the buffer holds one byte more than the
                    ' file; that extra byte stays zero and is removed by the trimming loop below.
                    ' Example: a 100-byte file gives a 101-byte array whose last element decodes
                    ' to a NUL character.
                    Dim temp As Byte() = New Byte(CInt(fstemp.Length)) {}
                    Try
                        fstemp.Read(temp, 0, temp.Length)
                        If temp.Length > 0 Then
                            auxStr = Encoding.Default.GetString(temp)
                            ' Legacy files are decoded with the system default code page, and
                            ' every ampersand becomes an underscore so bare ampersands in ERP data
                            ' do not stop LoadXml; this also turns entity references such as &amp;
                            ' into plain text.
                            auxStr = auxStr.Replace("&", "_")
                            ' Drops trailing characters until the text ends with '>', removing the
                            ' padding byte and any trailing line break; a text with no '>' at all
                            ' shrinks to empty.
                            While auxStr.Length > 0 AndAlso auxStr(auxStr.Length - 1) <> ">"
                                auxStr = auxStr.Substring(0, auxStr.Length - 1)
                            End While
                        End If
                    Catch ex As Exception
                        Log(ex.ToString)
                    Finally
                        fstemp.Close()
                    End Try
                    ' A read error above is only logged; loading continues with whatever auxStr
                    ' holds, and any resulting XML error reaches the outer Catch and returns 500.
                    doc.LoadXml(auxStr)
                Else
                    doc.Load(ArchivoXML)
                End If
                ' Despite its name, this collection holds the NumOrden of each document modified
                ' or registered in this run, keyed by that value; a later FACTURA resolving
                ' through its index to the same document is rejected as a duplicate.
                Dim ColCuentasExplotacionModificadas As New Microsoft.VisualBasic.Collection()
                Dim cuentaErrores As Integer = 0
                Dim DocModificados As New List(Of String)
                Dim DocErrores As New List(Of String)
                ' Only direct FACTURA children of the root element are processed; a file without
                ' any goes to the Else branch and returns 17.
                Dim nodosFactura As XmlNodeList = doc.DocumentElement.SelectNodes("FACTURA")
                If nodosFactura IsNot Nothing AndAlso nodosFactura.Count > 0 Then
                    ' Inicio proceso eliminar
                    If m_CuentasExplotacion Is Nothing Then
                        ' The account and supplier caches are loaded only when still Nothing and
                        ' kept in the instance fields, so later calls reuse them together with the
                        ' changes made below.
                        m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                    End If
                    If m_Proveedores Is Nothing Then
                        m_Proveedores = M_Utilidades.ObtenerProveedores()
                    End If

                    ' Refactorización del proceso de borrado, para que borre también las notas, indices, etc...
                    terminarEsperaPlain()

                    ' The wait dialog is closed first so the question is not hidden behind it. Yes
                    ' and No both go on to delete the open-period documents and differ only in
                    ' whether backups are made; Cancel stops before anything is deleted.
                    Dim seleccion As DialogResult = MessageBox.Show("Va a borrar todas las facturas de periodos no cerrados, ¿Desea realizar una copia de seguridad?", My.Resources.ResourceManager.GetString("C_APPLICATION_NAME"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, MessageBoxOptions.ServiceNotification)

                    If seleccion = DialogResult.Cancel Then
                        MessageBox.Show("Importación cancelada por el usuario.")
                        ' Returned before ComenzarEsperaPlain runs, so no wait dialog is left
                        ' open; m_UltimaExcepcion is not set for this code.
                        Return 99 ' Devolver un código especial para cancelado
                    End If

                    ComenzarEsperaPlain("Importando facturas...")

                    Dim hacerCopiaSeguridad As Boolean = (seleccion = DialogResult.Yes)

                    ' Each operating account referenced by any FACTURA is listed once, in order of
                    ' first appearance; only these accounts have their open periods cleared.
                    Dim ColCuentasExplotacionBorrar As New List(Of CCuentaExplotacion)
                    For Each factura As XmlNode In nodosFactura
                        Dim cuenta = factura("CUENTAEXPLOTACION").Attributes("nif").Value
                        Dim cuentaExp = m_CuentasExplotacion.Item(cuenta)
                        If ColCuentasExplotacionBorrar.Contains(cuentaExp) = False Then
                            ColCuentasExplotacionBorrar.Add(cuentaExp)
                        End If
                    Next

                    For Each CuentaExplotacion As CCuentaExplotacion In ColCuentasExplotacionBorrar
                        ' Deletion finishes before any invoice is imported, so documents removed
                        ' here stay removed even when the import that follows fails or returns 16.
                        Dim PeriodosAbiertos As ColPeriodosLiquidacion = Me.ObtenerPeriodosAbiertos(CuentaExplotacion)

                        ' The nested Try blocks isolate failures: an error on one document, period
                        ' or account is swallowed and the loop moves on to the next.
                        Try
                            For Each PeriodoAbierto As CPeriodoLiquidacion In PeriodosAbiertos
                                Dim ResultadosAbiertos As ColResultados = PeriodoAbierto.ObtenerFacturasAbiertas
                                Try
                                    ' Ahora hay que guartdar ADEMÁS el directorio !!!!
                                    ' Y copiar el contenido del directorio del período a la carpeta de backup
                                    ' para asegurar que se está haciendo, me aseguro con un try
                                    If hacerCopiaSeguridad Then
                                        Dim tipodoc As String = "indFacturas.xml"
                                        Dim facturasONotasR = C_FacturaCertificada
                                        If m_Configuracion.FacturasONotas = 0 Then
                                            tipodoc = "indNotas.xml"
                                            facturasONotasR = "Nota de Gasto Certificada"
                                        End If
                                        Try
                                            ' The backup folder is named after the period
                                            ' directory's path relative to Procesadas, which
                                            ' relies on Directorio starting with that prefix; if
                                            ' Substring or the copy throws, the error is logged
                                            ' and the period's documents are still deleted.
                                            Dim AuxString = PeriodoAbierto.Directorio.Substring(m_Configuracion.Procesadas.Length)

                                            If Not Directory.Exists(IO.Path.Combine(m_Configuracion.Procesadas, "backup", AuxString)) Then
                                                Directory.CreateDirectory(IO.Path.Combine(m_Configuracion.Procesadas, "backup", AuxString))
                                            End If

                                            ' The period directory is copied into backup under the
                                            ' account and the period date text, before any of its
                                            ' documents is deleted below.
                                            DirectoryCopy(PeriodoAbierto.Directorio, IO.Path.Combine(m_Configuracion.Procesadas, "backup", PeriodoAbierto.CuentaExplotacion, PeriodoAbierto.Fecha.ToString), True)
                                        Catch ex2 As Exception
                                            Log(ex2.ToString)
                                        End Try
                                    End If

                                    For Each Resultado As CResultado In ResultadosAbiertos
                                        Try
                                            ' The user's backup choice is passed to each document
                                            ' before EliminarDocumento runs; a positive return
                                            ' value is only logged, and deletion continues with
                                            ' the next document.
                                            Resultado.HacerCopiaSeguridad = hacerCopiaSeguridad
                                            If Resultado.EliminarDocumento(False) > 0 Then
                                                Log(Resultado.UltimaExcepcion)
                                            End If
                                        Catch ex As Exception

                                        End Try
                                    Next
                                Catch ex As Exception

                                End Try
                            Next
                        Catch ex As Exception

                        End Try
                    Next

                    ' Fin proceso eliminar
                    Dim guardarCuentasExplotadas As Boolean = False
                    Dim guardarproveedores As Boolean = False
                    ' Only with duplicate control set to e_Todos are FACTURA nodes that point to
                    ' PDFs with the same content reduced to one before importing.
                    If m_Configuracion.ControlDuplicados = M_Constantes.e_Todos Then
                        Dim i As Integer = 0
                        Dim PdfFirmados As New List(Of String)
                        ' PdfFirmados is kept parallel to nodosFactura, one entry per index and an
                        ' empty string when there is no PDF, so a position found in the list is
                        ' also the index of that invoice's node.
                        For i = 0 To nodosFactura.Count - 1
                            ' The PDF is looked for as the import below looks for it: a path without a drive is
                            ' taken from the import file's folder. An invoice without a PDF file gets no hash.
                            Dim hashPdf As String = ""
                            Dim rutaPdf As String = If(nodosFactura(i).Attributes("pdffirmado") Is Nothing, "", nodosFactura(i).Attributes("pdffirmado").Value.Replace("/", "\"))
                            If rutaPdf <> "" AndAlso Not rutaPdf.Contains(":\") Then rutaPdf = IO.Path.Combine(IO.Path.GetDirectoryName(ArchivoXML), rutaPdf.TrimStart("\"c))
                            If File.Exists(rutaPdf) Then hashPdf = CalcularValoresHash.HashArchivo_Str(rutaPdf, CalcularValoresHash.Algorithm.SHA1)
                            ' Example: with invoices 0, 1 and 2 where 0 and 2 name PDFs with the
                            ' same hash, at i = 2 FindLastIndex returns 0 and node 0 is removed
                            ' while node 2 is imported. Empty hashes never match because of the
                            ' first test.
                            If hashPdf <> "" AndAlso PdfFirmados.Contains(hashPdf) Then
                                ' Lo borro: the previous copy leaves the document, so only the last one is imported
                                Dim duplicado As XmlNode = nodosFactura(PdfFirmados.FindLastIndex(Function(h) h = hashPdf))
                                duplicado.ParentNode.RemoveChild(duplicado)
                            End If
                            ' Added for every index, including the surviving duplicate, so a later
                            ' copy of the same hash removes this one and only the last copy
                            ' remains.
                            PdfFirmados.Add(hashPdf)
                        Next
                        ' Reselected so the import loop sees only the nodes still attached to the
                        ' document.
                        nodosFactura = doc.DocumentElement.SelectNodes("FACTURA")
                    End If
                    ' Each FACTURA is handled inside its own Try; any exception escaping the inner
                    ' steps counts one error and the loop continues with the next node.
                    For Each factura As XmlNode In nodosFactura
                        Try
                            Dim proveedor As CProveedor
                            Dim cuentaexp As CCuentaExplotacion
                            Dim cuenta As String = ""
                            Try
                                ' If the node or its nif attribute is missing, the error is
                                ' swallowed and cuenta stays empty instead of aborting the invoice
                                ' at this point.
                                cuenta = factura("CUENTAEXPLOTACION").Attributes("nif").Value
                            Catch

                            End Try
                            ' cuentas explotadas
                            If m_CuentasExplotacion.Contains(cuenta) Then
                                ' For a known account, only address, postcode, province and city
                                ' that are still empty are filled from the XML; existing values
                                ' are never overwritten, and any change marks the accounts for
                                ' saving at the end.
                                cuentaexp = m_CuentasExplotacion.Item(cuenta)
                                If String.IsNullOrEmpty(cuentaexp.Direccion) Then
                                    If Not factura("CUENTAEXPLOTACION").Attributes("direccion") Is Nothing AndAlso
                                        Not String.IsNullOrEmpty(factura("CUENTAEXPLOTACION").Attributes("direccion").Value) Then
                                        cuentaexp.Direccion = factura("CUENTAEXPLOTACION").Attributes("direccion").Value
                                        guardarCuentasExplotadas = True
                                    End If
                                End If
                                If String.IsNullOrEmpty(cuentaexp.codPostal) Then
                                    If Not factura("CUENTAEXPLOTACION").Attributes("codpostal") Is Nothing AndAlso
                                       Not String.IsNullOrEmpty(factura("CUENTAEXPLOTACION").Attributes("codpostal").Value) Then
                                        cuentaexp.codPostal = factura("CUENTAEXPLOTACION").Attributes("codpostal").Value
                                        guardarCuentasExplotadas = True
                                    End If
                                End If
                                If String.IsNullOrEmpty(cuentaexp.Provincia) Then
                                    If Not factura("CUENTAEXPLOTACION").Attributes("provincia") Is Nothing AndAlso
                                       Not String.IsNullOrEmpty(factura("CUENTAEXPLOTACION").Attributes("provincia").Value) Then
                                        cuentaexp.Provincia = factura("CUENTAEXPLOTACION").Attributes("provincia").Value
                                        guardarCuentasExplotadas = True
                                    End If
                                End If
                                If String.IsNullOrEmpty(cuentaexp.Ciudad) Then
                                    If Not factura("CUENTAEXPLOTACION").Attributes("ciudad") Is Nothing AndAlso
                                       Not String.IsNullOrEmpty(factura("CUENTAEXPLOTACION").Attributes("ciudad").Value) Then
                                        cuentaexp.Ciudad = factura("CUENTAEXPLOTACION").Attributes("ciudad").Value
                                        guardarCuentasExplotadas = True
                                    End If
                                End If

                            Else
                                cuentaexp = New CCuentaExplotacion(factura("CUENTAEXPLOTACION"))
                                ' A new account's tax period is taken from the invoice's periodo:
                                ' a value containing '--' makes it quarterly, anything else
                                ' monthly. A missing periodo attribute throws and the invoice is
                                ' counted as an error.
                                If factura.Attributes("periodo").Value.Contains("--") = True Then
                                    cuentaexp.PeriodoTributario = CCuentaExplotacion.EPeriodoTributario.Trismestral
                                Else
                                    cuentaexp.PeriodoTributario = CCuentaExplotacion.EPeriodoTributario.Mensual
                                End If
                                m_CuentasExplotacion.Add(cuentaexp)
                                guardarCuentasExplotadas = True
                            End If

                            ' proveedores
                            Try
                                ' The same variable is reused for the supplier NIF; if this read
                                ' throws, cuenta keeps the value it had from the account step.
                                cuenta = factura("PROVEEDOR").Attributes("nif").Value
                            Catch

                            End Try

                            ' Suppliers follow the same rule as accounts: a known supplier gets
                            ' only its empty address fields filled, an unknown one is created from
                            ' the node and added, and either change flags the supplier list for
                            ' saving.
                            If m_Proveedores.Contains(cuenta) Then
                                proveedor = m_Proveedores.Item(cuenta)
                                If String.IsNullOrEmpty(proveedor.Direccion) Then
                                    If Not factura("PROVEEDOR").Attributes("direccion") Is Nothing AndAlso
                                        Not String.IsNullOrEmpty(factura("PROVEEDOR").Attributes("direccion").Value) Then
                                        proveedor.Direccion = factura("PROVEEDOR").Attributes("direccion").Value
                                        guardarproveedores = True
                                    End If
                                End If
                                If String.IsNullOrEmpty(proveedor.codPostal) Then
                                    If Not factura("PROVEEDOR").Attributes("codpostal") Is Nothing AndAlso
                                       Not String.IsNullOrEmpty(factura("PROVEEDOR").Attributes("codpostal").Value) Then
                                        proveedor.codPostal = factura("PROVEEDOR").Attributes("codpostal").Value
                                        guardarproveedores = True
                                    End If
                                End If
                                If String.IsNullOrEmpty(proveedor.Provincia) Then
                                    If Not factura("PROVEEDOR").Attributes("provincia") Is Nothing AndAlso
                                       Not String.IsNullOrEmpty(factura("PROVEEDOR").Attributes("provincia").Value) Then
                                        proveedor.Provincia = factura("PROVEEDOR").Attributes("provincia").Value
                                        guardarproveedores = True
                                    End If
                                End If
                                If String.IsNullOrEmpty(proveedor.Ciudad) Then
                                    If Not factura("PROVEEDOR").Attributes("ciudad") Is Nothing AndAlso
                                       Not String.IsNullOrEmpty(factura("PROVEEDOR").Attributes("ciudad").Value) Then
                                        proveedor.Ciudad = factura("PROVEEDOR").Attributes("ciudad").Value
                                        guardarproveedores = True
                                    End If
                                End If
                            Else
                                proveedor = New CProveedor(factura("PROVEEDOR"))
                                m_Proveedores.Add(proveedor)
                                guardarproveedores = True
                            End If

                            ' registros de iva
                            Dim RegistrosIva As ColRegistrosIVA
                            Try
                                ' Every VAT record is marked as entered through the ERP for both
                                ' base and VAT; without a REGISTROSIVA node, or if building it
                                ' throws, RegistrosIva stays Nothing and is passed on as such.
                                If Not (factura("REGISTROSIVA") Is Nothing) Then
                                    RegistrosIva = New ColRegistrosIVA(factura("REGISTROSIVA"))
                                    For Each RegistroIva As CRegistroIva In RegistrosIva
                                        RegistroIva.TipoIntroduccionBase = CDatoFactura.ETipoIntroduccion.ATravesERP
                                        RegistroIva.TipoIntroduccionIVA = CDatoFactura.ETipoIntroduccion.ATravesERP
                                    Next
                                End If
                            Catch

                            End Try
                            ' periodo
                            Dim Periodo As String
                            Try
                                ' Periodo is used later as a search key; if the attribute is
                                ' absent it stays Nothing.
                                Periodo = factura.Attributes("periodo").Value
                            Catch

                            End Try

                            ' datos
                            Dim DatosFactura As New ColDatosFactura
                            ' introducir datos
                            Try
                                ' The invoice number comes first: if numerofactura is missing, the
                                ' exception is caught by the surrounding Try and every later data
                                ' item, including the free DATOS entries, is skipped for this
                                ' invoice.
                                DatosFactura.Add(CDatoFactura.ETipoDato.Numero, CDatoFactura.ETipoIntroduccion.ATravesERP,
                                             factura.Attributes("numerofactura").Value)
                                Try
                                    Dim d As Date
                                    ' A date that Date.TryParse rejects under the current culture
                                    ' is silently left out rather than failing the invoice.
                                    If Not factura.Attributes("fecha") Is Nothing Then
                                        If (Date.TryParse(factura.Attributes("fecha").Value, d)) Then
                                            DatosFactura.Add(CDatoFactura.ETipoDato.Fecha, CDatoFactura.ETipoIntroduccion.ATravesERP, d)
                                        End If
                                    End If
                                Catch ex As Exception
                                    Log(ex)
                                End Try

                                ' numeroregistro is read without a Nothing check, so its absence
                                ' also ends the data collection at this point.
                                DatosFactura.Add(CDatoFactura.ETipoDato.NumeroRegistroIVA, CDatoFactura.ETipoIntroduccion.ATravesERP,
                                             factura.Attributes("numeroregistro").Value)
                                If Not factura.Attributes("total") Is Nothing Then
                                    If Not String.IsNullOrEmpty(factura.Attributes("total").Value) Then
                                        DatosFactura.Add(CDatoFactura.ETipoDato.Total, CDatoFactura.ETipoIntroduccion.ATravesERP,
                                             factura.Attributes("total").Value)
                                    End If
                                End If
                                If Not factura.Attributes("baseexenta") Is Nothing Then
                                    If Not String.IsNullOrEmpty(factura.Attributes("baseexenta").Value) Then
                                        DatosFactura.Add(CDatoFactura.ETipoDato.Base_Exenta, CDatoFactura.ETipoIntroduccion.ATravesERP,
                                             factura.Attributes("baseexenta").Value)
                                    End If
                                End If
                                Try
                                    ' periodo is split on '-' into year then month and stored as
                                    ' 'month,year'; a value 'A-B' becomes 'B,A'. A quarterly value
                                    ' with '--' leaves an empty second part, CInt fails and the
                                    ' period item is only logged and omitted.
                                    If Not String.IsNullOrEmpty(factura.Attributes("periodo").Value) Then
                                        Dim mes, ano As Integer
                                        ano = CInt(factura.Attributes("periodo").Value.Split("-"c)(0))
                                        mes = CInt(factura.Attributes("periodo").Value.Split("-"c)(1))
                                        DatosFactura.Add(CDatoFactura.ETipoDato.PeriodoLiquidacion, CDatoFactura.ETipoIntroduccion.ATravesERP, mes & "," & ano)
                                    End If
                                Catch ex As Exception
                                    Log(ex)
                                End Try

                                For Each DatoFijo As XmlNode In factura.SelectNodes("DATOS/DATO")
                                    Try
                                        ' Free data names unknown to m_TiposDatos are registered
                                        ' on the fly as string types that do not affect checks,
                                        ' the type list is saved at once, and the new type is
                                        ' fetched again before use. A failure on one DATO skips
                                        ' only that entry.
                                        Dim td As CTipoDato = m_TiposDatos.Item(DatoFijo.Attributes("nombre").Value)
                                        If td Is Nothing Then
                                            m_TiposDatos.Add(DatoFijo.Attributes("nombre").Value,
                                                             DatoFijo.Attributes("nombre").Value,
                                                             CTipoDato.ETipoValor.Cadena,
                                                             CTipoDato.ETipoComprobacion.NoInterfiere)
                                            m_TiposDatos.GuardarTiposDatos()
                                            td = m_TiposDatos.Item(DatoFijo.Attributes("nombre").Value)
                                        End If
                                        DatosFactura.Add(td, CDatoFactura.ETipoIntroduccion.ATravesERP, DatoFijo.Attributes("valor").Value)
                                    Catch

                                    End Try
                                Next
                            Catch

                            End Try
                            ' localizamos el pdf
                            Dim PdfFirmado = ""
                            Try
                                If Not factura.Attributes("pdffirmado") Is Nothing Then
                                    If Not String.IsNullOrEmpty(factura.Attributes("pdffirmado").Value) Then
                                        ' Slashes become backslashes; a path with a drive is kept
                                        ' as given, anything else is resolved against the folder
                                        ' of the import file.
                                        PdfFirmado = factura.Attributes("pdffirmado").Value.Replace("/", "\")
                                        If Not (PdfFirmado.Contains(":\") Or PdfFirmado.Contains(":/")) Then
                                            ' Example with the import file in C:\imp: 'pdf/a.pdf'
                                            ' goes through Path.Combine to C:\imp\pdf\a.pdf, while
                                            ' '/pdf/a.pdf' becomes '\pdf\a.pdf' and is
                                            ' concatenated to the same result, because
                                            ' Path.Combine would treat a leading backslash as
                                            ' rooted and drop the folder.
                                            If Not (PdfFirmado.StartsWith("\") Or PdfFirmado.StartsWith("/")) Or
                                               (PdfFirmado.StartsWith(".\") Or PdfFirmado.StartsWith("./") Or PdfFirmado.StartsWith("..\") Or PdfFirmado.StartsWith("../")) Then

                                                PdfFirmado = IO.Path.Combine(IO.Path.GetDirectoryName(ArchivoXML), PdfFirmado)
                                            Else
                                                PdfFirmado = IO.Path.GetDirectoryName(ArchivoXML) & PdfFirmado
                                            End If
                                        End If
                                    End If
                                End If
                            Catch

                            End Try
                            ' Carpeta - Archivo que debemos tratar
                            Dim Carpeta = ""

                            Try
                                If Not factura.Attributes("inddigifactin") Is Nothing AndAlso
                                   Not String.IsNullOrEmpty(factura.Attributes("inddigifactin").Value) AndAlso
                                   Long.TryParse(factura.Attributes("inddigifactin").Value, 0) Then
                                    ' When inddigifactin parses as a Long it is formatted to
                                    ' twelve digits to form Carpeta; for example 123 becomes
                                    ' '000000000123'. A non-numeric value leaves Carpeta empty, so
                                    ' the PDF hash lookup below is used instead.
                                    Carpeta = Format(Long.Parse(factura.Attributes("inddigifactin").Value), "000000000000")
                                End If
                            Catch

                            End Try
                            Dim ignorarCarpeta As Boolean = False
                            Try
                                ' Only a PDF that exists is inspected; a missing PDF does not set
                                ' ignorarCarpeta.
                                If Not String.IsNullOrEmpty(PdfFirmado) AndAlso File.Exists(PdfFirmado) Then
                                    Dim metadatos = New Hashtable
                                    Dim pdfnet = New PdfNet
                                    pdfnet.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
                                    ' A PDF is rejected when its metadata cannot be read, when the
                                    ' homologation reference differs from the fixed value, or when
                                    ' the software tag does not start with the configured
                                    ' application name; rejection skips the whole invoice and
                                    ' counts it as an error.
                                    If pdfnet.LeerMetadatos(PdfFirmado, metadatos) > 0 Then
                                        MensajesError &= vbCrLf & "El Pdf: " & ControlChars.Quote & PdfFirmado & ControlChars.Quote & " no ha sido realizado por DigiFactIn" & vbCrLf
                                        ignorarCarpeta = True
                                    End If
                                    If (metadatos("Referencia de Homologacion") Is Nothing OrElse metadatos("Referencia de Homologacion") <> "0520A319F218D85C") OrElse
                                       (metadatos("Software+Version") Is Nothing OrElse Not metadatos("Software+Version").ToString.StartsWith(My.Resources.ResourceManager.GetString("C_APPLICATION_NAME_CONFIG"))) Then
                                        MensajesError &= vbCrLf & "El Pdf: " & ControlChars.Quote & PdfFirmado & ControlChars.Quote & " no ha sido realizado por DigiFactIn" & vbCrLf
                                        ignorarCarpeta = True
                                    End If
                                End If
                            Catch

                            End Try

                            If ignorarCarpeta = False Then
                                Dim indx, ArchivoIndicePrincipal As String
                                Dim facturasONotasR As String = C_FacturaCertificada
                                ' FacturasONotas selects the store: 1 uses the indx folder and
                                ' indFacturas.xml for certified invoices, any other value the
                                ' indxNotas folder and indNotas.xml for expense notes.
                                If m_Configuracion.FacturasONotas = 1 Then
                                    indx = "indx"
                                    ArchivoIndicePrincipal = "indFacturas.xml"
                                Else
                                    facturasONotasR = "Nota de Gasto Certificada"
                                    ArchivoIndicePrincipal = "indNotas.xml"
                                    indx = "indxNotas"
                                End If

                                ' buscamos la carpeta
                                If String.IsNullOrEmpty(Carpeta) Then
                                    ' Without an index number, the document is located by the SHA1
                                    ' of its PDF in indicePrincipal.xml, which is always read from
                                    ' the indx folder and built by CrearIndicePrincipal when
                                    ' missing; the lookup runs only if the folder chosen above
                                    ' exists.
                                    If Not String.IsNullOrEmpty(PdfFirmado) AndAlso File.Exists(PdfFirmado) Then
                                        Dim shapdf As String = CalcularValoresHash.HashArchivo_Str(PdfFirmado, CalcularValoresHash.Algorithm.SHA1)
                                        Dim pathIndx As String = Path.Combine(m_Configuracion.Procesadas, indx)
                                        If Directory.Exists(pathIndx) Then
                                            If Not File.Exists(Path.Combine(m_Configuracion.Procesadas, "indx") & "\indicePrincipal.xml") Then
                                                CrearIndicePrincipal()
                                            End If
                                            Dim xmlihash As New XmlDocument
                                            xmlihash.Load(Path.Combine(m_Configuracion.Procesadas, "indx") & "\indicePrincipal.xml")
                                            Dim nodofacturaFilehash As XmlNode = xmlihash.SelectSingleNode("//Archivo[@SHA1='" & shapdf & "']")
                                            If Not IsNothing(nodofacturaFilehash) Then
                                                Dim ArchivoPhash As String = nodofacturaFilehash.Attributes("Ruta").Value
                                                ' A Ruta whose file name is twelve zeros is not
                                                ' taken as a match; otherwise that file name, after
                                                ' the SHA1 attribute is checked again, becomes
                                                ' Carpeta.
                                                If Not String.Equals(Path.GetFileName(ArchivoPhash), "000000000000") Then
                                                    ' Tenemos el archivo P con ese hash, vamos a confirmar que es el correcto (comprobando el sha1)
                                                    Try
                                                        If Not nodofacturaFilehash.Attributes("SHA1") Is Nothing AndAlso nodofacturaFilehash.Attributes("SHA1").Value = shapdf Then
                                                            Carpeta = Path.GetFileName(ArchivoPhash)
                                                        End If
                                                    Catch

                                                    End Try
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                If Not String.IsNullOrEmpty(Carpeta) Then
                                    ' carpeta encontrada
                                    Dim archivoFactura As String = IO.Path.Combine(IO.Path.Combine(m_Configuracion.Procesadas, indx), Carpeta & ".mod")
                                    Dim d As Long
                                    Dim dirporperiodo As Boolean = False
                                    ' Numeric index names of 10000 and above live in subfolders:
                                    ' the subfolder is the integer part of the number divided by
                                    ' 10000, minus one. Example: 25003 gives 2 and subfolder '1',
                                    ' so the lock file is indx\1\000000025003.mod; 123 gives 0 and
                                    ' stays in indx itself.
                                    If Long.TryParse(Carpeta, d) Then
                                        If Math.Truncate(d / 10000) > 0 Then
                                            dirporperiodo = True
                                            archivoFactura = IO.Path.Combine(Path.Combine(IO.Path.Combine(m_Configuracion.Procesadas, indx), Math.Truncate(d / 10000) - 1), Carpeta & ".mod")
                                        End If
                                    End If
                                    Dim fsmod As FileStream
                                    Try
                                        ' The .mod file is created with no sharing and acts as an
                                        ' exclusive lock on this document while it is modified;
                                        ' the Finally below closes and deletes it whatever the
                                        ' outcome.
                                        fsmod = File.Open(archivoFactura, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
                                        Dim numeroFactura, archivoFac As String
                                        Dim carpetaIndice As String = Path.Combine(m_Configuracion.Procesadas, indx)
                                        If dirporperiodo Then carpetaIndice = Path.Combine(carpetaIndice, Math.Truncate(d / 10000) - 1)
                                        archivoFac = IO.Path.Combine(carpetaIndice, Carpeta)
                                        ' The index file itself must exist; otherwise the invoice
                                        ' is counted as an error and the loop moves on, with the
                                        ' Finally still releasing the lock.
                                        If Not File.Exists(archivoFac) Then
                                            MensajesError &= Excepciones(13) & " Indice " & Carpeta & vbCrLf
                                            cuentaErrores += 1
                                            Continue For
                                        End If
                                        Dim auxF As CFactura
                                        Dim streamR As StreamReader
                                        Try
                                            streamR = New StreamReader(archivoFac)
                                            Dim auxStringArr As String()
                                            ' Only the first line of the index file is used: its
                                            ' text after the first '=' is the number handed to
                                            ' CFactura. Example: 'Numero=F=12' yields 'F=12',
                                            ' because the split is limited to two parts.
                                            auxStringArr = streamR.ReadToEnd().Split(CChar(vbCr))
                                            numeroFactura = auxStringArr(0).Split(New Char() {CChar("=")}, 2)(1)
                                        Finally
                                            Try
                                                streamR.Close()
                                            Catch
                                            End Try
                                        End Try

                                        auxF = New CFactura(numeroFactura, facturasONotasR, Nothing)
                                        ' A number containing '?' together with the invoice's
                                        ' periodo is treated as a closed document and is reported
                                        ' instead of modified.
                                        If numeroFactura.Contains("?") And numeroFactura.Contains(factura.Attributes("periodo").Value) Then
                                            Dim msg As String = "No se puede modificar la factura Nº: " _
                                                 & auxF.NumeroFactura & " del proveedor " & auxF.Proveedor.Nombre & " porque está cerrada"
                                            cuentaErrores += 1
                                            MensajesError &= msg & vbCrLf
                                            Log(msg)
                                            Continue For
                                        End If
                                        ' If this document was already changed earlier in the same
                                        ' run, the second FACTURA is counted as an error instead
                                        ' of overwriting the first.
                                        If ColCuentasExplotacionModificadas.Contains(auxF.NumOrden) = False Then
                                            Dim mensajesAnteriores As String = MensajesError
                                            Dim archivoNotaJsonEliminar As String = ""
                                            ' ModificarDatos can hand back a notes JSON file in
                                            ' its last argument; that file is deleted only when a
                                            ' path came back and the file exists.
                                            Dim ok = auxF.ModificarDatos(cuentaexp, proveedor, RegistrosIva, DatosFactura, PdfFirmado, archivoNotaJsonEliminar)
                                            If archivoNotaJsonEliminar <> "" And File.Exists(archivoNotaJsonEliminar) Then
                                                File.Delete(archivoNotaJsonEliminar)
                                            End If

                                            ' On failure, cleanup is queued rather than done now:
                                            ' if the period directory has no main index, the whole
                                            ' directory is queued; if the index exists but lacks
                                            ' this document's indx entry, the document file is
                                            ' queued. Both lists are acted on only when the run
                                            ' ends with errors.
                                            If ok = False Then
                                                cuentaErrores += 1

                                                ' Declared as Object, so Directorio is resolved by
                                                ' late binding.
                                                Dim dato As Object = New CPeriodoLiquidacion(auxF.CuentaExplotacion, auxF.PeriodoLiquidacion, Nothing)

                                                If Not File.Exists(Path.Combine(dato.Directorio, ArchivoIndicePrincipal)) Then
                                                    If Directory.Exists(dato.Directorio) Then
                                                        DocModificados.Add(dato.Directorio)
                                                    End If
                                                Else
                                                    Dim xmlFile As New XmlDocument
                                                    xmlFile.Load(Path.Combine(dato.Directorio, ArchivoIndicePrincipal))
                                                    Dim nodofactura As XmlNode = xmlFile.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@indx='" & auxF.NumOrden & "']")
                                                    If nodofactura Is Nothing Then
                                                        DocErrores.Add(auxF.RutaDocumento)
                                                    End If
                                                End If
                                            Else
                                                ColCuentasExplotacionModificadas.Add(auxF.NumOrden, auxF.NumOrden)
                                            End If
                                            ' If the modification cleared MensajesError, the
                                            ' messages collected before it are restored so earlier
                                            ' errors are not lost.
                                            If String.IsNullOrEmpty(MensajesError) Then
                                                MensajesError = mensajesAnteriores
                                            End If
                                        Else
                                            cuentaErrores += 1
                                            MensajesError &= "El archivo XML introducido contiene al menos dos documentos iguales, o al menos dos documentos hacen referencia a dos archivos PDF iguales" & vbCrLf
                                        End If
                                    Catch ex As Exception
                                        ' Any exception while handling a located document counts
                                        ' one error and adds only its message.
                                        cuentaErrores += 1
                                        MensajesError &= ex.Message & vbCrLf
                                    Finally
                                        Try
                                            fsmod.Close()
                                        Catch

                                        End Try
                                        Try
                                            File.Delete(archivoFactura)
                                        Catch

                                        End Try
                                    End Try
                                Else
                                    ' carpeta sin localizar
                                    If m_TiposDocumentos Is Nothing Then
                                        ' Document types are loaded once and cached; the entry for
                                        ' the invoice-or-note type decides which kind of new
                                        ' document is created.
                                        m_TiposDocumentos = ObtenerTiposDocumentos(True)
                                    End If
                                    ' locaaliza si debe modificar una factura pre-cargada

                                    Dim auxF As CFactura
                                    Dim resultado As CResultado = Nothing
                                    Dim modcorrecto As Boolean
                                    Try
                                        Dim busc As New CBuscador
                                        Dim rs As New ColResultados
                                        ' An existing document is searched by account NIF, invoice
                                        ' number, supplier NIF, document type and period, and the
                                        ' first match is taken. A search that throws is ignored
                                        ' and leads to registering a new document.
                                        busc.Buscar(cuentaexp.NIF, DatosFactura.Item(CDatoFactura.ETipoDato.Numero).Valor, proveedor.NIF, facturasONotasR, Periodo, rs)
                                        If rs.Count > 0 Then
                                            resultado = rs.item(0)
                                        End If

                                    Catch ex As Exception

                                    End Try
                                    modcorrecto = False
                                    If resultado Is Nothing Then
                                        auxF = New CFactura(cuentaexp, proveedor, m_TiposDocumentos.item(facturasONotasR), DatosFactura, RegistrosIva)
                                        modcorrecto = auxF.Registrar("", PdfFirmado, True)
                                    Else
                                        ' An existing match is updated in place and counts as
                                        ' success only when ModificarDatos returns 0; otherwise a
                                        ' new document is registered with the resolved PDF.
                                        modcorrecto = resultado.ModificarDatos(cuentaexp, proveedor, RegistrosIva, DatosFactura, PdfFirmado) = 0
                                        auxF = resultado.Factura_Certificada
                                    End If

                                    If modcorrecto Then

                                        ' Recording NumOrden lets a later FACTURA that resolves to
                                        ' the same document through its index be rejected as a
                                        ' duplicate.
                                        If Not ColCuentasExplotacionModificadas.Contains(auxF.NumOrden) Then
                                            ColCuentasExplotacionModificadas.Add(auxF.NumOrden, auxF.NumOrden)
                                        Else
                                        End If
                                        ' With CopiarOMover set to 0 the source PDF is deleted
                                        ' after a successful import, so it is moved rather than
                                        ' copied; any other value leaves the original in place.
                                        If File.Exists(PdfFirmado) And m_Configuracion.CopiarOMover = 0 Then
                                            File.Delete(PdfFirmado)
                                        End If
                                    End If

                                End If
                            Else
                                ' An invoice whose PDF failed the origin check is counted here;
                                ' its message was already added during the check.
                                cuentaErrores += 1
                            End If
                        Catch ex As Exception
                            ' The failure goes to both the text log and the XML log, and its
                            ' message is appended for the final report.
                            cuentaErrores += 1
                            Log(ex)
                            XmlLog("Excepcion", "", ex.Message, "")
                            MensajesError &= vbCrLf & "Excepcion: " & ex.Message & vbCrLf
                        End Try
                    Next

                    ' Guardamos las cuentas explotadas.
                    If guardarCuentasExplotadas AndAlso Not m_CuentasExplotacion Is Nothing Then
                        ' Accounts and suppliers are saved once after all invoices, and only if at
                        ' least one was added or had a field filled; these saves happen even when
                        ' the run then returns 16.
                        M_Utilidades.GuardarCuentasExplotacion(m_CuentasExplotacion)
                    End If
                    If guardarproveedores AndAlso Not m_Proveedores Is Nothing Then
                        M_Utilidades.GuardarProveedores(m_Proveedores)
                    End If

                    ' With any failed invoice the report is prefixed by the count, so three
                    ' failures give 'Número de documentos no importados: 3', and is moved into
                    ' m_UltimaExcepcion; MensajesError is then cleared for the next call.
                    If cuentaErrores > 0 Then
                        MensajesError = "Número de documentos no importados: " & cuentaErrores & vbCrLf & MensajesError
                        m_UltimaExcepcion = Excepciones(16) & vbCrLf & MensajesError
                        MensajesError = ""
                        ' Queued cleanup runs only on this error path: document files whose index
                        ' entry was missing are deleted, then period directories without a main
                        ' index are removed with their contents.
                        For Each archivo As String In DocErrores
                            If File.Exists(archivo) Then
                                File.Delete(archivo)
                            End If
                        Next
                        For Each directorio As String In DocModificados
                            If Directory.Exists(directorio) Then
                                Directory.Delete(directorio, True)
                            End If
                        Next
                        ' Invoices that succeeded stay imported; 16 only signals that at least one
                        ' did not.
                        Return 16
                    End If
                Else
                    m_UltimaExcepcion = Excepciones(17)
                    Return 17
                End If
            Catch ex As Exception
                ' Any exception not handled per invoice, including XML that passed validation but
                ' fails to load, ends the call with 500 and its message; deletions already done
                ' are not reversed.
                Log(ex)
                m_UltimaExcepcion = ex.Message
                Return 500
            End Try

            ' Reached only when the file had FACTURA nodes and none of them counted an error.
            Return 0

        End Function

#End Region

    End Class

End Namespace
