' Holds one stored document from the processed-documents tree and exposes it to COM, with
' operations to load, view, edit, change the VAT register of, and delete that document. The fields
' are filled by a constructor (from a folder path, from index XML nodes or from invoice XML nodes)
' or by a Cargar overload. Most of these set bResultadoObtenido, which the view, modify,
' VAT-register and delete methods check first, answering code 8 while it is False. Certified
' invoices, certified expense notes and electronic invoices are found through a small index file
' named after the order number. The text after '=' on that file's first line is the key passed to
' M_Utilidades.ObtenerFacturaXML and RutaXML. Viewing and editing hold a shared '.open' lock file
' beside that index, deletion needs the lock exclusively, and each of these ends by refreshing the
' fields through volverACargarFacturaCertificada.
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.IO
Imports GalreTec
Imports GartaRia

Namespace DLLCOM

    ''' <summary>
    ''' ComClass publishes the public members to COM clients. Its three arguments are, in order, the
    ''' class, interface and events identifiers, and the Friend constants below repeat them.
    ''' </summary>
    <Global.Microsoft.VisualBasic.ComClass("B8548DDA-2A98-43e6-91EB-AB94E4238D37", "A0646BA9-F48A-4dd6-ADAE-E59D5F257215", "7A85BEE5-4BAD-4075-8C4A-88F5D9B8EF93")>
    Public Class CResultado

        ''' <summary>
        ''' Kept equal to the first ComClass argument. The attribute uses its own literals, so a
        ''' change must be made in both places.
        ''' </summary>
        Friend Const ClassId As String = "B8548DDA-2A98-43e6-91EB-AB94E4238D37"
        Friend Const InterfaceId As String = "A0646BA9-F48A-4dd6-ADAE-E59D5F257215"
        Friend Const EventsId As String = "7A85BEE5-4BAD-4075-8C4A-88F5D9B8EF93"

        Private m_NumeroDocumento As String
        ''' <summary>
        ''' Only TamanoDocumento's setter writes this field, and no loader in this class fills it,
        ''' so it stays 0 until a caller sets it.
        ''' </summary>
        Private m_tamanoArchivo As Long
        Private m_Proveedor As String
        Private m_CExplotacion As String
        Private m_TipoDocumento As String
        Private m_Direccion As String
        Private m_Periodo As String
        ''' <summary>
        ''' Open/closed text of the period, whose form depends on the loader. The XML loaders write
        ''' 'Abierto' or 'Cerrado', the folder-path parsers write the same words with a trailing
        ''' space, and Cargar(Integer) writes CStr(True) when the invoice or its period is closed.
        ''' </summary>
        Private m_sCerrado As String
        ''' <summary>
        ''' Order number as text. It names the index file and the '.open' and '.mod' lock files
        ''' beside it, and it selects the numbered subfolder those files live in.
        ''' </summary>
        Private m_indx As String
        ''' <summary>
        ''' Signed flag, taken from a non-empty 'cierre' attribute, CFactura.bFacturaFirmada or
        ''' CPeriodoLiquidacion.EsFacturaCerrada. While it is True, edits and deletion of indexed
        ''' documents are refused with codes 5 and 3.
        ''' </summary>
        Private m_fcerrada As Boolean
        Private m_Fecha As String
        ''' <summary>
        ''' Each loader that can set this to True also clears it when the VAT register number is
        ''' empty.
        ''' </summary>
        Private m_Verificada As Boolean
        ''' <summary>
        ''' Cached invoice object, filled by Cargar(Integer), the invoice-XML constructors and
        ''' volverACargarFacturaCertificada, and read lazily through Factura_Certificada.
        ''' </summary>
        Private m_Factura_Certificada As CFactura
        ''' <summary>
        ''' Only the index-entry constructors and Cargar(Integer) set it; those constructors store
        ''' an empty string when the attribute is missing or blank.
        ''' </summary>
        Private m_CentroAdministrativo As String

        ''' <summary>
        ''' Indica si ha habido alguna modificación
        ''' </summary>
        Friend bHaModificado As Boolean

        ''' <summary>
        ''' Indica si la decodificación a XML del resultado se ha efectuado correctamente
        ''' </summary>
        Friend bResultadoObtenido As Boolean

        ''' <summary>
        ''' Free-text error that goes with code 500. It is set from caught exception messages, from
        ''' table entries on failure, or by CasoExcepcion(String), and it is cleared by reading
        ''' UltimaExcepcion.
        ''' </summary>
        Private m_UltimaExcepcion As String
        ''' <summary>
        ''' The position of each text is its result code: 0 success, 1 cancelled by the user, 2 in
        ''' use by another user, 3 delete in a closed period, 4 index file gone, 5 signed invoice in
        ''' a closed period, 6 missing data, 7 number already exists, 8 not loaded, 9 document not
        ''' found, 10 modification failed. Codes 25 and 500 have no entry here.
        ''' </summary>
        Private Excepciones As String() = {"Éxito", "Acción cancelada por el usuario", "El documento que intenta eliminar, está siendo usado por otro usuario", "No se puede eliminar una documento de un período tributario cerrado", "El archivo indice ha sido eliminado", "La factura que intenta modificar está firmada dentro de un período cerrado", "No se han introducido los datos necesarios para la modificación de la factura", "Ya existe el número de documento en la base de DigiFactIn", "El Resultado aún no se ha cargado", "El documento a cargar no existe", "No se ha podido modificar la factura"}

        ''' <summary>Número de factura dado por el proveedor</summary>
        Public ReadOnly Property NumeroDocumento() As String
            Get
                NumeroDocumento = m_NumeroDocumento
            End Get
        End Property
        ''' <summary>Tamaño del documento en bytes</summary>
        Public Property TamanoDocumento() As Long
            Get
                TamanoDocumento = m_tamanoArchivo
            End Get
            Set(ByVal value As Long)
                m_tamanoArchivo = value
            End Set
        End Property
        ''' <summary>NIF del proveedor (En mayúscula)</summary>
        ''' <remarks>Se pude sacar la descripción a partir del nif</remarks>
        Public ReadOnly Property Proveedor() As String
            Get
                Proveedor = m_Proveedor
            End Get
        End Property
        ''' <summary>NIF de la cuenta de explotación (En mayúscula)</summary>
        ''' <remarks>Se pude sacar la descripción a partir del nif</remarks>
        Public ReadOnly Property CuentaExplotacion() As String
            Get
                CuentaExplotacion = m_CExplotacion
            End Get
        End Property
        ''' <summary>Tipo del documento</summary>
        ''' <remarks>
        ''' Los documentos pueden ser facturas, albaranes etc.
        ''' </remarks>
        Public ReadOnly Property TipoDocumento() As String
            Get
                TipoDocumento = m_TipoDocumento
            End Get
        End Property
        ''' <summary>Dirección física del documento guardado</summary>
        Public ReadOnly Property RutaArchivo() As String
            Get
                RutaArchivo = m_Direccion
            End Get
        End Property
        ''' <summary>Período tributario al que corresponde el documento</summary>
        Public ReadOnly Property Periodo() As String
            Get
                Periodo = m_Periodo
            End Get
        End Property
        Friend ReadOnly Property sCerrado() As String
            Get
                sCerrado = m_sCerrado
            End Get
        End Property

        ''' <summary>
        ''' Read by all the index-path code. In the last index-entry constructor a local variable
        ''' named indx hides it, so there it is reached as Me.indx.
        ''' </summary>
        Private ReadOnly Property indx() As String
            Get
                indx = m_indx
            End Get
        End Property
        ''' <summary>Informa si la factura tiene la firma electrónica</summary>
        Public ReadOnly Property FacturaCerrada() As Boolean
            Get
                FacturaCerrada = m_fcerrada
            End Get
        End Property
        ''' <summary>Informa de la fecha de ingreso del documento [Solo Facturas Certificadas]</summary>
        Public ReadOnly Property Fecha() As String
            Get
                Fecha = m_Fecha
            End Get
        End Property
        ''' <summary>
        ''' True only when a loader found the invoice marked verified with a VAT register number, or
        ''' when the signature and metadata check in the invoice-XML constructor passed.
        ''' </summary>
        Public ReadOnly Property Verificada() As Boolean
            Get
                Verificada = m_Verificada
            End Get
        End Property

        ''' <summary>Factura Certificada a la que hace referencia el resultado</summary>
        ''' <remarks>Puede dar error si ha habido algún problema al cargar el documento</remarks>
        Public ReadOnly Property Factura_Certificada() As CFactura
            Get
                ' The lazy reload runs only for the three indexed types and only while the cache
                ' is empty. For any other type, or when the reload fails silently, the stored
                ' value is returned as it is and may be Nothing.
                If TipoDocumento = "Factura Certificada" Or TipoDocumento = "Nota de Gasto Certificada" Or TipoDocumento = "Factura Electrónica" Then
                    If m_Factura_Certificada Is Nothing Then
                        ' volverACargarFacturaCertificada also rewrites number, supplier, account,
                        ' type, period and state, so reading this property can change what the
                        ' other properties return.
                        volverACargarFacturaCertificada()
                    End If
                End If

                Factura_Certificada = m_Factura_Certificada
            End Get
        End Property

        ''' <summary>Devuelve el centro administrativo del proveedor al que pertenece la factura</summary>
        Public ReadOnly Property CentroAdministrativo() As String
            Get
                Return m_CentroAdministrativo
            End Get
        End Property

        ''' <summary>Devuelve la descripción de la última excepción del sistema</summary>
        ''' <remarks>Tras la lectura esta propiedad se vuelva establecer en el valor de Sistema vacío</remarks>
        Public ReadOnly Property UltimaExcepcion() As String
            Get
                ' Read-once: the Finally block clears the stored text after it is taken, so a
                ' second read returns an empty string until another failure sets it again.
                Try
                    UltimaExcepcion = m_UltimaExcepcion
                Finally
                    m_UltimaExcepcion = ""

                End Try

            End Get
        End Property

        ''' <summary>Devuelve la descripción de la excepción que se corresponde al valor introducido en el Enumerado</summary>
        Public Function CasoExcepcion(ByVal Codigo As Integer) As String
            ' 500 is the free-text code, so its message comes from UltimaExcepcion and that read
            ' clears it. Any other code indexes Excepciones directly: CasoExcepcion(9) returns the
            ' 'does not exist' text, and a value outside 0 to 10 raises IndexOutOfRangeException.
            If Codigo = 500 Then
                CasoExcepcion = UltimaExcepcion
            Else
                CasoExcepcion = Excepciones(Codigo)
            End If
        End Function
        ''' <summary>Devuelve el código de la excepción a la que corresponde la cadena pasada por parámetros</summary>
        Public Function CasoExcepcion(ByVal strExcepcion As String) As Integer
            Dim i As Integer
            ' Null or empty text maps to 0, the success entry.
            If String.IsNullOrEmpty(strExcepcion) Then
                CasoExcepcion = 0
                Exit Function
            End If

            ' Exact, case-sensitive match against the table. IndexOf returns -1 when the text is
            ' absent.
            i = Array.IndexOf(Excepciones, strExcepcion)

            If i > -1 Then
                CasoExcepcion = i
            Else
                ' Unknown text is kept so the 500 code can give it back. CasoExcepcion("disk
                ' full") returns 500, and a following CasoExcepcion(500) returns "disk full" once.
                m_UltimaExcepcion = strExcepcion
                CasoExcepcion = 500
            End If
        End Function

        ''' <summary>
        ''' Builds a result from a full path under the Procesadas root by cutting the part after the
        ''' root into folders. Segment 0 becomes the account, 1 the period, 2 the supplier and 3 the
        ''' document type, and the number comes from the file name. The file itself is never opened.
        ''' </summary>
        Friend Sub New(ByVal direFisica As String)
            ' Room for up to six segments, though only segments 0 to 3 reach fields.
            Dim partidas(5) As String
            Dim bPDF As Boolean
            Dim nCont, k As Integer

            HacerCopiaSeguridad = False

            'La dirección física se monta así:
            'Directorio general\Períodos de tiempo\Cuentas de explotación\Proveedor\Tipo de documento\Documento

            m_Direccion = direFisica
            ' Skips the root and the separator after it: with a root "C:\P" (length 4) the scan
            ' starts at index 5.
            nCont = CUserFact.m_Configuracion.Procesadas.Length + 1
            ' For "C:\P\B1\2020\A9\Factura\X.tif", k = 0 to 3 take B1, 2020, A9 and Factura. At k
            ' = 4 no separator remains, so X.tif is taken and the loop ends. A path with fewer
            ' than five segments after the root makes Substring throw, because IndexOf returns -1.
            For k = 0 To 5
                ' Segment 4 is either one more folder, in which case bPDF is set and segment 5
                ' takes the rest, or the file name itself.
                If k = 4 Then
                    If direFisica.Substring(nCont).IndexOf(Path.DirectorySeparatorChar) > -1 Then
                        partidas(k) = direFisica.Substring(nCont, direFisica.Substring(nCont).IndexOf(Path.DirectorySeparatorChar))
                        bPDF = True
                    Else
                        partidas(k) = direFisica.Substring(nCont)
                        Exit For
                    End If
                ElseIf k = 5 Then
                    partidas(k) = direFisica.Substring(nCont)
                Else
                    partidas(k) = direFisica.Substring(nCont, direFisica.Substring(nCont).IndexOf(Path.DirectorySeparatorChar))

                End If
                ' Moves past the segment just taken and its separator.
                nCont += partidas(k).Length + 1
            Next
            m_CExplotacion = partidas(0)
            m_Periodo = partidas(1)
            m_Proveedor = partidas(2)
            m_TipoDocumento = partidas(3)
            ' The period counts as closed when PeriodoFirmado.xml exists in
            ' Procesadas\account\period. Both texts end in a space, unlike the values the XML
            ' loaders write.
            If Not File.Exists(Path.Combine(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, CuentaExplotacion), Periodo), "PeriodoFirmado.xml")) Then
                m_sCerrado = "Abierto "
            Else
                m_sCerrado = "Cerrado "
            End If
            If bPDF = True Then
                ' The document number is the file name without its extension, converted by
                ' M_Arrays.convNombreFicheroAStr.
                m_NumeroDocumento = M_Arrays.convNombreFicheroAStr(Path.GetFileNameWithoutExtension(direFisica))
            Else
                m_NumeroDocumento = M_Arrays.convNombreFicheroAStr(Path.GetFileNameWithoutExtension(direFisica))
            End If
            ' Set without reading the document; later operations rely only on this flag.
            bResultadoObtenido = True
        End Sub

        ''' <summary>
        ''' Fills the result from an index entry. nodFactura must carry the attributes nifproveedor,
        ''' numfact, cierre, indx, fecha, verificada and numregiva, and may carry
        ''' centroadministrativo. nodCabecera must have the child elements CUENTAEXPLOTACION, FECHA
        ''' and ESTADO. A missing required attribute or element throws before the result is marked
        ''' as obtained, and the type is always 'Factura Certificada'.
        ''' </summary>
        Friend Sub New(ByVal nodFactura As XmlNode, ByVal nodCabecera As XmlNode)

            HacerCopiaSeguridad = False

            m_Proveedor = nodFactura.Attributes("nifproveedor").Value
            m_NumeroDocumento = nodFactura.Attributes("numfact").Value
            m_CExplotacion = nodCabecera("CUENTAEXPLOTACION").InnerText
            ' Only emptiness is tested: any non-empty cierre value marks the invoice as signed.
            m_fcerrada = Not String.IsNullOrEmpty(nodFactura.Attributes("cierre").Value)
            m_Periodo = nodCabecera("FECHA").InnerText
            m_TipoDocumento = "Factura Certificada"
            m_indx = nodFactura.Attributes("indx").Value
            m_Fecha = nodFactura.Attributes("fecha").Value
            If Not nodFactura.Attributes("centroadministrativo") Is Nothing AndAlso Not String.IsNullOrEmpty(nodFactura.Attributes("centroadministrativo").Value) Then
                m_CentroAdministrativo = nodFactura.Attributes("centroadministrativo").Value
            Else
                m_CentroAdministrativo = String.Empty
            End If
            ' Boolean.Parse accepts only True or False (any case, with surrounding spaces), and
            ' any other text throws out of the constructor.
            m_Verificada = Boolean.Parse(nodFactura.Attributes("verificada").Value)

            If String.IsNullOrEmpty(nodFactura.Attributes("numregiva").Value) Then
                m_Verificada = False
            End If

            ' ESTADO must be numeric, otherwise CDbl throws. 0 means open and any other number
            ' means closed.
            If CDbl(nodCabecera("ESTADO").InnerText) = 0 Then
                m_sCerrado = "Abierto"
            Else
                m_sCerrado = "Cerrado"
            End If

            ' Set before the repair block below, so a failure there is only logged and the result
            ' still counts as loaded.
            bResultadoObtenido = True

            Try
                Dim sr As StreamReader
                Dim indexPath As String
                Dim carpetaIndice As Object
                Dim acontenido As String()
                Dim sLinea As String

                Dim xmlDoc As XmlDocument
                Dim cantidadReintentos As Integer

                ' Index files are grouped by order number in blocks of 10000. Order 23456 gives
                ' Truncate(2.3456) = 2 and goes in folder '1', order 10000 goes in '0', and order
                ' 9999 gives 0 and stays directly in indx.
                carpetaIndice = Path.Combine(CUserFact.m_Configuracion.Procesadas, "indx")
                Dim lindx As Long
                Try
                    If Long.TryParse(indx, lindx) Then
                        If Math.Truncate(lindx / 10000) > 0 Then
                            carpetaIndice = Path.Combine(CStr(carpetaIndice), CStr(Math.Truncate(lindx / 10000) - 1))
                        End If
                    End If
                Catch
                End Try

                ' The index file is the order number itself, with no extension.
                indexPath = Path.Combine(CStr(carpetaIndice), indx)

                ' When the index file is missing, the account for this NIF is looked up in the
                ' cached list, which is loaded on first use. That account, or Nothing when no NIF
                ' matches, is given to CPeriodoLiquidacion, and dexIndexarFact is called with the
                ' order. Errors there are only logged, and the read below is tried anyway.
                If Not File.Exists(indexPath) Then

                    If CUserFact.m_CuentasExplotacion Is Nothing Then
                        CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                    End If
                    Dim Cuenta As CCuentaExplotacion = Nothing
                    For Each oCuenta As CCuentaExplotacion In CUserFact.m_CuentasExplotacion
                        If oCuenta.NIF = CuentaExplotacion Then
                            Cuenta = oCuenta
                            Exit For
                        End If
                    Next


                    Try
                        Dim proceso As New CPeriodoLiquidacion(Cuenta, Periodo)

                        proceso.dexIndexarFact(indx)
                    Catch ex As Exception
                        M_Global.Log(ex)
                    End Try
                End If

                Try
                    ' If reading fails, the error is logged here and the next step then fails as
                    ' well, which ends in the outer Catch.
                    sr = New System.IO.StreamReader(indexPath)

                    acontenido = sr.ReadToEnd.Split(ControlChars.Cr)

                    sr.Close()
                Catch ex As Exception
                    M_Global.Log(ex)
                End Try

                ' The text is split on CR only, and the first line is cut at its first '=' alone.
                ' A line "K=a=b" gives the key "a=b".
                sLinea = acontenido(0).Split({"="c}, 2)(1)

                Dim sdocument As String = M_Utilidades.ObtenerFacturaXML(sLinea)

                xmlDoc = New XmlDocument


                xmlDoc.LoadXml(sdocument)

                ' PDF_FIRMADO may hold an absolute path or a name relative to the invoice XML.
                ' When nothing exists at the stored text, it is resolved against the folder of
                ' RutaXML(sLinea).
                m_Direccion = xmlDoc.DocumentElement.SelectSingleNode("//FACTURA/PDF_FIRMADO").InnerText
                If Not File.Exists(RutaArchivo) Then
                    m_Direccion = Path.Combine(Path.GetDirectoryName(M_Utilidades.RutaXML(sLinea)), RutaArchivo)
                End If

                cantidadReintentos = 0


                ' Repairs the supplier until ProveedorPorNif finds it. First the NIF is replaced
                ' by the XML's EMISOR/NIF, written back into nodFactura, with bHaModificado set so
                ' the caller can save the entry. If that NIF is also unknown, the issuer from the
                ' XML is added to the stored supplier list. The counter is tested before it grows,
                ' so at most 101 passes run.
                While M_Utilidades.ProveedorPorNif(m_Proveedor) Is Nothing
                    'Si el proveedor no existe utilizaremos el nif guardado en el xml
                    If m_Proveedor <> xmlDoc.DocumentElement.SelectSingleNode("FACTURA/EMISOR/NIF").InnerText Then
                        m_Proveedor = xmlDoc.DocumentElement.SelectSingleNode("FACTURA/EMISOR/NIF").InnerText
                        nodFactura.Attributes("nifproveedor").Value = xmlDoc.DocumentElement.SelectSingleNode("FACTURA/EMISOR/NIF").InnerText
                        bHaModificado = True
                    Else
                        'Si no existe guardaremos el proveedor que viene en el xml para no perderlo
                        Dim colprov As ColProveedores = M_Utilidades.ObtenerProveedores
                        ' The new supplier record is built from the XML's EMISOR element.
                        Dim nuevoproveedor As New CProveedor(xmlDoc.DocumentElement.SelectSingleNode("FACTURA/EMISOR"), True)
                        For Each oProveedor As CProveedor In colprov
                            ' On the first name clash with an existing supplier, the new record is
                            ' renamed after that supplier: X becomes "X (Anterior)", so both stay
                            ' listed.
                            If oProveedor.Nombre = nuevoproveedor.Nombre Then
                                nuevoproveedor.Nombre = oProveedor.Nombre & " (Anterior)"
                                Exit For
                            End If
                        Next
                        ' The whole list is saved back after the addition.
                        colprov.Add(nuevoproveedor)
                        M_Utilidades.GuardarProveedores(colprov)
                        ' The shared supplier cache is reloaded only if it had already been
                        ' loaded.
                        If Not CUserFact.m_Proveedores Is Nothing Then
                            CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
                        End If
                    End If

                    If cantidadReintentos = 100 Then
                        Exit While
                    End If
                    cantidadReintentos = cantidadReintentos + 1
                End While

                cantidadReintentos = 0
                While M_Utilidades.CuentaExplotacionPorNif(m_CExplotacion, False) Is Nothing
                    If Not xmlDoc.DocumentElement.SelectSingleNode("CABECERA") Is Nothing AndAlso CuentaExplotacion <> xmlDoc.DocumentElement.SelectSingleNode("CABECERA/RECEPTOR").InnerText Then
                        'Si no hay cuenta de explotación guardaremos el receptor que viene en el XML
                        m_CExplotacion = xmlDoc.DocumentElement.SelectSingleNode("CABECERA/RECEPTOR").InnerText
                        ' The header node is rewritten too, and bHaModificado tells the caller
                        ' that the entry now differs from what it passed in.
                        nodCabecera("CUENTAEXPLOTACION").InnerText = xmlDoc.DocumentElement.SelectSingleNode("CABECERA/RECEPTOR").InnerText
                        bHaModificado = True
                    Else
                        Dim nuevaCuentaExplotacion As CCuentaExplotacion
                        If Not (IO.File.Exists(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, m_CExplotacion), "datoscuentaexplotacion.xml"))) Then

                            nuevaCuentaExplotacion = New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Trismestral, m_CExplotacion, m_CExplotacion)

                        Else
                            Try
                                Dim xmlDoc2 As New XmlDocument
                                xmlDoc2.Load(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, m_CExplotacion), "datoscuentaexplotacion.xml"))
                                nuevaCuentaExplotacion = New CCuentaExplotacion(xmlDoc2.DocumentElement.FirstChild)
                            Catch
                                nuevaCuentaExplotacion = New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Trismestral, m_CExplotacion, m_CExplotacion)
                            End Try
                        End If

                        ' The stored account list is reread, extended and saved whole, so the new
                        ' account persists even when the cache below is not loaded.
                        Dim listadoCuentasExplotacion As ColCuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion

                        listadoCuentasExplotacion.Add(nuevaCuentaExplotacion)

                        M_Utilidades.GuardarCuentasExplotacion(listadoCuentasExplotacion)

                        If Not CUserFact.m_CuentasExplotacion Is Nothing Then
                            CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                        End If

                    End If

                    ' Besides the 101-pass cap, a Lite licence ends the loop after the first pass
                    ' in which the cached accounts still lack this NIF.
                    If cantidadReintentos = 100 OrElse (M_Global.NivelLicencia = ENivelLicencia.Lite AndAlso Not CUserFact.m_CuentasExplotacion.Contains(m_CExplotacion)) Then
                        Exit While
                    End If
                    cantidadReintentos = cantidadReintentos + 1
                End While


            Catch ex As Exception
                M_Global.Log(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Empty result: bResultadoObtenido stays False, so the view, edit and delete methods
        ''' answer 8 until a Cargar overload succeeds.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            HacerCopiaSeguridad = False
        End Sub

        ''' <summary>Carga el documento que se le indique</summary>
        ''' <param name="IndiceDigiFactIn">Número de factura certificada que tiene el documento</param>
        ''' <returns>El valor del enumerado EResultado indicando el éxito o fracaso en la carga del documento</returns>
        Public Function Cargar(ByVal IndiceDigiFactIn As Integer) As Integer
            ' Loads by order number. It finds the index file, reads the invoice key from its first
            ' line, builds a CFactura from it and copies its data into the fields. Returns 9 when
            ' the index file is missing, 500 with the message saved for UltimaExcepcion on any
            ' other failure, or 0.
            Try
                Dim fi As String
                '--- Decide si realmente es una factura del numero mayor de factura
                '--- Por ejemplo la 0000918000002887 es una que esta en el indice 9180000
                Dim sFact As String = Format(IndiceDigiFactIn, "000000000000")
                Dim lindx As Long

                Dim bCarpetasPartir As Boolean


                ' The number is padded to 12 digits, and that text is the file name. 2887 becomes
                ' "000000002887" in the root folder, and 23456 becomes "000000023456" in subfolder
                ' '1'.
                If Long.TryParse(sFact, lindx) Then
                    If Math.Truncate(lindx / 10000) > 0 Then
                        bCarpetasPartir = True
                    End If
                End If

                ' The folder follows the current TipoDocumento. On a fresh instance that is
                ' Nothing, which VB compares as an empty string, so plain 'indx' is used.
                Dim carpetaIndice As String = Path.Combine(CUserFact.m_Configuracion.Procesadas, "indx")

                If TipoDocumento = "Nota de Gasto Certificada" Then
                    carpetaIndice = Path.Combine(CUserFact.m_Configuracion.Procesadas, "indxNotas")
                ElseIf TipoDocumento = "Factura Electrónica" Then
                    carpetaIndice = Path.Combine(CUserFact.m_Configuracion.Procesadas, "indxElectronica")
                End If

                If bCarpetasPartir Then carpetaIndice = Path.Combine(carpetaIndice, CStr(Math.Truncate(lindx / 10000) - 1))
                ' The padded text names the file, so an index stored without the leading zeros is
                ' not found here.
                fi = Path.Combine(carpetaIndice, sFact)

                ' Code 9 also reaches UltimaExcepcion as the table text.
                If Not File.Exists(fi) Then
                    m_UltimaExcepcion = Excepciones(9)
                    Cargar = 9
                    Exit Function
                End If

                Dim sr As StreamReader
                Dim F As CFactura
                Try
                    Dim aSR As String()
                    sr = New StreamReader(fi)
                    aSR = sr.ReadToEnd.Split(ControlChars.Cr)
                    ' From here on fi holds the key taken from the index's first line, not a path.
                    fi = aSR(0).Split({"="c}, 2)(1)
                Finally
                    Try
                        sr.Close()
                    Catch : End Try
                End Try

                ' The invoice object is built from that key alone, without passing a type.
                F = New CFactura(fi)

                If F Is Nothing Then
                    m_UltimaExcepcion = Excepciones(9)
                    Cargar = 9
                    Exit Function
                End If

                m_Proveedor = F.Proveedor.NIF
                m_NumeroDocumento = F.NumeroFactura
                m_CExplotacion = F.CuentaExplotacion.NIF

                ' A period stored as "a,b" is turned into a folder name by PeriodoACarpeta from
                ' its two integers, for example "1,2" passes 1 and 2. Any other form is kept as it
                ' is.
                If F.PeriodoLiquidacion.Contains(",") Then
                    m_Periodo = M_Utilidades.PeriodoACarpeta(F.CuentaExplotacion, CInt(F.PeriodoLiquidacion.Split(","c)(0)), CInt(F.PeriodoLiquidacion.Split(","c)(1)))

                Else
                    m_Periodo = F.PeriodoLiquidacion
                End If

                m_TipoDocumento = F.TipoDocumento.Tipo
                ' The order number is read back from the invoice, so later lock and index paths
                ' use that value.
                m_indx = F.NumOrden
                m_Fecha = CStr(F.Fecha)
                m_CentroAdministrativo = F.CentroAdministrativo
                m_Verificada = F.Verificada
                If String.IsNullOrEmpty(F.NumeroRegistroIVA) Then
                    m_Verificada = False
                End If

                m_fcerrada = F.bFacturaFirmada

                ' sCerrado becomes CStr(True) when the invoice is signed, or when any
                ' PeriodoCerrado*.xml exists three folders above the invoice XML's folder.
                ' Otherwise it keeps the value it had before this call.
                If m_fcerrada Then
                    m_sCerrado = CStr(True)
                Else
                    'Determinación de si el período/proveedor está cerrado
                    Dim relativePath As String = Path.GetDirectoryName(M_Utilidades.RutaXML(fi))
                    ' Three GetParent steps up from the XML's folder: for Procesadas\A\B\C\D the
                    ' search runs in Procesadas\A. A relative RutaXML result is placed under
                    ' Procesadas, and an absolute one replaces the root inside Path.Combine.
                    Dim relativePathExport As String = Directory.GetParent(Directory.GetParent(Directory.GetParent(Path.Combine(CUserFact.m_Configuracion.Procesadas, relativePath)).FullName).FullName).FullName
                    Dim lstPeriodoCerradoFiles As String() = Directory.GetFiles(relativePathExport, "PeriodoCerrado*.xml")
                    If lstPeriodoCerradoFiles IsNot Nothing AndAlso lstPeriodoCerradoFiles.Length > 0 Then
                        m_sCerrado = CStr(True)
                    End If
                End If

                m_Direccion = F.RutaDocumento
                ' Caching the object here means Factura_Certificada does not reload it.
                m_Factura_Certificada = F
                bResultadoObtenido = True
                Cargar = 0
            Catch er As Exception
                ' Any failure lands here, including a short index line or an error raised by
                ' CFactura, and becomes code 500.
                m_UltimaExcepcion = er.Message
                M_Global.Log(er)
                Cargar = 500
            End Try
        End Function
        ''' <summary>Carga el documento que se le indique</summary>
        ''' <param name="dirFisicaDoc">Ruta del documento a cargar</param>
        ''' <returns>El valor del enumerado EResultado</returns>
        Public Function Cargar(ByVal dirFisicaDoc As String) As Integer
            ' Loads by file path. For a document whose invoice XML sits in the same folder, it
            ' finds the order number there and hands over to Cargar(Integer). Otherwise it derives
            ' the fields from the folder layout, as the path constructor does. Returns 9 when the
            ' file is missing, 500 on error, or 0.
            Try
                If Not File.Exists(dirFisicaDoc) Then
                    m_UltimaExcepcion = Excepciones(9)
                    Cargar = 9
                Else
                    Dim bPDF As Boolean
                    Dim vPartidas() As String
                    Dim nCont, k As Integer
                    Dim nIndice As Integer = -1
                    ' The candidates are files whose names match eight wildcards, a literal T and
                    ' nine more wildcards.
                    Dim documents As String() = Directory.GetFiles(Path.GetDirectoryName(dirFisicaDoc), "????????T?????????")

                    If documents IsNot Nothing AndAlso documents.Length > 0 Then

                        ' Each candidate whose PDF_FIRMADO equals this file's name, ignoring case,
                        ' supplies its ORDEN_RECEPCION. Unreadable or malformed files are skipped,
                        ' and when several match, the last one read wins.
                        For Each doc As String In documents
                            Try
                                Dim xmlFile As New XmlDocument

                                xmlFile.Load(doc)

                                Dim rutaPDF As String = xmlFile.DocumentElement.SelectSingleNode("//FACTURA/PDF_FIRMADO").InnerText

                                If rutaPDF.ToLower() = Path.GetFileName(dirFisicaDoc).ToLower() Then
                                    nIndice = Integer.Parse(xmlFile.DocumentElement.SelectSingleNode("//FACTURA/ORDEN_RECEPCION").InnerText)
                                End If

                            Catch ex As Exception

                            End Try
                        Next

                        If nIndice > -1 Then
                            ' The code returned by Cargar(Integer) is passed on unchanged,
                            ' including 9 and 500.
                            Return Cargar(nIndice)
                        End If
                    End If

                    ' No matching invoice XML: the path itself becomes the document location.
                    m_Direccion = dirFisicaDoc

                    vPartidas = New String(5) {}

                    ' Same split as the path constructor. Fewer than five segments after the root
                    ' make Substring throw into the Catch, which returns 500.
                    nCont = CUserFact.m_Configuracion.Procesadas.Length + 1
                    For k = 0 To 5
                        If k = 4 Then
                            If dirFisicaDoc.Substring(nCont).IndexOf(Path.DirectorySeparatorChar) > -1 Then
                                vPartidas(k) = dirFisicaDoc.Substring(nCont, dirFisicaDoc.Substring(nCont).IndexOf(Path.DirectorySeparatorChar))
                                bPDF = True
                            Else
                                vPartidas(k) = dirFisicaDoc.Substring(nCont)
                                Exit For
                            End If
                        ElseIf k = 5 Then
                            vPartidas(k) = dirFisicaDoc.Substring(nCont)
                        Else
                            vPartidas(k) = dirFisicaDoc.Substring(nCont, dirFisicaDoc.Substring(nCont).IndexOf(Path.DirectorySeparatorChar))

                        End If
                        nCont += vPartidas(k).Length + 1
                    Next

                    m_CExplotacion = vPartidas(0)
                    m_Periodo = vPartidas(1)
                    m_Proveedor = vPartidas(2)
                    m_TipoDocumento = vPartidas(3)
                    ' Same PeriodoFirmado.xml test as the path constructor, with the same
                    ' trailing-space texts.
                    If Not File.Exists(Path.Combine(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, CuentaExplotacion), Periodo), "PeriodoFirmado.xml")) Then
                        m_sCerrado = "Abierto "
                    Else
                        m_sCerrado = "Cerrado "
                    End If
                    If bPDF = True Then
                        ' The number comes from the file name without its extension, as in the
                        ' path constructor.
                        m_NumeroDocumento = M_Arrays.convNombreFicheroAStr(Path.GetFileNameWithoutExtension(dirFisicaDoc))
                    Else
                        m_NumeroDocumento = M_Arrays.convNombreFicheroAStr(Path.GetFileNameWithoutExtension(dirFisicaDoc))
                    End If
                    bResultadoObtenido = True
                    Cargar = 0
                End If

            Catch er As Exception
                m_UltimaExcepcion = er.Message
                M_Global.Log(er)
                Cargar = 500
            End Try
        End Function

        ''' <summary>Elimina el archivo que tiene la factura certificada y el indexó</summary>
        ''' <returns>Un entero correspondiente al enumerado EResultado</returns>
        Public Function EliminarDocumento(ByVal bVerificar As Boolean) As Integer
            ' Deletes the document and what hangs off it: index entry, invoice XML, PDF and
            ' exported copies. Returns 8 when nothing is loaded, 1 when the user declines, 3 for a
            ' signed indexed invoice, 2 or 4 for lock and missing-file errors, 500 when a
            ' non-indexed delete fails, otherwise 0.
            If Not bResultadoObtenido Then
                m_UltimaExcepcion = Excepciones(8)
                Return 8
            End If
            Dim bEliminar As Boolean = True
            If bVerificar Then
                ' The question defaults to No (second button), so pressing Enter cancels.
                bEliminar = MessageBox.Show("¿Está seguro que desea eliminar el documento cuyo número es " & NumeroDocumento & "?", My.Resources.C_APPLICATION_NAME, MessageBoxButtons.YesNo, _
                                            MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
            End If


            If bEliminar Then
                Dim carpetaIndx As String
                Dim sr As StreamReader
                Dim bCarpetasPartir As Boolean

                ' The index folder starts as plain indx and is narrowed by configuration and type
                ' below.
                carpetaIndx = "indx"
                ' When FacturasONotas is 0, the notes folder is used and the type itself is
                ' overwritten to the expense-note type. The electronic-invoice test that follows
                ' then cannot match.
                If CUserFact.m_Configuracion.FacturasONotas = 0 Then
                    carpetaIndx = "indxNotas"
                    m_TipoDocumento = "Nota de Gasto Certificada"
                End If

                If TipoDocumento = "Factura Electrónica" Then carpetaIndx = "indxElectronica"

                ' These four types, including 'Copia Auténtica (ENI)', go through the index-aware
                ' removal. Every other type only loses its file and exports in the Else branch.
                If TipoDocumento = "Factura Certificada" Or _
                   TipoDocumento = "Copia Auténtica (ENI)" Or TipoDocumento = "Nota de Gasto Certificada" Or TipoDocumento = "Factura Electrónica" Then

                    Dim flock As FileStream
                    Dim findx As String
                    ' The lock file sits beside the index file, in the same 10000-per-folder
                    ' subfolder.
                    findx = Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx), indx + ".open")
                    Dim lindx As Long
                    If Long.TryParse(indx, lindx) Then
                        If Math.Truncate(lindx / 10000) > 0 Then
                            bCarpetasPartir = True
                            findx = Path.Combine(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx), CStr(Math.Truncate(lindx / 10000) - 1)), indx + ".open")

                        End If
                    End If

                    If Not FacturaCerrada Then
                        Try
                            ' FileMode.Create with FileShare.None. While a viewer or editor holds
                            ' the same .open file, which they open with FileShare.ReadWrite, this
                            ' open fails with IOException and the method returns 2.
                            ' FileNotFoundException derives from IOException, so its Catch must
                            ' stay first to yield 4.
                            flock = System.IO.File.Open(findx, FileMode.Create, _
                                                    FileAccess.ReadWrite, FileShare.None)
                            Dim xmlDoc2 As New XmlDocument

                            Dim nDirectory As String = Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx)
                            If bCarpetasPartir Then
                                nDirectory = Path.Combine(nDirectory, CStr(Math.Truncate(lindx / 10000) - 1))
                            End If
                            ' Index file path, built the same way as the lock path without the
                            ' .open suffix.
                            Dim rutaIndx As String = Path.Combine(nDirectory, indx)

                            Dim sLinea As String

                            Try
                                Dim aSR As String()
                                sr = New StreamReader(rutaIndx)
                                aSR = sr.ReadToEnd.Split(ControlChars.Cr)
                                ' Only the invoice key is kept, and it is still used after the
                                ' index file is deleted below.
                                sLinea = aSR(0).Split({"="c}, 2)(1)
                            Finally
                                Try
                                    'Borrado del indx part
                                    EliminarDeIndicePrincipal(rutaIndx)
                                    sr.Close()
                                Catch : End Try
                            End Try

                            Try
                                ' With HacerCopiaSeguridad on, the index file is first copied to
                                ' Procesadas\backup\indx. A failed copy returns False and does not
                                ' stop the delete.
                                If HacerCopiaSeguridad Then CopiaSeguridadDocumento(rutaIndx, "indx")
                                System.IO.File.Delete(rutaIndx)

                            Catch ex As Exception
                                M_Global.Log(ex.ToString)
                            End Try


                            Dim proceso As CPeriodoLiquidacion
                            Dim Cuenta As CCuentaExplotacion = Nothing
                            If CUserFact.m_CuentasExplotacion Is Nothing Then
                                ' The account cache is loaded on first use.
                                CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                            End If
                            For Each oCuenta As CCuentaExplotacion In CUserFact.m_CuentasExplotacion
                                If oCuenta.NIF = CuentaExplotacion Then
                                    Cuenta = oCuenta
                                    Exit For
                                End If
                            Next

                            Try
                                ' After the index is gone, the account found above (Nothing if
                                ' none matched) and the current type are given to
                                ' CPeriodoLiquidacion, and dexIndexarFact is called for this
                                ' order. Its errors are only logged.
                                proceso = New CPeriodoLiquidacion(Cuenta, Periodo, TipoDocumento)

                                proceso.dexIndexarFact(indx, TipoDocumento)
                            Catch ex As Exception
                                M_Global.Log(ex)
                            End Try


                            Dim fichero As String
                            ' The invoice XML is read through the saved key, before it is deleted,
                            ' to learn the PDF name. Here PDF_FIRMADO is always combined with the
                            ' XML's folder, which leaves an absolute value unchanged.
                            xmlDoc2.LoadXml(M_Utilidades.ObtenerFacturaXML(sLinea))
                            fichero = xmlDoc2.DocumentElement.SelectSingleNode("//FACTURA/PDF_FIRMADO").InnerText
                            fichero = Path.Combine(Path.GetDirectoryName(M_Utilidades.RutaXML(sLinea)), fichero)
                            Try
                                System.IO.File.Delete(fichero)
                                ' The folder is removed only when no files are left in it.
                                ' Subfolders are not counted, and Directory.Delete then fails on a
                                ' folder that still has them, which is only logged.
                                If Directory.GetFiles(Path.GetDirectoryName(fichero)).Length < 1 Then
                                    Directory.Delete(Path.GetDirectoryName(fichero))
                                End If
                            Catch ex As Exception
                                M_Global.Log(ex)
                            End Try

                            Try
                                ' The invoice XML goes after the PDF, and its folder follows the
                                ' same only-if-empty rule.
                                System.IO.File.Delete(M_Utilidades.RutaXML(sLinea))
                                If Directory.GetFiles(Path.GetDirectoryName(M_Utilidades.RutaXML(sLinea))).Length < 1 Then
                                    Directory.Delete(Path.GetDirectoryName(M_Utilidades.RutaXML(sLinea)))
                                End If
                            Catch ex As Exception
                                M_Global.Log(ex)
                            End Try

                            Try
                                'Factura electrónica
                                If CUserFact.m_Configuracion.ExportarFacturaE = 1 Then
                                    ' Exported copies are removed under both naming forms,
                                    ' account-supplier-date-number and account-supplier-number,
                                    ' each passed through adaptStrANombreFichero.
                                    If IO.File.Exists(Path.Combine(CUserFact.m_Configuracion.RutaExportacionFacturaE, M_Arrays.adaptStrANombreFichero(CuentaExplotacion & "-" & Proveedor & "-" & Format(Fecha, "yyyy-MM-dd") & "-" & NumeroDocumento & ".xml"))) Then
                                        System.IO.File.Delete(Path.Combine(CUserFact.m_Configuracion.RutaExportacionFacturaE, M_Arrays.adaptStrANombreFichero(CuentaExplotacion & "-" & Proveedor & "-" & Format(Fecha, "yyyy-MM-dd") & "-" & NumeroDocumento & ".xml")))
                                    End If
                                    If IO.File.Exists(Path.Combine(CUserFact.m_Configuracion.RutaExportacionFacturaE, M_Arrays.adaptStrANombreFichero(CuentaExplotacion & "-" & Proveedor & "-" & NumeroDocumento & ".xml"))) Then
                                        System.IO.File.Delete(Path.Combine(CUserFact.m_Configuracion.RutaExportacionFacturaE, M_Arrays.adaptStrANombreFichero(CuentaExplotacion & "-" & Proveedor & "-" & NumeroDocumento & ".xml")))
                                    End If
                                End If
                            Catch ex As Exception
                                M_Global.Log(ex.ToString)
                            End Try

                            Try
                                'Exportación CSV
                                If CUserFact.m_Configuracion.ExportarCSV = 1 Then
                                    ' The same two naming forms, with a .csv extension, in the CSV
                                    ' export folder.
                                    If IO.File.Exists(Path.Combine(CUserFact.m_Configuracion.RutaExportacionCSV, M_Arrays.adaptStrANombreFichero(CuentaExplotacion & "-" & Proveedor & "-" & Format(Fecha, "yyyy-MM-dd") & "-" & NumeroDocumento & ".csv"))) Then
                                        System.IO.File.Delete(Path.Combine(CUserFact.m_Configuracion.RutaExportacionCSV, M_Arrays.adaptStrANombreFichero(CuentaExplotacion & "-" & Proveedor & "-" & Format(Fecha, "yyyy-MM-dd") & "-" & NumeroDocumento & ".csv")))
                                    End If
                                    If IO.File.Exists(Path.Combine(CUserFact.m_Configuracion.RutaExportacionCSV, M_Arrays.adaptStrANombreFichero(CuentaExplotacion & "-" & Proveedor & "-" & NumeroDocumento & ".csv"))) Then
                                        System.IO.File.Delete(Path.Combine(CUserFact.m_Configuracion.RutaExportacionCSV, M_Arrays.adaptStrANombreFichero(CuentaExplotacion & "-" & Proveedor & "-" & NumeroDocumento & ".csv")))
                                    End If
                                End If
                            Catch ex As Exception
                                M_Global.Log(ex.ToString)
                            End Try

                            'plugins por cada documento
                            Try
                                ' The plugin step receives the PDF path with its extension
                                ' changed, together with the account found above. Its failure is
                                ' logged with a prefix and does not change the result.
                                M_Global.EnviarDocumentoPorPlugins(Path.ChangeExtension(fichero, "ntntf"), Cuenta)
                            Catch ex As Exception
                                M_Global.Log(String.Format("Error al enviar al plugin. {0}", ex.ToString()))
                            End Try


                        Catch ex As FileNotFoundException
                            m_UltimaExcepcion = Excepciones(4)
                            Return 4

                        Catch ex As IOException
                            m_UltimaExcepcion = Excepciones(2)
                            Return 2

                        Finally
                            ' Runs on every exit, including the Returns above. Closing and
                            ' deleting sit in separate Try blocks, so a Close that throws does not
                            ' prevent removing the lock file.
                            Try
                                flock.Close()
                            Catch : End Try
                            Try
                                System.IO.File.Delete(findx)
                            Catch : End Try
                        End Try
                    Else
                        m_UltimaExcepcion = Excepciones(3)
                        Return 3
                    End If

                Else
                    Try
                        ' Non-indexed documents: the file goes, then its folder if no files are
                        ' left, then the exports named without a date. A failure in the file
                        ' deletion returns 500.
                        System.IO.File.Delete(RutaArchivo)
                        If Directory.GetFiles(Path.GetDirectoryName(RutaArchivo)).Length < 1 Then
                            Directory.Delete(Path.GetDirectoryName(RutaArchivo))
                        End If
                        Try
                            'Factura electrónica
                            If CUserFact.m_Configuracion.ExportarFacturaE = 1 Then
                                ' Only the undated form is checked here, unlike the indexed
                                ' branch.
                                If IO.File.Exists(Path.Combine(CUserFact.m_Configuracion.RutaExportacionFacturaE, M_Arrays.adaptStrANombreFichero(CuentaExplotacion & "-" & Proveedor & "-" & NumeroDocumento & ".xml"))) Then
                                    System.IO.File.Delete(Path.Combine(CUserFact.m_Configuracion.RutaExportacionFacturaE, M_Arrays.adaptStrANombreFichero(CuentaExplotacion & "-" & Proveedor & "-" & NumeroDocumento & ".xml")))
                                End If
                            End If
                        Catch ex As Exception
                            M_Global.Log(ex.ToString)
                        End Try

                        Try
                            'Exportación CSV
                            If CUserFact.m_Configuracion.ExportarCSV = 1 Then
                                If IO.File.Exists(Path.Combine(CUserFact.m_Configuracion.RutaExportacionCSV, M_Arrays.adaptStrANombreFichero(CuentaExplotacion & "-" & Proveedor & "-" & NumeroDocumento & ".csv"))) Then
                                    System.IO.File.Delete(Path.Combine(CUserFact.m_Configuracion.RutaExportacionCSV, M_Arrays.adaptStrANombreFichero(CuentaExplotacion & "-" & Proveedor & "-" & NumeroDocumento & ".csv")))
                                End If
                            End If
                        Catch ex As Exception
                            M_Global.Log(ex.ToString)
                        End Try

                    Catch er As Exception
                        m_UltimaExcepcion = er.Message
                        M_Global.Log(er)
                        Return 500
                    End Try
                End If
            Else

                ' The user declined, so nothing was touched.
                m_UltimaExcepcion = Excepciones(1)
                Return 1
            End If

            ' Reached after a completed deletion of either kind.
            Return 0
        End Function

        ''' <summary>
        ''' Removes the entry for an index file path from Procesadas\indx\indicePrincipal.xml,
        ''' whatever the document type. The Ruta attribute must equal the given path exactly, and
        ''' only the first match is touched.
        ''' </summary>
        Private Sub EliminarDeIndicePrincipal(ByVal ruta As String)

            Try
                Dim rutaIndex As String = Path.Combine(CUserFact.m_Configuracion.Procesadas, "indx")
                Dim rutadoc As String = Path.Combine(rutaIndex, "indicePrincipal.xml")
                Dim ddoc As New XmlDocument()
                ddoc.Load(rutadoc)
                Dim nodoArchivo As XmlElement = Nothing
                ' Entries are nested by year and month under the root Archivos element.
                For Each nodo As XmlElement In ddoc.SelectNodes("/Archivos/Anio/Mes/Archivo")
                    If nodo.GetAttribute("Ruta") = ruta Then
                        nodoArchivo = nodo
                        Exit For
                    End If
                Next
                If Not IsNothing(nodoArchivo) Then
                    ' RemoveAll strips the Archivo element's attributes and children but leaves
                    ' the element itself in the document. The file is saved only when a match was
                    ' found.
                    nodoArchivo.RemoveAll()
                    ddoc.Save(rutadoc)
                End If

            Catch exx As Exception
                ' Errors are logged and not passed on, so the deletion that called this goes
                ' ahead.
                M_Global.Log(exx)
            End Try

        End Sub

        ''' <summary>
        ''' <p>Elimina el archivo que tiene la factura certificada y el indexó.</p>
        ''' <p>Muestra un mensaje de verificación antes de proceder al borrado</p>
        ''' </summary>
        Public Function EliminarDocumento() As Integer
            ' Always asks for confirmation first.
            Return EliminarDocumento(True)
        End Function

        ''' <summary>Visualiza el documento</summary>
        ''' <returns>Un entero correspondiente al enumerado EResultado</returns>
        Public Function VisorDocumento() As Integer
            ' Opens the document in a viewer on its own STA thread and blocks until the viewer
            ' closes. Indexed types take the shared .open lock when the invoice is unsigned, check
            ' that the index still exists, and afterwards refresh the fields; other types use the
            ' generic viewer. Returns 8, 4 or 0.
            Dim carpetaIndx As String
            Dim lindx As Long
            Dim bCarpetasPartir As Boolean
            Dim indxfile As String
            Dim flock As FileStream
            Dim thr As System.Threading.Thread
            If Not bResultadoObtenido Then
                m_UltimaExcepcion = Excepciones(8)
                Return 8
            End If

            ' The three indexed types use FrmVisorPDF; everything else goes to HiloFactura below.
            If TipoDocumento = "Factura Certificada" Or _
               TipoDocumento = "Factura Electrónica" Or TipoDocumento = "Nota de Gasto Certificada" Then

                carpetaIndx = "indx"

                If TipoDocumento = "Factura Electrónica" Then
                    carpetaIndx = "indxElectronica"
                ElseIf TipoDocumento = "Nota de Gasto Certificada" Then
                    carpetaIndx = "indxNotas"
                End If

                ' Same lock path rule as EliminarDocumento.
                indxfile = Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx), indx + ".open")
                If Long.TryParse(indx, lindx) Then
                    If Math.Truncate(lindx / 10000) > 0 Then
                        bCarpetasPartir = True
                        indxfile = Path.Combine(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx), CStr(Math.Truncate(lindx / 10000) - 1)), indx + ".open")
                    End If
                End If

                Try
                    If Not FacturaCerrada Then
                        ' FileShare.ReadWrite lets several viewers and editors share the lock,
                        ' while EliminarDocumento's exclusive open fails for as long as it is
                        ' held. Signed invoices take no lock at all.
                        flock = System.IO.File.Open(indxfile, FileMode.OpenOrCreate, _
                                                    FileAccess.ReadWrite, FileShare.ReadWrite)
                    End If

                    Try
                        'Compruebo si existe el archivo indx como comprobación previa. Si no existe compruebo si la factura está con el nuevo tipo de estructura
                        Dim carpetaIndice As Object = Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx)

                        Try
                            Dim lindxFile As Long
                            If Long.TryParse(indx, lindxFile) Then
                                If Math.Truncate(lindx / 10000) > 0 Then

                                    carpetaIndice = Path.Combine(CStr(carpetaIndice), CStr(Math.Truncate(lindxFile / 10000) - 1))
                                End If
                            End If
                        Catch

                        End Try

                        ' Index file path in the type's folder and subfolder.
                        Dim rutaIndice As String = Path.Combine(CStr(carpetaIndice), indx)

                        ' A missing index file leads to three steps: the order is passed to
                        ' ForzarEliminacion on the matching account, the document file is deleted,
                        ' and code 4 is returned. Failures of the first two steps are ignored.
                        If Not File.Exists(rutaIndice) Then

                            Try
                                Dim proceso As CPeriodoLiquidacion
                                Dim Cuenta As CCuentaExplotacion = Nothing
                                For Each oCuenta As CCuentaExplotacion In CUserFact.m_CuentasExplotacion
                                    If oCuenta.NIF = CuentaExplotacion Then
                                        Cuenta = oCuenta
                                        Exit For
                                    End If
                                Next


                                proceso = New CPeriodoLiquidacion(Cuenta, Periodo)
                                proceso.ForzarEliminacion(indx)
                            Catch ex As Exception
                                M_Global.Log(ex)
                            End Try
                            Try
                                ' m_Direccion is deleted even though the index is gone.
                                File.Delete(m_Direccion)
                            Catch
                            End Try
                            m_UltimaExcepcion = Excepciones(4)
                            Return 4
                        End If

                    Catch

                    End Try

                    ' Application.Run needs a thread of its own. Windows Forms requires STA,
                    ' IsBackground keeps the thread from holding the process open, and Join makes
                    ' the call synchronous.
                    thr = New System.Threading.Thread(AddressOf HiloFacturaCertificada)
                    thr.IsBackground = True
                    thr.SetApartmentState(System.Threading.ApartmentState.STA)
                    thr.Start()

                    thr.Join()
                Finally
                    Try
                        flock.Close()
                        File.Delete(indxfile)

                        ' Reloads from the stored invoice after viewing, so the fields match what
                        ' is on disk.
                        volverACargarFacturaCertificada()
                    Catch
                    End Try

                End Try
            Else
                ' Non-indexed documents: same threading, generic viewer, no lock.
                thr = New System.Threading.Thread(AddressOf HiloFactura)
                thr.IsBackground = True
                thr.SetApartmentState(System.Threading.ApartmentState.STA)
                thr.Start()
                thr.Join()
            End If
            Return 0
        End Function


        ''' <summary>
        ''' Rebuilds the fields from the stored invoice. It reads the index file in the type's
        ''' folder and subfolder, takes the key from its first line, builds CFactura(key, type),
        ''' then takes period, open/closed state and signed flag from CPeriodoLiquidacion. Any error
        ''' is swallowed, so fields already assigned keep their new values and the rest keep their
        ''' old ones. CentroAdministrativo is not refreshed here.
        ''' </summary>
        Private Sub volverACargarFacturaCertificada()
            Try
                Dim siFact As String
                Dim sr As StreamReader
                Dim carpetaIndice As String = Path.Combine(CUserFact.m_Configuracion.Procesadas, "indx")
                If TipoDocumento = "Nota de Gasto Certificada" Then
                    carpetaIndice = Path.Combine(CUserFact.m_Configuracion.Procesadas, "indxNotas")
                ElseIf TipoDocumento = "Factura Electrónica" Then
                    carpetaIndice = Path.Combine(CUserFact.m_Configuracion.Procesadas, "indxElectronica")
                End If

                Dim aSR As String()
                Dim sFact As String
                Dim per As CPeriodoLiquidacion
                Dim lindx As Long

                Try
                    ' Subfolder rule: Truncate(order / 10000) - 1 when the quotient is positive.
                    If Long.TryParse(indx, lindx) Then
                        If Math.Truncate(lindx / 10000) > 0 Then
                            carpetaIndice = Path.Combine(carpetaIndice, CStr(Math.Truncate(lindx / 10000) - 1))
                        End If
                    End If
                Catch

                End Try

                siFact = Path.Combine(carpetaIndice, indx)

                Try
                    sr = New StreamReader(siFact)
                    aSR = sr.ReadToEnd.Split(ControlChars.Cr)
                Finally
                    sr.Close()
                End Try

                sFact = aSR(0).Split({"="c}, 2)(1)
                ' The type is passed along here, unlike in Cargar(Integer).
                m_Factura_Certificada = New CFactura(sFact, TipoDocumento)

                m_Proveedor = m_Factura_Certificada.Proveedor.NIF
                m_NumeroDocumento = m_Factura_Certificada.NumeroFactura
                m_CExplotacion = m_Factura_Certificada.CuentaExplotacion.NIF
                ' TipoDocumento now comes from the invoice, so the next call looks in that type's
                ' folder.
                m_TipoDocumento = m_Factura_Certificada.TipoDocumento.Tipo
                m_indx = m_Factura_Certificada.NumOrden
                m_Fecha = CStr(m_Factura_Certificada.Fecha)
                m_Verificada = m_Factura_Certificada.Verificada

                If String.IsNullOrEmpty(m_Factura_Certificada.NumeroRegistroIVA) Then
                    m_Verificada = False
                End If

                m_Direccion = m_Factura_Certificada.RutaDocumento

                ' The period text becomes the CPeriodoLiquidacion's Fecha, and an Estado of 0
                ' means open, as in the XML constructors.
                per = New CPeriodoLiquidacion(m_Factura_Certificada.CuentaExplotacion, m_Factura_Certificada.PeriodoLiquidacion)
                m_Periodo = per.Fecha
                If CDbl(per.Estado) = 0 Then
                    m_sCerrado = "Abierto"
                Else
                    m_sCerrado = "Cerrado"
                End If

                ' The signed state comes from the period, by order number, not from the invoice
                ' object.
                m_fcerrada = per.EsFacturaCerrada(m_Factura_Certificada.NumOrden)

            Catch
            End Try

        End Sub

        ''' <summary>
        ''' Thread body for indexed documents. It shows the wait notice and runs FrmVisorPDF for
        ''' this order, signed flag and type as the thread's message loop. Errors are logged and
        ''' shown through CUserFact.MensajesError and MostrarErrores.
        ''' </summary>
        Private Sub HiloFacturaCertificada()
            M_Global.ComenzarEsperaPlain("Cargando contenido...")
            Try
                Dim cFactura As FrmVisorPDF
                cFactura = New FrmVisorPDF(indx, FacturaCerrada, TipoDocumento)
                Application.Run(cFactura)
            Catch ex As Exception
                M_Global.Log(ex)
                CUserFact.MensajesError = ex.Message
                M_Global.MostrarErrores()

            End Try
        End Sub
        ''' <summary>
        ''' Thread body for other documents. The licence is validated on the SignPdf object before
        ''' any conversion.
        ''' </summary>
        Private Sub HiloFactura()
            M_Global.ComenzarEsperaPlain("Cargando contenido...")
            Try
                Dim cfu As FrmVisorFacturas
                Dim sBtiff As New SignPdf
                sBtiff.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)

                ' A file whose extension contains 'pdf' is first converted to a TIF at the same
                ' path with a .tif extension, and the returned path is shown. Any other file is
                ' shown directly.
                If Path.GetExtension(RutaArchivo).ToLower.Contains("pdf") Then
                    Dim objrutaTiff As Object = sBtiff.crearTifDesdePDF_ObtenerRuta(RutaArchivo, Path.ChangeExtension(RutaArchivo, "tif"), "", 1)
                    cfu = New FrmVisorFacturas(CStr(objrutaTiff))
                Else
                    cfu = New FrmVisorFacturas(RutaArchivo)
                End If

                Application.Run(cfu)

            Catch ex As Exception
                M_Global.Log(ex)
                CUserFact.MensajesError = ex.Message
                M_Global.MostrarErrores()

            End Try
        End Sub
        ''' <summary>No utilizar</summary>
        Public Function ModificarDatos(ByVal oCuentaExplotacion As CCuentaExplotacion, _
                                       ByVal oProveedor As CProveedor, _
                                       ByVal oColRegistrosIva As ColRegistrosIVA, _
                                       ByVal oColDatos As ColDatosFactura, _
                                       ByVal strRutaPDF As String) As Integer

            ' Two paths. Non-indexed documents are moved to a location rebuilt from the new data.
            ' Indexed ones are edited through CFactura.ModificarDatos under the .open and .mod
            ' locks. Returns 0, 4, 5, 6, 7, 8, 10, 25 or 500.
            If Not bResultadoObtenido Then
                m_UltimaExcepcion = Excepciones(8)
                Return 8
            End If

            If TipoDocumento <> "Factura Certificada" And TipoDocumento <> "Nota de Gasto Certificada" And TipoDocumento <> "Factura Electrónica" Then
                ' Non-indexed branch: only the file's location changes, and no index or XML is
                ' involved.
                Try
                    ' Code 6 requires all of these: no account, no supplier, no number, and both
                    ' the period and the date missing. A Nothing oColDatos ends as 500.
                    If oCuentaExplotacion Is Nothing AndAlso oProveedor Is Nothing AndAlso (oColDatos.Item(CDatoFactura.ETipoDato.PeriodoLiquidacion) Is Nothing AndAlso _
                        oColDatos.Item(CDatoFactura.ETipoDato.Fecha) Is Nothing) AndAlso oColDatos.Item(CDatoFactura.ETipoDato.Numero) Is Nothing Then
                        m_UltimaExcepcion = Excepciones(6)
                        Return 6
                    End If

                    Dim sPeriodo As String
                    Dim proceso As CPeriodoLiquidacion
                    Dim aFichero As String

                    Dim oCuentaExplotacionAAplicar As CCuentaExplotacion
                    ' With no account given, the current NIF is looked up in the cached account
                    ' list, which is loaded on first use.
                    If Not oCuentaExplotacion Is Nothing Then
                        oCuentaExplotacionAAplicar = oCuentaExplotacion
                    Else
                        If CUserFact.m_CuentasExplotacion Is Nothing Then
                            CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                        End If
                        oCuentaExplotacionAAplicar = CUserFact.m_CuentasExplotacion.Item(CuentaExplotacion)
                    End If

                    ' The period comes from the PeriodoLiquidacion datum if present, else from the
                    ' month and year of the Fecha datum, else from the current Periodo. A Fecha of
                    ' 15 March 2021 builds the period from 3 and 2021.
                    If Not oColDatos.Item(CDatoFactura.ETipoDato.PeriodoLiquidacion) Is Nothing Then
                        sPeriodo = CStr(oColDatos.Item(CDatoFactura.ETipoDato.PeriodoLiquidacion).Valor)
                        proceso = New CPeriodoLiquidacion(oCuentaExplotacionAAplicar, sPeriodo)
                    Else
                        If Not oColDatos.Item(CDatoFactura.ETipoDato.Fecha) Is Nothing Then
                            proceso = New CPeriodoLiquidacion(oCuentaExplotacionAAplicar, CDate(oColDatos.Item(CDatoFactura.ETipoDato.Fecha).Valor).Month, CDate(oColDatos.Item(CDatoFactura.ETipoDato.Fecha).Valor).Year)
                        Else
                            proceso = New CPeriodoLiquidacion(oCuentaExplotacionAAplicar, Periodo)
                        End If
                    End If


                    ' New path: period folder\supplier NIF\type\number.tif. CreaRuta creates each
                    ' folder, and the number passes through adaptStrANombreFichero.
                    aFichero = M_Arrays.CreaRuta(proceso.Directorio)

                    If Not oProveedor Is Nothing Then
                        aFichero = M_Arrays.CreaRuta(Path.Combine(aFichero, oProveedor.NIF))
                    Else
                        aFichero = M_Arrays.CreaRuta(Path.Combine(aFichero, Proveedor))
                    End If

                    ' The type folder keeps the current type, since this branch never changes it.
                    aFichero = M_Arrays.CreaRuta(Path.Combine(aFichero, TipoDocumento))

                    If Not oColDatos.Item(CDatoFactura.ETipoDato.Numero) Is Nothing Then
                        aFichero = Path.Combine(aFichero, M_Arrays.adaptStrANombreFichero(CStr(oColDatos.Item(CDatoFactura.ETipoDato.Numero).Valor)) & ".tif")
                    Else
                        aFichero = Path.Combine(aFichero, M_Arrays.adaptStrANombreFichero(NumeroDocumento) & ".tif")
                    End If


                    ' When the paths are equal apart from case, nothing moves, no field changes
                    ' and 0 is returned.
                    If RutaArchivo.ToUpper <> aFichero.ToUpper Then


                        ' Existing files are never overwritten: code 7 when a file already sits at
                        ' the target.
                        If File.Exists(aFichero) Then
                            m_UltimaExcepcion = Excepciones(7)
                            Return 7
                        End If

                        ' When strRutaPDF names a TIF, that file is moved to the new location and
                        ' the current file stays where it was. In both cases RutaArchivo then
                        ' names the new location.
                        If strRutaPDF.Length > 0 AndAlso strRutaPDF.ToLower.EndsWith("tif") Then
                            'un rollo muy raro que los plugins modifican cuando firman
                            File.Move(strRutaPDF, aFichero)


                        Else
                            'movemos la factura al nuevo nombre y directorio
                            File.Move(RutaArchivo, aFichero)

                        End If
                        ' Fields follow the move. Account and supplier change only when given, and
                        ' the period always takes the new CPeriodoLiquidacion's Fecha.
                        m_Direccion = aFichero
                        If Not oCuentaExplotacion Is Nothing Then m_CExplotacion = oCuentaExplotacion.NIF
                        If Not oProveedor Is Nothing Then m_Proveedor = oProveedor.NIF
                        m_Periodo = proceso.Fecha


                    End If
                Catch er As Exception
                    ' Errors on this path return 500 without logging.
                    m_UltimaExcepcion = er.Message
                    Return 500
                End Try
                Return 0
            End If

            ' Indexed branch: a signed invoice cannot be edited.
            If FacturaCerrada Then
                m_UltimaExcepcion = Excepciones(5)
                Return 5
            End If

            Dim carpetaIndx As String = "indx"
            If TipoDocumento = "Nota de Gasto Certificada" Then
                carpetaIndx = "indxNotas"
            ElseIf TipoDocumento = "Factura Electrónica" Then
                carpetaIndx = "indxElectronica"
            End If

            ' Same .open lock path as the viewer, in the same subfolder as the index.
            Dim findx As String = Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx), indx + ".open")
            Dim bCarpetasPartir As Boolean
            Dim lindx As Long
            If Long.TryParse(indx, lindx) Then
                If Math.Truncate(lindx / 10000) > 0 Then
                    bCarpetasPartir = True
                    findx = Path.Combine(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx), CStr(Math.Truncate(lindx / 10000) - 1)), indx + ".open")
                End If
            End If


            Dim flock As FileStream
            Try
                Dim sr As StreamReader
                ' Shared open, so edits and viewers can run side by side while a deletion is
                ' blocked.
                flock = System.IO.File.Open(findx, FileMode.OpenOrCreate, _
                                            FileAccess.ReadWrite, FileShare.ReadWrite)
                Try
                    Dim indexPath As Object = Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx)


                    Try
                        Dim lindxindexPath As Long
                        If Long.TryParse(indx, lindxindexPath) Then
                            If Math.Truncate(lindxindexPath / 10000) > 0 Then

                                indexPath = Path.Combine(CStr(indexPath), CStr(Math.Truncate(lindxindexPath / 10000) - 1))
                            End If
                        End If
                    Catch

                    End Try

                    Dim indexFileName As String = Path.Combine(CStr(indexPath), indx)
                    Dim sLinea As String

                    ' A missing index file means forced removal, deletion of the document file and
                    ' code 4, as in the viewer.
                    If Not File.Exists(indexFileName) Then
                        Try
                            Dim proceso As CPeriodoLiquidacion
                            Dim Cuenta As CCuentaExplotacion = Nothing
                            For Each oCuenta As CCuentaExplotacion In CUserFact.m_CuentasExplotacion
                                If oCuenta.NIF = CuentaExplotacion Then
                                    Cuenta = oCuenta
                                    Exit For
                                End If
                            Next

                            proceso = New CPeriodoLiquidacion(Cuenta, Periodo)
                            proceso.ForzarEliminacion(indx)
                        Catch ex As Exception
                            M_Global.Log(ex)
                        End Try
                        Try
                            File.Delete(m_Direccion)
                        Catch
                        End Try
                        m_UltimaExcepcion = Excepciones(4)
                        Return 4
                    End If

                    Dim aContenido As String(), dFecha As Date
                    Try
                        sr = New StreamReader(indexFileName)
                        aContenido = sr.ReadToEnd.Split(ControlChars.Cr)
                        sLinea = aContenido(0).Split({"="c}, 2)(1)
                        ' The text after '=' on the second line must parse as a date. A missing
                        ' line or a bad date throws into the Catch below, which returns 10.
                        dFecha = Date.Parse(aContenido(1).Split("="c)(1))
                    Finally
                        Try
                            sr.Close()
                        Catch : End Try
                    End Try

                    Dim xmlDoc As New XmlDocument
                    xmlDoc.LoadXml(M_Utilidades.ObtenerFacturaXML(sLinea))
                    Dim fichero As String
                    fichero = xmlDoc.DocumentElement.SelectSingleNode("//FACTURA/PDF_FIRMADO").InnerText
                    If Not File.Exists(fichero) Then
                        fichero = Path.Combine(Path.GetDirectoryName(M_Utilidades.RutaXML(sLinea)), fichero)
                    End If

                    ' The invoice object is built from the index key before the edit lock is
                    ' taken.
                    Dim oFactura As New CFactura(sLinea)

                    Dim flockInternal As FileStream
                    Dim ErrorT As Boolean
                    ' Takes the .mod lock exclusively. An IOException, raised while another editor
                    ' holds it, retries at once and with no pause until the open succeeds. Any
                    ' other error returns 25, with the message in CUserFact.MensajesError.
                    Do

                        Try
                            flockInternal = System.IO.File.Open(indexFileName & ".mod", FileMode.OpenOrCreate, _
                                                    FileAccess.ReadWrite, FileShare.None)
                            ErrorT = False
                        Catch ER As IOException
                            ErrorT = True
                        Catch ex As Exception
                            CUserFact.MensajesError = ex.Message
                            Return 25
                        End Try


                    Loop While ErrorT = True

                    Try
                        Try
                            Dim rutaPDF As String = ""
                            ' CFactura.ModificarDatos reports success as a Boolean and may hand
                            ' back a path in rutaPDF, which is deleted here when it names an
                            ' existing file. False or an exception gives code 10.
                            Dim resultadosalvar As Boolean = oFactura.ModificarDatos(oCuentaExplotacion, oProveedor, oColRegistrosIva, oColDatos, strRutaPDF, rutaPDF)

                            '30/01/2014. Borramos el temporal generado y ya copiado al proceso final
                            If rutaPDF <> "" And File.Exists(rutaPDF) Then
                                File.Delete(rutaPDF)
                            End If


                            If Not resultadosalvar Then
                                m_UltimaExcepcion = Excepciones(10)
                                Return 10
                            End If

                        Catch ex As Exception
                            M_Global.Log(ex)
                            m_UltimaExcepcion = Excepciones(10)
                            Return 10
                        End Try
                    Finally
                        ' The .mod lock is released and its file deleted before the outer Finally
                        ' drops the .open lock.
                        Try
                            flockInternal.Close()
                            File.Delete(indexFileName & ".mod")
                        Catch
                        End Try
                    End Try

                Catch ex As Exception
                    M_Global.Log(ex)
                    m_UltimaExcepcion = Excepciones(10)
                    Return 10
                End Try
            Finally
                Try
                    flock.Close()
                    File.Delete(findx)

                    ' Runs on every exit, the early Returns included, because they sit inside the
                    ' Try, and then reloads the fields from the stored invoice.
                    volverACargarFacturaCertificada()
                Catch
                End Try
            End Try

            Return 0
        End Function

        ''' <summary>
        ''' Sets the VAT register code of an indexed invoice under the same .open and .mod locking
        ''' as ModificarDatos. Returns 8, 5 for a signed invoice, 4 when the index is missing, 25
        ''' when the .mod lock fails for a reason other than IOException, else 0. Errors from the
        ''' update itself, including a bad date line, are logged or swallowed, not returned.
        ''' </summary>
        Public Function ModificarRegistroIva(ByVal CodRegistroIva As String) As Integer
            Dim findx As String
            Dim flock As FileStream
            Dim sr As StreamReader

            If Not bResultadoObtenido Then
                m_UltimaExcepcion = Excepciones(8)
                Return 8
            End If

            If Not FacturaCerrada Then

                ' Folder by type, as in the other indexed operations.
                Dim carpetaIndx As String = "indx"
                If TipoDocumento = "Nota de Gasto Certificada" Then
                    carpetaIndx = "indxNotas"
                ElseIf TipoDocumento = "Factura Electrónica" Then
                    carpetaIndx = "indxElectronica"
                End If

                findx = Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx), indx + ".open")
                Dim bCarpetasPartir As Boolean
                Dim lindx As Long
                If Long.TryParse(indx, lindx) Then
                    If Math.Truncate(lindx / 10000) > 0 Then
                        bCarpetasPartir = True
                        findx = Path.Combine(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx), CStr(Math.Truncate(lindx / 10000) - 1)), indx + ".open")
                    End If
                End If

                Try
                    flock = System.IO.File.Open(findx, FileMode.OpenOrCreate, _
                                                FileAccess.ReadWrite, FileShare.ReadWrite)
                    Try
                        Dim indexPath As Object = Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx)

                        Try
                            Dim lindxindexPath As Long
                            If Long.TryParse(indx, lindxindexPath) Then
                                If Math.Truncate(lindx / 10000) > 0 Then

                                    indexPath = Path.Combine(CStr(indexPath), CStr(Math.Truncate(lindxindexPath / 10000) - 1))
                                End If
                            End If
                        Catch

                        End Try

                        Dim indexFileName As String = Path.Combine(CStr(indexPath), indx)
                        Dim sLinea As String

                        ' Missing index: forced removal, file deletion and code 4, as in
                        ' ModificarDatos.
                        If Not File.Exists(indexFileName) Then
                            Try
                                Dim proceso As CPeriodoLiquidacion
                                Dim Cuenta As CCuentaExplotacion = Nothing
                                For Each oCuenta As CCuentaExplotacion In CUserFact.m_CuentasExplotacion
                                    If oCuenta.NIF = CuentaExplotacion Then
                                        Cuenta = oCuenta
                                        Exit For
                                    End If
                                Next

                                proceso = New CPeriodoLiquidacion(Cuenta, Periodo)
                                proceso.ForzarEliminacion(indx)
                            Catch ex As Exception
                                M_Global.Log(ex)
                            End Try
                            Try
                                File.Delete(m_Direccion)
                            Catch
                            End Try
                            m_UltimaExcepcion = Excepciones(4)
                            Return 4
                        End If

                        Dim aContenido As String(), dFecha As Date

                        Try
                            sr = New StreamReader(indexFileName)
                            aContenido = sr.ReadToEnd.Split(ControlChars.Cr)
                            sLinea = aContenido(0).Split({"="c}, 2)(1)
                            dFecha = Date.Parse(aContenido(1).Split("="c)(1))
                        Finally
                            Try
                                sr.Close()
                            Catch : End Try
                        End Try

                        Dim xmlDoc As New XmlDocument
                        xmlDoc.LoadXml(M_Utilidades.ObtenerFacturaXML(sLinea))
                        Dim fichero As String
                        fichero = xmlDoc.DocumentElement.SelectSingleNode("//FACTURA/PDF_FIRMADO").InnerText
                        If Not File.Exists(fichero) Then
                            fichero = Path.Combine(Path.GetDirectoryName(M_Utilidades.RutaXML(sLinea)), fichero)
                        End If

                        ' The invoice object is built from the key before locking.
                        Dim oFactura As New CFactura(sLinea)

                        Dim flockInternal As FileStream
                        Dim ErrorT As Boolean
                        Do

                            Try
                                ' Exclusive .mod lock, retried at once on IOException, as in
                                ' ModificarDatos.
                                flockInternal = System.IO.File.Open(indexFileName & ".mod", FileMode.OpenOrCreate, _
                                                        FileAccess.ReadWrite, FileShare.None)
                                ErrorT = False
                            Catch ER As IOException
                                ErrorT = True
                            Catch ex As Exception
                                CUserFact.MensajesError = ex.Message
                                Return 25
                            End Try


                        Loop While ErrorT = True

                        Try
                            Try
                                ' The code is passed as given. An exception is logged and the
                                ' method still returns 0.
                                oFactura.ModificarRegistroIva(CodRegistroIva)

                            Catch ex As Exception
                                M_Global.Log(ex)
                            End Try
                        Finally
                            Try
                                flockInternal.Close()
                                File.Delete(indexFileName & ".mod")
                            Catch
                            End Try
                        End Try

                    Catch

                    End Try
                Finally
                    Try
                        flock.Close()
                        File.Delete(findx)

                        ' Reload after the locks are released, as in ModificarDatos.
                        volverACargarFacturaCertificada()
                    Catch
                    End Try
                End Try
            Else
                m_UltimaExcepcion = Excepciones(5)
                Return 5
            End If
            Return 0
        End Function

        ''' <summary>Devuelve la información del documento</summary>
        ''' <returns>El Nº de la factura, su proveedor y la cuenta de explotación a la que pertenece</returns>
        Public Overrides Function ToString() As String
            ' Holds only the supplier's name, from sacarNombreProveedor, and the document number,
            ' for example "X, Nº Documento 123".
            Return M_Global.sacarNombreProveedor(Me.Proveedor) & ", Nº Documento " & Me.NumeroDocumento
        End Function
        ''' <summary>
        ''' Index-entry constructor that also takes the document type. It picks the index folder for
        ''' that type (indx, indxNotas or indxElectronica), passes the type to dexIndexarFact, and
        ''' at the end builds m_Factura_Certificada from the invoice XML's FACTURA node with the
        ''' header, type and period. When tipoDocumento is Nothing, the type stays 'Factura
        ''' Certificada' and Nothing is what reaches CFactura.
        ''' </summary>
        Friend Sub New(ByVal nodFactura As XmlNode, ByVal nodCabecera As XmlNode, Optional ByVal tipoDocumento As String = Nothing)
            HacerCopiaSeguridad = False

            m_Proveedor = nodFactura.Attributes("nifproveedor").Value
            m_NumeroDocumento = nodFactura.Attributes("numfact").Value
            m_CExplotacion = nodCabecera("CUENTAEXPLOTACION").InnerText
            m_fcerrada = Not String.IsNullOrEmpty(nodFactura.Attributes("cierre").Value)
            m_Periodo = nodCabecera("FECHA").InnerText
            m_TipoDocumento = "Factura Certificada"
            ' The given type replaces the default before the folder choice below.
            If Not IsNothing(tipoDocumento) Then
                m_TipoDocumento = tipoDocumento
            End If

            m_indx = nodFactura.Attributes("indx").Value
            m_Fecha = nodFactura.Attributes("fecha").Value
            If Not nodFactura.Attributes("centroadministrativo") Is Nothing AndAlso Not String.IsNullOrEmpty(nodFactura.Attributes("centroadministrativo").Value) Then
                m_CentroAdministrativo = nodFactura.Attributes("centroadministrativo").Value
            Else
                m_CentroAdministrativo = String.Empty
            End If
            m_Verificada = Boolean.Parse(nodFactura.Attributes("verificada").Value)

            If String.IsNullOrEmpty(nodFactura.Attributes("numregiva").Value) Then
                m_Verificada = False
            End If

            If CDbl(nodCabecera("ESTADO").InnerText) = 0 Then
                m_sCerrado = "Abierto"
            Else
                m_sCerrado = "Cerrado"
            End If

            bResultadoObtenido = True

            Try
                Dim sr As StreamReader
                Dim indxFileName As String
                ' This local holds the folder path and hides the indx property, so Me.indx is used
                ' for the order number.
                Dim indx As Object
                Dim acontenido As String()
                Dim sLinea As String

                Dim xmlDoc As XmlDocument

                indx = Path.Combine(CUserFact.m_Configuracion.Procesadas, "indx")
                If m_TipoDocumento = "Nota de Gasto Certificada" Then
                    indx = Path.Combine(CUserFact.m_Configuracion.Procesadas, "indxNotas")
                ElseIf m_TipoDocumento = "Factura Electrónica" Then
                    indx = Path.Combine(CUserFact.m_Configuracion.Procesadas, "indxElectronica")
                End If

                Dim lnDirectoryModulo As Long
                Try
                    ' The same 10000-per-folder subfolder rule, applied to Me.indx.
                    If Long.TryParse(Me.indx, lnDirectoryModulo) Then
                        If Math.Truncate(lnDirectoryModulo / 10000) > 0 Then
                            indx = Path.Combine(CStr(indx), CStr(Math.Truncate(lnDirectoryModulo / 10000) - 1))
                        End If
                    End If
                Catch
                End Try
                indxFileName = Path.Combine(CStr(indx), Me.indx)

                ' A missing index file triggers dexIndexarFact with the type, then the read is
                ' tried anyway.
                If Not File.Exists(indxFileName) Then

                    If CUserFact.m_CuentasExplotacion Is Nothing Then
                        CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                    End If
                    Dim Cuenta As CCuentaExplotacion = Nothing
                    For Each oCuenta As CCuentaExplotacion In CUserFact.m_CuentasExplotacion
                        If oCuenta.NIF = CuentaExplotacion Then
                            Cuenta = oCuenta
                            Exit For
                        End If
                    Next


                    Try
                        Dim proceso As New CPeriodoLiquidacion(Cuenta, Periodo)

                        proceso.dexIndexarFact(Me.indx, Me.TipoDocumento)
                    Catch ex As Exception
                        M_Global.Log(ex)
                    End Try
                End If

                Try
                    sr = New StreamReader(indxFileName)

                    acontenido = sr.ReadToEnd.Split(ControlChars.Cr)
                Finally
                    ' The reader is closed only when it was created.
                    If Not IsNothing(sr) Then sr.Close()
                End Try


                sLinea = acontenido(0).Split({"="c}, 2)(1)

                Dim sdocument As String = M_Utilidades.ObtenerFacturaXML(sLinea)

                xmlDoc = New XmlDocument


                xmlDoc.LoadXml(sdocument)

                ' PDF_FIRMADO is resolved against the invoice XML's folder when nothing exists at
                ' the stored text.
                m_Direccion = xmlDoc.DocumentElement.SelectSingleNode("//FACTURA/PDF_FIRMADO").InnerText
                If Not File.Exists(RutaArchivo) Then
                    m_Direccion = Path.Combine(Path.GetDirectoryName(M_Utilidades.RutaXML(sLinea)), RutaArchivo)
                End If

                Dim cantidadReintentos As Integer = 0
                ' The same supplier repair as the other index-entry constructor, with at most 101
                ' passes.
                While M_Utilidades.ProveedorPorNif(m_Proveedor) Is Nothing

                    'Si el proveedor no existe utilizaremos el nif guardado en el xml
                    If m_Proveedor <> xmlDoc.DocumentElement.SelectSingleNode("FACTURA/EMISOR/NIF").InnerText Then
                        m_Proveedor = xmlDoc.DocumentElement.SelectSingleNode("FACTURA/EMISOR/NIF").InnerText
                        nodFactura.Attributes("nifproveedor").Value = xmlDoc.DocumentElement.SelectSingleNode("FACTURA/EMISOR/NIF").InnerText
                        bHaModificado = True
                    Else
                        'Si no existe guardaremos el proveedor que viene en el xml para no perderlo
                        Dim colprov As ColProveedores = M_Utilidades.ObtenerProveedores
                        Dim nuevoproveedor As New CProveedor(xmlDoc.DocumentElement.SelectSingleNode("FACTURA/EMISOR"), True)
                        For Each oProveedor As CProveedor In colprov
                            If oProveedor.Nombre = nuevoproveedor.Nombre Then
                                nuevoproveedor.Nombre = oProveedor.Nombre & " (Anterior)"
                                Exit For
                            End If
                        Next
                        colprov.Add(nuevoproveedor)
                        M_Utilidades.GuardarProveedores(colprov)
                        If Not CUserFact.m_Proveedores Is Nothing Then
                            CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
                        End If
                    End If

                    If cantidadReintentos = 100 Then
                        Exit While
                    End If
                    cantidadReintentos = cantidadReintentos + 1
                End While

                cantidadReintentos = 0
                ' The same account repair, with the same 101-pass cap and the Lite licence stop.
                While M_Utilidades.CuentaExplotacionPorNif(m_CExplotacion, False) Is Nothing
                    If Not xmlDoc.DocumentElement.SelectSingleNode("CABECERA") Is Nothing AndAlso CuentaExplotacion <> xmlDoc.DocumentElement.SelectSingleNode("CABECERA/RECEPTOR").InnerText Then
                        'Si no hay cuenta de explotación guardaremos el receptor que viene en el XML
                        m_CExplotacion = xmlDoc.DocumentElement.SelectSingleNode("CABECERA/RECEPTOR").InnerText
                        nodCabecera("CUENTAEXPLOTACION").InnerText = xmlDoc.DocumentElement.SelectSingleNode("CABECERA/RECEPTOR").InnerText
                        bHaModificado = True
                    Else
                        Dim nuevaCuentaExplotacion As CCuentaExplotacion
                        If Not (IO.File.Exists(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, m_CExplotacion), "datoscuentaexplotacion.xml"))) Then

                            nuevaCuentaExplotacion = New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Trismestral, m_CExplotacion, m_CExplotacion)

                        Else
                            Try
                                Dim xmlDoc2 As New XmlDocument
                                xmlDoc2.Load(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, m_CExplotacion), "datoscuentaexplotacion.xml"))
                                nuevaCuentaExplotacion = New CCuentaExplotacion(xmlDoc2.DocumentElement.FirstChild)
                            Catch
                                nuevaCuentaExplotacion = New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Trismestral, m_CExplotacion, m_CExplotacion)

                            End Try
                        End If

                        Dim listadoCuentasExplotacion As ColCuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion

                        listadoCuentasExplotacion.Add(nuevaCuentaExplotacion)

                        M_Utilidades.GuardarCuentasExplotacion(listadoCuentasExplotacion)

                        If Not CUserFact.m_CuentasExplotacion Is Nothing Then
                            CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                        End If

                    End If

                    If cantidadReintentos = 100 OrElse (M_Global.NivelLicencia = ENivelLicencia.Lite AndAlso Not CUserFact.m_CuentasExplotacion.Contains(m_CExplotacion)) Then
                        Exit While
                    End If
                    cantidadReintentos = cantidadReintentos + 1
                End While

                ' Built last, from the invoice XML's FACTURA node. Any failure in this block is
                ' only logged and leaves the field Nothing, which Factura_Certificada then tries
                ' to fill lazily.
                m_Factura_Certificada = New CFactura(xmlDoc.SelectSingleNode("//FACTURA"), nodCabecera, tipoDocumento, Periodo)

            Catch ex As Exception
                M_Global.Log(ex)
            End Try
        End Sub




        ''' <summary>
        ''' Builds a result straight from invoice XML. With a header node, the entry is signed and
        ''' closed: the account comes from the header's NIF, and FECHA, PDF_FIRMADO, EMISOR/NIF and
        ''' NUMEROFACTURA are read as child elements. Without a header, the entry is unsigned and
        ''' open, and the data comes from the attributes fecha, pdffirmado and numerofactura and
        ''' from the nif attributes of CUENTAEXPLOTACION and PROVEEDOR. The document's signature
        ''' then decides Verificada.
        ''' </summary>
        Public Sub New(ByVal nodCabecera As XmlNode, ByVal periodo As String, ByVal tipoDocumento As String, ByVal nodFactura As XmlNode, Optional ByVal UsuarioWeb As String = "")
            HacerCopiaSeguridad = False

            If Not nodCabecera Is Nothing Then
                ' CFactura is built first, from the same nodes, type and period.
                m_Factura_Certificada = New CFactura(nodFactura, nodCabecera, tipoDocumento, periodo)

                m_CExplotacion = nodCabecera("NIF").InnerText
                m_Periodo = periodo
                m_fcerrada = True
                m_Fecha = nodFactura("FECHA").InnerText
                m_Direccion = nodFactura("PDF_FIRMADO").InnerText
                m_Proveedor = nodFactura("EMISOR")("NIF").InnerText
                m_TipoDocumento = tipoDocumento

                m_sCerrado = "Cerrado"

                m_NumeroDocumento = nodFactura("NUMEROFACTURA").InnerText
                bResultadoObtenido = True
            Else
                ' CFactura receives Nothing for the header here.
                m_Factura_Certificada = New CFactura(nodFactura, nodCabecera, tipoDocumento, periodo)

                m_CExplotacion = nodFactura("CUENTAEXPLOTACION").Attributes("nif").Value
                m_Periodo = periodo
                m_fcerrada = False
                m_sCerrado = "Abierto"
                m_Fecha = nodFactura.Attributes("fecha").Value
                m_Direccion = nodFactura.Attributes("pdffirmado").Value
                m_Proveedor = nodFactura("PROVEEDOR").Attributes("nif").Value
                m_TipoDocumento = tipoDocumento

                m_NumeroDocumento = nodFactura.Attributes("numerofactura").Value
                bResultadoObtenido = True
            End If

            Dim sBtiff As New SignPdf
            ' The licence is validated before the signature checks use the SignPdf object.
            sBtiff.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)

            Dim dirBusqueda As String = m_Direccion
            ' A stored path that is not an existing file is looked for under
            ' NoProcesadas\type\UsuarioWeb. m_Direccion keeps whichever path was chosen, whether
            ' or not a file is there.
            If Not File.Exists(dirBusqueda) Then
                dirBusqueda = Path.Combine(CUserFact.m_Configuracion.NoProcesadas, tipoDocumento, UsuarioWeb, m_Direccion)
            End If
            m_Direccion = dirBusqueda
            Dim certificadoBuffer As Byte() = sBtiff.ToByteArray(dirBusqueda)


            ' Verified only when the file exists, its signature verifies and the named metadata
            ' entry has the given value. And does not short-circuit, so all three calls run every
            ' time.
            If File.Exists(dirBusqueda) And sBtiff.VerifySignature(certificadoBuffer) And sBtiff.VerifyMetadata(certificadoBuffer, "Referencia de Homologacion", "0520A319F218D85C") Then
                m_Verificada = True
            End If

            ' An empty VAT register number counts as missing, as in the other loaders.
            If Not IsNothing(m_Factura_Certificada) AndAlso (IsNothing(m_Factura_Certificada.Fecha) Or String.IsNullOrEmpty(m_Factura_Certificada.NumeroRegistroIVA)) Then
                m_Verificada = False
            End If

        End Sub

        ''' <summary>
        ''' Minimal result around one invoice node. CFactura is built from the node, and the path
        ''' comes from its id attribute. No other field is set and bResultadoObtenido stays False,
        ''' so the view, delete and modify methods return 8.
        ''' </summary>
        Public Sub New(ByVal nodFactura As XmlNode)
            HacerCopiaSeguridad = False

            m_Factura_Certificada = New CFactura(nodFactura)
            m_Direccion = nodFactura.Attributes("id").InnerText


        End Sub

        ''' <summary>
        ''' Shows an invoice from XML nodes on an STA thread and waits for it to close. Errors from
        ''' building or starting the thread are ignored, 0 is returned, and the fields are reloaded
        ''' afterwards.
        ''' </summary>
        Public Function VisorDocumento(Optional ByVal nodfactura As XmlNode = Nothing, Optional ByVal nodCabecera As XmlNode = Nothing) As Integer
            If Not bResultadoObtenido Then
                m_UltimaExcepcion = Excepciones(8)
                Return 8
            Else

                Dim thr As System.Threading.Thread
                Try
                    ' The list order (invoice node, header node, type) is what
                    ' HiloFacturaCertificadaConPDF reads by position.
                    Dim nodos As New List(Of Object)
                    nodos.Add(nodfactura)
                    nodos.Add(nodCabecera)
                    nodos.Add(TipoDocumento)
                    thr = New System.Threading.Thread(AddressOf HiloFacturaCertificadaConPDF)
                    thr.IsBackground = True
                    thr.SetApartmentState(System.Threading.ApartmentState.STA)
                    thr.Start(nodos)

                    thr.Join()
                Catch ex As Exception

                Finally
                    Try
                        volverACargarFacturaCertificada()
                    Catch
                    End Try
                End Try

                VisorDocumento = 0
            End If
        End Function

        ''' <summary>
        ''' Viewer with caller-supplied context. The type argument, where empty means 'Factura
        ''' Certificada', is stored permanently in the type field. When GestionPeriodosCerrados is
        ''' 0, it behaves like VisorDocumento(): lock, index check, and code 4 on a missing index.
        ''' Otherwise it points the viewer at the period's PeriodoCerrado.xml, or at indFacturas.xml
        ''' when that is absent, through a temporary value of m_indx.
        ''' </summary>
        Public Function VisorDocumento(Optional ByVal tipDocumento As String = "Factura Certificada", Optional ByVal cuentaExplotacion As String = Nothing, _
                                       Optional ByVal periodoSeleccionado As String = Nothing, Optional ByVal numeroFactura As String = Nothing) As Integer
            Dim carpetaIndx As String
            Dim lindx As Long
            Dim bCarpetasPartir As Boolean
            Dim indxfile As String
            Dim flock As FileStream
            Dim thr As System.Threading.Thread
            If Not bResultadoObtenido Then
                m_UltimaExcepcion = Excepciones(8)
                Return 8
            End If

            ' Nothing or an empty string falls back to the certified-invoice type.
            If String.IsNullOrEmpty(tipDocumento) Then tipDocumento = "Factura Certificada"

            m_TipoDocumento = tipDocumento

            If TipoDocumento = "Factura Certificada" Or TipoDocumento = "Nota de Gasto Certificada" Or TipoDocumento = "Factura Electrónica" Then

                carpetaIndx = "indx"
                ' With GestionPeriodosCerrados not 0, no lock path is built and the index folder
                ' stays plain indx.
                If CUserFact.m_Configuracion.GestionPeriodosCerrados = 0 Then

                    If TipoDocumento = "Nota de Gasto Certificada" Then
                        carpetaIndx = "indxNotas"
                    ElseIf TipoDocumento = "Factura Electrónica" Then
                        carpetaIndx = "indxElectronica"
                    End If

                    indxfile = Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx), indx + ".open")
                    If Long.TryParse(indx, lindx) Then
                        If Math.Truncate(lindx / 10000) > 0 Then
                            bCarpetasPartir = True
                            indxfile = Path.Combine(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx), CStr(Math.Truncate(lindx / 10000) - 1)), indx + ".open")
                        End If
                    End If

                End If

                ' Saved so the Finally block can put the real order number back.
                Dim indxOriginal As String = m_indx
                Try
                    If CUserFact.m_Configuracion.GestionPeriodosCerrados = 0 Then


                        If Not FacturaCerrada Then
                            flock = System.IO.File.Open(indxfile, FileMode.OpenOrCreate, _
                                                        FileAccess.ReadWrite, FileShare.ReadWrite)
                        End If

                        Try
                            'Compruebo si existe el archivo indx como comprobación previa. Si no existe compruebo si la factura está con el nuevo tipo de estructura
                            Dim carpetaIndice As Object = Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx)
                            Dim indexOtro As Long
                            Try
                                If Long.TryParse(indx, indexOtro) Then
                                    If Math.Truncate(lindx / 10000) > 0 Then
                                        carpetaIndice = Path.Combine(CStr(carpetaIndice), CStr(Math.Truncate(indexOtro / 10000) - 1))
                                    End If
                                End If
                            Catch

                            End Try

                            Dim indexPath As String = Path.Combine(CStr(carpetaIndice), indx)

                            If Not File.Exists(indexPath) Then
                                Try
                                    Dim proceso As CPeriodoLiquidacion
                                    Dim Cuenta As CCuentaExplotacion = Nothing
                                    For Each oCuenta As CCuentaExplotacion In CUserFact.m_CuentasExplotacion
                                        ' cuentaExplotacion here is the parameter, which hides the
                                        ' property of the same name because VB names ignore case,
                                        ' so the account is matched on the caller's value.
                                        If oCuenta.NIF = cuentaExplotacion Then
                                            Cuenta = oCuenta
                                            Exit For
                                        End If
                                    Next


                                    proceso = New CPeriodoLiquidacion(Cuenta, Periodo)
                                    proceso.ForzarEliminacion(indx)
                                Catch ex As Exception
                                    M_Global.Log(ex)
                                End Try
                                Try
                                    File.Delete(m_Direccion)
                                Catch

                                End Try
                                m_UltimaExcepcion = Excepciones(4)
                                Return 4
                            End If
                        Catch

                        End Try
                    Else
                        ' The path is built from the arguments as Procesadas\account\period.
                        Dim rutaPeriodo As String = Path.Combine(CUserFact.m_Configuracion.Procesadas, cuentaExplotacion)
                        rutaPeriodo = Path.Combine(rutaPeriodo, periodoSeleccionado)
                        Dim pathFile As String = Path.Combine(rutaPeriodo, "PeriodoCerrado.xml")
                        If Not File.Exists(pathFile) Then
                            pathFile = Path.Combine(rutaPeriodo, "indFacturas.xml")
                        End If
                        ' This composite value is kept in m_indx only while the viewer runs. The
                        ' Finally below calls Close on a lock that was never opened, which throws
                        ' and skips the reload.
                        m_indx = pathFile & "|" & numeroFactura
                    End If

                    ' Same STA viewer thread as VisorDocumento(), reading m_indx as it stands
                    ' while the thread runs.
                    thr = New System.Threading.Thread(AddressOf HiloFacturaCertificada)
                    thr.IsBackground = True
                    thr.SetApartmentState(System.Threading.ApartmentState.STA)
                    thr.Start()
                    thr.Join()
                Finally
                    ' m_indx is restored before the reload, so volverACargarFacturaCertificada
                    ' works with the real order number.
                    m_indx = indxOriginal
                    Try
                        flock.Close()
                        File.Delete(indxfile)

                        volverACargarFacturaCertificada()
                    Catch
                    End Try
                End Try
            Else
                ' Other types: generic viewer, with no lock and no reload.
                thr = New System.Threading.Thread(AddressOf HiloFactura)
                thr.IsBackground = True
                thr.SetApartmentState(System.Threading.ApartmentState.STA)
                thr.Start()
                thr.Join()
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Items are read by position: 0 is the invoice node, 1 the header node and 2 the type
        ''' text, and the period comes from this instance.
        ''' </summary>
        Private Sub HiloFacturaCertificadaConPDF(nodosXML As List(Of Object))
            M_Global.ComenzarEsperaPlain("Cargando contenido...")
            Try
                Dim cFactura As New FrmVisorPDF(DirectCast(nodosXML(0), XmlNode), DirectCast(nodosXML(1), XmlNode), DirectCast(nodosXML(2), String), Periodo)
                Application.Run(cFactura)
            Catch ex As Exception
                M_Global.Log(ex)
                CUserFact.MensajesError = ex.Message
                M_Global.MostrarErrores()
            End Try
        End Sub

        ''' <summary>
        ''' Copies a file into Procesadas\backup\relativePathBackup, creating that folder first,
        ''' under the file's own name. File.Copy does not overwrite, so a second backup of the same
        ''' file name returns False, and every error gives False instead of an exception.
        ''' </summary>
        Public Function CopiaSeguridadDocumento(ByVal Document As String, relativePathBackup As String) As Boolean
            Try
                If Not Directory.Exists(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, "backup"), relativePathBackup)) Then
                    Directory.CreateDirectory(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, "backup"), relativePathBackup))
                End If
                System.IO.File.Copy(Document, Path.Combine(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, "backup"), relativePathBackup), Path.GetFileName(Document)))

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Every constructor sets it to False. A caller switches it on to have EliminarDocumento
        ''' back up the index file before deleting it.
        ''' </summary>
        Public Property HacerCopiaSeguridad As Boolean
    End Class

End Namespace
