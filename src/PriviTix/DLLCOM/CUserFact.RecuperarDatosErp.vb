' Rebuilds the principal index of processed invoices from the files under the indx folder, and
' imports ERP-exported XML files into the supplier collection (m_Proveedores) and the
' CuentasExplotacion collection (m_CuentasExplotacion) held by CUserFact. Both import functions
' take the same path. Guard checks return numeric codes and leave a message in m_UltimaExcepcion.
' A schema validation then chooses between loading the file directly or reading its raw bytes as
' text. The stored collection is merged into the in-memory one, each XML node updates or adds an
' entity and feeds AnnadirADiccionario, and a single save of the whole collection closes the run.
' The two in-memory collections persist between calls, so earlier imports and ERP edits stay in
' them and take priority over what is reloaded from storage.
Imports System.Xml
Imports PriviTix.DatosAInterpretar
Imports ValneRo
Imports PriviTix.M_Utilidades
Imports QuabeTra
Imports System.IO
Imports DigifactinCrypt.clsCrypt

Namespace DLLCOM

    Partial Public Class CUserFact

        ''' <summary>
        ''' Por si se pierde en alguna camprencha, recrea el índice principal con los archivos de la carpeta indx y sus subcarpetas
        ''' </summary>
        Private Sub CrearIndicePrincipal()
            ' Any exception anywhere in the rebuild is only logged; because Save is the last step,
            ' a failure on a single index file means no new indicePrincipal.xml is written at all.
            Try
                Dim sCarpetaIndx As String = IO.Path.Combine(m_Configuracion.Procesadas, "indx")
                Dim lArchivosIndx As New List(Of String)

                ' Only files directly in indx and in its immediate subfolders are collected;
                ' deeper levels are not scanned.
                lArchivosIndx.AddRange(Directory.GetFiles(sCarpetaIndx))
                For Each sSubdir As String In Directory.GetDirectories(sCarpetaIndx)
                    lArchivosIndx.AddRange(Directory.GetFiles(sSubdir))
                Next

                ' The first Anio element is the current year minus numYear, and the loop below
                ' continues from there.
                Dim numYear As Integer = 10
                Dim numMonth As Integer = 0

                Dim docXML As New XmlDocument
                Dim asDeclaration As XmlDeclaration = docXML.CreateXmlDeclaration("1.0", "utf-8", Nothing)
                docXML.AppendChild(asDeclaration)

                Dim archivosDOM As XmlElement = docXML.CreateElement("Archivos")
                Dim yearDOM As XmlElement = docXML.CreateElement("Anio")
                yearDOM.SetAttribute("numero", (DateTime.Now.Year - numYear).ToString)

                ' Each pass fills the pending Anio with twelve Mes elements, appends it, then
                ' prepares the next one as current year minus n_year. For a current year Y, the
                ' appended years run from Y-10 up to Y, eleven in all; the element prepared in the
                ' final pass is never appended.
                For n_year As Integer = 9 To -1 Step -1

                    For num_Month As Integer = 1 To 12
                        Dim mesDOM As XmlElement = docXML.CreateElement("Mes")
                        mesDOM.SetAttribute("numero", num_Month.ToString)
                        yearDOM.AppendChild(mesDOM)
                    Next
                    archivosDOM.AppendChild(yearDOM)
                    yearDOM = docXML.CreateElement("Anio")
                    yearDOM.SetAttribute("numero", (DateTime.Now.Year - n_year).ToString)

                Next

                For indice As Integer = 0 To lArchivosIndx.Count - 1
                    ' Paths containing "recipient" or the run of zeros are left out of the index
                    ' entirely.
                    If Not lArchivosIndx(indice).Contains("recipient") And Not lArchivosIndx(indice).Contains("000000000000") Then
                        Dim reader As New StreamReader(lArchivosIndx(indice))
                        Dim archivoDOM As XmlElement = docXML.CreateElement("Archivo")
                        ' The first line of an index file is expected as key=value; splitting with
                        ' a limit of 2 keeps any later '=' inside the value, so k=C:\a=b yields
                        ' C:\a=b. Without '=', an empty path is passed on.
                        Dim linea = reader.ReadLine
                        Dim pArchivo As String
                        If linea.Contains("=") Then
                            pArchivo = linea.Split({"="c}, 2)(1)
                        Else
                            pArchivo = ""
                        End If

                        ' The SHA1 attribute is set only when ObtenerFacturaXML returns non-empty
                        ' XML; if that XML has no FACTURA/SHA1_PDF node, xNode is Nothing and the
                        ' whole rebuild stops in the Catch.
                        Dim mapeoFact As String = M_Utilidades.ObtenerFacturaXML(pArchivo)
                        If mapeoFact <> "" Then
                            Dim xDoc As New XmlDocument
                            xDoc.LoadXml(mapeoFact)
                            Dim xNode As XmlNode = xDoc.DocumentElement.SelectSingleNode("//FACTURA/SHA1_PDF")
                            archivoDOM.SetAttribute("SHA1", xNode.ChildNodes(0).Value)
                        End If
                        linea = reader.ReadLine
                        ' The second line carries the timestamp: the text after its last '=' is
                        ' taken, then only its first space-separated token, so k=D T gives D.
                        Dim tArchivo As String() = linea.Split("="c)
                        ' Replaces each pair of backslash characters with a forward slash; single
                        ' backslashes are left as they are.
                        archivoDOM.SetAttribute("Ruta", lArchivosIndx(indice).Replace("\\", "/"))
                        Dim lineaMarcaTiempo As String = tArchivo(tArchivo.Length - 1).Split(" "c)(0)
                        archivoDOM.SetAttribute("Tiempo", lineaMarcaTiempo)
                        ' DateTime.Parse follows the current culture. The parsed year and month
                        ' pick the Mes node, so a timestamp outside the eleven indexed years finds
                        ' no node and aborts the rebuild.
                        Dim mT As DateTime = DateTime.Parse(lineaMarcaTiempo)
                        archivosDOM.SelectSingleNode("/Anio[@numero=" + mT.Year.ToString + "]" + "/Mes[@numero=" + mT.Month.ToString + "]").AppendChild(archivoDOM)
                    End If
                Next

                ' The Archivos element is attached to the document only after all files are placed
                ' under their months, then saved as indicePrincipal.xml inside indx.
                docXML.AppendChild(archivosDOM)

                docXML.Save(sCarpetaIndx + "/indicePrincipal.xml")

            Catch ex As Exception
                M_Global.Log(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Actualiza la Base de datos de proveedores con nuevos datos
        ''' </summary>
        ''' <param name="ArchivoXML">Ruta hacia el archivo XML que tiene que tener una estructura determinada</param>
        ''' <returns>
        ''' 0: Actualización ejecutada con exito
        ''' 9: La versión Lite de DigiFactIn no deja importar datos de proveedores
        ''' 10: No existe el archivo al que apunta la ruta que nos han pasado
        ''' 11: No hay barra en '\' en la ruta
        ''' 12: La estructura del archivo XML no es válida
        ''' 500: Otro error no clasificado
        ''' </returns>
        Public Function RecuperarDatosProveedoresERP(ByVal ArchivoXML As String) As Integer Implements _CUserFact.RecuperarDatosProveedoresERP
            ' Outside the DigiFactIn product nothing is imported, yet 0 is returned; only
            ' m_UltimaExcepcion carries Excepciones(14).
            If M_Global.nombreProducto <> "DigiFactIn" Then
                m_UltimaExcepcion = Excepciones(14)
                Return 0
            End If
            If M_Global.SalirDeDigiFactIn Then
                m_UltimaExcepcion = Excepciones(9)
                Return 9
            End If

            ' A null or empty path returns 11.
            If String.IsNullOrEmpty(ArchivoXML) Then
                m_UltimaExcepcion = Excepciones(11)
                Return 11
            End If
            If Not IO.File.Exists(ArchivoXML) Then
                m_UltimaExcepcion = Excepciones(10)
                Return 10
            End If
            ' The file is first validated as-is. If that fails, the string-based validation is
            ' tried and, on success, the flag routes loading through the raw-byte reading below.
            ' Only when both fail is 12 returned.
            Dim encriptacionBase64 As Boolean = False
            If Not ValidarContraEsquema(ArchivoXML, My.Resources.RecuperarProveedores) Then
                encriptacionBase64 = True
                If Not ValidarContraEsquema_String(ArchivoXML, My.Resources.RecuperarProveedores) Then
                    m_UltimaExcepcion = Excepciones(12)
                    Return 12
                End If
            End If

            ' Exceptions from here on return 500 with the exception message in m_UltimaExcepcion;
            ' nothing is saved in that case, because GuardarProveedores runs only after every
            ' node.
            Try

                Dim stringBase64 As String

                ' The first call loads suppliers from storage. Later calls add only stored
                ' suppliers not already present by NIF or by name, so entries already in memory
                ' are kept over stored ones.
                If m_Proveedores Is Nothing Then
                    m_Proveedores = M_Utilidades.ObtenerProveedores()
                Else
                    Dim colTemp = M_Utilidades.ObtenerProveedores()
                    For Each unaEmpresa In colTemp
                        'si no lo encuentra por el nif, lo encuentra por el nombre
                        If m_Proveedores.Contains(unaEmpresa.NIF) OrElse M_Utilidades.ColeccionContieneProveedorConNombre(m_Proveedores, unaEmpresa.Nombre) Then
                            'Ya esta el proveedor en la colección, no lo añadimos para no machacar información añadida desde el ERP
                        Else
                            m_Proveedores.Add(unaEmpresa)
                        End If
                    Next
                End If
                'Ahora voy a abrir el XML y dejarlo listo 
                Dim xXMLProveedores As New XmlDocument
                Dim xpth As XmlNodeList
                If encriptacionBase64 Then
                    Dim input As Stream
                    input = New FileStream(ArchivoXML, FileMode.Open)
                    ' VB array bounds are inclusive, so a 100-byte file gives a 101-byte buffer
                    ' whose last byte stays zero; the trim loop below removes the character it
                    ' produces.
                    Dim buffer(CInt(input.Length)) As Byte
                    Try
                        input.Read(buffer, 0, buffer.Length)
                        If buffer.Length > 0 Then
                            ' Bytes are decoded with the platform default encoding, and every '&'
                            ' becomes '_' before parsing; this also turns entity references such
                            ' as &amp; into _amp;.
                            stringBase64 = System.Text.Encoding.Default.GetString(buffer).Replace("&", "_")
                            ' Drops trailing characters until the text ends in '>', removing the
                            ' zero byte and anything after the closing tag; text without any '>'
                            ' ends up empty.
                            Do Until stringBase64.Length = 0 OrElse stringBase64(stringBase64.Length - 1) = ">"
                                stringBase64 = stringBase64.Substring(0, stringBase64.Length - 1)
                            Loop
                        End If
                    Catch ex As Exception
                        M_Global.Log(ex.ToString)
                    Finally
                        input.Close()
                    End Try
                    xXMLProveedores.LoadXml(stringBase64)
                Else
                    xXMLProveedores.Load(ArchivoXML)
                End If

                ' Only PROVEEDOR elements directly under the root element are imported.
                xpth = xXMLProveedores.DocumentElement.SelectNodes("PROVEEDOR")

                For Each nodoProveedor As XmlNode In xpth
                    Dim nif As String = ""
                    Dim nombre As String = ""
                    Dim direccion As String = ""
                    Dim cp As String = ""
                    Dim ciudad As String = ""
                    Dim provincia As String = ""
                    ' Defaults apply when an optional attribute is absent: pais is "ESP - ESPAÑA",
                    ' factpagtotal is 1, and the other numeric settings are 0.
                    Dim pais As String = "ESP - ESPAÑA"
                    Dim formatoNumero As String = ""
                    Dim formatoFecha As String = ""
                    Dim filtroOcr As Integer = 0
                    Dim factBaseExenta As Integer = 0
                    Dim factRetencion As Integer = 0
                    Dim factPagTotal As Integer = 1
                    Dim factPorcentajeRetencion As Integer = 0

                    ' nif, nombre, direccion, codpostal, ciudad and provincia are read without a
                    ' null check, so a missing one throws and the call returns 500; all values are
                    ' trimmed.
                    nif = nodoProveedor.Attributes.ItemOf("nif").Value.Trim()
                    nombre = nodoProveedor.Attributes.ItemOf("nombre").Value.Trim()
                    direccion = nodoProveedor.Attributes.ItemOf("direccion").Value.Trim()
                    cp = nodoProveedor.Attributes.ItemOf("codpostal").Value.Trim()
                    ciudad = nodoProveedor.Attributes.ItemOf("ciudad").Value.Trim()
                    provincia = nodoProveedor.Attributes.ItemOf("provincia").Value.Trim()
                    If Not nodoProveedor.Attributes.ItemOf("pais") Is Nothing Then
                        pais = nodoProveedor.Attributes.ItemOf("pais").Value.Trim()
                    End If
                    If Not nodoProveedor.Attributes.ItemOf("factformatonumero") Is Nothing Then
                        formatoNumero = nodoProveedor.Attributes.ItemOf("factformatonumero").Value.Trim()
                    End If
                    If Not nodoProveedor.Attributes.ItemOf("factformatofecha") Is Nothing Then
                        formatoFecha = nodoProveedor.Attributes.ItemOf("factformatofecha").Value.Trim()
                    End If
                    If Not nodoProveedor.Attributes.ItemOf("filtroocr") Is Nothing Then
                        ' A non-numeric value makes Convert.ToInt32 throw, giving 500. Suppliers
                        ' processed before that node remain changed in m_Proveedores but are not
                        ' saved.
                        filtroOcr = Convert.ToInt32(nodoProveedor.Attributes.ItemOf("filtroocr").Value.Trim())
                    End If
                    If Not nodoProveedor.Attributes.ItemOf("factbaseexenta") Is Nothing Then
                        factBaseExenta = Convert.ToInt32(nodoProveedor.Attributes.ItemOf("factbaseexenta").Value.Trim())
                    End If
                    If Not nodoProveedor.Attributes.ItemOf("factretencion") Is Nothing Then
                        factRetencion = Convert.ToInt32(nodoProveedor.Attributes.ItemOf("factretencion").Value.Trim())
                    End If
                    If Not nodoProveedor.Attributes.ItemOf("factporcentajeretencion") Is Nothing Then
                        factPorcentajeRetencion = Convert.ToInt32(nodoProveedor.Attributes.ItemOf("factporcentajeretencion").Value.Trim())
                    End If
                    If Not nodoProveedor.Attributes.ItemOf("factpagtotal") Is Nothing Then
                        factPagTotal = Convert.ToInt32(nodoProveedor.Attributes.ItemOf("factpagtotal").Value.Trim())
                    End If

                    If M_SQLite.DesdeBD() Then
                    End If

                    ' Built on every pass, always as a legal-person resident supplier, but added
                    ' only when the NIF is not yet in the collection.
                    Dim nuevoProveedor As New CProveedor(CEmpresa.Persona.Juridica, CProveedor.Residencia.Residente, nif, nombre, direccion, cp, ciudad, provincia, pais)

                    ' Lookup is by the trimmed NIF; a Nothing result means a new supplier. A NIF
                    ' repeated in the same file therefore updates the entry created by its first
                    ' occurrence.
                    Dim auxSoc = m_Proveedores.Item(nif)
                    If auxSoc IsNot Nothing Then
                        ' An existing supplier is fully overwritten, defaults included: one with
                        ' FiltroOCR 3 whose node has no filtroocr attribute ends with FiltroOCR 0,
                        ' and pais falls back to "ESP - ESPAÑA". Persona and Residencia are not
                        ' touched.
                        auxSoc.Nombre = nombre
                        auxSoc.Direccion = direccion
                        auxSoc.codPostal = cp
                        auxSoc.Ciudad = ciudad
                        auxSoc.Provincia = provincia
                        auxSoc.Pais = pais
                        auxSoc.FactFormatoFecha = formatoFecha
                        auxSoc.FactFormatoNumero = formatoNumero
                        auxSoc.FiltroOCR = filtroOcr
                        auxSoc.FactBaseExenta = factBaseExenta
                        auxSoc.FactRetencion = factRetencion
                        auxSoc.FactPagTotal = CStr(factPagTotal)
                        auxSoc.FactPorcentajeRetencion = factPorcentajeRetencion

                        ' Modificado marks an updated entry and Annadido a new one, so the save
                        ' step can tell the two apart.
                        auxSoc.Modificado = 1
                    Else
                        auxSoc = nuevoProveedor
                        auxSoc.Annadido = 1
                        m_Proveedores.Add(nuevoProveedor)
                    End If

                    If Not nodoProveedor.SelectSingleNode("CUENTAS") Is Nothing Then 'AQUI COMPROBAMOS SI HAY ALGUNA CUENTA
                        For Each nodoCuenta As XmlNode In nodoProveedor.SelectNodes("CUENTAS/CUENTA")
                            Dim elementoCuenta As Integer = 0
                            Dim strCuenta As String = ""

                            strCuenta = nodoCuenta.Attributes.ItemOf("ccc").Value
                            ' bFactoring stays False when the attribute is missing or
                            ' Boolean.TryParse rejects it: "true" in any case gives True, "1"
                            ' gives False.
                            Dim bFactoring As Boolean
                            If Not nodoCuenta.Attributes.ItemOf("factoring") Is Nothing Then
                                Boolean.TryParse(nodoCuenta.Attributes.ItemOf("factoring").Value, bFactoring)
                            End If

                            Dim cuenta As CProveedor.CCodigoCuentaCliente
                            ' An account already on the supplier only has its factoring flag
                            ' replaced, so an omitted factoring attribute resets it to False.
                            cuenta = auxSoc.ObtenCuenta(strCuenta)
                            If cuenta Is Nothing Then
                                cuenta = New CProveedor.CCodigoCuentaCliente(strCuenta, bFactoring)
                                If Not auxSoc.Cuentas Is Nothing Then
                                    elementoCuenta = auxSoc.Cuentas.Length
                                End If
                                ' Grows the Cuentas array by one slot: with two accounts
                                ' elementoCuenta is 2 and the array gets length 3. A supplier with
                                ' no array starts at slot 0.
                                ReDim Preserve auxSoc.Cuentas(elementoCuenta)
                                auxSoc.Cuentas(elementoCuenta) = cuenta
                            Else
                                cuenta.factoring = bFactoring
                            End If
                            'Ahora actualizo el diccionario:
                            AnnadirADiccionario(EDiccionario.CCCS, strCuenta, auxSoc.NIF)
                        Next
                    End If

                    ' Names, telephones, webs, emails and phrases, in this block and the four
                    ' after it, are not stored on the supplier object; each value only goes into
                    ' its dictionary keyed to the supplier's NIF.
                    If Not nodoProveedor.SelectSingleNode("NOMBRES") Is Nothing Then 'AQUI COMPROBAMOS SI HAY ALGUN NOMBRE
                        For Each nodoNombre As XmlNode In nodoProveedor.SelectNodes("NOMBRES/NOMBRE")
                            Dim strNombre As String = ""

                            strNombre = nodoNombre.Attributes.ItemOf("nombre").Value

                            'Ahora actualizo el diccionario:
                            AnnadirADiccionario(EDiccionario.Nombres, strNombre, auxSoc.NIF)
                        Next
                    End If

                    If Not nodoProveedor.SelectSingleNode("TELEFONOS") Is Nothing Then 'AQUI COMPROBAMOS SI HAY ALGUN TELEFONO
                        For Each nodoTelefono As XmlNode In nodoProveedor.SelectNodes("TELEFONOS/TELEFONO")
                            Dim strTelefono As String = ""

                            strTelefono = nodoTelefono.Attributes.ItemOf("telefono").Value

                            'Ahora actualizo el diccionario:
                            AnnadirADiccionario(EDiccionario.Telefonos, strTelefono, auxSoc.NIF)
                        Next
                    End If

                    If Not nodoProveedor.SelectSingleNode("WEBS") Is Nothing Then 'AQUI COMPROBAMOS SI HAY ALGUNA WEB
                        For Each nodoWeb As XmlNode In nodoProveedor.SelectNodes("WEBS/WEB")
                            Dim strWeb As String = ""

                            strWeb = nodoWeb.Attributes.ItemOf("web").Value

                            'Ahora actualizo el diccionario:
                            AnnadirADiccionario(EDiccionario.Webs, strWeb, auxSoc.NIF)
                        Next
                    End If

                    If Not nodoProveedor.SelectSingleNode("EMAILS") Is Nothing Then 'AQUI COMPROBAMOS SI HAY ALGUN CORREO
                        For Each nodoEmail As XmlNode In nodoProveedor.SelectNodes("EMAILS/EMAIL")
                            Dim strEmail As String = ""

                            strEmail = nodoEmail.Attributes.ItemOf("email").Value

                            'Ahora actualizo el diccionario:
                            AnnadirADiccionario(EDiccionario.Emails, strEmail, auxSoc.NIF)
                        Next
                    End If

                    If Not nodoProveedor.SelectSingleNode("FRASES") Is Nothing Then 'AQUI COMPROBAMOS SI HAY ALGUNA FRASE
                        For Each nodoFrase As XmlNode In nodoProveedor.SelectNodes("FRASES/FRASE")
                            Dim strFrase As String = ""

                            strFrase = nodoFrase.Attributes.ItemOf("frase").Value

                            'Ahora actualizo el diccionario:
                            AnnadirADiccionario(EDiccionario.Frases, strFrase, auxSoc.NIF)
                        Next
                    End If

                Next

                ' The whole collection, including entries merged from storage and untouched by
                ' this file, is saved once after all nodes succeed.
                M_Utilidades.GuardarProveedores(m_Proveedores)

            Catch ex As Exception
                m_UltimaExcepcion = ex.Message
                Return 500 'Error no clasificado
            End Try

            Return 0 'Ejecutada con éxito
        End Function

        ''' <summary>
        ''' Follows the same guard codes and raw-byte loading as RecuperarDatosProveedoresERP, and
        ''' additionally returns 8 when the import would exceed the licence limit on
        ''' CuentasExplotacion.
        ''' </summary>
        Public Function RecuperarDatosCuentasExplotacionERP(ByVal ArchivoXML As String) As Integer Implements _CUserFact.RecuperarDatosCuentasExplotacionERP
            If M_Global.nombreProducto <> "DigiFactIn" Then
                m_UltimaExcepcion = Excepciones(14)
                Return 0
            End If
            If M_Global.SalirDeDigiFactIn Then
                m_UltimaExcepcion = Excepciones(9)
                Return 9
            End If

            If String.IsNullOrEmpty(ArchivoXML) Then
                m_UltimaExcepcion = Excepciones(11)
                Return 11
            End If
            If Not IO.File.Exists(ArchivoXML) Then
                m_UltimaExcepcion = Excepciones(10)
                Return 10
            End If
            Dim encriptacionBase64 As Boolean = False
            If Not ValidarContraEsquema(ArchivoXML, My.Resources.RecuperarCuentas) Then
                encriptacionBase64 = True
                If Not ValidarContraEsquema_String(ArchivoXML, My.Resources.RecuperarCuentas) Then
                    m_UltimaExcepcion = Excepciones(12)
                    Return 12
                End If
            End If
            ' The merge with stored CuentasExplotacion runs before the Try, so an exception here
            ' reaches the caller instead of becoming 500.
            If m_CuentasExplotacion Is Nothing Then
                m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
            Else
                Dim colTemp = M_Utilidades.ObtenerCuentasExplotacion()
                For Each unaEmpresa In colTemp
                    'si no lo encuentra por el nif, lo encuentra por el nombre
                    If m_CuentasExplotacion.Contains(unaEmpresa.NIF) OrElse M_Utilidades.ColeccionContieneCuentaExplotacionConNombre(m_CuentasExplotacion, unaEmpresa.Nombre) Then
                        'Ya esta la cuenta de explotación en la colección, no la añadimos para no machacar información añadida desde el ERP
                    Else
                        m_CuentasExplotacion.Add(unaEmpresa)
                    End If
                Next
            End If
            Try
                Dim stringBase64 As String
                Dim xXMLCuentasExplotacion As New XmlDocument

                ' Same raw-byte path as the supplier import: the inclusive buffer bound adds a
                ' zero byte, '&' becomes '_', and trailing characters after the last '>' are
                ' dropped.
                If encriptacionBase64 Then
                    Dim input As Stream
                    input = New FileStream(ArchivoXML, FileMode.Open)
                    Dim buffer(CInt(input.Length)) As Byte
                    Try
                        input.Read(buffer, 0, buffer.Length)
                        If buffer.Length > 0 Then
                            stringBase64 = System.Text.Encoding.Default.GetString(buffer).Replace("&", "_")
                            Do Until stringBase64.Length = 0 OrElse stringBase64(stringBase64.Length - 1) = ">"
                                stringBase64 = stringBase64.Substring(0, stringBase64.Length - 1)
                            Loop
                        End If
                    Catch ex As Exception
                        M_Global.Log(ex.ToString)
                    Finally
                        input.Close()
                    End Try
                    xXMLCuentasExplotacion.LoadXml(stringBase64)
                Else
                    xXMLCuentasExplotacion.Load(ArchivoXML)
                End If

                ' Counts the collection plus every XML node whose NIF is not yet present. A NIF
                ' repeated in the file counts twice, because nothing is added during this pass.
                Dim nLicCtasExplota As Integer = m_CuentasExplotacion.Count
                Dim strNIFCuentaExplotacionNueva As String = ""
                For Each nodo As XmlNode In xXMLCuentasExplotacion.DocumentElement.SelectNodes("CUENTAEXPLOTACION")
                    strNIFCuentaExplotacionNueva = nodo.Attributes.ItemOf("nif").Value
                    If m_CuentasExplotacion.Item(strNIFCuentaExplotacionNueva) Is Nothing Then
                        nLicCtasExplota += 1
                    End If
                Next
                ' A limit of 0 or below disables the check. For example, 4 existing entries, a
                ' limit of 5 and a file with 2 new NIFs give 6 > 5, so 8 is returned before any
                ' node is applied.
                If EstadoLicencia.LimiteCuentasExplotacionLite > 0 AndAlso
                    nLicCtasExplota > EstadoLicencia.LimiteCuentasExplotacionLite Then
                    'No se me deja crear si ya tengo esa licencia
                    m_UltimaExcepcion = "No se han importado las cuentas de explotación. No se pueden tener más de " & EstadoLicencia.LimiteCuentasExplotacionLite & " cuentas de explotación para esta versión de DigiFactIn"
                    Return 8
                End If
                For Each nodocuentaExplotacion As XmlNode In xXMLCuentasExplotacion.DocumentElement.SelectNodes("CUENTAEXPLOTACION")
                    Dim nif As String = ""
                    Dim nombre As String = ""
                    Dim direccion As String = ""
                    Dim cp As String = ""
                    Dim ciudad As String = ""
                    Dim provincia As String = ""
                    Dim pais As String = "ESP - ESPAÑA"
                    ' The tax period defaults to Trismestral and only ever switches to Mensual.
                    Dim periodoTributario As CCuentaExplotacion.EPeriodoTributario = CCuentaExplotacion.EPeriodoTributario.Trismestral

                    nif = nodocuentaExplotacion.Attributes.ItemOf("nif").Value.Trim()
                    nombre = nodocuentaExplotacion.Attributes.ItemOf("nombre").Value.Trim()
                    direccion = nodocuentaExplotacion.Attributes.ItemOf("direccion").Value.Trim()
                    cp = nodocuentaExplotacion.Attributes.ItemOf("codpostal").Value.Trim()
                    ciudad = nodocuentaExplotacion.Attributes.ItemOf("ciudad").Value.Trim()
                    provincia = nodocuentaExplotacion.Attributes.ItemOf("provincia").Value.Trim()
                    ' When periodotributario is present it alone decides: "0" (compared untrimmed)
                    ' or "MENSUAL" (trimmed, any case) gives Mensual. tipocierre is then ignored,
                    ' so periodotributario="1" with tipocierre="0" stays Trismestral.
                    If Not nodocuentaExplotacion.Attributes.ItemOf("periodotributario") Is Nothing Then
                        If nodocuentaExplotacion.Attributes.ItemOf("periodotributario").Value = "0" OrElse
                            nodocuentaExplotacion.Attributes.ItemOf("periodotributario").Value.ToUpper.Trim() = "MENSUAL" Then

                            periodoTributario = CCuentaExplotacion.EPeriodoTributario.Mensual
                        End If
                    Else
                        ' Only without periodotributario is a non-empty tipocierre checked, using
                        ' the same "0" or "MENSUAL" rule.
                        If Not nodocuentaExplotacion.Attributes.ItemOf("tipocierre") Is Nothing AndAlso
                            Not String.IsNullOrEmpty(nodocuentaExplotacion.Attributes.ItemOf("tipocierre").Value) Then
                            If nodocuentaExplotacion.Attributes.ItemOf("tipocierre").Value = "0" OrElse
                            nodocuentaExplotacion.Attributes.ItemOf("tipocierre").Value.ToUpper.Trim() = "MENSUAL" Then

                                periodoTributario = CCuentaExplotacion.EPeriodoTributario.Mensual
                            End If

                        End If

                    End If

                    ' pais reaches only newly created entries; the update branch below does not
                    ' copy it.
                    If Not nodocuentaExplotacion.Attributes.ItemOf("pais") Is Nothing Then
                        pais = nodocuentaExplotacion.Attributes.ItemOf("pais").Value.Trim()
                    End If

                    Dim nuevacuentaExplotacion As New CCuentaExplotacion(CEmpresa.Persona.Juridica, periodoTributario, nif, nombre, direccion, cp, ciudad, provincia, pais)

                    Dim auxSoc As CCuentaExplotacion = m_CuentasExplotacion.Item(nif)
                    ' Updating an existing entry overwrites name, address, postcode, city,
                    ' province and tax period, then sets Modificado; Pais keeps its earlier value.
                    If auxSoc IsNot Nothing Then
                        auxSoc.Nombre = nombre
                        auxSoc.Direccion = direccion
                        auxSoc.codPostal = cp
                        auxSoc.Ciudad = ciudad
                        auxSoc.Provincia = provincia
                        auxSoc.PeriodoTributario = periodoTributario

                        auxSoc.Modificado = 1
                    Else
                        auxSoc = nuevacuentaExplotacion
                        auxSoc.Annadido = 1
                        m_CuentasExplotacion.Add(nuevacuentaExplotacion)
                    End If

                    If Not nodocuentaExplotacion.SelectSingleNode("CENTROS") Is Nothing Then 'AQUI COMPROBAMOS SI HAY ALGUN CENTRO

                        For Each nodoCentro As XmlNode In nodocuentaExplotacion.SelectNodes("CENTROS/CENTRO")
                            Dim elementoCentro As Integer = 0
                            Dim strCentro As String = ""
                            Dim strCodigo As String = ""

                            strCentro = nodoCentro.Attributes.ItemOf("nombrecentro").Value
                            strCodigo = nodoCentro.Attributes.ItemOf("codigo").Value

                            Dim centro As CCuentaExplotacion.CCentro
                            ' Centres are matched by nombrecentro. An existing centre only has its
                            ' Codigo replaced; a new one is appended to Centros, growing the array
                            ' by one as with supplier accounts.
                            centro = auxSoc.obtenCentro(strCentro)
                            If centro Is Nothing Then
                                centro = New CCuentaExplotacion.CCentro(strCentro, strCodigo)
                                If Not auxSoc.Centros Is Nothing Then
                                    elementoCentro = auxSoc.Centros.Length
                                End If
                                ReDim Preserve auxSoc.Centros(elementoCentro)
                                auxSoc.Centros(elementoCentro) = centro
                            Else
                                centro.Codigo = strCodigo
                            End If

                            ' Synonyms without an id attribute, or already present on the centre,
                            ' are skipped. Any exception while reading synonyms is ignored, so the
                            ' centre and the remaining centres are still imported.
                            Try

                                Dim nodoSinonimos As XmlNodeList = nodoCentro.SelectNodes("SINONIMOS/SINONIMO")
                                For Each nodoSinonimo As XmlNode In nodoSinonimos
                                    If Not nodoSinonimo.Attributes.ItemOf("id") Is Nothing Then
                                        If Not centro.ContieneSinonimo(nodoSinonimo.Attributes.ItemOf("id").Value) Then
                                            centro.AddSinonimo(nodoSinonimo.Attributes.ItemOf("id").Value)
                                        End If

                                    End If
                                Next
                            Catch ex As Exception

                            End Try

                        Next
                    End If

                    ' Unlike the supplier import, accounts here create no account objects; each
                    ' ccc only goes into the CCCS dictionary against the NIF.
                    If Not nodocuentaExplotacion.SelectSingleNode("CUENTAS") Is Nothing Then 'AQUI COMPROBAMOS SI HAY ALGUNA CUENTA

                        For Each nodoCuenta As XmlNode In nodocuentaExplotacion.SelectNodes("CUENTAS/CUENTA")

                            Dim strCuenta As String = ""

                            strCuenta = nodoCuenta.Attributes.ItemOf("ccc").Value

                            'Ahora actualizo el diccionario:
                            AnnadirADiccionario(M_Global.EDiccionario.CCCS, strCuenta, auxSoc.NIF)

                        Next
                    End If

                    ' Names, telephones, webs, emails and phrases, in this block and the ones
                    ' after it, only go into their dictionaries against the entry's NIF.
                    If Not nodocuentaExplotacion.SelectSingleNode("NOMBRES") Is Nothing Then 'AQUI COMPROBAMOS SI HAY ALGUN NOMBRE

                        For Each nodoNombre As XmlNode In nodocuentaExplotacion.SelectNodes("NOMBRES/NOMBRE")

                            Dim strNombre As String = ""

                            strNombre = nodoNombre.Attributes.ItemOf("nombre").Value

                            'Ahora actualizo el diccionario:
                            AnnadirADiccionario(M_Global.EDiccionario.Nombres, strNombre, auxSoc.NIF)
                        Next
                    End If

                    If Not nodocuentaExplotacion.SelectSingleNode("TELEFONOS") Is Nothing Then 'AQUI COMPROBAMOS SI HAY ALGUN TELEFONO

                        For Each nodoTelefono As XmlNode In nodocuentaExplotacion.SelectNodes("TELEFONOS/TELEFONO")

                            Dim strTelefono As String = ""

                            strTelefono = nodoTelefono.Attributes.ItemOf("telefono").Value

                            'Ahora actualizo el diccionario:
                            AnnadirADiccionario(M_Global.EDiccionario.Telefonos, strTelefono, auxSoc.NIF)
                        Next
                    End If

                    If Not nodocuentaExplotacion.SelectSingleNode("WEBS") Is Nothing Then 'AQUI COMPROBAMOS SI HAY ALGUNA WEB

                        For Each nodoWeb As XmlNode In nodocuentaExplotacion.SelectNodes("WEBS/WEB")

                            Dim strWeb As String = ""

                            strWeb = nodoWeb.Attributes.ItemOf("web").Value

                            'Ahora actualizo el diccionario:
                            AnnadirADiccionario(M_Global.EDiccionario.Webs, strWeb, auxSoc.NIF)
                        Next
                    End If

                    If Not nodocuentaExplotacion.SelectSingleNode("EMAILS") Is Nothing Then 'AQUI COMPROBAMOS SI HAY ALGUN CORREO

                        For Each nodoEmail As XmlNode In nodocuentaExplotacion.SelectNodes("EMAILS/EMAIL")

                            Dim strEmail As String = ""

                            strEmail = nodoEmail.Attributes.ItemOf("email").Value

                            'Ahora actualizo el diccionario:
                            AnnadirADiccionario(M_Global.EDiccionario.Emails, strEmail, auxSoc.NIF)
                        Next
                    End If

                    If Not nodocuentaExplotacion.SelectSingleNode("FRASES") Is Nothing Then 'AQUI COMPROBAMOS SI HAY ALGUNA FRASE

                        For Each nodoFrase As XmlNode In nodocuentaExplotacion.SelectNodes("FRASES/FRASE")

                            Dim strFrase As String = ""

                            strFrase = nodoFrase.Attributes.ItemOf("frase").Value

                            'Ahora actualizo el diccionario:
                            AnnadirADiccionario(M_Global.EDiccionario.Frases, strFrase, auxSoc.NIF)
                        Next
                    End If

                Next

                ' Saved once after every node is applied; a failure earlier returns 500 and leaves
                ' storage unchanged, though m_CuentasExplotacion keeps the changes already made.
                M_Utilidades.GuardarCuentasExplotacion(m_CuentasExplotacion)

            Catch ex As Exception
                m_UltimaExcepcion = ex.Message
                Return 500 'Error no clasificado
            End Try
            Return 0 'Ejecutada con éxito

        End Function

    End Class

End Namespace
