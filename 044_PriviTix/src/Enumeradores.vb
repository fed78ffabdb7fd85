Imports System.Runtime.InteropServices

''' <summary>
''' 0 means no licence. Within each channel, the demo value is odd and the final value is the next
''' even number.
''' </summary>
Public Enum EnumlicenseType
    None = 0
    DemoCliente = 1
    FinalCliente = 2
    DemoDistribuidor = 3
    FinalDistribuidor = 4
    DemoIntegrador = 5
    FinalIntegrador = 6
End Enum


''' <summary>
''' Enumerado que identifica el nivel de producto licenciado de forma relativa a la consulta provocada
''' </summary>
''' <remarks></remarks>
Public Enum ENivelLicencia As UInteger
    ''' <summary>
    ''' The values are not consecutive and differ from EnumModalidad for the same names, so casting
    ''' one enumeration to the other does not map them.
    ''' </summary>
    Buscador = 8
    Lite = 9
    Completa = 11
End Enum

Public Enum EnumModalidad
    Buscador = -1
    Lite = 1
    ''' <summary>
    ''' Mode the scanning-only products (DigiFactIn Digitalizar, Buscador) ask the agent for.
    ''' </summary>
    SoloDigitalizar = 3
    Completa = 5
End Enum

''' <summary>
''' The Guid fixes the COM identity of this enumeration, so it must stay unchanged for registered
''' clients.
''' </summary>
<Guid("1B064FB9-C590-4694-B9B6-67F6F5ABB5F2")>
Public Enum EnumResultadoPresolicitud
    Ok = 0
    LicenciaNoDisponible = 1
    LoginErroneo = 2
    FalloDeSistema = 3
End Enum

''' <summary>
''' Values are explicit, so changing one changes the meaning of any stored or transmitted code.
''' </summary>
Public Enum EnumResponseCode
    NothingValue = 0
    IOFail = 1
    UnauthorizedAccess = 2
    WebserviceTimeOut = 3
    AgentNotFound = 4
    ProblemSerializingLicenseFile = 5
    ThisFileIsNotForMe = 6
    Unauthorized = 7
    OperationGranted = 8
    CancelledByUser = 9
    WebOperations = 10
    NotImplementedRequest = 11
    PreactivatedKeyRejected = 12
End Enum

''' <summary>
''' Result codes of the period and indexing routines: 0 is success; the two licence codes are
''' flags the caller may add together.
''' </summary>
Public Enum SalidaFuncion
    Satisfactorio = 0
    AccesoOK = 0
    AccesoMal = -1
    Fallo = -2
    MaxDocumentos = 100
    DigiFactInBloqueado = 200
End Enum

''' <summary>
''' State of a tax period, stored as a number in CABECERA/ESTADO (0 is open).
''' </summary>
Public Enum EstadoPeriodo
    Abierto = 0
    Verificado = 1
    Recerrar = 2
End Enum

Public Enum SiONo
    No = 0
    Yes = 1
End Enum

''' <summary>
''' Time source for certification, the values of CConfiguracion.SelladoTiempo.
''' </summary>
Public Enum E_TipoSellado
    HoraSistema = 0
    SincronizacionROA = 1
    TimeStamping = 2
End Enum

''' <summary>
''' Values of CConfiguracion.IntegracionSap (0/1).
''' </summary>
Public Enum EIntegracionSap
    ninguna = 0
    Sap = 1
End Enum

''' <summary>
''' Values of CConfiguracion.LeerImporte (0/1).
''' </summary>
Public Enum EImportesAutomaticosOCR
    No_permite_la_lectura = 0
    Permite_la_lectura = 1
End Enum

''' <summary>
''' Values of CConfiguracion.AutoCorregir.
''' </summary>
Public Enum EAutocorregir
    ACP = 0
    SoloCorreccionDeUsuario = 1
End Enum

''' <summary>
''' Values of CConfiguracion.ControlDuplicados.
''' </summary>
Friend Module M_Constantes
    Public Const e_Ninguna As Integer = 0
    Public Const e_Todos As Integer = 1
End Module

Namespace DLLCOM
    Public Module Enumerados
        ''' <summary>
        ''' Values of CConfiguracion.TipoGestion: one company (the signing user's) or several.
        ''' </summary>
        Public Enum ETipoGestion
            UsuarioFirmante = 0
            MultiEmpresa = 1
        End Enum
    End Module
End Namespace
