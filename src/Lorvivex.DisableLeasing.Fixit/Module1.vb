' Sets the DisableLeasing DWORD under the lanmanserver parameters key to 1 on Windows 10. Main
' checks the OS, then DesactivarLeasing reads the value through a read-only key and stops if it is
' already 1 or the key is missing. When a write is needed but the process is not elevated, the
' program restarts itself with the runas verb and exits, and the new process repeats every check
' before writing.
Imports System.Reflection
Imports System.Security.Principal
Imports Microsoft.Win32

Module Module1

    Private Const SubKeyName As String = "SYSTEM\CurrentControlSet\Services\lanmanserver\parameters"
    Private Const ValueName As String = "DisableLeasing"

    Sub Main()

        ' Comprobaciones previas

        SimpleLog.Log("Verificando el sistema operativo ...", False)

        Dim so As New ClsSistemaOperativo
        Dim osInfo As ClsInfoSO = so.GetOperatingSystemType

        ' A Nothing result does not stop the run; only a recognised OS other than Win10 exits
        ' here.
        If osInfo IsNot Nothing AndAlso osInfo.Id <> TipoSOenum.Win10 Then
            SimpleLog.Log($"El sistema operativo {osInfo.Descripcion} no se ve afectado. Los cambios sólo se aplican a Windows 10.", False)
            Return
        End If

        DesactivarLeasing()

    End Sub

    ''' <summary>
    ''' The registry part of Main, run once the system check has passed.
    ''' </summary>
    Friend Sub DesactivarLeasing()

        SimpleLog.Log($"Abriendo clave en sólo lectura {SubKeyName} ...", False)

        Using key As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(SubKeyName)

            If key Is Nothing Then
                SimpleLog.Log($"La clave {SubKeyName} no existe en el registro. Saliendo.", False)
                Return
            End If

            ' Set only when the value must be written: either it is missing or it holds anything
            ' other than 1.
            Dim result As Boolean = False

            SimpleLog.Log($"Consultando el valor de la entrada {ValueName}", False)

            Dim o = key.GetValue(ValueName)

            If o Is Nothing Then
                SimpleLog.Log($"La entrada {SubKeyName}\{ValueName} no existe. Se creará con valor 1.", False)
                result = True
            Else
                ' CType converts the stored object to UInt32; a value that cannot be converted
                ' throws here.
                Dim tvalue As UInt32 = CType(o, UInt32)

                If tvalue = 1 Then
                    SimpleLog.Log($"La entrada {SubKeyName}\{ValueName} ya tiene el valor 1. No se requieren cambios.", False)
                Else
                    SimpleLog.Log($"La entrada {SubKeyName}\{ValueName} tiene el valor 0. Se modificará su valor a 1.", False)
                    result = True
                End If
            End If

            If result = False Then
                SimpleLog.Log("Saliendo ...", False)
                Return
            End If

            key.Close()

        End Using

        ' Elevation is checked only after deciding that a write is needed, so runs that change
        ' nothing never prompt.
        If ElevatedPrivileges() Then
            SimpleLog.Log($"El proceso actual {CurrentExePath()} se está ejecutando CON privilegios de administrador. NO se requiere elevación de privilegios.", False)
        Else
            SimpleLog.Log($"El proceso actual {CurrentExePath()} se está ejecutando SIN privilegios de administrador. SÍ se requiere elevación de privilegios.", False)
            Try
                RelaunchWithPrivileges()
            Catch ex As Exception
                SimpleLog.Log($"{ex.Message}", False)
            End Try
            ' The non-elevated run always ends here, whether or not the relaunch started; the
            ' elevated copy does the write.
            Return
        End If

        SimpleLog.Log($"Abriendo clave en modo escritura {SubKeyName}", False)

        ' True requests write access; SetValue stores 1 as a DWORD, creating the entry when it is
        ' absent.
        Using key As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(SubKeyName, True)
            SimpleLog.Log($"Modificando entrada {SubKeyName}\{ValueName} para asignar el valor 1 ...", False)
            key.SetValue(ValueName, 1, RegistryValueKind.DWord)
            key.Close()
        End Using

        SimpleLog.Log("Saliendo ...", False)

    End Sub

    Private Function CurrentExePath() As String
        CurrentExePath = Assembly.GetExecutingAssembly.Location
    End Function

    Private Sub RelaunchWithPrivileges()

        ' The runas verb asks Windows to start the executable elevated; refusing the prompt makes
        ' Start throw, which the caller catches and logs.
        Dim info As New ProcessStartInfo(CurrentExePath())
        info.Verb = "runas"

        Dim prc As New Process
        prc.EnableRaisingEvents = True
        prc.StartInfo = info

        SimpleLog.Log($"Lanzando el ejecutable {CurrentExePath()} con el argumento runas para la elevación de privilegios ...", False)

        prc.Start()
    End Sub

    ''' <summary>
    ''' Determine whether the current user has elevated rights.
    ''' </summary>
    Private Function ElevatedPrivileges() As Boolean
        ' Under UAC an administrator's non-elevated process has a filtered token, so this returns
        ' False until the process is elevated.
        Dim wp As WindowsPrincipal = New WindowsPrincipal(WindowsIdentity.GetCurrent)
        Return wp.IsInRole(WindowsBuiltInRole.Administrator)
    End Function

End Module
