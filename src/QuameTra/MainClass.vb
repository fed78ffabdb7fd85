' Holds the run's configuration, products and update information, and provides the startup checks
' Main calls in turn: taking both named mutexes, retrying connectivity until the update XML
' downloads, and reactivating network drives. The mutexes live in shared fields so they stay
' referenced for the whole process.
Imports System.IO
Imports System.Threading
Imports Lorvivex.Actualizar.LibreriaBase

Public Class MainClass
	Implements IHashUpdateInfo

	Public Property Config As QuameTraConfig
	Public Property Productos As ProductosClass
	Public Property UpdatesInfo As UpdatesInfo Implements IHashUpdateInfo.UpdatesInfo

	' Kept open for the life of the process so the named mutexes stay in place.
	Private Shared mtxRequiredHeld As Mutex
	Private Shared mtxOptionalHeld As Mutex

	Public Sub New()
		Config = QuameTraConfig.LoadOrDefault()
		Productos = New ProductosClass(Me)
		UpdatesInfo = New UpdatesInfo()
	End Sub

	Public Function CheckMutexes() As Boolean
		Try
			SimpleLog.Log("Obteniendo mutexes ...")
			Dim createdNew As Boolean = False

			' With True and an existing name, createdNew is False and ownership is not granted, so
			' WaitOne waits up to 5000 ms; a timeout returns False, while an exception is only
			' logged and the method still returns True.
			Dim mtxRequired As New Mutex(True, mutexNameRequired, createdNew)
			mtxRequiredHeld = mtxRequired
				If Not createdNew Then
					If Not mtxRequired.WaitOne(5000) Then Return False
				End If

			Dim mtxOptional As New Mutex(True, mutexNameOptional, createdNew)
			mtxOptionalHeld = mtxOptional
				If Not createdNew Then
					If Not mtxOptional.WaitOne(5000) Then Return False
				End If

		Catch ex As Exception
			SimpleLog.Log(ex.Message)
			SimpleLog.Log(ex.ToString)
		End Try

		SimpleLog.Log("Mutexes obtenidos")
		Return True
	End Function

	Public Function CheckConnectivity() As Boolean
		Dim intento As Integer = 1
		Dim rnd As New Random()
		Dim conOps As New ConnectivityOperations(MainObject.Config)

		Do
			SimpleLog.Log("Comprobando conexión de red e internet. Intento " & intento & " de " & MainObject.Config.ConnectivityCheck.MaxTries)

			Dim scope As ConnectivityScopeEnum = conOps.Check()
			' An attempt succeeds only when Internet scope is reached and the XML downloads; any
			' other scope counts as a failure.
			If scope = ConnectivityScopeEnum.Internet Then
				If UpdatesInfo.DownloadXml() Then
					Exit Do
				End If
			End If

			intento += 1
			' With MaxTries 3, attempts 1 to 3 run and the third failure returns False with no
			' final wait; a MaxTries of 1 or less allows one attempt.
			If intento > MainObject.Config.ConnectivityCheck.MaxTries Then Return False

			Dim msEspera As Integer = rnd.Next(MainObject.Config.ConnectivityCheck.MinMiliSecondsToWait, MainObject.Config.ConnectivityCheck.MaxMiliSecondsToWait)
			' Because this is integer division, a 7999 ms delay becomes 0 under a debugger.
			If Debugger.IsAttached Then msEspera \= 10000

			Dim horaReintento As DateTime = DateTime.Now.AddMilliseconds(msEspera)
			SimpleLog.Log("Esperando " & (msEspera / 1000) & " segundos. Se volverá a comprobar a las " & horaReintento)
			Thread.Sleep(msEspera)
		Loop

		Return True
	End Function

	Public Sub ReactivateNetworkDrives()
		Dim netUtil As New ClsNetworkUtility()
		Dim cfgUtl As New ClsConfigUtl()
		Dim lstUnidades As New List(Of String)
		Dim carpetaDatos As String = cfgUtl.CarpetaDatos
		Dim carpetaDocUnidos As String

		If Not String.IsNullOrEmpty(carpetaDatos) Then
			Dim unidadDatos As String = Path.GetPathRoot(carpetaDatos)
			' For Z:\Datos the root Z:\ becomes Z:, which is the form passed to IsNetWorkDrive;
			' the list keeps each drive once.
			If unidadDatos.EndsWith("\") Then unidadDatos = unidadDatos.Substring(0, unidadDatos.Length - 1)
			If netUtil.IsNetWorkDrive(unidadDatos) Then
				If Not lstUnidades.Contains(unidadDatos) Then lstUnidades.Add(unidadDatos)
			End If
		End If

		carpetaDocUnidos = cfgUtl.CarpetaRaizDocUnidos
		If Not String.IsNullOrEmpty(carpetaDocUnidos) Then
			Dim unidadDocUnidos As String = Path.GetPathRoot(carpetaDocUnidos)
			If unidadDocUnidos.EndsWith("\") Then unidadDocUnidos = unidadDocUnidos.Substring(0, unidadDocUnidos.Length - 1)
			If netUtil.IsNetWorkDrive(unidadDocUnidos) Then
				If Not lstUnidades.Contains(unidadDocUnidos) Then lstUnidades.Add(unidadDocUnidos)
			End If
		End If

		If lstUnidades.Count > 0 Then
			' Retry settings are reloaded from the configuration rather than taken from Config.
			Dim cfg As QuameTraConfig = QuameTraConfig.LoadOrDefault()
			netUtil.ReactivateDrives(lstUnidades, cfg.ReactivateDrives.MaxTries, cfg.ReactivateDrives.MilisecondsToWaitBetweenTries)
		End If
	End Sub

End Class
