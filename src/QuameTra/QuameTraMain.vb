' Supplies fixed product settings to the LibreriaBaseMain overrides: product identifier, uninstall
' key, display name, an empty branch and server path, and flags marking the update as required and
' not download-only.
Imports Lorvivex.Actualizar.LibreriaBase

Public Class QuameTraMain
	Inherits LibreriaBaseMain
	
	Public Sub New()
	End Sub

	Public Overrides ReadOnly Property Branch As String
		Get
			Return String.Empty
		End Get
	End Property

	Public Overrides ReadOnly Property PathDirectorioServidor(updInfo As Lorvivex.Actualizar.LibreriaBase.UpdateInfo) As String
		Get
			' The updInfo argument is ignored, so every call returns the same empty string.
			Return ""
		End Get
	End Property

	Public Overrides ReadOnly Property ProductID As String
		Get
			Return "lorvivex.updater"
		End Get
	End Property

	Public Overrides ReadOnly Property Requerido As Boolean
		Get
			' Constant, so every instance reports the same value.
			Return True
		End Get
	End Property

	Public Overrides ReadOnly Property SoloDescargar As Boolean
		Get
			Return False
		End Get
	End Property

	Public Overrides ReadOnly Property UninstallKey As String
		Get
			Return "QuameTra_is1"
		End Get
	End Property

    Public Overrides ReadOnly Property ProductFriendlyName As String
        Get
            Return "Actualizaciones Lorvivex"
        End Get
    End Property
End Class
