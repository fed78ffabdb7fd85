Imports System.ServiceModel

''' <summary>
''' Servicios del lado servidor para la gestion de licencias, instalabilidad del software, distribucion del software...
''' </summary>
''' <remarks>todos los métodos devuelven, para evitar bloqueos inesperados, un documento XML
''' que tiene que estar debidamente formado, tendra una cabecera con un nodo ROOT "DOCUMENT"
''' y el siguiente esquema:
''' <code>            
'''                         &lt;DOCUMENT&gt;
'''                           &lt;CABECERA&gt;
'''                             &lt;COD_RESULTADO&gt;valor&lt;/COD_RESULTADO&gt;
'''                             &lt;MSG_EXCEPCION&gt;valor&lt;/MSG_EXCEPCION&gt;
'''                             &lt;TRAZA&gt;valor&lt;/TRAZA&gt;
'''                             &lt;ORIGEN&gt;valor&lt;/ORIGEN&gt;
'''                             &lt;DATOS_ADICIONALES&gt;valor&lt;/DATOS_ADICIONALES&gt;
'''                           &lt;/CABECERA&gt;
'''                           &lt;CONTENIDO&gt;
'''                           &lt;/CONTENIDO&gt;
'''                         &lt;/DOCUMENT&gt;
'''              </code></remarks>
<ServiceContract()>
Public Interface IMasterLicensesWebservice

    ''' <summary>
    ''' obtiene el arheivo fisico de licencia, competa orm a partir de la informacion pasada como argumento y llamando a la cadena 
    ''' de delegados que lo completan
    ''' </summary>
    ''' <param name="Computers">objeto del tipo POCOComputers con la informacion del equipo </param>
    ''' <param name="Agents">objeto del tipo POCOVersions con la informacion del agente </param>
    ''' <returns>devuelve el documento XML con la informacion complementada </returns>
    <OperationContract()>
    Function GetLicenseFile(ByVal Computers As Contracts.POCOComputers, Agents As Contracts.POCOVersions) As Byte()

    ''' <summary>
    ''' obtiene el documento XML con la informacion de las listas
    ''' </summary>
    <OperationContract()>
    Function GetDisplayLists() As IEnumerable(Of POCODisplaylistsview)

    ''' <summary>
    ''' recupera la informacion del cliente en base a los datos de CIF
    ''' </summary>
    ''' <param name="Client">objeto de tipo POCOCLients </param>
    ''' <param name="CurrentUser">objeto de tipo POCOUsers que representa al Administrador de licencias
    ''' que esta llevando a cabo el proceso </param>
    <OperationContract()>
    Function RecoveryClientData(ByVal Client As POCOClients, CurrentUser As POCOUsers) As POCOClients

    ''' <summary>
    ''' obtiene el listado de computadoras asosiadas a un cliente en base a los datos de CIF de la empresa cliente
    ''' </summary>
    ''' <param name="Client">objeto del tipo POCOClients </param>
    <OperationContract()>
    Function GetComputersByClientCIF(ByVal Client As POCOClients) As IEnumerable(Of POCOComputers)


    ''' <summary>
    ''' procesa las peticiones realizadas por un agente (componente del software de licencias)
    ''' </summary>
    ''' <param name="Computer">objeto del tipo POCOComputers que contiene los datos del equipo cliente</param>
    ''' <param name="Untrustedclient">objeto del tipo POCOUntrustedclients que contine los datos del cliente 
    ''' no identificado</param>
    <OperationContract()>
    Function MakeRequests(Computer As POCOComputers, Untrustedclient As POCOUntrustedclients,
                          RequestList As IEnumerable(Of POCORequests)) As IEnumerable(Of Main.POCOResponseToRequest)

    ''' <summary>
    ''' Peticion de login para los usuarios del tipo DISTRIBUIDOR conectados
    ''' </summary>
    ''' <param name="Distributor">objeto del tipo POCODistributors que define al distribuidor conectado</param>
    <OperationContract()>
    Function LoginDistributor(ByVal Distributor As POCODistributors) As POCODistributors

    ''' <summary>
    ''' Peticion de Login para los usuarios del tipo ADMINISTRATIVO conectados
    ''' </summary>
    ''' <param name="Administrator">objeto del tipo POCOAdmin que define al Administrativo que se conecta </param>
    <OperationContract()>
    Function LoginAdmin(ByVal Administrator As POCOAdminlorvivex) As POCOAdminlorvivex


    ''' <summary>
    ''' Realiza una peticion de monitorizacion para el puesto con el software cliente instalado
    ''' </summary>
    ''' <param name="PingInformation">objeto del tipo Ping, un valor auxiliar del software cliente, para obtener
    ''' informacion de monitorizacion </param>
    <OperationContract()>
    Function Ping(ByVal PingInformation As Ping) As AgentServiceConfiguration

    ''' <summary>
    ''' realiza peticiones al servidor en base a los datos de usuario y operario comprometidos
    ''' </summary>
    ''' <param name="RequestData">objeto del tipo REquestFromAgentInformation</param>
    ''' <param name="UntrustedClient">objeto del tipo Usuario no identificado. Es el usuario que conecta la 
    ''' primera vez que se instala el software cliente</param>
    <OperationContract()>
    Function MainRequestAgent(ByVal RequestData As RequestFromAgentInformation, UntrustedClient As POCOUntrustedclients) As Main.POCOResponseToRequest


    ''' <summary>
    ''' Realiza un proceso de compatibilidad hacia atras que consiste en independizar el uso del software cliente del 
    ''' uso de servidor, asi el servidor acepta un numero determinado de identificadores unicos que caducan segun determinadas 
    ''' fechas
    ''' </summary>
    ''' <param name="Computer">objeto del tipo COmputador</param>
    ''' <param name="OldIdUniques">lista de identificadores unicos antiguos</param>
    ''' <param name="VersionId">identificador unico de la version</param>
    ''' <param name="ModeId">identificador del modo de operar</param>
    ''' <param name="AgentId">identificador del agente. si el numero es cero se toma la version y el modo</param>
    ''' <param name="ExtraData">datos auxiliares del proceso, por lo general el numero de telefono del 
    ''' equipo</param>
    <OperationContract()>
    Function BackwardcompatibilityProcess(ByVal Computer As POCOComputers,
                                          ByVal OldIdUniques As List(Of String),
                                          ByVal VersionId As Integer,
                                          ByVal ModeId As Integer,
                                          ByVal AgentId As Integer,
                                          ByVal ExtraData As String) As String

    ''' <summary>
    ''' obtiene el formulario que se imprime para realizar una carta de remision para los paquete que se mandar
    ''' a los clientes
    ''' </summary>
    ''' <param name="Administrator">objeto del tipo POCOAdmin que identifica al usuario que realiza la peticion</param>
    ''' <param name="Cif">codigo CIF de la empresa cliente </param>
    ''' <param name="idProduct">identificador único del producto. Por defecto, cero denota que el agente que se quiere 
    ''' imprimir es Costuctor</param>
    ''' <param name="ClientName">nombre comercial del cliente</param>
    <OperationContract()>
    Function SearchPackagesForPrinting(ByVal Administrator As POCOAdminlorvivex,
                                       ByVal Cif As String, Optional ByVal idProduct As Integer = 0,
                                       Optional ByVal ClientName As String = "") As Byte()

    ''' <summary>
    ''' bloquea un paquete que ya ha sido enviado al cliente y por tanto deja de ser modificable. Quedara, por tanto
    ''' en el archivo y no podra ser impreso de nuevo
    ''' </summary>
    ''' <param name="Administrator">objeto del tipo POCOAdmin que identifica al usuario que realiza la peticion</param>
    ''' <param name="IdPackage">identificador del paquete que se quiere marcar </param>
    ''' <param name="sendToClientDate">fecha de envio del paquete al cliente</param>
    <OperationContract()>
    Sub SetPackageAsPrinted(ByVal Administrator As POCOAdminlorvivex, ByVal IdPackage As Integer, ByVal sendToClientDate As Date?)

    ''' <summary>
    ''' Comprueba que el servicio esta activo
    ''' </summary>
    <OperationContract()>
    Function CheckService() As Boolean

    ''' <summary>
    ''' Peticion de login para los usuarios del tipo CLIENTE
    ''' </summary>
    <OperationContract()>
    Function LoginClient(pocoUser As POCOClients) As Boolean

    ''' <summary>
    ''' Accede a la informacion del contrato de ultimo acceso al paquete actualizador
    ''' </summary>
    <OperationContract()>
    Function GetLastUpdateAgent() As POCOAgentupdates


    ''' <summary>
    ''' obtiene un listado con informacion de todos los servicios
    ''' </summary>
    <OperationContract()>
    Function GetServiceStatus(ByVal user As POCOAdminlorvivex) As List(Of String)

    ''' <summary>
    ''' cambia el identificador unico antiguo por uno nuevo
    ''' </summary>
    <OperationContract()>
    Sub ComputerChangeIdUnique(ByVal oldIdUnique As String, ByVal newIdUnique As String, ByVal currentUser As POCOUsers)

End Interface
