Friend Class ControlLicencias

    ''' <summary>
    ''' Devuelve El Nombre de la Aplicación que corre el Proceso en Ejecución,
    ''' como se ha configurado en PrisaRo
    ''' </summary>
    ''' <remarks></remarks>
    Friend ReadOnly _ProductName As String
    Friend ReadOnly _VersionId As Integer
    Friend ReadOnly _MayorVersion As Integer
    Friend ReadOnly _ModeId As Integer
    Private ReadOnly _CanIRun As String = "CanIRun"
    Private ReadOnly _ComportamientoLicencias As New ComportamientoLicencias
    Private ReadOnly _Acciones As New Dictionary(Of EnumResponseCode, GestordeIResponses)
    Private ReadOnly _Agente As New Lorvivex.LicenseManagementSystem.ZaldaRen.Main.Agent
    Private Delegate Sub GestordeIResponses()
    Private rutaArchivoLicencias As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvivex\Licenses\obmezaLicenseFile.bin")
    Private params(3) As String

    Friend Sub New(ByVal Modalidad As EnumModalidad)

        ' The product name set here is shared and kept for later instances.
        If String.IsNullOrEmpty(M_Global.nombreProducto) Then

            ' Without a configured name, the assembly's product name decides which identity is
            ' used below.
            M_Global.nombreProducto = Application.ProductName

        End If


        ' The Buscador mode always gets the Buscador identity whatever the product name. Any other
        ' mode picks its identity by product name.
        If Modalidad <> EnumModalidad.Buscador AndAlso Not M_Global.nombreProducto = "DigiFactIn.Digitalizar" Then

            _VersionId = 83
            _MayorVersion = 4
            _ModeId = Modalidad
            _ProductName = "DigiFactIn"

        Else

            If Modalidad <> EnumModalidad.Buscador AndAlso M_Global.nombreProducto = "DigiFactIn.Digitalizar" Then

                _VersionId = 86
                _MayorVersion = 4
                _ModeId = EnumModalidad.SoloDigitalizar
                _ProductName = "DigiFactIn Digitalizar"

            Else

                _VersionId = 61
                _MayorVersion = 2
                _ModeId = EnumModalidad.SoloDigitalizar
                _ProductName = "DigiFactIn Buscador"

            End If

        End If

        ' Parameter order for CanIRun: product name, version, major version, mode.
        params(0) = _ProductName

        params(1) = _VersionId.ToString

        params(2) = _MayorVersion.ToString

        params(3) = _ModeId.ToString

        _Agente = New Lorvivex.LicenseManagementSystem.ZaldaRen.Main.Agent

        llenarDiccionarioConGestores()

    End Sub

    ' En esta función comprobaremos o no la licencia. 
    ' Acude a los métodos necesarios dependiendo lo que se este haciendo
    ' Prueba de Demo, Actualización, Ejecución... etc.
    ' La idea es que en esta clase se concentre toda la lógica de licencias.
    ' De tal manera que a donde tenga que acudir priviTix, a chequear si se ha licencia, acuda aquí
    ' y a todos los sitios donde se inspeccione si tiene o no licencia, porque es donde hay que llamar.
    Friend Function SolicitudEjecucion() As Boolean

        ' Once permission is granted in this process, the agent is not asked again.
        If EstadoLicencia.PermisoEjecutar Then

            Return True

        End If

        'Al ejecutar SolicitudEjecuciò también se activan los datos de Licencia como que ya ha sido comprobada la Licencia
        If _ModeId = 0 Then

            Dim mensaje As String = "Es posible que DigiFactIn no se haya instalado correctamente." & Environment.NewLine
            mensaje &= "La reinstalación de DigiFactIn Podría resolver el problema. Realice la instalación como administrador. " & Environment.NewLine
            mensaje &= "Si el problema persiste, consulte con su distribuidor."
            QuararelLog.LogServidor(mensaje)
            If M_Global.bMostrarMensajes Then

                M_Global.mensajeBox(mensaje, "", MessageBoxIcon.None)

            End If

            EstadoLicencia.PermisoEjecutar = False
            EstadoLicencia.DeboReintentar = False
            EstadoLicencia.Intentos = 1

            Return False

        Else

            Try

                Dim resp As Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces.IResponse = _Agente.InvokeFunction(_CanIRun, params)

                'Recogemos los datos que nos hayan podido traer del Servidor
                If Not almacenarDatos(resp) Then

                    ' almacenarDatos returns False when the stored data lacks the expected
                    ' entries, so the server is asked again through comprobarCondiciones.
                    comprobarCondiciones()

                End If

                'Comprobamos si tiene que avisarnos de que la licencia esta apunto de caducar
                Dim dias As Double = Date.Today.Subtract(EstadoLicencia.FechaAltaServicio).TotalDays
                Dim diasLeft As Double = EstadoLicencia.MaxNumeroDias - dias

                ' An empty setting is seeded with today, so the first day it is seeded never shows
                ' the warning. The date is written back with ToShortDateString and read with
                ' Date.Parse, so both must use the same culture.
                If DLLCOM.CUserFact.m_Configuracion.MostrarAvisoCadaDia = "" Then

                    DLLCOM.CUserFact.m_Configuracion.MostrarAvisoCadaDia = Date.Today.ToShortDateString

                End If

                ' The warning shows only while 0 < diasLeft <= 10, and at most once per day,
                ' because the stored date must differ from today. For example, with MaxNumeroDias
                ' 365 and a service start 358 days ago, diasLeft is 7 and the warning shows. On
                ' day 365 diasLeft is 0, so control falls to the expiry branch instead.
                If diasLeft <= 10 And EstadoLicencia.MaxNumeroDias > dias And
                    Not Date.Today.CompareTo(Date.Parse(DLLCOM.CUserFact.m_Configuracion.MostrarAvisoCadaDia)) = 0 Then

                    ' The date is saved before the check runs, so a failing or slow check still
                    ' counts as today's warning.
                    DLLCOM.CUserFact.m_Configuracion.MostrarAvisoCadaDia = Date.Today.ToShortDateString

                    DLLCOM.CUserFact.m_Configuracion.GuardarCambios()

                    comprobarActualizacionCondiciones()

                Else

                    '16/08/2023 max numero dias representa los días deseados desde el 01/01/2001.
                    'dias representa los días transcurridos desde 01/01/2001 hasta Hoy. Esta comprobación es válida siempre.
                    If EstadoLicencia.MaxNumeroDias <= dias Then

                        EstadoLicencia.PermisoEjecutar = False

                        comprobarCondiciones()

                    End If

                End If

                If verSiEsDemo(resp) Then

                    ' The demo notice appears only when the licence file was written within about
                    ' the last minute, which marks a demo that has just been activated.
                    If ArchivoLicenciasModificadoAhora() Then

                        'Para Licencias Demo es importante que se informe en el log de DigiFactIn del uso de licencias y su caducidad.
                        Dim dtFechaCaducidadDemo As DateTime = DateTime.Parse(resp.ExpireDate)

                        ' Days truncates toward zero. An expiry of tomorrow gives 1, and the stop
                        ' date shown is the day after ExpireDate.
                        Dim diasCaducidadDemo As Integer = dtFechaCaducidadDemo.Subtract(Date.Today).Days

                        QuararelLog.LogServidor("HA ACTIVADO UNA DEMO, tiene " & diasCaducidadDemo &
                                            " días para convertir su licencia en definiva, en otro caso el día " &
                                            dtFechaCaducidadDemo.Date.AddDays(1) & " DigiFactIn DEJARÁ DE FUNCIONAR")


                        If M_Global.bMostrarMensajes Then

                            M_Global.mensajeBox("HA ACTIVADO UNA DEMO, tiene " & diasCaducidadDemo &
                                                " días para convertir su licencia en definiva, en otro caso el día " &
                                                dtFechaCaducidadDemo.Date.AddDays(1) & " DigiFactIn DEJARÁ DE FUNCIONAR", "HA ACTIVADO UNA DEMO", MessageBoxIcon.Information)

                        End If

                    End If

                End If

                ProcesarRespuesta(resp)

                'Llegados a este punto ya no hay que comprobar más, porque a partir de ahora 
                'peso  a que se cambie el archivo de licencia, NO SE BORRARÁ, sino que se copiará en
                'tmpFolder para hacer una pre-comprobación y ver si es legítimo o no. La fecha y hora de ese archivo no corresponderán a la
                'fecha de descargad el archivo
                EstadoLicencia.YaComprobado = True

                ' The return value is the agent's own Response. PermisoEjecutar, set by the expiry
                ' checks above, is kept separately in EstadoLicencia.
                Return resp.Response

            Catch ex As Exception

                QuararelLog.LogServidor(ex.Message & " " & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ""))

                Dim mensaje As String

                ' An ActiveX error is reported as a missing agent; any other error is reported as
                ' a connection problem.
                If ex.Message.Contains("ActiveX") Then

                    mensaje = "Es posible que el agente de licencias de Lorvivex no esté instalado." & Environment.NewLine
                    mensaje &= "La reinstalación de DigiFactIn o la instalación por separado del agente de Licencias de Lorvivex "
                    mensaje &= "podrían solventar el problema."

                Else

                    '250423 Mensaje diferente al normal de ERROR DE CONEXIÓN AL SERVIDOR.
                    'Se ve que hace un timeout muy precipitado en la conexión y pasa esto

                    mensaje = "No se ha podido conectar con el servidor para validar su licencia." & Environment.NewLine
                    mensaje &= "Asegurese de que cuenta con una conexión a Internet y reintente en unos minutos"

                End If

                If M_Global.bMostrarMensajes Then

                    M_Global.mensajeBox(mensaje, "", MessageBoxIcon.None)

                End If

                EstadoLicencia.PermisoEjecutar = False
                EstadoLicencia.DeboReintentar = False
                EstadoLicencia.Intentos = 1

                Return False

            End Try

        End If

    End Function

    '03/08/2023 Se va a buscar un dato en el Servidor, pasando como parámetro el nombre del dato.
    'Pero se le indicará si puede estar repetido ya que se necesita - por ejemplo- contabilizar todas las ocurrencias de MaxDocumentos y
    'MaxNumeroDias
    ''' <summary>
    ''' Busca un parámetro dado en la respuesta de obmezaWEBAPI
    ''' </summary>
    ''' <param name="respuesta"></param>
    ''' <param name="parametro"></param>
    ''' <param name="repetido">Indica si el parámetro puede estar repetido en la respuesta</param>
    ''' <returns></returns>
    Private Function BuscarDato(ByVal respuesta As Object, ByVal parametro As String, ByVal repetido As Boolean) As Object

        Dim numRepetidos As Integer = 0

        For i As Integer = 0 To respuesta.DataValuesCount - 1

            Dim dato As Object = respuesta.GetDataValue(i)

            ' Names are compared after Trim. Without repetido, the first match's raw value is
            ' returned, or Nothing if there is no match.
            If dato(0).ToString.Trim = parametro And Not repetido Then

                Return dato(1)

            ElseIf dato(0).ToString.Trim = parametro And repetido Then

                ' With repetido, every match is parsed and summed, giving 0 if none match. A
                ' non-numeric value makes Integer.Parse throw.
                numRepetidos += Integer.Parse(dato(1))

            End If

        Next

        If repetido Then

            Return numRepetidos

        Else

            Return Nothing

        End If

    End Function

    '01/08/2023 Se comprueba que el archivo de licencias se ha modificado en la última hora
    ''' <summary>
    ''' Nos ayuda a detectar si el archivo de licencias que está en la máquina fue descargado en la última hora y, por tanto, es un Demo que se acaba de activar.
    ''' </summary>
    ''' <returns></returns>
    Private Function ArchivoLicenciasModificadoAhora() As Boolean

        'Get the date and time that the file was last written to:
        Dim fechaHora As Date = System.IO.File.GetLastWriteTime(rutaArchivoLicencias)

        Dim comprobar1 As Boolean = False
        Dim comprobar2 As Boolean = False

        ' This is True only for a write on the same date and hour, in the current or the previous
        ' minute. A write at 10:59 checked at 11:00, or one just before midnight, returns False.
        If fechaHora.Date = Now.Date Then

            'Si está dentro de la última hora
            If fechaHora.Hour = Now.Hour Then

                '... y no hay más de un minuto de diferencia, estamos en el rango
                If fechaHora.Minute = Now.Minute Then

                    comprobar2 = True

                Else

                    'OR Puede ocurrir que estén en distinto minuto, porque se registró hace 1 minuto.
                    If fechaHora.Minute + 1 = Now.Minute Then

                        comprobar1 = True

                    End If

                End If

            Else

                Return False

            End If

        Else

            Return False

        End If


        If comprobar1 OrElse comprobar2 Then

            Return True

        End If

        Return False

    End Function

    Friend Function SolicitudActualizacion() As Boolean

        Dim nombreDeIResponse

        Dim params(3) As String

        params(0) = _ProductName

        params(1) = _MayorVersion.ToString

        params(2) = _ModeId.ToString

        Dim resp As Object = _Agente.InvokeFunction(nombreDeIResponse, params)

        ProcesarRespuestaDeActualizacion(resp)

        Return resp.Response

    End Function

    Private Sub ProcesarRespuesta(ByVal Respuesta As Object)


        Dim Codigo As EnumResponseCode = Respuesta.Code

        ' A code missing from _Acciones throws KeyNotFoundException. In SolicitudEjecucion this
        ' lands in its Catch and shows the connection message.
        _Acciones(Codigo).Invoke()

        'Avoid Recurrsive Call si las condiciones dan lugar a dos llamadas a Solicitud de ejecución dentro de la misma llamada
        If (EstadoLicencia.DeboReintentar) Then

            ' Intentos starts at 1 after a failure, so at most two further requests are made. Each
            ' retry re-enters SolicitudEjecucion.
            If EstadoLicencia.Intentos < 3 Then

                EstadoLicencia.Intentos += 1

                Dim mensaje As String = "Parece que su clave preactivada o su combinación de Usuario/Password es erronea." & Environment.NewLine
                mensaje &= "Por favor intentelo de nuevo."

                If M_Global.bMostrarMensajes Then

                    M_Global.mensajeBox(mensaje, "", MessageBoxIcon.None)

                End If

                SolicitudEjecucion()

            End If

        End If

        If Respuesta.Response Then

            ' The expiry date is parsed first with the invariant culture and then with es-ES. The
            ' application culture is left as es-ES afterwards in every case where parsing
            ' succeeds.
            My.Application.ChangeCulture("")

            Dim FechaCaducidad As DateTime

            If DateTime.TryParse(Respuesta.ExpireDate, FechaCaducidad) Then

            Else

                My.Application.ChangeCulture("es-ES")

                If DateTime.TryParse(Respuesta.ExpireDate, FechaCaducidad) Then

                Else

                    'La Fecha de Caducidad llega siempre en Formato Español
                    Throw New System.Exception("No se pudo parsear la fecha de caducidad")

                End If

            End If

            My.Application.ChangeCulture("es-ES")

            EstadoLicencia.FechaCaducidad = FechaCaducidad

            EstadoLicencia.EsDemo = verSiEsDemo(Respuesta)

        End If

    End Sub

    ''' <summary>
    ''' 28-04-2023 Según la información que llegue sobre las licencias, por ahora, fechas
    ''' comprueba para 
    ''' Licencias desde Aquí y hasta EL mismo día 
    ''' Licencias desde Ayer y hasta Hoy
    ''' Licencias Definitivas Ilimitadas
    ''' </summary>
    ''' <param name="mensaje"></param>
    ''' <returns></returns>
    Public Function comprobarActualizacionCondiciones(ByRef mensaje As String) As Boolean

        ' This returns True only when the server's values differ from the stored ones and store
        ' correctly. Every other path, including an unchanged and still valid licence or an
        ' exception, returns False. mensaje is set only on the update and expiry paths.
        Try

            'Borramos anteriores comprobaciones de tal manera que podamos asegurarnos de que ne esta llamada lo va a hacer en el servidor
            'Y por eso vamos a poder obtener la fecha de alta y los días que tiene para renovar la licencia, contando desde la fecha de Alta
            'Así que se puede borrar porque en esta línea hemos ya leído
            System.IO.File.Delete(rutaArchivoLicencias)

            Dim respuesta As Object = _Agente.InvokeFunction(_CanIRun, params)

            'Estos dos son los que tienen interés ahora
            Dim FechaAltaServicio As Date = BuscarDato(respuesta, "FechaAltaServicio", False)
            Dim MaxDocumentos As Integer = BuscarDato(respuesta, "MaxDocumentos", True)
            Dim MaxNumeroDias As Integer = BuscarDato(respuesta, "MaxNumeroDias", True)

            'Comprobamos si se ha actualizado algo en la Licencia
            'Estos parámetros determinan el estado de la licencia
            'Si hay algún cambio lo almacenamos y comprobamos que sea VÁLIDA para la ejecución
            If EstadoLicencia.FechaAltaServicio <> FechaAltaServicio Or Not EstadoLicencia.MaxDocumentos = MaxDocumentos Or
            Not EstadoLicencia.MaxNumeroDias = MaxNumeroDias Then

                'y ahora ya lo almacenamos...
                If Not almacenarDatos(respuesta) Then

                    Return False

                End If

                If MaxDocumentos = 0 Then

                    mensaje = "Se ha actualizado la licencia." & vbNewLine &
                              "Fecha de Alta: " & FechaAltaServicio & vbNewLine &
                              "Número de documentos que puede registrar: Ilimitados" & vbNewLine &
                              "Número de días restantes: " & CInt(MaxNumeroDias - DateTime.Now.Subtract(FechaAltaServicio).TotalDays)

                Else

                    mensaje = "Se ha actualizado la licencia." & vbNewLine &
                              "Fecha de Alta: " & FechaAltaServicio & vbNewLine &
                              "Número de documentos que puede registrar: " & MaxDocumentos & " (antes " & EstadoLicencia.MaxDocumentos & ")" & vbNewLine &
                              "Número de días restantes: " & CInt(MaxNumeroDias - DateTime.Now.Subtract(FechaAltaServicio).TotalDays)

                End If

                'Volvemos a mostrar el mensaje que dice 90% de uso a quién se lo hayamos personalizado
                DLLCOM.CUserFact.m_Configuracion.NoMostrarAviso90 = 0
                DLLCOM.CUserFact.m_Configuracion.NoMostrarAviso95 = 0

                Return True


            End If

            'Si no se han actualizado los parámetros
            'Realizamos la validación con lo que teníamos ya almacenado
            '03/08/2023 Hay que seguir comprobándolo ya que va a servir para activar el Nivel 1 de fatalidad
            'Hay que verlo en medio de los Niveles de fatalidad

            Dim dias As Double = Date.Today.Subtract(FechaAltaServicio).TotalDays
            ' Expiry is measured against the stored MaxNumeroDias, counted from FechaAltaServicio.
            Dim diasLeft As Double = EstadoLicencia.MaxNumeroDias - dias

            If diasLeft < 0 Then

                'Tiene que activar la Fatalidad NIVEL 1
                mensaje = "Su licencia ha expirado. Póngase en contacto con su proveedor para renovar su licencia."
                Return False

            End If

        Catch ex As Exception

            M_Global.Log(ex.Message)

        End Try

        Return False

    End Function

    '01/02/2023
    ' Llamaremos a esta función desde el arranque de la aplicación,
    ' Pues será aquí donde se informe al Usuario que su licencia va a caducar
    ' en determinado número de días.
    Private Function comprobarActualizacionCondiciones() As Boolean

        Dim mensaje As String = ""

        If Not comprobarActualizacionCondiciones(mensaje) Then

            Return False

        End If

        'sólo cuando queremos que nos informe mostrará el aviso.
        If Not mensaje = "" Then

            QuararelLog.LogServidor(mensaje)

            If M_Global.bMostrarMensajes Then

                M_Global.mensajeBox(mensaje, "AVISO", MessageBoxIcon.Warning)

            End If

        End If

        Return True

    End Function

    Private Sub comprobarCondiciones()

        If comprobarActualizacionCondiciones() Then

            EstadoLicencia.PermisoEjecutar = True

        Else

            QuararelLog.LogServidor("El tiempo de la licencia ha expirado.")

            If M_Global.bMostrarMensajes Then

                M_Global.mensajeBox("El tiempo de la licencia ha expirado.", "PONGASE EN CONTACTO CON SU PROVEEDOR", MessageBoxIcon.Error)

            End If

        End If

    End Sub

    ''' <summary>
    ''' 25/07/2023 Almacena los parámtetros de la licencia en memoria
    ''' </summary>
    ''' <param name="respuesta"></param>
    Private Function almacenarDatos(ByVal respuesta As Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces.IResponse) As Boolean

        ' paramsErrores counts MaxDocumentos and FechaAltaServicio entries, and fewer than two
        ' fails the load. Limits are reset first so that values from an earlier response never add
        ' to these.
        Dim paramsErrores As Integer = 0

        EstadoLicencia.MaxDocumentos = 0
        EstadoLicencia.MaxNumeroDias = 0

        EstadoLicencia.ListMaxNumeroDias = New List(Of Integer)
        EstadoLicencia.ListMaxDocumentos = New List(Of Integer)

        ' InformarEstadoPrograma defaults to True when the response omits it.
        EstadoLicencia.DeboInformarEstadoPrograma = True

        For i As Integer = 0 To respuesta.DataValuesCount - 1

            Dim dato As Object = respuesta.GetDataValue(i)

            QuararelLog.LogServidor(dato(1))

            Dim nombreDato As String = dato(0).trim

            Select Case True

                Case nombreDato = "LiteMaxDocumentos"

                    EstadoLicencia.LimiteDocumentosLite = dato(1)

                Case nombreDato = "LiteMaxCuentasExplotacion"

                    EstadoLicencia.LimiteCuentasExplotacionLite = dato(1)

                Case nombreDato = "MaxDocumentos"

                    paramsErrores += 1

                    EstadoLicencia.ListMaxDocumentos.Add(dato(1))

                Case nombreDato = "MaxNumeroDias"

                    EstadoLicencia.ListMaxNumeroDias.Add(dato(1))

                Case nombreDato = "FechaAltaServicio"

                    paramsErrores += 1

                    EstadoLicencia.FechaAltaServicio = dato(1)

                Case nombreDato = "InformarEstadoPrograma"

                    EstadoLicencia.DeboInformarEstadoPrograma = dato(1)

                Case nombreDato = "BloquearDigitalizacionNoCertificada"

                    ' The Bloquear and VersionNotasDeDespacho flags are only ever set to True here
                    ' and never cleared, so they persist for the rest of the process.
                    EstadoLicencia.DeboBloquearDigitalizacionNoCertificada = True

                Case nombreDato = "BloquearLaIUDelPanelPrincipal"

                    EstadoLicencia.DeboBloquearLaIUDelPanelPrincipal = True

                Case nombreDato = "BloquearLaIUDeProcesadoDeDocumentos"

                    EstadoLicencia.DeboBloquearLaIUDeProcesadoDeDocumentos = True

                Case nombreDato = "BloquearLaIUDeOpciones"

                    EstadoLicencia.DeboBloquearLaIUDeOpciones = True

                Case nombreDato = "BloquearLaIUDelBuscador"

                    EstadoLicencia.DeboBloquearLaIUDelBuscador = True

                Case nombreDato = "BloquearLaIUDePeriodosDeLiquidacion"

                    EstadoLicencia.DeboBloquearLaIUDePeriodosDeLiquidacion = True

                Case nombreDato = "VersionNotasDeDespacho"

                    EstadoLicencia.VersionNotasDeDespacho = True

                Case nombreDato = "MaxDispositivosConectados"

                    EstadoLicencia.MaxDispositivosConectados = dato(1)

                Case nombreDato = "HotFolder"

                    EstadoLicencia.HotFolder = dato(1)

                Case dato(0) = "MaxDispoitivosConectados"

                    EstadoLicencia.MaxDispositivosConectados = dato(1)

            End Select

        Next

        'Llegados a este punto ya conocemos el conjunto de Licencias que nos han sido asignadas, y sumamos todos los días.
        'Hay que tener en cuenta que es la suma de los dias desde 1 de Enero de 2001
        'en la que hemos activado cada Licencia.
        EstadoLicencia.MaxNumeroDias = EstadoLicencia.ListMaxNumeroDias.Sum()

        'A la hora de expresar el número de documentos que puede digitalizar con datos reales, no tiene sentido que sea
        'el total del periodo, sino los documentos que puede digitalizar HOY
        EstadoLicencia.MaxDocumentos = EstadoLicencia.ListMaxDocumentos.Sum()

        If paramsErrores < 2 Then

            EstadoLicencia.PermisoEjecutar = False

            QuararelLog.LogServidor("El archivo de licencia no contiene los parametros esperados.")
            If M_Global.bMostrarMensajes Then

                M_Global.mensajeBox("El archivo de licencia no contiene los parametros esperados.", "PONGASE EN CONTACTO CON LORVIVEX", MessageBoxIcon.Error)

            End If

            Return False

        End If

        Return True

    End Function

    Private Sub ProcesarRespuestaDeActualizacion(ByVal respuesta As Object)

        ' Update permission is granted only for OperationGranted; every other code denies it.
        EstadoLicencia.PermisoActualizar = respuesta.Code = EnumResponseCode.OperationGranted

    End Sub

    Private Sub llenarDiccionarioConGestores()

        ' Dictionary.Add throws on a duplicate key, so this must run once per instance. Every code
        ' that ProcesarRespuesta can receive must be registered here.
        _Acciones.Add(EnumResponseCode.AgentNotFound, AddressOf _ComportamientoLicencias.AgentNotFound)
        _Acciones.Add(EnumResponseCode.CancelledByUser, AddressOf _ComportamientoLicencias.CancelledByUser)
        _Acciones.Add(EnumResponseCode.IOFail, AddressOf _ComportamientoLicencias.IOFail)
        _Acciones.Add(EnumResponseCode.NothingValue, AddressOf _ComportamientoLicencias.NothingValue)
        _Acciones.Add(EnumResponseCode.NotImplementedRequest, AddressOf _ComportamientoLicencias.NotImplementedRequest)
        _Acciones.Add(EnumResponseCode.OperationGranted, AddressOf _ComportamientoLicencias.OperationGranted)
        _Acciones.Add(EnumResponseCode.PreactivatedKeyRejected, AddressOf _ComportamientoLicencias.PreactivatedKeyRejected)
        _Acciones.Add(EnumResponseCode.ProblemSerializingLicenseFile, AddressOf _ComportamientoLicencias.ProblemSerializingLicenseFile)
        _Acciones.Add(EnumResponseCode.ThisFileIsNotForMe, AddressOf _ComportamientoLicencias.ThisFileIsNotForMe)
        _Acciones.Add(EnumResponseCode.Unauthorized, AddressOf _ComportamientoLicencias.Unauthorized)
        _Acciones.Add(EnumResponseCode.UnauthorizedAccess, AddressOf _ComportamientoLicencias.UnauthorizedAccess)
        _Acciones.Add(EnumResponseCode.WebOperations, AddressOf _ComportamientoLicencias.WebOperations)
        _Acciones.Add(EnumResponseCode.WebserviceTimeOut, AddressOf _ComportamientoLicencias.WebserviceTimeOut)

    End Sub

    Private Function verSiEsDemo(ByVal respuesta As Object) As Boolean

        Dim tipoDeLicencia As EnumlicenseType = respuesta.LicenseType

        ' Only the three demo licence types count as demo; every other type is treated as
        ' definitive.
        Select Case tipoDeLicencia
            Case EnumlicenseType.DemoCliente
                Return True
            Case EnumlicenseType.DemoDistribuidor
                Return True
            Case EnumlicenseType.DemoIntegrador
                Return True
        End Select

        Return False

    End Function

End Class
