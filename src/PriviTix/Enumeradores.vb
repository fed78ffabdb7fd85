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
    Recerrar = -1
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

''' <summary>
''' Data-type ids the zone selector groups. FormaPago_Factura is the ETipoDato id of the same datum;
''' the others belong to the dispatch-notes version, have no built-in type here, and so have
''' negative ids that no zone carries.
''' </summary>
Public Class CEnum
    Public Enum Dato
        FormaPago_Factura = DLLCOM.CDatoFactura.ETipoDato.Forma_Pago
        TipoFactura = DLLCOM.CDatoFactura.ETipoDato.TipoFactura
        Lote = -8
        IVA_Identificativo_General = -9
        IVA_Identificativo_Art_Independiente = -10
        IVA_Identificativo_Individual_XML = -11
        DatoPersonalizado_1 = -12
        DatoPersonalizado_2 = -13
        Vendedor_Factura = -14
    End Enum
End Class

Namespace DLLCOM
    ''' <summary>
    ''' Result codes of ColDatosFactura.ComprobarFactura the document viewer reports: 2 when the
    ''' bases and taxes do not add up to the total, 6 when the accounting data do not agree.
    ''' </summary>
    Public Module ComprobarDatos
        Public Enum TipoError
            SumaNoCoincide = 2
            TotalIncorrecto = 2
            BaseIvaIncorrecto = 6
        End Enum
    End Module
End Namespace

Namespace Global.DigiFactIn.DatosAInterpretar
    ''' <summary>
    ''' ColDatosFactura.ComprobarFactura's result codes under the names of the dispatch-notes
    ''' version, whose document number is the frame number (Bastidor): 1 no data, 2 totals not
    ''' matching, 3 no document number, 4 no date, 5 data corrected automatically, 6 data not
    ''' confirmed.
    ''' </summary>
    Public Enum ECaso
        Num_Factura_Documento_Existente = 1
        Importes_No_CuadradosBI_IVA_RE_RT_TOT = 2
        Num_Bastidor_Inexistente = 3
        Num_Factura_Inexistente = 4
        Alerta_Contador_DC = 5
        Num_Factura_Documento_Existente_Factura_Traspasada = 6
    End Enum
End Namespace
