' Declares the COM-visible configuration contract under a fixed GUID so script and VBA clients
' bind to a stable interface. Folder, certificate and extended-configuration values are read-only
' here and change through paired functions returning Integer.
Imports System.Runtime.InteropServices

Namespace DLLCOM

''' <summary>
''' COM interface of CConfiguracion: the members that carry Implements _CConfiguracion.
''' </summary>
<Guid("9EBD1ADC-53DA-47f7-85E6-D81D0CA16797"), ComVisible(True)>
Public Interface _CConfiguracion

    ReadOnly Property UltimaExcepcion() As String

    Function CasoExcepcion(ByVal Codigo As Integer) As String

    ''' <summary>
    ''' COM has no overloading, so the type library exporter publishes this second CasoExcepcion
    ''' under a decorated name such as CasoExcepcion_2.
    ''' </summary>
    Function CasoExcepcion(ByVal strExcepcion As String) As Integer

    Property TipoGestion() As Integer

    Property ProgramaImagenes() As Integer

    Property CompresionImagenes() As Integer

    ReadOnly Property NoProcesadas() As String

    ''' <summary>
    ''' NoProcesadas has no setter, so the folder changes only through this call.
    ''' </summary>
    Function CambiarNoProcesadas(ByVal Carpeta As String) As Integer

    ReadOnly Property Procesadas() As String

    Function CambiarProcesadas(ByVal Carpeta As String) As Integer

    Property utilizarADF() As Integer

    Property APartirDE() As Integer

    Property NoMostrarForm() As Integer

    Property EscanerAsociado() As String

    Function SeleccionarEscaner() As Integer

    Property ExportarTXT() As Integer

    Property ExportarXML() As Integer

    Property ExportarFacturaE() As Integer

    Property ExportarHTML() As Integer

    Property ExportarCSV() As Integer

    ReadOnly Property Certificado() As String

    Property DocDigitizer() As Integer

    Property DocDigitizerUrl() As String

    Property DocDigitizerPass() As String

    Property DocDigitizerConceptos() As String

    Function AsignarCertificado(ByVal CertificadoDigital As String) As Integer

    ''' <summary>
    ''' ByRef lets the chosen certificate return to the caller through the argument, beside the
    ''' Integer result.
    ''' </summary>
    Function SeleccionarCertificado(ByRef CertificadoDigital As String) As Integer

    Property MostrarDriverTwain() As Integer

    Property Duplex() As Integer

    Property OmitirTIFF() As Integer

    ReadOnly Property ConfiguracionExtendida() As String

    Function CambiarConfiguracionEx(ByVal ArchivoConfiguracion As String) As Integer

    Property MostrarInfo() As Integer

    Property SelladoTiempo() As Integer

    Property WebSelladoTiempo() As String

    Property UserSelladoTiempo() As String

End Interface

End Namespace
