' Models one received invoice: it loads the invoice from saved XML, holds its data items,
' registers the PDF into the folder of its settlement period, and exports the data as CSV, XML or
' an e-invoice XML. Constructors read the XML into m_Datos through CrearDatoFactura and
' AsignarTipoIntroduccion, and then AsignarDatos copies each item into the typed fields and IVA
' records that the properties expose. Registrar, ModificarDatos and RegistrarModificaciones all
' end in RegistroDocumento, which moves the PDF and writes the invoice XML. It then indexes the
' invoice in the period and in indicePrincipal.xml, and cambioPeriodo removes it from a previous
' period. Shared settings and caches live in CUserFact, and failures are reported through
' CUserFact.MensajesError plus a False result. The *Rec fields and bFacturaReCargada keep the
' values as loaded, so AsignarDatos can tell when the number or period changed and the PDF must
' move.
Imports Newtonsoft.Json
Imports ValneRo
Imports PrileZo

Imports System.Web
Imports System.IO
Imports GartaRia
Imports System.Xml
Imports System.Text
Imports System.Security.Cryptography

Imports ObneRel
Imports System.Runtime.InteropServices
Imports BelraFen
Imports PriviTix.DatosAInterpretar

Namespace DLLCOM
    <ComClass(CFactura.ClassId, CFactura.InterfaceId, CFactura.EventsId)>
    Partial Public Class CFactura
        ''' <summary>
        ''' These three constants are the identifiers handed to the ComClass attribute above the
        ''' class declaration; they are fixed strings so the COM class, interface and event
        ''' interface keep the same identity from one build to the next.
        ''' </summary>
        Friend Const ClassId As String = "4BC348B1-9FE1-4db4-A890-9F8F27AC9A2E"
        Friend Const InterfaceId As String = "9830C1CA-3781-4155-9427-86C9A23CBB7F"
        Friend Const EventsId As String = "50A5902D-DEC8-4540-A934-4852E6F2C994"

        ''' <summary>
        ''' Apart from Correcta = 0, every member is a distinct power of two (1, 2, 4 … 512), so
        ''' several problems can be combined with Or into one value; for example NoFecha Or NoNIF
        ''' gives 2 + 64 = 66, and each flag can be tested back with And.
        ''' </summary>
        Public Enum EEstadoFactura
            Correcta = 0
            NoNombre = 1
            NoFecha = 2
            NoDatos = 4
            NoCCC = 8
            NoCentroAdm = 16
            NoCorregido = 32
            NoNIF = 64
            NoSAP = 128
            NoEjercicio = 256
            NoClaseDoc = 512
        End Enum
        Public Enum ETipoIVA
            General
            Reducido
            SuperReducido
            Otros
        End Enum
        Public Enum ETipoValor
            Numero
            Fecha
            Cadena
        End Enum

#Region " CFactura "
        ''' <summary>
        ''' Rate names in the same order as the first three ETipoIVA members; there is no entry for
        ''' Otros.
        ''' </summary>
        Friend strTiposIva() = {"General", "Reducido", "SuperReducido"}
        ''' <summary>
        ''' Wait form shown while exporting; it is created on the background thread started by
        ''' ComenzarMarquesinaExportarFacturaE, and terminarMarquesinaExportarFacturaE closes it
        ''' through this reference.
        ''' </summary>
        Private MarquesinaExportarFacturaE As FrmEsperaExportarFacturaE
        ''' <summary>
        ''' In-memory invoice XML. Constructors set it to the document they loaded,
        ''' RegistroDocumento replaces it with a new document built from the modFactura template,
        ''' and ModificarRegistroIva reloads it from m_RutaXML when it is empty.
        ''' </summary>
        Friend xmlFactura As XmlDocument
        ''' <summary>
        ''' Settlement period of the invoice; crearRutaDocumento fills it through its ByRef
        ''' parameter during RegistroDocumento, and Registrar and ModificarRegistroIva read it
        ''' afterwards (ModificarRegistroIva creates one when it is still Nothing).
        ''' </summary>
        Friend oPeriodoLiq As CPeriodoLiquidacion
#End Region

#Region "Propiedades"
        ''' <summary>
        ''' True when the path passed to a loading constructor contains "?" or when
        ''' GestionPeriodosCerrados is non-zero; EsFacturaCerrada returns it unchanged.
        ''' </summary>
        Friend bFacturaFirmada As Boolean
        ''' <summary>
        ''' Every data item of the invoice. All constructors except the one taking a signature node
        ''' create or receive it and make Me its Factura, and AsignarDatos projects it into the
        ''' typed fields that follow.
        ''' </summary>
        Friend m_Datos As ColDatosFactura

        ''' <summary>
        ''' Indica si la factura está firmada por el responsable de la cuenta de explotación
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property EsFacturaCerrada() As Boolean
            Get
                Return bFacturaFirmada
            End Get
        End Property

        ''' <summary>
        ''' The C_ constants are XML element names that are used both to read saved invoices and to
        ''' write new ones, so renaming one stops earlier files from being read back.
        ''' </summary>
        Friend Const C_NUMERO_FACTURA As String = "NUMEROFACTURA"
        Private m_NumeroFactura As String = ""
        Public ReadOnly Property NumeroFactura() As String
            Get
                Return m_NumeroFactura
            End Get
        End Property

        ''' <summary>
        ''' Invoice number as it was read from the XML; once bFacturaReCargada is set, AsignarDatos
        ''' compares the current Numero item with it to decide whether the PDF must be moved.
        ''' </summary>
        Private m_NumeroFacturaRec As String = ""
        ''' <summary>
        ''' Reset to False at the start of each AsignarDatos and set when the number, period, Clase
        ''' Doc or Ejercicio differs from the loaded value, or when ModificarDatos receives a new
        ''' number; RegistroDocumento runs its indFacturas.xml duplicate check only when this flag
        ''' or bCambiarPeriodo is True.
        ''' </summary>
        Private bTrasladoPDF As Boolean
        ''' <summary>
        ''' Set at the end of the loading constructors and by RegistrarModificaciones. It switches
        ''' on change detection in AsignarDatos and makes cambioPeriodo remove the invoice from the
        ''' period it was loaded from rather than from the current one.
        ''' </summary>
        Private bFacturaReCargada As Boolean

        ''' <summary>
        ''' Parsed from CABECERA/VERIFICADA when that element exists; Boolean.TryParse leaves it
        ''' False for text other than "True"/"False". Closure loads and the XmlNode constructor
        ''' force it to True.
        ''' </summary>
        Friend Verificada As Boolean

        ''' <summary>
        ''' Element name for the order number; ExportarXML writes it only when NumeroPedido is not
        ''' empty.
        ''' </summary>
        Friend Const C_NUMERO_PEDIDO As String = "NUMEROPEDIDO"
        Private m_NumeroPedido As String = ""
        Public ReadOnly Property NumeroPedido() As String
            Get
                Return m_NumeroPedido
            End Get
        End Property

        Friend Const C_NUMERO_ALBARAN As String = "NUMEROALBARAN"
        Private m_NumeroAlbaran As String = ""
        Public ReadOnly Property NumeroAlbaran() As String
            Get
                Return m_NumeroAlbaran
            End Get
        End Property

        Friend Const C_NUMERO_PRESUPUESTO As String = "NUMEROPRESUPUESTO"
        Private m_NumeroPresupuesto As String = ""
        Public ReadOnly Property NumeroPresupuesto() As String
            Get
                Return m_NumeroPresupuesto
            End Get
        End Property

        ''' <summary>
        ''' Element name for the IVA register number; RegistroDocumento and ModificarRegistroIva
        ''' write m_NumeroRegistroIVA into //FACTURA/NUMERO_REGISTRO_IVA of the invoice XML.
        ''' </summary>
        Friend Const C_NUMERO_REGISTRO_IVA As String = "NUMERO_REGISTRO_IVA"

        Private m_NumeroRegistroIVA As String = ""
        Private m_NumeroRegistroIVARec As String = ""
        ''' <summary>
        ''' Clase Doc and Ejercicio texts as loaded, trimmed; CrearDatoFactura stores them only when
        ''' IntegracionSap is EIntegracionSap.Sap, and AsignarDatos compares the current values with
        ''' them to set bTrasladoPDF.
        ''' </summary>
        Private m_ClaseDocRec As String = ""
        Private m_EjercicioRec As String = ""
        Public ReadOnly Property NumeroRegistroIVA() As String
            Get
                Return m_NumeroRegistroIVA
            End Get
        End Property

        ''' <summary>
        ''' The XML element holds "year-month"; the constructors split it on "-" and keep the period
        ''' as "month,year". The Integer conversion drops leading zeros, so a month written as "03"
        ''' is stored as 3.
        ''' </summary>
        Friend Const C_PERIODO As String = "PERIODO"
        ''' <summary>
        ''' Current period as "month,year". RegistroDocumento writes it back, and Registrar splits
        ''' it on "," into month (index 0) and year (index 1).
        ''' </summary>
        Private m_PeriodoLiquidacion As String = ""
        ''' <summary>
        ''' Period as loaded, in the same "month,year" form; AsignarDatos and
        ''' RegistrarModificaciones compare against it, and after a reload cambioPeriodo uses it to
        ''' find the index entry to remove.
        ''' </summary>
        Private m_PeriodoLiquidacionRec As String = ""
        Public ReadOnly Property PeriodoLiquidacion() As String
            Get
                Return m_PeriodoLiquidacion
            End Get
        End Property

        ''' <summary>
        ''' ORDEN_RECEPCION names the reception order number, which also names the lock file used by
        ''' CambiarDatos and CambiarRegistroIVA and identifies the invoice in the period index.
        ''' </summary>
        Friend Const C_ORDEN_RECEPCION As String = "ORDEN_RECEPCION"
        Private m_NumOrden As String = ""
        Public ReadOnly Property NumOrden() As String
            Get
                Return m_NumOrden
            End Get
        End Property

        ''' <summary>
        ''' Supplier resolved from the emitter NIF by ProveedorPorNif in the loading constructors;
        ''' cambioPeriodo replaces it when a different supplier is chosen.
        ''' </summary>
        Friend m_Proveedor As CProveedor
        Public ReadOnly Property Proveedor() As CProveedor
            Get
                Return m_Proveedor
            End Get
        End Property

        ''' <summary>
        ''' Receiving account resolved by CuentaExplotacionPorNif; its period folders decide where
        ''' RegistroDocumento stores the PDF.
        ''' </summary>
        Friend m_CuentaExplotacion As CCuentaExplotacion
        Public ReadOnly Property CuentaExplotacion() As CCuentaExplotacion
            Get
                Return m_CuentaExplotacion
            End Get
        End Property

        ''' <summary>
        ''' Name of the administrative centre, filled by AsignarDatos from either a plain string or
        ''' an Item wrapping a CCentro.
        ''' </summary>
        Private m_CentroAdministrativo As String = ""
        Private m_OCRCentroAdministrativo As String = ""
        Public ReadOnly Property CentroAdministrativo() As String
            Get
                Return m_CentroAdministrativo
            End Get
        End Property

        Friend Const C_TOTAL As String = "TOTAL"
        ''' <summary>
        ''' Double.MaxValue marks "never assigned". The property turns it into 0, while ExportarXML
        ''' tests the raw field against Double.MaxValue, so an unset value and an explicit 0 read
        ''' the same through the property but differ in export.
        ''' </summary>
        Private m_Total As Double = Double.MaxValue
        Public ReadOnly Property Total() As Double
            Get
                If m_Total = Double.MaxValue Then
                    Return 0
                End If
                Return m_Total
            End Get
        End Property

        Friend Const C_FECHA As String = "FECHA"
        ''' <summary>
        ''' Left at the Date default until AsignarDatos assigns it; Registrar and RegistroDocumento
        ''' treat Fecha = Nothing as a missing date and refuse to register.
        ''' </summary>
        Private m_Fecha As Date
        Public ReadOnly Property Fecha() As Date
            Get
                Return m_Fecha
            End Get
        End Property

        ''' <summary>
        ''' Names used inside REGISTROIVA and LINEADETALLE elements. Several repeat header names
        ''' (C_ImporteIVA equals C_IMPORTE_IVA, C_FechaConcepto equals C_FECHA, CImporteTotal equals
        ''' C_TOTAL), so detail lookups use SelectSingleNode relative to the line node rather than
        ''' "//" paths.
        ''' </summary>
        Friend Const C_REGISTRO_IVA As String = "REGISTROIVA"
        Friend Const C_TIPO_IVA As String = "TIPOIVA"
        Friend Const C_BASE_IMPONIBLE As String = "BASEIMPONIBLE"
        Friend Const C_IMPORTE_IVA As String = "IMPORTEIVA"
        Friend Const C_LINEADETALLE As String = "LINEADETALLE"
        Friend Const C_CodigoProducto As String = "CODIGOPRODUCTO"
        Friend Const C_FechaConcepto As String = "FECHA"
        Friend Const C_Descripcion As String = "DESCRIPCION"
        Friend Const C_Cantidad As String = "CANTIDAD"
        Friend Const C_Unidades As String = "UNIDADES"
        Friend Const C_ImporteIVA As String = "IMPORTEIVA"
        Friend Const C_ImporteUnitario As String = "IMPORTEUNITARIO"
        Friend Const CImporteTotal As String = "TOTAL"

        ''' <summary>
        ''' One CRegistroIva per IVA rate. AsignarDatos fills it through BuscarRegistroIVA, while
        ''' the five-argument constructor and ModificarDatos may replace it as a whole and then set
        ''' bNoCambiarRegistrosIVA.
        ''' </summary>
        Private m_RegistrosIva As New ColRegistrosIVA
        Public ReadOnly Property RegistrosIva() As ColRegistrosIVA
            Get
                Return m_RegistrosIva
            End Get
        End Property
        ''' <summary>
        ''' Detail lines; CrearDatoFactura appends lines read from LINEADETALLE elements, and
        ''' AsignarDatos replaces the whole collection from the LineasDetalle item's controls.
        ''' </summary>
        Private m_ColLineasDetalle As New ColLineasDetalle
        Public ReadOnly Property ColLineasDetalle() As ColLineasDetalle
            Get
                Return m_ColLineasDetalle
            End Get
        End Property

        Friend Const C_BASE_EXENTA As String = "BASEEXENTA"
        ''' <summary>
        ''' Same Double.MaxValue sentinel as m_Total; the property returns 0 while ExportarXML omits
        ''' BASEEXENTA while the field is still unset.
        ''' </summary>
        Private m_BaseExenta As Double = Double.MaxValue
        Public ReadOnly Property BaseExenta() As Double
            Get
                If m_BaseExenta = Double.MaxValue Then
                    Return 0
                End If
                Return m_BaseExenta
            End Get
        End Property

        Friend Const C_SUPLIDOS As String = "SUPLIDOS"
        ''' <summary>
        ''' Suplidos, retention percentage and retention below follow the same sentinel rule: the
        ''' property reads 0 when unset and ExportarXML skips the element.
        ''' </summary>
        Private m_Suplidos As Double = Double.MaxValue
        Public ReadOnly Property Suplidos() As Double
            Get
                If m_Suplidos = Double.MaxValue Then
                    Return 0
                End If
                Return m_Suplidos
            End Get
        End Property

        Friend Const C_PORCENTAJE_RETENCION As String = "PORCENTAJERETENCION"
        Private m_PorcentajeRetencion As Double = Double.MaxValue
        Public ReadOnly Property PorcentajeRetencion() As Double
            Get
                If m_PorcentajeRetencion = Double.MaxValue Then
                    Return 0
                End If
                Return m_PorcentajeRetencion
            End Get
        End Property

        Friend Const C_RETENCION As String = "RETENCION"
        Private m_Retencion As Double = Double.MaxValue
        Public ReadOnly Property Retencion() As Double
            Get
                If m_Retencion = Double.MaxValue Then
                    Return 0
                End If
                Return m_Retencion
            End Get
        End Property

        Friend Const C_CONCEPTOS As String = "CONCEPTOS"
        Private m_Conceptos As String = ""
        Public ReadOnly Property Conceptos() As String
            Get
                Return m_Conceptos
            End Get
        End Property

        Friend Const C_CCC As String = "CCC"
        Private m_CCC As String = ""
        Public ReadOnly Property CCC() As String
            Get
                Return m_CCC
            End Get
        End Property

        Friend Const C_VENCIMIENTO As String = "VENCIMIENTO"
        ''' <summary>
        ''' Due date; ExportarXML writes VENCIMIENTO only when it is greater than the Date default,
        ''' and the e-invoice export copies it into the factoring block.
        ''' </summary>
        Private m_Vencimiento As Date
        Public ReadOnly Property Vencimiento() As Date
            Get
                Return m_Vencimiento
            End Get
        End Property

        Friend Const C_FORMA_PAGO As String = "FORMAPAGO"
        Private m_FormaPago As String = ""
        Public ReadOnly Property FormaPago() As String
            Get
                Return m_FormaPago
            End Get
        End Property

        Private m_TipoDocumento As CTipoDocumento
        Public ReadOnly Property TipoDocumento() As CTipoDocumento
            Get
                Return m_TipoDocumento
            End Get
        End Property

        ''' <summary>
        ''' Name of the element holding the signed PDF's file name; the loaders combine it with the
        ''' folder of the XML file, or with NoProcesadas for the node constructor.
        ''' </summary>
        Dim C_PDF_FIRMADO = "PDF_FIRMADO"
        ''' <summary>
        ''' Full path of the registered document (the PDF, or the moved TIFF for other types); every
        ''' export refuses to run unless this file exists.
        ''' </summary>
        Dim m_RutaDocumento As String = ""
        ''' <summary>
        ''' PDF file name chosen in RegistroDocumento. In EIntegracionSap.Sap mode a name that is
        ''' already set is kept, so a later registration reuses it; otherwise it is rebuilt from
        ''' NumeroFactura every time.
        ''' </summary>
        Private NombrePDF As String

        ''' <summary>
        ''' Exposes m_Datos itself, not a copy; callers edit the invoice data through it and must
        ''' call AsignarDatos before the typed properties reflect the change.
        ''' </summary>
        Public ReadOnly Property Datos() As ColDatosFactura
            Get
                Return m_Datos
            End Get
        End Property
        Public ReadOnly Property RutaDocumento() As String
            Get
                Return m_RutaDocumento
            End Get
        End Property

        ''' <summary>
        ''' Path of the per-invoice XML. The loaders derive it with M_Utilidades.RutaXML, and
        ''' RegistroDocumento gives it a new timestamp-based name in the destination folder.
        ''' </summary>
        Private m_RutaXML As String

        ''' <summary>
        ''' When True, AsignarDatos no longer writes Base_Imponible and Impuesto items into
        ''' m_RegistrosIva, so a collection supplied by a constructor or by ModificarDatos is kept
        ''' as given.
        ''' </summary>
        Private bNoCambiarRegistrosIVA As Boolean
        Friend bModificada As Boolean
#End Region

#Region " Constructores "
        ''' <summary>
        ''' Only stores the three references; m_Datos stays Nothing until one of the overloads below
        ''' assigns it.
        ''' </summary>
        Private Sub New(ByVal cuentaexplotacion As CCuentaExplotacion, proveedor As CProveedor, tipodoc As CTipoDocumento)
            m_CuentaExplotacion = cuentaexplotacion
            m_Proveedor = proveedor
            m_TipoDocumento = tipodoc
        End Sub

        ''' <summary>
        ''' Sets ColDatos.Factura to this instance so the items can reach their invoice;
        ''' RegistroDocumento later reads the document type through m_Datos.Factura.
        ''' </summary>
        Friend Sub New(ByVal cuentaexplotacion As CCuentaExplotacion, proveedor As CProveedor, tipodoc As CTipoDocumento, ColDatos As ColDatosFactura)
            Me.New(cuentaexplotacion, proveedor, tipodoc)
            m_Datos = ColDatos
            m_Datos.Factura = Me

        End Sub

        ''' <summary>
        ''' Passing Nothing keeps the default empty collection, and AsignarDatos then rebuilds the
        ''' records from the Base_Imponible and Impuesto items.
        ''' </summary>
        Friend Sub New(ByVal CuentaExplotacion As CCuentaExplotacion, proveedor As CProveedor, tipodoc As CTipoDocumento, colDatos As ColDatosFactura, colRegIVA As ColRegistrosIVA)
            Me.New(CuentaExplotacion, proveedor, tipodoc, colDatos)
            If Not colRegIVA Is Nothing Then
                bNoCambiarRegistrosIVA = True
                m_RegistrosIva = colRegIVA
            End If
        End Sub
        ''' <summary>
        ''' The given collection replaces the default one as is; passing Nothing leaves
        ''' m_ColLineasDetalle as Nothing.
        ''' </summary>
        Friend Sub New(ByVal cuentaexplotacion As CCuentaExplotacion, proveedor As CProveedor, tipodoc As CTipoDocumento, ColDatos As ColDatosFactura, ByVal ColLineasDetalle As ColLineasDetalle)
            Me.New(cuentaexplotacion, proveedor, tipodoc, ColDatos)
            Me.m_ColLineasDetalle = ColLineasDetalle
        End Sub

        ''' <summary>
        ''' Loads a per-invoice XML file: it resolves account and supplier by NIF, reads the period
        ''' and the verified flag from CABECERA, adds Fecha and Numero, hands every other FACTURA
        ''' child to CrearDatoFactura, then runs AsignarDatos and links the referenced item pairs.
        ''' </summary>
        Friend Sub New(ByVal rutaXML As String)

            Dim nodoXml As New XmlDocument

            ' A "?" in the given path marks the invoice as signed; the same raw string is passed
            ' to M_Utilidades.RutaXML and to ObtenerFacturaXML.
            bFacturaFirmada = rutaXML.Contains("?")
            m_Datos = New ColDatosFactura(Me)
            m_RutaXML = M_Utilidades.RutaXML(rutaXML)

            nodoXml.LoadXml(ObtenerFacturaXML(rutaXML))
            xmlFactura = nodoXml
            ' Shared document-type cache, filled once by whichever constructor runs first and
            ' reused afterwards.
            If CUserFact.m_TiposDocumentos Is Nothing Then CUserFact.m_TiposDocumentos = ObtenerTiposDocumentos(False)
            m_TipoDocumento = CUserFact.m_TiposDocumentos.item("Factura Certificada")

            ' A missing RECEPTOR or emitter NIF makes InnerText throw outside any Try, so the
            ' constructor fails rather than producing an invoice with no account or supplier.
            m_CuentaExplotacion = CuentaExplotacionPorNif(nodoXml.DocumentElement.SelectSingleNode("//CABECERA/RECEPTOR").InnerText, True)
            m_Proveedor = ProveedorPorNif(nodoXml.DocumentElement.SelectSingleNode("//FACTURA/EMISOR/NIF").InnerText)

            Dim nodo As XmlNode = nodoXml.DocumentElement.SelectSingleNode("//CABECERA")

            ' A missing PERIODO only skips the period; a missing VERIFICADA throws here after the
            ' period has been added, the exception is logged and Verificada stays False.
            Try
                If Not nodo.Item(C_PERIODO) Is Nothing Then
                    ' Index 0 of the "-" split is the year and index 1 the month; the item and
                    ' both period fields are then stored as "month,year".
                    Dim an As Integer = CType(nodo.Item(C_PERIODO).InnerText.Split("-")(0), Integer)
                    Dim mes As Integer = CType(nodo.Item(C_PERIODO).InnerText.Split("-")(1), Integer)
                    m_Datos.Add(CDatoFactura.ETipoDato.PeriodoLiquidacion, AsignarTipoIntroduccion(nodo.Item(C_PERIODO)), mes & "," & an)
                    m_PeriodoLiquidacion = mes & "," & an
                    m_PeriodoLiquidacionRec = mes & "," & an
                End If
                Boolean.TryParse(nodo.Item("VERIFICADA").InnerText, Verificada)
            Catch ex As Exception
                Log(ex)
            End Try

            ' Read once here; the loop below overwrites it with the same element's text when it
            ' meets ORDEN_RECEPCION.
            m_NumOrden = nodoXml.DocumentElement.SelectSingleNode("//FACTURA/ORDEN_RECEPCION").InnerText

            Dim nodoCabecera As XmlNode = nodoXml.DocumentElement.SelectSingleNode("//FACTURA")

            ' Fecha and Numero are added before the child loop because CrearDatoFactura looks up
            ' IVA rates by the invoice date; the loop skips both names so they are not added
            ' twice.
            m_Datos.Add(CDatoFactura.ETipoDato.Fecha, AsignarTipoIntroduccion(nodoCabecera.Item(C_FECHA)), nodoCabecera.Item(C_FECHA).InnerText)
            m_Datos.Add(CDatoFactura.ETipoDato.Numero, AsignarTipoIntroduccion(nodoCabecera.Item(C_NUMERO_FACTURA)), nodoCabecera.Item(C_NUMERO_FACTURA).InnerText)
            m_NumeroFacturaRec = nodoCabecera.Item(C_NUMERO_FACTURA).InnerText
            Try
                ' Names of non-element nodes such as "#text", "#comment" or "#whitespace" contain
                ' '#', so the test keeps only element children.
                For Each nodoDatoFact As XmlNode In nodoCabecera.ChildNodes
                    If Not nodoDatoFact.LocalName.Contains("#"c) Then
                        If nodoDatoFact.Name = C_ORDEN_RECEPCION Then
                            m_NumOrden = nodoDatoFact.InnerText
                        ElseIf nodoDatoFact.Name = C_PDF_FIRMADO Then
                            m_RutaDocumento = Path.Combine(Path.GetDirectoryName(M_Utilidades.RutaXML(rutaXML)), nodoDatoFact.InnerText)
                        ElseIf nodoDatoFact.Name <> "SHA1_PDF" AndAlso nodoDatoFact.Name <> "EMISOR" AndAlso nodoDatoFact.Name <> C_FECHA AndAlso nodoDatoFact.Name <> C_NUMERO_FACTURA Then
                            CrearDatoFactura(nodoDatoFact)
                        End If
                    End If
                Next
                ' Runs before bFacturaReCargada is set, so this first projection detects no
                ' changes and leaves bTrasladoPDF False.
                AsignarDatos()
                ' Links each item that has no reference yet (refDato = -1) and whose type names a
                ' referenced type (TipoDatoRef <> -1) to the first other item of that type. The
                ' match needs the same IVA rate, or both items without one, and both sides are
                ' linked to each other.
                For Each DatFac As CDatoFactura In m_Datos
                    If DatFac.refDato = -1 AndAlso DatFac.Tipo.TipoDatoRef <> -1 Then
                        For Each ValFac As CDatoFactura In m_Datos
                            ' AndAlso binds tighter than OrElse, so the bracket reads: both items
                            ' have no IVA rate, or their rates have the same Tipo.
                            If ValFac IsNot DatFac AndAlso ValFac.Tipo.idTipoDato = DatFac.Tipo.TipoDatoRef AndAlso (DatFac.TipoIva Is Nothing AndAlso ValFac.TipoIva Is Nothing OrElse DatFac.TipoIva.Tipo = ValFac.TipoIva.Tipo) Then
                                DatFac.AsignarDatoRef(ValFac)
                                ValFac.AsignarDatoRef(DatFac)
                                Exit For
                            End If
                        Next
                    End If
                Next
                ' From here on AsignarDatos compares against the loaded values, so any later edit
                ' to the number or period can flag a PDF move.
                bFacturaReCargada = True
            Catch ex As Exception
                Log(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Public loader whose behaviour depends on GestionPeriodosCerrados. With 0 it reads a
        ''' per-invoice XML like the Friend constructor; otherwise the file is a CIERRE document or
        ''' a FACTURAS aggregate, from which numeroFactura picks one invoice.
        ''' </summary>
        Public Sub New(rutaXML As String, Optional tipoDoc As String = Nothing, Optional numeroFactura As String = Nothing)
            Dim nodoXml As New XmlDocument
            If CUserFact.m_Configuracion.GestionPeriodosCerrados = 0 Then
                bFacturaFirmada = rutaXML.Contains("?")
            Else
                ' With closed-period management active, anything loaded this way is treated as
                ' signed.
                bFacturaFirmada = True
            End If


            m_Datos = New ColDatosFactura(Me)
            m_RutaXML = M_Utilidades.RutaXML(rutaXML)
            nodoXml.LoadXml(ObtenerFacturaXML(rutaXML))
            xmlFactura = nodoXml
            If CUserFact.m_TiposDocumentos Is Nothing Then CUserFact.m_TiposDocumentos = ObtenerTiposDocumentos(False)

            If Not IsNothing(tipoDoc) Then
                m_TipoDocumento = CUserFact.m_TiposDocumentos.item(tipoDoc)
            Else
                ' Without an explicit tipoDoc the cached "Factura Certificada" type is used, as in
                ' the Friend constructor.
                m_TipoDocumento = CUserFact.m_TiposDocumentos.item("Factura Certificada")
            End If

            If CUserFact.m_Configuracion.GestionPeriodosCerrados = 0 Then
                m_CuentaExplotacion = CuentaExplotacionPorNif(nodoXml.DocumentElement.SelectSingleNode("//CABECERA/RECEPTOR").InnerText, True)
                m_Proveedor = ProveedorPorNif(nodoXml.DocumentElement.SelectSingleNode("//FACTURA/EMISOR/NIF").InnerText)
            Else

                ' A root named FACTURAS means an aggregate file whose FACTURA elements keep their
                ' data in attributes; any other root is a closure document with
                ' CIERRE/RECEPTOR/NIF.
                If nodoXml.DocumentElement.Name <> "FACTURAS" Then
                    m_CuentaExplotacion = CuentaExplotacionPorNif(nodoXml.DocumentElement.SelectSingleNode("//CIERRE/RECEPTOR/NIF").InnerText, True)
                    m_Proveedor = ProveedorPorNif(nodoXml.DocumentElement.SelectSingleNode("//FACTURA/EMISOR/NIF").InnerText)
                Else
                    ' Selects the FACTURA whose numerofactura attribute equals the requested
                    ' number and takes the nif attributes of its CUENTAEXPLOTACION and PROVEEDOR
                    ' children.
                    m_CuentaExplotacion = CuentaExplotacionPorNif(nodoXml.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@numerofactura='" & numeroFactura & "']/CUENTAEXPLOTACION/@nif").Value, True)
                    m_Proveedor = ProveedorPorNif(nodoXml.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@numerofactura='" & numeroFactura & "']/PROVEEDOR/@nif").Value)
                End If
            End If
            ' In this branch the constructor does not call AsignarDatos or link pairs, and
            ' bFacturaReCargada stays False, so the typed properties keep their defaults until a
            ' caller runs AsignarDatos.
            If CUserFact.m_Configuracion.GestionPeriodosCerrados = 0 Then
                Dim nodoCabecera As XmlNode = nodoXml.DocumentElement.SelectSingleNode("//CABECERA")
                Try
                    If Not nodoCabecera.Item(C_PERIODO) Is Nothing Then
                        Dim an As Integer = CType(nodoCabecera.Item(C_PERIODO).InnerText.Split("-")(0), Integer)
                        Dim mes As Integer = CType(nodoCabecera.Item(C_PERIODO).InnerText.Split("-")(1), Integer)
                        m_Datos.Add(CDatoFactura.ETipoDato.PeriodoLiquidacion, AsignarTipoIntroduccion(nodoCabecera.Item(C_PERIODO)), mes & "," & an)
                        m_PeriodoLiquidacion = mes & "," & an
                        m_PeriodoLiquidacionRec = mes & "," & an
                    End If
                    Boolean.TryParse(nodoCabecera.Item("VERIFICADA").InnerText, Verificada)

                    Dim nodoCabeceraFactura As XmlNode = nodoXml.DocumentElement.SelectSingleNode("//FACTURA")

                    m_Datos.Add(CDatoFactura.ETipoDato.Fecha, AsignarTipoIntroduccion(nodoCabeceraFactura.Item(C_FECHA)), nodoCabeceraFactura.Item(C_FECHA).InnerText)
                    m_Datos.Add(CDatoFactura.ETipoDato.Numero, AsignarTipoIntroduccion(nodoCabeceraFactura.Item(C_NUMERO_FACTURA)), nodoCabeceraFactura.Item(C_NUMERO_FACTURA).InnerText)
                    m_NumeroFacturaRec = nodoCabeceraFactura.Item(C_NUMERO_FACTURA).InnerText
                    Try

                        ' Same child filtering as the Friend constructor: elements only, with
                        ' ORDEN_RECEPCION and PDF_FIRMADO captured directly and the remaining
                        ' names turned into data items.
                        For Each nodoCert As XmlNode In nodoCabeceraFactura.ChildNodes
                            If Not nodoCert.LocalName.Contains("#"c) Then
                                If nodoCert.Name = C_ORDEN_RECEPCION Then
                                    m_NumOrden = nodoCert.InnerText
                                ElseIf nodoCert.Name = C_PDF_FIRMADO Then
                                    m_RutaDocumento = Path.Combine(Path.GetDirectoryName(M_Utilidades.RutaXML(rutaXML)), nodoCert.InnerText)
                                ElseIf nodoCert.Name <> "SHA1_PDF" AndAlso nodoCert.Name <> "EMISOR" AndAlso nodoCert.Name <> C_FECHA AndAlso nodoCert.Name <> C_NUMERO_FACTURA Then
                                    CrearDatoFactura(nodoCert)
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        Log(ex)
                    End Try

                Catch ex As Exception
                    Log(ex)
                End Try

            Else
                If nodoXml.DocumentElement.Name <> "FACTURAS" Then
                    Try
                        ' The period is the name of the folder that holds the file: for a path
                        ' ending in \P\file.xml it is P, which must read as "year-month" for the
                        ' split below.
                        Dim rutaArchivo() As String = rutaXML.Split("\")
                        Dim periodo As String = rutaArchivo(rutaArchivo.Length - 2)


                        Dim nodoCierre As XmlNode = nodoXml.DocumentElement.SelectSingleNode("//CIERRE")
                        ' Writes the period into the loaded document as both a CIERRE attribute
                        ' and a CIERRE/PERIODO element, so AsignarTipoIntroduccion can be handed
                        ' the PERIODO node; nothing is saved to disk here.
                        nodoXml.DocumentElement.SelectSingleNode("//CIERRE").Attributes.Append(nodoXml.CreateAttribute(C_PERIODO))
                        nodoXml.DocumentElement.SelectSingleNode("//CIERRE").Attributes.Item(C_PERIODO).Value = periodo
                        nodoXml.DocumentElement.SelectSingleNode("//CIERRE").AppendChild(nodoXml.CreateElement(C_PERIODO))
                        nodoXml.DocumentElement.SelectSingleNode("//CIERRE/PERIODO").InnerText = periodo

                        nodoCierre = nodoXml.DocumentElement.SelectSingleNode("//CIERRE")


                        bFacturaFirmada = True
                        Dim an As Integer = CType(periodo.Split("-")(0), Integer)
                        Dim mes As Integer = CType(periodo.Split("-")(1), Integer)
                        m_Datos.Add(CDatoFactura.ETipoDato.PeriodoLiquidacion, AsignarTipoIntroduccion(nodoXml.DocumentElement.SelectSingleNode("//CIERRE/PERIODO")), mes & "," & an)
                        m_PeriodoLiquidacion = mes & "," & an
                        m_PeriodoLiquidacionRec = mes & "," & an
                        Verificada = True
                    Catch ex As Exception
                        Log(ex)
                    End Try
                    Dim nodoCabecera As XmlNode = nodoXml.DocumentElement.SelectSingleNode("//FACTURA")
                    If CUserFact.m_Configuracion.GestionPeriodosCerrados = 0 Then
                        m_NumOrden = nodoXml.DocumentElement.SelectSingleNode("//FACTURA/ORDEN_RECEPCION").InnerText
                    Else
                        ' Picks the FACTURA whose NUMEROFACTURA text equals the requested number
                        ' and works on that parent element from here on.
                        nodoCabecera = nodoXml.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA/NUMEROFACTURA[text()='" & numeroFactura & "']").ParentNode()
                        m_NumOrden = nodoCabecera.SelectSingleNode("//FACTURA/ORDEN_RECEPCION").InnerText

                        ' Adds tipointroduccion = 3 to FECHA and NUMEROFACTURA in memory, so
                        ' AsignarTipoIntroduccion returns ETipoIntroduccion value 3 for both items
                        ' below.
                        nodoCabecera("FECHA").Attributes.Append(nodoXml.CreateAttribute("tipointroduccion"))
                        nodoCabecera("FECHA").Attributes("tipointroduccion").Value = "3"

                        nodoCabecera(C_NUMERO_FACTURA).Attributes.Append(nodoXml.CreateAttribute("tipointroduccion"))
                        nodoCabecera(C_NUMERO_FACTURA).Attributes("tipointroduccion").Value = "3"
                    End If

                    m_Datos.Add(CDatoFactura.ETipoDato.Fecha, AsignarTipoIntroduccion(nodoCabecera.Item("FECHA")), nodoCabecera.Item("FECHA").InnerText)

                    ' The closure format carries the total as a TOTAL child of the invoice, so it
                    ' is added here as an Automatico item.
                    m_Datos.Add(CDatoFactura.ETipoDato.Total, CDatoFactura.ETipoIntroduccion.Automatico, nodoCabecera.SelectSingleNode("TOTAL").InnerText)
                    m_Datos.Add(CDatoFactura.ETipoDato.Numero, AsignarTipoIntroduccion(nodoCabecera.Item(C_NUMERO_FACTURA)), nodoCabecera.Item(C_NUMERO_FACTURA).InnerText)

                    Dim nodosRegistro, tipoBase, tipoIva
                    nodosRegistro = nodoCabecera.SelectNodes("REGISTROSIVA/REGISTROIVA")
                    tipoBase = nodoCabecera.SelectSingleNode("REGISTROSIVA/REGISTROIVA/TIPOIVA").InnerText

                    ' "General" is the fallback rate when no configured rate matches the record's
                    ' TIPOIVA text.
                    Dim tipoIvaCtrl = CUserFact.m_Configuracion.TiposIVA.Item("General")

                    For Each nodo As XmlNode In nodosRegistro
                        tipoIva = nodo.Item(C_TIPO_IVA).InnerText
                        ' Exit For leaves only the inner loop, so the outer loop goes on scanning
                        ' and the last matching rate across all ColTiposIVA collections is the one
                        ' kept.
                        For Each vTipo As ColTiposIVA In CUserFact.ColTiposIVA
                            For Each vtip As CTipoIva In vTipo
                                Try
                                    ' The rate's value at the invoice date is compared with the
                                    ' record's text; a candidate that throws (for instance one
                                    ' with no value for that date) is skipped by the empty Catch.
                                    If vtip.Valor(CDate(Datos.Item(CDatoFactura.ETipoDato.Fecha).Valor)) = tipoIva Then
                                        tipoIvaCtrl = vtip
                                        Exit For
                                    End If
                                Catch
                                End Try
                            Next
                        Next
                        ' Each REGISTROIVA becomes a Base_Imponible and an Impuesto item tied to
                        ' the chosen rate; AsignarDatos later merges both into one CRegistroIva.
                        m_Datos.Add(CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Base_Imponible), CDatoFactura.ETipoIntroduccion.Automatico, tipoIvaCtrl, Nothing, nodo.SelectSingleNode("BASEIMPONIBLE").InnerText)
                        m_Datos.Add(CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Impuesto), CDatoFactura.ETipoIntroduccion.Automatico, tipoIvaCtrl, Nothing, nodo.SelectSingleNode("IMPORTEIVA").InnerText)
                    Next

                    Try

                        For Each nodoExp As XmlNode In nodoCabecera.ChildNodes
                            If Not nodoExp.LocalName.Contains("#"c) Then
                                If nodoExp.Name = C_ORDEN_RECEPCION Then
                                    m_NumOrden = nodoExp.InnerText
                                ElseIf nodoExp.Name = C_PDF_FIRMADO Then
                                    m_RutaDocumento = Path.Combine(Path.GetDirectoryName(M_Utilidades.RutaXML(rutaXML)), nodoExp.InnerText)
                                ElseIf nodoExp.Name <> "SHA1_PDF" AndAlso nodoExp.Name <> "EMISOR" AndAlso nodoExp.Name <> "REGISTROSIVA" AndAlso nodoExp.Name <> C_FECHA AndAlso nodoExp.Name <> C_NUMERO_FACTURA Then
                                    CrearDatoFactura(nodoExp)
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        Log(ex)
                    End Try
                Else

                    ' The periodo attribute is "year-month": index 1 is the month and index 0 the
                    ' year. Unlike the other paths it is not converted to Integer, so a month
                    ' written "03" stays "03" in the stored "month,year".
                    Dim periodoMes As String = nodoXml.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@numerofactura='" & numeroFactura & "']").Attributes("periodo").Value.Split("-")(1)
                    Dim periodoAnyo As String = nodoXml.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@numerofactura='" & numeroFactura & "']").Attributes("periodo").Value.Split("-")(0)
                    m_Datos.Add(CDatoFactura.ETipoDato.PeriodoLiquidacion, CDatoFactura.ETipoIntroduccion.Manual, periodoMes & "," & periodoAnyo)
                    m_PeriodoLiquidacion = periodoMes & "," & periodoAnyo
                    m_PeriodoLiquidacionRec = periodoMes & "," & periodoAnyo

                    ' The aggregate format gives the IVA register number as the numeroregistro
                    ' attribute of the FACTURA element.
                    m_Datos.Add(CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.NumeroRegistroIVA), CDatoFactura.ETipoIntroduccion.Automatico, nodoXml.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@numerofactura='" & numeroFactura & "']").Attributes("numeroregistro").Value)

                    Dim tipoBase = nodoXml.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@numerofactura='" & numeroFactura & "']/REGISTROSIVA/REGISTROIVA/@tipo").Value
                    Dim tipoIva = CUserFact.m_Configuracion.TiposIVA.Item("General")

                    For Each vTipo As ColTiposIVA In CUserFact.ColTiposIVA
                        For Each vtip As CTipoIva In vTipo
                            Try
                                If vtip.Valor(CDate(Datos.Item(CDatoFactura.ETipoDato.Fecha).Valor)) = tipoBase Then
                                    tipoIva = vtip
                                    Exit For
                                End If
                            Catch
                            End Try
                        Next
                    Next
                    ' Number, date and total come from attributes of the selected FACTURA element,
                    ' all marked Automatico.
                    m_Datos.Add(CDatoFactura.ETipoDato.Numero, CDatoFactura.ETipoIntroduccion.Automatico, numeroFactura)
                    m_Datos.Add(CDatoFactura.ETipoDato.Fecha, CDatoFactura.ETipoIntroduccion.Automatico, nodoXml.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@numerofactura='" & numeroFactura & "']").Attributes("fecha").Value)
                    m_Datos.Add(CDatoFactura.ETipoDato.Total, CDatoFactura.ETipoIntroduccion.Automatico, nodoXml.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@numerofactura='" & numeroFactura & "']").Attributes("total").Value)
                    ' Only the first REGISTROIVA of the invoice is read in this format, through
                    ' its baseimponible and iva attributes.
                    m_Datos.Add(CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Base_Imponible), CDatoFactura.ETipoIntroduccion.Automatico, tipoIva, Nothing, nodoXml.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@numerofactura='" & numeroFactura & "']/REGISTROSIVA/REGISTROIVA/@baseimponible").Value)
                    m_Datos.Add(CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Impuesto), CDatoFactura.ETipoIntroduccion.Automatico, tipoIva, Nothing, nodoXml.DocumentElement.SelectSingleNode("//FACTURAS/FACTURA[@numerofactura='" & numeroFactura & "']/REGISTROSIVA/REGISTROIVA/@iva").Value)


                End If
                ' Shared by both closure-mode forms: project the items, link referenced pairs,
                ' then switch on change tracking.
                AsignarDatos()
                For Each DatFac As CDatoFactura In m_Datos
                    If DatFac.refDato = -1 AndAlso DatFac.Tipo.TipoDatoRef <> -1 Then
                        For Each ValFac As CDatoFactura In m_Datos
                            If ValFac IsNot DatFac AndAlso ValFac.Tipo.idTipoDato = DatFac.Tipo.TipoDatoRef AndAlso (DatFac.TipoIva Is Nothing AndAlso ValFac.TipoIva Is Nothing OrElse DatFac.TipoIva.Tipo = ValFac.TipoIva.Tipo) Then
                                DatFac.AsignarDatoRef(ValFac)
                                ValFac.AsignarDatoRef(DatFac)
                                Exit For
                            End If
                        Next
                    End If
                Next

                bFacturaReCargada = True
            End If

        End Sub

        ''' <summary>
        ''' Builds an invoice from an invoice node already selected by the caller: tipoDoc chooses
        ''' between element-form reading for the three certified types and attribute-form reading
        ''' for the rest, and periodo is "year-month".
        ''' </summary>
        Public Sub New(xmlFact As XmlNode, nodoCabecera As XmlNode, tipoDoc As String, periodo As String)

            Try

                m_Datos = New ColDatosFactura(Me)

                Verificada = True

                ' A new CTipoDocumento is built from the name instead of being taken from the
                ' shared cache.
                m_TipoDocumento = New CTipoDocumento(tipoDoc)
                m_PeriodoLiquidacion = periodo
                ' Reads back the raw text just stored; a Nothing periodo skips this, and text that
                ' cannot be split into two integers throws, is logged, and leaves
                ' m_PeriodoLiquidacion as the raw text.
                If Not PeriodoLiquidacion Is Nothing Then
                    Dim an As Integer = CType(PeriodoLiquidacion.Split("-")(0), Integer)
                    Dim mes As Integer = CType(PeriodoLiquidacion.Split("-")(1), Integer)
                    m_Datos.Add(CDatoFactura.ETipoDato.PeriodoLiquidacion, CDatoFactura.ETipoIntroduccion.Manual, mes & "," & an)
                    m_PeriodoLiquidacion = mes & "," & an
                    m_PeriodoLiquidacionRec = mes & "," & an
                End If

            Catch ex As Exception
                Log(ex)
            End Try

            ' In this branch account and supplier are not resolved, so m_CuentaExplotacion and
            ' m_Proveedor stay Nothing.
            If tipoDoc = "Factura Certificada" Or tipoDoc = "Nota de Gasto Certificada" Or tipoDoc = "Factura Electrónica" Then
                Try
                    m_NumOrden = xmlFact.Item(C_ORDEN_RECEPCION).InnerText
                Catch ex As Exception
                End Try
                Dim nodo As XmlNode = xmlFact
                ' Element form first; if FECHA or NUMEROFACTURA is missing, nodo.Item returns
                ' Nothing and the attribute form in the Catch is used instead.
                Try
                    m_Datos.Add(CDatoFactura.ETipoDato.Fecha, AsignarTipoIntroduccion(nodo.Item(C_FECHA)), nodo.Item(C_FECHA).InnerText)
                    m_Datos.Add(CDatoFactura.ETipoDato.Numero, AsignarTipoIntroduccion(nodo.Item(C_NUMERO_FACTURA)), nodo.Item(C_NUMERO_FACTURA).InnerText)
                    m_NumeroFacturaRec = nodo.Item(C_NUMERO_FACTURA).InnerText
                Catch ex As Exception
                    m_Datos.Add(CDatoFactura.ETipoDato.Fecha, CDatoFactura.ETipoIntroduccion.Manual, nodo.Attributes("fecha").Value)
                    m_Datos.Add(CDatoFactura.ETipoDato.Numero, CDatoFactura.ETipoIntroduccion.Manual, nodo.Attributes("numerofactura").Value)
                    m_Datos.Add(CDatoFactura.ETipoDato.Total, CDatoFactura.ETipoIntroduccion.Manual, nodo.Attributes("total").Value)
                    m_RutaDocumento = nodo.Attributes("pdffirmado").Value

                    m_NumeroFacturaRec = nodo.Attributes("numerofactura").Value
                End Try

                Try
                    For Each nodoType As XmlNode In nodo.ChildNodes

                        If Not nodoType.LocalName.Contains("#"c) Then
                            If nodoType.Name = C_ORDEN_RECEPCION Then
                                m_NumOrden = nodoType.InnerText
                            ElseIf nodoType.Name = C_PDF_FIRMADO Then
                                ' PDF_FIRMADO may hold an absolute path to an existing file or a
                                ' name relative to the NoProcesadas folder.
                                If IO.File.Exists(nodoType.InnerText) Then
                                    m_RutaDocumento = nodoType.InnerText
                                Else
                                    m_RutaDocumento = Path.Combine(CUserFact.m_Configuracion.NoProcesadas, nodoType.InnerText)
                                End If
                            ElseIf nodoType.Name <> "SHA1_PDF" AndAlso nodoType.Name <> "EMISOR" AndAlso nodoType.Name <> C_FECHA AndAlso nodoType.Name <> C_NUMERO_FACTURA Then
                                ' REGISTROSIVA and LINEADETALLE are containers: each child element
                                ' is handed to CrearDatoFactura on its own.
                                If nodoType.Name = "REGISTROSIVA" Then
                                    For Each nodoIva As XmlNode In nodoType
                                        CrearDatoFactura(nodoIva)
                                    Next
                                ElseIf (nodoType.Name = C_LINEADETALLE) Then
                                    For Each nodoIva As XmlNode In nodoType
                                        CrearDatoFactura(nodoIva)
                                    Next
                                Else
                                    CrearDatoFactura(nodoType)
                                End If
                            End If
                        End If
                    Next
                Catch ex As Exception
                    Log(ex)
                End Try

            Else


                Try
                    ' In the attribute form the numeroregistro attribute serves as the reception
                    ' order and is also added below as NumeroRegistroIVA.
                    m_NumOrden = xmlFact.Attributes("numeroregistro").Value
                    Dim nodo As XmlNode = xmlFact
                    m_CuentaExplotacion = CuentaExplotacionPorNif(nodo.Item("CUENTAEXPLOTACION").Attributes("nif").Value, True)
                    m_Proveedor = ProveedorPorNif(nodo.Item("PROVEEDOR").Attributes("nif").Value)

                    ' The FACTURA node's own tipointroduccion attribute is used for every header
                    ' item, so they all share one entry type.
                    m_Datos.Add(CDatoFactura.ETipoDato.Fecha, AsignarTipoIntroduccion(nodo), nodo.Attributes("fecha").Value)
                    m_Datos.Add(CDatoFactura.ETipoDato.Numero, AsignarTipoIntroduccion(nodo), nodo.Attributes("numerofactura").Value)
                    m_Datos.Add(CDatoFactura.ETipoDato.Total, AsignarTipoIntroduccion(nodo), nodo.Attributes("total").Value)
                    m_Datos.Add(CDatoFactura.ETipoDato.NumeroRegistroIVA, AsignarTipoIntroduccion(nodo), nodo.Attributes("numeroregistro").Value)

                    m_Datos.Add(CDatoFactura.ETipoDato.Base_Exenta, AsignarTipoIntroduccion(nodo), nodo.Attributes("baseexenta").Value)

                    m_NumeroFacturaRec = nodo.Attributes("numerofactura").Value

                    m_RutaDocumento = nodo.Attributes("pdffirmado").Value

                    ' Each REGISTROIVA child gives a rate ("tipo") plus iva and baseimponible
                    ' attributes; unlike the other loaders there is no Try here, so an exception
                    ' ends the whole attribute branch and is logged by the Catch below.
                    For Each nodoRegistro As XmlNode In nodo.Item("REGISTROSIVA")
                        Dim tipoIva As CTipoIva = Nothing

                        For Each vTipo As ColTiposIVA In CUserFact.ColTiposIVA
                            For Each vtip As CTipoIva In vTipo
                                If vtip.Valor(CDate(Datos.Item(CDatoFactura.ETipoDato.Fecha).Valor)) = nodoRegistro.Attributes("tipo").Value Then
                                    tipoIva = vtip
                                    Exit For
                                End If
                            Next
                        Next
                        m_Datos.Add(CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Impuesto), AsignarTipoIntroduccion(nodoRegistro), tipoIva, Nothing, nodoRegistro.Attributes("iva").Value)
                        m_Datos.Add(CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Base_Imponible), AsignarTipoIntroduccion(nodoRegistro), tipoIva, Nothing, nodoRegistro.Attributes("baseimponible").Value)
                    Next

                Catch ex As Exception
                    Log(ex)

                End Try

            End If
            ' Runs for both tipoDoc branches, after all items are in m_Datos.
            AsignarDatos()
            For Each DatFac As CDatoFactura In m_Datos
                If DatFac.refDato = -1 AndAlso DatFac.Tipo.TipoDatoRef <> -1 Then
                    For Each ValFac As CDatoFactura In m_Datos
                        If ValFac IsNot DatFac AndAlso ValFac.Tipo.idTipoDato = DatFac.Tipo.TipoDatoRef AndAlso (DatFac.TipoIva Is Nothing AndAlso ValFac.TipoIva Is Nothing OrElse DatFac.TipoIva.Tipo = ValFac.TipoIva.Tipo) Then
                            DatFac.AsignarDatoRef(ValFac)
                            ValFac.AsignarDatoRef(DatFac)
                            Exit For
                        End If
                    Next
                End If
            Next
            bFacturaReCargada = True

        End Sub

        ''' <summary>
        ''' Builds a lightweight invoice from a signature entry: the date-signed, id and user
        ''' attributes go into the date, document path and centre fields. m_Datos stays Nothing, so
        ''' AsignarDatos does nothing for such an instance.
        ''' </summary>
        Public Sub New(nodeXML As XmlNode)
            m_Fecha = CDate(nodeXML.Attributes("date-signed").InnerText)
            m_RutaDocumento = nodeXML.Attributes("id").InnerText
            m_CentroAdministrativo = nodeXML.Attributes("user").InnerText
            Try


            Catch ex As Exception
                Log(ex)
            End Try

        End Sub
#End Region

#Region " Creación dato factura "
        'Añade los datos obtenidos del fichero xml al contener de datos de la factura
        Private Sub CrearDatoFactura(ByVal nodDatoFactura As XmlNode)
            ' Lazily creates the shared data-type collection on first use.
            If CUserFact.m_TiposDatos Is Nothing Then CUserFact.m_TiposDatos = New ColTiposDatos
            Dim tipo As CTipoDato = Nothing
            Dim tipoIva As CTipoIva = Nothing
            Try
                ' REGISTROIVA comes in two shapes: child elements (TIPOIVA, BASEIMPONIBLE,
                ' IMPORTEIVA) or attributes (tipo, baseimponible, iva). If(a, b) returns the
                ' element when it exists and falls back to the attribute.
                If nodDatoFactura.Name = C_REGISTRO_IVA Then
                    For Each vTipo As ColTiposIVA In CUserFact.ColTiposIVA
                        For Each vtip As CTipoIva In vTipo
                            Try
                                ' CDbl parses with the current culture; the writers in this class
                                ' replace "." with "," in rates and amounts, so those files read
                                ' back correctly under a comma-decimal culture.
                                If vtip.Valor(CDate(Datos.Item(CDatoFactura.ETipoDato.Fecha).Valor)) = CDbl(If(nodDatoFactura.SelectSingleNode(C_TIPO_IVA), nodDatoFactura.Attributes("tipo")).InnerText) Then
                                    tipoIva = vtip
                                    Exit For
                                End If
                            Catch ex As Exception

                            End Try
                        Next
                    Next

                    ' A rate that matches no configured CTipoIva at the invoice date falls back to
                    ' "General".
                    If tipoIva Is Nothing Then
                        tipoIva = CUserFact.m_Configuracion.TiposIVA.Item("General")
                    End If

                    ' The tipointroduccion attribute sits on BASEIMPONIBLE in the element form and
                    ' on REGISTROIVA itself in the attribute form, which is why
                    ' AsignarTipoIntroduccion gets the same If fallback.
                    m_Datos.Add(CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Base_Imponible), AsignarTipoIntroduccion(If(nodDatoFactura.SelectSingleNode(C_BASE_IMPONIBLE), nodDatoFactura)), tipoIva, Nothing, If(nodDatoFactura.SelectSingleNode(C_BASE_IMPONIBLE), nodDatoFactura.Attributes("baseimponible")).InnerText)
                    m_Datos.Add(CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.Impuesto), AsignarTipoIntroduccion(If(nodDatoFactura.SelectSingleNode(C_IMPORTE_IVA), nodDatoFactura)), tipoIva, Nothing, If(nodDatoFactura.SelectSingleNode(C_IMPORTE_IVA), nodDatoFactura.Attributes("iva")).InnerText)
                ElseIf nodDatoFactura.Name = C_LINEADETALLE Then
                    ' A detail line becomes a CLineaDetalleFactura, not a data item; any missing
                    ' child makes InnerText throw, and the Catch below logs it and drops the line.
                    tipo = CUserFact.m_TiposDatos.Item(CDatoFactura.ETipoDato.LineasDetalle)
                    Dim vlinDetalle As New CLineaDetalleFactura

                    vlinDetalle.CodigoProducto = nodDatoFactura.SelectSingleNode(C_CodigoProducto).InnerText
                    vlinDetalle.Fecha = CDate(nodDatoFactura.SelectSingleNode("FECHA").InnerText)
                    vlinDetalle.Descripcion = nodDatoFactura.SelectSingleNode(C_Descripcion).InnerText
                    vlinDetalle.Cantidad = CDbl(nodDatoFactura.SelectSingleNode(C_Cantidad).InnerText)
                    vlinDetalle.Unidades = CSng(nodDatoFactura.SelectSingleNode(C_Unidades).InnerText)
                    vlinDetalle.ImporteUnitario = CDbl(nodDatoFactura.SelectSingleNode(C_ImporteUnitario).InnerText)
                    vlinDetalle.ImporteIva = CDbl(nodDatoFactura.SelectSingleNode(C_ImporteIVA).InnerText)
                    vlinDetalle.Total = CDbl(nodDatoFactura.SelectSingleNode(CImporteTotal).InnerText)
                    ' A Nothing or empty collection is replaced by a new one before the first line
                    ' is added.
                    If m_ColLineasDetalle Is Nothing OrElse m_ColLineasDetalle.Count = 0 Then m_ColLineasDetalle = New ColLineasDetalle
                    m_ColLineasDetalle.Add(vlinDetalle)
                Else
                    ' Any other element name is used as the key of its data type. An unknown name
                    ' is registered on the spot as a Cadena type with the name as both key and
                    ' text, and GuardarTiposDatos persists it so later loads find it.
                    tipo = CUserFact.m_TiposDatos.Item(nodDatoFactura.Name)
                    If tipo Is Nothing Then
                        CUserFact.m_TiposDatos.Add(nodDatoFactura.Name, nodDatoFactura.Name, CTipoDato.ETipoValor.Cadena, CTipoDato.ETipoComprobacion.NoInterfiere)
                        CUserFact.m_TiposDatos.GuardarTiposDatos()
                        tipo = CUserFact.m_TiposDatos.Item(nodDatoFactura.Name)
                    End If

                    m_Datos.Add(tipo, AsignarTipoIntroduccion(nodDatoFactura), nodDatoFactura.InnerText)

                    ' Only in EIntegracionSap.Sap mode are the loaded Clase Doc and Ejercicio
                    ' texts kept, trimmed, for AsignarDatos to compare against.
                    If CUserFact.m_Configuracion.IntegracionSap = EIntegracionSap.Sap Then
                        If tipo.Texto = "Clase Doc" Then
                            m_ClaseDocRec = nodDatoFactura.InnerText.Trim
                        ElseIf tipo.Texto = "Ejercicio" Then
                            m_EjercicioRec = nodDatoFactura.InnerText.Trim
                        End If
                    End If

                End If
            Catch ex As Exception
                Log(ex)
            End Try
        End Sub
        'Determina el tipo de introducion de dato si lo localiza como un atributo en el adecuado lo devuelve y sino devuelve ETipoIntroduccion.NoAsignado
        Private Function AsignarTipoIntroduccion(nod As XmlNode) As CDatoFactura.ETipoIntroduccion
            'Buscar Atributos custom y comprobar validez del tipo 
            If nod.Attributes.Count > 0 Then
                If Not nod.Attributes("tipointroduccion") Is Nothing Then
                    Dim text As String = nod.Attributes("tipointroduccion").Value
                    Dim valor As Integer = Nothing
                    If Integer.TryParse(text, valor) = True Then
                        If Integer.Parse(nod.Attributes("tipointroduccion").Value) > 0 AndAlso Integer.Parse(nod.Attributes("tipointroduccion").Value) <= 5 Then
                            Return CType(Integer.Parse(nod.Attributes("tipointroduccion").Value), CDatoFactura.ETipoIntroduccion)
                        End If
                    End If
                End If
            End If
            Return CDatoFactura.ETipoIntroduccion.NoAsignado
        End Function
#End Region

#Region " AsignarDatos "
        ''' <summary>
        ''' Copies every item that has a value into the typed field for its type id, builds IVA
        ''' records and detail lines, and recomputes bTrasladoPDF. It must run after m_Datos changes
        ''' and before the properties are read; an error on one item is logged and the loop moves
        ''' on.
        ''' </summary>
        Friend Sub AsignarDatos()
            bTrasladoPDF = False
            If Not m_Datos Is Nothing Then
                For Each DatoFact As CDatoFactura In m_Datos
                    Try
                        If Not DatoFact.Valor Is Nothing Then
                            Select Case DatoFact.Tipo.idTipoDato
                                Case CDatoFactura.ETipoDato.Numero
                                    ' Number changes are tracked only when there is no
                                    ' integration; in EIntegracionSap.Sap mode the Clase Doc and
                                    ' Ejercicio comparison at the end of the loop plays that role.
                                    If CUserFact.m_Configuracion.IntegracionSap = EIntegracionSap.ninguna Then
                                        If bFacturaReCargada Then
                                            If m_NumeroFacturaRec <> DatoFact.Valor Then
                                                bTrasladoPDF = True
                                            End If
                                        End If
                                    End If
                                    m_NumeroFactura = CType(DatoFact.Valor, String)
                                Case CDatoFactura.ETipoDato.Fecha
                                    ' A string value is converted with the current culture's date
                                    ' rules.
                                    m_Fecha = CType(DatoFact.Valor, Date)
                                Case CDatoFactura.ETipoDato.Base_Exenta
                                    m_BaseExenta = CType(DatoFact.Valor, Double)
                                Case CDatoFactura.ETipoDato.CCC
                                    Dim CCC As String
                                    ' The account may be a CCodigoCuentaCliente chosen from the
                                    ' supplier's accounts, whose cuenta member is read late-bound,
                                    ' or a plain string.
                                    If TypeOf DatoFact.Valor Is CProveedor.CCodigoCuentaCliente Then
                                        CCC = DatoFact.Valor.cuenta
                                    Else
                                        CCC = CType(DatoFact.Valor, String)
                                    End If

                                    m_CCC = CCC

                                Case CDatoFactura.ETipoDato.Centro_Administrativo
                                    ' The centre may be an Item whose Valor is a CCentro, in which
                                    ' case its NombreCentro is kept, or a plain string.
                                    If TypeOf DatoFact.Valor Is Item Then
                                        m_CentroAdministrativo = CType(DirectCast(DatoFact.Valor, Item).Valor, CCuentaExplotacion.CCentro).NombreCentro
                                    Else
                                        m_CentroAdministrativo = CType(DatoFact.Valor, String)
                                    End If
                                Case CDatoFactura.ETipoDato.Conceptos
                                    m_Conceptos = CStr(DatoFact.Valor)
                                Case CDatoFactura.ETipoDato.Forma_Pago
                                    m_FormaPago = CStr(DatoFact.Valor)
                                Case CDatoFactura.ETipoDato.Numero_Albaran
                                    m_NumeroAlbaran = CStr(DatoFact.Valor)
                                Case CDatoFactura.ETipoDato.Numero_Pedido
                                    m_NumeroPedido = CStr(DatoFact.Valor)
                                Case CDatoFactura.ETipoDato.Numero_Presupuesto
                                    m_NumeroPresupuesto = CStr(DatoFact.Valor)
                                Case CDatoFactura.ETipoDato.NumeroRegistroIVA
                                    m_NumeroRegistroIVA = CStr(DatoFact.Valor)
                                ' When a reloaded invoice gets a new period, the PDF would move to
                                ' newPeriodDir\NIF\Tipo\number.pdf. If nothing is there yet the
                                ' old index entry is removed and the new period is accepted; if a
                                ' file already exists the loaded period is kept.
                                Case CDatoFactura.ETipoDato.PeriodoLiquidacion
                                    Dim bCambioPeriodo As Boolean = True
                                    If bFacturaReCargada Then
                                        If m_PeriodoLiquidacionRec <> DatoFact.Valor Then
                                            Dim valorDatoFact As String = Nothing

                                            ' The number is looked up among the items because the
                                            ' Numero case may not have been handled yet in this
                                            ' pass; without one, the NumeroFactura value from an
                                            ' earlier assignment is used.
                                            For Each nuevoRegDatoFact As CDatoFactura In m_Datos
                                                If Not nuevoRegDatoFact.Valor Is Nothing Then
                                                    If nuevoRegDatoFact.Tipo.idTipoDato = CDatoFactura.ETipoDato.Numero Then
                                                        valorDatoFact = nuevoRegDatoFact.Valor
                                                        Exit For
                                                    End If
                                                End If
                                            Next

                                            Dim strnombreFic As String
                                            If valorDatoFact IsNot Nothing Then
                                                strnombreFic = M_Arrays.adaptStrANombreFichero(valorDatoFact) & ".pdf"
                                            Else
                                                strnombreFic = M_Arrays.adaptStrANombreFichero(NumeroFactura) & ".pdf"
                                            End If

                                            ' A CPeriodoLiquidacion built from the new
                                            ' "month,year" value supplies the period's folder
                                            ' through Directorio.
                                            Dim oPeriodoTemp As New CPeriodoLiquidacion(CuentaExplotacion, DatoFact.Valor.ToString, Nothing)

                                            Dim strFichPDFDestino As String

                                            strFichPDFDestino = IO.Path.Combine(oPeriodoTemp.Directorio, m_Proveedor.NIF)
                                            strFichPDFDestino = IO.Path.Combine(strFichPDFDestino, m_TipoDocumento.Tipo)
                                            strFichPDFDestino = IO.Path.Combine(strFichPDFDestino, strnombreFic)


                                            ' Set whether or not the move will happen, so
                                            ' RegistroDocumento always runs its duplicate check
                                            ' after a period change.
                                            bTrasladoPDF = True
                                            If Not IO.File.Exists(strFichPDFDestino) Then
                                                Try
                                                    ' Errors from cambioPeriodo are ignored here; it
                                                    ' already logs them and returns False itself.
                                                    cambioPeriodo(Nothing, Nothing)
                                                Catch
                                                End Try
                                            Else
                                                bCambioPeriodo = False
                                            End If


                                        End If
                                    End If


                                    If bCambioPeriodo Then
                                        m_PeriodoLiquidacion = CStr(DatoFact.Valor)
                                    Else
                                        m_PeriodoLiquidacion = m_PeriodoLiquidacionRec
                                    End If

                                Case CDatoFactura.ETipoDato.PrcRetencion
                                    m_PorcentajeRetencion = CType(DatoFact.Valor, Double)
                                Case CDatoFactura.ETipoDato.Retencion
                                    m_Retencion = CDbl(DatoFact.Valor)
                                Case CDatoFactura.ETipoDato.Suplidos
                                    m_Suplidos = CDbl(DatoFact.Valor)
                                Case CDatoFactura.ETipoDato.Total
                                    m_Total = CDbl(DatoFact.Valor)
                                ' Base and tax items are merged into the CRegistroIva for their
                                ' rate, which BuscarRegistroIVA creates on first use; the entry
                                ' type is copied so the writers can store it back as
                                ' tipointroduccion.
                                Case CDatoFactura.ETipoDato.Base_Imponible
                                    If Not bNoCambiarRegistrosIVA Then
                                        Dim RegIva As CRegistroIva = BuscarRegistroIVA(DatoFact.TipoIva)
                                        RegIva.m_BaseImponible = CDbl(DatoFact.Valor)
                                        RegIva.TipoIntroduccionBase = DatoFact.TipoIntroduccion
                                    End If
                                Case CDatoFactura.ETipoDato.Impuesto
                                    If Not bNoCambiarRegistrosIVA Then
                                        Dim RegIva As CRegistroIva = BuscarRegistroIVA(DatoFact.TipoIva)
                                        RegIva.m_IVA = CDbl(DatoFact.Valor)
                                        RegIva.TipoIntroduccionIVA = DatoFact.TipoIntroduccion
                                    End If
                                ' Detail lines are rebuilt from the item's control contents by
                                ' UseQueryFormRecognizer.MatchLineasDetalleOCRToLineasDetalleFactura,
                                ' replacing the previous collection.
                                Case CDatoFactura.ETipoDato.LineasDetalle
                                    If DatoFact.CntrlDato.LineasDetalleCajaControles IsNot Nothing Then
                                        m_ColLineasDetalle = UseQueryFormRecognizer.MatchLineasDetalleOCRToLineasDetalleFactura(DatoFact.CntrlDato.LineasDetalleCajaControles)
                                    End If
                            End Select
                            ' The current values are compared through ToString while the loaded
                            ' ones were trimmed, so extra spaces alone also count as a change and
                            ' flag a PDF move.
                            If CUserFact.m_Configuracion.IntegracionSap = EIntegracionSap.Sap Then
                                If bFacturaReCargada Then
                                    If DatoFact.Tipo.Texto = "Clase Doc" Then
                                        If DatoFact.Valor.ToString <> m_ClaseDocRec Then
                                            bTrasladoPDF = True
                                        End If
                                    ElseIf DatoFact.Tipo.Texto = "Ejercicio" Then
                                        If DatoFact.Valor.ToString <> m_EjercicioRec Then
                                            bTrasladoPDF = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        Log(ex)
                    End Try

                Next
            End If
        End Sub
#End Region

#Region " Registros IVA "
        ''' <summary>
        ''' Returns the record whose Tipo equals the rate's value on the invoice date, or appends
        ''' and returns a new one. With records for 10 and 21, a rate worth 21 returns the existing
        ''' 21 record; with only 10, a new 21 record is added, so items of the same rate share a
        ''' record.
        ''' </summary>
        Public Function BuscarRegistroIVA(ByRef tipoIVA As CTipoIva) As CRegistroIva
            If RegistrosIva IsNot Nothing Then
                For Each regIva As CRegistroIva In RegistrosIva
                    If regIva.Tipo = tipoIVA.Valor(Datos.FechaFactura) Then
                        Return regIva
                    End If
                Next
            End If
            Dim nuevoRegistroIVA As New CRegistroIva(tipoIVA.Valor(Datos.FechaFactura))
            ' The collection may have been cleared by EliminarRegistrosIVA, so it is recreated
            ' before the new record is added.
            If RegistrosIva Is Nothing Then m_RegistrosIva = New ColRegistrosIVA
            m_RegistrosIva.Add(nuevoRegistroIVA)
            Return nuevoRegistroIVA
        End Function
#End Region

#Region "Validaciones"

#Region "Factura"
        ''' <summary>
        ''' Drops every IVA record; the next BuscarRegistroIVA starts a fresh collection.
        ''' </summary>
        Friend Sub EliminarRegistrosIVA()
            m_RegistrosIva = Nothing
        End Sub

        ''' <summary>
        ''' Registers a newly captured document. It applies the licence gates and the
        ''' ComprobarFactura checks, runs AsignarDatos, then registers the signed PDF for the three
        ''' certified types or moves the TIFF for the others. It then runs the configured exports
        ''' and updates the licence counters; on failure it returns False with
        ''' CUserFact.MensajesError set.
        ''' </summary>
        Friend Function Registrar(rutatiff As String, PDFFirmado As String, Comprobado As Boolean) As Boolean
            ' With a document-limited licence a blocked state stops registration before any file
            ' is touched; the per-station check below works the same way.
            If EstadoLicencia.MaxDocumentos > 0 Then
                If LiteBloqueada Then
                    CUserFact.MensajesError = "No se puede registrar el documento, DigiFactIn está bloqueado"
                    Return False
                End If
            End If
            If EstadoLicencia.DeboInformarEstadoPrograma Then
                If ControlPorPuestoBloqueado Then
                    CUserFact.MensajesError = "No se puede registrar el documento, DigiFactIn está bloqueado"
                    Return False
                End If
            End If
            Try
                ' According to the messages below, code 3 means a missing number and 4 a missing
                ' date; any other code lets registration continue.
                Dim codigoError As Integer = Datos.ComprobarFactura()
                'Numero de facturas error
                If codigoError = 3 Then
                    If Not EstadoLicencia.VersionNotasDeDespacho Then
                        CUserFact.MensajesError = "No se puede registrar un documento sin asignarle un Número de documento, por favor, revise el campo Número Factura"
                    Else
                        CUserFact.MensajesError = "No se puede registrar un documento sin asignarle un Número de Bastidor, por favor, revise el campo Bastidor"
                    End If

                    Return False
                ElseIf codigoError = 4 Then
                    'Fecha de documento error
                    CUserFact.MensajesError = "No se puede registrar un documento sin asignarle una Fecha al documento, por favor, revise el campo Fecha"
                    Return False
                Else
                    ' The fields are only filled by AsignarDatos, so number and date are checked
                    ' again on the typed properties straight after it.
                    AsignarDatos()

                    Dim rutaAlternativa As String = ""
                    If String.IsNullOrEmpty(NumeroFactura) Then
                        If Not EstadoLicencia.VersionNotasDeDespacho Then
                            CUserFact.MensajesError = "No se puede registrar un documento sin asignarle un Número de documento, por favor, revise el campo Número Factura"
                        Else
                            CUserFact.MensajesError = "No se puede registrar un documento sin asignarle un Número de Bastidor, por favor, revise el campo Bastidor"
                        End If
                        Return False
                    ElseIf Fecha = Nothing Then
                        CUserFact.MensajesError = "No se puede registrar un documento sin asignarle una Fecha al documento, por favor, revise el campo Fecha"
                        Return False
                    ElseIf TipoDocumento = "Factura Certificada" Or TipoDocumento = "Nota de Gasto Certificada" Or TipoDocumento = "Factura Electrónica" Then
                        Try
                            ' When the given PDF is missing, the "_copiaseguridad_" file in the
                            ' user configuration folder is tried. If that is missing too, the
                            ' error lists number, account and supplier, with the names read inside
                            ' a Try because either object may be Nothing.
                            If String.IsNullOrEmpty(PDFFirmado) OrElse Not IO.File.Exists(PDFFirmado) Then
                                PDFFirmado = IO.Path.Combine(DirectorioConfiguracionUsuario(), "_copiaseguridad_")
                                If Not IO.File.Exists(PDFFirmado) Then
                                    CUserFact.MensajesError &= vbNewLine & "No se puede localizar el PDF Firmado, por tanto no se puede registrar la factura: " & vbNewLine & " Número: """ & NumeroFactura & """" & vbNewLine
                                    Try
                                        CUserFact.MensajesError &= " Cuenta Explotacion: """ & CuentaExplotacion.Nombre & """" & vbNewLine
                                        CUserFact.MensajesError &= " Proveedor: """ & Proveedor.Nombre & """" & vbNewLine
                                    Catch
                                    End Try
                                    Return False
                                End If
                            End If
                            Dim rutaArchivoAEliminar As String = ""
                            ' Called with bCambiarPeriodo True, Preguntar True and ObtenerNOrd
                            ' True: the duplicate check always runs, a closed period prompts the
                            ' user, and a new reception order number is drawn. On failure the file
                            ' reported back is deleted.
                            If Not RegistroDocumento(True, PDFFirmado, Comprobado, True, True, rutaArchivoAEliminar) Then
                                If rutaArchivoAEliminar <> "" And IO.File.Exists(rutaArchivoAEliminar) Then
                                    IO.File.Delete(rutaArchivoAEliminar)
                                End If
                                Return False
                            End If

                        Finally
                        End Try
                    Else
                        Dim i As Integer
                        ' strD(0) is the month and strD(1) the year of "month,year". The loop
                        ' builds, without creating folders, the path of month 1 to 12 of that
                        ' year, so for "3,Y" it checks "1,Y" through "12,Y" and refuses if any
                        ' month already has a TIFF with this number.
                        Dim strD() As String = m_PeriodoLiquidacion.Split(",")
                        Dim strRutaAlt As String = ""

                        For i = 1 To 12
                            'por si hubiera dos facturas con el mismo número en meses diferentes
                            If Me.crearRutaAlternativa(strRutaAlt, i.ToString & "," & strD(1), False) > 0 Then Return False
                            strRutaAlt = IO.Path.Combine(strRutaAlt, M_Arrays.adaptStrANombreFichero(NumeroFactura) & ".tif")
                            If IO.File.Exists(strRutaAlt) Then
                                If Not EstadoLicencia.VersionNotasDeDespacho Then
                                    CUserFact.MensajesError = "El Número de documento que se intenta registrar ya existe para el año " & strD(1) & vbNewLine & "Por favor verifique que es el correcto"
                                Else
                                    CUserFact.MensajesError = "El Número de Bastidor que se intenta registrar ya existe para el año " & strD(1) & vbNewLine & "Por favor verifique que es el correcto"
                                End If
                                Return False
                            End If
                        Next

                        ' Only now are the folders for the invoice's own month created and the
                        ' TIFF moved there; the loop above has already made sure the target name
                        ' is free.
                        If Me.crearRutaAlternativa(rutaAlternativa, strD(0) & "," & strD(1), True) > 0 Then Return False
                        rutaAlternativa = IO.Path.Combine(rutaAlternativa, M_Arrays.adaptStrANombreFichero(NumeroFactura) & ".tif")
                        File.Move(rutatiff, rutaAlternativa)
                        m_RutaDocumento = rutaAlternativa
                        Try
                            If CUserFact.m_Configuracion.IntegracionSap = EIntegracionSap.Sap Then
                                Dim kitImg As New CKitImagen
                                ' In EIntegracionSap.Sap mode the first page is removed from the
                                ' moved image by CKitImagen; a failure there is only logged and
                                ' registration still succeeds.
                                kitImg.QuitarPrimeraPagina(m_RutaDocumento)
                            End If
                        Catch ex As Exception
                            Log(ex)
                        End Try
                    End If

                    ' Exports run after registration because each of them requires m_RutaDocumento
                    ' to point at an existing file.
                    If CUserFact.m_Configuracion.ExportarCSV = 1 Then ExportarCSV()
                    If CUserFact.m_Configuracion.ExportarFacturaE = 1 Then ExportarXMLFacturaE()
                    If CUserFact.m_Configuracion.ExportarTXT = 1 Then ExportarTXT()
                    If CUserFact.m_Configuracion.ExportarXML = 1 Then ExportarXML()
                    If Not EstadoLicencia.VersionNotasDeDespacho Then
                        Dim strAnyo As String = ""
                        If String.IsNullOrEmpty(PeriodoLiquidacion) Then
                            If Not IsNothing(Fecha) Then
                                ' This fallback formats the period as "{0}, {1}" with a space
                                ' after the comma; the CInt below still accepts the year because
                                ' of Visual Basic's lenient conversion.
                                m_PeriodoLiquidacion = String.Format("{0}, {1}", oPeriodoLiq.MesInicial, oPeriodoLiq.Agno)
                            End If
                        End If
                        strAnyo = PeriodoLiquidacion.Split(",")(1)
                        If EstadoLicencia.MaxDocumentos > 0 Then
                            incrementarRegistrosLite(CInt(strAnyo), xmlFicControlLiteLocal, xmlFicControlLiteBD, pathFicheroControlLiteLocal(), pathFicheroControlLiteBD())
                            Dim i As Integer
                            ' Logs one line per year from the local control file, starting at the
                            ' fourth child of its second top-level node.
                            For i = 3 To xmlFicControlLiteLocal.ChildNodes.Item(1).ChildNodes.Count - 1
                                Log("Áño: " & xmlFicControlLiteLocal.ChildNodes.Item(1).ChildNodes.Item(i).Attributes("num").Value & " Numero de digitalizaciones: " & xmlFicControlLiteLocal.ChildNodes.Item(1).ChildNodes.Item(i).Attributes("docdigitalizados").Value & " - Numero de registros: " & xmlFicControlLiteLocal.ChildNodes.Item(1).ChildNodes.Item(i).Attributes("docregistrados").Value)
                            Next
                        End If
                        If EstadoLicencia.DeboInformarEstadoPrograma Then
                            IncrementarRegistrosPorPuesto(CInt(strAnyo), xmlFicControlPorPuesto, pathFicheroControlPorPuesto())
                        End If
                    End If
                End If
            Catch ex As Exception
                CUserFact.MensajesError = ex.Message
                Return False
            End Try
            Return True

        End Function


        ''' <summary>
        ''' Builds periodDir\supplierNIF\documentType and creates each level with M_Arrays.CreaRuta;
        ''' returns 0 on success and 500 after logging and setting MensajesError. The
        ''' CPeriodoLiquidacion it builds is handed back through periodo.
        ''' </summary>
        Private Function crearRutaDocumento(ByRef rutaAGuardar As String, ByRef periodo As CPeriodoLiquidacion) As Integer
            Try

                If EstadoLicencia.VersionNotasDeDespacho Then
                    ' In the NotasDeDespacho version documents go straight to the CSV export
                    ' folder and periodo is left untouched.
                    rutaAGuardar = CUserFact.m_Configuracion.RutaExportacionCSV
                Else
                    periodo = Nothing
                    periodo = New CPeriodoLiquidacion(CuentaExplotacion, m_PeriodoLiquidacion, TipoDocumento.Tipo)
                    ' A period string that yields no folder is replaced by the period for the
                    ' invoice date's month and year.
                    If IsNothing(periodo.Directorio) Then
                        periodo = New CPeriodoLiquidacion(CuentaExplotacion, Fecha.Month, Fecha.Year)
                    End If
                    rutaAGuardar = M_Arrays.CreaRuta(periodo.Directorio)


                    rutaAGuardar = M_Arrays.CreaRuta(Path.Combine(rutaAGuardar, m_Proveedor.NIF))
                    rutaAGuardar = M_Arrays.CreaRuta(Path.Combine(rutaAGuardar, m_TipoDocumento.Tipo))

                End If
                Return 0
            Catch ex As Exception
                Log(ex)
                CUserFact.MensajesError = ex.Message
                Return 500
            End Try
        End Function
        ''' <summary>
        ''' The wait form needs its own message loop on an STA thread, as Windows Forms requires;
        ''' IsBackground keeps that thread from holding the process open. Any form already shown is
        ''' closed first.
        ''' </summary>
        Private Function ComenzarMarquesinaExportarFacturaE() As Boolean
            If MarquesinaExportarFacturaE IsNot Nothing Then terminarMarquesinaExportarFacturaE()
            Dim Th As New System.Threading.Thread(AddressOf AbrirMarquesinaExportarFacturaE)
            Th.IsBackground = True
            Th.SetApartmentState(System.Threading.ApartmentState.STA)
            Th.Start()
            Return True
        End Function
        Private Sub AbrirMarquesinaExportarFacturaE()
            MarquesinaExportarFacturaE = New FrmEsperaExportarFacturaE
            System.Windows.Forms.Application.Run(MarquesinaExportarFacturaE)
        End Sub

        Private Sub terminarMarquesinaExportarFacturaE()
            If MarquesinaExportarFacturaE IsNot Nothing Then MarquesinaExportarFacturaE.cerrar()
        End Sub
        ''' <summary>
        ''' An empty path makes the overload below save under the configured e-invoice export
        ''' folder.
        ''' </summary>
        Public Function ExportarXMLFacturaE() As Boolean
            Return ExportarXMLFacturaE("")
        End Function
        ''' <summary>
        ''' Fills the EsqFacturaE template: buyer from the account and seller from the supplier
        ''' (each keeping only the Individual or LegalEntity block), one Tax and one InvoiceLine per
        ''' IVA record plus the exempt base, the totals, and the optional factoring and centre
        ''' blocks, then saves the file.
        ''' </summary>
        Public Function ExportarXMLFacturaE(ByVal rutaAGuardar As String) As Boolean


            Try
                If String.IsNullOrEmpty(m_RutaDocumento) OrElse Not File.Exists(m_RutaDocumento) Then
                    CUserFact.MensajesError = "No se ha registrado el documento. Sólo se puede exportar una vez registrado"
                    Return False
                End If

                Dim xmlDoc As New XmlDocument

                xmlDoc.LoadXml(My.Resources.EsqFacturaE)

                'Cuenta Explotación
                Dim nodoCuentaExplotacion As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("//Parties/BuyerParty")
                ' A natural person keeps the Individual block with code "F"; anyone else keeps
                ' LegalEntity with code "J". The unused block is removed from the template.
                If CuentaExplotacion.Tipo = CEmpresa.Persona.Fisica Then
                    nodoCuentaExplotacion.RemoveChild(nodoCuentaExplotacion.Item("LegalEntity"))
                    nodoCuentaExplotacion.SelectSingleNode("TaxIdentification/PersonTypeCode").InnerText = "F"
                    nodoCuentaExplotacion.SelectSingleNode("TaxIdentification/ResidenceTypeCode").InnerText = "R"
                    nodoCuentaExplotacion.SelectSingleNode("TaxIdentification/TaxIdentificationNumber").InnerText = CuentaExplotacion.NIF
                    Dim strNombreCE As String = CuentaExplotacion.Nombre
                    ' The individual's name is cut to its first 40 characters.
                    If strNombreCE.Length > 40 Then
                        strNombreCE = strNombreCE.Substring(0, 40)
                    End If
                    nodoCuentaExplotacion.SelectSingleNode("Individual/Name").InnerText = strNombreCE
                    nodoCuentaExplotacion.SelectSingleNode("Individual/AddressInSpain/Address").InnerText = CuentaExplotacion.Direccion
                    Dim cpcta As Integer
                    ' The postcode is written only when it parses as an integer, zero-padded to
                    ' five digits, so "8001" becomes "08001".
                    If Integer.TryParse(CuentaExplotacion.codPostal, cpcta) Then
                        nodoCuentaExplotacion.SelectSingleNode("Individual/AddressInSpain/PostCode").InnerText = Format(cpcta, "00000")
                    End If
                    nodoCuentaExplotacion.SelectSingleNode("Individual/AddressInSpain/Town").InnerText = CuentaExplotacion.Ciudad
                    nodoCuentaExplotacion.SelectSingleNode("Individual/AddressInSpain/Province").InnerText = CuentaExplotacion.Provincia
                    ' CountryCode takes the first three characters of Pais when it is longer than
                    ' three characters; otherwise "ESP" is written.
                    If Not String.IsNullOrEmpty(CuentaExplotacion.Pais) AndAlso CuentaExplotacion.Pais.Length > 3 Then
                        nodoCuentaExplotacion.SelectSingleNode("Individual/AddressInSpain/CountryCode").InnerText = CuentaExplotacion.Pais.Substring(0, 3)
                    Else
                        nodoCuentaExplotacion.SelectSingleNode("Individual/AddressInSpain/CountryCode").InnerText = "ESP"
                    End If
                Else
                    nodoCuentaExplotacion.RemoveChild(nodoCuentaExplotacion.Item("Individual"))
                    nodoCuentaExplotacion.SelectSingleNode("TaxIdentification/PersonTypeCode").InnerText = "J"
                    nodoCuentaExplotacion.SelectSingleNode("TaxIdentification/ResidenceTypeCode").InnerText = "R"
                    nodoCuentaExplotacion.SelectSingleNode("TaxIdentification/TaxIdentificationNumber").InnerText = CuentaExplotacion.NIF
                    nodoCuentaExplotacion.SelectSingleNode("LegalEntity/CorporateName").InnerText = CuentaExplotacion.Nombre
                    nodoCuentaExplotacion.SelectSingleNode("LegalEntity/AddressInSpain/Address").InnerText = CuentaExplotacion.Direccion

                    Dim cpcta As Integer
                    If Integer.TryParse(CuentaExplotacion.codPostal, cpcta) Then
                        nodoCuentaExplotacion.SelectSingleNode("LegalEntity/AddressInSpain/PostCode").InnerText = Format(Integer.Parse(CuentaExplotacion.codPostal), "00000")
                    End If

                    nodoCuentaExplotacion.SelectSingleNode("LegalEntity/AddressInSpain/Town").InnerText = CuentaExplotacion.Ciudad
                    nodoCuentaExplotacion.SelectSingleNode("LegalEntity/AddressInSpain/Province").InnerText = CuentaExplotacion.Provincia
                    If Not String.IsNullOrEmpty(CuentaExplotacion.Pais) AndAlso CuentaExplotacion.Pais.Length > 3 Then
                        nodoCuentaExplotacion.SelectSingleNode("LegalEntity/AddressInSpain/CountryCode").InnerText = CuentaExplotacion.Pais.Substring(0, 3)
                    Else
                        nodoCuentaExplotacion.SelectSingleNode("LegalEntity/AddressInSpain/CountryCode").InnerText = "ESP"
                    End If
                End If

                Dim nodoProveedor As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("//Parties/SellerParty")
                If Proveedor.Tipo = CEmpresa.Persona.Fisica Then
                    nodoProveedor.RemoveChild(nodoProveedor.Item("LegalEntity"))
                    nodoProveedor.SelectSingleNode("TaxIdentification/PersonTypeCode").InnerText = "F"
                    ' Residence code: Extranjero gives "E", UnionEuropea gives "U", anything else
                    ' "R".
                    nodoProveedor.SelectSingleNode("TaxIdentification/ResidenceTypeCode").InnerText = IIf(Proveedor.TipoResidencia = CProveedor.Residencia.Extranjero, "E", IIf(Proveedor.TipoResidencia = CProveedor.Residencia.UnionEuropea, "U", "R"))
                    nodoProveedor.SelectSingleNode("TaxIdentification/TaxIdentificationNumber").InnerText = Proveedor.NIF
                    Dim strEmisor As String = Proveedor.Nombre
                    If strEmisor.Length > 40 Then
                        strEmisor = strEmisor.Substring(0, 40)
                    End If
                    nodoProveedor.SelectSingleNode("Individual/Name").InnerText = strEmisor
                    nodoProveedor.SelectSingleNode("Individual/AddressInSpain/Address").InnerText = Proveedor.Direccion
                    Dim cpvend As Integer
                    If Integer.TryParse(Proveedor.codPostal, cpvend) Then
                        nodoProveedor.SelectSingleNode("Individual/AddressInSpain/PostCode").InnerText = Format(Integer.Parse(Proveedor.codPostal), "00000")
                    End If
                    nodoProveedor.SelectSingleNode("Individual/AddressInSpain/Town").InnerText = Proveedor.Ciudad
                    nodoProveedor.SelectSingleNode("Individual/AddressInSpain/Province").InnerText = Proveedor.Provincia
                    If Not String.IsNullOrEmpty(Proveedor.Pais) AndAlso Proveedor.Pais.Length > 3 Then
                        nodoProveedor.SelectSingleNode("Individual/AddressInSpain/CountryCode").InnerText = Proveedor.Pais.Substring(0, 3)
                    Else
                        nodoProveedor.SelectSingleNode("Individual/AddressInSpain/CountryCode").InnerText = "ESP"
                    End If
                Else
                    nodoProveedor.RemoveChild(nodoProveedor.Item("Individual"))
                    nodoProveedor.SelectSingleNode("TaxIdentification/PersonTypeCode").InnerText = "J"
                    nodoProveedor.SelectSingleNode("TaxIdentification/ResidenceTypeCode").InnerText = IIf(Proveedor.TipoResidencia = CProveedor.Residencia.Extranjero, "E", IIf(Proveedor.TipoResidencia = CProveedor.Residencia.UnionEuropea, "U", "R"))
                    nodoProveedor.SelectSingleNode("TaxIdentification/TaxIdentificationNumber").InnerText = Proveedor.NIF
                    nodoProveedor.SelectSingleNode("LegalEntity/CorporateName").InnerText = Proveedor.Nombre
                    nodoProveedor.SelectSingleNode("LegalEntity/AddressInSpain/Address").InnerText = Proveedor.Direccion
                    Dim cpvend As Integer
                    If Integer.TryParse(Proveedor.codPostal, cpvend) Then
                        nodoProveedor.SelectSingleNode("LegalEntity/AddressInSpain/PostCode").InnerText = Format(Integer.Parse(Proveedor.codPostal), "00000")
                    End If
                    nodoProveedor.SelectSingleNode("LegalEntity/AddressInSpain/Town").InnerText = Proveedor.Ciudad
                    nodoProveedor.SelectSingleNode("LegalEntity/AddressInSpain/Province").InnerText = Proveedor.Provincia
                    If Not String.IsNullOrEmpty(Proveedor.Pais) AndAlso Proveedor.Pais.Length > 3 Then
                        nodoProveedor.SelectSingleNode("LegalEntity/AddressInSpain/CountryCode").InnerText = Proveedor.Pais.Substring(0, 3)
                    Else
                        nodoProveedor.SelectSingleNode("LegalEntity/AddressInSpain/CountryCode").InnerText = "ESP"
                    End If

                End If


                ' Only the first invoice of the template is filled; number and issue date are
                ' written in the template's expected forms.
                Dim nodoFactura As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("//Invoices/Invoice")

                nodoFactura.SelectSingleNode("InvoiceHeader/InvoiceNumber").InnerText = NumeroFactura
                nodoFactura.SelectSingleNode("InvoiceIssueData/IssueDate").InnerText = Format(Fecha, "yyyy-MM-dd")

                Dim baseImponible, importeIVA As Double

                baseImponible = 0
                importeIVA = 0

                Dim i As Integer = 0

                ' A copy of the template's InvoiceLine is kept before any editing, so later lines
                ' can be appended as fresh clones of the unfilled line.
                Dim nodo_i As XmlNode = nodoFactura.Item("Items").Item("InvoiceLine").Clone

                ' Each record adds a Tax to TaxesOutputs with amounts formatted "##0.00" and ","
                ' replaced by ".", so 1234.5 is written as "1234.50" under any culture.
                If RegistrosIva.Count > 0 Then
                    For Each reg As CRegistroIva In RegistrosIva

                        Dim regVat As XmlNode = nodoFactura.Item("TaxesOutputs").AppendChild(xmlDoc.CreateElement("Tax"))
                        regVat.AppendChild(xmlDoc.CreateElement("TaxTypeCode"))
                        regVat("TaxTypeCode").InnerText = "01"
                        regVat.AppendChild(xmlDoc.CreateElement("TaxRate"))
                        regVat("TaxRate").InnerText = Format(reg.Tipo, "##0.00").Replace(",", ".")
                        regVat.AppendChild(xmlDoc.CreateElement("TaxableBase"))
                        regVat("TaxableBase").AppendChild(xmlDoc.CreateElement("TotalAmount"))
                        regVat("TaxableBase").Item("TotalAmount").InnerText = Format(reg.m_BaseImponible, "##0.00").Replace(",", ".")
                        regVat.AppendChild(xmlDoc.CreateElement("TaxAmount"))
                        regVat("TaxAmount").AppendChild(xmlDoc.CreateElement("TotalAmount"))
                        regVat("TaxAmount").Item("TotalAmount").InnerText = Format(reg.m_IVA, "##0.00").Replace(",", ".")

                        baseImponible += (reg.m_BaseImponible)
                        importeIVA += (reg.m_IVA)
                        i += 1

                        ' The first record fills the template's own line; from the second on, a
                        ' clone is appended and LastChild is filled.
                        If i > 1 Then nodoFactura.Item("Items").AppendChild(nodo_i.Clone)


                        Dim nodoLineaConcepto As XmlNode = nodoFactura.Item("Items").LastChild

                        nodoLineaConcepto.SelectSingleNode("ItemDescription").InnerText = "Base Imponible " & CStr(reg.Tipo)
                        nodoLineaConcepto.SelectSingleNode("Quantity").InnerText = "1"
                        nodoLineaConcepto.SelectSingleNode("UnitPriceWithoutTax").InnerText = Format(reg.m_BaseImponible, "###########0.000000").Replace(",", ".")
                        nodoLineaConcepto.SelectSingleNode("TotalCost").InnerText = Format(reg.m_BaseImponible, "###########0.000000").Replace(",", ".")
                        nodoLineaConcepto.SelectSingleNode("GrossAmount").InnerText = Format(reg.m_BaseImponible, "###########0.000000").Replace(",", ".")

                        nodoLineaConcepto.SelectSingleNode("TaxesOutputs").Item("Tax").Item("TaxRate").InnerText = Format(reg.Tipo, "##0.00").Replace(",", ".")
                        nodoLineaConcepto.SelectSingleNode("TaxesOutputs").Item("Tax").Item("TaxableBase").Item("TotalAmount").InnerText = Format(reg.m_BaseImponible, "##0.00").Replace(",", ".")
                    Next
                Else

                    ' With no IVA records and no exempt base, a single zero-rate, zero-base Tax is
                    ' imported so TaxesOutputs is not left empty.
                    If Me.BaseExenta = 0 Then
                        Dim nodoVatNull As New XmlDocument
                        nodoVatNull.LoadXml("<XML><Tax><TaxTypeCode>01</TaxTypeCode><TaxRate>0.00</TaxRate><TaxableBase><TotalAmount>0.00</TotalAmount></TaxableBase></Tax></XML>")
                        nodoFactura.Item("TaxesOutputs").AppendChild(xmlDoc.ImportNode(nodoVatNull.DocumentElement, True))
                    End If

                End If

                ' The exempt base adds a zero-rate Tax; it fills the template line when no record
                ' used it (i = 0), otherwise it appends a new clone.
                If BaseExenta > 0 Then

                    Dim regVat As XmlNode = nodoFactura.Item("TaxesOutputs").AppendChild(xmlDoc.CreateElement("Tax"))
                    regVat.AppendChild(xmlDoc.CreateElement("TaxTypeCode"))
                    regVat("TaxTypeCode").InnerText = "01"
                    regVat.AppendChild(xmlDoc.CreateElement("TaxRate"))
                    regVat("TaxRate").InnerText = "0.00"
                    regVat.AppendChild(xmlDoc.CreateElement("TaxableBase"))
                    regVat("TaxableBase").AppendChild(xmlDoc.CreateElement("TotalAmount"))
                    regVat("TaxableBase").Item("TotalAmount").InnerText = Format(BaseExenta, "##0.00").Replace(",", ".")
                    regVat.AppendChild(xmlDoc.CreateElement("TaxAmount"))
                    regVat("TaxAmount").AppendChild(xmlDoc.CreateElement("TotalAmount"))
                    regVat("TaxAmount").Item("TotalAmount").InnerText = "0.00"

                    If i > 0 Then nodoFactura.Item("Items").AppendChild(nodo_i.Clone)

                    Dim nodoLineaConcepto As XmlNode = nodoFactura.Item("Items").LastChild

                    nodoLineaConcepto.SelectSingleNode("ItemDescription").InnerText = "Base Exenta"
                    nodoLineaConcepto.SelectSingleNode("Quantity").InnerText = "1"
                    nodoLineaConcepto.SelectSingleNode("UnitPriceWithoutTax").InnerText = Format(BaseExenta, "###########0.000000").Replace(",", ".")
                    nodoLineaConcepto.SelectSingleNode("TotalCost").InnerText = Format(BaseExenta, "###########0.000000").Replace(",", ".")
                    nodoLineaConcepto.SelectSingleNode("GrossAmount").InnerText = Format(BaseExenta, "###########0.000000").Replace(",", ".")
                    nodoLineaConcepto.SelectSingleNode("TaxesOutputs").Item("Tax").Item("TaxRate").InnerText = "0.00"
                    nodoLineaConcepto.SelectSingleNode("TaxesOutputs").Item("Tax").Item("TaxableBase").Item("TotalAmount").InnerText = Format(BaseExenta, "##0.00").Replace(",", ".")
                End If

                Dim nodoInvoiceTotals As XmlNode = nodoFactura.SelectSingleNode("InvoiceTotals")

                ' Reimbursable expenses and withholding blocks are removed from the template when
                ' their amounts are not positive.
                If Me.Suplidos > 0 Then
                    nodoInvoiceTotals.SelectSingleNode("ReimbursableExpenses/ReimbursableExpenses/ReimbursableExpensesAmount").InnerText = Format(Suplidos, "###########0.00").Replace(",", ".")
                    nodoInvoiceTotals.SelectSingleNode("TotalReimbursableExpenses").InnerText = Format(Suplidos, "###########0.00").Replace(",", ".")
                Else
                    nodoInvoiceTotals.RemoveChild(nodoInvoiceTotals.Item("ReimbursableExpenses"))
                    nodoInvoiceTotals.RemoveChild(nodoInvoiceTotals.Item("TotalReimbursableExpenses"))
                End If

                If Me.Retencion > 0 Then
                    nodoInvoiceTotals.SelectSingleNode("AmountsWithheld/WithholdingAmount").InnerText = Format(Retencion, "###########0.00").Replace(",", ".")
                Else
                    nodoInvoiceTotals.RemoveChild(nodoInvoiceTotals.Item("AmountsWithheld"))
                End If

                ' Gross amount is the sum of the bases plus the exempt base, and the invoice total
                ' adds the IVA. With bases 100 and 50, IVA 21 and 5 and exempt 10, that gives
                ' gross 160, taxes 26 and total 186; the executable amount uses the Total property
                ' instead.
                nodoFactura.SelectSingleNode("InvoiceTotals/TotalGrossAmount").InnerText = Format(baseImponible + BaseExenta, "###########0.00").Replace(",", ".")
                nodoFactura.SelectSingleNode("InvoiceTotals/TotalGrossAmountBeforeTaxes").InnerText = Format(baseImponible + BaseExenta, "###########0.00").Replace(",", ".")
                nodoFactura.SelectSingleNode("InvoiceTotals/TotalTaxOutputs").InnerText = Format(importeIVA, "###########0.00").Replace(",", ".")
                nodoFactura.SelectSingleNode("InvoiceTotals/InvoiceTotal").InnerText = Format(baseImponible + importeIVA + BaseExenta, "###########0.00").Replace(",", ".")
                nodoFactura.SelectSingleNode("InvoiceTotals/TotalOutstandingAmount").InnerText = Format(baseImponible + importeIVA + BaseExenta, "###########0.00").Replace(",", ".")
                nodoFactura.SelectSingleNode("InvoiceTotals/TotalExecutableAmount").InnerText = Format(Total, "###########0.00").Replace(",", ".")

                xmlDoc.DocumentElement.SelectSingleNode("//FileHeader/Batch/TotalInvoicesAmount/TotalAmount").InnerText = Format(baseImponible + importeIVA + BaseExenta, "###########0.00").Replace(",", ".")
                xmlDoc.DocumentElement.SelectSingleNode("//FileHeader/Batch/TotalOutstandingAmount/TotalAmount").InnerText = Format(baseImponible + importeIVA + BaseExenta, "###########0.00").Replace(",", ".")
                xmlDoc.DocumentElement.SelectSingleNode("//FileHeader/Batch/TotalExecutableAmount/TotalAmount").InnerText = Format(Total, "###########0.00").Replace(",", ".")
                Try
                    ' The factoring block stays only when the CCC matches a supplier account
                    ' flagged factoring, and then carries the due date and that account; in every
                    ' other case it is removed.
                    If Not String.IsNullOrEmpty(m_CCC) Then
                        Dim vCCC As CProveedor.CCodigoCuentaCliente = Proveedor.ObtenCuenta(m_CCC)

                        If vCCC Is Nothing OrElse Not vCCC.factoring Then
                            xmlDoc.DocumentElement.Item("FileHeader").RemoveChild(xmlDoc.DocumentElement.SelectSingleNode("//FileHeader/FactoringAssignmentData"))
                        Else
                            Dim nodoFA As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("//FileHeader/FactoringAssignmentData")
                            nodoFA.SelectSingleNode("PaymentDetails/AssignmentDuePaymentDate").InnerText = m_Vencimiento
                            nodoFA.SelectSingleNode("PaymentDetails/IBAN").InnerText = m_CCC
                        End If
                    Else
                        xmlDoc.DocumentElement.Item("FileHeader").RemoveChild(xmlDoc.DocumentElement.SelectSingleNode("//FileHeader/FactoringAssignmentData"))
                    End If

                    ' "No Asignado" counts as no centre; a centre name the account does not know
                    ' also removes the AdministrativeCentres block.
                    If String.IsNullOrEmpty(m_CentroAdministrativo) OrElse m_CentroAdministrativo = "No Asignado" Then
                        nodoCuentaExplotacion.RemoveChild(nodoCuentaExplotacion.SelectSingleNode("AdministrativeCentres"))
                    Else
                        Dim vCCentro As CCuentaExplotacion.CCentro = CuentaExplotacion.obtenCentro(m_CentroAdministrativo)

                        If vCCentro IsNot Nothing Then
                            nodoCuentaExplotacion.SelectSingleNode("AdministrativeCentres/AdministrativeCentre/ContactDetails/AdditionalContactDetails").InnerText = vCCentro.Codigo
                        Else
                            nodoCuentaExplotacion.RemoveChild(nodoCuentaExplotacion.SelectSingleNode("AdministrativeCentres"))
                        End If
                    End If
                Catch ex As Exception
                    Log(ex)
                End Try

                Dim vRutaFicheroXML As String
                ' rutaAGuardar is used only when it is non-empty and its folder exists; otherwise
                ' the file goes to the export folder as receiverNIF-supplierNIF-number.xml, passed
                ' through adaptStrANombreFichero.
                If String.IsNullOrEmpty(rutaAGuardar) OrElse Not IO.Directory.Exists(Path.GetDirectoryName(rutaAGuardar)) Then
                    vRutaFicheroXML = Path.Combine(M_Arrays.CreaRuta(CUserFact.m_Configuracion.RutaExportacionFacturaE), M_Arrays.adaptStrANombreFichero(CuentaExplotacion.NIF & "-" & Proveedor.NIF & "-" & NumeroFactura & ".xml"))
                Else
                    vRutaFicheroXML = rutaAGuardar
                End If
                xmlDoc.Save(vRutaFicheroXML)

            Catch ex As Exception
                Log(ex)
                Return False
            End Try
            Return True
        End Function
        ''' <summary>
        ''' Validates a saved file against the Facturaev3_2 resource; a failure is only logged and
        ''' never stops an export.
        ''' </summary>
        Private Sub ValidarContraEsquemaFacturaev3_2(rutaAguardarXML As String)
            Try
                If Not ValidarContraEsquema(rutaAguardarXML, My.Resources.Facturaev3_2) Then
                    Log("El archivo XMLFacturae No tiene el formato correcto")
                    Log(MensajeErrorValidarContraEsquema)
                End If
            Catch ex As Exception
                Log(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Builds a FacturasRecibidas document with the receiver, the supplier (reused when an
        ''' EMISOR with that NIF is already in the template) and one FACTURA holding the fields that
        ''' are set. It saves the result beside the registered document with an .xml extension.
        ''' </summary>
        Friend Function ExportarXML() As Boolean

            Try
                If String.IsNullOrEmpty(m_RutaDocumento) OrElse Not File.Exists(m_RutaDocumento) Then
                    CUserFact.MensajesError = "No se ha registrado el documento, Sólo se puede exporta una vez registrado"
                    Return False
                End If

                Dim nodoDoc As New XmlDocument
                nodoDoc.LoadXml(My.Resources.FacturasRecibidas)
                Dim nodoCElement As XmlNode = nodoDoc.DocumentElement.Item("RECEPTOR")
                nodoCElement.AppendChild(nodoDoc.CreateElement("TIPOPERSONA"))
                nodoCElement.Item("TIPOPERSONA").InnerText = CuentaExplotacion.Tipo
                nodoCElement.AppendChild(nodoDoc.CreateElement("NIF"))
                nodoCElement.Item("NIF").InnerText = CuentaExplotacion.NIF
                nodoCElement.AppendChild(nodoDoc.CreateElement("NOMBRE"))
                nodoCElement.Item("NOMBRE").InnerText = CuentaExplotacion.Nombre
                nodoCElement.AppendChild(nodoDoc.CreateElement("DIRECCION"))
                nodoCElement.Item("DIRECCION").InnerText = CuentaExplotacion.Direccion
                nodoCElement.AppendChild(nodoDoc.CreateElement("CODPOSTAL"))
                nodoCElement.Item("CODPOSTAL").InnerText = CuentaExplotacion.codPostal
                nodoCElement.AppendChild(nodoDoc.CreateElement("CIUDAD"))
                nodoCElement.Item("CIUDAD").InnerText = CuentaExplotacion.Ciudad
                nodoCElement.AppendChild(nodoDoc.CreateElement("PROVINCIA"))
                nodoCElement.Item("PROVINCIA").InnerText = CuentaExplotacion.Provincia

                Dim nodoEmisor As XmlNode = Nothing
                Try
                    ' If the lookup throws or finds nothing, a new EMISOR with its own FACTURAS
                    ' container is created below.
                    nodoEmisor = nodoDoc.DocumentElement.SelectSingleNode("//EMISORES/EMISOR[NIF='" & m_Proveedor.NIF & "']")
                Catch
                End Try
                If nodoEmisor Is Nothing Then
                    nodoEmisor = nodoDoc.DocumentElement.Item("EMISORES").AppendChild(nodoDoc.CreateElement("EMISOR"))
                    nodoEmisor.AppendChild(nodoDoc.CreateElement("TIPOPERSONA"))
                    nodoEmisor.Item("TIPOPERSONA").InnerText = Proveedor.Tipo
                    nodoEmisor.AppendChild(nodoDoc.CreateElement("TIPORESIDENCIA"))
                    nodoEmisor.Item("TIPORESIDENCIA").InnerText = Proveedor.TipoResidencia
                    nodoEmisor.AppendChild(nodoDoc.CreateElement("NIF"))
                    nodoEmisor.Item("NIF").InnerText = Proveedor.NIF
                    nodoEmisor.AppendChild(nodoDoc.CreateElement("NOMBRE"))
                    nodoEmisor.Item("NOMBRE").InnerText = Proveedor.Nombre
                    nodoEmisor.AppendChild(nodoDoc.CreateElement("DIRECCION"))
                    nodoEmisor.Item("DIRECCION").InnerText = Proveedor.Direccion
                    nodoEmisor.AppendChild(nodoDoc.CreateElement("CODPOSTAL"))
                    nodoEmisor.Item("CODPOSTAL").InnerText = Proveedor.codPostal
                    nodoEmisor.AppendChild(nodoDoc.CreateElement("CIUDAD"))
                    nodoEmisor.Item("CIUDAD").InnerText = Proveedor.Ciudad
                    nodoEmisor.AppendChild(nodoDoc.CreateElement("PROVINCIA"))
                    nodoEmisor.Item("PROVINCIA").InnerText = Proveedor.Provincia

                    nodoEmisor.AppendChild(nodoDoc.CreateElement("FACTURAS"))
                End If

                Dim nodoF As XmlNode = nodoEmisor.Item("FACTURAS").AppendChild(nodoDoc.CreateElement("FACTURA"))
                nodoF.AppendChild(nodoDoc.CreateElement("FECHA"))
                nodoF.Item("FECHA").InnerText = Format(Fecha, "yyyy-MM-dd")
                nodoF.AppendChild(nodoDoc.CreateElement(C_NUMERO_FACTURA))
                nodoF.Item(C_NUMERO_FACTURA).InnerText = NumeroFactura
                If Not String.IsNullOrEmpty(NumeroPedido) Then
                    nodoF.AppendChild(nodoDoc.CreateElement(C_NUMERO_PEDIDO))
                    nodoF.Item(C_NUMERO_PEDIDO).InnerText = NumeroPedido
                End If
                If Not String.IsNullOrEmpty(NumeroAlbaran) Then
                    nodoF.AppendChild(nodoDoc.CreateElement(C_NUMERO_ALBARAN))
                    nodoF.Item(C_NUMERO_ALBARAN).InnerText = NumeroAlbaran
                End If
                If Not String.IsNullOrEmpty(NumeroPresupuesto) Then
                    nodoF.AppendChild(nodoDoc.CreateElement(C_NUMERO_PRESUPUESTO))
                    nodoF.Item(C_NUMERO_PRESUPUESTO).InnerText = NumeroPresupuesto
                End If

                ' Rates and amounts are written with the current culture's default formatting,
                ' without the separator replacement used in FacturaXML.
                If m_RegistrosIva.Count > 0 Then
                    For Each reg As CRegistroIva In m_RegistrosIva
                        Dim regVat As XmlNode = nodoF.AppendChild(nodoDoc.CreateElement(C_REGISTRO_IVA))
                        regVat.AppendChild(nodoDoc.CreateElement(C_TIPO_IVA))
                        regVat.Item(C_TIPO_IVA).InnerText = reg.Tipo
                        regVat.AppendChild(nodoDoc.CreateElement(C_BASE_IMPONIBLE))
                        regVat.Item(C_BASE_IMPONIBLE).InnerText = reg.m_BaseImponible
                        regVat.AppendChild(nodoDoc.CreateElement(C_IMPORTE_IVA))
                        regVat.Item(C_IMPORTE_IVA).InnerText = reg.m_IVA
                    Next
                End If
                ' The Double.MaxValue sentinels keep unset amounts out of the file while an
                ' explicitly entered 0 is still written.
                If m_BaseExenta < Double.MaxValue Then
                    nodoF.AppendChild(nodoDoc.CreateElement(C_BASE_EXENTA))
                    nodoF.Item(C_BASE_EXENTA).InnerText = m_BaseExenta
                End If
                ' Only a due date greater than the Date default is written.
                If Vencimiento > Nothing Then
                    nodoF.AppendChild(nodoDoc.CreateElement(C_VENCIMIENTO))
                    nodoF.Item(C_VENCIMIENTO).InnerText = Format(Vencimiento, "yyyy-MM-dd")
                End If
                If m_PorcentajeRetencion < Double.MaxValue Then
                    nodoF.AppendChild(nodoDoc.CreateElement(C_PORCENTAJE_RETENCION))
                    nodoF.Item(C_PORCENTAJE_RETENCION).InnerText = m_PorcentajeRetencion
                End If
                If m_Retencion < Double.MaxValue Then
                    nodoF.AppendChild(nodoDoc.CreateElement(C_RETENCION))
                    nodoF.Item(C_RETENCION).InnerText = m_Retencion
                End If
                If m_Suplidos < Double.MaxValue Then
                    nodoF.AppendChild(nodoDoc.CreateElement(C_SUPLIDOS))
                    nodoF.Item(C_SUPLIDOS).InnerText = m_Suplidos
                End If
                If Not String.IsNullOrEmpty(FormaPago) Then
                    nodoF.AppendChild(nodoDoc.CreateElement(C_FORMA_PAGO))
                    nodoF.Item(C_FORMA_PAGO).InnerText = FormaPago
                End If
                If Not String.IsNullOrEmpty(CCC) Then
                    nodoF.AppendChild(nodoDoc.CreateElement(C_CCC))
                    nodoF.Item(C_CCC).InnerText = CCC
                End If
                If Not String.IsNullOrEmpty(Conceptos) Then
                    nodoF.AppendChild(nodoDoc.CreateElement(C_CONCEPTOS))
                    nodoF.Item(C_CONCEPTOS).InnerText = Conceptos
                End If


                ' Detail lines are exported only when opcGetConceptosFormRecognition is set; every
                ' value is marked Manual, and numbers have "." replaced by ",".
                If CUserFact.opcGetConceptosFormRecognition Then
                    For Each LineaDetalle As CLineaDetalleFactura In m_ColLineasDetalle
                        Dim nodoLinDetallePadre As XmlNode = nodoF.AppendChild(nodoDoc.CreateElement(C_LINEADETALLE))

                        nodoLinDetallePadre.AppendChild(nodoDoc.CreateElement(C_CodigoProducto))
                        nodoLinDetallePadre.Item(C_CodigoProducto).InnerText = LineaDetalle.CodigoProducto

                        Dim nodo_tipointroduccion As XmlAttribute = nodoDoc.CreateAttribute("tipointroduccion")
                        nodoLinDetallePadre.Item(C_CodigoProducto).Attributes.Append(nodo_tipointroduccion)
                        nodoLinDetallePadre.Item(C_CodigoProducto).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual


                        nodoLinDetallePadre.AppendChild(nodoDoc.CreateElement(C_FECHA))
                        nodoLinDetallePadre.Item(C_FECHA).InnerText = LineaDetalle.Fecha

                        Dim nodoInstroduccion1 As XmlAttribute = nodoDoc.CreateAttribute("tipointroduccion")
                        nodoLinDetallePadre.Item(C_FECHA).Attributes.Append(nodoInstroduccion1)
                        nodoLinDetallePadre.Item(C_FECHA).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual


                        nodoLinDetallePadre.AppendChild(nodoDoc.CreateElement(C_Descripcion))
                        nodoLinDetallePadre.Item(C_Descripcion).InnerText = LineaDetalle.Descripcion

                        Dim nodo_tipointroduccion2 As XmlAttribute = nodoDoc.CreateAttribute("tipointroduccion")
                        nodoLinDetallePadre.Item(C_Descripcion).Attributes.Append(nodo_tipointroduccion2)
                        nodoLinDetallePadre.Item(C_Descripcion).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual


                        nodoLinDetallePadre.AppendChild(nodoDoc.CreateElement(C_Cantidad))
                        nodoLinDetallePadre.Item(C_Cantidad).InnerText = LineaDetalle.Cantidad.ToString.Replace(".", ",")

                        Dim nodoInstroduccion2 As XmlAttribute = nodoDoc.CreateAttribute("tipointroduccion")
                        nodoLinDetallePadre.Item(C_Cantidad).Attributes.Append(nodoInstroduccion2)
                        nodoLinDetallePadre.Item(C_Cantidad).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual


                        nodoLinDetallePadre.AppendChild(nodoDoc.CreateElement(C_Unidades))
                        nodoLinDetallePadre.Item(C_Unidades).InnerText = LineaDetalle.Unidades.ToString.Replace(".", ",")

                        Dim nodoInstroduccion3 As XmlAttribute = nodoDoc.CreateAttribute("tipointroduccion")
                        nodoLinDetallePadre.Item(C_Unidades).Attributes.Append(nodoInstroduccion3)
                        nodoLinDetallePadre.Item(C_Unidades).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual


                        nodoLinDetallePadre.AppendChild(nodoDoc.CreateElement(C_ImporteUnitario))
                        nodoLinDetallePadre.Item(C_ImporteUnitario).InnerText = LineaDetalle.ImporteUnitario.ToString.Replace(".", ",")

                        Dim nodoInstroduccion4 As XmlAttribute = nodoDoc.CreateAttribute("tipointroduccion")
                        nodoLinDetallePadre.Item(C_ImporteUnitario).Attributes.Append(nodoInstroduccion4)
                        nodoLinDetallePadre.Item(C_ImporteUnitario).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual


                        nodoLinDetallePadre.AppendChild(nodoDoc.CreateElement(C_ImporteIVA))
                        nodoLinDetallePadre.Item(C_ImporteIVA).InnerText = LineaDetalle.ImporteIva.ToString.Replace(".", ",")

                        Dim nodoInstroduccion5 As XmlAttribute = nodoDoc.CreateAttribute("tipointroduccion")
                        nodoLinDetallePadre.Item(C_ImporteIVA).Attributes.Append(nodoInstroduccion5)
                        nodoLinDetallePadre.Item(C_ImporteIVA).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual

                        nodoLinDetallePadre.AppendChild(nodoDoc.CreateElement(CImporteTotal))
                        nodoLinDetallePadre.Item(CImporteTotal).InnerText = LineaDetalle.Total.ToString.Replace(".", ",")

                        Dim nodoInstroduccion6 As XmlAttribute = nodoDoc.CreateAttribute("tipointroduccion")
                        nodoLinDetallePadre.Item(CImporteTotal).Attributes.Append(nodoInstroduccion6)
                        nodoLinDetallePadre.Item(CImporteTotal).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual

                    Next

                End If
                nodoF.AppendChild(nodoDoc.CreateElement("TOTAL"))
                nodoF.Item("TOTAL").InnerText = m_Total
                ' The XML takes the folder and base name of the registered document, so "x.pdf"
                ' produces "x.xml" next to it.
                Dim rutaAGuardar As String = IO.Path.Combine(IO.Path.GetDirectoryName(m_RutaDocumento), Path.GetFileNameWithoutExtension(m_RutaDocumento) & ".xml")
                nodoDoc.Save(rutaAGuardar)
            Catch ex As Exception
                CUserFact.MensajesError &= ex.Message
                Log(ex)
                Return False
            End Try
            Return True
        End Function
        ''' <summary>
        ''' Returns the invoice as an XML string built on the FacturasRecibidas_b template
        ''' (receiver, emitter, one FACTURA with every generic item and each IVA record), or an
        ''' empty string if anything fails.
        ''' </summary>
        Friend Function FacturaXML() As String
            Dim nodoxml As New XmlDocument
            Try
                nodoxml.LoadXml(My.Resources.FacturasRecibidas_b)

                Dim nodoReceptor As XmlNode = nodoxml.DocumentElement.Item("RECEPTORES").AppendChild(nodoxml.CreateElement("RECEPTOR"))

                nodoReceptor.AppendChild(nodoxml.CreateElement("TIPOPERSONA"))
                nodoReceptor.Item("TIPOPERSONA").InnerText = CuentaExplotacion.Tipo
                nodoReceptor.AppendChild(nodoxml.CreateElement("NIF"))
                nodoReceptor.Item("NIF").InnerText = CuentaExplotacion.NIF
                nodoReceptor.AppendChild(nodoxml.CreateElement("NOMBRE"))
                nodoReceptor.Item("NOMBRE").InnerText = CuentaExplotacion.Nombre
                nodoReceptor.AppendChild(nodoxml.CreateElement("DIRECCION"))
                nodoReceptor.Item("DIRECCION").InnerText = CuentaExplotacion.Direccion
                nodoReceptor.AppendChild(nodoxml.CreateElement("CODPOSTAL"))
                nodoReceptor.Item("CODPOSTAL").InnerText = CuentaExplotacion.codPostal
                nodoReceptor.AppendChild(nodoxml.CreateElement("CIUDAD"))
                nodoReceptor.Item("CIUDAD").InnerText = CuentaExplotacion.Ciudad
                nodoReceptor.AppendChild(nodoxml.CreateElement("PROVINCIA"))
                nodoReceptor.Item("PROVINCIA").InnerText = CuentaExplotacion.Provincia


                Dim nodoEmisor As XmlNode = nodoReceptor.AppendChild(nodoxml.CreateElement("EMISORES")).AppendChild(nodoxml.CreateElement("EMISOR"))
                nodoEmisor.AppendChild(nodoxml.CreateElement("TIPOPERSONA"))
                nodoEmisor.Item("TIPOPERSONA").InnerText = Proveedor.Tipo
                nodoEmisor.AppendChild(nodoxml.CreateElement("TIPORESIDENCIA"))
                nodoEmisor.Item("TIPORESIDENCIA").InnerText = Proveedor.TipoResidencia
                nodoEmisor.AppendChild(nodoxml.CreateElement("NIF"))
                nodoEmisor.Item("NIF").InnerText = Me.Proveedor.NIF
                nodoEmisor.AppendChild(nodoxml.CreateElement("NOMBRE"))
                nodoEmisor.Item("NOMBRE").InnerText = Me.Proveedor.Nombre
                nodoEmisor.AppendChild(nodoxml.CreateElement("DIRECCION"))
                nodoEmisor.Item("DIRECCION").InnerText = Proveedor.Direccion
                nodoEmisor.AppendChild(nodoxml.CreateElement("CODPOSTAL"))
                nodoEmisor.Item("CODPOSTAL").InnerText = Proveedor.codPostal
                nodoEmisor.AppendChild(nodoxml.CreateElement("CIUDAD"))
                nodoEmisor.Item("CIUDAD").InnerText = Proveedor.Ciudad
                nodoEmisor.AppendChild(nodoxml.CreateElement("PROVINCIA"))
                nodoEmisor.Item("PROVINCIA").InnerText = Proveedor.Provincia

                nodoEmisor.AppendChild(nodoxml.CreateElement("FACTURAS"))

                Dim nodoF As XmlNode = nodoEmisor.Item("FACTURAS").AppendChild(nodoxml.CreateElement("FACTURA"))
                nodoF.AppendChild(nodoxml.CreateElement("FECHA"))
                nodoF.Item("FECHA").InnerText = Format(Fecha, "yyyy-MM-dd")
                nodoF.AppendChild(nodoxml.CreateElement(C_NUMERO_FACTURA))
                nodoF.Item(C_NUMERO_FACTURA).InnerText = NumeroFactura
                nodoF.AppendChild(nodoxml.CreateElement(C_ORDEN_RECEPCION))
                nodoF.Item(C_ORDEN_RECEPCION).InnerText = NumOrden
                nodoF.AppendChild(nodoxml.CreateElement(C_PERIODO))
                ' The period is written in the folder form that PeriodoACarpeta derives from the
                ' account and the "month,year" value.
                nodoF.Item(C_PERIODO).InnerText = PeriodoACarpeta(CuentaExplotacion, PeriodoLiquidacion)

                'Añadir nuevos campos

                For Each dato As CDatoFactura In m_Datos
                    ' Number, date, period, base, tax and detail-line items are left out here
                    ' because they are written explicitly above or through the IVA records.
                    If Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Numero AndAlso Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Fecha AndAlso Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion AndAlso Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Base_Imponible AndAlso Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Impuesto AndAlso Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.LineasDetalle Then
                        nodoF.AppendChild(nodoxml.CreateElement(dato.Tipo.enXML))
                        Dim datAValidado As String = ""
                        ' A CCodigoCuentaCliente value is written as its cuenta, an Item as the
                        ' name of its CCentro, and anything else as its string conversion.
                        If TypeOf dato.Valor Is CProveedor.CCodigoCuentaCliente Then
                            datAValidado = dato.Valor.cuenta
                        ElseIf TypeOf dato.Valor Is Item Then
                            datAValidado = CType(DirectCast(dato.Valor, Item).Valor, CCuentaExplotacion.CCentro).NombreCentro
                        Else
                            datAValidado = CType(dato.Valor, String)
                        End If
                        nodoF.Item(dato.Tipo.enXML).InnerText = datAValidado
                        Dim nodoInstroduccion As XmlAttribute = nodoxml.CreateAttribute("tipointroduccion")
                        nodoF.Item(dato.Tipo.enXML).Attributes.Append(nodoInstroduccion)
                        nodoF.Item(dato.Tipo.enXML).Attributes("tipointroduccion").Value = CType(dato.TipoIntroduccion, Integer)
                    End If


                Next

                If m_RegistrosIva.Count > 0 Then
                    For Each reg As CRegistroIva In m_RegistrosIva
                        Dim regVat As XmlNode = nodoF.AppendChild(nodoxml.CreateElement(C_REGISTRO_IVA))
                        regVat.AppendChild(nodoxml.CreateElement(C_TIPO_IVA))
                        ' Dots are turned into commas in rates and amounts, the form
                        ' CrearDatoFactura parses back under a comma-decimal culture.
                        regVat.Item(C_TIPO_IVA).InnerText = reg.Tipo.ToString.Replace(".", ",")
                        regVat.AppendChild(nodoxml.CreateElement(C_BASE_IMPONIBLE))
                        regVat.Item(C_BASE_IMPONIBLE).InnerText = reg.m_BaseImponible.ToString.Replace(".", ",")
                        Dim nodoInstroduccionTIntroduccionBase As XmlAttribute = nodoxml.CreateAttribute("tipointroduccion")
                        regVat.Item(C_BASE_IMPONIBLE).Attributes.Append(nodoInstroduccionTIntroduccionBase)
                        regVat.Item(C_BASE_IMPONIBLE).Attributes("tipointroduccion").Value = CInt(reg.TipoIntroduccionBase)

                        regVat.AppendChild(nodoxml.CreateElement(C_IMPORTE_IVA))
                        regVat.Item(C_IMPORTE_IVA).InnerText = reg.m_IVA.ToString.Replace(".", ",")
                        Dim nodoInstroduccionIVA As XmlAttribute = nodoxml.CreateAttribute("tipointroduccion")
                        regVat.Item(C_IMPORTE_IVA).Attributes.Append(nodoInstroduccionIVA)
                        regVat.Item(C_IMPORTE_IVA).Attributes("tipointroduccion").Value = CInt(reg.TipoIntroduccionIVA)
                    Next
                End If
            Catch ex As Exception
                Log(ex.ToString)
                Return ""
            End Try
            Return nodoxml.OuterXml

        End Function
        ''' <summary>
        ''' Assembles a ";"-separated line of supplier, type, number, total and date, one
        ''' "{;base;rate;}iva" group per IVA record (base 100, rate 21, IVA 21 gives
        ''' "{;100;21;}21"), then retention, due date, account, payment method and concepts. It
        ''' opens a StreamWriter without append on the .txt path beside the document and closes it.
        ''' </summary>
        Friend Function ExportarTXT() As Boolean
            Try
                If String.IsNullOrEmpty(m_RutaDocumento) OrElse Not File.Exists(m_RutaDocumento) Then
                    CUserFact.MensajesError = "No se ha registrado el documento, Sólo se puede exporta una vez registrado"
                    Return False
                End If
                Dim strCSV As String = Proveedor.Nombre

                strCSV &= ";" & TipoDocumento.Tipo
                strCSV &= ";" & NumeroFactura
                strCSV &= ";" & CStr(m_Total)
                strCSV &= ";" & Fecha

                If RegistrosIva.Count > 0 Then
                    For Each reg As CRegistroIva In RegistrosIva
                        strCSV &= "{;" & reg.m_BaseImponible
                        strCSV &= ";" & reg.Tipo
                        strCSV &= ";}" & reg.m_IVA
                    Next
                End If
                strCSV &= ";" & m_PorcentajeRetencion
                strCSV &= ";" & m_Retencion
                strCSV &= ";" & Vencimiento
                strCSV &= ";" & CCC
                strCSV &= ";" & FormaPago
                strCSV &= ";" & Conceptos

                Dim rutaAGuardar As String = IO.Path.Combine(IO.Path.GetDirectoryName(m_RutaDocumento), Path.GetFileNameWithoutExtension(m_RutaDocumento) & ".txt")
                Dim sw As New IO.StreamWriter(rutaAGuardar, False)

                sw.Close()
            Catch ex As Exception
                CUserFact.MensajesError &= ex.Message
                Log(ex)
                Return False
            End Try
            Return True
        End Function
        Public Function ExportarCSV() As Boolean
            Return ExportarCSV("")
        End Function
        ''' <summary>
        ''' Two layouts: the normal one writes "caption;value" lines, while the NotasDeDespacho
        ''' version writes one header row and one data row with fixed columns.
        ''' </summary>
        Public Function ExportarCSV(ByVal rutaAGuardar As String) As Boolean

            Try
                If String.IsNullOrEmpty(m_RutaDocumento) OrElse Not File.Exists(m_RutaDocumento) Then
                    CUserFact.MensajesError = "No se ha registrado el documento, sólo se puede exportar una vez registrado."
                    Return False
                End If
                If Not EstadoLicencia.VersionNotasDeDespacho Then
                    Dim strCSV As String = ""

                    strCSV &= "Cuenta Explotación Nombre;" & CuentaExplotacion.Nombre & vbNewLine
                    strCSV &= "Cuenta Explotación NIF;" & CuentaExplotacion.NIF & vbNewLine
                    strCSV &= "Proveedor Nombre;" & Proveedor.Nombre & vbNewLine
                    strCSV &= "Proveedor NIF;" & Proveedor.NIF & vbNewLine


                    For Each dato As CDatoFactura In m_Datos
                        ' A detail-line item writes its caption and then LineasDetalleToString of
                        ' the collection.
                        If dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.LineasDetalle Then    'Es un dato de tipo lineadetalle que se compone de un conjunto de datos
                            strCSV &= dato.Tipo.TextoExtendido & vbNewLine
                            If Not (m_ColLineasDetalle Is Nothing) Then
                                strCSV &= m_ColLineasDetalle.LineasDetalleToString
                            End If
                        ElseIf Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion AndAlso Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.LineasDetalle AndAlso Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Base_Imponible AndAlso Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Impuesto Then
                            If dato.Tipo.idTipoDato <> CDatoFactura.ETipoDato.Conceptos Then
                                Dim str As String = ""
                                If TypeOf dato.Valor Is CProveedor.CCodigoCuentaCliente Then
                                    str = dato.Valor.cuenta
                                ElseIf TypeOf dato.Valor Is Item Then
                                    str = CType(DirectCast(dato.Valor, Item).Valor, CCuentaExplotacion.CCentro).NombreCentro
                                ElseIf (dato.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda OrElse dato.Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje) AndAlso TypeOf dato.Valor Is Double Then
                                    str = Format(Math.Round(dato.Valor, 2), "######0.00")
                                Else
                                    str = CType(dato.Valor, String)
                                End If
                                strCSV &= dato.Tipo.TextoExtendido & ";" & str & vbNewLine
                            Else
                                Dim arr() As String

                                ' Concepts are split at CR into lines; with opcUsarFormRecognition
                                ' tabs become ";" so each field gets its own column. The first
                                ' line follows the caption on a new row, and later lines that are
                                ' not bare LF are each prefixed with ";".
                                If CUserFact.opcUsarFormRecognition Then
                                    arr = DirectCast(dato.Valor, String).Replace(vbTab, ";").Split(vbCr.ToCharArray)
                                Else
                                    arr = DirectCast(dato.Valor, String).Split(vbCr.ToCharArray)
                                End If
                                If arr.Length > 1 Then
                                    strCSV &= dato.Tipo.TextoExtendido & vbNewLine & ";" & arr(0).Replace(vbLf, "") & vbNewLine
                                    Dim i As Integer = 0
                                    For Each s As String In arr
                                        If i > 0 AndAlso s <> vbLf Then strCSV &= ";" & s.Replace(vbLf, "") & vbNewLine
                                        i += 1
                                    Next
                                Else
                                    strCSV &= dato.Tipo.TextoExtendido & ";" & dato.Valor & vbNewLine
                                End If
                            End If

                        End If
                    Next
                    ' Each IVA record yields three rows (base, rate, IVA), all rounded to two
                    ' decimals.
                    If RegistrosIva.Count > 0 Then
                        For Each reg As CRegistroIva In RegistrosIva
                            strCSV &= "Base Imponible " & reg.Tipo & ";" & Format(Math.Round(reg.m_BaseImponible, 2), "######0.00") & vbNewLine
                            strCSV &= "Porcentaje IVA ;" & Format(Math.Round(reg.Tipo, 2), "######0.00") & vbNewLine
                            strCSV &= "Valor IVA " & reg.Tipo & ";" & Format(Math.Round(reg.m_IVA, 2), "######0.00") & vbNewLine
                        Next
                    End If
                    strCSV &= "Ruta Pdf;" & RutaDocumento & vbNewLine
                    Dim vRutaFicheroCSV As String
                    If String.IsNullOrEmpty(rutaAGuardar) OrElse Not IO.Directory.Exists(Path.GetDirectoryName(rutaAGuardar)) Then
                        vRutaFicheroCSV = Path.Combine(M_Arrays.CreaRuta(CUserFact.m_Configuracion.RutaExportacionCSV), M_Arrays.adaptStrANombreFichero(CuentaExplotacion.NIF & "-" & Proveedor.NIF & "-" & NumeroFactura & ".csv"))
                    Else
                        vRutaFicheroCSV = rutaAGuardar
                    End If
                    ' Encoding.UTF8 makes StreamWriter start the file with a byte-order mark; the
                    ' NotasDeDespacho branch below uses the writer's default encoding.
                    Dim sw As New StreamWriter(vRutaFicheroCSV, False, System.Text.Encoding.UTF8)
                    sw.Write(strCSV)
                    sw.Close()
                Else
                    Dim strCSV As New System.Text.StringBuilder

                    ' The data row fills column 5 (Bastidor) with the number, columns 9 to 13 with
                    ' FOLIO, ASIENTO, N_FOLIO, DIARIO and N_BIEN (empty when the item is missing)
                    ' and column 14 with the date as dd/MM/yyyy; the other columns stay empty.
                    strCSV.Append("Operación;CIF;Nombre;Registro;Bastidor;Matricula;FechaAdquisición;Inscripción;Folio;Asiento;Nº Folio;Diario;Nº Bien;Fecha Inscripción;Código error;Cliente;Agente;Tipo expediente" & vbNewLine)
                    strCSV.Append(";;;;" & m_Datos.Item(CDatoFactura.ETipoDato.Numero).Valor.ToString & ";")
                    strCSV.Append(";;;")
                    Dim datF As CDatoFactura
                    datF = m_Datos.Item(CUserFact.m_TiposDatos.Item("FOLIO"))
                    If datF IsNot Nothing Then
                        strCSV.Append(datF.Valor.ToString & ";")
                    Else
                        strCSV.Append(";")
                    End If
                    datF = m_Datos.Item(CUserFact.m_TiposDatos.Item("ASIENTO"))
                    If datF IsNot Nothing Then
                        strCSV.Append(datF.Valor.ToString & ";")
                    Else
                        strCSV.Append(";")
                    End If
                    datF = m_Datos.Item(CUserFact.m_TiposDatos.Item("N_FOLIO"))
                    If datF IsNot Nothing Then
                        strCSV.Append(datF.Valor.ToString & ";")
                    Else
                        strCSV.Append(";")
                    End If
                    datF = m_Datos.Item(CUserFact.m_TiposDatos.Item("DIARIO"))
                    If datF IsNot Nothing Then
                        strCSV.Append(datF.Valor.ToString & ";")
                    Else
                        strCSV.Append(";")
                    End If
                    datF = m_Datos.Item(CUserFact.m_TiposDatos.Item("N_BIEN"))
                    If datF IsNot Nothing Then
                        strCSV.Append(datF.Valor.ToString & ";")
                    Else
                        strCSV.Append(";")
                    End If
                    strCSV.Append(CDate(m_Datos.Item(CDatoFactura.ETipoDato.Fecha).Valor).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & ";")
                    strCSV.Append(";;;" & vbNewLine)

                    Dim vRutaFicheroCSV As String
                    If String.IsNullOrEmpty(rutaAGuardar) OrElse Not IO.Directory.Exists(Path.GetDirectoryName(rutaAGuardar)) Then
                        ' Default name is number_yyyyMMdd.csv in the CSV export folder.
                        vRutaFicheroCSV = Path.Combine(M_Arrays.CreaRuta(CUserFact.m_Configuracion.RutaExportacionCSV), M_Arrays.adaptStrANombreFichero(NumeroFactura & "_" & Me.Fecha.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & ".csv"))
                    Else
                        vRutaFicheroCSV = rutaAGuardar
                    End If
                    Dim sw As New StreamWriter(vRutaFicheroCSV, False)
                    sw.Write(strCSV.ToString)
                    sw.Close()
                End If
            Catch ex As Exception
                CUserFact.MensajesError &= ex.Message
                Log(ex)
                Return False
            End Try
            Return True


        End Function
        ''' <summary>
        ''' Wraps ModificarDatos in an exclusive lock file named after the reception order.
        ''' FileShare.None makes a second process editing the same invoice fail to open it, and that
        ''' exception leaves this method; the Finally closes and deletes the lock.
        ''' </summary>
        Private Function CambiarDatos(oCuentaExplotacion As CCuentaExplotacion, oProveedor As CProveedor, oColRegistrosIva As ColRegistrosIVA, oColDatos As ColDatosFactura, strRutaPDF As String) As Boolean
            Dim carpetaIndx As String = "indx"
            If TipoDocumento = "Nota de Gasto Certificada" Then
                carpetaIndx = "indxNotas"
            ElseIf (TipoDocumento = "Factura Electrónica") Then
                carpetaIndx = "indxElectronica"
            End If
            Dim rutaServidorFile As String = Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx), NumOrden & ".mod")

            Dim nFich As Long
            Dim bCarpetasPartir As Boolean

            If Long.TryParse(NumOrden, nFich) Then
                ' Orders of 10000 or more use a subfolder numbered from the ten-thousands less
                ' one: order 25000 gives Truncate(2.5) = 2, so subfolder "1". Lower orders stay in
                ' the base folder.
                If Math.Truncate(nFich / 10000) > 0 Then
                    bCarpetasPartir = True
                    rutaServidorFile = Path.Combine(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx), Math.Truncate(nFich / 10000) - 1), NumOrden & ".mod")
                End If
            End If
            Dim file As System.IO.FileStream = Nothing
            Try


                file = System.IO.File.Open(rutaServidorFile, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.None)
                Dim strRutaEliminar As String = ""
                Dim bRdo As Boolean = ModificarDatos(oCuentaExplotacion, oProveedor, oColRegistrosIva, oColDatos, strRutaPDF, strRutaEliminar)

                ' ModificarDatos may report a file to remove, such as an old XML; it is deleted
                ' only when it exists.
                If strRutaEliminar <> "" And IO.File.Exists(strRutaEliminar) Then
                    IO.File.Delete(strRutaEliminar)
                End If
                Return bRdo

            Finally
                Try
                    file.Close()
                    System.IO.File.Delete(rutaServidorFile)
                Catch
                End Try
            End Try

        End Function

        ''' <summary>
        ''' Applies edits made to a registered invoice. It deletes earlier CSV and e-invoice exports
        ''' under both name patterns, decides whether period, supplier or account changed, and
        ''' merges the edited items as Manual. It then re-registers without prompting and without
        ''' drawing a new order, and exports again.
        ''' </summary>
        Friend Function ModificarDatos(oCuentaExplotacion As CCuentaExplotacion, oProveedor As CProveedor, oColRegistrosIva As ColRegistrosIVA, oColDatos As ColDatosFactura, strRutaPDF As String, ByRef eliminarArchivo As String) As Boolean
            Dim bCambiarPeriodo As Boolean

            Try
                If CUserFact.m_Configuracion.ExportarFacturaE = 1 Then
                    If IO.File.Exists(IO.Path.Combine(CUserFact.m_Configuracion.RutaExportacionFacturaE, M_Arrays.adaptStrANombreFichero(CuentaExplotacion.NIF & "-" & Proveedor.NIF & "-" & Format(Fecha, "yyyy-MM-dd") & "-" & NumeroFactura & ".xml"))) Then
                        IO.File.Delete(IO.Path.Combine(CUserFact.m_Configuracion.RutaExportacionFacturaE, M_Arrays.adaptStrANombreFichero(CuentaExplotacion.NIF & "-" & Proveedor.NIF & "-" & Format(Fecha, "yyyy-MM-dd") & "-" & NumeroFactura & ".xml")))
                    End If
                    If IO.File.Exists(IO.Path.Combine(CUserFact.m_Configuracion.RutaExportacionFacturaE, M_Arrays.adaptStrANombreFichero(CuentaExplotacion.NIF & "-" & Proveedor.NIF & "-" & NumeroFactura & ".xml"))) Then
                        IO.File.Delete(IO.Path.Combine(CUserFact.m_Configuracion.RutaExportacionFacturaE, M_Arrays.adaptStrANombreFichero(CuentaExplotacion.NIF & "-" & Proveedor.NIF & "-" & NumeroFactura & ".xml")))
                    End If
                End If
            Catch ex As Exception
                Log(ex.ToString)
            End Try

            Try
                If CUserFact.m_Configuracion.ExportarCSV = 1 Then
                    If IO.File.Exists(IO.Path.Combine(CUserFact.m_Configuracion.RutaExportacionCSV, M_Arrays.adaptStrANombreFichero(CuentaExplotacion.NIF & "-" & Proveedor.NIF & "-" & Format(Fecha, "yyyy-MM-dd") & "-" & NumeroFactura & ".csv"))) Then
                        IO.File.Delete(IO.Path.Combine(CUserFact.m_Configuracion.RutaExportacionCSV, M_Arrays.adaptStrANombreFichero(CuentaExplotacion.NIF & "-" & Proveedor.NIF & "-" & Format(Fecha, "yyyy-MM-dd") & "-" & NumeroFactura & ".csv")))
                    End If
                    If IO.File.Exists(IO.Path.Combine(CUserFact.m_Configuracion.RutaExportacionCSV, M_Arrays.adaptStrANombreFichero(CuentaExplotacion.NIF & "-" & Proveedor.NIF & "-" & NumeroFactura & ".csv"))) Then
                        IO.File.Delete(IO.Path.Combine(CUserFact.m_Configuracion.RutaExportacionCSV, M_Arrays.adaptStrANombreFichero(CuentaExplotacion.NIF & "-" & Proveedor.NIF & "-" & NumeroFactura & ".csv")))
                    End If
                End If
            Catch ex As Exception
                Log(ex.ToString)
            End Try


            ' A period change is flagged when the edited period differs from the current one (Not
            ' of <> means they are equal). A supplier NIF or account NIF change flags it too, and
            ' it then removes the invoice from its current period index.
            If oColDatos Is Nothing OrElse oColDatos.Item(CDatoFactura.ETipoDato.PeriodoLiquidacion) Is Nothing OrElse Not (oColDatos.Item(CDatoFactura.ETipoDato.PeriodoLiquidacion).Valor <> Datos.Item(CDatoFactura.ETipoDato.PeriodoLiquidacion).Valor) Then
                If oProveedor Is Nothing OrElse oProveedor.NIF = Proveedor.NIF Then
                    If oCuentaExplotacion IsNot Nothing AndAlso oCuentaExplotacion.NIF <> CuentaExplotacion.NIF Then
                        bCambiarPeriodo = True
                    End If
                Else
                    bCambiarPeriodo = True
                End If
            Else
                bCambiarPeriodo = True
            End If
            If bCambiarPeriodo Then cambioPeriodo(oCuentaExplotacion, oProveedor)
            Dim strRutaPDFFirmado As String
            ' The PDF passed in is used only when it exists; otherwise the currently registered
            ' document is re-filed.
            If String.IsNullOrEmpty(strRutaPDF) OrElse Not IO.File.Exists(strRutaPDF) Then
                strRutaPDFFirmado = m_RutaDocumento
            Else
                strRutaPDFFirmado = strRutaPDF
            End If

            If String.IsNullOrEmpty(strRutaPDFFirmado) Then
                CUserFact.MensajesError &= "No se puede localizar el PDF Firmado" & vbNewLine &
                "Esto puede deberse a la falta de espacio en el disco duro," & vbNewLine &
                "por favor, libere espacio y vuelva a intentarlo más tarde"
                Return False
            End If
            Dim bComprobarReb As Boolean


            If Not oColDatos Is Nothing Then
                For Each datF As CDatoFactura In oColDatos
                    If Datos.Item(datF.Tipo) IsNot Nothing Then
                        ' A changed number forces the PDF to move even when the period stays the
                        ' same.
                        If Datos.Item(datF.Tipo).Tipo.idTipoDato = CDatoFactura.ETipoDato.Numero AndAlso Datos.Item(datF.Tipo).Valor <> datF.Valor Then
                            bTrasladoPDF = True
                        End If
                        Datos.Item(datF.Tipo).TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Manual
                        Datos.Item(datF.Tipo).colocarVarlor(datF.Valor, 0)
                    Else
                        Datos.Add(datF)
                    End If
                Next
            End If


            ' A non-empty collection of records replaces the current one and stops AsignarDatos
            ' from rebuilding it from items.
            If Not oColRegistrosIva Is Nothing AndAlso oColRegistrosIva.Count > 0 Then
                m_RegistrosIva = oColRegistrosIva
                bNoCambiarRegistrosIVA = True
            End If
            ' The invoice counts as checked only when ComprobarFactura returns 0.
            bComprobarReb = Datos.ComprobarFactura() = 0

            Dim bModificado As Boolean = RegistroDocumento(bCambiarPeriodo, strRutaPDFFirmado, bComprobarReb, False, False, eliminarArchivo)
            If CUserFact.m_Configuracion.ExportarCSV = 1 Then ExportarCSV()
            If CUserFact.m_Configuracion.ExportarFacturaE = 1 Then ExportarXMLFacturaE()

            Return bModificado
        End Function
        ''' <summary>
        ''' Re-registers after the typed fields were edited directly, without merging items. A
        ''' changed supplier or account, or a period that differs from the loaded one, moves the
        ''' invoice; in the period case the old XML path is handed back in eliminarArchivo for the
        ''' caller to delete.
        ''' </summary>
        Friend Function RegistrarModificaciones(oCuentaExplotacion As CCuentaExplotacion, oProveedor As CProveedor, bComprobado As Boolean, ByRef eliminarArchivo As String) As Boolean
            Dim bCambiarPeriodo As Boolean

            If oProveedor Is Nothing OrElse oProveedor.NIF = Proveedor.NIF Then
                If oCuentaExplotacion IsNot Nothing AndAlso oCuentaExplotacion.NIF <> CuentaExplotacion.NIF Then
                    bCambiarPeriodo = True
                End If
            Else
                bCambiarPeriodo = True
            End If
            If m_PeriodoLiquidacion <> m_PeriodoLiquidacionRec Then

                eliminarArchivo = m_RutaXML
                bCambiarPeriodo = True
                ' Makes cambioPeriodo remove the invoice from the loaded period rather than from
                ' the new one.
                bFacturaReCargada = True
            End If
            'Si lo debe mover de carpeta
            If bCambiarPeriodo Then
                If Not cambioPeriodo(oCuentaExplotacion, oProveedor) Then
                    CUserFact.MensajesError = "No se puede asignar este período de liquidación"
                    Return False
                End If
            End If
            ' Preguntar is True so a closed target period prompts the user, while ObtenerNOrd is
            ' False so the existing order number is kept.
            Return RegistroDocumento(bCambiarPeriodo, m_RutaDocumento, bComprobado, True, False, eliminarArchivo)

        End Function

        ''' <summary>
        ''' Core registration. It validates number and date, builds and checks the period folder,
        ''' optionally draws a new order number, moves the PDF under its final name, hashes it and
        ''' checks for duplicates. It then writes a fresh invoice XML and indexes it in the period
        ''' and in indicePrincipal.xml.
        ''' </summary>
        Private Function RegistroDocumento(bCambiarPeriodo As Boolean, PDFFirmado As String, Comprobado As Boolean, Preguntar As Boolean, ObtenerNOrd As Boolean, ByRef EliminarArchivo As String) As Boolean
            Dim BytesRead As Integer
            Dim numOrd As Integer
            AsignarDatos()
            Try
                Dim rutaAGuardarTemp As String = ""

                'Comprobaciones previas
                'Si el número de factura está vacio salta el error
                If String.IsNullOrEmpty(NumeroFactura) Then
                    CUserFact.MensajesError = "No se puede registrar un documento sin asignarle un Número de documento, por favor, revise el campo Número Factura"
                    Return False
                ElseIf Fecha = Nothing Then
                    'Fecha de documento error
                    CUserFact.MensajesError = "No se puede registrar un documento sin asignarle una Fecha al documento, por favor, revise el campo Fecha"
                    Return False
                End If

                'Comprobamos que realmente hemos podido crear la ruta para guardar el documento 
                If crearRutaDocumento(rutaAGuardarTemp, oPeriodoLiq) > 0 Then
                    CUserFact.MensajesError = "No se puede crear el período de liquidación tributaria, por favor revise las fechas"
                    Return False
                End If


                ' When asking, any period state above 0 opens a dialog, and continuing is recorded
                ' through XmlLog. Without asking, a Verificado period refuses and a Recerrar
                ' period is logged but accepted.
                If Preguntar Then
                    If oPeriodoLiq.Estado > 0 Then
                        CUserFact.MensajesError = "El periodo en el que intenta registrar esta factura está cerrado, no obstante, puede continuar registrando esta factura para más tarde reabrir el período" & vbNewLine & vbNewLine & "Si es así pulse en continuar"

                        Dim frmErr As New FrmMensajesError(True, False)
                        frmErr.lbinfo.Text = "Si desea añadir nuevos documentos digitalizados al período cerrado pulse continuar"

                        frmErr.btnRevisar.Text = "No añadir"
                        frmErr.btnValidar.Visible = False
                        If frmErr.ShowDialog = DialogResult.OK Then
                            XmlLog("Inserción de Factura: " & NumeroFactura & " en el Período cerrado " & Fecha & " de la cuenta: " & m_CuentaExplotacion.Nombre, "", "Se añade factura a un período cerrado", "")
                        Else
                            CUserFact.MensajesError = "El periodo en el que intenta registrar esta factura está cerrado"
                            Return False
                        End If

                    End If
                Else
                    If oPeriodoLiq.Estado = EstadoPeriodo.Verificado Then
                        CUserFact.MensajesError = "El periodo en el que intenta registrar esta factura está cerrado"
                        Return False
                    ElseIf oPeriodoLiq.Estado = EstadoPeriodo.Recerrar Then
                        XmlLog("Inserción de Factura: " & NumeroFactura & " en el Período cerrado " & Fecha & " de la cuenta: " & m_CuentaExplotacion.Nombre, "", "Se añade factura a un período cerrado", "")

                    End If
                End If

                Dim file As System.IO.FileStream
                Dim bytesData As Byte()
                Dim sha1 As String
                Dim charArray(0) As Byte
                bytesData = Nothing
                sha1 = ""
                Try
                    Try

                        If ObtenerNOrd Then

                            ' The shared "recipient" counter file is opened exclusively, so no
                            ' other station can draw a number in between. It stays open until the
                            ' Finally, and the new value is written only after the XML has been
                            ' saved and indexed.
                            file = System.IO.File.Open(IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, "recipient"), IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.None)

                            ' Reads the file one byte at a time, growing the array with ReDim
                            ' Preserve; the first byte goes to index 0 because bytesData is still
                            ' Nothing then.
                            Do While file.Read(charArray, 0, 1) <> 0
                                If Not (bytesData Is Nothing) Then
                                    BytesRead += 1
                                Else
                                    BytesRead = 0
                                End If

                                ReDim Preserve bytesData(BytesRead)
                                bytesData(BytesRead) = charArray(0)
                            Loop


                            ' An empty or non-numeric counter restarts at 1; otherwise the stored
                            ' value plus one is used and formatted to twelve digits, so 42 becomes
                            ' "000000000042".
                            If bytesData Is Nothing OrElse Not Integer.TryParse(Encoding.ASCII.GetString(bytesData), numOrd) Then
                                numOrd = 1
                            Else
                                numOrd += 1
                            End If
                            m_NumOrden = Format(numOrd, "000000000000")
                        End If

                        'Generamos el nombre de la factura
                        If CUserFact.m_Configuracion.IntegracionSap = EIntegracionSap.Sap Then
                            ' In EIntegracionSap.Sap mode, with both Ejercicio and Clase Doc
                            ' present, the name is the 10-digit register number, then the year as
                            ' four digits, then the two-character class and ".pdf". Number N, year
                            ' E and class "AB" give N & E & "AB.pdf".
                            If Me.NombrePDF Is Nothing OrElse Me.NombrePDF.Length = 0 Then
                                Dim oD1 As CDatoFactura = m_Datos.Item(CUserFact.m_TiposDatos.Item("Ejercicio"))
                                Dim oD2 As CDatoFactura = m_Datos.Item(CUserFact.m_TiposDatos.Item("Clase Doc"))
                                If oD1 IsNot Nothing AndAlso oD2 IsNot Nothing Then
                                    ' The register number must be exactly ten characters and parse
                                    ' as a Long.
                                    If Me.m_NumeroRegistroIVA.Length <> 10 OrElse Not Long.TryParse(m_NumeroRegistroIVA, Nothing) Then
                                        CUserFact.MensajesError &= "Revise el campo Numero SAP, al parecer este dato no es correcto" & vbNewLine
                                        Return False
                                    End If
                                    Dim iEjer As Integer
                                    Try
                                        iEjer = Integer.Parse(EsNumero(CType(oD1.Valor, String)))
                                        ' Ejercicio must parse as an integer and be no more than
                                        ' five years before the current year.
                                        If iEjer < Date.Today.Year - 5 Then
                                            CUserFact.MensajesError &= "Revise el campo Ejercicio, al parecer este dato no es correcto" & vbNewLine
                                            Return False
                                        End If
                                    Catch
                                        CUserFact.MensajesError &= "Revise el campo Ejercicio, al parecer este dato no es correcto" & vbNewLine
                                        Return False
                                    End Try
                                    Dim strClaseDoc As String = oD2.Valor
                                    If strClaseDoc.Length <> 2 Then
                                        CUserFact.MensajesError &= "Revise el campo Clase Doc, al parecer este dato no es correcto" & vbNewLine
                                        Return False
                                    End If
                                    NombrePDF = NumeroRegistroIVA & Format(iEjer, "0000") & strClaseDoc & ".pdf"
                                Else
                                    NombrePDF = M_Arrays.adaptStrANombreFichero(NumeroFactura) & ".pdf"
                                End If
                            End If
                        Else
                            NombrePDF = M_Arrays.adaptStrANombreFichero(NumeroFactura) & ".pdf"
                        End If


                        'Como vamos a mover los archivos a esta ruta, conviene que no contenga otro archivo con el mismo nombre
                        rutaAGuardarTemp = IO.Path.Combine(rutaAGuardarTemp, Me.NombrePDF)

                        'Generamos la ruta del archivo xml
                        m_RutaXML = IO.Path.Combine(Path.GetDirectoryName(rutaAGuardarTemp), Format(Now, "yyyyMMddTHmssfff"))
                        ' And evaluates both sides; an existing target counts as a duplicate only
                        ' when it is not the very file being registered.
                        Dim ExisteDestino As Boolean = System.IO.File.Exists(rutaAGuardarTemp) And Not rutaAGuardarTemp.Equals(PDFFirmado)
                        If ExisteDestino Then

                            CUserFact.MensajesError = "El Número de Factura que se intenta registrar ya existe" & vbNewLine & "Por favor verifique que es el correcto"
                            Return False
                        Else
                            If Not rutaAGuardarTemp.Equals(PDFFirmado) Then
                                ' Copies first and deletes the source only after the copy exists,
                                ' so a failed copy leaves the source in place.
                                System.IO.File.Copy(PDFFirmado, rutaAGuardarTemp)
                                If System.IO.File.Exists(rutaAGuardarTemp) Then System.IO.File.Delete(PDFFirmado)
                            End If
                        End If

                        'Calculamos el hash del archvo para la comparación con los documentos ya registrados
                        sha1 = GartaRia.CalcularValoresHash.HashArchivo_Str(rutaAGuardarTemp, GartaRia.CalcularValoresHash.Algorithm.SHA1)

                        ' For a PDF at D\NIF\Tipo\name.pdf, the three parent-folder steps
                        ' strip the file name, the type folder and the NIF folder, leaving the
                        ' period folder D. That folder holds indFacturas.xml. The duplicate check
                        ' below runs only when the invoice changes period or its PDF has to move.
                        If bCambiarPeriodo OrElse bTrasladoPDF Then

                            'Comprobamos que realmente se ha copiado el archvo doc
                            Dim strRutaProcesada As String = Path.GetDirectoryName(Path.GetDirectoryName(Path.GetDirectoryName(rutaAGuardarTemp)))
                            Dim docProcesadas As New System.Xml.XmlDocument
                            Dim rutaDocXML = IO.Path.Combine(CreaRuta(strRutaProcesada), "indFacturas.xml")

                            ' indFacturas.xml is used only for "Factura Certificada"; for other
                            ' types docProcesadas stays empty, the lookup returns Nothing and the
                            ' Else branch runs.
                            If Not System.IO.File.Exists(rutaDocXML) And TipoDocumento = "Factura Certificada" Then
                                docProcesadas.LoadXml(My.Resources.indFacturas)
                                Dim cabecera As XmlNode
                                cabecera = docProcesadas.SelectSingleNode("//CABECERA")
                                cabecera.Item("FECHA").InnerText = CStr(m_Fecha)
                                cabecera.Item("ESTADO").InnerText = "0"
                                cabecera.Item("CUENTAEXPLOTACION").InnerText = m_CuentaExplotacion.NIF
                            ElseIf TipoDocumento = "Factura Certificada" Then
                                docProcesadas.Load(IO.Path.Combine(strRutaProcesada, "indFacturas.xml"))
                            End If
                            Dim xmlFacturaProc As XmlNode
                            xmlFacturaProc = docProcesadas.SelectSingleNode("//FACTURAS/FACTURA[@numfact='" & NumeroFactura & "']")

                            ' An entry with this number counts only when its nifproveedor
                            ' attribute matches the supplier, since two suppliers may share a
                            ' number.
                            If Not IsNothing(xmlFacturaProc) AndAlso xmlFacturaProc.Attributes("nifproveedor").Value = Proveedor.NIF Then
                                Dim num As String = xmlFacturaProc.Attributes("indx").Value

                                ' The entry's indx leads to an index file whose first line is
                                ' "key=path". The text after the first "=" is the backup XML, any
                                ' "?" suffix is cut off, and a relative path is resolved against
                                ' Procesadas.
                                Dim fich As New IO.StreamReader(rutaArchivoIndice(num, TipoDocumento.Tipo))
                                Dim arrayD() As String = fich.ReadToEnd().Split(vbCr)
                                fich.Close()
                                Dim strRutaCopiaseg As String = arrayD(0).Split(New Char() {"="c}, 2)(1)

                                If strRutaCopiaseg.Contains("?") Then
                                    strRutaCopiaseg = strRutaCopiaseg.Split("?")(0)
                                End If

                                If Not System.IO.File.Exists(strRutaCopiaseg) Then strRutaCopiaseg = IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, strRutaCopiaseg)

                                Dim xmlDocCopiaseg As XmlDocument = New XmlDocument()
                                xmlDocCopiaseg.Load(strRutaCopiaseg)

                                If Not String.IsNullOrEmpty(strRutaCopiaseg) AndAlso System.IO.File.Exists(strRutaCopiaseg) Then

                                    Dim xmlCopiaseg As XmlDocument = New XmlDocument
                                    xmlCopiaseg.Load(strRutaCopiaseg)

                                    ' Registration is refused when the stored hash at that
                                    ' position equals the new one, or when the destination PDF
                                    ' exists; otherwise the XML path just chosen is deleted.
                                    If sha1 = xmlCopiaseg.ChildNodes(1).ChildNodes(1).ChildNodes(1).ChildNodes(0).Value OrElse System.IO.File.Exists(rutaAGuardarTemp) Then
                                        'El Número de factura que se ha registrado ya existe
                                        CUserFact.MensajesError = "El Número de Factura que se intenta registrar ya existe" & vbNewLine & "Por favor verifique que es el correcto"
                                        Return False
                                    Else
                                        System.IO.File.Delete(m_RutaXML)
                                    End If
                                End If
                            Else
                                'Significa que queda el pdf copiar, lo borramos
                                If (CUserFact.m_Configuracion.CopiarOMover = 0 And System.IO.File.Exists(PDFFirmado)) Then
                                    Try
                                        System.IO.File.Delete(PDFFirmado)
                                    Catch ex As Exception
                                        Log(ex.ToString)
                                    End Try
                                End If

                            End If
                        End If

                        'Notificar la localización del archivo pdf
                        m_RutaDocumento = rutaAGuardarTemp

                    Catch ex As Exception
                        Log(ex.ToString)
                        Return False
                    End Try


                    ' The saved XML is always rebuilt from the modFactura template, replacing
                    ' whatever document was loaded.
                    xmlFactura = New XmlDocument
                    xmlFactura.LoadXml(My.Resources.modFactura)
                    xmlFactura.DocumentElement.SelectSingleNode("//CABECERA/RECEPTOR").InnerText = CuentaExplotacion.NIF
                    ' The digitalisation time is the creation time of the PDF at its destination,
                    ' and the registration time is the current moment, both with milliseconds and
                    ' UTC offset.
                    xmlFactura.DocumentElement.SelectSingleNode("//CABECERA/FECHA_DIGITALIZACION").InnerText = Format(IO.File.GetCreationTime(rutaAGuardarTemp), "yyyy-MM-ddTHH:mm:ss.fffzzz")
                    xmlFactura.DocumentElement.SelectSingleNode("//CABECERA/FECHA_REGISTRO").InnerText = Format(Now, "yyyy-MM-ddTHH:mm:ss.fffzzz")
                    xmlFactura.DocumentElement.SelectSingleNode("//CABECERA/PERIODO").InnerText = oPeriodoLiq.Fecha

                    xmlFactura.DocumentElement.SelectSingleNode("//CABECERA/VERIFICADA").InnerText = CType(Comprobado, String)
                    xmlFactura.DocumentElement.SelectSingleNode("//FACTURA/PDF_FIRMADO").InnerText = IO.Path.GetFileName(rutaAGuardarTemp)
                    xmlFactura.DocumentElement.SelectSingleNode("//FACTURA/SHA1_PDF").InnerText = sha1
                    xmlFactura.DocumentElement.SelectSingleNode("//CABECERA/PERIODO").Attributes.Append(xmlFactura.CreateAttribute("tipointroduccion"))
                    ' The period's entry type is read from the PeriodoLiquidacion item, so that
                    ' item must exist in m_Datos at this point.
                    xmlFactura.DocumentElement.SelectSingleNode("//CABECERA/PERIODO").Attributes("tipointroduccion").Value = CInt(m_Datos.Item(CDatoFactura.ETipoDato.PeriodoLiquidacion).TipoIntroduccion)
                    xmlFactura.DocumentElement.SelectSingleNode("//FACTURA/ORDEN_RECEPCION").InnerText = m_NumOrden

                    xmlFactura.DocumentElement.SelectSingleNode("//FACTURA/NUMERO_REGISTRO_IVA").InnerText = m_NumeroRegistroIVA

                    xmlFactura.DocumentElement.SelectSingleNode("//FACTURA/NUMERO_REGISTRO_IVA").Attributes.Append(xmlFactura.CreateAttribute("tipointroduccion"))
                    ' With no NumeroRegistroIVA item the attribute is written as Manual.
                    If Not IsNothing(m_Datos.Item(CDatoFactura.ETipoDato.NumeroRegistroIVA)) Then
                        xmlFactura.DocumentElement.SelectSingleNode("//FACTURA/NUMERO_REGISTRO_IVA").Attributes("tipointroduccion").Value = CInt(m_Datos.Item(CDatoFactura.ETipoDato.NumeroRegistroIVA).TipoIntroduccion)
                    Else
                        xmlFactura.DocumentElement.SelectSingleNode("//FACTURA/NUMERO_REGISTRO_IVA").Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual
                    End If
                    ' Checked after the XML header has been written; an empty period is then
                    ' filled as "month,year" from oPeriodoLiq.
                    If PeriodoLiquidacion.Length = 0 Then
                        m_PeriodoLiquidacion = String.Format("{0},{1}", oPeriodoLiq.MesInicial, oPeriodoLiq.Agno)
                    End If

                    Dim nodoFact As XmlNode = xmlFactura.DocumentElement.SelectSingleNode("//FACTURA")
                    ' Proveedor.GetXML supplies the EMISOR block that the loaders skip on reading,
                    ' since the supplier is resolved by NIF.
                    nodoFact.AppendChild(Proveedor.GetXML(xmlFactura))
                    nodoFact.AppendChild(xmlFactura.CreateElement(C_FECHA))
                    nodoFact.Item(C_FECHA).InnerText = Format(Fecha, "yyyy-MM-dd")

                    nodoFact.Item(C_FECHA).Attributes.Append(xmlFactura.CreateAttribute("tipointroduccion"))
                    nodoFact.Item(C_FECHA).Attributes("tipointroduccion").Value = CInt(m_Datos.Item(CDatoFactura.ETipoDato.Fecha).TipoIntroduccion)

                    nodoFact.AppendChild(xmlFactura.CreateElement(C_NUMERO_FACTURA))
                    nodoFact.Item(C_NUMERO_FACTURA).InnerText = NumeroFactura

                    nodoFact.Item(C_NUMERO_FACTURA).Attributes.Append(xmlFactura.CreateAttribute("tipointroduccion"))
                    nodoFact.Item(C_NUMERO_FACTURA).Attributes("tipointroduccion").Value = CInt(m_Datos.Item(CDatoFactura.ETipoDato.Numero).TipoIntroduccion)

                    For Each dato As CDatoFactura In m_Datos
                        ' Generic items are written under their type's XML name with their entry
                        ' type; number, date, period, register number, bases and taxes are left
                        ' out because they are written elsewhere.
                        If Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.NumeroRegistroIVA AndAlso Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Numero AndAlso Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Fecha AndAlso Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion AndAlso Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Base_Imponible AndAlso Not dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Impuesto Then
                            nodoFact.AppendChild(xmlFactura.CreateElement(dato.Tipo.enXML))
                            Dim datAValidado As String = ""
                            If TypeOf dato.Valor Is CProveedor.CCodigoCuentaCliente Then
                                datAValidado = dato.Valor.cuenta
                            ElseIf TypeOf dato.Valor Is Item Then
                                datAValidado = CType(DirectCast(dato.Valor, Item).Valor, CCuentaExplotacion.CCentro).NombreCentro
                            Else
                                datAValidado = CType(dato.Valor, String)
                            End If
                            nodoFact.Item(dato.Tipo.enXML).InnerText = datAValidado
                            ' NUL characters are removed both as the literal text "&#x0;" and as
                            ' Chr(0). XmlDocument.Save refuses to write character 0 and would
                            ' otherwise fail the whole registration.
                            nodoFact.Item(dato.Tipo.enXML).InnerText = nodoFact.Item(dato.Tipo.enXML).InnerText.Replace("&#x0;", "")

                            nodoFact.Item(dato.Tipo.enXML).InnerText = nodoFact.Item(dato.Tipo.enXML).InnerText.Replace(Chr(0), "")

                            nodoFact.Item(dato.Tipo.enXML).Attributes.Append(xmlFactura.CreateAttribute("tipointroduccion"))
                            nodoFact.Item(dato.Tipo.enXML).Attributes("tipointroduccion").Value = CType(dato.TipoIntroduccion, Integer)
                        End If
                    Next

                    If m_RegistrosIva.Count > 0 Then
                        For Each reg As CRegistroIva In m_RegistrosIva
                            Dim regVat As XmlNode = nodoFact.AppendChild(xmlFactura.CreateElement(C_REGISTRO_IVA))
                            regVat.AppendChild(xmlFactura.CreateElement(C_TIPO_IVA))
                            ' Rates and amounts are stored with "," as the separator, the form
                            ' CrearDatoFactura reads back.
                            regVat.Item(C_TIPO_IVA).InnerText = reg.Tipo.ToString.Replace(".", ",")
                            regVat.AppendChild(xmlFactura.CreateElement(C_BASE_IMPONIBLE))
                            regVat.Item(C_BASE_IMPONIBLE).InnerText = reg.m_BaseImponible.ToString.Replace(".", ",")
                            regVat.Item(C_BASE_IMPONIBLE).Attributes.Append(xmlFactura.CreateAttribute("tipointroduccion"))
                            regVat.Item(C_BASE_IMPONIBLE).Attributes("tipointroduccion").Value = CInt(reg.TipoIntroduccionBase)
                            regVat.AppendChild(xmlFactura.CreateElement(C_IMPORTE_IVA))
                            regVat.Item(C_IMPORTE_IVA).InnerText = reg.m_IVA.ToString.Replace(".", ",")
                            regVat.Item(C_IMPORTE_IVA).Attributes.Append(xmlFactura.CreateAttribute("tipointroduccion"))
                            regVat.Item(C_IMPORTE_IVA).Attributes("tipointroduccion").Value = CInt(reg.TipoIntroduccionIVA)
                        Next
                    End If
                    ' m_ColLineasDetalle must not be Nothing here; every detail value is marked
                    ' Manual and stored with "," decimals.
                    If m_ColLineasDetalle.Count > 0 Then
                        For Each LineaDetalle As CLineaDetalleFactura In m_ColLineasDetalle
                            Dim nodoLinDetallePadre As XmlNode = nodoFact.AppendChild(xmlFactura.CreateElement(C_LINEADETALLE))

                            nodoLinDetallePadre.AppendChild(xmlFactura.CreateElement(C_CodigoProducto))
                            nodoLinDetallePadre.Item(C_CodigoProducto).InnerText = LineaDetalle.CodigoProducto

                            Dim nodo_tipointroduccion As XmlAttribute = xmlFactura.CreateAttribute("tipointroduccion")
                            nodoLinDetallePadre.Item(C_CodigoProducto).Attributes.Append(nodo_tipointroduccion)
                            nodoLinDetallePadre.Item(C_CodigoProducto).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual


                            nodoLinDetallePadre.AppendChild(xmlFactura.CreateElement(C_FECHA))
                            nodoLinDetallePadre.Item(C_FECHA).InnerText = LineaDetalle.Fecha

                            Dim nodoInstroduccion1 As XmlAttribute = xmlFactura.CreateAttribute("tipointroduccion")
                            nodoLinDetallePadre.Item(C_FECHA).Attributes.Append(nodoInstroduccion1)
                            nodoLinDetallePadre.Item(C_FECHA).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual


                            nodoLinDetallePadre.AppendChild(xmlFactura.CreateElement(C_Descripcion))
                            nodoLinDetallePadre.Item(C_Descripcion).InnerText = LineaDetalle.Descripcion

                            Dim nodo_tipointroduccion2 As XmlAttribute = xmlFactura.CreateAttribute("tipointroduccion")
                            nodoLinDetallePadre.Item(C_Descripcion).Attributes.Append(nodo_tipointroduccion2)
                            nodoLinDetallePadre.Item(C_Descripcion).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual


                            nodoLinDetallePadre.AppendChild(xmlFactura.CreateElement(C_Cantidad))
                            nodoLinDetallePadre.Item(C_Cantidad).InnerText = LineaDetalle.Cantidad.ToString.Replace(".", ",")

                            Dim nodoInstroduccion2 As XmlAttribute = xmlFactura.CreateAttribute("tipointroduccion")
                            nodoLinDetallePadre.Item(C_Cantidad).Attributes.Append(nodoInstroduccion2)
                            nodoLinDetallePadre.Item(C_Cantidad).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual


                            nodoLinDetallePadre.AppendChild(xmlFactura.CreateElement(C_Unidades))
                            nodoLinDetallePadre.Item(C_Unidades).InnerText = LineaDetalle.Unidades.ToString.Replace(".", ",")

                            Dim nodoInstroduccion3 As XmlAttribute = xmlFactura.CreateAttribute("tipointroduccion")
                            nodoLinDetallePadre.Item(C_Unidades).Attributes.Append(nodoInstroduccion3)
                            nodoLinDetallePadre.Item(C_Unidades).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual


                            nodoLinDetallePadre.AppendChild(xmlFactura.CreateElement(C_ImporteUnitario))
                            nodoLinDetallePadre.Item(C_ImporteUnitario).InnerText = LineaDetalle.ImporteUnitario.ToString.Replace(".", ",")

                            Dim nodoInstroduccion4 As XmlAttribute = xmlFactura.CreateAttribute("tipointroduccion")
                            nodoLinDetallePadre.Item(C_ImporteUnitario).Attributes.Append(nodoInstroduccion4)
                            nodoLinDetallePadre.Item(C_ImporteUnitario).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual


                            nodoLinDetallePadre.AppendChild(xmlFactura.CreateElement(C_ImporteIVA))
                            nodoLinDetallePadre.Item(C_ImporteIVA).InnerText = LineaDetalle.ImporteIva.ToString.Replace(".", ",")

                            Dim nodoInstroduccion5 As XmlAttribute = xmlFactura.CreateAttribute("tipointroduccion")
                            nodoLinDetallePadre.Item(C_ImporteIVA).Attributes.Append(nodoInstroduccion5)
                            nodoLinDetallePadre.Item(C_ImporteIVA).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual

                            nodoLinDetallePadre.AppendChild(xmlFactura.CreateElement(CImporteTotal))
                            nodoLinDetallePadre.Item(CImporteTotal).InnerText = LineaDetalle.Total.ToString.Replace(".", ",")

                            Dim nodoInstroduccion6 As XmlAttribute = xmlFactura.CreateAttribute("tipointroduccion")
                            nodoLinDetallePadre.Item(CImporteTotal).Attributes.Append(nodoInstroduccion6)
                            nodoLinDetallePadre.Item(CImporteTotal).Attributes("tipointroduccion").Value = CDatoFactura.ETipoIntroduccion.Manual

                        Next

                    End If

                    ' The XML must exist on disk before the period index (indexarFact) and the
                    ' main index refer to it.
                    xmlFactura.Save(m_RutaXML)
                    oPeriodoLiq.indexarFact(xmlFactura, m_RutaXML, m_Datos.Factura.TipoDocumento.Tipo)
                    AnnadirAIndicePrincipal(m_NumOrden, sha1, oPeriodoLiq.Fecha, m_Datos.Factura.TipoDocumento.Tipo)

                    ' The counter is written at position 0 only after everything above has
                    ' succeeded, so a failed registration does not use up a number.
                    If ObtenerNOrd Then
                        bytesData = Encoding.ASCII.GetBytes(CStr(numOrd))
                        file.Position = 0
                        file.Write(bytesData, 0, bytesData.Length)
                    End If

                Finally
                    Try
                        ' The counter stream exists only when ObtenerNOrd is True; closing it
                        ' releases the lock for other stations.
                        If ObtenerNOrd Then file.Close()
                    Catch

                    End Try
                End Try

            Catch ex As Exception
                CUserFact.MensajesError = ex.Message
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Creates indicePrincipal.xml with one Anio per year and twelve Mes elements in each. The
        ''' loop runs from alnum 9 down to -1, eleven passes, each appending the Anio built before
        ''' it, so with current year Y the years are Y-10 through Y.
        ''' </summary>
        Private Sub CrearIndicePrincipal()
            Try
                Dim strRutaDir As String = IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, "indx")
                Dim rutasArchivos As New List(Of String)
                rutasArchivos.AddRange(IO.Directory.GetFiles(strRutaDir))

                Dim sharedFolders As String() = IO.Directory.GetDirectories(strRutaDir)
                For Each folder As String In sharedFolders
                    rutasArchivos.AddRange(IO.Directory.GetFiles(folder))
                Next

                Dim alnum As Integer = 10, contador As Integer = 0

                Dim indexPath As New XmlDocument
                Dim declaration As XmlDeclaration = indexPath.CreateXmlDeclaration("1.0", "utf-8", Nothing)
                indexPath.AppendChild(declaration)
                Dim xmlArchivos As XmlElement = indexPath.CreateElement("Archivos")
                Dim Anio As XmlElement = indexPath.CreateElement("Anio")
                Anio.SetAttribute("numero", (DateTime.Now.Year - alnum).ToString())

                ' The Anio made at the end of the last pass (year Y+1) is never appended.
                For alnum = 9 To -1 Step -1
                    For contador = 1 To 12
                        Dim mes As XmlElement = indexPath.CreateElement("Mes")
                        mes.SetAttribute("numero", contador.ToString())
                        Anio.AppendChild(mes)
                    Next
                    xmlArchivos.AppendChild(Anio)
                    Anio = indexPath.CreateElement("Anio")
                    Anio.SetAttribute("numero", (DateTime.Now.Year - alnum).ToString())
                Next
                indexPath.AppendChild(xmlArchivos)
                indexPath.Save(strRutaDir & "/indicePrincipal.xml")
            Catch ex As Exception
                Log(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Adds an Archivo (SHA1, index path, period text) under the Anio and Mes of the period,
        ''' creating the index file first when it is missing. Earlier entries with the same SHA1 are
        ''' emptied by RemoveAll, which leaves empty Archivo elements behind.
        ''' </summary>
        Private Sub AnnadirAIndicePrincipal(ruta As String, sha1 As String, periodo As String, tipoDocumento As String)

            Try
                Dim strRutaDir As String = IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, "indx")
                Dim rutaArchivo As String = IO.Path.Combine(strRutaDir, "indicePrincipal.xml")
                If Not IO.File.Exists(rutaArchivo) Then CrearIndicePrincipal()

                Dim indiceP As New XmlDocument
                indiceP.Load(rutaArchivo)

                ' Text from "--" onward is cut off before the period is parsed as a date.
                If periodo.Contains("--") Then periodo = periodo.Substring(0, periodo.IndexOf("--"))
                Dim fecha As Date = CDate(periodo)

                Dim archivo As XmlElement = indiceP.CreateElement("Archivo")
                archivo.SetAttribute("SHA1", sha1)
                ruta = rutaArchivoIndice(ruta, tipoDocumento)
                archivo.SetAttribute("Ruta", ruta)
                archivo.SetAttribute("Tiempo", periodo)

                ' The path is relative to the document node, so "Archivos/..." starts at the root
                ' element.
                Dim archivosRepetidos As XmlNodeList = indiceP.SelectNodes(String.Format("Archivos/Anio/Mes/Archivo[@SHA1='{0}']", sha1))
                If archivosRepetidos.Count > 0 Then
                    For Each ar As XmlNode In archivosRepetidos
                        ar.RemoveAll()
                    Next
                End If

                ' A period whose year is not in the index finds no Mes node; the resulting
                ' exception is logged and no entry is added.
                indiceP.SelectSingleNode("/Archivos/Anio[@numero=" & fecha.Year.ToString & "]/Mes[@numero=" & fecha.Month.ToString & "]").AppendChild(archivo)
                indiceP.Save(rutaArchivo)


            Catch ex As Exception
                Log(ex.Message())
            End Try


        End Sub

        ''' <summary>
        ''' Removes the invoice's order from its previous period index, which is the loaded period
        ''' after a reload and the current period otherwise, then adopts the new supplier and
        ''' account when they are given. Returns False only when an exception was logged.
        ''' </summary>
        Private Function cambioPeriodo(oCuentaExplotacion As CCuentaExplotacion, oProveedor As CProveedor) As Boolean
            Try
                Dim strPeriodoLiq As String
                If bFacturaReCargada = True Then
                    strPeriodoLiq = m_PeriodoLiquidacionRec
                Else
                    strPeriodoLiq = m_PeriodoLiquidacion
                End If
                Dim oPeriodoTemp As New CPeriodoLiquidacion(CuentaExplotacion, strPeriodoLiq, Nothing)
                oPeriodoTemp.dexIndexarFact(m_NumOrden, Nothing)

                If Not oProveedor Is Nothing Then m_Proveedor = oProveedor
                If Not oCuentaExplotacion Is Nothing Then m_CuentaExplotacion = oCuentaExplotacion
            Catch ex As Exception
                Log(ex.ToString)
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Same lock-file pattern as CambiarDatos, including the subfolder rule for orders of 10000
        ''' or more, wrapped around ModificarRegistroIva.
        ''' </summary>
        Public Function CambiarRegistroIVA(sRegIVA As String) As Boolean
            Dim carpetaIndx As String = "indx"
            If TipoDocumento = "Nota de Gasto Certificada" Then
                carpetaIndx = "indxNotas"
            ElseIf (TipoDocumento = "Factura Electrónica") Then
                carpetaIndx = "indxElectronica"
            End If
            Dim rutaServidorFile As String = Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx), NumOrden & ".mod")

            Dim nFich As Long
            Dim bCarpetasPartir As Boolean

            If Long.TryParse(NumOrden, nFich) Then
                If Math.Truncate(nFich / 10000) > 0 Then
                    bCarpetasPartir = True
                    rutaServidorFile = Path.Combine(Path.Combine(Path.Combine(CUserFact.m_Configuracion.Procesadas, carpetaIndx), Math.Truncate(nFich / 10000) - 1), NumOrden & ".mod")
                End If
            End If
            Dim file As System.IO.FileStream = Nothing

            Try
                file = System.IO.File.Open(rutaServidorFile, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.None)

                Return ModificarRegistroIva(sRegIVA)

            Finally
                Try
                    file.Close()
                    System.IO.File.Delete(rutaServidorFile)
                Catch
                End Try
            End Try
        End Function
        ''' <summary>
        ''' Changes the IVA register number of a registered invoice: it refuses when the period
        ''' reports this order as closed, updates the period index through ModifRegIva, and on
        ''' success rewrites NUMERO_REGISTRO_IVA in the invoice XML.
        ''' </summary>
        Friend Function ModificarRegistroIva(sRegIva As String) As Boolean
            Try
                If oPeriodoLiq Is Nothing Then oPeriodoLiq = New CPeriodoLiquidacion(CuentaExplotacion, m_PeriodoLiquidacion, Nothing)

                If oPeriodoLiq.EsFacturaCerrada(m_NumOrden) Then

                    Return False
                Else
                    If oPeriodoLiq.ModifRegIva(m_NumOrden, sRegIva) Then

                        m_NumeroRegistroIVA = sRegIva

                        ' The XML is reloaded from m_RutaXML when nothing is in memory, for
                        ' example on an instance that never went through RegistroDocumento.
                        If xmlFactura Is Nothing OrElse Not xmlFactura.HasChildNodes Then
                            xmlFactura = New XmlDocument
                            xmlFactura.Load(m_RutaXML)
                        End If
                        xmlFactura.DocumentElement.SelectSingleNode("//FACTURA/NUMERO_REGISTRO_IVA").InnerText = m_NumeroRegistroIVA
                        xmlFactura.Save(m_RutaXML)
                        Return True
                    End If
                End If
            Catch ex As Exception
                Log(ex)
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Builds periodDir\supplierNIF\documentType for a "month,year" period. With crear False it
        ''' only composes the path (for existence checks), with True it creates each folder; it
        ''' returns 0 on success and 500 after setting MensajesError.
        ''' </summary>
        Private Function crearRutaAlternativa(ByRef rutaAlternativa As String, fecha As String, crear As Boolean) As Integer
            Try
                If EstadoLicencia.VersionNotasDeDespacho Then
                    rutaAlternativa = CUserFact.m_Configuracion.RutaExportacionCSV
                Else
                    Dim periodo As CPeriodoLiquidacion = Nothing

                    periodo = New CPeriodoLiquidacion(CuentaExplotacion, fecha, Nothing)

                    rutaAlternativa = periodo.Directorio
                    If crear Then
                        rutaAlternativa = M_Arrays.CreaRuta(Path.Combine(rutaAlternativa, m_Proveedor.NIF))
                        rutaAlternativa = M_Arrays.CreaRuta(Path.Combine(rutaAlternativa, m_TipoDocumento.Tipo))
                    Else
                        rutaAlternativa = Path.Combine(rutaAlternativa, m_Proveedor.NIF)
                        rutaAlternativa = Path.Combine(rutaAlternativa, m_TipoDocumento.Tipo)
                    End If

                End If
                Return 0
            Catch ex As Exception
                Log(ex)
                CUserFact.MensajesError = ex.Message
                Return 500
            End Try
        End Function
#End Region
#End Region

    End Class

End Namespace
