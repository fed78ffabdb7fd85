Imports DalteRix
Imports LorroRa
Imports System.IO
Imports System.Threading
Imports System.Web.Services.Protocols
Imports System.Windows.Forms

Namespace DLLCOM
    <Runtime.InteropServices.Guid(CUserFact.ClassId), Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None), Runtime.InteropServices.ComVisible(True)>
    Partial Public Class CUserFact

#Region "Dim Privadas o Amistosas"
        ''' <summary>
        ''' These are the GUIDs of the Guid attribute and of _CUserFact. COM clients bind to the
        ''' class, interface and event ids.
        ''' </summary>
        Friend Const ClassId As String = "998D3072-E1FF-4fb7-9C24-67FB7E67241A"
        Friend Const InterfaceId As String = "0BCFFB7A-3E5F-4985-B4F4-2E1821FA9081"
        Friend Const EventsId As String = "DEF63017-A77E-40bd-9DD8-09A003DF49D6"

        Friend Shared hiloControlLite As Thread = Nothing
        Friend Shared docsDigitalizadosAntesTerminarHiloControlLite As Integer = 0
        Friend Shared annosConDocsRegistradosAntesTerminarHiloControlLite As List(Of Integer) = New List(Of Integer)

        Public Const C_FacturaCertificada As String = "Factura Certificada"

        Friend Shared MensajesError As String = ""

        Friend Shared CuentaSesion As CCuentaExplotacion
        Friend Shared bNoMasProveedores As Boolean
        Friend Shared oGestorPlugins As FenbeNia.CGestPlug

        Friend Shared m_Configuracion As CConfiguracion
        Friend Shared m_Proveedores As ColProveedores
        Friend Shared m_CuentasExplotacion As ColCuentasExplotacion
        Friend Shared m_TiposDatos As ColTiposDatos
        Friend Shared m_TiposDocumentos As ColTiposDocumentos
        Friend Shared m_ColTiposIVA As ColTiposIVA()
        Friend Shared m_Facturas As ColFacturas
        Friend Shared factAEnviar As ColFacturas
        Friend Shared ProveedoresSesion As ColProveedores
        Friend Shared TiposDocumentosSesion As ColTiposDocumentos

        Private m_UltimaExcepcion As String

        'Datos auxiliares que necesita el OCR para interpretar la factura actual
        Friend Shared Numero As String
        Friend Shared Fecha As String
        Friend Shared Total As String
        Friend Shared PaginaTotal As Integer
        Friend Shared Filtro As Integer

        Friend PanelFirmaManualDeCalidad As PanelFirmaManualDeCalidad

        Private NifsCandidatos() As SNifCandidato
        Private DatoProvEncontrado As SIdentificadorAutoProv
        Private ListaNegraProveedores() As CProveedor
        Private Proveedor As CProveedor
        Private CuentaExplotacion As CCuentaExplotacion
        Private bContinuaAutoOCR As Boolean

        Public Shared opcUsarOCRCognitivo As Boolean
        Public Shared opcUsarFormRecognition As Boolean
        Public Shared opcGetConceptosFormRecognition As Boolean
        Public Shared ResultadoFormRecognition As ObmezaFormRecognizerModel
        Public Shared MostrarMensajes As Boolean = True
        Public Shared FacturasDigitalizadas() As String
        Public Shared NombreArchivoWebApi As String
        Public Shared RutaArchivoWebApi As String

        Private _OpcionesSubirWebApi As OpcionesSubidaWebApi
        Private MetaENIOrgano As GalreTec.SignPdf.MetadatosENI
        Private MetaENITipoDocumental As GalreTec.SignPdf.MetadatosENI

        ''' <summary>
        ''' Runs once, before the first use of the class, so the shared session collections start in
        ''' a known state for every instance.
        ''' </summary>
        Shared Sub New()
            factAEnviar = New ColFacturas
            ProveedoresSesion = Nothing
            TiposDocumentosSesion = Nothing
        End Sub

        Private Sub cargarConfiguracionGestorPlugins()
            oGestorPlugins = New FenbeNia.CGestPlug

            oGestorPlugins.CargarConfiguracion("{8BB9A32C-B347-4db8-8235-D7601122E6FE}", "PriviTix")

        End Sub

#End Region

        ''' <summary>
        ''' COM creation needs this public parameterless constructor. It chains to the overload with
        ''' the product name "DigiFactIn".
        ''' </summary>
        Public Sub New()
            Me.New("DigiFactIn")

        End Sub

#Region "Constructores Privados"


        ''' <summary>
        ''' Keeps a local and a shared control file in step. Each stores a data location
        ''' (BASEDATOS/ruta), a user id (USUARIO/id) and digitizing counts. The cases are: neither
        ''' file exists, only the shared one exists, only the local one exists, or both exist. Any
        ''' step that finds inconsistent data writes a lock and returns at once.
        ''' </summary>
        Private Sub ControlLite()

            Dim rutaLocalCompleto As String = M_Global.pathFicheroControlLiteLocal()
            Dim rutaBaseDatosCompleta As String = M_Global.pathFicheroControlLiteBD()

            Dim strFirmaControlLocal As String = ""
            Dim strFirmaControlBase As String = ""
            Dim strFirmaControlBaseAuxiliar As String = ""

            Dim auxbasedefichero As String = ""
            Dim auxuserfichero As String = ""

            Dim auxbasedeBD As String = ""
            Dim auxuseridBD As String = ""

            Dim nummaxdigitalizacionesLocal As Integer = 0
            Dim nummaxdigitalizacionesRegistrosLocal As Integer = 0
            Dim nummaxdigitalizacionesBD As Integer = 0
            Dim nummaxdigitalizacionesRegistrosBD As Integer = 0

            Dim xmlLocal As Xml.XmlNode = Nothing
            Dim xmlusuarioLocal As Xml.XmlNode = Nothing
            Dim useridlocal As String = ""

            'abrir el archivo local o el de la base de datos.

            'Si no existe el fichero local.
            If Not System.IO.File.Exists(rutaLocalCompleto) Then
                ' Only the shared file exists. A successful load is followed by a lock write on
                ' the shared document. A failed load skips the lock and leaves the local copy to
                ' the loader.
                If System.IO.File.Exists(rutaBaseDatosCompleta) Then
                    'Si existe el de la base de datos
                    'Si el archivo de la base de datos no esta libre y no se puede crear, se toma como que esta libre y ya cargo yo el local

                    Dim res As Boolean = False

                    '----Se intenta crear el fichero de control accesible para todos ya que toma como valor verdadero que esta libre el de la BD.
                    If Not M_Global.cargaXmlDeArchivoControlBD(M_Global.xmlFicControlLiteBD, rutaBaseDatosCompleta, strFirmaControlBase, strFirmaControlBaseAuxiliar, M_Global.xmlFicControlLiteLocal, rutaLocalCompleto) Then
                        res = True
                    End If


                    'Si se ha podido crear el archivo accesible:
                    If Not res Then

                        'Bloqueo el ficherto xml aqui creado con la firma de seguridad sin que todos los usuarios puedan modificarlo (hasta que escriban lo suyo)
                        'Es un candado de ficheros xml simple, para que no se moleste el resto de lectores
                        M_Global.bloqueoPorAlteracionArchivosControl(M_Global.xmlFicControlLiteBD, strFirmaControlBase, rutaLocalCompleto, rutaBaseDatosCompleta)

                    End If

                Else
                    'no existen los ficheros, se crea el fichero en el local y luego se escribe en el.
                    'si existe el directorio de la base de datos esta bien y no hay que crearlo

                    'Se crea el directorio q falte si no estan creados     
                    M_Global.crearSubDirectoriosRuta(IO.Path.GetDirectoryName(rutaBaseDatosCompleta))

                    'escribir vacio   el de la base de datos
                    '----------------------------------------

                    'creo el esquema de control con los valores vacios

                    M_Global.Log("Cargar XML Archivo Control")
                    ' Neither file exists. A fresh document is built from the embedded schema with
                    ' the processed-folder id and the current year, then written to both paths.
                    Dim xmlFicControl As New Xml.XmlDocument()
                    xmlFicControl.LoadXml(My.Resources.EsqControlLite)

                    xmlLocal = xmlFicControl.DocumentElement.SelectSingleNode("BASEDATOS")
                    xmlLocal.Attributes("ruta").Value = M_Global.ObtenerIDFicheroOCarpeta(Configuracion.Procesadas)

                    xmlLocal = xmlFicControl.DocumentElement.SelectSingleNode("ANNO")
                    xmlLocal.Attributes("num").Value = Today.Year.ToString


                    'hash de la base de datos y se guarda al 2 tambien en la de datos
                    Dim strHashAuxiliar As String = String.Empty
                    M_Global.bloqueoPorAlteracionArchivosControl(xmlFicControl, strHashAuxiliar, rutaLocalCompleto, rutaBaseDatosCompleta)

                End If

            Else

                'Si existe el fichero local pero no el de la base de datos:
                If Not System.IO.File.Exists(rutaBaseDatosCompleta) Then
                    'si no existe el directorio de la base de datos hay que crearlo
                    'escribir primero el archivo de la base de datos y luego el local y usar el nuevo admitido
                    '----------------------------------------

                    'Se crea el directorio q falte            
                    M_Global.crearSubDirectoriosRuta(IO.Path.GetDirectoryName(rutaBaseDatosCompleta))

                    'se cargan los archivos
                    If Not M_Global.cargaXmlDeArchivoControlLocal(M_Global.xmlFicControlLiteLocal, rutaLocalCompleto, strFirmaControlLocal, auxuserfichero, M_Global.xmlFicControlLiteBD, rutaBaseDatosCompleta) Then
                        ' If the local file cannot be loaded, the shared file is not created.
                        Exit Sub
                    End If

                    'la base de datos esta vacia por lo tanto lo cargo con el valor nuevo
                    xmlLocal = M_Global.xmlFicControlLiteLocal.DocumentElement.SelectSingleNode("BASEDATOS")

                    auxbasedefichero = xmlLocal.Attributes("ruta").Value


                    xmlusuarioLocal = M_Global.xmlFicControlLiteLocal.DocumentElement.SelectSingleNode("USUARIO")
                    ' Read from the local file's USUARIO node, the same source as the location
                    ' above.
                    auxuseridBD = xmlusuarioLocal.Attributes("id").Value

                    ' An empty location must come with zero counts. Any digitizing recorded
                    ' without a location is treated as an altered file.
                    If String.IsNullOrEmpty(auxbasedefichero) Then

                        'si no hay ubicacion de la base de datos no puede haber usuario 

                        'si esta vacio el fichero local
                        M_Global.numMaxDigitalizacionesRegistrosXmlControl(M_Global.xmlFicControlLiteLocal, nummaxdigitalizacionesLocal, nummaxdigitalizacionesRegistrosLocal)
                        'no puede haber ninguna digitalizacion todavia
                        If nummaxdigitalizacionesLocal = 0 AndAlso nummaxdigitalizacionesRegistrosLocal = 0 Then
                        Else
                            'hay alguna digitalizacion y no hay base de datos --->>est corrupto, se bloquea una funcion complicada. nunca tengo ubicacion de la base de datos y si digitalizaciones, No puede ser         
                            M_Global.bloqueoPorAlteracionArchivosControl(M_Global.xmlFicControlLiteLocal, strFirmaControlLocal, rutaLocalCompleto, rutaBaseDatosCompleta)
                            'se sale de la funcion en vez del return no debe continuar...
                            Exit Sub

                        End If

                        'Se puede seguir en este punto ya q puede estar todo vacio       
                        'escribir vacio el de la base de datos   -----

                        'Vacio y se cargan solo el del usuario actual
                        Dim xmlFicControl As Xml.XmlDocument
                        ' The shared file is rebuilt from the documents counted in the processed
                        ' folder, then stamped with the current location and user.
                        xmlFicControl = M_Global.numeroDocumentosRegistDigitPorAnnoLite(Configuracion.Procesadas)

                        xmlLocal = xmlFicControl.DocumentElement.SelectSingleNode("BASEDATOS")
                        xmlLocal.Attributes("ruta").Value = M_Global.ObtenerIDFicheroOCarpeta(Configuracion.Procesadas)


                        xmlusuarioLocal = xmlFicControl.DocumentElement.SelectSingleNode("USUARIO")
                        xmlusuarioLocal.Attributes("id").Value = M_Global.idUsuarioActual()

                        'se guarda en los dos ficheros de control
                        Dim strHashAuxiliar As String = Nothing
                        M_Global.guardarXmlEnArchivoControlLocalYDeBD(xmlFicControl, strHashAuxiliar, rutaLocalCompleto, rutaBaseDatosCompleta)


                    Else
                        'La ubicacion no es vacia
                        '----------------------------------------------------
                        'existen los dos
                        If auxbasedefichero <> M_Global.ObtenerIDFicheroOCarpeta(Configuracion.Procesadas) AndAlso auxuseridBD = M_Global.idUsuarioActual() Then
                            'la ubicacion de la base de datos no coincide con la del usuario actual --->>est corrupto, se bloquea
                            M_Global.bloqueoPorAlteracionArchivosControl(M_Global.xmlFicControlLiteLocal, strFirmaControlLocal, rutaLocalCompleto, rutaBaseDatosCompleta)
                            'se sale de la funcion en vez del return no debe continuar...
                            Exit Sub
                        Else

                            Dim cambiarUsr = False
                            Dim reintentoUsr = False
                            Dim cambiarBD = False


                            If auxbasedefichero <> M_Global.ObtenerIDFicheroOCarpeta(Configuracion.Procesadas) AndAlso (auxuseridBD <> M_Global.idUsuarioActual()) Then
                                'puede reescribirlo e intento reescribir el archivo de la base de datos, lo hago todo. si me lo deja continuo
                                cambiarBD = True
                                auxbasedefichero = M_Global.ObtenerIDFicheroOCarpeta(Configuracion.Procesadas)
                            End If

                            '-----------------------
                            M_Global.guardarMaxDocsRegistDigitPorAnnoControlCuentaLite(Configuracion.Procesadas, M_Global.xmlFicControlLiteLocal, cambiarUsr, reintentoUsr, strFirmaControlLocal, rutaLocalCompleto, rutaBaseDatosCompleta)

                            ' A retry request always stops the check. A user change stops it only
                            ' when the location is not being rewritten.
                            If reintentoUsr Then Exit Sub
                            'si no puedo cambiar la base de datos y se ha cambiado el usuario no se continua
                            If Not cambiarBD Then
                                If cambiarUsr Then Exit Sub
                            End If
                        End If

                    End If

                End If

                'caso2:  si existen los dos
                'se cargan los archivos
                If Not M_Global.cargaXmlDeArchivoControlLocal(M_Global.xmlFicControlLiteLocal, rutaLocalCompleto, strFirmaControlLocal, auxuserfichero, M_Global.xmlFicControlLiteBD, rutaBaseDatosCompleta) Then
                    Exit Sub
                End If
                If Not M_Global.cargaXmlDeArchivoControlBD(M_Global.xmlFicControlLiteBD, rutaBaseDatosCompleta, strFirmaControlBase, strFirmaControlBaseAuxiliar, M_Global.xmlFicControlLiteLocal, rutaLocalCompleto) Then
                    Exit Sub
                End If

                Dim usuarioLibre = False
                Dim baseDeDatosLibre = False
                Dim reintentoBasedeDatos = False
                Dim reintentoUser = False

                ' Reset because the local-only branch above may already have filled these counters
                ' and node references.
                nummaxdigitalizacionesLocal = 0
                nummaxdigitalizacionesRegistrosLocal = 0
                nummaxdigitalizacionesBD = 0
                nummaxdigitalizacionesRegistrosBD = 0
                xmlLocal = Nothing

                'comprobar variables xml
                xmlLocal = M_Global.xmlFicControlLiteLocal.DocumentElement.SelectSingleNode("BASEDATOS")
                auxbasedefichero = xmlLocal.Attributes("ruta").Value


                Dim xmlBaseDeD As Xml.XmlNode = M_Global.xmlFicControlLiteBD.DocumentElement.SelectSingleNode("BASEDATOS")
                auxbasedeBD = xmlBaseDeD.Attributes("ruta").Value

                xmlusuarioLocal = M_Global.xmlFicControlLiteLocal.DocumentElement.SelectSingleNode("USUARIO")
                useridlocal = xmlusuarioLocal.Attributes("id").Value

                ' The shared file is checked first, so an empty location in the local file only
                ' matters once the shared file has one. An empty shared location is treated as an
                ' altered file, which locks it and stops.
                If String.IsNullOrEmpty(auxbasedeBD) Then
                    'BLOQUEO CORREGIR EL XML position Bloqueo 1
                    M_Global.bloqueoPorAlteracionArchivosControl(M_Global.xmlFicControlLiteBD, strFirmaControlBase, rutaLocalCompleto, rutaBaseDatosCompleta)
                    Exit Sub
                ElseIf String.IsNullOrEmpty(auxbasedefichero) Then
                    'si no hay ubicacion de la base de datos no puede haber usuario 

                    'si esta vacio el fichero local
                    M_Global.numMaxDigitalizacionesRegistrosXmlControl(M_Global.xmlFicControlLiteLocal, nummaxdigitalizacionesLocal, nummaxdigitalizacionesRegistrosLocal)
                    'no puede haber ninguna digitalizacion todavia
                    If nummaxdigitalizacionesLocal = 0 AndAlso nummaxdigitalizacionesRegistrosLocal = 0 Then
                        'OK, FUNCIONAMIENTO NORMAL
                        'continua
                        Dim canwrite, reintentoWrite As Boolean
                        canwrite = False
                        reintentoWrite = False

                        M_Global.guardarMaxDocsRegistDigitPorAnnoControlCuentaLite(Configuracion.Procesadas, M_Global.xmlFicControlLiteBD, canwrite, reintentoWrite, strFirmaControlBase, rutaLocalCompleto, rutaBaseDatosCompleta)
                        ' Execution goes on only when both flags come back False. A successful
                        ' write or a retry request both end the check here.
                        If reintentoWrite OrElse canwrite Then Exit Sub
                        'continuo
                    Else
                        'hay alguna digitalizacion y no hay base de datos --->>est corrupto, se bloquea una funcion complicada. nunca tengo ubicacion de la base de datos y si digitalizaciones, No puede ser         
                        M_Global.bloqueoPorAlteracionArchivosControl(M_Global.xmlFicControlLiteLocal, strFirmaControlLocal, rutaLocalCompleto, rutaBaseDatosCompleta)
                        'se sale de la funcion en vez del return no debe continuar...
                        Exit Sub

                    End If
                Else
                    'Ambos no pueden estar vacios por lo tanto miramos los que estan escritos

                    'existen los dos
                    auxuseridBD = xmlusuarioLocal.Attributes("id").Value
                    ' The same user with a different data location counts as tampering and locks
                    ' the local file. A different user with a different location instead lets the
                    ' location be rewritten.
                    If auxbasedefichero <> M_Global.ObtenerIDFicheroOCarpeta(Configuracion.Procesadas) AndAlso auxuseridBD = M_Global.idUsuarioActual() Then
                        'bloqueo pues me han cambiado la basededatos
                        M_Global.bloqueoPorAlteracionArchivosControl(M_Global.xmlFicControlLiteLocal, strFirmaControlLocal, rutaLocalCompleto, rutaBaseDatosCompleta)
                        Exit Sub
                    Else

                        Dim cambiarUsr = False
                        Dim reintentoUsr = False
                        Dim cambiarBD = False

                        If auxbasedefichero <> M_Global.ObtenerIDFicheroOCarpeta(Configuracion.Procesadas) AndAlso auxuseridBD <> M_Global.idUsuarioActual() Then
                            'puedo cambiar el usuario y la  base de datos

                            cambiarBD = True
                            auxbasedefichero = M_Global.ObtenerIDFicheroOCarpeta(Configuracion.Procesadas)
                        End If

                        '-----------------------
                        M_Global.guardarMaxDocsRegistDigitUltAnnoLite(Configuracion.Procesadas, M_Global.xmlFicControlLiteLocal, M_Global.xmlFicControlLiteBD, cambiarUsr, reintentoUsr, strFirmaControlLocal, rutaLocalCompleto, rutaBaseDatosCompleta, -1)

                        If reintentoUsr Then Exit Sub
                        'si no puedo cambiar la base de datos y se ha cambiado el usuario no se continua
                        If Not cambiarBD Then
                            If cambiarUsr Then Exit Sub
                        End If
                    End If

                End If

                'Miro que no este en uso el ficehro de datos local ni el de la base datos
                M_Global.numMaxDigitalizacionesRegistrosXmlControl(M_Global.xmlFicControlLiteLocal, nummaxdigitalizacionesLocal, nummaxdigitalizacionesRegistrosLocal)
                M_Global.numMaxDigitalizacionesRegistrosXmlControl(M_Global.xmlFicControlLiteBD, nummaxdigitalizacionesBD, nummaxdigitalizacionesRegistrosBD)

                ' Either file reporting a lock ends the check. The unlock below only runs when
                ' both files passed this test and at least one of them reported itself free.
                If M_Global.controlBloqueo(M_Global.xmlFicControlLiteLocal, nummaxdigitalizacionesLocal, nummaxdigitalizacionesRegistrosLocal, usuarioLibre) Then
                    Exit Sub
                End If
                If M_Global.controlBloqueo(M_Global.xmlFicControlLiteBD, nummaxdigitalizacionesBD, nummaxdigitalizacionesRegistrosBD, baseDeDatosLibre) Then
                    Exit Sub
                End If

                If usuarioLibre OrElse baseDeDatosLibre Then
                    ' Both files are unlocked together, each with its own signature, so they stay
                    ' consistent with each other.
                    M_Global.desbloquearXmlControlLocal(M_Global.xmlFicControlLiteLocal, strFirmaControlLocal, rutaLocalCompleto)

                    M_Global.desbloquearXmlControlNoLocal(M_Global.xmlFicControlLiteBD, strFirmaControlBase, rutaBaseDatosCompleta)

                End If
            End If

        End Sub

#End Region

#Region "PROPIEDADES"

        Public Property Configuracion As CConfiguracion Implements _CUserFact.Configuracion
            Get
                Return m_Configuracion
            End Get
            Set(value As CConfiguracion)
                m_Configuracion = value
            End Set
        End Property

        Public Property Proveedores As ColProveedores
            Get
                ' Loaded on first read. Setting Nothing makes the next read load the list again.
                If m_Proveedores Is Nothing Then
                    m_Proveedores = M_Utilidades.ObtenerProveedores
                End If

                Return m_Proveedores

            End Get
            Set(value As ColProveedores)
                m_Proveedores = value
            End Set
        End Property

        Public Property TiposDocumentos As ColTiposDocumentos
            Get
                If (m_TiposDocumentos Is Nothing) Then
                    m_TiposDocumentos = M_Utilidades.ObtenerTiposDocumentos(False)
                End If
                Return m_TiposDocumentos
            End Get
            Set(value As ColTiposDocumentos)
                m_TiposDocumentos = value
            End Set
        End Property

        Public Property TiposDatos As ColTiposDatos
            Get
                ' Never returns Nothing. The first read creates an empty collection.
                If m_TiposDatos Is Nothing Then
                    m_TiposDatos = New ColTiposDatos
                End If
                Return m_TiposDatos
            End Get
            Set(value As ColTiposDatos)
                m_TiposDatos = value
            End Set
        End Property

        ''' <summary>
        ''' Shared, so one cached list serves every instance until it is set again.
        ''' </summary>
        Friend Shared Property ColTiposIVA As ColTiposIVA()
            Get
                If (m_ColTiposIVA Is Nothing) Then
                    m_ColTiposIVA = M_Utilidades.ObtenerColTiposIVA
                End If
                Return m_ColTiposIVA
            End Get
            Set(value As ColTiposIVA())
                m_ColTiposIVA = value
            End Set
        End Property

        Public Property CuentasExplotacion As ColCuentasExplotacion

            Get
                If m_CuentasExplotacion Is Nothing Then
                    m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                End If
                Return m_CuentasExplotacion
            End Get
            Set(value As ColCuentasExplotacion)
                m_CuentasExplotacion = value
            End Set

        End Property

        Public ReadOnly Property Facturas As ColFacturas
            Get
                Return m_Facturas
            End Get
        End Property

        Public ReadOnly Property UltimaExcepcion As String Implements _CUserFact.UltimaExcepcion
            Get
                Try
                    ' Assigning to the property name sets the value this getter returns.
                    UltimaExcepcion = m_UltimaExcepcion
                Catch
                    m_UltimaExcepcion = ""
                End Try
            End Get
        End Property

#End Region

#Region "FUNCIONES Y SUBROUTINAS"

        ''' <summary>
        ''' Code 500 is reserved for the last free-text message. Any other code must be a valid
        ''' index into Excepciones.
        ''' </summary>
        Public Function CasoExcepcion(ByVal Codigo As Integer) As String Implements _CUserFact.CasoExcepcion
            If Codigo = 500 Then
                Return UltimaExcepcion
            Else
                Return Excepciones(Codigo)
            End If
        End Function

        ''' <summary>
        ''' This is the reverse of the overload above. Empty or null input gives 0, the same as the
        ''' first entry. A known text gives its first index. Anything else is stored as the last
        ''' exception and gives 500.
        ''' </summary>
        Public Function CasoExcepcion(ByVal strExcepcion As String) As Integer Implements _CUserFact.CasoExcepcion

            If String.IsNullOrEmpty(strExcepcion) Then Return 0

            Dim i As Integer = Array.IndexOf(Excepciones, strExcepcion)
            If i > -1 Then Return i

            m_UltimaExcepcion = strExcepcion
            Return 500
        End Function

#Region "Funcione MostrarFormularios"

        Public Function MostrarFormPanelPrincipal(cuentaExplotacion As CCuentaExplotacion) As Boolean Implements _CUserFact.MostrarFormPanelPrincipal
            ' Excepciones(14) reports the wrong product and Excepciones(8) a licence problem.
            ' CasoExcepcion relies on these indices.
            If M_Global.nombreProducto <> "DigiFactIn" Then
                m_UltimaExcepcion = Excepciones(14)
                Return False
            End If

            'Comprobacioenes para saber si tiene la licencia
            If M_Global.SalirDeDigiFactIn Then
                m_UltimaExcepcion = Excepciones(8)
                Return False
            End If

            Try
                m_UltimaExcepcion = ""
                Dim parametros(0) As DalteRix.CParametro
                parametros(0) = New DalteRix.CParametro("cuentaExplotacion", "CCuentaExplotacion", "Nothing")
                ' The parameter text stays "Nothing" unless an account is given.
                If Not cuentaExplotacion Is Nothing Then parametros(0).Valor = cuentaExplotacion.ToString

                Dim reg As CRegFuncion = Nothing
                Try
                    reg = M_Global.Registrar("CUserFact", "MostrarFormPanelPrincipal", M_Global.Parametros(parametros), "", 1, "Va a comprobar la cuenta de explotación", 1, 265)
                    If Not M_Global.LicenciaCorrecta Then
                        reg.Escribir(1, "No se ha localizado una licencia adecuada para DigiFactIn", 1, 274)
                        m_UltimaExcepcion = Excepciones(8)
                        Return False
                    End If
                    reg.Escribir(1, "Licencia Correcta", 1, 278)

                    'Comprobacion de si se ha establecido una cuenta de explotacion
                    reg.Escribir(1, "comprobar la Cuenta de Explotación", 1, 279)
                    If Not ComprobacionCuentaExplotacion(cuentaExplotacion) Then Return False

                    reg.Escribir(1, "Abre el Formulario Panel Principal", 1, 283)

                    ' Windows Forms needs an STA thread, and the COM caller's thread may not be
                    ' one. Join blocks this call until the panel closes.
                    Dim hiloAbrirFormularios As Thread = New Thread(AddressOf hiloAbrirPanelControl)
                    ' As a background thread it does not keep the process alive if the host exits
                    ' while the panel is open.
                    hiloAbrirFormularios.IsBackground = True
                    hiloAbrirFormularios.SetApartmentState(ApartmentState.STA)
                    hiloAbrirFormularios.Start()
                    ' An exception thrown on the panel thread does not reach the Catch below.
                    hiloAbrirFormularios.Join()
                Finally
                    reg.dispose()
                End Try

            Catch ex As Exception
                m_UltimaExcepcion = ex.Message
                Return False
            Finally
                ' Runs on every exit, including the early Returns inside the Try, so the shared
                ' session account never outlives a call.
                CuentaSesion = Nothing

            End Try


            ' Also reached when the panel thread returned early because the licence blocks the
            ' interface.
            Return True

        End Function

        Public Function MostrarFormPanelPrincipal() As Boolean Implements _CUserFact.MostrarFormPanelPrincipal
            If M_Global.nombreProducto <> "DigiFactIn" Then
                m_UltimaExcepcion = Excepciones(14)
                Return False
            End If

            PanelFirmaManualDeCalidad = New PanelFirmaManualDeCalidad

            If Not PanelFirmaManualDeCalidad.EstaFirmadoManual Then
                PanelFirmaManualDeCalidad.FirmarManualDeCalidad()
                ' When signing may be skipped, the panel opens without setting the first-start
                ' account information.
                If Not PanelFirmaManualDeCalidad.SkipFirmaManual Then
                    If Not PanelFirmaManualDeCalidad.EstaFirmadoManual Then
                        MsgBox("No se puede continuar sin firmar el manual de calidad.", MsgBoxStyle.Critical)
                        ' Returns True here even though the panel is not opened.
                        Return True
                    End If
                    M_Utilidades.InformacionCuentaExplotacionPrimerInicio = PanelFirmaManualDeCalidad.CuentaExplotacion
                End If
            End If

            ' This overload always passes no account.
            Return MostrarFormPanelPrincipal(Nothing)
        End Function

        Private Sub hiloAbrirPanelControl()
            If EstadoLicencia.DeboBloquearLaIUDelPanelPrincipal Then
                MessageBox.Show("Su licencia no permite abrir el panel principal", "Control de licencia", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            Dim panelControl As FrmPanel = New FrmPanel
            ' Runs the message loop on this thread and returns only when the panel closes.
            Application.Run(panelControl)

        End Sub

#End Region
#End Region

    End Class

End Namespace
