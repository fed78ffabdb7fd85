' Runs an external Fixit program once, as a scheduler task, when the base task checks pass and the
' Enlace component reports that it is installed. DoRealWork runs on the worker thread that the
' base DoWork starts, and only after ShouldExecute returns True. It looks for the Fixit executable
' in two places: the folder of the running assembly and the configured additional-files folder. It
' picks the copy with the higher product version and launches it hidden without waiting for it to
' finish. After a successful launch it disables the task.
Imports System.IO
Imports System.Reflection

Public Class DisableLeasingTask
    Inherits LorvivexTaskBase

    ''' <summary>
    ''' Used only to ask whether the Enlace component is installed.
    ''' </summary>
    Private ReadOnly _enlace As New Lorvivex.Enlace.Actualizar.EnlaceMain

    Public Overrides Function ShouldExecute() As Boolean
        SimpleLog.Log("Verificando ...")
        ' AndAlso short-circuits, so EstaInstalado is queried only when the base check finds the
        ' task listed (and, if selective, matched by GUID); a False result makes the base DoWork
        ' disable the task.
        Dim retval As Boolean = MyBase.ShouldExecute AndAlso
                                    _enlace.EstaInstalado()
        SimpleLog.Log(String.Format("Devolviendo {0}", retval))
        Return retval
    End Function

    Protected Overrides Sub DoRealWork()
        Const cteFixit As String = "Lorvivex.DisableLeasing.Fixit.exe"

        ' Los posibles ejecutables plausibles estarán en nuestra carpeta de ejecución
        Dim lstExes As New List(Of String)
        ' The copy next to the running assembly is added first, which gives it priority when both
        ' copies have the same version.
        Dim strCurrentFileName As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location),
                                                        cteFixit)
        If Not File.Exists(strCurrentFileName) Then
            SimpleLog.Log(String.Format("{0} no existe", strCurrentFileName))
        Else
            SimpleLog.Log(String.Format("Añadiendo {0} a la lista de disponibles", strCurrentFileName))
            lstExes.Add(strCurrentFileName)
        End If

        ' También en la carpeta de instalación; si existe y su versión es superior a la de la carpeta actual, usaremos ese ejecutable
        strCurrentFileName = Path.Combine(_confUtl.CarpetaArchivosAdicionales, cteFixit)
        If Not File.Exists(strCurrentFileName) Then
            SimpleLog.Log(String.Format("{0} no existe", strCurrentFileName))
        Else
            SimpleLog.Log(String.Format("Añadiendo {0} a la lista de disponibles", strCurrentFileName))
            lstExes.Add(strCurrentFileName)
        End If

        ' Escogemos el ejecutable más actualizado
        Dim strFileNameToExec As String = ""
        ' The first candidate is taken as it is; a later one replaces it only when
        ' MenorQue(current, candidate) is true. For example, version 1.2 here and 1.3 in the
        ' install folder selects the install folder, while two copies at 1.2 keep the first.
        For Each strFileName As String In lstExes
            If String.IsNullOrEmpty(strFileNameToExec) Then
                Dim fvi = FileVersionInfo.GetVersionInfo(strFileName)
                SimpleLog.Log(String.Format("Tomando {0} como primero disponible {1}", strFileName, fvi.ProductVersion))
                strFileNameToExec = strFileName
            Else
                Dim versionComparer As New Lorvivex.Actualizar.LibreriaBase.ClsVersionString
                Dim fvi1 = FileVersionInfo.GetVersionInfo(strFileNameToExec)
                Dim fvi2 = FileVersionInfo.GetVersionInfo(strFileName)
                If versionComparer.MenorQue(fvi1.ProductVersion, fvi2.ProductVersion) Then
                    SimpleLog.Log(String.Format("La versión de {0} ({1}) es mayor que la seleccionada",
                                                strFileName,
                                                fvi2.ProductVersion))
                    strFileNameToExec = strFileName
                End If
            End If
        Next

        ' This is empty only when neither path exists; exiting here leaves Enabled untouched, so
        ' the task stays enabled.
        If String.IsNullOrEmpty(strFileNameToExec) Then
            ' Todo vacío sin encontrar ejecutable posible
            SimpleLog.Log(String.Format("No se ha encontrado ninguna copia de {0} disponible", cteFixit))
            Exit Sub
        End If
        Dim psi As New ProcessStartInfo(strFileNameToExec)
        psi.WindowStyle = ProcessWindowStyle.Hidden

        Dim pr As New Process
        pr.EnableRaisingEvents = True
        pr.StartInfo = psi

        SimpleLog.Log(String.Format("Lanzando el ejecutable {0}", strFileNameToExec))
        Try
            ' Start does not wait for the program to exit.
            pr.Start()
        Catch ex As Exception
            SimpleLog.Log(String.Format("No se ha podido lanzar {0}: {1}", strFileNameToExec, ex.Message))
            ' A failed launch exits before Enabled = False, so the task stays enabled.
            Exit Sub
        Finally
            ' Disposing releases only this Process object; the launched program keeps running.
            pr.Dispose()
        End Try
        ' This is reached only after a successful Start; the Enabled setter does not reschedule
        ' when the value is False.
        Enabled = False
    End Sub
End Class
