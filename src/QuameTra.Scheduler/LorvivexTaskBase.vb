Option Compare Text
Imports System.Threading
Imports Lorvivex.Actualizar.LibreriaBase

''' <summary>
''' Base for scheduled tasks. DoWork checks timing and ShouldExecute, then runs DoRealWork on a
''' background thread, with at most one such thread per task.
''' </summary>
Public MustInherit Class LorvivexTaskBase
    Implements ILorvivexTask

    Protected _th As Thread = Nothing

    Public Event ShowMessage(ByVal sender As Object, ByVal message As String) Implements ILorvivexTask.ShowMessage

    Protected _executeOnFirstRun As Boolean = True
    Protected _enabled As Boolean = True
    Protected _intervalInMinutes As Double = schedulerMain.DefaultExecutionInterval
    Protected _nextExecutionTime As System.Nullable(Of Date) = Nothing
    Protected _confUtl As New Lorvivex.Actualizar.LibreriaBase.ClsConfigUtl

    ' Este método se debe implementar en las clases derivadas
    ' Implementará todo el proceso de actualización
    Protected MustOverride Sub DoRealWork()

    Public Property ExecuteOnFirstRun() As Boolean Implements ILorvivexTask.ExecuteOnFirstRun
        Get
            Return _executeOnFirstRun
        End Get
        Set(ByVal value As Boolean)
            _executeOnFirstRun = value
        End Set
    End Property

    ''' <summary>
    ''' Enabling schedules the next run one interval from now. Disabling leaves NextExecutionTime
    ''' unchanged.
    ''' </summary>
    Public Property Enabled() As Boolean Implements ILorvivexTask.Enabled
        Get
            Return _enabled
        End Get
        Set(ByVal value As Boolean)
            _enabled = value
            If _enabled Then
                NextExecutionTime = DateAndTime.Now.AddMinutes(_intervalInMinutes)
            End If
        End Set
    End Property

    Public Overridable Property IntervalInMinutes() As Double Implements ILorvivexTask.IntervalInMinutes
        Get
            Return _intervalInMinutes
        End Get
        Set(ByVal value As Double)
            ' Changing the interval reschedules from now, but only while the task is enabled.
            _intervalInMinutes = value
            If _enabled Then
                NextExecutionTime = DateAndTime.Now.AddMinutes(value)
            End If
        End Set
    End Property

    Public Property NextExecutionTime() As System.Nullable(Of Date) Implements ILorvivexTask.NextExecutionTime
        Get
            Return _nextExecutionTime
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            _nextExecutionTime = value

            ' Every non-Nothing assignment raises ShowMessage with the time. The day and month are
            ' added when the date is not today.
            If Not _nextExecutionTime Is Nothing Then
                Dim mensaje As String = Me.GetType.Name &
                    " se ejecutará a las " &
                    _nextExecutionTime.Value.ToString("HH:mm:ss")

                If _nextExecutionTime IsNot Nothing AndAlso _nextExecutionTime.Value.Date <> DateAndTime.Today Then
                    mensaje = mensaje & " del " & _nextExecutionTime.Value.ToString("d MMMM")
                End If

                RaiseEvent ShowMessage(Me, mensaje)
            End If
        End Set
    End Property

    Protected Sub RaiseShowMessageEvent(ByVal sender As Object, ByVal message As String)
        RaiseEvent ShowMessage(sender, message)
    End Sub

    ' Determina si esta clase debe ejecutarse.
    Public Overridable Function ShouldExecute() As Boolean Implements ILorvivexTask.ShouldExecute
        Dim strPath = UpdatesInfo.DefaultPath
        Dim intFileInfo = New System.IO.FileInfo(strPath)
        ' Refreshes the task list when it was last written more than one interval ago. For
        ' example, with 60 minutes, a file written at 9:00 is downloaded again on a check after
        ' 10:00. A missing file reports a very old write time, so it is downloaded as well.
        If intFileInfo.LastWriteTime < (DateAndTime.Now.AddMinutes(-_intervalInMinutes)) Then
            ' Verificamos que la descarga es más reciente que el proximo intervalo de verificacion
            Dim cfg = New QuameTraConfig
            UpdatesInfo.DownloadXml(strPath, cfg.ConnectivityCheck.FtpMiliSecondsTimeOut)
        End If

        ' Miramos si en la información más reciente el 
        ' INterval ha cambiado 
        Dim taskInfo = (From t In New UpdatesInfo(strPath).TasksInfo
                        Where t.Name = Me.GetType.Name
                       ).FirstOrDefault

        ' A task not listed in the file does not run, and DoWork then disables it.
        If taskInfo Is Nothing Then
            ' Tarea no encontrada
            SimpleLog.Log(String.Format("Tarea '{0}' no encontrada en {1}. Devolviendo false", Me.GetType.Name, strPath))
            Return False
        Else
            SimpleLog.Log(String.Format("Tarea '{0}' encontrada en {1}", Me.GetType.Name, strPath))
        End If

        ' Miramos los criterios de selectividad
        If Not taskInfo.Selective Then
            ' La tarea no es selectiva; devolvemos true
            SimpleLog.Log(String.Format("La tarea '{0}' NO está marcada como selectiva. Devolviendo True", Me.GetType.Name))
            Return True
        End If
        ' A selective task runs only when the machine GUID or the installation GUID appears in its
        ' lists.
        Dim strMachineGuid = LimpiarGuid(LibreriaBaseMain.GetMachineGUID())
        For Each guid In taskInfo.MachineGUIDs
            If LimpiarGuid(guid) = strMachineGuid Then
                SimpleLog.Log(String.Format("MachineGUID encontrado para la tarea '{0}'. Devolviendo True", Me.GetType.Name))
                Return True
            End If
        Next
        ' No hemos encontrado el MachineGUID. Miramos el de instalación
        Dim ccl As New ClsConfigUtl
        Dim strInstallationGuid = LimpiarGuid(ccl.InstallationGUID)
        For Each guid In taskInfo.InstallationGUIDs
            If LimpiarGuid(guid) = strInstallationGuid Then
                SimpleLog.Log(String.Format("Installation-GUID encontrado para la tarea '{0}'. Devolviendo True", Me.GetType.Name))
                Return True
            End If
        Next
        ' Si llegamos hasta aquí no lo hemos encontrado. False
        Return False
    End Function

    ' Ejecuta la tarea, forzando la ejecución si es true
    Public Overridable Sub DoWork(ByVal forceExecution As Boolean) Implements ILorvivexTask.DoWork
        ' A forced run skips only the timing checks. It does not skip the running-thread check or
        ' ShouldExecute.
        If Not forceExecution Then
            ' No podemos ignorar lo de ejecutar la primera vez
            If NextExecutionTime Is Nothing And
                Not ExecuteOnFirstRun Then
                ' Vamos hasta el proximo intervalo
                NextExecutionTime = DateAndTime.Now.AddMinutes(IntervalInMinutes)
                Exit Sub
            End If

            ' Si no ha llegado aún la hora de ejecución, NO ejecutamos
            If NextExecutionTime IsNot Nothing AndAlso
                DateAndTime.Now < _nextExecutionTime Then
                Exit Sub
            End If
        End If

        ' Si existe un hilo
        If _th IsNot Nothing Then
            ' y está en ejecución, nos vamos
            If _th.IsAlive Then Exit Sub
            ' Si ya ha ejecutado, lo dejamos a NULL
            _th = Nothing
        End If

        If Not ShouldExecute() Then
            ' Disabling does not clear NextExecutionTime.
            Enabled = False
            Exit Sub
        End If

        ' Creamos el hilo y lo lanzamos
        _th = New Thread(AddressOf DoRealWork)
        _th.Start()
    End Sub

    ''' <summary>
    ''' Normalizes GUIDs for comparison: removes hyphens, trims, upper-cases, then strips one
    ''' leading and one trailing brace. Example: " {ab-12} " becomes "AB12".
    ''' </summary>
    Private Function LimpiarGuid(ByVal strGuid As String) As String
        Dim strGUIDReturn As String = strGuid.Replace("-", "").Trim.ToUpper
        If strGUIDReturn.StartsWith("{") Then
            strGUIDReturn = strGUIDReturn.Substring(1, strGUIDReturn.Length - 1)
        End If
        If strGUIDReturn.EndsWith("}") Then
            strGUIDReturn = strGUIDReturn.Substring(0, strGUIDReturn.Length - 1)
        End If
        Return strGUIDReturn
    End Function

    Public Overridable Sub Log(ByVal value As String)
        SimpleLog.Log(Me.GetType.Name & " " & value)
    End Sub

    Public Overridable Sub Log(ex As Exception)
        Log(ex.Message)
        Log(ex.ToString)
    End Sub
End Class
