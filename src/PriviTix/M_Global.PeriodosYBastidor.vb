' Builds a period-closing electronic invoice XML, checks for a scanner, hands invoices or
' settlement periods to plugin windows on their own threads or to an external background sender,
' and finds and cleans 17-character identifiers (bastidores) in recognized text. The routines
' share module-level state: HiloPlugins and HiloPluginsPeriodos hold the worker threads,
' PuedeDigitalizar records the scanner result, and colTipoBastidores, strBastidores and
' strUltBastidor are reset and filled by ExtraerNumBastidor. ExtraerNumBastidor tries a cascade of
' regular expressions and passes the first candidate through CorregiNumBastidor.
' ValidarBastidorCorregido relies on EsNumeroNtn to reject candidates whose last 15 characters are
' all digits.
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions
Imports System.Xml
Imports PriviTix.DLLCOM

Partial Module M_Global


    ''' <summary>
    ''' Used as the seller's corporate name in every period-closing invoice that
    ''' CreacionPeriodoFacturaE writes.
    ''' </summary>
    Public Const C_Periodos_Cerrados As String = "PeriodoCerrado"


    ''' <summary>
    ''' Loads the EsqFacturaE template, fills buyer, seller, invoice header and a zero tax from the
    ''' period, removes the template sections it does not use, and saves the result in the period's
    ''' directory. It returns True after saving and False after logging any exception, in which case
    ''' no file may have been written.
    ''' </summary>
    Public Function CreacionPeriodoFacturaE(periodo As CPeriodoLiquidacion) As Boolean
        Try
            Dim NumCierres As Integer = NumeroCierres(periodo)

            Dim docXML As XmlDocument = New XmlDocument()
            docXML.LoadXml(My.Resources.EsqFacturaE)
            Dim BuyerNode As XmlNode = docXML.DocumentElement.SelectSingleNode("//Parties/BuyerParty")
            ' The template has both an Individual and a LegalEntity block for the buyer. Only the
            ' one that matches the account type is kept, and the person type code becomes "F" or
            ' "J".
            If periodo.m_CuentaExplotacion.Tipo = CEmpresa.Persona.Fisica Then
                BuyerNode.RemoveChild(BuyerNode("LegalEntity"))
                BuyerNode.SelectSingleNode("TaxIdentification/PersonTypeCode").InnerText = "F"
                BuyerNode.SelectSingleNode("TaxIdentification/ResidenceTypeCode").InnerText = "R"
                BuyerNode.SelectSingleNode("TaxIdentification/TaxIdentificationNumber").InnerText = periodo.m_CuentaExplotacion.NIF
                Dim st As String = periodo.m_CuentaExplotacion.Nombre
                ' Individual names are cut to their first 40 characters. Corporate names on the
                ' other branch are copied whole.
                If st.Length > 40 Then st = st.Substring(0, 40)

                BuyerNode.SelectSingleNode("Individual/Name").InnerText = st
                BuyerNode.SelectSingleNode("Individual/AddressInSpain/Address").InnerText = periodo.m_CuentaExplotacion.Direccion
                Dim CodPostN As Integer
                ' A numeric postcode is zero-padded to five digits, so "8001" becomes "08001". A
                ' non-numeric postcode leaves the template value unchanged.
                If Integer.TryParse(periodo.m_CuentaExplotacion.codPostal, CodPostN) Then BuyerNode.SelectSingleNode("Individual/AddressInSpain/PostCode").InnerText = Format(CodPostN, "00000")

                BuyerNode.SelectSingleNode("Individual/AddressInSpain/Town").InnerText = periodo.m_CuentaExplotacion.Ciudad
                BuyerNode.SelectSingleNode("Individual/AddressInSpain/Province").InnerText = periodo.m_CuentaExplotacion.Provincia
                ' A country longer than three characters is cut to its first three. An empty
                ' country, or one of three characters or fewer, is written as "ESP".
                If Not String.IsNullOrEmpty(periodo.m_CuentaExplotacion.Pais) AndAlso periodo.m_CuentaExplotacion.Pais.Length > 3 Then
                    BuyerNode.SelectSingleNode("Individual/AddressInSpain/CountryCode").InnerText = periodo.m_CuentaExplotacion.Pais.Substring(0, 3)
                Else
                    BuyerNode.SelectSingleNode("Individual/AddressInSpain/CountryCode").InnerText = "ESP"
                End If
            Else
                BuyerNode.RemoveChild(BuyerNode("Individual"))
                BuyerNode.SelectSingleNode("TaxIdentification/PersonTypeCode").InnerText = "J"
                BuyerNode.SelectSingleNode("TaxIdentification/ResidenceTypeCode").InnerText = "R"
                BuyerNode.SelectSingleNode("TaxIdentification/TaxIdentificationNumber").InnerText = periodo.m_CuentaExplotacion.NIF
                BuyerNode.SelectSingleNode("LegalEntity/CorporateName").InnerText = periodo.m_CuentaExplotacion.Nombre
                BuyerNode.SelectSingleNode("LegalEntity/AddressInSpain/Address").InnerText = periodo.m_CuentaExplotacion.Direccion
                If Integer.TryParse(periodo.m_CuentaExplotacion.codPostal, Nothing) Then BuyerNode.SelectSingleNode("LegalEntity/AddressInSpain/PostCode").InnerText = Format(Integer.Parse(periodo.m_CuentaExplotacion.codPostal), "00000")

                BuyerNode.SelectSingleNode("LegalEntity/AddressInSpain/Town").InnerText = periodo.m_CuentaExplotacion.Ciudad
                BuyerNode.SelectSingleNode("LegalEntity/AddressInSpain/Province").InnerText = periodo.m_CuentaExplotacion.Provincia
                If Not String.IsNullOrEmpty(periodo.m_CuentaExplotacion.Pais) AndAlso periodo.m_CuentaExplotacion.Pais.Length > 3 Then
                    BuyerNode.SelectSingleNode("LegalEntity/AddressInSpain/CountryCode").InnerText = periodo.m_CuentaExplotacion.Pais.Substring(0, 3)
                Else
                    BuyerNode.SelectSingleNode("LegalEntity/AddressInSpain/CountryCode").InnerText = "ESP"
                End If
            End If

            'Rellenamos el sellerParty/ 

            'Este emisor no nos sirve, tiene por nombre PERIODO CERRADO CUENTA DIGITALIZACION, solo nos sirve el NIF?
            Dim SellerNode As XmlNode = docXML.DocumentElement.SelectSingleNode("//Parties/SellerParty")

            ' The seller keeps only its LegalEntity block, named by C_Periodos_Cerrados.
            SellerNode.RemoveChild(SellerNode("Individual"))
            SellerNode.SelectSingleNode("LegalEntity/CorporateName").InnerText = C_Periodos_Cerrados

            Dim facturaNode As XmlNode = docXML.DocumentElement.SelectSingleNode("//Invoices/Invoice")
            ' The invoice number joins the period's Fecha with the closing count from
            ' NumeroCierres: a count of 3 gives Fecha followed by "-3". The issue date is today in
            ' yyyy-MM-dd form.
            facturaNode.SelectSingleNode("InvoiceHeader/InvoiceNumber").InnerText = periodo.Fecha & "-" & NumCierres.ToString
            facturaNode.SelectSingleNode("InvoiceIssueData/IssueDate").InnerText = Format(Now(), "yyyy-MM-dd")
            'periodoCerrado, calcular el número de factura como el número de periodos cerrados
            'insertamos un impuesto vacio para que no se queje de que no trae
            Dim tax As XmlDocument = New XmlDocument()
            ' A single tax line with type 01, rate 0.00 and base 0.00 is imported into
            ' TaxesOutputs so that the tax section is not left empty.
            tax.LoadXml("<Tax><TaxTypeCode>01</TaxTypeCode><TaxRate>0.00</TaxRate><TaxableBase><TotalAmount>0.00</TotalAmount></TaxableBase></Tax>")
            facturaNode("TaxesOutputs").AppendChild(docXML.ImportNode(tax.DocumentElement, True))

            ' The factoring, reimbursable-expense and withheld-amount nodes are removed from the
            ' template before saving.
            docXML.DocumentElement("FileHeader").RemoveChild(docXML.DocumentElement.SelectSingleNode("//FileHeader/FactoringAssignmentData"))

            Dim TotalNode As XmlNode = facturaNode.SelectSingleNode("InvoiceTotals")
            TotalNode.RemoveChild(TotalNode("ReimbursableExpenses"))
            TotalNode.RemoveChild(TotalNode("TotalReimbursableExpenses"))
            TotalNode.RemoveChild(TotalNode("AmountsWithheld"))

            ' The file is named "Periodo-" followed by Fecha and CuentaExplotacion, joined with no
            ' separator, plus ".xml". A second call for the same period overwrites the earlier
            ' file.
            docXML.Save(Path.Combine(periodo.Directorio, "Periodo-" & periodo.Fecha & periodo.CuentaExplotacion & ".xml"))

        Catch ex As Exception
            Log(ex)
            Return False
        End Try
        Return True

    End Function
    ''' <summary>
    ''' Validates the scanning component's licence, applies the Twain32 setting (any non-zero value
    ''' enables it), and asks for TWAIN devices. It returns True when at least one device is listed.
    ''' </summary>
    Public Function ComprobarEscaner() As Boolean
        Try
            'Probamos si puede digitalizar
            Dim pScannerDoc As Quabetra.ScanDoc = New Quabetra.ScanDoc
            pScannerDoc.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
            pScannerDoc.UsarTwain32 = (DLLCOM.CUserFact.m_Configuracion.USarTwain32 <> 0)
            Dim DispScaneres() As TWAINWorkingGroup.TWAIN.TW_IDENTITY = Nothing
            pScannerDoc.ObtenerDispositivos(DispScaneres)
            ' Only the no-device path clears PuedeDigitalizar. A successful check does not set it
            ' back to True.
            If DispScaneres Is Nothing OrElse DispScaneres.Length = 0 Then
                PuedeDigitalizar = False
                Return False
            End If

            Return True
        Catch ex As Exception
            ' After an exception is logged, control falls out of the function, which then returns
            ' its default value, False.
            Log(ex)
        End Try
    End Function

    ''' <summary>
    ''' Keeps only certified invoices, expense notes and electronic invoices. When any remain, it
    ''' opens the plugin window on a new thread so the calling thread is not blocked.
    ''' </summary>
    Public Sub EnviarDocPorPlugins(bEnviarTodos As Boolean, Facturas As DLLCOM.ColFacturas)
        Try

            Dim FacturasRecibidas As New ColFacturas

            If Not Facturas Is Nothing AndAlso Facturas.Count > 0 Then


                For Each doc As DLLCOM.CFactura In Facturas
                    If doc.TipoDocumento = C_FacturaCertificada Or doc.TipoDocumento = C_NotasGasto Or doc.TipoDocumento = C_FacturaElectronica Then
                        FacturasRecibidas.Add(doc)
                    End If
                Next

                'Lanzamos el envio de documentos a plugins, lo lanzamos en un hilo para que no 
                'afecte al funcionamiento del programa
                If FacturasRecibidas.Count > 0 Then
                    HiloPlugins = New Threading.Thread(AddressOf HiloEnvioAPlugins)
                    ' As a foreground thread, it keeps the process alive until the plugin window
                    ' closes.
                    HiloPlugins.IsBackground = False
                    HiloPlugins.SetApartmentState(Threading.ApartmentState.MTA)
                    ' The array order, flag first and collection second, must match the indexes
                    ' that HiloEnvioAPlugins reads.
                    HiloPlugins.Start(New Object() {bEnviarTodos, FacturasRecibidas})
                End If
            End If

        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Copies every period into a new collection and opens the plugin window for them on a
    ''' foreground MTA thread, with the same array layout as EnviarDocPorPlugins. A Nothing
    ''' collection raises inside the Try and is only logged.
    ''' </summary>
    Public Sub EnviarPeriodosPorPlugins(bEnviarTodos As Boolean, Periodos As DLLCOM.ColPeriodosLiquidacion)
        Try

            Dim PeriodosRecibidas As New ColPeriodosLiquidacion

            For Each doc As DLLCOM.CPeriodoLiquidacion In Periodos
                PeriodosRecibidas.Add(doc)
            Next
            'Lanzamos el envio de documentos a plugins, lo lanzamos en un hilo para que no 
            'afecte al funcionamiento del programa
            If PeriodosRecibidas.Count > 0 Then
                HiloPluginsPeriodos = New Threading.Thread(AddressOf HiloEnvioPeriodosAPlugins)
                HiloPluginsPeriodos.IsBackground = False
                HiloPluginsPeriodos.SetApartmentState(Threading.ApartmentState.MTA)
                HiloPluginsPeriodos.Start(New Object() {bEnviarTodos, PeriodosRecibidas})
            End If

        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The thread entry point unpacks obj(0) as the send-all flag and obj(1) as the invoice
    ''' collection.
    ''' </summary>
    Private Sub HiloEnvioAPlugins(obj As Object)

        Dim FrmAEnviar As New FrmEnviaraPlugins(CBool(obj(0)), CType(obj(1), DLLCOM.ColFacturas))
        ' Application.Run gives this thread its own message loop. The thread ends when
        ' FrmEnviaraPlugins closes.
        Application.Run(FrmAEnviar)
    End Sub
    Private Sub HiloEnvioPeriodosAPlugins(obj As Object)

        Dim FrmAEnviar As New FrmEnviaraPlugins(CBool(obj(0)), CType(obj(1), DLLCOM.ColPeriodosLiquidacion))
        Application.Run(FrmAEnviar)

    End Sub

    ''' <summary>
    ''' Inicia el proceso de enviar los documentos pasados por parametro a un subproceso, en este caso creamos un
    ''' archivo temporal donde escribimos el número de orden de las facturas; dejamos el subproceso
    ''' que lea ese archivo, enviemos los documentos y borre el archivo
    ''' </summary>
    ''' <param name="bTodosDocumentos">Indica si se debe enviar solo los NO enviados, o todos para ser actualizados</param>
    ''' <param name="FactAEnviar">ColFacturas, que incluye las facturas que se van a enviar</param>
    ''' <remarks></remarks>
    Friend Sub IniciarEnvioBG(bTodosDocumentos As Boolean, FactAEnviar As ColFacturas)
        ' An empty or Nothing collection starts no process and creates no temporary file.
        If FactAEnviar Is Nothing OrElse FactAEnviar.Count = 0 Then Exit Sub

        Dim fIch As String = IO.Path.GetTempFileName
        Dim escritor As New StreamWriter(fIch)

        For Each doc As CFactura In FactAEnviar
            ' Order numbers are written on one line, each followed by a space. Orders 12 and 15
            ' give "12 15 ".
            escritor.Write(doc.NumOrden & " ")
        Next

        ' The writer is closed before the process starts so that the file is complete when the
        ' child reads it.
        escritor.Close()

        Dim Process1 As New Process()
        Process1.StartInfo.Arguments = "-todos " & IIf(bTodosDocumentos, "1 ", "0 ") & "-archivo """ & fIch & """"
        Process1.StartInfo.UseShellExecute = False
        Process1.StartInfo.FileName = Path.Combine(PathDigiFactIn(), "NtnSendToPugBG.exe")
        ' The child process is started and not waited on. The caller does not delete the temporary
        ' file.
        Process1.Start()
    End Sub

    ''' <summary>
    ''' Reports a certificate as expired when the current local time is at or after its expiration
    ''' date, and logs both dates when it is.
    ''' </summary>
    Private Function X509CertCaducado(cert As X509Certificate2) As Boolean
        'Obtenemos fecha de valides
        Dim cFechaCaducidad As String = cert.GetExpirationDateString
        Dim dtfechaCaducidadCert As DateTime = DateTime.Parse(cFechaCaducidad)

        ' The expiration string is parsed with the current culture's date format, and
        ' DateTime.Compare returns 0 or more from the moment of expiry onward.
        If DateTime.Compare(DateTime.Now, dtfechaCaducidadCert) >= 0 Then
            Log("Fecha caducidad certificado: " & cFechaCaducidad)
            Log("Fecha caducidad certificado (DateTime): " & dtfechaCaducidadCert.ToString)
            Log("Fecha actual: " & DateTime.Now.ToString)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds the path of an index file under the processed folder. The subfolder depends on the
    ''' document type, and index numbers from 10000 upward are grouped into numbered buckets.
    ''' </summary>
    Friend Function rutaArchivoIndice(indx As String, tipoDocumento As String) As String
        Dim ArchivoIndice As String

        ' tipoDocumento is expected to be one of these three types, since no other case sets the
        ' base folder.
        Select Case tipoDocumento
            Case C_FacturaCertificada
                ArchivoIndice = Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, C_DIR_INDX)
            Case C_NotasGasto
                ArchivoIndice = Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, C_DIR_INDX_NOTAS)
            Case C_FacturaElectronica
                ArchivoIndice = Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, C_DIR_INDX_ELECTRONICA)
        End Select

        Try
            Dim lngIndx As Long
            If Long.TryParse(indx, lngIndx) Then
                ' Index 25000 gives Truncate(2.5) = 2, so the file goes in bucket folder "1".
                ' Index 9999 gives 0 and stays in the base folder. A non-numeric index is combined
                ' with the base folder unchanged.
                If Math.Truncate(lngIndx / 10000) > 0 Then
                    ArchivoIndice = Path.Combine(ArchivoIndice, Math.Truncate(lngIndx / 10000) - 1)
                End If
            End If
        Catch
        End Try
        Return Path.Combine(ArchivoIndice, indx)
    End Function

    ''' <summary>
    ''' Application.Exit closes the open forms. The process is then killed so that foreground
    ''' threads, such as the plugin threads, cannot keep it running. Failures during the kill are
    ''' ignored.
    ''' </summary>
    Private Sub SalirDigifactin()
        Application.Exit()
        Dim pProcess As Process = Process.GetCurrentProcess()
        Try
            pProcess.Kill()
            pProcess.WaitForExit()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Normalizes a recognized identifier. It removes separators, uppercases the text, replaces
    ''' known misread prefixes, and swaps letters that look like digits. With bCompleto, it also
    ''' makes the last five characters numeric.
    ''' </summary>
    Public Function CorregiNumBastidor(strNumBastidor As String, Optional bCompleto As Boolean = False) As String
        On Error GoTo L1
        Dim strNuevo As String

        strNuevo = Replace(strNumBastidor, " ", "")
        strNuevo = Replace(strNuevo, ".", "")
        strNuevo = Replace(strNuevo, "-", "")
        strNuevo = Replace(strNuevo, "*", "")
        strNuevo = Replace(strNuevo, "/", "")
        strNuevo = UCase(strNuevo)
        ' Prefix fixes run before the I-to-1 and O-to-0 swaps below. Otherwise "I3A" would already
        ' have become "13A" and would no longer match.
        If Left(strNuevo, 3) = "I3A" Then
            strNuevo = "WBA" & Right(strNuevo, Len(strNuevo) - 3)
        End If
        If Left(strNuevo, 3) = "W?A" Then
            strNuevo = "WBA" & Right(strNuevo, Len(strNuevo) - 3)
        End If
        If Left(strNuevo, 3) = "I~A" Then
            strNuevo = "WBA" & Right(strNuevo, Len(strNuevo) - 3)
        End If
        If Left(strNuevo, 3) = "~SB" Then
            strNuevo = "WB" & Right(strNuevo, Len(strNuevo) - 3)
        End If
        If Left(strNuevo, 3) = "W8A" Then
            strNuevo = "WBA" & Right(strNuevo, Len(strNuevo) - 3)
        End If
        If Left(strNuevo, 3) = "WM~" Then
            strNuevo = "WMW" & Right(strNuevo, Len(strNuevo) - 3)
        End If
        ' A prefix of "WMA" with "L" as the fifth character gets a "1" in that position, so
        ' "WMA0L..." becomes "WMA01...".
        If Left(strNuevo, 3) = "WMA" And Mid(strNuevo, 5, 1) = "L" Then
            strNuevo = Left(strNuevo, 4) & "1" & Right(strNuevo, Len(strNuevo) - 5)
        End If

        ' These swaps apply to the whole string, not only the digit positions, so every I, O, Q
        ' and Ó is replaced.
        strNuevo = Replace(strNuevo, "I", "1")
        strNuevo = Replace(strNuevo, "O", "0")
        strNuevo = Replace(strNuevo, "Q", "0")
        strNuevo = Replace(strNuevo, "Ó", "6")
        If bCompleto Then
            ' When the last five characters are not numeric, the result keeps only the first 12
            ' characters plus those five after remplazarLetrasXNumeros. Any characters in between
            ' are dropped for inputs longer than 17.
            If strNuevo.Length >= 17 Then
                If Not IsNumeric(Right(strNuevo, 5)) Then
                    strNuevo = Left(strNuevo, 12) & remplazarLetrasXNumeros(Right(strNuevo, 5))
                End If
            End If
        End If

        strNuevo = Replace(strNuevo, "Ñ", "N")

L0:
        On Error Resume Next
        CorregiNumBastidor = strNuevo
        Exit Function
L1:
        ' On an error, the message is shown and the function returns strNuevo as far as it had
        ' been processed.
        MsgBox(Err.Description, MsgBoxStyle.Exclamation)
        Resume L0
        Resume
    End Function

    ''' <summary>
    ''' Returns True only when every character has a code from 48 to 57, the ASCII digits. An empty
    ''' string also returns True, because the loop never runs.
    ''' </summary>
    Public Function EsNumeroNtn(cNombre As String) As Boolean
        On Error GoTo L1

        Dim nPos As Int16
        Dim cCaracter As String
        Dim nCaracter As Int16
        Dim nContLetras As Int16

        EsNumeroNtn = True

        nContLetras = Len(cNombre)
        For nPos = 1 To nContLetras
            cCaracter = Mid(cNombre, nPos, 1)
            nCaracter = Asc(cCaracter)
            If Not ((nCaracter >= 48 And nCaracter <= 57)) Then
                EsNumeroNtn = False
                Exit For
            End If
        Next
L0:
        On Error Resume Next
        Exit Function
L1:
        Resume L0
        Resume
    End Function

    ''' <summary>
    ''' Accepts a candidate only if all of these hold: it is exactly 17 characters long, its last
    ''' five characters are numeric, it contains no "~" or "?", and its last 15 characters are not
    ''' all digits. Every early exit returns the default False.
    ''' </summary>
    Public Function ValidarBastidorCorregido(strBastidor As String) As Boolean
        On Error GoTo L2

        Dim bRet As Boolean = False
        If Len(strBastidor) <> 17 Then Exit Function
        If Not IsNumeric(Right(strBastidor, 5)) Then Exit Function
        If InStr(1, strBastidor, "~") > 0 Then Exit Function
        If InStr(1, strBastidor, "?") > 0 Then Exit Function
        ' "WBA12345678901234" passes, because its last 15 start with "A". "W1234567890123456"
        ' fails, because its last 15 are all digits.
        If EsNumeroNtn(Right(strBastidor, 15)) Then Exit Function
        bRet = True
L1:
        On Error Resume Next
        ValidarBastidorCorregido = bRet
        Exit Function
L2:
        MsgBox(Err.Description, MsgBoxStyle.Exclamation)
        Resume L1
        Resume
    End Function

    ''' <summary>
    ''' Searches text for one identifier, trying stricter patterns first. The first pattern that
    ''' matches decides the branch. At most one cleaned candidate is stored per call, in
    ''' strUltBastidor and strBastidores, with type 0 in colTipoBastidores. The result is True when
    ''' one was stored.
    ''' </summary>
    Public Function ExtraerNumBastidor(strmat As String) As Boolean

        Dim bRet As Boolean = False
        Try
            ' The padding spaces let the delimiter groups at both ends of the patterns match at
            ' the start or end of the text.
            strmat = " " & strmat & " "

            ' The first pattern is 12 uppercase letters, digits or dashes, an optional space or
            ' dash, then five digits, with a non-word character on each side.
            Dim pattern As String = "(?:[\W|\D])([0-9-A-Z]{12}[\s|-]?[0-9]{5})\W"
            ' The result lists are recreated on every call, so they hold only this call's result.
            ' They stay empty when nothing matches.
            colTipoBastidores = New List(Of Int32)
            strBastidores = New List(Of String)
            Dim rg As New Regex(pattern)
            If rg.Matches(strmat).Count > 0 Then
                If rg.Matches(strmat).Item(0).Groups.Count > 0 Then
                    bRet = True
                    colTipoBastidores.Add(0)
                    ' Groups(1) is the number without the leading and trailing delimiter
                    ' characters. CorregiNumBastidor removes inner spaces, dots,
                    ' dashes, asterisks or slashes.
                    strUltBastidor = CorregiNumBastidor(rg.Matches(strmat).Item(0).Groups(1).Value, True)
                    strBastidores.Add(strUltBastidor)
                End If
            Else
                ' The second pattern is a 6-4-4-3 grouping, with an optional space or dash between
                ' groups and three digits at the end.
                pattern = "(?:[\W|\D])([0-9-A-Z]{6}[\s|-]?[0-9-A-Z]{4}[\s|-]?[0-9-A-Z]{4}[\s|-]?[0-9]{3})\W"
                Dim rg2 As New Regex(pattern)
                If rg2.Matches(strmat).Count > 0 Then
                    If rg2.Matches(strmat).Item(0).Groups.Count > 0 Then
                        bRet = True
                        colTipoBastidores.Add(0)
                        strUltBastidor = CorregiNumBastidor(rg2.Matches(strmat).Item(0).Groups(1).Value, True)
                        strBastidores.Add(strUltBastidor)
                    End If
                Else
                    ' The third pattern is case-insensitive and looks for a label such as
                    ' "bastidor" or "matricula" followed by at least 17 characters. Groups(0) is
                    ' the whole match, label included, and its spaces, colons and dashes are
                    ' removed before the next search.
                    pattern = "(?:.*bastidor|number|identifi|concepto|matricula|Bast.)(.{17,})"
                    Dim rg8 As New Regex(pattern, RegexOptions.IgnoreCase)
                    If rg8.Matches(strmat).Count > 0 Then
                        If rg8.Matches(strmat).Item(0).Groups.Count > 0 Then
                            strmat = Replace(rg8.Matches(strmat).Item(0).Groups(0).Value, " ", "")
                            strmat = Replace(strmat, ":", "")
                            strmat = Replace(strmat, "-", "")
                            strmat = " " & strmat & " "

                            pattern = "[0-9-A-Z]{12}[0-9OISB]{5}"
                            Dim rg7 As New Regex(pattern)
                            If rg7.Matches(strmat).Count > 0 Then
                                bRet = True
                                strmat = Left(rg7.Matches(strmat).Item(0).Value, 12) & Replace(Right(rg7.Matches(strmat).Item(0).Value, 5), "O", "0")
                                strmat = Left(rg7.Matches(strmat).Item(0).Value, 12) & Replace(Right(strmat, 5), "S", "5")
                                strmat = Left(rg7.Matches(strmat).Item(0).Value, 12) & Replace(Right(strmat, 5), "B", "8")
                                strmat = Left(rg7.Matches(strmat).Item(0).Value, 12) & Replace(Right(strmat, 5), "I", "1")


                                colTipoBastidores.Add(0)
                                strUltBastidor = CorregiNumBastidor(strmat, True)
                                strBastidores.Add(strUltBastidor)

                            Else
                                pattern = "[0-9-A-Z]{12}[0-9OISB]{5}"
                                Dim rg3 As New Regex(pattern)
                                If rg3.Matches(strmat).Count > 0 Then
                                    bRet = True
                                    colTipoBastidores.Add(0)
                                    strUltBastidor = CorregiNumBastidor(rg3.Matches(strmat).Item(0).Value, True)
                                    strBastidores.Add(strUltBastidor)

                                End If
                            End If
                        End If

                    Else
                        ' The last fallback looks for at least 17 characters between asterisks.
                        ' The surrounding .* make Groups(0) cover the whole line, so the length
                        ' check succeeds only when the line, once its spaces and asterisks are
                        ' removed, has exactly 17 characters.
                        pattern = "(?:.*)(\*{1}.{17,}\*{1})(?:.*)"
                        Dim rg10 As New Regex(pattern)
                        If rg10.Matches(strmat).Count > 0 Then
                            If rg10.Matches(strmat).Item(0).Groups.Count > 0 Then
                                strmat = Replace(rg10.Matches(strmat).Item(0).Groups(0).Value, " ", "")
                                strmat = Replace(strmat, "*", "")
                                If Len(strmat) = 17 Then
                                    bRet = True
                                    colTipoBastidores.Add(0)
                                    strUltBastidor = CorregiNumBastidor(strmat, True)
                                    strBastidores.Add(strUltBastidor)
                                End If
                            End If
                        Else
                            strmat = Replace(strmat, " ", "")
                            strmat = Replace(strmat, "-", "")
                            strmat = " " & strmat & " "
                            pattern = "(?:.*)(\*{1}.{17,}\*{1})(?:.*)"
                            Dim rg11 As New Regex(pattern)
                            If rg11.Matches(strmat).Count > 0 Then
                                If rg11.Matches(strmat).Item(0).Groups.Count > 0 Then
                                    bRet = True
                                    colTipoBastidores.Add(0)
                                    strUltBastidor = CorregiNumBastidor(rg11.Matches(strmat).Item(0).Value, True)
                                    strBastidores.Add(strUltBastidor)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Log(ex)
        End Try
        Return bRet

    End Function


End Module
