Imports System.Xml

Partial Friend Class FrmVisorPDF
    Inherits System.Windows.Forms.Form
    Private Const C_TOP_PNZONAS As Integer = 31

    ''' <summary>
    ''' Invoice being viewed: its Datos.PanelDatos is what pnZonas displays, and every selection
    ''' handler and both save paths read and rewrite it. It stays Nothing when a constructor leaves
    ''' early, for example when the index file is missing.
    ''' </summary>
    Private Factura As DLLCOM.CFactura
    ''' <summary>
    ''' When True, btnAceptar_Click closes the form with OK and saves nothing; the second
    ''' constructor also uses it to choose the read-only loading branch.
    ''' </summary>
    Private PeriodoCerrado As Boolean

    ''' <summary>
    ''' Supplier currently chosen; the supplier selection handlers overwrite it on every change and
    ''' the save paths pass it to RegistrarModificaciones.
    ''' </summary>
    Private Proveedor As PriviTix.DLLCOM.CProveedor
    ''' <summary>
    ''' Operating account currently chosen; kept in step with the account combos by their handlers
    ''' and passed to RegistrarModificaciones together with Proveedor.
    ''' </summary>
    Private CuentaEx As DLLCOM.CCuentaExplotacion
    Private cambiado As Boolean
    ''' <summary>
    ''' Path of the PDF shown in pdfViewerNew and read by LeerMetadatos; a value from the XML that
    ''' is not an existing path is resolved against a folder before use.
    ''' </summary>
    Private PDFFirmado As String
    ''' <summary>
    ''' Reference to the invoice XML: taken from the index file's first line or from the indx
    ''' argument, replaced by the newer XML path when a concurrent save is detected, and by the open
    ''' period's XML path in the closed-period save.
    ''' </summary>
    Private DocXML As String
    ''' <summary>
    ''' Filled by LeerMetadatos and shown by btnMetadatos; if nothing is read it stays Nothing and
    ''' the homologation label keeps its designer text.
    ''' </summary>
    Private Metadatos As Hashtable
    ''' <summary>
    ''' Date from the index file's second line at load; btnAceptar_Click compares it with a fresh
    ''' read of the same file to detect that another save happened in between.
    ''' </summary>
    Private FechaUltModificacion As Date
    ''' <summary>
    ''' Index file path; also the base of the .mod lock file created while saving, so two forms on
    ''' the same invoice share one lock.
    ''' </summary>
    Private rutaIndice As String


    ''' <summary>
    ''' Account the invoice had once loading finished; the account handlers compare the invoice's
    ''' account against it by reference to set bCuentaExpFacturaCambiada.
    ''' </summary>
    Private cuentaExpFacturaActual As DLLCOM.CCuentaExplotacion = Nothing
    ''' <summary>
    ''' Supplier the invoice had once loading finished, used the same way for
    ''' bProveedorFacturaCambiado.
    ''' </summary>
    Private proveedorFacturaActual As DLLCOM.CProveedor = Nothing
    ''' <summary>
    ''' Set by the supplier handlers when the invoice's supplier no longer is the load-time object;
    ''' it is never reset, so choosing the original again leaves it True.
    ''' </summary>
    Private bProveedorFacturaCambiado As Boolean = False
    ''' <summary>
    ''' Account counterpart of bProveedorFacturaCambiado, with the same one-way behaviour.
    ''' </summary>
    Private bCuentaExpFacturaCambiada As Boolean = False
    ''' <summary>
    ''' While True, FormClosing cancels any close; every path that closes the form on purpose sets
    ''' it to False just before calling Close.
    ''' </summary>
    Private ChapuImpedirCerrarConBotonVentana As Boolean = True

    ''' <summary>
    ''' Loads an invoice from in-memory XML nodes. Each field is first read as a child element; when
    ''' that element is absent, reading InnerText on Nothing throws, and the Catch reads the
    ''' attribute form instead, so both the element layout and the attribute layout of the invoice
    ''' node are accepted. tipoDoc decides PeriodoCerrado and the folder used for relative PDF
    ''' paths, and periodo feeds the liquidation period and CFactura.
    ''' </summary>
    Public Sub New(nodfactura As XmlNode, nodCabecera As XmlNode, tipoDoc As String, periodo As String)
        Dim ColDatosFac1 As PriviTix.DLLCOM.ColDatosFactura
        Dim tdoc As DLLCOM.CTipoDocumento
        Dim idProv As String
        Dim valor As String
        Dim fecha As String
        Dim numregiva As String
        Dim total As String
        Dim idCExFact As String


        InitializeComponent()


        ' Only these three exact strings open the invoice as closed-period; any other document
        ' type, including one with a different spelling or without the accent, is treated as open.
        If tipoDoc = "Factura Certificada" Or tipoDoc = "Nota de Gasto Certificada" Or tipoDoc = "Factura Electrónica" Then
            PeriodoCerrado = True
        Else
            PeriodoCerrado = False
        End If

        Try
            ' Element layout first (PDF_FIRMADO child), attribute layout (pdffirmado) as fallback;
            ' if neither exists the exception leaves the constructor.
            PDFFirmado = nodfactura("PDF_FIRMADO").InnerText
        Catch ex As Exception
            PDFFirmado = nodfactura.Attributes("pdffirmado").Value
        End Try

        ' A value that is not an existing path is taken as relative to NoProcesadas\tipoDoc; for
        ' example tipoDoc "Factura Electrónica" and "a.pdf" give NoProcesadas\Factura
        ' Electrónica\a.pdf. The combined path is not rechecked here; the viewer only navigates to
        ' it further down if it exists.
        If Not IO.File.Exists(PDFFirmado) Then
            'hay que cotejar la ruta
            PDFFirmado = System.IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.NoProcesadas, tipoDoc, PDFFirmado)

        End If

        ' The supplier and account lists are loaded once into shared CUserFact fields and reused
        ' by later forms; the combo code below matches items by object reference, which works
        ' because items and lookups come from these same shared objects.
        If DLLCOM.CUserFact.m_Proveedores Is Nothing Then
            DLLCOM.CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
        End If

        If DLLCOM.CUserFact.m_CuentasExplotacion Is Nothing Then
            DLLCOM.CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
        End If

        'Cargamos los datos del combo proveedores
        Try
            idProv = nodfactura("EMISOR")("NIF").InnerText
        Catch ex As Exception
            idProv = nodfactura("PROVEEDOR").Attributes("nif").Value
        End Try

        Try
            valor = nodfactura("NUMEROFACTURA").InnerText
        Catch ex As Exception
            valor = nodfactura.Attributes("numerofactura").Value
        End Try

        Try
            fecha = nodfactura("FECHA").InnerText
        Catch ex As Exception
            fecha = nodfactura.Attributes("fecha").Value
        End Try

        Try
            numregiva = nodfactura("NUMERO_REGISTRO_IVA").InnerText
        Catch ex As Exception
            numregiva = nodfactura.Attributes("numeroregistro").Value
        End Try

        Try
            total = nodfactura("TOTAL").InnerText
        Catch ex As Exception
            total = nodfactura.Attributes("total").Value
        End Try

        ' The account NIF comes from the header's NIF element when present, otherwise from the nif
        ' attribute of the invoice's CUENTAEXPLOTACION node.
        Try
            idCExFact = nodCabecera("NIF").InnerText
        Catch ex As Exception
            idCExFact = nodfactura("CUENTAEXPLOTACION").Attributes("nif").Value
        End Try


        ' A session supplier list, when set, is searched instead of the full list, the same choice
        ' cargarProveedores makes, so the object found is one of the combo's items. The first
        ' equal NIF wins; with no match Proveedor stays Nothing.
        If DLLCOM.CUserFact.ProveedoresSesion IsNot Nothing Then
            For Each prov In DLLCOM.CUserFact.ProveedoresSesion
                If prov.NIF = idProv Then
                    Proveedor = prov
                    Exit For
                End If
            Next
        Else
            For Each prov In DLLCOM.CUserFact.m_Proveedores
                If prov.NIF = idProv Then
                    Proveedor = prov
                    Exit For
                End If
            Next
        End If


        ' First account with an equal NIF wins; if none matches, CuentaEx stays Nothing.
        For Each CExp In DLLCOM.CUserFact.m_CuentasExplotacion
            If CExp.NIF = idCExFact Then
                CuentaEx = CExp
                Exit For
            End If
        Next

        'Rellenamos los combos NIF
        Call cargarProveedores()
        ' Both combos have to be filled before the selections below. Each cargar method also
        ' re-enables and focuses the visible combo, so the Enabled = False lines later in this
        ' constructor have to stay after these calls.
        Call cargarCuentasExplotacion()

        'y luego los Combos Txt
        ComboProveedor.SelectedItem = New ItemEmpresa(Proveedor)
        ' The supplier was already reselected by reference inside cargarProveedores when the list
        ' has more than one entry; the account is matched here by NIF through a wrapper around
        ' CuentaEx, whose NIF has to be readable for the comparison.
        Dim I As New ItemEmpresa(CuentaEx)

        For Each iec As ItemEmpresa In cmbCuentasExplotacion.Items
            If iec.Empresa.NIF = I.Empresa.NIF Then
                cmbCuentasExplotacion.SelectedItem = iec
                Exit For
            End If
        Next iec

        ' The PDF helper's licence is validated before any metadata is read. A positive return
        ' from LeerMetadatos is treated as an error and only logged, so loading continues without
        ' metadata.
        Dim pdfNTN As New RalraNix.PdfNet

        pdfNTN.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)

        If pdfNTN.LeerMetadatos(PDFFirmado, Metadatos) > 0 Then
            M_Global.Log(pdfNTN.UltimoError)
        End If
        If Not Metadatos Is Nothing Then
            ' Indexing a Hashtable with a key it lacks returns Nothing, which concatenates as an
            ' empty string, so the label then shows only the prefix.
            lbRefHomologación.Text = "Ref. de Homologacion : " & Metadatos("Referencia de Homologacion")
        End If
        If IO.File.Exists(PDFFirmado) Then
            Try
                ' The PDF is rendered by the browser control through a file URL; a navigation
                ' exception is swallowed here so the data panel still loads.
                pdfViewerNew.Navigate("file:///" & PDFFirmado)
            Catch ex As Exception

            End Try
        End If

        ColDatosFac1 = New PriviTix.DLLCOM.ColDatosFactura
        tdoc = New DLLCOM.CTipoDocumento
        tdoc.Tipo = tipoDoc
        tdoc.DigitalizacionCertificada = True

        ' Values are added as ATravesERP entries in a fixed order: number, date, IVA register
        ' number, total, one Base_Exenta per REGISTROSIVA node, then the liquidation period.
        Try
            'Añadimos los datos del numero, fecha, numero de registro IVA y total
            ColDatosFac1.Add(DLLCOM.CDatoFactura.ETipoDato.Numero, DLLCOM.CDatoFactura.ETipoIntroduccion.ATravesERP, valor)

            Try
                If Not String.IsNullOrEmpty(fecha) Then
                    Dim dtFecha As Date
                    ' An empty or unparseable date is skipped rather than added; TryParse uses the
                    ' current culture's date format.
                    If Date.TryParse(fecha, dtFecha) Then
                        ColDatosFac1.Add(DLLCOM.CDatoFactura.ETipoDato.Fecha, DLLCOM.CDatoFactura.ETipoIntroduccion.ATravesERP, dtFecha)
                    End If
                End If
            Catch ex As Exception
                M_Global.Log(ex)
            End Try

            ColDatosFac1.Add(DLLCOM.CDatoFactura.ETipoDato.NumeroRegistroIVA, DLLCOM.CDatoFactura.ETipoIntroduccion.ATravesERP, numregiva)

            If Not String.IsNullOrEmpty(total) AndAlso Not String.IsNullOrEmpty(total) Then
                ColDatosFac1.Add(DLLCOM.CDatoFactura.ETipoDato.Total, DLLCOM.CDatoFactura.ETipoIntroduccion.ATravesERP, total)
            End If

            'tambien añadimos el registro iva 
            Dim nNoderesiva As XmlNodeList = nodfactura.SelectNodes("REGISTROSIVA")
            ' Only the first REGISTROIVA child of each REGISTROSIVA node is read, with the same
            ' element-then-attribute fallback; an entry is added only when its base has text.
            If nNoderesiva IsNot Nothing Then
                For Each nRegIva As XmlNode In nNoderesiva
                    Dim baseimponible As String
                    Try
                        baseimponible = nRegIva("REGISTROIVA")("BASEIMPONIBLE").InnerText
                    Catch ex As Exception
                        baseimponible = nRegIva("REGISTROIVA").Attributes("baseimponible").Value
                    End Try
                    If Not String.IsNullOrEmpty(baseimponible) Then
                        ColDatosFac1.Add(DLLCOM.CDatoFactura.ETipoDato.Base_Exenta, DLLCOM.CDatoFactura.ETipoIntroduccion.ATravesERP, baseimponible)
                    End If
                Next
            End If
            Try
                If Not String.IsNullOrEmpty(periodo) Then
                    ' periodo is read as month, hyphen, year and stored as year, comma, month; for
                    ' example a month of 3 is stored as the year followed by ",3". Text without a
                    ' hyphen or with non-numeric parts throws, and the Catch only logs it.
                    Dim mes As Integer = periodo.Split("-")(0)
                    Dim annyo As Integer = periodo.Split("-")(1)

                    ColDatosFac1.Add(DLLCOM.CDatoFactura.ETipoDato.PeriodoLiquidacion, DLLCOM.CDatoFactura.ETipoIntroduccion.ATravesERP, annyo & "," & mes)
                End If
            Catch ex As Exception
                M_Global.Log(ex)
            End Try

            ' CFactura builds its own data from the same nodes; the data panel shown is built from
            ' Factura.Datos.
            Factura = New PriviTix.DLLCOM.CFactura(nodfactura, nodCabecera, tipoDoc, periodo)

            ' For an unverified invoice the arithmetic check runs now. Only sum, total and
            ' base/IVA mismatches produce a message, which is put in front of MensajesError and
            ' shown by FrmVisorPDF_Shown once the form appears.
            If Not Factura.Verificada Then
                Dim resultadoComprob As Integer = Factura.Datos.ComprobarFactura(False, True)
                If resultadoComprob = DLLCOM.ComprobarDatos.TipoError.SumaNoCoincide Or resultadoComprob = DLLCOM.ComprobarDatos.TipoError.TotalIncorrecto Or resultadoComprob = DLLCOM.ComprobarDatos.TipoError.BaseIvaIncorrecto Then
                    DLLCOM.CUserFact.MensajesError = "Al comprobar los datos del documento se ha detectado lo siguiente: " & vbNewLine & Factura.Datos.CasoExcepcion(resultadoComprob) & vbNewLine & DLLCOM.CUserFact.MensajesError
                End If
            End If

            ' Detail-line data get their control boxes by matching the invoice's ColLineasDetalle
            ' against the detail lines read by OCR.
            For Each dFact In Factura.Datos
                If dFact.IdDato = DLLCOM.CDatoFactura.ETipoDato.LineasDetalle Then
                    dFact.CntrlDato.LineasDetalleCajaControles = UseQueryFormRecognizer.MatchLineasDetalleFacturaToLineasDetalleOCR(Factura.ColLineasDetalle)
                End If
            Next

            pnZonas.Controls.Add(Factura.Datos.PanelDatos)

            ' Once loading reaches this point, this constructor leaves the form read-only: no
            ' cancel button, no change of supplier or account, and a disabled data panel, so the
            ' form is left through btnAceptar.
            btnCancelar.Visible = False
            cmbCuentasExplotacion.Enabled = False
            btnEdCuentas.Enabled = False

            ComboProveedor.Enabled = False
            btnEdProveedor.Enabled = False

            pnZonas.Enabled = False

            ' The information text is an RTF resource string, turned into UTF-8 bytes so
            ' RichTextBox.LoadFile can read it from a stream.
            Dim byteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(My.Resources.VisorDocumentos)
            Dim ms As New System.IO.MemoryStream(byteArray)

            rtBInfo.LoadFile(ms, RichTextBoxStreamType.RichText)

            ' With MostrarInfo 0 the information column starts hidden: the click handler is called
            ' directly, and since bYaDesplazado is still False it toggles the column, closing it
            ' when it starts open.
            If DLLCOM.CUserFact.m_Configuracion.MostrarInfo = 0 Then
                Me.btnDesplazamiento_MouseClick(Me, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
            End If

            If DLLCOM.CUserFact.m_Configuracion.ExtenderPlugins Then
                btnRegistroPlugins.Visible = True
            End If
            ' Snapshots of the supplier and account as loaded, compared later by reference in the
            ' selection handlers. The casts read SelectedItem, so they need an item selected in
            ' each combo.
            If Not IsNothing(ComboProveedor.SelectedIndex) Then
                If CType(ComboProveedor.SelectedItem, ItemEmpresa).Empresa IsNot Nothing Then
                    Me.proveedorFacturaActual = CType(ComboProveedor.SelectedItem, ItemEmpresa).Empresa
                End If
            End If

            If CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa).Empresa IsNot Nothing Then
                cuentaExpFacturaActual = CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa).Empresa
            End If


            pdfViewerNew.Focus()


        Catch ex As Exception
            M_Global.Log(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Loads an invoice from an index reference. With GestionPeriodosCerrados 0, indx names an
    ''' index file whose first line is key=XML reference and whose second is key=last modification
    ''' date; with any other value indx is an XML path and an invoice number separated by '|'.
    ''' bPeriodoCerrado is used as given and picks the read-only or editable branch. An early exit
    ''' leaves Factura Nothing after showing a message.
    ''' </summary>
    Public Sub New(indx As String, bPeriodoCerrado As Boolean, tipoDocumento As String)
        Dim idProv As String
        Dim idCEx As String
        Dim nifProv As String

        InitializeComponent()

        ' Clears messages left by earlier forms, so FrmVisorPDF_Shown only shows those produced by
        ' this load.
        DLLCOM.CUserFact.MensajesError = ""

        PeriodoCerrado = bPeriodoCerrado

        Windows.Forms.Application.EnableVisualStyles()

        Dim indexac As New XmlDocument
        Dim lineas() As String
        Dim ds As IO.StreamReader
        Dim rutacarpeta As String
        Dim numfac As String


        ' The index folder depends on document type: indx for invoices, indxNotas for certified
        ' expense notes and indxElectronica for electronic invoices.
        If DLLCOM.CUserFact.m_Configuracion.GestionPeriodosCerrados = 0 Then
            rutacarpeta = IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, "indx")
            If tipoDocumento = "Nota de Gasto Certificada" Then
                rutacarpeta = IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, "indxNotas")
            ElseIf tipoDocumento = "Factura Electrónica" Then
                rutacarpeta = IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, "indxElectronica")
            End If
            Dim nindice As Long
            Try
                If Long.TryParse(indx, nindice) Then
                    ' Numeric indexes are spread over subfolders of 10000: the subfolder is the
                    ' truncated quotient minus one. For indx 25000, 25000/10000 truncates to 2,
                    ' giving subfolder "1"; for 9999 the quotient truncates to 0 and the file
                    ' stays in the base folder. Non-numeric names also stay in the base folder.
                    If Math.Truncate(nindice / 10000) > 0 Then
                        rutacarpeta = IO.Path.Combine(rutacarpeta, CStr(Math.Truncate(nindice / 10000) - 1))
                    End If
                End If
            Catch
            End Try
            rutaIndice = IO.Path.Combine(rutacarpeta, indx)
            Try
                If Not IO.File.Exists(rutaIndice) Then
                    M_Global.terminarEsperaPlain()
                    MessageBox.Show("El archivo indice ha sido eliminado", My.Resources.ResourceManager.GetString("C_APPLICATION_NAME"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                ds = New IO.StreamReader(rutaIndice)
                ' The text is split on CR only, so lines after the first keep a leading LF;
                ' splitting the second line at '=' leaves that LF in the unused key part.
                lineas = ds.ReadToEnd().Split(vbCr)


                ' The first line is split at its first '=' only, so an XML reference that contains
                ' '=' is kept whole; the date line is split at every '=', so its value has to
                ' contain none.
                DocXML = lineas(0).Split(New Char() {"="c}, 2)(1)
                FechaUltModificacion = DateTime.Parse(lineas(1).Split("=")(1))
                ' ObtenerFacturaXML turns DocXML into XML text for indexac. The Finally closes the
                ' reader, including after the Exit Sub above, where it was never opened and the
                ' inner Try absorbs the failure.
                indexac.LoadXml(M_Utilidades.ObtenerFacturaXML(DocXML))

            Finally

                Try
                    ds.Close()
                Catch

                End Try
            End Try
        Else
            Dim docInfoDoc As XmlDocument = New XmlDocument
            ' The argument is split at '|' into the XML path and the invoice number; without '|'
            ' reading arrayDatos(1) throws, and there is no Catch for it in this constructor.
            Dim arrayDatos() As String = indx.Split("|")
            numfac = arrayDatos(1)
            indx = arrayDatos(0)
            ' A path that does not exist is tried again under NoProcesadas\tipoDocumento; if that
            ' also fails, a message is shown and the form is left without an invoice.
            If Not IO.File.Exists(indx) Then
                Dim rutas As String = IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.NoProcesadas, tipoDocumento)
                indx = IO.Path.Combine(rutas, indx)
            End If
            If Not IO.File.Exists(indx) Then

                MsgBox("La factura no existe", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Factura no encontrada")
                Exit Sub
            End If
            docInfoDoc.Load(indx)
            ' Only the root element's XML is copied into indexac, which leaves the declaration
            ' out.
            indexac.LoadXml(docInfoDoc.DocumentElement.OuterXml)
            DocXML = indx
        End If


        ' Read-only branch: values are read in element layout, and the single Try logs any failure
        ' and leaves the form populated as far as it got.
        If PeriodoCerrado Then
            PDFFirmado = indexac.DocumentElement.SelectSingleNode("//FACTURA/PDF_FIRMADO").InnerText
            If Not IO.File.Exists(PDFFirmado) Then
                ' A PDF path that does not exist is taken as relative to the folder of the XML
                ' file that RutaXML derives from DocXML.
                PDFFirmado = IO.Path.Combine(IO.Path.GetDirectoryName(M_Utilidades.RutaXML(DocXML)), PDFFirmado)
            End If

            'Obtenemos los datos a primera vista
            Try

                If DLLCOM.CUserFact.m_Proveedores Is Nothing Then
                    DLLCOM.CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
                End If

                If DLLCOM.CUserFact.m_CuentasExplotacion Is Nothing Then
                    DLLCOM.CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                End If

                'Obtenemos el Objeto Proveedor
                idProv = indexac.DocumentElement.SelectSingleNode("//FACTURA/EMISOR/NIF").InnerText
                If DLLCOM.CUserFact.ProveedoresSesion IsNot Nothing Then
                    For Each prov In DLLCOM.CUserFact.ProveedoresSesion
                        If prov.NIF = idProv Then
                            Proveedor = prov
                            Exit For
                        End If
                    Next
                Else
                    For Each prov In DLLCOM.CUserFact.m_Proveedores
                        If prov.NIF = idProv Then
                            Proveedor = prov
                            Exit For
                        End If
                    Next
                End If

                'Obtenemos el objeto CuentaExp
                If DLLCOM.CUserFact.m_Configuracion.GestionPeriodosCerrados = 0 Then
                    ' The receiver NIF is the text of CABECERA/RECEPTOR in index mode and of
                    ' CIERRE/RECEPTOR/NIF in direct-XML mode.
                    idCEx = indexac.DocumentElement.SelectSingleNode("//CABECERA/RECEPTOR").InnerText
                Else
                    idCEx = indexac.DocumentElement.SelectSingleNode("//CIERRE/RECEPTOR/NIF").InnerText
                End If

                For Each CExp In DLLCOM.CUserFact.m_CuentasExplotacion
                    If CExp.NIF = idCEx Then
                        CuentaEx = CExp
                        Exit For
                    End If
                Next


                'Rellenamos los combos NIF
                Call cargarProveedores()
                Call cargarCuentasExplotacion()

                'y luego los Combos Txt
                ComboProveedor.SelectedItem = New ItemEmpresa(Proveedor)
                Dim I As New ItemEmpresa(CuentaEx)

                For Each iec As ItemEmpresa In cmbCuentasExplotacion.Items
                    If iec.Empresa.NIF = I.Empresa.NIF Then
                        cmbCuentasExplotacion.SelectedItem = iec
                        Exit For
                    End If
                Next iec


                Dim pdfNTN As New RalraNix.PdfNet

                pdfNTN.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)

                If pdfNTN.LeerMetadatos(PDFFirmado, Metadatos) > 0 Then
                    M_Global.Log(pdfNTN.UltimoError)
                End If
                If Not Metadatos Is Nothing Then
                    lbRefHomologación.Text = "Ref. de Homologacion : " & Metadatos("Referencia de Homologacion")
                End If


                If IO.File.Exists(PDFFirmado) Then
                    Try
                        pdfViewerNew.Navigate("file:///" & PDFFirmado)
                    Catch ex As Exception


                    End Try
                End If


                If DLLCOM.CUserFact.m_Configuracion.GestionPeriodosCerrados = 0 Then
                    ' In index mode CFactura gets no invoice number; in direct-XML mode numfac
                    ' picks the invoice inside a file that can hold several.
                    Factura = New DLLCOM.CFactura(DocXML, tipoDocumento, Nothing)
                Else

                    Factura = New DLLCOM.CFactura(DocXML, tipoDocumento, numfac)
                End If
                If Not Factura.Verificada Then
                    Dim resultadoComprob As Integer = Factura.Datos.ComprobarFactura(False, True)
                    If resultadoComprob = DLLCOM.ComprobarDatos.TipoError.SumaNoCoincide Or resultadoComprob = DLLCOM.ComprobarDatos.TipoError.TotalIncorrecto Or resultadoComprob = DLLCOM.ComprobarDatos.TipoError.BaseIvaIncorrecto Then
                        DLLCOM.CUserFact.MensajesError = "Al comprobar los datos del documento se ha detectado lo siguiente: " & vbNewLine & Factura.Datos.CasoExcepcion(resultadoComprob) & vbNewLine & DLLCOM.CUserFact.MensajesError
                    End If
                End If

                For Each dFact In Factura.Datos
                    If dFact.IdDato = DLLCOM.CDatoFactura.ETipoDato.LineasDetalle Then
                        dFact.CntrlDato.LineasDetalleCajaControles = UseQueryFormRecognizer.MatchLineasDetalleFacturaToLineasDetalleOCR(Factura.ColLineasDetalle)
                    End If
                Next


                pnZonas.Controls.Add(Factura.Datos.PanelDatos)

                Dim byteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(My.Resources.VisorDocumentos)
                Dim ms As New System.IO.MemoryStream(byteArray)

                rtBInfo.LoadFile(ms, RichTextBoxStreamType.RichText)

                If DLLCOM.CUserFact.m_Configuracion.MostrarInfo = 0 Then
                    Me.btnDesplazamiento_MouseClick(Me, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If

                If DLLCOM.CUserFact.m_Configuracion.ExtenderPlugins Then
                    btnRegistroPlugins.Visible = True
                End If

                If CType(ComboProveedor.SelectedItem, ItemEmpresa).Empresa IsNot Nothing Then
                    proveedorFacturaActual = CType(ComboProveedor.SelectedItem, ItemEmpresa).Empresa
                End If

                If CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa).Empresa IsNot Nothing Then
                    cuentaExpFacturaActual = CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa).Empresa
                End If

                btnCancelar.Visible = False
                cmbCuentasExplotacion.Enabled = False
                btnEdCuentas.Enabled = False

                ComboProveedor.Enabled = False
                btnEdProveedor.Enabled = False

                pdfViewerNew.Focus()

            Catch ex As Exception
                M_Global.Log(ex)
            End Try

        Else

            'Obtenemos los datos a primera vista
            If DLLCOM.CUserFact.m_Configuracion.GestionPeriodosCerrados = 0 Then
                ' Editable branch. Index mode reads the element layout; direct-XML mode finds the
                ' invoice by XPath on its numerofactura attribute and reads its PDF, account and
                ' supplier from attributes.
                idCEx = indexac.DocumentElement.SelectSingleNode("//CABECERA/RECEPTOR").InnerText
                nifProv = indexac.DocumentElement.SelectSingleNode("//FACTURA/EMISOR/NIF").InnerText
                PDFFirmado = indexac.DocumentElement.SelectSingleNode("//FACTURA/PDF_FIRMADO").InnerText
            Else
                If PeriodoCerrado Then
                    idCEx = indexac.DocumentElement.SelectSingleNode("//CIERRE/RECEPTOR/NIF").InnerText
                Else
                    Dim nodoFactura As XmlNode = indexac.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@numerofactura='" & numfac & "']")
                    PDFFirmado = nodoFactura.Attributes("pdffirmado").Value
                    idCEx = nodoFactura.SelectSingleNode("CUENTAEXPLOTACION").Attributes("nif").Value
                    nifProv = nodoFactura.SelectSingleNode("PROVEEDOR").Attributes("nif").Value
                End If
            End If
            ' Same resolution of a relative PDF path against the folder of the invoice XML as in
            ' the read-only branch.
            If Not IO.File.Exists(PDFFirmado) Then
                PDFFirmado = System.IO.Path.Combine(IO.Path.GetDirectoryName(M_Utilidades.RutaXML(DocXML)), PDFFirmado)
            End If

            Try
                If DLLCOM.CUserFact.m_Proveedores Is Nothing Then
                    DLLCOM.CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
                End If

                If DLLCOM.CUserFact.m_CuentasExplotacion Is Nothing Then
                    DLLCOM.CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                End If

                'Cargamos los datos del combo proveedores
                If DLLCOM.CUserFact.ProveedoresSesion IsNot Nothing Then
                    For Each prov In DLLCOM.CUserFact.ProveedoresSesion
                        If prov.NIF = nifProv Then
                            Proveedor = prov
                            Exit For
                        End If
                    Next
                Else
                    For Each prov In DLLCOM.CUserFact.m_Proveedores
                        If prov.NIF = nifProv Then
                            Proveedor = prov
                            Exit For
                        End If
                    Next
                End If

                For Each CExp In DLLCOM.CUserFact.m_CuentasExplotacion
                    If CExp.NIF = idCEx Then
                        CuentaEx = CExp
                        Exit For
                    End If
                Next

                'y luego los Combos Txt
                cargarProveedores()
                cargarCuentasExplotacion()

                ComboProveedor.SelectedItem = New ItemEmpresa(Proveedor)
                Dim I As New ItemEmpresa(CuentaEx)
                For Each iec As ItemEmpresa In cmbCuentasExplotacion.Items
                    If iec.Empresa.NIF = I.Empresa.NIF Then
                        cmbCuentasExplotacion.SelectedItem = iec
                        Exit For
                    End If
                Next iec

                Dim pdfNTN As New RalraNix.PdfNet

                pdfNTN.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)
                If pdfNTN.LeerMetadatos(PDFFirmado, Metadatos) > 0 Then
                    M_Global.Log(pdfNTN.UltimoError)
                End If
                If Not Metadatos Is Nothing Then
                    lbRefHomologación.Text = "Ref. de Homologacion : " & Metadatos("Referencia de Homologacion")
                End If

                If IO.File.Exists(PDFFirmado) Then
                    Try
                        pdfViewerNew.Navigate("file:///" & PDFFirmado)
                    Catch ex As Exception
                        ' Here a navigation failure is logged instead of being swallowed.
                        M_Global.Log(ex)
                    End Try
                End If

                If DLLCOM.CUserFact.m_Configuracion.GestionPeriodosCerrados = 0 Then
                    Factura = New DLLCOM.CFactura(DocXML, tipoDocumento, Nothing)
                Else

                    Factura = New DLLCOM.CFactura(DocXML, tipoDocumento, numfac)

                End If
                If Not Factura.Verificada Then
                    Dim resultadoComprob As Integer = Factura.Datos.ComprobarFactura(False, True)
                    If resultadoComprob = DLLCOM.ComprobarDatos.TipoError.SumaNoCoincide Or resultadoComprob = DLLCOM.ComprobarDatos.TipoError.TotalIncorrecto Or resultadoComprob = DLLCOM.ComprobarDatos.TipoError.BaseIvaIncorrecto Then
                        DLLCOM.CUserFact.MensajesError = "Al comprobar los datos del documento se ha detectado lo siguiente: " & vbNewLine & Factura.Datos.CasoExcepcion(resultadoComprob) & vbNewLine & DLLCOM.CUserFact.MensajesError
                    End If
                End If


                For Each dFact In Factura.Datos
                    ' This branch identifies detail-line data through dFact.Tipo.idTipoDato; the
                    ' other loading paths use dFact.IdDato.
                    If dFact.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.LineasDetalle Then
                        dFact.CntrlDato.LineasDetalleCajaControles = UseQueryFormRecognizer.MatchLineasDetalleFacturaToLineasDetalleOCR(Factura.ColLineasDetalle)
                    End If
                Next


                pnZonas.Controls.Add(Factura.Datos.PanelDatos)

                ' Pickers and edit buttons are locked only for closed periods; otherwise the user
                ' may reassign supplier and account, and the data panel stays enabled.
                If PeriodoCerrado Then
                    btnCancelar.Visible = False
                    cmbCuentasExplotacion.Enabled = False
                    btnEdCuentas.Enabled = False

                    ComboProveedor.Enabled = False
                    btnEdProveedor.Enabled = False

                End If

                Dim byteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(My.Resources.VisorDocumentos)
                Dim ms As New System.IO.MemoryStream(byteArray)

                rtBInfo.LoadFile(ms, RichTextBoxStreamType.RichText)

                If DLLCOM.CUserFact.m_Configuracion.MostrarInfo = 0 Then
                    Me.btnDesplazamiento_MouseClick(Me, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If

                If DLLCOM.CUserFact.m_Configuracion.ExtenderPlugins Then
                    btnRegistroPlugins.Visible = True
                End If
                'guardamos los valores actuales
                If CType(ComboProveedor.SelectedItem, ItemEmpresa).Empresa IsNot Nothing Then
                    ' Load-time snapshots for change detection, taken after the combos have been
                    ' filled and selected.
                    proveedorFacturaActual = CType(ComboProveedor.SelectedItem, ItemEmpresa).Empresa
                End If

                If CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa).Empresa IsNot Nothing Then
                    cuentaExpFacturaActual = CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa).Empresa
                End If

                pdfViewerNew.Focus()


            Catch ex As Exception
                M_Global.Log(ex)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Refills the supplier name combo with ItemEmpresa wrappers and the NIF combo with the
    ''' CProveedor objects themselves, in the same order, from the session list if set, else from
    ''' the full list. A single entry is selected automatically and, when bNoMasProveedores is set,
    ''' locked; with more entries the item wrapping Proveedor is selected by reference. It ends by
    ''' applying the MostrarPorNombre display mode, which also sets Enabled and focus.
    ''' </summary>
    Private Sub cargarProveedores()
        ' Items.Count is used as a Boolean here, so the clear runs for any nonzero count.
        If Me.ComboProveedor.Items.Count Then Me.ComboProveedor.Items.Clear()
        If Me.cmbProveedorNIF.Items.Count Then Me.cmbProveedorNIF.Items.Clear()

        If DLLCOM.CUserFact.ProveedoresSesion IsNot Nothing Then
            For Each prov As DLLCOM.CProveedor In DLLCOM.CUserFact.ProveedoresSesion
                ComboProveedor.Items.Add(New ItemEmpresa(prov))
                cmbProveedorNIF.Items.Add(prov)
            Next

            ' With exactly one supplier it is selected directly, which raises the selection
            ' handler and sets Proveedor even if the NIF lookup found nothing.
            If Me.ComboProveedor.Items.Count = 1 Then
                Me.ComboProveedor.SelectedIndex = 0

                If DLLCOM.CUserFact.bNoMasProveedores Then
                    Me.ComboProveedor.Enabled = False
                    Me.btnMasProv.Enabled = False
                    Me.cmbProveedorNIF.Enabled = False
                End If
            Else
                If Proveedor IsNot Nothing Then
                    For Each item As ItemEmpresa In ComboProveedor.Items
                        If item.Empresa Is Proveedor Then
                            Me.ComboProveedor.SelectedItem = item
                            Exit For
                        End If
                    Next
                End If

            End If
        Else
            If DLLCOM.CUserFact.m_Proveedores IsNot Nothing Then
                For Each prov As DLLCOM.CProveedor In DLLCOM.CUserFact.m_Proveedores

                    ComboProveedor.Items.Add(New ItemEmpresa(prov))
                    cmbProveedorNIF.Items.Add(prov)
                Next
                If Me.ComboProveedor.Items.Count = 1 Then
                    Me.ComboProveedor.SelectedIndex = 0

                    If DLLCOM.CUserFact.bNoMasProveedores Then
                        Me.ComboProveedor.Enabled = False
                        Me.btnMasProv.Enabled = False
                    End If
                Else
                    If Proveedor IsNot Nothing Then
                        For Each item As ItemEmpresa In ComboProveedor.Items
                            If item.Empresa Is Proveedor Then
                                Me.ComboProveedor.SelectedItem = item
                                Exit For
                            End If
                        Next
                    End If

                End If
            End If
        End If
        ' MostrarPorNombre 1 shows the name combo and any other value the NIF combo; the hidden
        ' one is also disabled so it cannot take input. The menu check mirrors the setting,
        ' checked meaning the NIF view.
        tsmnMostrarPorNIF.Checked = (DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 0)
        If DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 1 Then
            cmbProveedorNIF.Visible = False
            cmbProveedorNIF.Enabled = False
            ComboProveedor.Visible = True
            ComboProveedor.Enabled = True
            ComboProveedor.Focus()
        Else
            cmbProveedorNIF.Visible = True
            cmbProveedorNIF.Enabled = True
            cmbProveedorNIF.Focus()
            ComboProveedor.Visible = False
            ComboProveedor.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Account counterpart of cargarProveedores: wrappers go into the name combo and the account
    ''' objects into the NIF combo, a single account is selected automatically, otherwise CuentaEx
    ''' is reselected by reference, and the display mode is applied last.
    ''' </summary>
    Private Sub cargarCuentasExplotacion()

        If Me.cmbCuentasExplotacion.Items.Count Then Me.cmbCuentasExplotacion.Items.Clear()
        If Me.cmbCuentasExplotacionNIF.Items.Count Then Me.cmbCuentasExplotacionNIF.Items.Clear()
        If DLLCOM.CUserFact.m_CuentasExplotacion IsNot Nothing Then

            For Each cuenta As DLLCOM.CCuentaExplotacion In DLLCOM.CUserFact.m_CuentasExplotacion
                cmbCuentasExplotacion.Items.Add(New ItemEmpresa(cuenta))
                cmbCuentasExplotacionNIF.Items.Add(cuenta)
            Next
            If Me.cmbCuentasExplotacion.Items.Count = 1 Then
                Me.cmbCuentasExplotacion.SelectedIndex = 0
            Else
                If CuentaEx IsNot Nothing Then
                    For Each item As ItemEmpresa In cmbCuentasExplotacion.Items
                        If item.Empresa Is CuentaEx Then
                            Me.cmbCuentasExplotacion.SelectedItem = item
                            Exit For
                        End If
                    Next
                End If

            End If
        End If
        ' Same display-mode rule as for suppliers; both methods set the shared menu check from the
        ' same setting, so they cannot disagree.
        tsmnMostrarPorNIF.Checked = (DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 0)
        If DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 1 Then
            cmbCuentasExplotacionNIF.Visible = False
            cmbCuentasExplotacionNIF.Enabled = False
            cmbCuentasExplotacion.Visible = True
            cmbCuentasExplotacion.Enabled = True
            cmbCuentasExplotacion.Focus()
        Else
            cmbCuentasExplotacionNIF.Visible = True
            cmbCuentasExplotacionNIF.Enabled = True
            cmbCuentasExplotacionNIF.Focus()
            cmbCuentasExplotacion.Visible = False
            cmbCuentasExplotacion.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Delegate types used to re-enter the public setters on the UI thread through Control.Invoke.
    ''' </summary>
    Private Delegate Sub _ponerProveedor(ByVal proveedor As DLLCOM.CProveedor)
    Private Delegate Sub _ponerCuentaEx(cuenta As DLLCOM.CCuentaExplotacion)
    Private Delegate Sub _genericoConParametroBooleano(opcion As Boolean)

    ''' <summary>
    ''' Selects the item wrapping exactly prov, matched by reference. A call from another thread is
    ''' marshalled back to the UI thread through Invoke, which waits until the selection is done.
    ''' </summary>
    Public Sub ponerProveedor(prov As DLLCOM.CProveedor)

        If Me.ComboProveedor.InvokeRequired Then
            Dim d As New _ponerProveedor(AddressOf ponerProveedor)
            Me.ComboProveedor.Invoke(d, New Object() {prov})
        Else
            ' Resetting to -1 first means that if prov is not among the items the combo ends with
            ' no selection, and the supplier handler then sets Proveedor to Nothing.
            Me.ComboProveedor.SelectedIndex = -1
            For Each item As ItemEmpresa In ComboProveedor.Items
                If item.Empresa Is prov Then
                    ComboProveedor.SelectedItem = item
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Account counterpart of ponerProveedor with the same marshalling and reference match.
    ''' </summary>
    Public Sub ponerCuenta(cuent As DLLCOM.CCuentaExplotacion)

        If Me.cmbCuentasExplotacion.InvokeRequired Then
            Dim d As New _ponerCuentaEx(AddressOf ponerCuenta)
            Me.cmbCuentasExplotacion.Invoke(d, New Object() {cuent})
        Else
            ' The account handlers ignore an empty selection, so if cuent is not found CuentaEx
            ' keeps its previous value while the combo shows nothing.
            Me.cmbCuentasExplotacion.SelectedIndex = -1
            For Each item As ItemEmpresa In cmbCuentasExplotacion.Items
                If item.Empresa Is cuent Then
                    Me.cmbCuentasExplotacion.SelectedItem = item
                    Exit For
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' Runs when the account name combo changes: it updates CuentaEx, mirrors it into the NIF combo
    ''' and rebuilds the invoice data so values that depend on the account are recomputed, then
    ''' replaces the data panel. Mirroring into the NIF combo raises that combo's handler, which
    ''' performs the same rebuild. An empty selection is ignored.
    ''' </summary>
    Private Sub cmbCuentasExplotacion_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbCuentasExplotacion.SelectedIndexChanged
        Dim ColDatosFac1 As DLLCOM.ColDatosFactura
        Try
            If Not Me.cmbCuentasExplotacion.SelectedItem Is Nothing AndAlso TypeOf (Me.cmbCuentasExplotacion.SelectedItem) Is ItemEmpresa Then
                ' SelectedItem is typed Object, so .Empresa is resolved late-bound at run time;
                ' the TypeOf test above ensures it is an ItemEmpresa.
                CuentaEx = Me.cmbCuentasExplotacion.SelectedItem.Empresa
                cmbCuentasExplotacionNIF.SelectedItem = CuentaEx

                'actualizamos el panel de datos
                If Factura IsNot Nothing Then
                    Factura.m_CuentaExplotacion = CuentaEx
                    ' A new collection bound to Factura is filled with the same CDatoFactura
                    ' objects and swapped in before AsignarDatos, so the data objects themselves
                    ' survive while their collection is rebuilt.
                    ColDatosFac1 = New DLLCOM.ColDatosFactura(Factura)
                    For Each da As DLLCOM.CDatoFactura In Factura.Datos
                        ColDatosFac1.Add(da)
                    Next
                    Factura.m_Datos = ColDatosFac1
                    Factura.AsignarDatos()

                    For Each dato As DLLCOM.CDatoFactura In Factura.m_Datos

                        ' The chained comparison evaluates as (TipoDatoRef = -1) = False, that is,
                        ' the type refers to another type. Each datum not yet linked (refDato -1)
                        ' is linked both ways with the first other datum whose type id equals its
                        ' reference type and whose TipoIva matches; since AndAlso binds tighter
                        ' than OrElse, the match is "both TipoIva Nothing" or "equal Tipo".
                        If dato.refDato = -1 AndAlso dato.Tipo.TipoDatoRef = -1 = False Then
                            For Each datRef As DLLCOM.CDatoFactura In Factura.m_Datos
                                If Not datRef Is dato Then
                                    If datRef.Tipo.idTipoDato = dato.Tipo.TipoDatoRef Then
                                        If dato.TipoIva Is Nothing AndAlso datRef.TipoIva Is Nothing OrElse dato.TipoIva.Tipo = datRef.TipoIva.Tipo Then
                                            dato.AsignarDatoRef(datRef)
                                            datRef.AsignarDatoRef(dato)
                                            Exit For
                                        End If

                                    End If
                                End If
                            Next
                        End If
                    Next

                    ' The panel is replaced rather than refreshed, because Datos.PanelDatos now
                    ' belongs to the rebuilt collection.
                    pnZonas.Controls.Clear()
                    pnZonas.Controls.Add(Factura.Datos.PanelDatos)

                    'Grabamos si procede
                    If Not Me.cuentaExpFacturaActual Is Nothing AndAlso Me.cuentaExpFacturaActual IsNot Factura.m_CuentaExplotacion Then
                        ' Set only when a snapshot exists and the invoice now holds a different
                        ' object; btnAceptar_Click reads the flag.
                        bCuentaExpFacturaCambiada = True
                    End If
                End If
            End If
        Catch ex As Exception
            M_Global.Log(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Same rebuild as the name handler, entered from the NIF combo, whose items are the account
    ''' objects themselves.
    ''' </summary>
    Private Sub cmbCuentasExplotacionNIF_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbCuentasExplotacionNIF.SelectedIndexChanged
        Dim ColDatosFac1 As DLLCOM.ColDatosFactura
        Try
            If Not Me.cmbCuentasExplotacionNIF.SelectedItem Is Nothing AndAlso TypeOf (Me.cmbCuentasExplotacionNIF.SelectedItem) Is DLLCOM.CCuentaExplotacion Then
                CuentaEx = Me.cmbCuentasExplotacionNIF.SelectedItem
                ' The loop selects the matching wrapper in the name combo without Exit For, so the
                ' last reference match wins; selecting the item already selected raises no further
                ' event.
                For Each it As ItemEmpresa In cmbCuentasExplotacion.Items
                    If it.Empresa Is CuentaEx Then
                        Me.cmbCuentasExplotacion.SelectedItem = it
                    End If
                Next
                'actualizamos el panel de datos
                If Factura IsNot Nothing Then
                    Factura.m_CuentaExplotacion = CuentaEx
                    ColDatosFac1 = New DLLCOM.ColDatosFactura(Factura)
                    For Each da As DLLCOM.CDatoFactura In Factura.Datos
                        ColDatosFac1.Add(da)
                    Next
                    Factura.m_Datos = ColDatosFac1
                    Factura.AsignarDatos()

                    For Each dato As DLLCOM.CDatoFactura In Factura.m_Datos

                        If dato.refDato = -1 AndAlso dato.Tipo.TipoDatoRef = -1 = False Then
                            For Each datRef As DLLCOM.CDatoFactura In Factura.m_Datos
                                If Not datRef Is dato Then
                                    If datRef.Tipo.idTipoDato = dato.Tipo.TipoDatoRef Then
                                        If dato.TipoIva Is Nothing AndAlso datRef.TipoIva Is Nothing OrElse dato.TipoIva.Tipo = datRef.TipoIva.Tipo Then
                                            dato.AsignarDatoRef(datRef)
                                            datRef.AsignarDatoRef(dato)
                                            Exit For
                                        End If

                                    End If
                                End If
                            Next
                        End If
                    Next

                    pnZonas.Controls.Clear()
                    pnZonas.Controls.Add(Factura.Datos.PanelDatos)

                    'Grabamos si procede
                    If Not Me.cuentaExpFacturaActual Is Nothing AndAlso Me.cuentaExpFacturaActual IsNot Factura.m_CuentaExplotacion Then
                        bCuentaExpFacturaCambiada = True
                    End If
                End If
            End If
        Catch ex As Exception
            M_Global.Log(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Supplier counterpart of the account handlers: updates Proveedor and Factura.m_Proveedor,
    ''' mirrors the choice into the NIF combo and rebuilds the data and panel.
    ''' </summary>
    Private Sub ComboProveedor_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ComboProveedor.SelectedIndexChanged
        Dim ColDatosFac1 As DLLCOM.ColDatosFactura

        If Not Me.ComboProveedor.SelectedItem Is Nothing Then
            If TypeOf (Me.ComboProveedor.SelectedItem) Is ItemEmpresa Then
                Proveedor = Me.ComboProveedor.SelectedItem.Empresa
                cmbProveedorNIF.SelectedItem = Proveedor
                'actualizamos el panel de datos
                If Factura IsNot Nothing Then
                    Factura.m_Proveedor = Proveedor
                    ColDatosFac1 = New DLLCOM.ColDatosFactura(Factura)
                    For Each da As DLLCOM.CDatoFactura In Factura.Datos

                        ColDatosFac1.Add(da)
                    Next
                    Factura.m_Datos = ColDatosFac1
                    Factura.AsignarDatos()
                    'Relacionamos el propietario del Registro con su Datos de Iva Correspondiente
                    For Each dato As DLLCOM.CDatoFactura In Factura.m_Datos
                        If dato.refDato = -1 AndAlso dato.Tipo.TipoDatoRef = -1 = False Then
                            For Each datRef As DLLCOM.CDatoFactura In Factura.m_Datos
                                If Not datRef Is dato Then
                                    If datRef.Tipo.idTipoDato = dato.Tipo.TipoDatoRef Then
                                        ' Here both TipoIva values are checked for Nothing before
                                        ' their Tipo values are compared.
                                        If (dato.TipoIva Is Nothing AndAlso datRef.TipoIva Is Nothing) OrElse (dato.TipoIva IsNot Nothing AndAlso datRef.TipoIva IsNot Nothing AndAlso dato.TipoIva.Tipo = datRef.TipoIva.Tipo) Then

                                            dato.AsignarDatoRef(datRef)
                                            datRef.AsignarDatoRef(dato)
                                            Exit For
                                        End If

                                    End If
                                End If
                            Next
                        End If
                    Next
                    pnZonas.Controls.Clear()
                    pnZonas.Controls.Add(Factura.Datos.PanelDatos)
                    'Grabamos si procede
                    If Not Me.proveedorFacturaActual Is Nothing AndAlso Me.proveedorFacturaActual IsNot Factura.m_Proveedor Then
                        bProveedorFacturaCambiado = True
                    End If
                End If
            End If
        Else
            ' Unlike the account handlers, an empty selection clears Proveedor, which the save
            ' paths and the supplier editor then receive.
            Proveedor = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Supplier counterpart of the account NIF handler; the NIF combo holds the CProveedor objects,
    ''' and the wrapper is found by reference in the name combo.
    ''' </summary>
    Private Sub CmbProveedorNIF_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbProveedorNIF.SelectedIndexChanged
        Dim ColDatosFac1 As DLLCOM.ColDatosFactura

        If Not Me.cmbProveedorNIF.SelectedItem Is Nothing Then
            If TypeOf (Me.cmbProveedorNIF.SelectedItem) Is DLLCOM.CProveedor Then
                Proveedor = CType(Me.cmbProveedorNIF.SelectedItem, DLLCOM.CProveedor)
                For Each it As ItemEmpresa In ComboProveedor.Items
                    If it.Empresa Is Proveedor Then
                        ComboProveedor.SelectedItem = it
                    End If
                Next
                'actualizamos el panel de datos
                If Factura IsNot Nothing Then
                    Factura.m_Proveedor = Proveedor
                    ColDatosFac1 = New DLLCOM.ColDatosFactura(Factura)
                    For Each da As DLLCOM.CDatoFactura In Factura.Datos

                        ColDatosFac1.Add(da)
                    Next
                    Factura.m_Datos = ColDatosFac1
                    Factura.AsignarDatos()
                    'Relacionamos el propietario del Registro con su Datos de Iva Correspondiente
                    For Each dato As DLLCOM.CDatoFactura In Factura.m_Datos
                        If dato.refDato = -1 AndAlso dato.Tipo.TipoDatoRef = -1 = False Then
                            For Each datRef As DLLCOM.CDatoFactura In Factura.m_Datos
                                If Not datRef Is dato Then
                                    If datRef.Tipo.idTipoDato = dato.Tipo.TipoDatoRef Then
                                        If (dato.TipoIva Is Nothing AndAlso datRef.TipoIva Is Nothing) OrElse (dato.TipoIva IsNot Nothing AndAlso datRef.TipoIva IsNot Nothing AndAlso dato.TipoIva.Tipo = datRef.TipoIva.Tipo) Then

                                            dato.AsignarDatoRef(datRef)
                                            datRef.AsignarDatoRef(dato)
                                            Exit For
                                        End If

                                    End If
                                End If
                            Next
                        End If
                    Next
                    pnZonas.Controls.Clear()
                    pnZonas.Controls.Add(Factura.Datos.PanelDatos)
                    'Grabamos si procede
                    If Not Me.proveedorFacturaActual Is Nothing AndAlso Me.proveedorFacturaActual IsNot Factura.m_Proveedor Then
                        bProveedorFacturaCambiado = True
                    End If
                End If
            End If
        Else
            Proveedor = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Opens the supplier context menu just below the clicked button, left-aligned with Label4; any
    ''' failure, such as a sender that is not a Button, is ignored.
    ''' </summary>
    Private Sub btnMasProv_Click(sender As Object, e As System.EventArgs) Handles btnMasProv.Click
        Try
            Me.cnMenuProveedor.Show(Me, Me.Label4.Location.X, CType(sender, System.Windows.Forms.Button).Location.Y + CType(sender, System.Windows.Forms.Button).Size.Height)
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Maps the menu's checked state to MostrarPorNombre, switches both pairs of pickers and saves
    ''' the configuration, so forms opened later start in the same mode.
    ''' </summary>
    Private Sub tsmnMostrarPorNIF_Click(sender As System.Object, e As System.EventArgs) Handles tsmnMostrarPorNIF.Click
        Try
            ' IIf returns Object, so the result is cast back to Integer: checked gives 0 (NIF
            ' view), unchecked gives 1 (name view).
            DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = CType(IIf(tsmnMostrarPorNIF.Checked, 0, 1), Integer)

            If DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 1 Then
                cmbProveedorNIF.Visible = False
                cmbProveedorNIF.Enabled = False
                ComboProveedor.Visible = True
                ComboProveedor.Enabled = True

                cmbCuentasExplotacionNIF.Visible = False
                cmbCuentasExplotacionNIF.Enabled = False
                cmbCuentasExplotacion.Visible = True
                cmbCuentasExplotacion.Enabled = True
            Else
                cmbProveedorNIF.Visible = True
                cmbProveedorNIF.Enabled = True
                ComboProveedor.Visible = False
                ComboProveedor.Enabled = False

                cmbCuentasExplotacionNIF.Visible = True
                cmbCuentasExplotacionNIF.Enabled = True
                cmbCuentasExplotacion.Visible = False
                cmbCuentasExplotacion.Enabled = False
            End If

            DLLCOM.CUserFact.m_Configuracion.GuardarCambios()

        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Thread-safe entry point: calls from another thread are marshalled through Invoke before the
    ''' display mode of the supplier pickers is applied.
    ''' </summary>
    Public Sub _cambiarTipoVisualizacionComboProveedores_(ByVal obtenerFoco As Boolean)

        If Me.ComboProveedor.InvokeRequired Then
            Dim d As New _genericoConParametroBooleano(AddressOf _cambiarTipoVisualizacionComboProveedores_)
            Me.ComboProveedor.Invoke(d, New Object() {obtenerFoco})
        Else
            Me.cambiarTipoVisualizacionComboProveedores(obtenerFoco)
        End If

    End Sub


    ''' <summary>
    ''' Reapplies the saved display mode to the supplier pickers only; obtenerFoco decides whether
    ''' the visible picker also takes focus, so one of the two pickers can keep focus when both are
    ''' updated.
    ''' </summary>
    Private Sub cambiarTipoVisualizacionComboProveedores(ByVal obtenerFoco As Boolean)

        tsmnMostrarPorNIF.Checked = (DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 0)
        If DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 1 Then
            cmbProveedorNIF.Visible = False
            cmbProveedorNIF.Enabled = False
            ComboProveedor.Visible = True
            ComboProveedor.Enabled = True

            If obtenerFoco = True Then
                ComboProveedor.Focus()
            End If
        Else
            cmbProveedorNIF.Visible = True
            cmbProveedorNIF.Enabled = True
            If obtenerFoco = True Then
                cmbProveedorNIF.Focus()
            End If
            ComboProveedor.Visible = False
            ComboProveedor.Enabled = False

        End If
    End Sub

    Public Sub _cambiarTipoVisualizacionComboCuentasExplotacion_(ByVal obtenerFoco As Boolean)

        If Me.cmbCuentasExplotacion.InvokeRequired Then
            Dim d As New _genericoConParametroBooleano(AddressOf _cambiarTipoVisualizacionComboCuentasExplotacion_)
            Me.cmbCuentasExplotacion.Invoke(d, New Object() {obtenerFoco})
        Else
            Me.cambiarTipoVisualizacionComboCuentasExplotacion(obtenerFoco)
        End If

    End Sub


    Private Sub cambiarTipoVisualizacionComboCuentasExplotacion(ByVal obtenerFoco As Boolean)

        tsmnMostrarPorNIF.Checked = (DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 0)
        If DLLCOM.CUserFact.m_Configuracion.MostrarPorNombre = 1 Then
            cmbCuentasExplotacionNIF.Visible = False
            cmbCuentasExplotacionNIF.Enabled = False
            cmbCuentasExplotacion.Visible = True
            cmbCuentasExplotacion.Enabled = True

            If obtenerFoco = True Then
                cmbCuentasExplotacion.Focus()

            End If

        Else
            cmbCuentasExplotacionNIF.Visible = True
            cmbCuentasExplotacionNIF.Enabled = True
            If obtenerFoco = True Then
                cmbCuentasExplotacionNIF.Focus()
            End If
            cmbCuentasExplotacion.Visible = False
            cmbCuentasExplotacion.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' Opens the account editor modally on CuentaEx and then brings this form back in step. The
    ''' list is reloaded only if the editor saved, and the display mode is reapplied to both pickers
    ''' if it changed there, with focus going to the accounts. Then one selection rule applies, in
    ''' order: the editor's selected account when it differs from CuentaEx, else the last listed
    ''' account when the current one was deleted, else the editor's selection after a save.
    ''' </summary>
    Private Sub btnEdCuentas_Click(sender As Object, e As EventArgs) Handles btnEdCuentas.Click
        Dim frmE As New FrmEdCuentasExplotacion(CuentaEx, True)
        frmE.ShowDialog()

        If frmE.bCambiosGuardados Then
            cargarCuentasExplotacion()
        End If
        If frmE.bVisualizacionNIFNombreCambiada Then


            _cambiarTipoVisualizacionComboProveedores_(False)
            _cambiarTipoVisualizacionComboCuentasExplotacion_(True)

        End If
        ' The first test checks the editor's CmbCuentaExplotacionNombre for a selection but takes
        ' the object from its cmbCuentasExplotacion. ponerCuenta matches by reference, so this
        ' object has to come from the shared account list.
        If frmE.CmbCuentaExplotacionNombre.SelectedItem IsNot Nothing AndAlso frmE.cmbCuentasExplotacion.SelectedItem IsNot CuentaEx Then
            ponerCuenta(frmE.cmbCuentasExplotacion.SelectedItem)
        ElseIf frmE.bCambiosGuardados AndAlso frmE.cmbCuentasExplotacion.Items.Count > 0 AndAlso Not CuentaEx Is Nothing AndAlso frmE.cexeliminadas.Contains(CuentaEx.NIF) Then
            ponerCuenta(frmE.cmbCuentasExplotacion.Items(frmE.cmbCuentasExplotacion.Items.Count - 1))
        Else
            If frmE.bCambiosGuardados AndAlso Not frmE.CmbCuentaExplotacionNombre.SelectedItem Is Nothing Then
                ponerCuenta(frmE.cmbCuentasExplotacion.SelectedItem)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Supplier counterpart of btnEdCuentas_Click with the same reload, display-mode and selection
    ''' rules; here the fallback after a save reads the wrapped supplier from the editor's name
    ''' combo, and any exception is logged.
    ''' </summary>
    Private Sub btnEdProveedor_Click(sender As Object, e As EventArgs) Handles btnEdProveedor.Click
        Try
            Dim frmE As New FrmEdProveedores(Proveedor, False)
            frmE.ShowDialog()

            If frmE.bCambiosGuardados Then
                cargarProveedores()
            End If

            If frmE.bVisualizacionNIFNombreCambiada Then


                _cambiarTipoVisualizacionComboCuentasExplotacion_(False)
                _cambiarTipoVisualizacionComboProveedores_(True)

            End If

            ' ponerProveedor matches by reference, so the editor's selected item has to be an
            ' object from the shared supplier list to be found in this form's combo.
            If frmE.cmbProveedores.SelectedItem IsNot Nothing AndAlso frmE.cmbProveedores.SelectedItem IsNot Proveedor Then
                ponerProveedor(frmE.cmbProveedores.SelectedItem)
            ElseIf frmE.bCambiosGuardados Then
                If frmE.cmbProveedores.Items.Count > 0 AndAlso Not Proveedor Is Nothing AndAlso frmE.proveliminados.Contains(Proveedor.NIF) Then
                    ponerProveedor(frmE.cmbProveedores.Items(frmE.cmbProveedores.Items.Count - 1))
                Else
                    If Not frmE.cmbProveedoresNombre.SelectedItem Is Nothing Then
                        ponerProveedor(DirectCast(frmE.cmbProveedoresNombre.SelectedItem, ItemEmpresa).Empresa)
                    End If
                End If
            End If
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Saves changes in closed-period management mode. It is called from btnAceptar_Click and is
    ''' not attached to a control. Nothing happens unless Factura.bModificada is set and the user
    ''' confirms. It finds the open liquidation period that matches the invoice's account and period
    ''' and loads that period's XML. It then checks the data again, registers the changes, updates
    ''' the shared supplier and data-type files, runs the optional exports and closes the form with
    ''' OK.
    ''' </summary>
    Private Sub btnAceptarPeriodosCerrados_Click(sender As Object, e As EventArgs)
        'Recoger los datos de la factura ahora y volcarlos al fichero XML
        If Factura.bModificada Then
            ' Button2 is the default, so pressing Enter answers No and saves nothing.
            Dim respuesta As DialogResult = MessageBox.Show("Se ha modificado datos de esta factura,   " & vbNewLine & "¿Desea registrar la modificaciones efectuadas a la factura?", "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If respuesta = DialogResult.Yes Then

                Try
                    Dim administracion As New PriviTix.DLLCOM.CUserFact
                    Dim cuenta = Factura.CuentaExplotacion

                    ' PeriodoLiquidacion is read as month, comma, year; a missing comma or a
                    ' non-numeric part throws into the outer Catch, which logs the error and puts
                    ' its text in front of MensajesError.
                    Dim mes As Integer = Integer.Parse(Factura.PeriodoLiquidacion.Split(",")(0))
                    Dim anyo As Integer = Integer.Parse(Factura.PeriodoLiquidacion.Split(",")(1))
                    Dim trimestre As Integer = M_Utilidades.MesATrimestre(mes)

                    Dim fechahasta As String

                    ' Non-monthly accounts key the period on the quarter's first and last months:
                    ' with trimestre 1 the months are (1+1)*3-2 = 04 and (1+1)*3 = 06, giving the
                    ' four-digit year, "-04--06". Monthly accounts use the year, "-" and two-digit
                    ' month, for example "-07" for month 7.
                    If cuenta.PeriodoTributario <> DLLCOM.CCuentaExplotacion.EPeriodoTributario.Mensual Then
                        fechahasta = Format(anyo, "0000") & "-" & Format((trimestre + 1) * 3 - 2, "00") & "--" & Format((trimestre + 1) * 3, "00")
                    Else
                        fechahasta = Format(anyo, "0000") & "-" & Format(mes, "00")
                    End If

                    ' Only periods with Estado 0 qualify; if none has this Fecha, FirstOrDefault
                    ' returns Nothing and reading RutaXML throws into the outer Catch.
                    Dim periodo As DLLCOM.CPeriodoLiquidacion = (From perio As DLLCOM.CPeriodoLiquidacion In DLLCOM.CUserFact.ObtenerPeriodos(cuenta) Where perio.Fecha = fechahasta And perio.Estado = 0 Select perio).FirstOrDefault
                    DocXML = periodo.RutaXML

                    Dim docFac = New XmlDocument
                    docFac.Load(DocXML)

                    'Recuperamos los datos antiguos
                    Dim indice As New GalreTec.SignPdf
                    indice.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)
                    ' searchInvoicePeriodoAbierto locates this invoice by number inside the period
                    ' XML, after its own licence check; reading the PROVEEDOR attribute needs that
                    ' node to exist.
                    Dim n As XmlNode = indice.searchInvoicePeriodoAbierto(docFac, Factura.NumeroFactura)
                    Dim proveedorAntiguo As String = n("PROVEEDOR").Attributes("nif").Value

                    Try
                        Dim bContinuar As Boolean = True

                        ' The IVA registers are emptied so that AsignarDatos rebuilds them from
                        ' the current data instead of adding to the loaded ones.
                        If Not Factura.RegistrosIva Is Nothing Then
                            Factura.RegistrosIva.Clear()
                        End If

                        Factura.AsignarDatos()
                        Dim resultadoComprob As Integer = Factura.Datos.ComprobarFactura(False, True)
                        ' On a sum, total or base/IVA mismatch the error form is shown. Closing it
                        ' with anything but OK aborts the save; OK without DatosValidados still
                        ' saves but passes bContinuar False to RegistrarModificaciones.
                        If resultadoComprob = PriviTix.DLLCOM.ComprobarDatos.TipoError.SumaNoCoincide Or resultadoComprob = PriviTix.DLLCOM.ComprobarDatos.TipoError.TotalIncorrecto Or resultadoComprob = PriviTix.DLLCOM.ComprobarDatos.TipoError.BaseIvaIncorrecto Then
                            PriviTix.DLLCOM.CUserFact.MensajesError = "Al comprobar los datos del documento se ha detectado lo siguiente: " & vbNewLine & Factura.Datos.CasoExcepcion(resultadoComprob) & vbNewLine & PriviTix.DLLCOM.CUserFact.MensajesError
                            Dim frm As New FrmMensajesError(True, True)
                            If frm.ShowDialog <> Windows.Forms.DialogResult.OK Then
                                Exit Sub
                            Else
                                If Not frm.DatosValidados Then bContinuar = False


                            End If
                        End If
                        'Lo vamos a guardamos directamente, no usamos el metodo guardar de la factura normal porque ya tiene 
                        'que existir el archivo indice en NUMFACT.FIM ... y ya sabemos que esta
                        Dim errorstr As String = ""
                        Dim resultadoRegistrar As Boolean
                        ' A False result shows the collected errors and stops before the form
                        ' closes; errorstr comes back as a file path that is deleted after a
                        ' successful save.
                        resultadoRegistrar = Factura.RegistrarModificaciones(CuentaEx, Proveedor, bContinuar, errorstr)
                        If Not resultadoRegistrar Then
                            M_Global.MostrarErrores()
                            Exit Sub
                        End If

                        'Grabamos el archivo de proveedores (si hace falta)
                        If Proveedor.TieneFactReg = False Then
                            ' The first registered invoice of a supplier sets TieneFactReg. The
                            ' supplier file is then read again and merged into the shared list,
                            ' adding only entries whose NIF and name are both absent there, before
                            ' the list is saved.
                            Proveedor.TieneFactReg = True
                            Dim Proveedores As DLLCOM.ColProveedores = M_Utilidades.ObtenerProveedores
                            For Each prov As DLLCOM.CProveedor In Proveedores
                                If Not DLLCOM.CUserFact.m_Proveedores.Contains(prov.NIF) AndAlso Not _
                            (M_Utilidades.ColeccionContieneProveedorConNombre(DLLCOM.CUserFact.m_Proveedores, prov.Nombre)) Then
                                    'Añadimos 
                                    DLLCOM.CUserFact.m_Proveedores.Add(prov)
                                End If
                            Next
                            M_Utilidades.GuardarProveedores(DLLCOM.CUserFact.m_Proveedores)
                        End If

                        'Vemos si tenemos que guardar TiposDatos
                        Dim tGuardarTiposDatos As Boolean = False

                        For Each DF As DLLCOM.CDatoFactura In Factura.Datos
                            ' Data types with an id above 36 are marked as used the first time an
                            ' invoice carries them; only in that case is the data-type file
                            ' rewritten.
                            If DF.Tipo.idTipoDato > 36 AndAlso DF.Tipo.Usado = False Then
                                DF.Tipo.Usado = True
                                tGuardarTiposDatos = True
                            End If
                        Next

                        ' A fresh ColTiposDatos is scanned for created types missing from
                        ' m_TiposDatos by their enXML key, which are added before m_TiposDatos is
                        ' saved.
                        If tGuardarTiposDatos Then
                            Dim colTiposDatos As New DLLCOM.ColTiposDatos
                            For Each tiD As DLLCOM.CTipoDato In colTiposDatos
                                If tiD.DatoCreado AndAlso DLLCOM.CUserFact.m_TiposDatos.Item(tiD.enXML) Is Nothing Then
                                    'Hemos incorporado un nuevo TipoDato
                                    DLLCOM.CUserFact.m_TiposDatos.Add(tiD)
                                End If
                            Next
                            DLLCOM.CUserFact.m_TiposDatos.GuardarTiposDatos()
                        End If

                        ' Exportamos a un CSV
                        If DLLCOM.CUserFact.m_Configuracion.ExportarCSV Then
                            ' A False result from ExportarCSV stops the path before the form
                            ' closes. The CSV is then read back from RutaExportacionCSV under the
                            ' name account NIF, supplier NIF and invoice number joined by '-',
                            ' adapted for the file system.
                            If Not Factura.ExportarCSV() Then Exit Sub
                            Try
                                Dim rutacsv As String = System.IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.RutaExportacionCSV,
                                       GartaRia.M_Arrays.adaptStrANombreFichero(Factura.CuentaExplotacion.NIF & "-" & Factura.Proveedor.NIF & "-" & Factura.NumeroFactura & ".csv", True))
                                Dim tCsv As String
                                Dim srcsv As New System.IO.StreamReader(rutacsv)
                                tCsv = srcsv.ReadToEnd
                                srcsv.Close()
                                ' The whole file is read and rewritten with a first line
                                ' "Modificacion" in front; a read or write failure is only logged,
                                ' and the save counts as done.
                                tCsv = "Modificacion" & vbCrLf & tCsv
                                Dim swcsv As New System.IO.StreamWriter(rutacsv, False)
                                swcsv.Write(tCsv)
                                swcsv.Close()
                            Catch exc As Exception
                                M_Global.Log(exc)
                            End Try
                        End If

                        If DLLCOM.CUserFact.m_Configuracion.ExportarFacturaE = 1 Then

                            Factura.ExportarXMLFacturaE()

                        End If

                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        ChapuImpedirCerrarConBotonVentana = False
                        ' Close raises FormClosing, which now lets the form close because the flag
                        ' was cleared just before.
                        Me.Close()

                        ' And does not short-circuit, so File.Exists is evaluated even when
                        ' errorstr is empty.
                        If errorstr <> "" And System.IO.File.Exists(errorstr) Then
                            System.IO.File.Delete(errorstr)
                        End If

                    Catch exp As Exception
                        M_Global.Log(exp)
                    End Try

                Catch exS As Exception
                    M_Global.Log(exS)
                    DLLCOM.CUserFact.MensajesError = exS.Message & vbNewLine & DLLCOM.CUserFact.MensajesError
                    Exit Sub
                End Try
            Else
                Exit Sub
            End If
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Accepts the form. A closed period just closes with OK. Otherwise it works out whether
    ''' supplier or account changed, and then either hands off to btnAceptarPeriodosCerrados_Click
    ''' in closed-period management mode or, in index mode, checks zone counts, confirms, guards
    ''' against a concurrent save and registers the changes. With no modification it closes with OK.
    ''' </summary>
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click

        ' Read-only invoices are never saved from here, whatever was changed on screen.
        If PeriodoCerrado Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            ChapuImpedirCerrarConBotonVentana = False
            Me.Close()
            Exit Sub
        End If

        ' The name combos are taken as the current choice: if either wrapper holds an object other
        ' than the matching field, both fields are reloaded from the combos and the invoice is
        ' marked modified. Both combos need a selected item here.
        If CType(Me.ComboProveedor.SelectedItem, ItemEmpresa).Empresa IsNot Proveedor _
            OrElse CType(Me.cmbCuentasExplotacion.SelectedItem, ItemEmpresa).Empresa IsNot CuentaEx Then
            Proveedor = CType(Me.ComboProveedor.SelectedItem, ItemEmpresa).Empresa
            CuentaEx = CType(Me.cmbCuentasExplotacion.SelectedItem, ItemEmpresa).Empresa
            Factura.bModificada = True
        End If

        ' When a picker changed during editing, the load-time object is put back into the
        ' invoice's own field before the NIF test below.
        If bCuentaExpFacturaCambiada Then
            Factura.m_CuentaExplotacion = cuentaExpFacturaActual
        End If

        If bProveedorFacturaCambiado Then
            Factura.m_Proveedor = proveedorFacturaActual
        End If

        ' This test compares by NIF, so a different object with the same NIF does not count as a
        ' change here, although the reference test above may already have set bModificada.
        If Proveedor.NIF <> Factura.Proveedor.NIF OrElse Not CuentaEx.NIF = Factura.CuentaExplotacion.NIF Then
            Factura.bModificada = True
        End If

        ' In this mode the form closes with OK after the delegated save whatever its outcome; the
        ' errors it collected are shown first.
        If DLLCOM.CUserFact.m_Configuracion.GestionPeriodosCerrados = 1 Then
            Call btnAceptarPeriodosCerrados_Click(sender, e)
            M_Global.MostrarErrores()
            Me.DialogResult = Windows.Forms.DialogResult.OK
            ChapuImpedirCerrarConBotonVentana = False
            Me.Close()
            Exit Sub
        End If


        If Factura.bModificada Then
            Dim i As Integer
            Dim n As Integer

            i = 0
            n = 0
            ' pnZonas.Controls(0) is the PanelDatos added at load or by a handler. Data boxes are
            ' counted by type, and an empty base or tax value is set to 0 on the way. Saving needs
            ' equal counts; for example two bases and one tax amount show the "more bases" message
            ' and leave the form open.
            For Each CaCo As Windows.Forms.Control In pnZonas.Controls(0).Controls
                If TypeOf (CaCo) Is CCajaControlesDato AndAlso CType(CaCo, CCajaControlesDato).DatoRef.Tipo.idTipoDato = PriviTix.DLLCOM.CDatoFactura.ETipoDato.Base_Imponible Then
                    If CType(CaCo, CCajaControlesDato).DatoRef.Valor = Nothing Then
                        CType(CaCo, CCajaControlesDato).DatoRef.cambiarValor(0)

                    End If

                    i += 1
                ElseIf TypeOf (CaCo) Is CCajaControlesDato AndAlso CType(CaCo, CCajaControlesDato).DatoRef.Tipo.idTipoDato = PriviTix.DLLCOM.CDatoFactura.ETipoDato.Impuesto Then
                    If CType(CaCo, CCajaControlesDato).DatoRef.Valor = Nothing Then
                        CType(CaCo, CCajaControlesDato).DatoRef.cambiarValor(0)

                    End If
                    n += 1

                End If
            Next

            If i > n Then 'Hay más Bases Imponibles que Ivas
                MsgBox("El número de zonas correspondientes a Bases Imponibles es mayor que las correspondientes a Importes de IVA" & vbCrLf & vbCrLf &
                       "Debe añadir las zonas de Importes de IVA faltantes antes de guardar la factura", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Faltan zonas por añadir")
            ElseIf i < n Then 'Hay más Ivas que Bases
                MsgBox("El número de zonas correspondientes a Importes de IVA es mayor que las correspondientes a Bases Imponibles" & vbCrLf & vbCrLf &
                       "Debe añadir las zonas de Bases Imponibles faltantes antes de guardar la factura", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Faltan zonas por añadir")
            Else 'Hay igual número

                ' Same confirmation as in the closed-period save, with No as the default button.
                Dim respuesta As DialogResult = MessageBox.Show("Se ha modificado datos de esta factura,   " & vbNewLine & "¿Desea registrar la modificaciones efectuadas a la factura?", "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If respuesta = DialogResult.Yes Then

                    'Recogemos el archivo índice, los datos de la factura, etc
                    Dim rutaIndexAct As String
                    Dim fechaAct As Date
                    Try
                        Dim docf As System.IO.StreamReader
                        Dim textoindice() As String
                        Try
                            ' The index file is read again to compare its date with
                            ' FechaUltModificacion.
                            docf = New IO.StreamReader(rutaIndice)
                            textoindice = docf.ReadToEnd().Split(vbCr)


                            ' The first line's value is split at its first '=' only and, when it
                            ' is not an existing path, resolved under Procesadas.
                            rutaIndexAct = textoindice(0).Split(New Char() {"="c}, 2)(1)
                            If Not System.IO.File.Exists(rutaIndexAct) Then
                                rutaIndexAct = IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.Procesadas, rutaIndexAct)
                            End If
                            ' fechaAct has the same format as the date read at load, so an
                            ' unchanged file compares equal.
                            fechaAct = Date.Parse(textoindice(1).Split("=")(1))
                        Finally
                            Try
                                docf.Close()
                            Catch
                            End Try
                        End Try

                        'Si la fecha de modif del índice (ppal) no coincide, mostramos mensaje y sacamos la nueva factura
                        If Date.Compare(FechaUltModificacion, fechaAct) <> 0 Then
                            ' A different date means another save happened since this form loaded.
                            ' The form reloads supplier, account and invoice from the newer XML,
                            ' shows the message and stays open without saving, so the user can
                            ' review before accepting again.
                            DLLCOM.CUserFact.MensajesError = "Ya ha sido modificada por otro usuario" & vbNewLine
                            'Recuperamos Factura de rutaIndextAct
                            DocXML = rutaIndexAct
                            FechaUltModificacion = fechaAct
                            Dim ind = New XmlDocument
                            ind.Load(DocXML)

                            Dim idProv = ind.DocumentElement.SelectSingleNode("//FACTURA/EMISOR/NIF").InnerText
                            If DLLCOM.CUserFact.ProveedoresSesion IsNot Nothing Then
                                For Each prov As DLLCOM.CProveedor In DLLCOM.CUserFact.ProveedoresSesion
                                    If prov.NIF = idProv Then
                                        Proveedor = prov
                                        Exit For
                                    End If
                                Next
                            Else
                                If DLLCOM.CUserFact.m_Proveedores IsNot Nothing Then
                                    For Each prov As DLLCOM.CProveedor In DLLCOM.CUserFact.m_Proveedores
                                        If prov.NIF = idProv Then
                                            Proveedor = prov
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If


                            Dim idCEx = ind.DocumentElement.SelectSingleNode("//CABECERA/RECEPTOR").InnerText

                            For Each CExp In DLLCOM.CUserFact.m_CuentasExplotacion
                                If CExp.NIF = idCEx Then
                                    CuentaEx = CExp
                                    Exit For
                                End If
                            Next
                            'y luego los Combos Txt
                            cargarProveedores()
                            cargarCuentasExplotacion()
                            ComboProveedor.SelectedItem = New ItemEmpresa(Proveedor)
                            cmbCuentasExplotacion.SelectedItem = CuentaEx

                            ' The invoice is rebuilt from the newer XML path alone, and the panel
                            ' is swapped for its data panel.
                            Factura = New DLLCOM.CFactura(DocXML)
                            pnZonas.Controls.Clear()
                            pnZonas.Controls.Add(Factura.Datos.PanelDatos)

                            M_Global.MostrarErrores()


                        Else
                            'Si es la primera en llegar, creamos un .mod para que no lleguen otros. Si ya existe alguno, reintentamos hasta obtener acceso
                            Dim bNoAcceso As Boolean
                            ' Locking uses a .mod file opened with FileShare.None: an IOException
                            ' means another instance holds it, and the open is retried at once in
                            ' a loop until it succeeds. Any other error stores its message and
                            ' leaves the method before a lock is taken.
                            Dim filemod As IO.FileStream

                            Do
                                Try
                                    filemod = System.IO.File.Open(rutaIndice & ".mod", IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.None)
                                    bNoAcceso = False
                                Catch exi As IO.IOException
                                    bNoAcceso = True
                                Catch ex As Exception
                                    DLLCOM.CUserFact.MensajesError = ex.Message
                                    Exit Sub
                                End Try
                            Loop Until bNoAcceso = False
                            Try
                                'sacamos la factura con el formulario de errores
                                Dim bContinuar As Boolean = True

                                ' Same check, register, supplier, data-type and export steps as in
                                ' btnAceptarPeriodosCerrados_Click, done while the .mod lock is
                                ' held.
                                If Not Factura.RegistrosIva Is Nothing Then
                                    Factura.RegistrosIva.Clear()
                                End If

                                Factura.AsignarDatos()
                                Dim resultadoComprob As Integer = Factura.Datos.ComprobarFactura(False, True)
                                If resultadoComprob = DLLCOM.ComprobarDatos.TipoError.SumaNoCoincide Or resultadoComprob = DLLCOM.ComprobarDatos.TipoError.TotalIncorrecto Or resultadoComprob = DLLCOM.ComprobarDatos.TipoError.BaseIvaIncorrecto Then
                                    DLLCOM.CUserFact.MensajesError = "Al comprobar los datos del documento se ha detectado lo siguiente: " & vbNewLine & Factura.Datos.CasoExcepcion(resultadoComprob) & vbNewLine & DLLCOM.CUserFact.MensajesError
                                    Dim frm As New FrmMensajesError(True, True)
                                    If frm.ShowDialog <> Windows.Forms.DialogResult.OK Then
                                        Exit Sub
                                    Else
                                        If Not frm.DatosValidados Then bContinuar = False


                                    End If
                                End If

                                'Lo vamos a guardamos directamente, no usamos el metodo guardar de la factura normal porque ya tiene 
                                'que existir el archivo indice en NUMFACT.FIM ... y ya sabemos que esta
                                Dim errorstr As String = ""
                                ' The PDF viewer is disposed before the changes are registered, so
                                ' from here the form no longer shows the PDF; FormClosing later
                                ' touches it again inside its own Try.
                                pdfViewerNew.Dispose()
                                Dim resultadoRegistrar As Boolean
                                ' Each Exit Sub from here on passes through the Finally below, so
                                ' the lock file is released and deleted on every path out of this
                                ' block.
                                resultadoRegistrar = Factura.RegistrarModificaciones(CuentaEx, Proveedor, bContinuar, errorstr)
                                If Not resultadoRegistrar Then

                                    M_Global.MostrarErrores()
                                    Exit Sub
                                End If

                                'Grabamos el archivo de proveedores (si hace falta)
                                If Proveedor.TieneFactReg = False Then
                                    ' The first registered invoice of a supplier sets TieneFactReg
                                    ' and merges the supplier file into the shared list, as in the
                                    ' closed-period save.
                                    Proveedor.TieneFactReg = True
                                    Dim Proveedores As DLLCOM.ColProveedores = M_Utilidades.ObtenerProveedores
                                    For Each prov As DLLCOM.CProveedor In Proveedores
                                        If Not DLLCOM.CUserFact.m_Proveedores.Contains(prov.NIF) AndAlso Not _
                                    (M_Utilidades.ColeccionContieneProveedorConNombre(DLLCOM.CUserFact.m_Proveedores, prov.Nombre)) Then
                                            'Añadimos 
                                            DLLCOM.CUserFact.m_Proveedores.Add(prov)
                                        End If
                                    Next
                                    M_Utilidades.GuardarProveedores(DLLCOM.CUserFact.m_Proveedores)
                                End If

                                'Vemos si tenemos que guardar TiposDatos
                                Dim tGuardarTiposDatos As Boolean = False

                                For Each DF As DLLCOM.CDatoFactura In Factura.Datos
                                    If DF.Tipo.idTipoDato > 36 AndAlso DF.Tipo.Usado = False Then
                                        DF.Tipo.Usado = True
                                        tGuardarTiposDatos = True
                                    End If
                                Next

                                If tGuardarTiposDatos Then
                                    Dim colTiposDatos As New DLLCOM.ColTiposDatos
                                    For Each tiD As DLLCOM.CTipoDato In colTiposDatos
                                        If tiD.DatoCreado AndAlso DLLCOM.CUserFact.m_TiposDatos.Item(tiD.enXML) Is Nothing Then
                                            'Hemos incorporado un nuevo TipoDato
                                            DLLCOM.CUserFact.m_TiposDatos.Add(tiD)
                                        End If
                                    Next
                                    DLLCOM.CUserFact.m_TiposDatos.GuardarTiposDatos()
                                End If

                                ' Exportamos a un CSV
                                If DLLCOM.CUserFact.m_Configuracion.ExportarCSV Then
                                    If Not Factura.ExportarCSV() Then Exit Sub
                                    Try
                                        Dim rutacsv As String = System.IO.Path.Combine(DLLCOM.CUserFact.m_Configuracion.RutaExportacionCSV,
                                           GartaRia.M_Arrays.adaptStrANombreFichero(Factura.CuentaExplotacion.NIF & "-" & Factura.Proveedor.NIF & "-" & Factura.NumeroFactura & ".csv", True))
                                        Dim tCsv As String
                                        Dim srcsv As New System.IO.StreamReader(rutacsv)
                                        tCsv = srcsv.ReadToEnd
                                        srcsv.Close()
                                        tCsv = "Modificacion" & vbCrLf & tCsv
                                        Dim swcsv As New System.IO.StreamWriter(rutacsv, False)
                                        swcsv.Write(tCsv)
                                        swcsv.Close()
                                    Catch exc As Exception
                                        M_Global.Log(exc)
                                    End Try
                                End If

                                If DLLCOM.CUserFact.m_Configuracion.ExportarFacturaE = 1 Then

                                    Factura.ExportarXMLFacturaE()

                                End If

                                Me.DialogResult = Windows.Forms.DialogResult.OK
                                ChapuImpedirCerrarConBotonVentana = False
                                ' Here the error file is deleted before Close, while the
                                ' closed-period save deletes it after.
                                If errorstr <> "" And System.IO.File.Exists(errorstr) Then
                                    System.IO.File.Delete(errorstr)
                                End If
                                Me.Close()
                            Catch exp As Exception
                                M_Global.Log(exp)

                            Finally
                                Try
                                    ' Closing and deleting the lock lets another form waiting in
                                    ' its retry loop take the lock.
                                    filemod.Close()
                                    System.IO.File.Delete(rutaIndice & ".mod")
                                Catch
                                End Try
                            End Try
                        End If

                    Catch exS As Exception
                        M_Global.Log(exS)
                        Exit Sub
                    End Try
                Else
                    Exit Sub

                End If
            End If
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
            ChapuImpedirCerrarConBotonVentana = False
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Layout sizes for the information column: C_Tope_Info is the splitter button's Left when the
    ''' column is open, and the text box and its border take these widths then; dragging takes the
    ''' same offset off both widths.
    ''' </summary>
    Private Const C_Tope_Info As Integer = 164
    Private Const C_Tamaño_Info As Integer = 158
    Private Const C_Tamaño_BordeInfo As Integer = 162

    ''' <summary>
    ''' Toggles the information column between open, at fixed widths, and closed, at zero width with
    ''' the button moved to rtBInfo.Left, unless the press became a drag.
    ''' </summary>
    Private Sub btnDesplazamiento_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseClick
        If Not bYaDesplazado Then
            If rtBInfo.Width = 0 Then
                btnDesplazamiento.Left = C_Tope_Info
                rtBInfo.Width = C_Tamaño_Info
                bordeInfo.Width = C_Tamaño_BordeInfo
            Else
                rtBInfo.Width = 0
                bordeInfo.Width = 0
                btnDesplazamiento.Left = rtBInfo.Left

            End If
            ' pnDisplay then starts right after the button and grows by how far its left edge
            ' moved: for example a Left of 180 moving to 16 gives margen 164 and a width 164
            ' pixels larger; opening the column gives a negative margen and shrinks it.
            Dim margen As Integer = pnDisplay.Left
            pnDisplay.Left = btnDesplazamiento.Left + btnDesplazamiento.Width
            margen = margen - pnDisplay.Left
            pnDisplay.Width += margen
        End If
    End Sub

    Private Sub btnDesplazamiento_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseMove
        If bDesplazarbarra Then
            Dim posX As Integer = System.Windows.Forms.Cursor.Position.X
            ' The drag follows the cursor only between rtBInfo.Left and C_Tope_Info, measured from
            ' the form's screen X. For a cursor 100 pixels right of the form's left: button Left
            ' 100, offset 164 - 100 = 64, text width 158 - 64 = 94 and border 162 - 64 = 98. Each
            ' accepted move sets bYaDesplazado, so the click that ends the drag does not toggle.
            If posX - Me.Location.X < C_Tope_Info AndAlso posX - Me.Location.X >= rtBInfo.Left Then

                btnDesplazamiento.Left = posX - Me.Location.X
                Dim desplazamiento As Integer = C_Tope_Info - btnDesplazamiento.Left
                rtBInfo.Width = C_Tamaño_Info - desplazamiento
                bordeInfo.Width = C_Tamaño_BordeInfo - desplazamiento
                Dim margen As Integer = pnDisplay.Left
                pnDisplay.Left = btnDesplazamiento.Left + btnDesplazamiento.Width
                margen = margen - pnDisplay.Left
                pnDisplay.Width += margen
                bYaDesplazado = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Set by a drag and reset on MouseDown; while True the click handler leaves the column as it
    ''' is.
    ''' </summary>
    Private bYaDesplazado As Boolean
    ''' <summary>
    ''' True between MouseDown and MouseUp; MouseMove only resizes while it is set.
    ''' </summary>
    Private bDesplazarbarra As Boolean

    Private Sub btnDesplazamiento_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseDown

        ' Each press starts as a possible click; only an actual drag turns it into a resize.
        bYaDesplazado = False
        bDesplazarbarra = True

    End Sub

    Private Sub btnDesplazamiento_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseUp
        bDesplazarbarra = False
    End Sub

    ''' <summary>
    ''' Shows the PDF metadata read at load; Metadatos may be Nothing if none was read.
    ''' </summary>
    Private Sub btnMetadatos_Click(sender As Object, e As EventArgs) Handles btnMetadatos.Click
        Dim metadat As New FrmMetadatos(Metadatos)
        metadat.ShowDialog()
    End Sub

    ''' <summary>
    ''' Closing from the title bar or the system menu is cancelled with a message while the flag is
    ''' True; the button paths in this form clear it first.
    ''' </summary>
    Private Sub FrmVisorPDF_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If ChapuImpedirCerrarConBotonVentana Then
                e.Cancel = True
                MessageBox.Show("Cierre el Formulario con los botones Aceptar o Cancelar", "Cerrar Formulario")
            Else
                ' On a real close the browser is blanked and disposed, and MensajesError is
                ' cleared so the next form starts without old messages.
                pdfViewerNew.DocumentText = ""
                DLLCOM.CUserFact.MensajesError = ""

                pdfViewerNew.Dispose()
                pdfViewerNew = Nothing

            End If
        Catch ex As Exception

        Finally
            ' A full collection and a wait for pending finalizers run after every close attempt,
            ' including a cancelled one.
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the border frame one pixel larger than the viewer in each direction.
    ''' </summary>
    Private Sub FrmVisorPDF_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        bordeCntrlEdit.Width = pdfViewerNew.Width + 1
        bordeCntrlEdit.Height = pdfViewerNew.Height + 1
    End Sub

    ''' <summary>
    ''' Ends the wait indicator and shows the messages collected during loading, including the
    ''' results of the arithmetic check.
    ''' </summary>
    Private Sub FrmVisorPDF_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        M_Global.terminarEsperaPlain()
        M_Global.MostrarErrores()
    End Sub


    ''' <summary>
    ''' Closes without setting DialogResult, unlike the accept paths.
    ''' </summary>
    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ChapuImpedirCerrarConBotonVentana = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Escape ends the UI thread's message loop through Application.ExitThread rather than closing
    ''' only this form. F1 opens the help and, having no Return, reports the key as not handled
    ''' (False). Other keys go to the base class.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean

        If keyData = Keys.Escape Then
            Application.ExitThread()
            Return True

        ElseIf keyData = Keys.F1 Then
            ' Opens the help through the same handler as a click on the help picture.
            Me.pctAyuda_Click(Me.PctAyuda, New System.EventArgs)
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If


    End Function


    ''' <summary>
    ''' Opens this viewer's PDF manual through MostrarAyuda and resets the hover look of the help
    ''' picture.
    ''' </summary>
    Private Sub pctAyuda_Click(sender As Object, e As EventArgs) Handles PctAyuda.Click
        M_Global.MostrarAyuda("Manuales\3.1.- Visor PDF.pdf")
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None

    End Sub

    ''' <summary>
    ''' Hover look for the help picture; it is also selected so it receives keyboard focus.
    ''' </summary>
    Private Sub pctAyuda_MouseEnter(sender As Object, e As EventArgs) Handles PctAyuda.MouseEnter
        PctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)

        PctAyuda.BorderStyle = BorderStyle.FixedSingle
        PctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(sender As Object, e As EventArgs) Handles PctAyuda.MouseLeave
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    ''' <summary>
    ''' Shows the plugin send record for this invoice; the button only becomes visible when
    ''' ExtenderPlugins is set.
    ''' </summary>
    Private Sub btnRegistroPlugins_Click(sender As Object, e As EventArgs) Handles btnRegistroPlugins.Click
        Dim frmDE As New FrmDocEnviado(Factura)
        frmDE.ShowDialog()
    End Sub

    ''' <summary>
    ''' Sets the title, icon and background colour from configuration.
    ''' </summary>
    Private Sub FrmVisorPDF_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = DLLCOM.CUserFact.m_Configuracion.NombrePrograma & " Visor de Documentos Certificados"
        Dim ruta As String = M_Utilidades.PathDigiFactIn

        'Asignar el icono del formulario con el del programa
        Try
            ' Icon and colour share one Try, so a missing icon file also skips the colour, and an
            ' unparsable colour string is only logged.
            Dim rutaIcono As String = System.IO.Path.Combine(ruta, DLLCOM.CUserFact.m_Configuracion.Icono)
            Dim icono As New System.Drawing.Icon(rutaIcono)
            Me.Icon = icono

            'Asignar el color de fondo de los formularios
            Dim ConversorDeColor As New ColorConverter
            Me.BackColor = ConversorDeColor.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo)

        Catch exp As Exception
            M_Global.Log(exp)

        End Try

    End Sub

    Private Sub pdfViewerNew_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles pdfViewerNew.DocumentCompleted

    End Sub

    Private Sub barraEstado_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles barraEstado.ItemClicked

    End Sub

    Private Sub FrmVisorPDF_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

    End Sub
End Class
