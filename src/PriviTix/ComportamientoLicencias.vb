' Each method records one licensing outcome in the shared EstadoLicencia state, which holds
' whether execution is permitted, whether another attempt should follow, and the attempt counter.
' OperationGranted is the only method that sets PermisoEjecutar to True. PreactivatedKeyRejected
' and Unauthorized are the only ones that ask for a retry, and they leave Intentos unchanged.
' Every other outcome denies execution, stops retrying and resets Intentos to 1.
Option Strict Off
Option Explicit On

Friend Class ComportamientoLicencias


	''' <summary>
	''' Besides granting permission, it resets Intentos to 1, so the next licensing round starts its
	''' count from scratch.
	''' </summary>
	Friend Sub OperationGranted()
		EstadoLicencia.PermisoEjecutar = True
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
	End Sub

	Friend Sub AgentNotFound()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
	End Sub

	Friend Sub CancelledByUser()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
	End Sub

	Friend Sub IOFail()
		EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
    End Sub

	Friend Sub NothingValue()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
	End Sub

	Friend Sub NotImplementedRequest()
		EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
	End Sub

	Friend Sub PreactivatedKeyRejected()
        EstadoLicencia.PermisoEjecutar = False
        ' Intentos is not reset here, so the count carried from earlier attempts continues into
        ' the retry.
        EstadoLicencia.DeboReintentar = True
	End Sub

	Friend Sub ProblemSerializingLicenseFile()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
	End Sub

	Friend Sub ThisFileIsNotForMe()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
	End Sub

	Friend Sub Unauthorized()
        EstadoLicencia.PermisoEjecutar = False
        ' Like PreactivatedKeyRejected, this leaves Intentos at its current value so the retry
        ' count keeps growing.
        EstadoLicencia.DeboReintentar = True
	End Sub

	Friend Sub UnauthorizedAccess()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
	End Sub

	Friend Sub WebOperations()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
	End Sub

	Friend Sub WebserviceTimeOut()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
	End Sub
End Class
