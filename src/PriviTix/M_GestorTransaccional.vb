' Moves or re-tags processed documents (certified invoices, certified expense notes or electronic
' invoices) in three cases: an account switches between monthly and quarterly tax periods, an
' account's NIF changes, or a supplier's NIF changes. Modificar first builds one
' CDatosTransaccionales entry per affected account. It then walks each account's open periods and
' their invoice index, locking each invoice's indx file with a .mod file, copying the generated
' XML and signed PDF to the destination and rewriting the changed field in the copy. Edits to the
' source periods index, removal of old folders and rewriting of the indx files are held back for
' the Finally block. That block applies them only when no step failed; otherwise it deletes the
' folders this call created. BorrarSiNoPeriodoCerrado removes an old supplier folder from a period
' unless that period holds a PeriodoCerrado file.
Imports GartaRia

Module M_GestorTransaccional
    ''' <summary>
    ''' Selects the operation Modificar performs; the value also decides how Objetos is read, which
    ''' periods qualify and which XML field of the copied invoice is rewritten.
    ''' </summary>
    Enum ETipoTransaccion
        CambioMesTrimestre
        CambioNifCuenta
        CambioNifProveedor
    End Enum

    ''' <summary>
    ''' Returns True when every selected invoice was copied and recorded, and False at the first
    ''' failure. Objetos holds two items: the account NIF and the target EPeriodoTributario for
    ''' CambioMesTrimestre, old and new supplier NIF for CambioNifProveedor, and old and new account
    ''' NIF for CambioNifCuenta. bEnPeriodosCerrados reports that old data was left in place: for
    ''' CambioNifCuenta when the old periods index still holds periods, and for the supplier change
    ''' when a period folder holds a PeriodoCerrado*.xml file.
    ''' </summary>
    Public Function Modificar(TipoTransaccion As ETipoTransaccion, Objetos As Object, ByRef bEnPeriodosCerrados As Boolean, tipoDocumento As String) As Boolean
        ' Reset first because the Finally block only ever raises it to True and never lowers it.
        bEnPeriodosCerrados = False

        ' One entry per affected account, filled by the TipoTransaccion branch below and read
        ' again in Finally to apply the deferred period changes.
        Dim arrCPaEn() As CDatosTransaccionales = Nothing
        ' Every open .mod lock stream; Finally closes each one and deletes its file on both the
        ' success and the failure path, so a Return does not skip the release.
        Dim arrFactAbier() As SFacturaAbierta = Nothing
        ' One record per copied invoice, pairing its indx file with the old and new XML paths; the
        ' indx files are rewritten from these only after everything succeeded.
        Dim arrDocTrans() As CDocTransaccional = Nothing
        ' Directories this call created; on failure Finally deletes exactly these, so directories
        ' that existed before the call are not removed by the rollback.
        Dim arrCreaDir() As String
        Dim nombrePeriodo As String = ""
        Dim nombreFacturas As String = ""
        Dim nombreIndx As String = ""
        ' Failure flag shared with Finally: every Return False path sets it first, and that is
        ' what tells Finally to roll back instead of committing.
        Dim error1 As Boolean
        ' Set in Finally when an account's periods index ends up empty; it is not reset between
        ' accounts and later decides whether the old account folder is deleted in the account NIF
        ' case.
        Dim sinPeriodos As Boolean
        ' Target period kind, used only by CambioMesTrimestre and taken from Objetos(1); Mensual
        ' splits quarterly periods into months, Trismestral merges monthly periods into quarters.
        Dim ePeriodoCuentaParam As DLLCOM.CCuentaExplotacion.EPeriodoTributario

        ' The document type picks the three names used throughout: the periods index file, the
        ' per-period invoice index file and the root folder of indx files under Procesadas.
        If tipoDocumento = "Factura Certificada" Then
            nombrePeriodo = "indPeriodos.xml"
            nombreFacturas = "indFacturas.xml"
            nombreIndx = "indx"
        ElseIf tipoDocumento = "Nota de Gasto Certificada" Then
            nombrePeriodo = "indPeriodosNotas.xml"
            nombreFacturas = "indNotas.xml"
            nombreIndx = "indxNotas"
        ElseIf tipoDocumento = "Factura Electrónica" Then
            nombrePeriodo = "indPeriodosElectronica.xml"
            nombreFacturas = "indElectronica.xml"
            nombreIndx = "indxElectronica"
        End If

        Try
            ' A month/quarter change touches a single account, whose folder is Procesadas\<account
            ' NIF> and whose periods index sits directly inside it.
            If TipoTransaccion = ETipoTransaccion.CambioMesTrimestre Then
                '----------------------------------------------------------
                ReDim arrCPaEn(0)
                arrCPaEn(0) = New CDatosTransaccionales
                arrCPaEn(0).sNIFCExplt = Objetos(0)
                arrCPaEn(0).sFolderCExplt = IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, Objetos(0))
                arrCPaEn(0).sXMLFilePeriodos = IO.Path.Combine(arrCPaEn(0).sFolderCExplt, nombrePeriodo)
                ' Objetos(1) is converted implicitly to the enum, so it must hold an
                ' EPeriodoTributario value or a number convertible to one.
                ePeriodoCuentaParam = Objetos(1)
            ElseIf TipoTransaccion = ETipoTransaccion.CambioNifProveedor Then
                '----------------------------------------------------------
                Dim contCuentaExplotacion = 0
                ' The supplier change scans every account folder under Procesadas, because any
                ' account may hold documents of the supplier being renamed.
                For Each direccionCuenta In IO.Directory.GetDirectories(DLLCOM.CUserFact.m_Configuracion.Procesadas)
                    If direccionCuenta = "indx" Then Continue For
                    Dim cargaArrays = False
                    Dim arrPeriodosPDF() As String = Nothing
                    Dim arrPeriodosTIF() As String = Nothing
                    ' The second level holds the period folders; the folder name, such as 2023-04,
                    ' is what goes into arrPeriodosPDF or arrPeriodosTIF and is later matched
                    ' against the period fecha attribute.
                    For Each direccionYearEnCurso In IO.Directory.GetDirectories(direccionCuenta)
                        ' Takes the last path segment as the period name, so ...\B1\2023-04 gives
                        ' 2023-04.
                        Dim nombreYear = direccionYearEnCurso.Substring(direccionYearEnCurso.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                        ' Objetos(0), the old supplier NIF, is used as the search pattern, so only
                        ' the supplier subfolder with that name is returned; wildcard characters
                        ' in it would widen the match.
                        Dim arrPerDirec = IO.Directory.GetDirectories(direccionYearEnCurso, Objetos(0))
                        For Each direccionNifProvEnCurso In arrPerDirec
                            ' Each supplier folder holds one subfolder per document type; a period
                            ' is recorded once for each document-type folder that contains files,
                            ' so the same period can appear more than once.
                            Dim arrSubDirYear = IO.Directory.GetDirectories(direccionNifProvEnCurso)
                            For Each direccionPeriodoEnCurso In arrSubDirYear
                                '--------------------------para buscar periodos-------------------------
                                Dim arrFiles = IO.Directory.GetFiles(direccionPeriodoEnCurso, "*.pdf")
                                ' PDF files take precedence: a folder counts as TIF only when it
                                ' has no PDF at all. PDF periods are later processed through the
                                ' XML indexes, while TIF periods are only copied and cleaned up in
                                ' Finally.
                                If arrFiles IsNot Nothing AndAlso arrFiles.Length > 0 Then
                                    cargaArrays = True
                                    Dim contador = 0
                                    If arrPeriodosPDF IsNot Nothing Then
                                        contador = arrPeriodosPDF.Length
                                    End If
                                    ReDim Preserve arrPeriodosPDF(contador)
                                    arrPeriodosPDF(contador) = nombreYear
                                Else
                                    arrFiles = IO.Directory.GetFiles(direccionPeriodoEnCurso, "*.tif")
                                    If arrFiles IsNot Nothing AndAlso arrFiles.Length > 0 Then
                                        cargaArrays = True
                                        Dim contador = 0
                                        If arrPeriodosTIF IsNot Nothing Then
                                            contador = arrPeriodosTIF.Length
                                        End If
                                        ReDim Preserve arrPeriodosTIF(contador)
                                        arrPeriodosTIF(contador) = nombreYear
                                    End If
                                End If
                            Next
                        Next
                    Next
                    ' An account gets an entry only if at least one of its periods had PDF or TIF
                    ' files for the supplier; accounts with nothing to change are left out.
                    If cargaArrays Then
                        If arrCPaEn IsNot Nothing Then
                            contCuentaExplotacion = arrCPaEn.Length
                        End If
                        ReDim Preserve arrCPaEn(contCuentaExplotacion)
                        arrCPaEn(contCuentaExplotacion) = New CDatosTransaccionales
                        arrCPaEn(contCuentaExplotacion).sFolderCExplt = direccionCuenta
                        ' Recovers the account NIF from the folder path: with Procesadas at R,
                        ' R\B1 becomes \B1 and then B1 once the separators are stripped.
                        arrCPaEn(contCuentaExplotacion).sNIFCExplt = direccionCuenta.Replace(DLLCOM.CUserFact.m_Configuracion.Procesadas, "")
                        arrCPaEn(contCuentaExplotacion).sNIFCExplt = arrCPaEn(contCuentaExplotacion).sNIFCExplt.Replace(IO.Path.DirectorySeparatorChar, "")
                        arrCPaEn(contCuentaExplotacion).sXMLFilePeriodos = IO.Path.Combine(direccionCuenta, nombrePeriodo)
                        ' Both supplier NIFs are stored on each account entry so the XPath filter,
                        ' the XML rewrite and the folder copy in Finally can all reach them.
                        arrCPaEn(contCuentaExplotacion).sOldNif = Objetos(0)
                        arrCPaEn(contCuentaExplotacion).sNewNIF = Objetos(1)
                        arrCPaEn(contCuentaExplotacion).arrPeriodosPDF = arrPeriodosPDF
                        arrCPaEn(contCuentaExplotacion).arrPeriodosTIF = arrPeriodosTIF
                    End If
                Next

            ElseIf TipoTransaccion = ETipoTransaccion.CambioNifCuenta Then
                '----------------------------------------------------------
                ReDim arrCPaEn(0)
                arrCPaEn(0) = New CDatosTransaccionales
                arrCPaEn(0).sFolderCExplt = IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, Objetos(0))
                arrCPaEn(0).sNIFCExplt = Objetos(0)
                arrCPaEn(0).sNewNIF = Objetos(1)
                arrCPaEn(0).sXMLFilePeriodos = IO.Path.Combine(arrCPaEn(0).sFolderCExplt, nombrePeriodo)
            End If

            ' Stays Nothing when the supplier scan found no matching folders; in that case no file
            ' is touched and the call returns True.
            If arrCPaEn IsNot Nothing Then
                'Revisamos los indPeriodos y los recorremos.
                For Each CPaEn In arrCPaEn
                    Try
                        ' A missing periods index skips this account only.
                        If Not IO.File.Exists(CPaEn.sXMLFilePeriodos) Then Continue For
                    Catch ex As Exception
                        Continue For
                    End Try
                    ' The periods index is kept in memory on the account entry; it is edited and
                    ' saved only in Finally, after every invoice has succeeded.
                    CPaEn.xIndPeriodos = New Xml.XmlDocument
                    CPaEn.xIndPeriodos.Load(CPaEn.sXMLFilePeriodos)
                    ' Only periods with estado 0 are processed; a period with any other estado is
                    ' treated as closed and its invoices stay where they are.
                    For Each Periodo As Xml.XmlNode In CPaEn.xIndPeriodos.DocumentElement.SelectNodes("//PERIODOS/PERIODO[@estado='0']")
                        'Comprobamos que el nuevo periodo no esté cerrado.
                        Dim mesInicial = 0
                        Dim year = 0
                        ' Supplier change: only periods where the scan found PDFs are processed
                        ' here; TIF-only periods are left to the copy step in Finally.
                        If TipoTransaccion = ETipoTransaccion.CambioNifProveedor Then
                            Dim esperiodo As Boolean = False
                            ' A null PDF list is replaced by an empty array, so the loop simply
                            ' finds no match and the period is skipped.
                            For Each periodoPDF In If(CPaEn.arrPeriodosPDF, New String() {})
                                If periodoPDF = Periodo.Attributes("fecha").Value.ToUpper Then
                                    esperiodo = True
                                    Exit For
                                End If
                            Next
                            If Not esperiodo Then
                                Continue For
                            End If
                        ElseIf TipoTransaccion = ETipoTransaccion.CambioMesTrimestre Then
                            ' Picks the periods that need converting: with Mensual, quarterly
                            ' periods (fecha like 2023-04--06); with Trismestral, monthly ones
                            ' (fecha like 2023-05). Periods already in the target form are
                            ' skipped.
                            If Not ((ePeriodoCuentaParam = DLLCOM.CCuentaExplotacion.EPeriodoTributario.Mensual AndAlso Periodo.Attributes("fecha").Value.Contains("--")) _
                            OrElse (ePeriodoCuentaParam = DLLCOM.CCuentaExplotacion.EPeriodoTributario.Trismestral AndAlso Not Periodo.Attributes("fecha").Value.Contains("--"))) Then
                                Continue For
                            End If

                            ' A month is merged into its quarter only if no sibling month of that
                            ' quarter exists with a non-zero estado, so one closed month keeps the
                            ' whole quarter from being built.
                            If ePeriodoCuentaParam = DLLCOM.CCuentaExplotacion.EPeriodoTributario.Trismestral Then
                                ' For fecha 2023-05, Split gives 2023 and 05, so mesDesdedoc is 5
                                ' and year is 2023.
                                Dim mesDesdedoc As Integer = Integer.Parse(Periodo.Attributes("fecha").Value.Split("-")(1))
                                year = Integer.Parse(Periodo.Attributes("fecha").Value.Split("-")(0))
                                ' With q the value MesATrimestre returns, mesInicial is 3q + 1;
                                ' for q = 1 it is 4, so the checks below look at months 4, 5 and 6
                                ' and skip the month being processed.
                                mesInicial = ((M_Utilidades.MesATrimestre(mesDesdedoc) + 1) * 3) - 2

                                ' A sibling month missing from the index does not block the merge;
                                ' only an existing sibling whose estado is other than 0 does.
                                If mesInicial <> mesDesdedoc Then
                                    Dim periodoTmp = CPaEn.xIndPeriodos.DocumentElement.SelectSingleNode("//PERIODOS/PERIODO[@fecha='" + Format(year, "0000") + "-" + Format(mesInicial, "00") + "']")
                                    If periodoTmp IsNot Nothing AndAlso periodoTmp.Attributes("estado").Value <> "0" Then Continue For
                                End If

                                If mesInicial + 1 <> mesDesdedoc Then
                                    Dim periodoTmp = CPaEn.xIndPeriodos.DocumentElement.SelectSingleNode("//PERIODOS/PERIODO[@fecha='" + Format(year, "0000") + "-" + Format(mesInicial + 1, "00") + "']")
                                    If periodoTmp IsNot Nothing AndAlso periodoTmp.Attributes("estado").Value <> "0" Then Continue For

                                End If

                                If mesInicial + 2 <> mesDesdedoc Then
                                    Dim periodoTmp = CPaEn.xIndPeriodos.DocumentElement.SelectSingleNode("//PERIODOS/PERIODO[@fecha='" + Format(year, "0000") + "-" + Format(mesInicial + 2, "00") + "']")
                                    If periodoTmp IsNot Nothing AndAlso periodoTmp.Attributes("estado").Value <> "0" Then Continue For

                                End If
                            End If
                        End If


                        'Buscamos el indFactura del periodo:
                        Dim XmlIndFact As New Xml.XmlDocument
                        ' The per-period invoice index lives at Procesadas\<account NIF>\<period
                        ' fecha>\<invoice index name>.
                        Dim rutaXmlIndFact = IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, IO.Path.Combine(CPaEn.sNIFCExplt, Periodo.Attributes("fecha").Value))
                        rutaXmlIndFact = IO.Path.Combine(rutaXmlIndFact, nombreFacturas)
                        Try
                            ' A period without an invoice index is skipped silently, and so is a
                            ' path that cannot be checked.
                            If Not IO.File.Exists(rutaXmlIndFact) Then Continue For
                        Catch ex As Exception
                            Continue For
                        End Try

                        XmlIndFact.Load(rutaXmlIndFact)


                        ' The default selects every invoice of the period; only the supplier
                        ' change narrows it to one supplier.
                        Dim seleccion As String = "//FACTURAS/FACTURA"
                        'En caso de cambio de nif cargamos el xml para cambiar sólo las facturas del proveedor.
                        If TipoTransaccion = ETipoTransaccion.CambioNifProveedor Then
                            seleccion = "//FACTURAS/FACTURA[@nifproveedor='" & CPaEn.sOldNif & "']"
                            ' The loaded index document is registered for saving only when it
                            ' holds at least one invoice of the old supplier. Its nifproveedor
                            ' attributes are edited in place below and written back in Finally.
                            Dim NodPrinc = XmlIndFact.DocumentElement.SelectSingleNode(seleccion)
                            If NodPrinc IsNot Nothing Then
                                Dim contIndtFact As Integer = 0
                                If CPaEn.oIndFacturas IsNot Nothing Then contIndtFact = CPaEn.oIndFacturas.Length
                                ReDim Preserve CPaEn.oIndFacturas(contIndtFact)
                                CPaEn.oIndFacturas(contIndtFact) = New CDatosTransaccionales.CIndFactura
                                CPaEn.oIndFacturas(contIndtFact).xIndFactra = XmlIndFact
                                CPaEn.oIndFacturas(contIndtFact).sXMLFileFacturas = rutaXmlIndFact
                            End If
                        End If

                        ' Each selected invoice is handled completely (lock, copy, rewrite,
                        ' record) before the next one; the first failure returns False, and the
                        ' remaining invoices are not processed.
                        For Each Factura As Xml.XmlNode In XmlIndFact.DocumentElement.SelectNodes(seleccion)
                            'Buscamos y abrimos el IndxIT.
                            Dim indxIt As String = Factura.Attributes("indx").Value
                            Dim rutaIndxIT As String
                            '============obtenemos la ruta============
                            Dim rutaAmpliada = IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, nombreIndx)
                            ' indx files are spread over subfolders of 10000 names each: 9999
                            ' stays in the root folder, 10000 goes to subfolder 0, and 25000 gives
                            ' Truncate(2.5) = 2 and goes to subfolder 1. A non-numeric indx name
                            ' stays in the root.
                            Try
                                Dim numeroIndx As Long
                                If Long.TryParse(indxIt, numeroIndx) Then
                                    If Math.Truncate(numeroIndx / 10000) > 0 Then
                                        rutaAmpliada = IO.Path.Combine(rutaAmpliada, Math.Truncate(numeroIndx / 10000) - 1)
                                    End If
                                End If
                            Catch
                            End Try
                            ' The invoice's indx attribute is used directly as the file name of
                            ' its indx file.
                            rutaIndxIT = IO.Path.Combine(rutaAmpliada, indxIt)

                            ' An invoice whose indx file is missing stops the move and the call returns False.
                            If Not IO.File.Exists(rutaIndxIT) Then
                                error1 = True
                                Return False
                            End If


                            ' Opening <indx>.mod with FileShare.None holds an exclusive lock for
                            ' the rest of the call; if another process already has that file open,
                            ' the open fails and the whole call returns False.
                            Try
                                'Bloqueamos el indxIT con un archivo .mod.
                                Dim contFactAbier As Integer = 0
                                If arrFactAbier IsNot Nothing Then contFactAbier = arrFactAbier.Length
                                ReDim Preserve arrFactAbier(contFactAbier)
                                arrFactAbier(contFactAbier) = New SFacturaAbierta
                                ' The stream and its path are kept in arrFactAbier so Finally can
                                ' close the stream and delete the lock file.
                                arrFactAbier(contFactAbier).FactAbierta = IO.File.Open(rutaIndxIT & ".mod",
                                                                                       System.IO.FileMode.OpenOrCreate,
                                                                                       System.IO.FileAccess.ReadWrite,
                                                                                       System.IO.FileShare.None)
                                arrFactAbier(contFactAbier).ruta = rutaIndxIT & ".mod"
                            Catch ex As Exception
                                Log(ex.ToString)
                                error1 = True
                                Return False
                            End Try

                            Try
                                'Leemos el indxIT.
                                Dim lector As IO.StreamReader
                                Dim arrIndxit() As String
                                Try
                                    lector = New IO.StreamReader(rutaIndxIT)
                                    ' The indx file is read as text in the same two-line key=value
                                    ' layout that Finally writes back: RutaXML=<generated XML
                                    ' path> first, then Fecha=<timestamp>.
                                    arrIndxit = lector.ReadToEnd.Split(vbCrLf)
                                Catch
                                Finally
                                    lector.Close()
                                End Try

                                'Variables para el cambio
                                Dim rutaFactGenerada = arrIndxit(0).Split(New Char() {"="c}, 2)(1)
                                ' Splitting on the first = only keeps a path that contains =
                                ' intact; a stored path that does not exist as given is resolved
                                ' against Procesadas.
                                If IO.File.Exists(rutaFactGenerada) = False Then
                                    rutaFactGenerada = IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, rutaFactGenerada)
                                End If

                                Dim rutaPDFFact As String
                                ' A second line that does not parse as a date throws here, and the
                                ' surrounding handler turns that into a False return.
                                Dim fechaTransaccion As Date = Date.Parse(arrIndxit(1).Split("=")(1))
                                Dim rutaDestFinal As String
                                Dim periodoDestino As String

                                ' Finds the signed PDF named in the generated XML; a relative name
                                ' is resolved against the folder of the path RutaXML returns. A
                                ' failure here leaves rutaPDFFact unset, so the PDF copy further
                                ' down throws and the call returns False.
                                Try
                                    Dim XMLFactGen As New Xml.XmlDocument
                                    XMLFactGen.Load(rutaFactGenerada)
                                    rutaPDFFact = XMLFactGen.DocumentElement.SelectSingleNode("//FACTURA/PDF_FIRMADO").InnerText
                                    If IO.File.Exists(rutaPDFFact) = False Then
                                        rutaPDFFact = IO.Path.Combine(IO.Path.GetDirectoryName(M_Utilidades.RutaXML(rutaFactGenerada)), rutaPDFFact)
                                    End If
                                Catch
                                End Try

                                'Comprobamos el cambio de periodo para crear la ruta.
                                rutaDestFinal = CPaEn.sFolderCExplt
                                ' The destination starts at the account folder and gets the
                                ' destination period appended; the other two operations build it
                                ' from Procesadas directly.
                                If TipoTransaccion = ETipoTransaccion.CambioMesTrimestre Then
                                    ' Mensual: each invoice of the quarter goes to the month given
                                    ' by its own fecha attribute, clamped into the quarter's
                                    ' months.
                                    If ePeriodoCuentaParam = DLLCOM.CCuentaExplotacion.EPeriodoTributario.Mensual Then
                                        Dim mesindxIt As Integer
                                        Dim mesDesdedoc As Integer
                                        Dim mesFactura As Integer
                                        Dim arrEliminarO As String()

                                        ' The source fecha 2023-04--06 splits into 2023, 04, an
                                        ' empty item and 06, so mesindxIt is 4 (first month) and
                                        ' mesDesdedoc is 6 (last month).
                                        arrEliminarO = Periodo.Attributes("fecha").Value.Split("-")
                                        mesDesdedoc = Integer.Parse(arrEliminarO(3))
                                        mesindxIt = Integer.Parse(arrEliminarO(1))
                                        year = Integer.Parse(arrEliminarO(0))
                                        ' The invoice fecha is read as year-month-day; for
                                        ' example, 2023-05-17 gives yearDoc 2023 and mesFactura 5.
                                        arrEliminarO = Factura.Attributes("fecha").Value.Split("-")
                                        mesFactura = Integer.Parse(arrEliminarO(1))
                                        Dim yearDoc As Integer = Integer.Parse(arrEliminarO(0))

                                        ' An invoice from a later year goes to the quarter's last
                                        ' month and one from an earlier year to its first month.
                                        ' Within the same year, a month below the range goes to
                                        ' the first month, one above it to the last, and any other
                                        ' to its own month. For 2023-04--06: 2023-05 goes to
                                        ' 2023-05, 2023-02 to 2023-04, 2024-01 to 2023-06.
                                        If yearDoc > year Then
                                            periodoDestino = Format(year, "0000") & "-" & Format(mesDesdedoc, "00")
                                        ElseIf yearDoc < year Then
                                            periodoDestino = Format(year, "0000") & "-" & Format(mesindxIt, "00")
                                        Else
                                            If mesFactura < mesindxIt Then
                                                periodoDestino = Format(year, "0000") & "-" & Format(mesindxIt, "00")
                                            ElseIf mesFactura > mesDesdedoc Then
                                                periodoDestino = Format(year, "0000") & "-" & Format(mesDesdedoc, "00")
                                            Else
                                                periodoDestino = Format(year, "0000") & "-" & Format(mesFactura, "00")
                                            End If
                                        End If

                                    Else
                                        ' Trismestral: every month of the quarter lands in one
                                        ' folder named from the year and mesInicial computed
                                        ' above; year 2023 with mesInicial 4 gives 2023-04--06.
                                        periodoDestino = Format(year, "0000") & "-" & Format(mesInicial, "00") & "--" & Format(mesInicial + 2, "00")
                                    End If
                                    rutaDestFinal = IO.Path.Combine(rutaDestFinal, periodoDestino)

                                ElseIf TipoTransaccion = ETipoTransaccion.CambioNifCuenta Then
                                    ' An account NIF change keeps the period name and moves the
                                    ' document under Procesadas\<new NIF>\<period>.
                                    periodoDestino = Periodo.Attributes("fecha").Value
                                    rutaDestFinal = IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNewNIF)
                                    rutaDestFinal = IO.Path.Combine(rutaDestFinal, periodoDestino)

                                ElseIf TipoTransaccion = ETipoTransaccion.CambioNifProveedor Then
                                    ' This edit changes the in-memory invoice index registered in
                                    ' oIndFacturas, which Finally saves. The document stays in the
                                    ' same account and period but moves under the new supplier
                                    ' folder.
                                    Factura.Attributes("nifproveedor").Value = CPaEn.sNewNIF
                                    periodoDestino = Periodo.Attributes("fecha").Value
                                    rutaDestFinal = IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas,
                                                                 CPaEn.sNIFCExplt)
                                    rutaDestFinal = IO.Path.Combine(rutaDestFinal, periodoDestino)

                                End If
                                'Creamos la ruta destino si no existe.
                                If Not IO.Directory.Exists(rutaDestFinal) Then
                                    ' Only directories this call creates are recorded, so the
                                    ' rollback deletes only folders that did not exist before the
                                    ' call.
                                    IO.Directory.CreateDirectory(rutaDestFinal)
                                    Dim contCreaDir As Integer = 0
                                    If arrCreaDir IsNot Nothing Then contCreaDir = arrCreaDir.Length
                                    ReDim Preserve arrCreaDir(contCreaDir)
                                    arrCreaDir(contCreaDir) = rutaDestFinal
                                End If

                                'CAMBIO PARA guardar en el direcotrio del indx del proveedor.
                                rutaDestFinal = M_Arrays.CreaRuta(IO.Path.Combine(rutaDestFinal, Factura.Attributes("nifproveedor").Value))
                                rutaDestFinal = M_Arrays.CreaRuta(IO.Path.Combine(rutaDestFinal, tipoDocumento))

                                ' The new XML gets a name built from the current time; if that
                                ' name is already taken, _1, _2 and so on are appended until a
                                ' free name is found, so two invoices copied in the same
                                ' millisecond do not overwrite each other.
                                Dim baseFacturaGen = IO.Path.Combine(rutaDestFinal, Format(Now, "yyyyMMddTHmssfff"))
                                Dim nombreFacturaGen = baseFacturaGen
                                Dim sufijoGen As Integer = 0
                                Do While IO.File.Exists(nombreFacturaGen)
                                    sufijoGen += 1
                                    nombreFacturaGen = baseFacturaGen & "_" & sufijoGen
                                Loop

                                'Copiamos los archivos modificados.
                                IO.File.Copy(rutaFactGenerada, nombreFacturaGen, True)
                                ' The signed PDF keeps its file name in the destination folder and
                                ' overwrites any file of the same name there.
                                IO.File.Copy(rutaPDFFact, IO.Path.Combine(rutaDestFinal, IO.Path.GetFileName(rutaPDFFact)), True)

                                'Reescribimos y guardamos en el indt los nuevos datos del indFactura.
                                Dim xIndt As New Xml.XmlDocument
                                ' Only the copy is rewritten, and the field depends on
                                ' TipoTransaccion: the period, the receiver NIF or the issuer NIF.
                                ' The original XML is left as it was.
                                xIndt.Load(nombreFacturaGen)
                                If TipoTransaccion = ETipoTransaccion.CambioMesTrimestre Then
                                    xIndt.DocumentElement.SelectSingleNode("//CABECERA/PERIODO").InnerText = periodoDestino
                                ElseIf TipoTransaccion = ETipoTransaccion.CambioNifCuenta Then
                                    xIndt.DocumentElement.SelectSingleNode("//CABECERA/RECEPTOR").InnerText = CPaEn.sNewNIF
                                ElseIf TipoTransaccion = ETipoTransaccion.CambioNifProveedor Then
                                    xIndt.DocumentElement.SelectSingleNode("//FACTURA/EMISOR/NIF").InnerText = CPaEn.sNewNIF
                                End If
                                xIndt.Save(nombreFacturaGen)

                                ' The supplier change leaves the invoice in its period's existing
                                ' index, so only the other two operations add it to a destination
                                ' invoice index.
                                If TipoTransaccion <> ETipoTransaccion.CambioNifProveedor Then
                                    'Creamos o modificamos el XndFacturas destino.
                                    Dim NvoIndFact As New Xml.XmlDocument
                                    'Comprobamos si existe en ruta destino el indFacturas.
                                    If Not IO.File.Exists(IO.Path.Combine(rutaDestFinal.Substring(0, rutaDestFinal.IndexOf(periodoDestino) + periodoDestino.Length), nombreFacturas)) Then
                                        ' A missing destination index is created from the
                                        ' indFacturas template resource, with the destination
                                        ' period, estado 0 and the owning account NIF in its
                                        ' header.
                                        NvoIndFact.LoadXml(My.Resources.indFacturas)
                                        Dim nodCabIFact As Xml.XmlNode = NvoIndFact.SelectSingleNode("//CABECERA")
                                        nodCabIFact("FECHA").InnerText = periodoDestino

                                        nodCabIFact("ESTADO").InnerText = 0
                                        If TipoTransaccion = ETipoTransaccion.CambioNifCuenta Then
                                            nodCabIFact("CUENTAEXPLOTACION").InnerText = CPaEn.sNewNIF
                                        Else
                                            nodCabIFact("CUENTAEXPLOTACION").InnerText = CPaEn.sNIFCExplt
                                        End If
                                    Else
                                        ' rutaDestFinal is cut right after the period name to
                                        ' reach the period folder, so ...\B1\2023-05\A9\Factura
                                        ' Certificada becomes ...\B1\2023-05, where the invoice
                                        ' index file sits.
                                        NvoIndFact.Load(IO.Path.Combine(rutaDestFinal.Substring(0, rutaDestFinal.IndexOf(periodoDestino) + periodoDestino.Length), nombreFacturas))
                                    End If

                                    ' The invoice node is imported as it stands from the source
                                    ' index, so it keeps its indx attribute and still points at
                                    ' the same indx file that Finally rewrites.
                                    NvoIndFact.DocumentElement("FACTURAS").AppendChild(NvoIndFact.ImportNode(Factura, True))
                                    ' TOTALFACTURAS is recounted from the nodes after the append
                                    ' rather than incremented, so the saved header matches the
                                    ' number of FACTURA nodes in the file.
                                    NvoIndFact.DocumentElement("CABECERA")("TOTALFACTURAS").InnerText = NvoIndFact.DocumentElement.SelectNodes("FACTURAS/FACTURA").Count
                                    NvoIndFact.Save(IO.Path.Combine(rutaDestFinal.Substring(0, rutaDestFinal.IndexOf(periodoDestino) + periodoDestino.Length), nombreFacturas))

                                    'Comprobamos si en caso de cambio de NIF tenemos que cambiar los indPeriodos.
                                    If TipoTransaccion = ETipoTransaccion.CambioNifCuenta Then
                                        ' For an account NIF change, the new account's periods
                                        ' index is updated and saved right away, once per invoice,
                                        ' rather than deferred like the source index.
                                        Dim xIndPer As New Xml.XmlDocument
                                        If Not IO.File.Exists(IO.Path.Combine(IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNewNIF), nombrePeriodo)) Then
                                            xIndPer.LoadXml(My.Resources.indPeriodos)
                                        Else
                                            xIndPer.Load(IO.Path.Combine(IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNewNIF), nombrePeriodo))
                                        End If

                                        ' The period node is looked up by fecha and, if missing,
                                        ' created with empty fecha, estado and totalfacturas
                                        ' attributes. Its totalfacturas then rises by one per
                                        ' invoice, so three invoices of 2023-05 leave a newly
                                        ' created node at 3.
                                        Dim nodX = xIndPer.DocumentElement.SelectSingleNode("//PERIODOS/PERIODO[@fecha='" & Periodo.Attributes("fecha").Value & "']")
                                        If nodX Is Nothing Then
                                            nodX = xIndPer.DocumentElement("PERIODOS").AppendChild(xIndPer.CreateElement("PERIODO"))
                                            nodX.Attributes.Append(xIndPer.CreateAttribute("fecha"))
                                            nodX.Attributes.Append(xIndPer.CreateAttribute("estado"))
                                            nodX.Attributes.Append(xIndPer.CreateAttribute("totalfacturas"))
                                        End If

                                        ' fecha is set to periodoDestino, which in this operation
                                        ' equals the source period fecha, and estado is forced to
                                        ' 0.
                                        nodX.Attributes("fecha").Value = periodoDestino
                                        nodX.Attributes("estado").Value = 0

                                        'nuevo código para meter las facturas
                                        Dim contadorF As Integer = 0
                                        If nodX.Attributes("totalfacturas").Value IsNot Nothing Then
                                            Integer.TryParse(nodX.Attributes("totalfacturas").Value, contadorF)
                                        End If
                                        nodX.Attributes("totalfacturas").Value = contadorF + 1

                                        'nuevo codigo para meter los periodos
                                        If xIndPer.DocumentElement.SelectNodes("PERIODOS/PERIODO").Count > 0 Then
                                            ' The header totals are recomputed from the nodes:
                                            ' TOTALPERIODOS is the number of periods and
                                            ' TOTALFACTURAS the sum of every period's
                                            ' totalfacturas, with values that do not parse counted
                                            ' as 0.
                                            xIndPer.DocumentElement("CABECERA")("TOTALPERIODOS").InnerText = xIndPer.DocumentElement.SelectNodes("PERIODOS/PERIODO").Count
                                        Else
                                            xIndPer.DocumentElement("CABECERA")("TOTALPERIODOS").InnerText = 0
                                        End If


                                        '//////////////////////////////////CODIGO PARA NV0//////////////////////////////////////////
                                        Dim nodCabIndPr As Xml.XmlNode = xIndPer.SelectSingleNode("//CABECERA")
                                        ' An index created from the template gets the new account
                                        ' NIF in its header; an existing non-empty value is left
                                        ' alone.
                                        If String.IsNullOrEmpty(nodCabIndPr("CUENTAEXPLOTACION").InnerText) Then nodCabIndPr("CUENTAEXPLOTACION").InnerText = CPaEn.sNewNIF

                                        Dim TotalFacturas As Integer = 0
                                        For Each Nodop As Xml.XmlNode In xIndPer.DocumentElement.SelectNodes("PERIODOS/PERIODO")
                                            Dim auxFact As Integer = 0
                                            Integer.TryParse(Nodop.Attributes("totalfacturas").Value, auxFact)
                                            TotalFacturas += auxFact
                                        Next
                                        xIndPer.SelectSingleNode("//CABECERA/TOTALFACTURAS").InnerText = TotalFacturas
                                        '//////////////////////////////////CODIGO PARA NV0//////////////////////////////////////////

                                        xIndPer.Save(IO.Path.Combine(IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNewNIF), nombrePeriodo))

                                    End If
                                End If

                                'Guardamos la información para llamar al DLL y
                                'realizar el cambio del indt en este DLL.
                                Dim contIndtFact As Integer = 0
                                ' Recorded for Finally. NewDoc and OldDoc are made relative to
                                ' Procesadas by stripping the root plus a backslash, so
                                ' R\B1\2023-05\x becomes B1\2023-05\x.
                                If arrDocTrans IsNot Nothing Then contIndtFact = arrDocTrans.Length
                                ReDim Preserve arrDocTrans(contIndtFact)
                                arrDocTrans(contIndtFact) = New CDocTransaccional
                                arrDocTrans(contIndtFact).NewDoc = nombreFacturaGen.Replace(DLLCOM.CUserFact.m_Configuracion.Procesadas & "\", "")
                                arrDocTrans(contIndtFact).OldDoc = rutaFactGenerada.Replace(DLLCOM.CUserFact.m_Configuracion.Procesadas & "\", "")
                                arrDocTrans(contIndtFact).IndxDoc = rutaIndxIT

                                ' Bookkeeping for the deferred periods-index edit: one
                                ' CPeriodoTransaccional per source period, whose
                                ' PeriodosAnteriores holds the source fecha to remove and whose
                                ' PeriodosACrear holds the destination periods with their invoice
                                ' counts.
                                If TipoTransaccion <> ETipoTransaccion.CambioNifProveedor Then
                                    Dim encontrado As Boolean = False
                                    Dim encontradoPeriodoLocal As Boolean = False
                                    Dim periodoAComprobar As CDatosTransaccionales.CPeriodoTransaccional
                                    ' Linear search for an entry that an earlier invoice of the
                                    ' same source period already created.
                                    If CPaEn.oPeriodosTransaccionales IsNot Nothing Then
                                        For Each PeriodoTrans In CPaEn.oPeriodosTransaccionales
                                            If PeriodoTrans.PeriodosAnteriores IsNot Nothing Then
                                                For Each Fecha In PeriodoTrans.PeriodosAnteriores
                                                    If Fecha = Periodo.Attributes("fecha").Value Then
                                                        periodoAComprobar = PeriodoTrans
                                                        encontrado = True
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                            If encontrado Then Exit For
                                        Next
                                    End If
                                    If encontrado = True Then
                                        ' The account NIF change records no periods to create,
                                        ' only the source period to remove, because the
                                        ' destination index was already written above.
                                        If TipoTransaccion <> ETipoTransaccion.CambioNifCuenta Then
                                            If periodoAComprobar.PeriodosACrear IsNot Nothing Then
                                                ' Counts are kept per destination: a quarter split
                                                ' into 2023-04 and 2023-05 with three and two
                                                ' invoices ends with two PeriodosACrear entries
                                                ' holding 3 and 2.
                                                For Each perCrear In periodoAComprobar.PeriodosACrear
                                                    If perCrear.Fecha = periodoDestino Then
                                                        encontradoPeriodoLocal = True
                                                        perCrear.TotalFacturas += 1
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                            If encontradoPeriodoLocal = False Then
                                                contIndtFact = 0
                                                If periodoAComprobar.PeriodosACrear IsNot Nothing Then
                                                    contIndtFact = periodoAComprobar.PeriodosACrear.Length
                                                End If
                                                ReDim Preserve periodoAComprobar.PeriodosACrear(contIndtFact)
                                                periodoAComprobar.PeriodosACrear(contIndtFact) = New CDatosTransaccionales.CPeriodoTransaccional.CPeriodoACrearTransaccional
                                                periodoAComprobar.PeriodosACrear(contIndtFact).Estado = "0"
                                                periodoAComprobar.PeriodosACrear(contIndtFact).Fecha = periodoDestino
                                                periodoAComprobar.PeriodosACrear(contIndtFact).TotalFacturas = 1
                                            End If
                                        End If
                                    Else
                                        ' First invoice of this source period: a new entry is
                                        ' added with the source fecha as its only
                                        ' PeriodosAnteriores item. Except for the account NIF
                                        ' change, the destination becomes its first PeriodosACrear
                                        ' with one invoice. ReDim Preserve on a Nothing array
                                        ' creates a one-element array.
                                        contIndtFact = 0
                                        If CPaEn.oPeriodosTransaccionales IsNot Nothing Then
                                            contIndtFact = CPaEn.oPeriodosTransaccionales.Length
                                        End If
                                        ReDim Preserve CPaEn.oPeriodosTransaccionales(contIndtFact)
                                        CPaEn.oPeriodosTransaccionales(contIndtFact) = New CDatosTransaccionales.CPeriodoTransaccional
                                        ReDim Preserve CPaEn.oPeriodosTransaccionales(contIndtFact).PeriodosAnteriores(0)
                                        CPaEn.oPeriodosTransaccionales(contIndtFact).PeriodosAnteriores(0) = Periodo.Attributes("fecha").Value

                                        If TipoTransaccion <> ETipoTransaccion.CambioNifCuenta Then
                                            ReDim Preserve CPaEn.oPeriodosTransaccionales(contIndtFact).PeriodosACrear(0)
                                            CPaEn.oPeriodosTransaccionales(contIndtFact).PeriodosACrear(0) = New CDatosTransaccionales.CPeriodoTransaccional.CPeriodoACrearTransaccional
                                            CPaEn.oPeriodosTransaccionales(contIndtFact).PeriodosACrear(0).Estado = "0"
                                            CPaEn.oPeriodosTransaccionales(contIndtFact).PeriodosACrear(0).Fecha = periodoDestino
                                            CPaEn.oPeriodosTransaccionales(contIndtFact).PeriodosACrear(0).TotalFacturas = 1
                                        End If
                                    End If
                                End If

                            Catch ex As Exception
                                Log(ex.ToString)
                                error1 = True
                                Return False
                            End Try
                        Next

                    Next
                Next
            End If

            'todo ok dejamos permanentes los xml modificados.
            Return True

        Catch ex As Exception
            Log(ex.ToString)
            error1 = True
            Return False
        Finally
            ' Commit or rollback runs here on every exit path, including each Return False above,
            ' and it is wrapped so its own errors are only logged.
            Try
                'En caso de error, borramos las carpetas creadas en este proceso.
                If error1 Then
                    ' Rollback deletes each folder this call created, recursively and ignoring
                    ' errors; the source periods index and the indx files are written only on the
                    ' success path below.
                    If arrCreaDir IsNot Nothing Then
                        For Each direct In arrCreaDir
                            'Si no existe saltamos.
                            If Not IO.Directory.Exists(direct) Then Continue For
                            'Par el archivo y continuamos con el proximo.
                            Try
                                IO.Directory.Delete(direct, True)
                            Catch ex As Exception
                            End Try
                        Next
                    End If
                    'Si no error.
                Else
                    'Guardamos los archivos modificados.
                    If arrCPaEn IsNot Nothing Then
                        ' Commit: for each account, apply the periods-index changes gathered
                        ' above, save the indexes, remove the old folders and, depending on the
                        ' operation, copy or clean up the remaining files.
                        For Each CPaEn In arrCPaEn


                            'Hacemos todas las llamadas de nuevo.
                            If CPaEn.oPeriodosTransaccionales IsNot Nothing Then
                                For Each PerTrans In CPaEn.oPeriodosTransaccionales
                                    If PerTrans.PeriodosACrear IsNot Nothing Then
                                        For Each oCrear In PerTrans.PeriodosACrear
                                            'Creamos cabecera indpPeriodos en caso de no existir.
                                            Dim Nodop = CPaEn.xIndPeriodos.DocumentElement.SelectSingleNode("//PERIODOS/PERIODO[@fecha='" & oCrear.Fecha & "']")
                                            ' Destination periods are added to, or merged into,
                                            ' the source account's periods index. An existing node
                                            ' keeps its count and gains oCrear.TotalFacturas, so 2
                                            ' already present plus 3 moved gives 5, and its estado
                                            ' is set to the recorded 0.
                                            If Nodop Is Nothing Then
                                                Nodop = CPaEn.xIndPeriodos.DocumentElement("PERIODOS").AppendChild(CPaEn.xIndPeriodos.CreateElement("PERIODO"))
                                                Nodop.Attributes.Append(CPaEn.xIndPeriodos.CreateAttribute("fecha"))
                                                Nodop.Attributes.Append(CPaEn.xIndPeriodos.CreateAttribute("estado"))
                                                Nodop.Attributes.Append(CPaEn.xIndPeriodos.CreateAttribute("totalfacturas"))
                                            End If

                                            Nodop.Attributes("fecha").Value = oCrear.Fecha
                                            Nodop.Attributes("estado").Value = oCrear.Estado
                                            Dim aux As Integer = 0
                                            If Nodop.Attributes("totalfacturas").Value IsNot Nothing Then
                                                Integer.TryParse(Nodop.Attributes("totalfacturas").Value, aux)
                                            End If
                                            Nodop.Attributes("totalfacturas").Value = aux + oCrear.TotalFacturas
                                        Next
                                    End If
                                    ' Each processed source period is then removed from the index;
                                    ' after a quarter split, the quarter node goes and the new
                                    ' month nodes stay.
                                    For Each strPeriodoAnt In PerTrans.PeriodosAnteriores
                                        Dim nodo As Xml.XmlNode = CPaEn.xIndPeriodos.DocumentElement.SelectSingleNode("//PERIODOS/PERIODO[@fecha='" & strPeriodoAnt & "']")
                                        nodo.ParentNode.RemoveChild(nodo)
                                    Next
                                Next
                            End If

                            Try
                                'Guardamos el XMl de periodos
                                If CPaEn.xIndPeriodos IsNot Nothing Then
                                    'COMPROBAMOS QUE EXISTAN PERIODOS Y QUE NO CAMBIO TODAS LAS CUENTAS
                                    If CPaEn.xIndPeriodos.DocumentElement.SelectNodes("//PERIODOS/PERIODO").Count > 0 Then
                                        ' The index is written only when periods remain; an empty
                                        ' index is not saved and sinPeriodos is set instead. For
                                        ' the account NIF change, a remaining period means the old
                                        ' account kept data, and that is reported through
                                        ' bEnPeriodosCerrados.
                                        CPaEn.xIndPeriodos.Save(CPaEn.sXMLFilePeriodos)
                                        If TipoTransaccion = ETipoTransaccion.CambioNifCuenta Then
                                            bEnPeriodosCerrados = True
                                        End If
                                    Else
                                        sinPeriodos = True
                                    End If
                                    'Borramos las carpetas de los periodos anteriores.
                                    Try
                                        ' Source period folders are deleted recursively after the
                                        ' index save; errors are ignored, so one folder that
                                        ' cannot be deleted does not stop the rest of this
                                        ' account's commit.
                                        If CPaEn.oPeriodosTransaccionales IsNot Nothing Then
                                            For Each Periodo In CPaEn.oPeriodosTransaccionales
                                                For Each strPeriodosAnter In Periodo.PeriodosAnteriores
                                                    If IO.Directory.Exists(IO.Path.Combine(CPaEn.sFolderCExplt, strPeriodosAnter)) Then
                                                        IO.Directory.Delete(IO.Path.Combine(CPaEn.sFolderCExplt, strPeriodosAnter), True)
                                                    End If
                                                Next
                                            Next
                                        End If
                                    Catch
                                    End Try
                                End If

                                'Guardamos los indFactura.
                                If CPaEn.oIndFacturas IsNot Nothing Then
                                    ' Every registered supplier invoice index is saved; if any
                                    ' save fails, the PDF folder cleanup is skipped, so the old
                                    ' supplier's files stay next to an index that still names
                                    ' them.
                                    Dim indFacturasGuardados As Boolean = True
                                    For Each IndxFact In CPaEn.oIndFacturas
                                        Try
                                            IndxFact.xIndFactra.Save(IndxFact.sXMLFileFacturas)
                                        Catch ex As Exception
                                            Log(ex.ToString)
                                            indFacturasGuardados = False
                                        End Try
                                    Next
                                    If indFacturasGuardados AndAlso CPaEn.arrPeriodosPDF IsNot Nothing Then
                                        For Each periodoPDF In CPaEn.arrPeriodosPDF
                                            Dim ruta = IO.Path.Combine(IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNIFCExplt), periodoPDF)
                                            ' The old supplier's folder for this document type is
                                            ' kept when the period holds a PeriodoCerrado*.xml
                                            ' file, and that is reported through bEnPeriodosCerrados.
                                            If BorrarSiNoPeriodoCerrado(IO.Path.Combine(CPaEn.sOldNif, tipoDocumento), ruta) Then bEnPeriodosCerrados = True
                                        Next
                                    End If
                                    ' TIF periods: the .tif files of the old supplier folder are
                                    ' copied to a folder named with the new NIF in the same
                                    ' period, then the old folder is removed unless the period is
                                    ' closed. A failed copy skips the removal for that period.
                                    If CPaEn.arrPeriodosTIF IsNot Nothing Then
                                        For Each periodoTIF In CPaEn.arrPeriodosTIF
                                            'seleccionamos la cuenta explotacion del periodo y copiamos los tif para abajo
                                            Dim ruta = IO.Path.Combine(IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNIFCExplt), periodoTIF)
                                            Try
                                                'copiamos el directorio con los tif de baujo
                                                M_Arrays.CopiarDirectorio(IO.Path.Combine(ruta, CPaEn.sOldNif), IO.Path.Combine(ruta, CPaEn.sNewNIF), False, "*.tif", False)
                                            Catch ex As Exception
                                                Log(ex.ToString)
                                                Continue For
                                            End Try
                                            '29 de septiembre--para el caso de que no existan los pdf si se borra todo el directorio(cuentaexplotacion de año)
                                            If BorrarSiNoPeriodoCerrado(CPaEn.sOldNif, ruta) Then bEnPeriodosCerrados = True
                                        Next
                                    End If
                                End If
                                ' The account NIF change copies the whole old account folder to
                                ' the new NIF, then carries over tipoperiodo.xml and
                                ' datoscuentaexplotacion.xml.
                                If TipoTransaccion = ETipoTransaccion.CambioNifCuenta Then
                                    'si es cambio de nif copiamos la carpeta y todo el contenido y borramos lo viejo
                                    Try
                                        M_Arrays.CopiarDirectorio(IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNIFCExplt), IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNewNIF), False, "*.tif", False)
                                    Catch
                                    End Try

                                    Try
                                        If IO.File.Exists(IO.Path.Combine(IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNIFCExplt), "tipoperiodo.xml")) Then
                                            IO.File.Copy(IO.Path.Combine(IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNIFCExplt), "tipoperiodo.xml"), IO.Path.Combine(IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNewNIF), "tipoperiodo.xml"), True)
                                        End If
                                        If IO.File.Exists(IO.Path.Combine(IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNIFCExplt), "datoscuentaexplotacion.xml")) Then
                                            Try
                                                Dim datosCExplot = New Xml.XmlDocument
                                                datosCExplot.Load(IO.Path.Combine(IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNIFCExplt), "datoscuentaexplotacion.xml"))
                                                ' The account data file is saved into the new folder
                                                ' with the new nif. When the old account still has
                                                ' periods, the old copy is rewritten with its
                                                ' original nif and (Anterior) appended to its name,
                                                ' so a name X becomes X(Anterior).
                                                datosCExplot.DocumentElement.FirstChild.Attributes("nif").Value = CPaEn.sNewNIF
                                                datosCExplot.Save(IO.Path.Combine(IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNewNIF), "datoscuentaexplotacion.xml"))
                                                If Not sinPeriodos Then
                                                    datosCExplot.DocumentElement.FirstChild.Attributes("nif").Value = CPaEn.sNIFCExplt
                                                    datosCExplot.DocumentElement.FirstChild.Attributes("nombre").Value = datosCExplot.DocumentElement.FirstChild.Attributes("nombre").Value + "(Anterior)"
                                                    datosCExplot.Save(IO.Path.Combine(IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNIFCExplt), "datoscuentaexplotacion.xml"))
                                                End If
                                            Catch ex As Exception
                                                Log(ex.ToString)
                                            End Try
                                        End If
                                        ' When no period remained in the old index, the whole old
                                        ' account folder is deleted after its contents were copied
                                        ' above.
                                        If sinPeriodos Then IO.Directory.Delete(IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, CPaEn.sNIFCExplt), True)
                                    Catch
                                    End Try

                                End If
                            Catch ex As Exception
                                Log(ex.ToString)
                            End Try
                        Next
                    End If

                    'Guardamos el fichero Indx que indica que el IT deberá cambiarse.
                    Try
                        ' Last commit step: each recorded indx file is overwritten in the two-line
                        ' layout read earlier, with RutaXML= now giving the new XML relative to
                        ' Procesadas and Fecha= the current time, so later readers of the indx
                        ' file reach the copied XML.
                        If arrDocTrans IsNot Nothing Then
                            For Each doc In arrDocTrans
                                Dim sw As IO.StreamWriter
                                Try
                                    sw = New IO.StreamWriter(doc.IndxDoc, False)
                                    sw.NewLine = vbCrLf
                                    sw.WriteLine("RutaXML=" & doc.NewDoc)
                                    ' The H:m:ss.fff pattern leaves the hour and minute without
                                    ' zero padding.
                                    sw.WriteLine("Fecha=" & Format(Now, "yyyy-MM-dd H:m:ss.fff"))
                                Catch
                                Finally
                                    Try
                                        sw.Close()
                                    Catch
                                    End Try
                                End Try
                            Next
                        End If
                    Catch ex As Exception
                        Log(ex.ToString)
                    End Try
                End If
            Catch ex As Exception
                Log(ex.ToString)
            End Try
            'Cerramos y borramos los indxIt abiertos.
            If arrFactAbier IsNot Nothing Then
                ' Runs after both commit and rollback: each lock stream is closed and its .mod
                ' file deleted, with errors ignored per file so that every lock is attempted.
                For Each indxfact In arrFactAbier
                    Try
                        indxfact.FactAbierta.Close()
                        IO.File.Delete(indxfact.ruta)
                    Catch
                    End Try
                Next
            End If
        End Try
    End Function
    Public Function BorrarSiNoPeriodoCerrado(sOldNif As String, rutaCExplotPer As String) As Boolean
        Dim arrArchivosC() As String = Nothing
        '==================guardamos el ultimo arcgivo existente= zxml de un periodo cerradop=========
        arrArchivosC = IO.Directory.GetFiles(rutaCExplotPer, "PeriodoCerrado*.xml")
        If arrArchivosC Is Nothing OrElse arrArchivosC.Length = 0 Then
            Try
                IO.Directory.Delete(IO.Path.Combine(rutaCExplotPer, sOldNif), True)
            Catch
            End Try
        ElseIf arrArchivosC.Length > 0 Then
            Return True
        End If
        Return False

    End Function

End Module
