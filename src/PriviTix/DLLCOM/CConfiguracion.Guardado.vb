' Copies the object's settings into the configuration XML file in one method with four steps. It
' loads the file, creates the options element if it is missing, adds any attribute the element
' lacks, then overwrites each attribute value and saves. The values come from properties and
' fields of the partial class, including the signature, PDF, barcode and OCR properties shown
' beside this method. Their getter rules therefore shape what reaches the file: the page-number
' and rectangle minimums, and the PdfSha fallback. One element ends up holding several text forms
' side by side: "True"/"False" words, "-1"/"0" integers, culture-formatted numbers and raw
' strings. The step that adds missing attributes must come before any value is assigned, and Save
' must come last.
Option Strict Off
Option Explicit On
Imports System.Xml
Namespace DLLCOM


Partial Public Class CConfiguracion
    ''' <summary>
    ''' Writes every option held by this object into the options element of the configuration file
    ''' and saves it back to the same path. The file is loaded first so that other elements of the
    ''' document, and any attributes of the options element not named below, keep their loaded
    ''' values. Nothing here catches exceptions: a missing or malformed file makes Load throw before
    ''' anything is written.
    ''' </summary>
    Public Sub GuardarCambios()
        ' A new XmlDocument is built on every call and dropped when the method ends, so no parsed
        ' state carries over from one save to the next. Each call starts from the file as it is on
        ' disk when Load runs. Any edit made to that file by something else between this Load and
        ' the Save at the end is overwritten by the copy held here.
        Dim XmlDoc As New XmlDocument 'carga las opciones en memoria
        ' The path is logged before Load, so it is already in the log if loading fails.
        QuararelLog.LogServidor(String.Format("Cargando archivo {0}", M_Utilidades.ObtenerArchivoConfiguracion))
        ' Load only succeeds on well-formed XML, and well-formed XML always has a root element.
        ' DocumentElement is therefore never Nothing in the lines below, which use it without a
        ' check. The file written at the end is whatever path ObtenerArchivoConfiguracion returns
        ' when Save is reached.
        XmlDoc.Load(M_Utilidades.ObtenerArchivoConfiguracion)
        'Actualizamos su contenido
        If XmlDoc.DocumentElement(C_OPCIONES) Is Nothing Then
            ' A missing options element is appended as the last child of the root, with its
            ' attributes created empty in this order. That becomes their order in the saved file;
            ' attributes added by the pass below come after them.
            XmlDoc.DocumentElement.AppendChild(XmlDoc.CreateElement(C_OPCIONES))
            ' DocumentElement(C_OPCIONES) returns the first child element of the root with exactly
            ' that name, compared case-sensitively. Right after AppendChild that is the new
            ' element, because none existed before. In a file with two such elements, this method
            ' only ever reads and writes the first one.
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_TIPO_GESTION))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PROGRAMA_IMAGENES))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_COMPRESION_IMAGENES))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_NO_PROCESADAS))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_COPIAROMOVER))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_FACTURASONOTAS))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_BASEDEDATOS))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_BBDD_CONFIG))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_CONTROLDUPLICADOS))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PROCESADAS))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_UTILIZAR_ADF))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_A_PARTIR_DE))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_NO_MOSTRAR_FORM))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_ESCANER_ASOCIADO))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_EXPORTAR_TXT))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_EXPORTAR_XML))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_EXPORTAR_FACTURAE))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_EXPORTAR_CSV))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_CERTIFICADO))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_MOSTRAR_DRIVER_TWAIN))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_DUPLEX))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_OMITIR_TIFF))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_CONFIGURACION_EXTENDIDA))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_MOSTRAR_INFO))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_SELLADO_DE_TIEMPO))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_WEB_SELLADO_DE_TIEMPO))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_USER_SELLADO_DE_TIEMPO))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PAS_SELLADO_DE_TIEMPO))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_RUTA_DE_EXPORTACION_FACTURAE))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_RUTA_EXPORTACION_CSV))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_OCR_INTELIGENTE))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_AUTO_CORREGIR))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_RUTA_GUARDAR_PLANTILLAS))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_RUTAS_PLANTILLAS))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_ANYO_EN_CURSO))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_MES_CURSO))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_INTEGRACION_SAP))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_ACTUALIZACION_AUTOMATICA))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_LOG_MANTENIMIENTO))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_NIVEL_LOG_MANTENIMIENTO))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_AUTODETECTARPROVEEDORES))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_LEERIMPORTE))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_GESTIONPERIODOSCERRADOS))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_DIRCONFIGAUTOPROVEEDORES))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_MOSTRARSIEMPREAUTOPROV))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_XML_CONFIG_PROVEEDORES))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_XML_CONFIG_CUENTAS_EXPLOTACION))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_XML_CONFIG_IMPUESTOOS))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_XML_CONFIG_TIPO_DOCUMENTOS))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_SELECCION_TIPO_IMPUESTOS))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_XML_CONFIG_TIPO_DATOS))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_MOSTRAR_POR_NOMBRE))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_CUENTA_POR_DEFECTO))

            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_EXTENDER_PLUGIN))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_EJECUTAR_PLUGINS_AL_REGISTRAR))
            ' These three warning attributes are created here for a new element and checked again
            ' near the end of the pass below. That later check lets an older element that lacks
            ' them gain them, appended after its existing attributes.
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_NO_MOSTRAR_AVISO_90))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_NO_MOSTRAR_AVISO_95))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_MOSTRAR_AVISO_CADA_DIA))


            ' The four DocDigitizer attributes and the zone-order attribute are created together
            ' here. The pass below checks the DocDigitizer ones right after the CSV export flag
            ' and the zone-order one much later. The difference only matters for where missing
            ' attributes land in an existing element.
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_DOCDIGITIZER))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_DOCDIGITIZER_URL))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_DOCDIGITIZER_PASS))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_DOCDIGITIZER_CONCEPTOS))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_ORDENZONAS_NOCONTABLES_CONTABLES))

            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_ICONO))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_NOMBRE_PROGRAMA))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_COLORDEFONDO))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_VERSION))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_ADVERTENCIASOCR))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PAGINASEPARADORA))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_CONTADOR_SEPARADOR))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_USARTWAIN32))
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_RECARGARBUSQUEDA))
            ' Every attribute created in this block is also checked by the pass that follows.
            ' Leaving a name out here would not make any later assignment fail; that attribute
            ' would just be appended by the pass and sit further along in the saved order.
            XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_SELECCIONARCERTIFICADOALESCANEAR))

        End If
        ' This pass runs whether or not the options element was just created. It adds any
        ' attribute the loaded file lacks, so a file written before an option existed gains that
        ' option here with an empty value. Attributes that are already present are left alone, so
        ' their loaded values survive until the assignments below. Every attribute assigned
        ' further down must have a check in this list. Without one, Attributes(name) returns
        ' Nothing and setting its Value throws a NullReferenceException.
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_TIPO_GESTION) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_TIPO_GESTION))
        ' Attributes(name) matches the qualified name exactly, including letter case. An attribute
        ' already in the file whose name differs only in case therefore counts as missing. A
        ' second, empty attribute is appended and receives the value, and the differently cased
        ' one stays in the file untouched.
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PROGRAMA_IMAGENES) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PROGRAMA_IMAGENES))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_COMPRESION_IMAGENES) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_COMPRESION_IMAGENES))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_NO_PROCESADAS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_NO_PROCESADAS))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PROCESADAS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PROCESADAS))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_UTILIZAR_ADF) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_UTILIZAR_ADF))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_A_PARTIR_DE) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_A_PARTIR_DE))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_NO_MOSTRAR_FORM) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_NO_MOSTRAR_FORM))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_COPIAROMOVER) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_COPIAROMOVER))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_FACTURASONOTAS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_FACTURASONOTAS))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_BASEDEDATOS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_BASEDEDATOS))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_BBDD_CONFIG) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_BBDD_CONFIG))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_CONTROLDUPLICADOS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_CONTROLDUPLICADOS))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ESCANER_ASOCIADO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_ESCANER_ASOCIADO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_EXPORTAR_TXT) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_EXPORTAR_TXT))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_EXPORTAR_XML) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_EXPORTAR_XML))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_EXPORTAR_FACTURAE) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_EXPORTAR_FACTURAE))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_EXPORTAR_CSV) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_EXPORTAR_CSV))

        ' The pass appends missing attributes at the end of the element, in the order of these
        ' checks. For example, a file that has everything down to the CSV export flag but none of
        ' the DocDigitizer attributes gains these four after its existing ones, in this order.
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_DOCDIGITIZER) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_DOCDIGITIZER))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_DOCDIGITIZER_URL) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_DOCDIGITIZER_URL))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_DOCDIGITIZER_PASS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_DOCDIGITIZER_PASS))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_DOCDIGITIZER_CONCEPTOS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_DOCDIGITIZER_CONCEPTOS))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_CERTIFICADO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_CERTIFICADO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MOSTRAR_DRIVER_TWAIN) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_MOSTRAR_DRIVER_TWAIN))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_OMITIR_TIFF) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_OMITIR_TIFF))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_DUPLEX) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_DUPLEX))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_CONFIGURACION_EXTENDIDA) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_CONFIGURACION_EXTENDIDA))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MOSTRAR_INFO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_MOSTRAR_INFO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_SELLADO_DE_TIEMPO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_SELLADO_DE_TIEMPO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_WEB_SELLADO_DE_TIEMPO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_WEB_SELLADO_DE_TIEMPO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_USER_SELLADO_DE_TIEMPO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_USER_SELLADO_DE_TIEMPO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PAS_SELLADO_DE_TIEMPO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PAS_SELLADO_DE_TIEMPO))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_RUTA_DE_EXPORTACION_FACTURAE) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_RUTA_DE_EXPORTACION_FACTURAE))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_RUTA_EXPORTACION_CSV) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_RUTA_EXPORTACION_CSV))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_OCR_INTELIGENTE) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_OCR_INTELIGENTE))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_AUTO_CORREGIR) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_AUTO_CORREGIR))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_RUTA_GUARDAR_PLANTILLAS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_RUTA_GUARDAR_PLANTILLAS))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_RUTAS_PLANTILLAS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_RUTAS_PLANTILLAS))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ANYO_EN_CURSO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_ANYO_EN_CURSO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MES_CURSO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_MES_CURSO))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_INTEGRACION_SAP) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_INTEGRACION_SAP))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ACTUALIZACION_AUTOMATICA) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_ACTUALIZACION_AUTOMATICA))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_LOG_MANTENIMIENTO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_LOG_MANTENIMIENTO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_NIVEL_LOG_MANTENIMIENTO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_NIVEL_LOG_MANTENIMIENTO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_AUTODETECTARPROVEEDORES) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_AUTODETECTARPROVEEDORES))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_LEERIMPORTE) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_LEERIMPORTE))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_GESTIONPERIODOSCERRADOS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_GESTIONPERIODOSCERRADOS))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_DIRCONFIGAUTOPROVEEDORES) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_DIRCONFIGAUTOPROVEEDORES))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MOSTRARSIEMPREAUTOPROV) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_MOSTRARSIEMPREAUTOPROV))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_XML_CONFIG_PROVEEDORES) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_XML_CONFIG_PROVEEDORES))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_XML_CONFIG_CUENTAS_EXPLOTACION) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_XML_CONFIG_CUENTAS_EXPLOTACION))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_XML_CONFIG_IMPUESTOOS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_XML_CONFIG_IMPUESTOOS))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_XML_CONFIG_TIPO_DOCUMENTOS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_XML_CONFIG_TIPO_DOCUMENTOS))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_SELECCION_TIPO_IMPUESTOS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_SELECCION_TIPO_IMPUESTOS))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_XML_CONFIG_TIPO_DATOS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_XML_CONFIG_TIPO_DATOS))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MOSTRAR_POR_NOMBRE) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_MOSTRAR_POR_NOMBRE))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_CUENTA_POR_DEFECTO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_CUENTA_POR_DEFECTO))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_EXTENDER_PLUGIN) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_EXTENDER_PLUGIN))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_EJECUTAR_PLUGINS_AL_REGISTRAR) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_EJECUTAR_PLUGINS_AL_REGISTRAR))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ORDENZONAS_NOCONTABLES_CONTABLES) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_ORDENZONAS_NOCONTABLES_CONTABLES))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ICONO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_ICONO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_NOMBRE_PROGRAMA) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_NOMBRE_PROGRAMA))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_COLORDEFONDO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_COLORDEFONDO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_VERSION) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_VERSION))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ADVERTENCIASOCR) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_ADVERTENCIASOCR))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PAGINASEPARADORA) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PAGINASEPARADORA))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_CONTADOR_SEPARADOR) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_CONTADOR_SEPARADOR))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_USARTWAIN32) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_USARTWAIN32))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_RECARGARBUSQUEDA) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_RECARGARBUSQUEDA))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_SELECCIONARCERTIFICADOALESCANEAR) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_SELECCIONARCERTIFICADOALESCANEAR))

        ' Most attributes from here down are not in the creation block above. Even a newly created
        ' options element gets them only through this pass.
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_HACERFIRMAVISIBLE) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_HACERFIRMAVISIBLE))
        ' ENI and its organ and document-type attributes appear only in this pass, never in the
        ' creation block. A newly created options element therefore gets them right after the
        ' visible-signature flag, well after the older options.
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ENI) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_ENI))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ORGANO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_ORGANO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_TIPODOCUMENTAL) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_TIPODOCUMENTAL))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_OCULTARINFORMACIONVALIDEZFIRMAVISBLE) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_OCULTARINFORMACIONVALIDEZFIRMAVISBLE))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_TEXTOPERSONALIZADOFIRMAVISIBLE) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_TEXTOPERSONALIZADOFIRMAVISIBLE))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_TEXTOPERSONALIZADO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_TEXTOPERSONALIZADO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PAGINADONDEDIBUJARPRIMERAFIRMAPRIMERAPAGINA) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PAGINADONDEDIBUJARPRIMERAFIRMAPRIMERAPAGINA))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PAGINADONDEDIBUJARFIRMAULTIMAPAGINA) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PAGINADONDEDIBUJARFIRMAULTIMAPAGINA))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PAGINADONDEDIBUJARFIRMANUMEROFIJO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PAGINADONDEDIBUJARFIRMANUMEROFIJO))
        ' Once a save has run, this attribute always holds a number of at least 2. The value
        ' written to it later comes from the clamped getter, so whatever was set below 2 never
        ' reaches the file.
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_NUMEROPAGINADIBUJARFIRMA) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_NUMEROPAGINADIBUJARFIRMA))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_INCLUIRINFORMACIONVISIBLEFIRMATODASPAGINAS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_INCLUIRINFORMACIONVISIBLEFIRMATODASPAGINAS))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_POSICIONTAMANORECTANGULOFIRMAPORDEFECTO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_POSICIONTAMANORECTANGULOFIRMAPORDEFECTO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_POSICIONTAMANORECTANGULOFIRMAPERSONALIZADO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_POSICIONTAMANORECTANGULOFIRMAPERSONALIZADO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_COORDENADAHORIZONTAL) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_COORDENADAHORIZONTAL))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_COORDENADAVERTICAL) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_COORDENADAVERTICAL))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_DIMENSIONANCHO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_DIMENSIONANCHO))
        ' Width and height are checked separately here. Their later writes go through getters that
        ' apply the 0.2 minimum, so after a save both attributes hold a value of at least 0.2.
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_DIMENSIONALTO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_DIMENSIONALTO))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PDFENCRIPTAR) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PDFENCRIPTAR))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PDFENCRIPTARCONTRASENAPROPETARIO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PDFENCRIPTARCONTRASENAPROPETARIO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PDFENCRIPTARCONTRASENAUSUARIO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PDFENCRIPTARCONTRASENAUSUARIO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PDFADDMETADATOS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PDFADDMETADATOS))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_CONVERTIRPDFA) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_CONVERTIRPDFA))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_RUTAARCHIVOMETADATOS) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_RUTAARCHIVOMETADATOS))

        ' The SHA attribute is checked apart from the other PDF attributes. A newly added one
        ' starts empty, but the later write goes through the PdfSha getter, so it does not stay
        ' empty once this save finishes.
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PDFSHA) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PDFSHA))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_IMAGENFIRMAPATH) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_IMAGENFIRMAPATH))

        ' None of the barcode and TIFF attributes here is in the creation block. Even a brand-new
        ' options element receives them only through these checks, appended after the signature
        ' and PDF attributes.
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_SeparacionPorCodigoDeBarras) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_SeparacionPorCodigoDeBarras))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PosicioncodigoBarras) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_PosicioncodigoBarras))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_TipoEsperadoCodigoBarras) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_TipoEsperadoCodigoBarras))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_TipoCompresionTif) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_TipoCompresionTif))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MascaraBusquedaCodeBar) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_MascaraBusquedaCodeBar))
        ' These three are also in the creation block. For an element created moments ago these
        ' checks find the attributes present and do nothing. They only take effect for an existing
        ' element written before these options were added.
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_NO_MOSTRAR_AVISO_90) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_NO_MOSTRAR_AVISO_90))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_NO_MOSTRAR_AVISO_95) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_NO_MOSTRAR_AVISO_95))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MOSTRAR_AVISO_CADA_DIA) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_MOSTRAR_AVISO_CADA_DIA))


        ' The OCR attributes are checked only here. They land after every other attribute in a
        ' newly created element, with the zoom flag and then the document-type attribute last.
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_UTILIZAR_OCR_COGNITIVO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_UTILIZAR_OCR_COGNITIVO))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_OCR_COGNITIVO_KEY) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_OCR_COGNITIVO_KEY))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_OCR_COGNITIVO_EXTREMO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_OCR_COGNITIVO_EXTREMO))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_UTILIZAR_OCR_FormRecognizer) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_UTILIZAR_OCR_FormRecognizer))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_GetConceptos_OCR_FormRecognizer) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_GetConceptos_OCR_FormRecognizer))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_OCR_FormRecognizer_KEY) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_OCR_FormRecognizer_KEY))
        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_OCR_FormRecognizer_EXTREMO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_OCR_FormRecognizer_EXTREMO))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MOSTRAR_CUADRO_ZOOM) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_MOSTRAR_CUADRO_ZOOM))

        If XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_TIPO_DOCUMENTO) Is Nothing Then XmlDoc.DocumentElement(C_OPCIONES).Attributes.Append(XmlDoc.CreateAttribute(C_TIPO_DOCUMENTO))


        ' CStr turns a Boolean into "True" or "False" and a number into its text in the current
        ' culture. Whoever reads the file back has to parse the same forms.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_TIPO_GESTION).Value = CStr(TipoGestion)
        ' Setting Value never moves an attribute, so the order of the assignments from here down
        ' has no effect on the saved layout. Only the creation block and the pass above decide
        ' where each attribute sits.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PROGRAMA_IMAGENES).Value = CStr(ProgramaImagenes)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_COMPRESION_IMAGENES).Value = CStr(CompresionImagenes)
        ' These are assigned without conversion. Under Option Strict Off, any non-String value
        ' here and in the later direct assignments is converted implicitly, as CStr would do.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_NO_PROCESADAS).Value = NoProcesadas
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PROCESADAS).Value = Procesadas
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_UTILIZAR_ADF).Value = CStr(utilizarADF)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_A_PARTIR_DE).Value = CStr(APartirDE)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_NO_MOSTRAR_FORM).Value = CStr(NoMostrarForm)
        ' CopiarOMover, FacturasONotas, Basededatos and ControlDuplicados are Integer properties
        ' with no range check. Whatever number they hold reaches the file as its digits; for
        ' example, -3 is written as "-3" and 2 as "2".
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_COPIAROMOVER).Value = CStr(CopiarOMover)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_FACTURASONOTAS).Value = CStr(FacturasONotas)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_BASEDEDATOS).Value = CStr(Basededatos)
        ' BBDDConfig is written as a separate attribute from Basededatos, with no conversion call.
        ' An empty string leaves the attribute present with an empty value rather than removing
        ' it.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_BBDD_CONFIG).Value = BBDDConfig
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_CONTROLDUPLICADOS).Value = CStr(ControlDuplicados)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ESCANER_ASOCIADO).Value = EscanerAsociado
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_EXPORTAR_TXT).Value = CStr(ExportarTXT)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_EXPORTAR_XML).Value = CStr(ExportarXML)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_EXPORTAR_FACTURAE).Value = CStr(ExportarFacturaE)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_EXPORTAR_CSV).Value = CStr(ExportarCSV)

        ' The DocDigitizer flag goes through CStr, while its URL, password and concepts below are
        ' handled as text.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_DOCDIGITIZER).Value = CStr(DocDigitizer)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_DOCDIGITIZER_URL).Value = DocDigitizerUrl
        ' The If operator swaps Nothing for an empty string, so Encriptar always receives a string
        ' from this line. This is the only value in the method passed through M_Encriptar before
        ' it is stored.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_DOCDIGITIZER_PASS).Value = M_Encriptar.Encriptar(If(DocDigitizerPass, ""), "")
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_DOCDIGITIZER_CONCEPTOS).Value = DocDigitizerConceptos

        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_CERTIFICADO).Value = Certificado
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MOSTRAR_DRIVER_TWAIN).Value = CStr(MostrarDriverTwain)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_DUPLEX).Value = CStr(Duplex)

        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_OMITIR_TIFF).Value = CStr(OmitirTIFF)

        ' A non-empty m_ConfiguracionExtendida_Real takes precedence over the
        ' ConfiguracionExtendida property. Nothing or an empty string falls back to the property.
        ' The same rule applies below to the providers, accounts, taxes, document types and data
        ' types attributes.
        If String.IsNullOrEmpty(m_ConfiguracionExtendida_Real) Then
            ' When the field is Nothing or empty, the property is written whatever it returns,
            ' even if that is empty too. The attribute then ends up empty.
            XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_CONFIGURACION_EXTENDIDA).Value = ConfiguracionExtendida
        Else
            ' In this branch the ConfiguracionExtendida getter is never called. Whatever that
            ' getter would compute plays no part in the save; the same holds for the property in
            ' each Else branch further down.
            XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_CONFIGURACION_EXTENDIDA).Value = m_ConfiguracionExtendida_Real
        End If

        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MOSTRAR_INFO).Value = CStr(MostrarInfo)
        ' The timestamp flag goes through CStr, while the web address, user and password for it
        ' are written as text.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_SELLADO_DE_TIEMPO).Value = CStr(SelladoTiempo)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_WEB_SELLADO_DE_TIEMPO).Value = WebSelladoTiempo
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_USER_SELLADO_DE_TIEMPO).Value = UserSelladoTiempo
        ' Unlike the lines around it, which read properties, this line reads the field
        ' m_PasSelladoTiempo directly. The attribute receives exactly the text that field holds at
        ' this point.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PAS_SELLADO_DE_TIEMPO).Value = m_PasSelladoTiempo


        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_RUTA_DE_EXPORTACION_FACTURAE).Value = RutaExportacionFacturaE
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_RUTA_EXPORTACION_CSV).Value = RutaExportacionCSV

        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_OCR_INTELIGENTE).Value = CStr(OCRInteligente)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_AUTO_CORREGIR).Value = CStr(AutoCorregir)

        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_RUTA_GUARDAR_PLANTILLAS).Value = RutaGuardarPlantillas
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_RUTAS_PLANTILLAS).Value = RutasPlantillas
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ANYO_EN_CURSO).Value = CStr(AnyoCurso)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MES_CURSO).Value = CStr(MesCurso)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_INTEGRACION_SAP).Value = CStr(IntegracionSap)

        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ACTUALIZACION_AUTOMATICA).Value = CStr(ActualizacionAutomatica)

        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_LOG_MANTENIMIENTO).Value = CStr(LogMantenimiento)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_NIVEL_LOG_MANTENIMIENTO).Value = CStr(NivelLogMantenimiento)

        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_AUTODETECTARPROVEEDORES).Value = CStr(AutoDetectarProveedores)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_LEERIMPORTE).Value = CStr(LeerImporte)


        ' GestionPeriodosCerrados is an Integer with no range check, so any whole number it holds
        ' is stored as its digits.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_GESTIONPERIODOSCERRADOS).Value = CStr(GestionPeriodosCerrados)

        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_DIRCONFIGAUTOPROVEEDORES).Value = DirConfigAutoProveedores
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MOSTRARSIEMPREAUTOPROV).Value = CStr(MostrarSiempreAutoProv)

        ' Same precedence rule: m_proveedores_real when it holds text, otherwise
        ' XMLConfigProveedores.
        If String.IsNullOrEmpty(m_proveedores_real) Then
            XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_XML_CONFIG_PROVEEDORES).Value = XMLConfigProveedores
        Else
            ' For example, when m_proveedores_real holds text, that text is saved as is and
            ' XMLConfigProveedores is not read at all.
            XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_XML_CONFIG_PROVEEDORES).Value = m_proveedores_real
        End If

        ' Same precedence rule: m_cuentas_real when it holds text, otherwise
        ' XMLConfigCuentasExplotacion.
        If String.IsNullOrEmpty(m_cuentas_real) Then
            XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_XML_CONFIG_CUENTAS_EXPLOTACION).Value = XMLConfigCuentasExplotacion
        Else
            XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_XML_CONFIG_CUENTAS_EXPLOTACION).Value = m_cuentas_real
        End If


        ' Same precedence rule: m_impuestos_real when it holds text, otherwise XMLConfigImpuestos.
        If String.IsNullOrEmpty(m_impuestos_real) Then
            XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_XML_CONFIG_IMPUESTOOS).Value = XMLConfigImpuestos
        Else
            XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_XML_CONFIG_IMPUESTOOS).Value = m_impuestos_real
        End If

        ' Same precedence rule: m_tiposdocumentos_real when it holds text, otherwise
        ' XMLConfigTiposDocumentos.
        If String.IsNullOrEmpty(m_tiposdocumentos_real) Then
            XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_XML_CONFIG_TIPO_DOCUMENTOS).Value = XMLConfigTiposDocumentos
        Else
            XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_XML_CONFIG_TIPO_DOCUMENTOS).Value = m_tiposdocumentos_real
        End If

        ' SeleccionTipoImpuestos sits among the field-first blocks but follows no such rule. It is
        ' always taken from the property, with no conversion call.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_SELECCION_TIPO_IMPUESTOS).Value = SeleccionTipoImpuestos

        ' Same precedence rule: m_tiposdatos_real when it holds text, otherwise
        ' XMLConfigTiposDatos.
        If String.IsNullOrEmpty(m_tiposdatos_real) Then
            XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_XML_CONFIG_TIPO_DATOS).Value = XMLConfigTiposDatos
        Else
            XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_XML_CONFIG_TIPO_DATOS).Value = m_tiposdatos_real
        End If


        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MOSTRAR_POR_NOMBRE).Value = CStr(MostrarPorNombre)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_CUENTA_POR_DEFECTO).Value = CuentaPorDefecto
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_EXTENDER_PLUGIN).Value = CStr(ExtenderPlugins)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_EJECUTAR_PLUGINS_AL_REGISTRAR).Value = CStr(EjecutarPluginsAlRegistrar)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ORDENZONAS_NOCONTABLES_CONTABLES).Value = CStr(OrdenZonasNoContablesContables)

        ' The four branding values are written with no conversion call. An empty string gives an
        ' empty attribute rather than removing it.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ICONO).Value = Icono
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_NOMBRE_PROGRAMA).Value = NombrePrograma
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_COLORDEFONDO).Value = ColorDeFondo
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_VERSION).Value = Version

        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ADVERTENCIASOCR).Value = CStr(AdvertenciasOCR)

        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PAGINASEPARADORA).Value = CStr(PaginaSeparadora)
        ' ContadorSeparador is an Integer with no range check, so any whole number is stored as
        ' its digits.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_CONTADOR_SEPARADOR).Value = CStr(ContadorSeparador)
        ' For an Integer, ToString and CStr produce the same text, so this stores the same form as
        ' the CStr lines around it.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_USARTWAIN32).Value = USarTwain32.ToString
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_RECARGARBUSQUEDA).Value = CStr(RecargarBusqueda)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_SELECCIONARCERTIFICADOALESCANEAR).Value = CStr(SeleccionarCertificadoAlEscanear)


        ' These values go through CInt before ToString, unlike the CStr writes above. For a
        ' Boolean source, True is stored as "-1" and False as "0". Whatever reads them back must
        ' accept that form, not "True" or "False".
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_HACERFIRMAVISIBLE).Value = CInt(HacerfirmaVisible).ToString
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_OCULTARINFORMACIONVALIDEZFIRMAVISBLE).Value = CInt(OcultarInformacionValidezEnfirmaVisible).ToString
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_TEXTOPERSONALIZADOFIRMAVISIBLE).Value = CInt(TextoPersonalizadoFirmaVisible).ToString
        ' Only a non-empty text is written. Setting TextoPersonalizado to Nothing or an empty
        ' string leaves the attribute holding whatever the file had before. A newly created
        ' attribute stays empty.
        If Not String.IsNullOrEmpty(TextoPersonalizado) Then XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_TEXTOPERSONALIZADO).Value = TextoPersonalizado
        ' The three page choices are written one by one, so the file can hold -1 for more than one
        ' of them, or 0 for all three, depending on how the properties were set.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PAGINADONDEDIBUJARPRIMERAFIRMAPRIMERAPAGINA).Value = CInt(PaginaDondeDibujarFirmaPrimeraPagina).ToString
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PAGINADONDEDIBUJARFIRMAULTIMAPAGINA).Value = CInt(PaginaDondeDibujarFirmaUltimaPagina).ToString
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PAGINADONDEDIBUJARFIRMANUMEROFIJO).Value = CInt(PaginaDondeDibujarFirmaNumeroFijo).ToString
        ' This value is written as a plain number, not in the -1/0 form, and through its getter. A
        ' stored 0 or 1 is saved as "2", and the file does not keep the number that was set. A
        ' non-integer such as 2.5 follows the culture rule for decimal separators described below.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_NUMEROPAGINADIBUJARFIRMA).Value = NumeroPaginaDibujarFirma.ToString
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_INCLUIRINFORMACIONVISIBLEFIRMATODASPAGINAS).Value = CInt(IncluirInformacionVisibleFirmaTodasPaginas).ToString
        ' The default and custom rectangle flags are written independently, so the file can hold
        ' -1 for both or 0 for both.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_POSICIONTAMANORECTANGULOFIRMAPORDEFECTO).Value = CInt(PosicionTamanorectanguloFirmaPorDefecto).ToString
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_POSICIONTAMANORECTANGULOFIRMAPERSONALIZADO).Value = CInt(PosicionTamanorectanguloFirmaPersonalizado).ToString
        ' ToString on a number uses the current culture, so a non-integer value is written with
        ' the machine's decimal separator. For example, 12.5 becomes "12,5" under a Spanish locale
        ' and "12.5" under an English one. The reader has to parse with the same culture. This
        ' applies to all four coordinate and dimension values here.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_COORDENADAHORIZONTAL).Value = PosicionTamanoRectanguloCoordenadasDimensiones_CoordenaHorizontal.ToString
        ' Neither coordinate has a minimum, so zero or a negative value is written as it stands.
        ' For example, -1.5 becomes "-1.5" or "-1,5" depending on the culture.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_COORDENADAVERTICAL).Value = PosicionTamanoRectanguloCoordenadasDimensiones_CoordenadaVertical.ToString
        ' Width and height are read through their clamping getters. A raw 0.1 is written as "0.2"
        ' (or "0,2"), and the file keeps no trace of the smaller value. The raw height is still
        ' available through the underscore auto-property, but this save does not use it.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_DIMENSIONANCHO).Value = PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho.ToString
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_POSICIONTAMANORECTANGULOCOORDENADASDIMENSIONES_DIMENSIONALTO).Value = PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAlto.ToString
        ' The encryption flag uses the -1/0 form. The two passwords below are written whether the
        ' flag is -1 or 0, so clearing the flag does not clear them from the file. They go in as
        ' held, with no M_Encriptar call.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PDFENCRIPTAR).Value = CInt(PdfEncriptar).ToString
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PDFENCRIPTARCONTRASENAPROPETARIO).Value = PdfEncriptarContrasenaPropetario
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PDFENCRIPTARCONTRASENAUSUARIO).Value = PdfEncriptarContrasenaUsuario
        ' The metadata and PDF/A flags use the -1/0 form. The metadata path below is written as
        ' text whatever either flag holds.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PDFADDMETADATOS).Value = CInt(PdfAddMetadatos).ToString
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_CONVERTIRPDFA).Value = CInt(ConvertirPdftoPdfA).ToString
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_RUTAARCHIVOMETADATOS).Value = RutaArchivoMetadatos
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_IMAGENFIRMAPATH).Value = ImagenFirmaPath


        ' Because of the PdfSha getter, an empty stored value is written here as "256". A file
        ' whose attribute was empty holds "256" after this save.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PDFSHA).Value = PdfSha

        ' SeparacionPorCodigoDeBarras uses ToString on an Integer, which gives the same digits as
        ' CStr. TipoCompresionTif below uses CStr to the same effect.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_SeparacionPorCodigoDeBarras).Value = SeparacionPorCodigoDeBarras.ToString
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_PosicioncodigoBarras).Value = PosicioncodigoBarras
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_TipoEsperadoCodigoBarras).Value = TipoEsperadoCodigoBarras
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_TipoCompresionTif).Value = CStr(TipoCompresionTif)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MascaraBusquedaCodeBar).Value = MascaraBusquedaCodeBar

        ' Its setter only keeps 0 or 1, so a value set through the property is stored as "0" or
        ' "1". NoMostrarAviso95 on the next line may be stored as any whole number.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_NO_MOSTRAR_AVISO_90).Value = CStr(NoMostrarAviso90)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_NO_MOSTRAR_AVISO_95).Value = CStr(NoMostrarAviso95)
        ' MostrarAvisoCadaDia is a String, so its text is stored with no conversion and no format
        ' check.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MOSTRAR_AVISO_CADA_DIA).Value = MostrarAvisoCadaDia


        ' Boolean.ToString gives "True" or "False", the same text as CStr. The OCR and zoom flags
        ' are therefore stored in the word form, not the -1/0 form used for the signature and PDF
        ' flags, and whatever reads them back must parse the words.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_UTILIZAR_OCR_COGNITIVO).Value = UtilizarOCRcognitivo.ToString
        ' Both OCR keys and both endpoints go in as held, with no M_Encriptar call, unlike the
        ' DocDigitizer password.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_OCR_COGNITIVO_KEY).Value = OcrCognitivoKey
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_OCR_COGNITIVO_EXTREMO).Value = OcrCognitivoExtremo

        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_UTILIZAR_OCR_FormRecognizer).Value = UtilizarOCRFormRecognizer.ToString
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_OCR_FormRecognizer_KEY).Value = OCRFormRecognizerKey
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_OCR_FormRecognizer_EXTREMO).Value = OCRFormRecognizerExtremo

        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_GetConceptos_OCR_FormRecognizer).Value = GetConceptosOCRFormRecognizer.ToString
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_TIPO_DOCUMENTO).Value = TipoDocumento
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_MOSTRAR_CUADRO_ZOOM).Value = MostrarCuadroZoomDatos.ToString

        ' ENI goes through CStr, so it is stored as "True" or "False", unlike the signature flags
        ' above that use the -1/0 form. The organ and document type follow as plain text.
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ENI).Value = CStr(ENI)
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_ORGANO).Value = ENI_Organo
        XmlDoc.DocumentElement(C_OPCIONES).Attributes(C_TIPODOCUMENTAL).Value = ENI_TipoDocumental

        ' All changes above are made in memory only, so if any earlier step throws, the file on
        ' disk is left as it was. The path is asked for again here, and the save overwrites that
        ' file.
        XmlDoc.Save(M_Utilidades.ObtenerArchivoConfiguracion)

    End Sub

End Class


End Namespace
