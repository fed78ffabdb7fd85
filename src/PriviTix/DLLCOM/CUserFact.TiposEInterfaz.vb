' Declares the data shapes and the COM dispatch interface of the partial class CUserFact, through
' which COM clients reach its scanning, document splitting, PDF signing, supplier detection,
' licence and web API upload features. The private enum and structures tag a value or a tax
' identifier with extra data for internal use. The public structures hand code and description
' pairs and web API results back to callers. Each interface member carries a fixed DispId and the
' interface a fixed GUID, so those numbers form the binary contract that late-bound callers depend
' on.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports System.Net.Security
Imports System.Collections.Generic

Imports OpcionesFirma.CertUtil_
Imports GalreTec.SignPdf

Imports GalreTec.CoordsPlantillaFirma

Imports System.IO.Compression
Imports System.Runtime.Serialization.Formatters.Binary
Imports TiffImage
Imports BelraFen
Imports Newtonsoft
Imports LorroRa

Namespace DLLCOM

    Partial Public Class CUserFact

        ''' <summary>
        ''' Every member has an explicit value, so the Integer behind each name stays the same even
        ''' if members are reordered; any stored or compared Integer form relies on 0 for Nombre
        ''' through 5 for Frase.
        ''' </summary>
        Private Enum EAcepcionAutoProv As Integer
            Nombre = 0
            Telefono = 1
            Email = 2
            CCC = 3
            Web = 4
            Frase = 5
        End Enum

        ''' <summary>
        ''' Public pair of a unit name and its code, returned to COM callers as a value type.
        ''' </summary>
        Public Structure Organo
            Public Unidad As String
            Public Codigo As String
        End Structure

        ''' <summary>
        ''' Tags a raw string with one of the six kinds in EAcepcionAutoProv; being a Structure, it
        ''' is copied on every assignment.
        ''' </summary>
        Private Structure SIdentificadorAutoProv
            Public diccionario As EAcepcionAutoProv
            Public valor As String
        End Structure

        ''' <summary>
        ''' Pairs a NIF string with a UShort counter, so the counter only holds 0 to 65535, and
        ''' Visual Basic arithmetic that goes past 65535 throws OverflowException unless overflow
        ''' checks are off. Because this is a Structure, list(i).rep cannot be assigned directly:
        ''' read the element, change the copy, then write it back.
        ''' </summary>
        Private Structure SNifCandidato
            Public nif As String
            Public rep As UShort
        End Structure

        ''' <summary>
        ''' Description and code pair, laid out the same way as Organo but kept as a distinct type.
        ''' </summary>
        Public Structure TipoDocumental
            Public Descripcion As String
            Public Codigo As String
        End Structure

        ''' <summary>
        ''' Result type of SubirArchivoWebapi and FirmarArchivoWebapi; StatusCode is a plain Integer
        ''' and Message is free text alongside it.
        ''' </summary>
        Public Structure WebApiResponse
            Public StatusCode As Integer
            Public Message As String
        End Structure

        ''' <summary>
        ''' The GUID is the interface identifier that registered clients bind to; changing it, or
        ''' any DispId below, breaks callers built against the current values even when the member
        ''' names stay the same.
        ''' </summary>
        <Guid("0BCFFB7A-3E5F-4985-B4F4-2E1821FA9081")>
        <ComVisible(True)>
        Public Interface _CUserFact

            ''' <summary>
            ''' Configuracion is the only read/write property in the interface; every other property
            ''' is ReadOnly.
            ''' </summary>
            <DispId(1)>
            Property Configuracion() As CConfiguracion

            'Excepciones
            <DispId(7)>
            ReadOnly Property UltimaExcepcion() As String

            ''' <summary>
            ''' COM has no overloading, so each CasoExcepcion overload gets its own DispId: this one
            ''' takes an Integer code and returns a String, and the next goes from String to
            ''' Integer.
            ''' </summary>
            <DispId(8)>
            Function CasoExcepcion(ByVal Codigo As Integer) As String

            ''' <summary>
            ''' Reached through DispId 9, separately from the Integer overload at 8.
            ''' </summary>
            <DispId(9)>
            Function CasoExcepcion(ByVal strExcepcion As String) As Integer

            'Drivers
            <DispId(10)>
            Function MostrarFormPanelPrincipal(cuentaExplotacion As CCuentaExplotacion) As Boolean

            ''' <summary>
            ''' The parameterless form is dispatched through 11, not 10, so a late-bound caller
            ''' picks the overload by DispId.
            ''' </summary>
            <DispId(11)>
            Function MostrarFormPanelPrincipal() As Boolean

            'Métodos para el escáner
            ''' <summary>
            ''' Funcion que procesa el proceso de digitalización
            ''' </summary>
            ''' <param name="TipoFactura">Parámetro que indica el tipo de documento que se va a digitalizar</param>
            ''' <param name="CarpetaResultados">Carpeta en la que se almacenan las facturas firmadas</param>
            <DispId(12)>
            Function DigitalizarFacturas(ByVal TipoFactura As CTipoDocumento, ByVal CarpetaResultados As String, Optional ByVal MetadatoSeguro As Boolean = False) As Integer

            ''' <summary>
            ''' DigitalizarFacturas has four overloads at DispIds 12 to 15; only the one at 12 takes
            ''' a CTipoDocumento and the optional MetadatoSeguro flag, which defaults to False.
            ''' Every overload returns an Integer.
            ''' </summary>
            <DispId(13)>
            Function DigitalizarFacturas(ByVal TipoFactura As String) As Integer

            ''' <summary>
            ''' Funcion que procesa el proceso de digitalización
            ''' </summary>
            ''' <param name="TipoFactura">Parámetro que indica el tipo de documento que se va a digitalizar</param>
            ''' <param name="CarpetaResultados">Carpeta en la que se almacenan las facturas firmadas</param>
            <DispId(14)>
            Function DigitalizarFacturas(ByVal TipoFactura As String, ByVal CarpetaResultados As String) As Integer

            ''' <summary>
            ''' Funcion que procesa el proceso de digitalización
            ''' </summary>
            <DispId(15)>
            Function DigitalizarFacturas() As Integer

            'Methods for herramienta de escritorio
            <DispId(18)>
            Function MostrarFormProcesarFacturas() As Boolean

            ''' <summary>
            ''' Adds a folder path to the parameterless overload at DispId 18.
            ''' </summary>
            <DispId(19)>
            Function MostrarFormProcesarFacturas(ByVal CarpetaProcesar As String) As Boolean

            'Metodos para webServices

            ''' <summary>
            ''' Recupera los datos de un archivo XML
            ''' </summary>
            <DispId(22)>
            Function RecuperarDatosDocumentosERP(ByVal ArchivoXML As String) As Integer

            ''' <summary>
            ''' Recupera los datos de un archivo XML
            ''' </summary>
            <DispId(23)>
            Function RecuperarDatosProveedoresERP(ByVal ArchivoXML As String) As Integer

            ''' <summary>
            ''' Recupera los datos de un archivo XML
            ''' </summary>
            <DispId(24)>
            Function RecuperarDatosCuentasExplotacionERP(ByVal ArchivoXML As String) As Integer

            'Nuevos 07/10/2014
            <DispId(25)>
            Function MostrarFormBuscadorFacturas() As Boolean

            ''' <summary>
            ''' Unlike the overload at DispId 27, this one returns Object rather than Boolean, so
            ''' callers must not assume the result type.
            ''' </summary>
            <DispId(26)>
            Function MostrarFormFirmarPeriodos() As Object

            <DispId(27)>
            Function MostrarFormFirmarPeriodos(ByVal CuentaExplotacion As CCuentaExplotacion) As Boolean

            <DispId(28)>
            Function MostrarFormVerificarPeriodos() As Boolean

            <DispId(29)>
            Sub MostrarFormEditarCuentasExplotacion()

            <DispId(30)>
            Sub MostrarFormEditarProveedores()

            <DispId(32)>
            Sub MostrarFormEditarTiposDocumentos()

            <DispId(33)>
            Sub MostrarFormEditarDirectoriosPlantillas()

            <DispId(34)>
            Function MostrarFormOpciones() As Boolean

            <DispId(35)>
            Sub MostrarFormAcercade()

            ''' <summary>
            ''' ProveedorEncontrado is Optional ByRef: a caller can pass a variable to receive a
            ''' CProveedor as well as the returned CDatoFactura array, or omit it and it defaults to
            ''' Nothing.
            ''' </summary>
            <DispId(37)>
            Function DeteccionCompletaDocumento(ByVal ruta As String, Optional ByRef ProveedorEncontrado As CProveedor = Nothing) As CDatoFactura()

            <DispId(38)>
            Function DetectarDatosProveedorCompleto(ByVal factura As String, ByVal cif As String, ByVal pagina As Integer) As CDatoFactura()

            <DispId(39)>
            Function DetectarDatosProveedorDesdePlantilla(ByVal rutaFactura As String, ByVal rutaPlantilla As String, ByVal proveedor As String, ByVal tipo As String, ByVal periodo As String) As CDatoFactura()

            ''' <summary>
            ''' Takes the same five parameters as DetectarDatosProveedorDesdePlantilla but returns a
            ''' Boolean instead of a CDatoFactura array.
            ''' </summary>
            <DispId(40)>
            Function DetectarDatosProveedorDesdePlantillaCarlos(ByVal rutaFactura As String, ByVal rutaPlantilla As String, ByVal proveedor As String, ByVal tipo As String, ByVal periodo As String) As Boolean

            <DispId(41)>
            Function TratarMes(ByVal mes As Integer) As String

            <DispId(43)>
            Function MostrarFormGestionPeriodosCerrados(ByVal CuentaExplotacion As CCuentaExplotacion) As Boolean

            ''' <summary>
            ''' Both server names default to the empty string, and the outcome comes back as a
            ''' WebApiResponse rather than a Boolean.
            ''' </summary>
            <DispId(44)>
            Function SubirArchivoWebapi(ByVal rutaPDF As String, Optional ByVal carpetaServidor As String = "", Optional ByVal ArchivoServidor As String = "") As WebApiResponse

            ''' <summary>
            ''' Same parameters and defaults as SubirArchivoWebapi.
            ''' </summary>
            <DispId(45)>
            Function FirmarArchivoWebapi(ByVal rutaPDF As String, Optional ByVal carpetaServidor As String = "", Optional ByVal ArchivoServidor As String = "") As WebApiResponse

            ''' <summary>
            ''' FirmarPdf accepts the source PDF as a path, a Stream or a byte array (DispIds 46 to
            ''' 48). The password, destination path and visible-signature flag are the same in each
            ''' form.
            ''' </summary>
            <DispId(46)>
            Function FirmarPdf(ByVal pdf As String, ByVal pdfpass As String, ByVal rutaDestinoPdf As String, ByVal firmaVisible As Boolean) As Boolean

            <DispId(47)>
            Function FirmarPdf(ByVal pdf As System.IO.Stream, ByVal pdfpass As String, ByVal rutaDestinoPdf As String, ByVal firmaVisible As Boolean) As Boolean

            <DispId(48)>
            Function FirmarPdf(ByVal pdf As Byte(), ByVal pdfpass As String, ByVal rutaDestinoPdf As String, ByVal firmaVisible As Boolean) As Boolean

            ''' <summary>
            ''' Both overloads return the result as a byte array and take the extension separately
            ''' from the input, whether that input is a path or a Stream.
            ''' </summary>
            <DispId(49)>
            Function ConvertirImagenAPdf(ByVal fileToConvert As String, ByVal extensionArchivo As String) As Byte()

            <DispId(50)>
            Function ConvertirImagenAPdf(ByVal fileToConvert As Stream, ByVal extensionArchivo As String) As Byte()

            ''' <summary>
            ''' The password defaults to the empty string when omitted.
            ''' </summary>
            <DispId(51)>
            Function CrearTifDesdePdf(ByVal sourcePDF As String, ByVal outputPath As String, Optional ByVal password As String = "") As Boolean

            ''' <summary>
            ''' The path-based splitters (DispIds 52, 55 and 57) return Boolean and take ENI
            ''' metadata plus an optional MetadataAdicional list defaulting to Nothing. The
            ''' MemoryStream ones (54, 56 and 58) return List(Of String) and take a certificate
            ''' value and a folder instead.
            ''' </summary>
            <DispId(52)>
            Function SepararDocumentoPorCodigodeBarras(ByVal rutaImagen As String, ByVal firmar As Boolean, ByVal eliminarArchivoOrigen As Boolean, ByVal tipoDocumento As String, ByVal ENI As Boolean, ByVal ENIOrgano As MetadatosENI, ByVal ENITipoDocumental As MetadatosENI, Optional ByVal MetadataAdicional As List(Of String) = Nothing) As Boolean

            ''' <summary>
            ''' This overload takes the whole document as bytes and returns a String.
            ''' </summary>
            <DispId(53)>
            Function SepararDocumentoPorCodigodeBarras(ByVal documento As Byte()) As String

            <DispId(54)>
            Function SepararDocumentoPorCodigodeBarras(ByVal memImage As MemoryStream, ByVal firmar As Boolean, ByVal certificate As String, ByVal folder As String) As List(Of String)

            ''' <summary>
            ''' caras is a String here but an Integer in the stream overload at DispId 56.
            ''' </summary>
            <DispId(55)>
            Function SepararDocumentoPorPaginaSeparadora(ByVal rutaImagen As String, ByVal firmar As Boolean, ByVal eliminarArchivoOrigen As Boolean, ByVal caras As String, ByVal tipoDocumento As String, ByVal ENI As Boolean, ByVal ENIOrgano As MetadatosENI, ByVal ENITipoDocumental As MetadatosENI, Optional ByVal MetadataAdicional As List(Of String) = Nothing) As Boolean

            <DispId(56)>
            Function SepararDocumentoPorPaginaSeparadora(ByVal imageStream As System.IO.MemoryStream, ByVal filename As String, ByVal firmar As Boolean, ByVal caras As Integer, ByVal certificate As String, ByVal folder As String) As List(Of String)

            <DispId(57)>
            Function SepararDocumentoPorNumeroPaginas(ByVal rutaImagen As String, ByVal num As Integer, ByVal eliminarArchivoOrigen As Boolean, ByVal tipoDocumento As String, ByVal ENI As Boolean, ByVal ENIOrgano As MetadatosENI, ByVal ENITipoDocumental As MetadatosENI, Optional ByVal MetadataAdicional As List(Of String) = Nothing) As Boolean

            ''' <summary>
            ''' fileExtension and filename are optional and default to the empty string.
            ''' </summary>
            <DispId(58)>
            Function SepararDocumentoPorNumeroPaginas(ByVal msImagen As System.IO.MemoryStream, ByVal num As Integer, ByVal eliminarArchivoOrigen As Boolean, ByVal certSerial As String, ByVal folder As String, Optional ByVal fileExtension As String = "", Optional ByVal filename As String = "") As List(Of String)

            <DispId(59)>
            Function GetDatosLicencia() As String

            <DispId(60)>
            Function GetDataLicenseHotFolder() As String()

            <DispId(61)>
            Function LocalizarProveedor(ByVal datosFactura As clsDatosFacturas) As Boolean

            <DispId(62)>
            Function LocalizarEnDicXML(ByVal XMLD As Xml.XmlDocument, ByVal nombreCol As String, ByVal razonBusqueda As String) As Object

            <DispId(63)>
            Function incrementarDigitalizaciones(ByVal imagenesTiff As Integer) As Boolean

            <DispId(64)>
            Function ImportarFacturas(ByVal fileName As String) As Boolean

            ''' <summary>
            ''' The period is a DateTime, and the XML is given either as a path here or as a byte
            ''' array at DispId 66, together with the NIF.
            ''' </summary>
            <DispId(65)>
            Function FirmarPeriodoXML(ByVal rutaXML As String, ByVal nifCExpl As String, ByVal periodo As DateTime) As Boolean

            <DispId(66)>
            Function FirmarPeriodoXML(ByVal XML As Byte(), ByVal nifCExpl As String, ByVal periodo As DateTime) As Boolean

            <DispId(67)>
            ReadOnly Property FirmarWebApi() As Boolean

            <DispId(68)>
            ReadOnly Property SubirWebApi() As Boolean

            <DispId(69)>
            ReadOnly Property ArchivosDigitalizados() As String()

            <DispId(70)>
            ReadOnly Property OpcionesSubirWebApi() As OpcionesSubidaWebApi

            ''' <summary>
            ''' All optional strings default to the empty string and AddColetillaPdfCertificado
            ''' defaults to False; ResolucionImagenes is a Single, so fractional resolutions can be
            ''' passed.
            ''' </summary>
            <DispId(71)>
            Function ProcesarArchivoHotFolder(ByVal FilePDF() As Byte, ByVal Token As String, ByVal tipoDocumento As String, ByVal Separador As String, ByVal PwdEncrip As String, ByVal ResolucionImagenes As Single, ByVal PdfDestino As String, Optional ByVal carpetaDestino As String = "", Optional ByVal EniOrgano As String = "", Optional ByVal EniTipoDocumental As String = "", Optional ByVal AddColetillaPdfCertificado As Boolean = False) As List(Of String)

            ''' <summary>
            ''' Takes the same optional server folder and file name as SubirArchivoWebapi, but
            ''' returns an Integer instead of a WebApiResponse.
            ''' </summary>
            <DispId(72)>
            Function EnvioWebapiPDF(ByVal fileToUpload As String, Optional ByVal carpetaServidor As String = "", Optional ByVal ArchivoServidor As String = "") As Integer
        End Interface
    End Class

End Namespace
