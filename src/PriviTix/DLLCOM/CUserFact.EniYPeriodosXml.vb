' Finds a supplier by name in an XML dictionary, counts digitalizations against license control
' files, reads the organ and document-type catalogs, uploads files to a web API, signs
' closed-period XML and keeps the period index, and builds PDF signature settings from
' configuration. Supplier lookup writes its result into the shared Proveedor member and
' accumulates ambiguous matches in NifsCandidatos. The signing path first imports and signs the
' period XML, then loads or seeds the per-account index and hands it to the signing library.
' actualizarPeriodo later edits that same index, recounts its header and saves it. Failures are
' reported through m_UltimaExcepcion, MensajesError or Log rather than exceptions, except in
' EnvioWebapi and the catalog readers.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Threading
Imports System.Configuration
Imports OpcionesFirma

Namespace DLLCOM
    Partial Public Class CUserFact


        ''' <summary>
        ''' Builds an XPath that selects direct children of the root named after nombreCol in upper
        ''' case whose attribute named after nombreCol in lower case, folded to lower case, equals
        ''' the trimmed, lower-cased search text. It returns True only when exactly one eligible NIF
        ''' results and resolves to a supplier, which is left in Proveedor. Any exception is logged
        ''' and gives False.
        ''' </summary>
        Public Function LocalizarEnDicXML(XMLD As XmlDocument, nombreCol As String, razonBusqueda As String) Implements _CUserFact.LocalizarEnDicXML
            Try

                Dim TextoMay As String
                Dim TextoMin As String

                ' translate maps each character to the one at the same position in the other
                ' string, so both strings must keep the same length and order. Example: an
                ' attribute "ÑANDÚ" is compared as "ñandú". Letters missing from these lists, such
                ' as "Ü", are not folded on the XML side.
                TextoMay = "ABCDEFGHIJKLMNÑOPQRSTUVWXYZÁÉÍÓÚ"
                TextoMin = "abcdefghijklmnñopqrstuvwxyzáéíóú"

                ' Example: nombreCol "Razon" and razonBusqueda " Alfa " give
                ' RAZON[translate(@razon, "...","...")="alfa"]. The path is relative to the
                ' document element, so deeper descendants are not searched.
                Dim elementos As XmlNodeList = XMLD.DocumentElement.SelectNodes(nombreCol.ToUpper & "[translate(@" & nombreCol.ToLower & ", """ & TextoMay & """,""" & TextoMin & """)=" & LiteralXPath(razonBusqueda.ToLower.Trim) & "]")

                If elementos.Count > 0 Then

                    If elementos.Count = 1 Then

                        ' A match is ineligible when its nif equals the current account's own NIF
                        ' or appears in the supplier blacklist. A node without a nif attribute
                        ' throws here, and the Catch turns that into False.
                        Dim findNif As Boolean = (elementos.Item(0).Attributes("nif").Value <> CuentaExplotacion.NIF)

                        If findNif Then
                            If ListaNegraProveedores IsNot Nothing AndAlso ListaNegraProveedores.Length > 0 Then
                                For Each proveedorExcluido As CProveedor In ListaNegraProveedores
                                    If elementos.Item(0).Attributes("nif").Value = proveedorExcluido.NIF Then
                                        findNif = False
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        If findNif Then

                            ' The session supplier collection, when present, takes precedence over
                            ' m_Proveedores. Proveedor is reassigned only when it differs from the
                            ' object found for this NIF.
                            If ProveedoresSesion IsNot Nothing Then
                                If Proveedor Is Nothing OrElse Not Proveedor Is ProveedoresSesion.Item(elementos.Item(0).Attributes("nif").Value) Then
                                    Proveedor = ProveedoresSesion.Item(elementos.Item(0).Attributes("nif").Value)
                                End If
                            Else
                                If Proveedor Is Nothing OrElse Not Proveedor Is m_Proveedores.Item(elementos.Item(0).Attributes("nif").Value) Then
                                    Proveedor = m_Proveedores.Item(elementos.Item(0).Attributes("nif").Value)
                                End If
                            End If



                            ' When the single match is ineligible or no supplier is resolved,
                            ' control falls through to Return False and Proveedor keeps whatever
                            ' the lookup left in it.
                            If Proveedor IsNot Nothing Then _
                            Return True
                        End If
                    Else

                        ' Several matches are reduced to distinct eligible NIFs, each with a
                        ' repeat count in rep. NifsCandidatos is not cleared in this method, so
                        ' entries left by earlier calls take part in the count below.
                        Dim nProv As Integer = 0
                        For Each el As XmlNode In elementos
                            Dim findNif As Boolean = (el.Attributes("nif").Value <> CuentaExplotacion.NIF)

                            If findNif Then
                                If ListaNegraProveedores IsNot Nothing AndAlso ListaNegraProveedores.Length > 0 Then
                                    For Each proveedorExcluido As CProveedor In ListaNegraProveedores
                                        If el.Attributes("nif").Value = proveedorExcluido.NIF Then
                                            findNif = False
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If

                            If findNif Then

                                Dim fnd As Boolean = False

                                If NifsCandidatos IsNot Nothing AndAlso NifsCandidatos.Length > 0 Then
                                    ' nProv is the candidate count read before the node is added.
                                    ' After the loop it is set to the final length.
                                    nProv = NifsCandidatos.Length
                                    For Each cnd As SNifCandidato In NifsCandidatos
                                        If el.Attributes("nif").Value = cnd.nif Then
                                            fnd = True
                                            cnd.rep += 1
                                        End If
                                    Next
                                End If

                                If Not fnd Then
                                    ' ReDim Preserve grows the array to nProv + 1 elements and the
                                    ' new NIF goes into the last slot. Example: with no candidates
                                    ' yet nProv is 0 and the array gets one element; with two
                                    ' candidates it becomes three, with the new NIF at index 2.
                                    ReDim Preserve NifsCandidatos(nProv)
                                    NifsCandidatos(nProv).nif = el.Attributes("nif").Value
                                    NifsCandidatos(nProv).rep = 1
                                End If

                            End If

                        Next

                        ' Only one distinct candidate is accepted. Example: matches with NIFs A,
                        ' A, B leave two candidates and the call returns False, while A, A leave
                        ' one candidate with rep 2 that is then resolved. When every match was
                        ' ineligible and NifsCandidatos is still Nothing, nProv stays 0 and the
                        ' call returns False.
                        If NifsCandidatos IsNot Nothing Then nProv = NifsCandidatos.Length
                        If nProv = 1 Then
                            If ProveedoresSesion IsNot Nothing Then
                                If Proveedor Is Nothing OrElse Not Proveedor Is ProveedoresSesion.Item(NifsCandidatos(0).nif) Then
                                    Proveedor = ProveedoresSesion.Item(NifsCandidatos(0).nif)
                                End If
                            Else
                                If Proveedor Is Nothing OrElse Not Proveedor Is m_Proveedores.Item(NifsCandidatos(0).nif) Then
                                    Proveedor = m_Proveedores.Item(NifsCandidatos(0).nif)
                                End If
                            End If

                            If Proveedor IsNot Nothing Then _
                            Return True

                        End If
                    End If

                End If

            Catch ex As Exception
                ' Any failure, including a missing attribute or a bad path built from nombreCol,
                ' ends here and the method returns False.
                Log(ex)
            End Try

            Return False
        End Function

        ''' <summary>
        ''' XPath 1.0 string literals have no escape character. The value is wrapped in double
        ''' quotes when it has none, otherwise in single quotes when it has none, otherwise split
        ''' with concat. Example: a"b'c becomes concat("a",'"',"b'c").
        ''' </summary>
        Friend Shared Function LiteralXPath(valor As String) As String
            If Not valor.Contains("""") Then Return """" & valor & """"
            If Not valor.Contains("'") Then Return "'" & valor & "'"
            Return "concat(""" & valor.Replace("""", """,'""',""") & """)"
        End Function

        ''' <summary>
        ''' The lite counter is raised only when a lite document limit is set and at least one image
        ''' was scanned. The per-seat control XML is loaded from its file on first use and then kept
        ''' in the member. If that load fails, False is returned after the lite count may already
        ''' have been raised.
        ''' </summary>
        Public Function incrementarDigitalizaciones(imagenesTiff As Integer) As Boolean Implements _CUserFact.incrementarDigitalizaciones

            If EstadoLicencia.LimiteDocumentosLite > 0 AndAlso imagenesTiff > 0 Then

                incrementarDigitalizacionesLite(imagenesTiff, xmlFicControlLiteLocal, xmlFicControlLiteBD, pathFicheroControlLiteLocal(), pathFicheroControlLiteBD())

            End If
            If IsNothing(xmlFicControlPorPuesto) Then

                Dim RutaFicControl As String = pathFicheroControlPorPuesto()
                Dim usuario As String = ""
                Dim password As String = ""

                If Not CargaXmlPuestoDeArchivoControl(xmlFicControlPorPuesto, RutaFicControl, usuario, password) Then
                    Return False
                End If
            End If

            ' The per-seat count is incremented on every call that gets this far, whatever the
            ' value of imagenesTiff.
            IncrementarDigitalizacionesPorPuesto(imagenesTiff, xmlFicControlPorPuesto, pathFicheroControlPorPuesto())
            Return True
        End Function

        ''' <summary>
        ''' Reads the organ catalog from ENI_Organos.XML in the user configuration folder. On a
        ''' first run, ReadXMLOrganos creates an empty file, so the list is empty.
        ''' </summary>
        Public Shared Function ENI_ObtenerOrganos() As List(Of Organo)
            Dim rutaArchXMLOrgano As String = Path.Combine(DirectorioConfiguracionUsuario(), "ENI_Organos.XML")
            Dim organos As New List(Of Organo)
            organos = ReadXMLOrganos(rutaArchXMLOrgano)

            Return organos
        End Function

        ''' <summary>
        ''' The unit match is exact and case-sensitive. When two organs share a unit, the first in
        ''' file order supplies the code.
        ''' </summary>
        Public Shared Function ENI_ObtenerCodigoOrgano(unidad As String) As String

            Dim rutaArchXMLOrgano As String = Path.Combine(DirectorioConfiguracionUsuario(), "ENI_Organos.XML")

            Dim _organos As List(Of Organo) = ReadXMLOrganos(rutaArchXMLOrgano)

            ' Organo is a structure: if no unit matches, Find returns an empty one and
            ' Nothing is returned.
            Dim aux = _organos.Find(Function(x) x.Unidad = unidad)

            Return aux.Codigo
        End Function

        ''' <summary>
        ''' Reads the document-type catalog from ENI_TipoDoc.XML in the user configuration folder.
        ''' When the file is missing, an empty one is created first.
        ''' </summary>
        Public Shared Function ENI_TiposDocumentales() As List(Of TipoDocumental)
            Dim rutaArchXMLTipoDoc As String = Path.Combine(DirectorioConfiguracionUsuario(), "ENI_TipoDoc.XML")
            Dim tDocumental As New List(Of TipoDocumental)
            tDocumental = ReadXMLTiposDocumental(rutaArchXMLTipoDoc)
            Return tDocumental
        End Function

        ''' <summary>
        ''' Returns a flat list that alternates key and value, for example {"Ruta ", " C:\x"} for
        ''' the line "Ruta = C:\x", because neither part is trimmed. The header match ignores case
        ''' but not surrounding spaces. A blank line or any line starting with "[" ends the section.
        ''' Reading goes on to the end of the file, so a repeated section adds its pairs again. The
        ''' file is decoded with Encoding.Default.
        ''' </summary>
        Private Function ObtenerClavesValoresSeccionIni(inifile As String, section As String) As List(Of String)
            Dim lector As New StreamReader(inifile, Encoding.Default)
            Dim linea As String
            Dim clavesValores As New List(Of String)
            Dim enSeccion As Boolean = False
            Try
            Do Until lector.Peek() = -1
                linea = lector.ReadLine()
                If LCase(linea) = "[" & LCase(section) & "]" Then
                    enSeccion = True
                ElseIf enSeccion AndAlso Trim(linea) <> "" AndAlso Mid(linea, 1, 1) <> "[" Then
                    ' The split is limited to two parts, so a value may contain "=". A line
                    ' without "=" is skipped.
                    Dim partes() As String = Split(linea, "=", 2)
                    If partes.Length = 2 Then
                        clavesValores.Add(partes(0))
                        clavesValores.Add(partes(1))
                    End If
                Else
                    enSeccion = False
                End If
            Loop
            Finally
                ' Closing in Finally releases the file handle even when a read throws.
                lector.Close()
            End Try
            Return clavesValores
        End Function

        ''' <summary>
        ''' When the file is missing, it is first written as a UTF-8 declaration with an empty
        ''' Organos root, so the load below always finds a document. The absolute path needs the
        ''' root to be named Organos. Each Organo node must carry Codigo and Unidad attributes, or
        ''' the resulting exception reaches the caller.
        ''' </summary>
        Private Shared Function ReadXMLOrganos(rutaXMLOrganos As String) As List(Of Organo)
            Dim Organos As New List(Of Organo)
            If File.Exists(rutaXMLOrganos) = False Then
                Dim xmlOrganos_descriptor As New XmlDocument
                Dim xmldec As XmlDeclaration = xmlOrganos_descriptor.CreateXmlDeclaration("1.0", "utf-8", Nothing)
                xmlOrganos_descriptor.AppendChild(xmldec)
                Dim raiz As XmlElement = xmlOrganos_descriptor.CreateElement("Organos")
                xmlOrganos_descriptor.AppendChild(raiz)
                xmlOrganos_descriptor.Save(rutaXMLOrganos)
            End If
            Dim xd As New XmlDocument
            xd.Load(rutaXMLOrganos)

            Dim xmlnList As XmlNodeList = xd.DocumentElement.SelectNodes("/Organos/Organo")
            For Each nodo As XmlNode In xmlnList
                Dim nuevoOrgano As New Organo
                nuevoOrgano.Codigo = nodo.Attributes("Codigo").InnerText
                nuevoOrgano.Unidad = nodo.Attributes("Unidad").InnerText
                Organos.Add(nuevoOrgano)
            Next
            Return Organos
        End Function

        ''' <summary>
        ''' Works like ReadXMLOrganos with the root TiposDocumentales. The TipoDocumental attribute
        ''' of each node becomes Descripcion, and a missing attribute throws to the caller.
        ''' </summary>
        Private Shared Function ReadXMLTiposDocumental(rutaXMLTiposDoc As String) As List(Of TipoDocumental)
            Dim TiposDoc As New List(Of TipoDocumental)
            If File.Exists(rutaXMLTiposDoc) = False Then
                Dim xmlOrganos_descriptor As New XmlDocument
                Dim xmldec As XmlDeclaration = xmlOrganos_descriptor.CreateXmlDeclaration("1.0", "utf-8", Nothing)
                xmlOrganos_descriptor.AppendChild(xmldec)
                Dim raiz As XmlElement = xmlOrganos_descriptor.CreateElement("TiposDocumentales")
                xmlOrganos_descriptor.AppendChild(raiz)
                xmlOrganos_descriptor.Save(rutaXMLTiposDoc)
            End If
            Dim xd As New XmlDocument
            xd.Load(rutaXMLTiposDoc)

            Dim xmlnList As XmlNodeList = xd.DocumentElement.SelectNodes("/TiposDocumentales/TipoDocumental")
            For Each nodo As XmlNode In xmlnList
                Dim td As New TipoDocumental
                td.Codigo = nodo.Attributes("Codigo").InnerText
                td.Descripcion = nodo.Attributes("TipoDocumental").InnerText
                TiposDoc.Add(td)
            Next
            Return TiposDoc
        End Function

        Private Function EnvioWebapi(listaArchivos As String(), Optional carpetaServidor As String = "", Optional ArchivoServidor As String = "", Optional VOcultarMensajes As Boolean = False) As Boolean
            Try
                ' Nothing is sent, and True is returned, unless the list is non-empty and either
                ' signed upload or signing is enabled.
                If listaArchivos.Count > 0 And (OpcionesSubirWebApi.SubirWebApiFirmado Or OpcionesSubirWebApi.FirmarWebApi) Then
                    Dim i As Integer = 1
                    For Each archivoALlevar As String In listaArchivos
                        If Not VOcultarMensajes Then
                            ComenzarEsperaPlain($"Subiendo archivo {i.ToString} de {listaArchivos.Count.ToString()}")
                        End If


                        ' The timestamp name is generated only once. Because ArchivoServidor then
                        ' holds it, later files reuse it and differ only by the _i suffix below.
                        ' With ModeTypeEnabled set, each center whose code equals the registry
                        ' Type value, read with 0 as its default, prefixes its name.
                        If String.IsNullOrEmpty(ArchivoServidor) Then
                            ArchivoServidor = DateTime.Now.ToString("yyyy-MM-ddTHH_mm_ss_fff")
                            If CBool(ConfigurationManager.AppSettings("ModeTypeEnabled")) Then
                                For Each Cuenta In CuentasExplotacion
                                    If Not IsNothing(Cuenta.Centros) Then

                                        For Each Centro In Cuenta.Centros

                                            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\Mode", "Type", 0) = Centro.Codigo Then

                                                ArchivoServidor = $"{Centro.NombreCentro}_{ArchivoServidor}"

                                            End If

                                        Next

                                    End If

                                Next
                            End If
                        End If

                        Dim nuevoNombreArch As String = ArchivoServidor
                        ' The file sent is the PDF with the same base name. The signing branch
                        ' checks that this PDF exists but passes the original path. When no PDF
                        ' exists, no request is made and the outcome depends on the StatusCode of
                        ' a fresh WebApiResponse.
                        Dim rutaArchivoConFirma As String = Path.ChangeExtension(archivoALlevar, "pdf")

                        ' Example: three files with base name N are stored as N_1, N_2 and N_3,
                        ' while a single file keeps the name N.
                        If listaArchivos.Count > 1 Then
                            nuevoNombreArch = $"{ArchivoServidor}_{i}"
                        End If
                        Dim respuesta As New WebApiResponse
                        If OpcionesSubirWebApi.FirmarWebApi Then
                            If File.Exists(rutaArchivoConFirma) Then respuesta = FirmarArchivoWebapi(archivoALlevar, carpetaServidor, nuevoNombreArch)
                        Else
                            If File.Exists(rutaArchivoConFirma) Then respuesta = SubirArchivoWebapi(rutaArchivoConFirma, carpetaServidor, nuevoNombreArch)
                        End If

                        ' The first non-200 response stores "code: message" in m_UltimaExcepcion
                        ' and stops. Files sent before it are not undone.
                        If respuesta.StatusCode <> 200 Then
                            m_UltimaExcepcion = $"{respuesta.StatusCode.ToString}: {respuesta.Message}"
                            If Not VOcultarMensajes Then
                                terminarEsperaPlain()
                            End If
                            Return False
                        Else
                            If Not VOcultarMensajes Then
                                terminarEsperaPlain()
                            End If
                        End If
                        i += 1
                    Next

                    ' The success notice is shown for one second before it is closed.
                    If Not VOcultarMensajes Then
                        ComenzarEsperaPlain($"{listaArchivos.Count.ToString()} archivo(s) enviado(s) con éxito.")
                        Thread.Sleep(1000)
                        terminarEsperaPlain()
                    End If
                End If

            Catch ex As Exception
                If Not VOcultarMensajes Then
                    terminarEsperaPlain()
                End If
                Throw ex
            Finally
                ' Finally closes the wait indicator on every exit, including the early Return
                ' False, so it may be closed more than once.
                If Not VOcultarMensajes Then
                    terminarEsperaPlain()
                End If


            End Try
            Return True
        End Function

        ''' <summary>
        ''' Only one licensed product name may import invoices. Any other product gets message 14
        ''' and False. The work is delegated to the closed-periods form.
        ''' </summary>
        Public Function ImportarFacturas(fileName As String) As Boolean Implements _CUserFact.ImportarFacturas
            If nombreProducto <> "DigiFactIn" Then
                m_UltimaExcepcion = Excepciones(14)
                Return False
            End If
            Dim frmPeriodosCerrados As New FrmGestionPeriodosCerrados

            Return frmPeriodosCerrados.ImportarFacturas(fileName)

        End Function


        ''' <summary>
        ''' Reads the whole file into memory. A missing file throws to the caller, because the
        ''' product check is the only guard.
        ''' </summary>
        Public Function FirmarPeriodoXML(rutaXML As String, nifCExpl As String, periodo As Date) As Boolean Implements _CUserFact.FirmarPeriodoXML
            If nombreProducto <> "DigiFactIn" Then
                m_UltimaExcepcion = Excepciones(14)
                Return False
            End If
            Return FirmarPeriodoXML_(File.ReadAllBytes(rutaXML), nifCExpl, periodo)
        End Function
        Public Function FirmarPeriodoXML(XML As Byte(), nifCExpl As String, periodo As Date) As Boolean Implements _CUserFact.FirmarPeriodoXML
            If nombreProducto <> "DigiFactIn" Then
                m_UltimaExcepcion = Excepciones(14)
                Return False
            End If
            Return FirmarPeriodoXML_(XML, nifCExpl, periodo)
        End Function

        ''' <summary>
        ''' Copies the account's identity and tax period into the signing library's account object,
        ''' imports and signs the XML into the period directory, then records the period in the
        ''' account's index. The bytes parameter holds XML content, not a path.
        ''' </summary>
        Private Function FirmarPeriodoXML_(rutaXML As Byte(), nifCExpl As String, periodo As Date) As Boolean
            ' An unknown NIF or ImportXML returning Nothing returns False. Every other path
            ' returns True.
            Dim cuenta As CCuentaExplotacion = CuentasExplotacion.Where(Function(c) c.NIF = nifCExpl).FirstOrDefault()

            If IsNothing(cuenta) Then
                Return False
            End If
            Dim LPeriodo As New CPeriodoLiquidacion(cuenta, periodo)


            Dim cuentaSign As New GalreTec.CCuentaExplotacionSignPDF


            cuentaSign.NIF = cuenta.NIF
            cuentaSign.Nombre = cuenta.Nombre
            cuentaSign.Direccion = cuenta.Direccion
            cuentaSign.Tipo = cuenta.Tipo
            cuentaSign.CodPostal = cuenta.CodPostal
            cuentaSign.Ciudad = cuenta.Ciudad
            cuentaSign.Provincia = cuenta.Provincia
            cuentaSign.periodoTributario = cuenta.PeriodoTributario


            Dim NombreXML As String = "PeriodoCerrado"
            Dim facturas As String = C_FacturaCertificada
            ' A FacturasONotas value of 0 switches to expense notes, which changes both the output
            ' file name and the certified-documents folder. The index choice further down uses the
            ' same test, so the two stay paired.
            If Configuracion.FacturasONotas = 0 Then
                NombreXML = "PeriodoCerradoNotas"
                facturas = "Nota de Gasto Certificada"
            End If
            Dim rutaXmlFile As String = Path.Combine(LPeriodo.Directorio, $"{NombreXML}.xml")
            Dim Sign As New GalreTec.SignPdf

            ' The signing object is given the license data before it is used for importing or
            ' signing.
            Sign.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
            Sign.C_RUTAFACTURAS = IO.Path.Combine(m_Configuracion.NoProcesadas, facturas)


            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(New MemoryStream(rutaXML))


            Dim xmlStream As MemoryStream = Sign.ImportarXML(xmlDoc, cuentaSign, "", LPeriodo.MesInicial, LPeriodo.Agno, Nothing)
            If Not IsNothing(xmlStream) Then

                Dim xmlFirmar As Byte()
                Dim objProcFactData As New MemoryStream
                Using objProcFactData

                    ' CopyTo reads from the current position, so without the rewind a stream left
                    ' at its end would give an empty array to sign.
                    xmlStream.Position = 0
                    xmlStream.CopyTo(objProcFactData)
                    xmlFirmar = objProcFactData.ToArray
                End Using

                'Firma
                Dim CerticadoDigital = Sign.SignXML(xmlFirmar, True, Me.Configuracion.Certificado, Me.Configuracion.PdfSha,
                                                   rutaXmlFile, ".xml", False, "", False, False, "", "", False, False, 1, False, "", "", "", False, False, 0, 0,
                                                   0, 0, False, 0, "", False)


                Dim nIndicePeriodos As String = "indPeriodos.xml"
                Dim NombreNodo As String = "PeriodoCerrado"
                If Configuracion.FacturasONotas = 0 Then
                    nIndicePeriodos = "indPeriodosNotas.xml"
                    NombreNodo = "PeriodoCerradoNotas"
                End If

                Dim xmlIndPeriodos As New XmlDocument
                ' The index lives in Procesadas\<NIF>. When it is missing, CreateDirectory also
                ' creates the NIF folder, and the index is seeded from the indPeriodos resource.
                Dim rutaIndice As String = Path.Combine(Configuracion.Procesadas, cuenta.NIF, nIndicePeriodos)
                If Not File.Exists(rutaIndice) Then
                    Directory.CreateDirectory(IO.Path.Combine(Configuracion.Procesadas, cuenta.NIF, LPeriodo.Fecha))

                    xmlIndPeriodos.LoadXml(My.Resources.ResourceManager.GetString("indPeriodos"))

                Else

                    xmlIndPeriodos.Load(rutaIndice)
                End If


                ' The index file name chosen above is already part of rutaIndice.
                Sign.CrearIndPeriodos(xmlIndPeriodos, cuentaSign, LPeriodo.Fecha, rutaXmlFile, rutaIndice, xmlDoc, False)
            Else
                ' An import failure shows the signing library's last error and returns False
                ' before anything is signed or indexed.
                MensajesError = Sign.lastError
                MostrarErrores()
                Return False

            End If

            Return True
        End Function

        'Buscar el estado pendiente de transmision del periodo y actualizar el indice XML.
        Private Function actualizarPeriodo(ByVal periodo As String, nifExplotacion As String, value As Integer, Optional nuevaRutaXML As String = "")
            ' The NIF must match an account. Otherwise cuenta is Nothing and the path below
            ' throws.
            Dim cuenta = CuentasExplotacion.Where(Function(c) c.NIF = nifExplotacion).FirstOrDefault()

            Dim nIndicePeriodos As String = "indPeriodos.xml"
            If Configuracion.FacturasONotas = 0 Then
                nIndicePeriodos = "indPeriodosNotas.xml"

            End If
            Dim rutaIndice As String = Path.Combine(Configuracion.Procesadas, cuenta.NIF, nIndicePeriodos)

            Dim xmlIndPeriodos As New XmlDocument
            xmlIndPeriodos.Load(rutaIndice)
            ' Matches every PERIODO at any depth whose fecha attribute equals periodo as an exact
            ' string.
            Dim lp = xmlIndPeriodos.DocumentElement.SelectNodes($"//PERIODOS/PERIODO[@fecha='{periodo}']")

            For Each p As XmlNode In lp
                ' Only periods in the Verified or Open state change. Others with the same date are
                ' left as they are.
                If p.Attributes("estado").Value = EstadoPeriodo.Verificado Or p.Attributes("estado").Value = EstadoPeriodo.Abierto Then
                    p.Attributes("estado").Value = value.ToString()
                    ' A period without a rutaxml attribute throws on the assignment. The empty
                    ' Catch keeps the new state anyway.
                    Try
                        If Not String.IsNullOrEmpty(nuevaRutaXML) Then
                            p.Attributes("rutaxml").Value = nuevaRutaXML
                        End If
                    Catch ex As Exception
                    End Try

                End If

            Next

            ' The header is recounted from periods with estado 1. Example: two such periods with
            ' totalfacturas 12 and 30 give TOTALPERIODOS 2 and TOTALFACTURAS 42. The attribute
            ' strings are converted implicitly, so a non-numeric totalfacturas throws.
            If xmlIndPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO[@estado=1]").Count > 0 Then
                'Actualizar cabecera
                xmlIndPeriodos.DocumentElement("CABECERA")("TOTALPERIODOS").InnerText = xmlIndPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO[@estado=1]").Count

                Dim totalFacturas = 0
                For Each periodop As XmlNode In xmlIndPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO[@estado=1]")
                    totalFacturas += periodop.Attributes("totalfacturas").Value

                Next
                xmlIndPeriodos.DocumentElement("CABECERA")("TOTALFACTURAS").InnerText = totalFacturas
            Else
                File.Delete(rutaIndice)
            End If
            xmlIndPeriodos.Save(rutaIndice)
            Return 0
        End Function

        Private Function asignarParametrosFirma() As PropiedadesFirma
            ' Each setting is copied from Configuracion, so changing a setting takes effect the
            ' next time this method is called.
            Dim propiedadesFirmaPdf As New PropiedadesFirma()

            propiedadesFirmaPdf.sha = Configuracion.PdfSha
            propiedadesFirmaPdf.textoPersonalizado = Configuracion.TextoPersonalizadoFirmaVisible
            propiedadesFirmaPdf.txt_textoPersonalizado = Configuracion.TextoPersonalizado

            propiedadesFirmaPdf.convertirPDFA = Configuracion.ConvertirPdftoPdfA

            propiedadesFirmaPdf.encriptar = Configuracion.PdfEncriptar
            propiedadesFirmaPdf.firmavisible = Configuracion.HacerfirmaVisible

            propiedadesFirmaPdf.agnadirmetadatos = Configuracion.PdfAddMetadatos
            ' The configuration stores whether to omit the TIFF, so its Boolean value is inverted
            ' to decide whether to create one.
            propiedadesFirmaPdf.crearTIF = Not Convert.ToBoolean(Configuracion.OmitirTIFF)
            propiedadesFirmaPdf.encriptarAdministador = Configuracion.PdfEncriptarContrasenaPropetario
            propiedadesFirmaPdf.encriptarUsuario = Configuracion.PdfEncriptarContrasenaUsuario
            propiedadesFirmaPdf.pagFirmaVisible = Configuracion.PaginaDondeDibujarFirmaPrimeraPagina
            propiedadesFirmaPdf.selladoTiempo = Configuracion.SelladoTiempo
            propiedadesFirmaPdf.url_selladoTiempo = Configuracion.WebSelladoTiempo
            propiedadesFirmaPdf.user_selladoTiempo = Configuracion.UserSelladoTiempo
            propiedadesFirmaPdf.password_selladoTiempo = Configuracion.PasSelladoTiempo


            propiedadesFirmaPdf.IncluirInfoVisibleTodasPags = Configuracion.IncluirInformacionVisibleFirmaTodasPaginas

            propiedadesFirmaPdf.posicionFirmaVisible = Configuracion.PosicionTamanorectanguloFirmaPersonalizado

            ' The visible-signature rectangle is built from the configured coordinates, converted
            ' to Double, and its width and height, converted to Int32. A value that does not
            ' convert throws to the caller.
            propiedadesFirmaPdf.coordHFV = Convert.ToDouble(Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenaHorizontal)

            propiedadesFirmaPdf.coordVFV = Convert.ToDouble(Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenadaVertical)


            propiedadesFirmaPdf.anchoFV = Convert.ToInt32(Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho)
            propiedadesFirmaPdf.altoFV = Convert.ToInt32(Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAlto)
            propiedadesFirmaPdf.rutaImagenFV = Configuracion.ImagenFirmaPath

            Return propiedadesFirmaPdf
        End Function
    End Class

End Namespace
