' Runs startup in a fixed order: writes the configuration file if absent, builds the shared
' MainClass, and returns before any window opens when the named mutexes or the connectivity check
' fail. It then optionally reactivates network drives, sets a fresh UpdatesInfo and removes an
' installed Goocal setup before running the MainUpdater form.
Imports Lorvivex.Actualizar.LibreriaBase.ClsConfigUtl
Imports Lorvivex.Actualizar.LibreriaBase
Imports Lorvivex.Enlace.gestion.Goocal


Module Main

	Public Const mutexNameRequired As String = "lorvivex.updater.required"
	Public Const mutexNameOptional As String = "lorvivex.updater.optional"
	Public Property MainObject As MainClass
	Public Sub Main()

		SimpleLog.Log("Inicializaciones en curso ...")

		QuameTraConfig.ExtractConfToFileIfNotExist()

		Try


			' MainClass reads settings through this module property, so it must be set before
			' CheckConnectivity runs.
			MainObject = New MainClass()

			If Not MainObject.CheckMutexes() Then Exit Sub
			If Not MainObject.CheckConnectivity() Then Exit Sub

			'Reactivar Unidades de red que pudieran se usadas por la configuración. (Config Lorvivex)
			If MainObject.Config.ReactivateDrives.ReactivateNetworkDrives Then
				Try
					MainObject.ReactivateNetworkDrives()
				Catch ex As Exception
					SimpleLog.Log(ex.Message)
					SimpleLog.Log(ex.ToString)
				End Try
			End If

			MainObject.UpdatesInfo = New UpdatesInfo

			AccionesEspecialesPrevias()

		Catch ex As Exception
			' Failures above are only logged; the form below still opens.
			SimpleLog.Log(ex)

		End Try


		SimpleLog.Log("Inicializaciones terminadas. Abriendo formulario ...")


		Application.Run(New MainUpdater)

	End Sub

	Private Sub AccionesEspecialesPrevias()
		Try
			'Desinstalar toda la configuración de Goocal importada a partir de Outlook
			Dim imgr = New EnlaceGestionGoocalMain(
				MainObject.Productos.Enlace)
			If imgr.EstaInstalado Then
				imgr.Desinstalar()
			End If
		Catch ex As Exception
			SimpleLog.Log(ex.Message)
			SimpleLog.Log(ex.ToString)
		End Try
	End Sub


End Module
