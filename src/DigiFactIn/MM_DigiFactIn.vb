Imports System.Reflection
Imports System.Threading
Imports PriviTix.DLLCOM

''' <summary>
''' Clase principal de DigiFactIn
''' </summary>
''' <remarks>Modificada para el uso de Splash con el FormPRINCIPAL</remarks>
Module MM_DigiFactIn
    'Para evitar que se declare de nuevo el Splash Screen
    Dim splashScreen As New FrmSplashScreen
    'Se activa cuando el hilo del Splash Screen ha mostrado su formulario
    Private splashListo As New ManualResetEvent(False)

    <STAThread>
    Public Sub Main()
        Try
            Try 'Compruebo si hay más instancias, en cuyo caso, no me cargo nada
                ' The count includes this process, so any result above one means another copy is
                ' running. A failed check is ignored and startup continues.
                If isOpen() Then
                    MessageBox.Show("DigiFactIn está actualmente en uso, " & vbNewLine & vbNewLine & "Puede comprobarlo en su barra de tareas" & vbNewLine & vbNewLine & "Si no es así, es posible que DigiFactIn se halle ocupado en la realización de alguna tarea.", "Información Lorvivex S.L.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
                    Exit Sub
                End If
            Catch
            End Try

            Dim mutex As New System.Threading.Mutex(True, "DigiFactIn")

            Dim userfact As CUserFact
            Try 'Pongo en marcha el Splash Screen
                ComenzarSplashScreen()
                userfact = New CUserFact
            Catch ex As Exception
                ' Only an exception from the method with this metadata token is reported as a
                ' missing installation. Any other exception goes up to the outer handler.
                If ex.TargetSite.MetadataToken = 100665282 Then 'Comprobamos error 0X08000002 intentando recargar COM
                    MessageBox.Show("Imposible localizar DigiFactIn en el sistema, " & vbNewLine & vbNewLine & "Por favor, revise la instalación DigiFactIn" & vbNewLine & "y vuelva a instalarlo si fuera necesario", "DigiFactIn No Localizado", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                Else
                    Throw ex
                End If
            End Try
            ' Reached only when CUserFact was created. The splash closes before the main panel
            ' opens.
            terminarSplashScreen() 'Terminamos el SplashScreen

            If Not userfact.MostrarFormPanelPrincipal() Then
                If Not String.IsNullOrEmpty(userfact.UltimaExcepcion) Then
                    MsgBox(userfact.UltimaExcepcion, MsgBoxStyle.Critical)
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Function DirectorioConfiguracionUsuario() As String
        Dim dirconf As String = ""
        ' Returns "" if the value is missing and Nothing if the key does not exist.
        dirconf = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\" & My.Resources.C_APPLICATION_NAME_CONFIG, "CONFIGPATH", dirconf)
        Return dirconf
    End Function

    ''' <summary>
    ''' Inicia el SplashScreen
    ''' </summary>
    ''' <returns>Devuelve True si se ha iniciado el splash Screen o False en caso de error</returns>
    Public Function ComenzarSplashScreen() As Boolean

        ' The module-level instance is never Nothing, so any earlier form is closed before the new
        ' thread replaces it.
        If splashScreen IsNot Nothing Then
            terminarSplashScreen() 'Cerramos el Splash Screen si habia algo previo
        End If

        Dim SStr As ThreadStart = New ThreadStart(AddressOf AbrirSplashScreen) 'Genero el thread para el Splash Screen

        Dim hiloSplash As System.Threading.Thread = New System.Threading.Thread(SStr)

        ' As a background thread, it cannot keep the process alive after Main ends.
        hiloSplash.IsBackground = True
        ' Windows Forms needs an STA thread to show a form.
        hiloSplash.SetApartmentState(ApartmentState.STA)
        splashListo.Reset()
        hiloSplash.Start()
        splashListo.WaitOne() 'Esperamos a que el nuevo formulario esté asignado y visible

        Return True


    End Function

    ''' <summary>
    ''' Funcion para iniciar el SplashScreen
    ''' </summary>
    Public Sub AbrirSplashScreen()
        Try
            splashScreen = New FrmSplashScreen
            AddHandler splashScreen.Shown, Sub(sender, e) splashListo.Set()
            ' ShowDialog runs this thread's own message loop and blocks until cerrar closes the
            ' form.
            splashScreen.ShowDialog()
        Catch ex As Exception
            Try
                terminarSplashScreen()
            Catch ex2 As Exception
            End Try
        Finally
            splashListo.Set()
        End Try
    End Sub

    Public Sub terminarSplashScreen()
        If splashScreen IsNot Nothing Then splashScreen.cerrar()
    End Sub

    ''' <summary>
    ''' Comprueba si ya hay instancia abierta de la misma Aplicación
    ''' </summary>
    ''' <returns>Booleano final</returns>
    Private Function isOpen() As Boolean
        Dim currentprocessname As String
        Dim processes() As Process
        currentprocessname = Process.GetCurrentProcess().ProcessName
        processes = Process.GetProcesses()
        Dim connt As Integer
        For Each proceso In processes
            If proceso.ProcessName.Equals(currentprocessname) Then
                connt = connt + 1
            End If
        Next

        If connt > 1 Then
            Return True
        Else
            Return False
        End If
    End Function
End Module
