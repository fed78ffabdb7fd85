' Builds the configuration object: the constructor calls Cargar, then makes sure each XML file the
' program relies on (providers, operating accounts, VAT types, document types, data types) has a
' usable path. It creates a default file, splits a section out of an extended configuration, or
' asks the user through FrmNoConfiguracion what to do about a recorded path. The shared flag
' M_Global.SalirDeDigiFactIn is read after Cargar and is set here when the user chooses to close,
' and every such branch returns at once. After the XML files it picks the active VAT table, fills
' in template and image folders, creates the updater, and saves only when one of these steps
' changed something.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Xml
Imports System.IO
Imports System.Text
Imports System.Management
Imports System.Net.NetworkInformation
Imports PriviTix.TWAIN
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports PriviTix.Agent32.DatosAgent
Imports PriviTix.Agent32
Imports GartaRia
Imports System.Web.Services
Imports System.ServiceModel
Imports System.ServiceModel.Activation
Imports System.Web.Services.Protocols
Imports Newtonsoft.Json
Imports System.ServiceModel.Description
Imports DalteRix
Imports ObneRel
Imports PriviTix.DigiFactInCrypt
Imports System.Security.Cryptography
Imports Newtonsoft.Json.Serialization
Imports RestSharp
Imports BelraFen
Imports DigiFactIn.DatosAInterpretar
Imports System.Xaml
Imports System.Text.Json
Imports System.Text.Json.Serialization
Namespace DLLCOM
Partial Public Class CConfiguracion

	''' <summary>
	''' User-facing messages held in a fixed order of twelve entries, the first being the success
	''' text; reordering them changes which message any index selects.
	''' </summary>
	Private Excepciones() As String = {"Éxito", "Acción cancelada por el usuario", _
		 "El archivo introducido no es un archivo de configuración correcto", _
		 "El archivo introducido no existe", "El directorio introducido no existe, o no se encuentra disponible", _
		 "Ninguna de las rutas aportadas parecen disponibles", "La ruta del certificado no existe", "No hay nuevas actualizaciones", _
		 "No se ha podido cambiar el período de espera para comprobar si hay nueva versión", "El certificado introducido no es válido para la firma con DigiFactIn", _
		 "Su archivo de Licencia no permite actualizaciones", "Caducó su fecha de actualizaciones"}

	''' <summary>
	''' These options are plain Integer or String fields with the starting values written here,
	''' which are the values in effect before Cargar runs in the constructor.
	''' </summary>
	Private m_TipoGestion As Integer = 0
	Private m_utilizarADF As Integer = 1
	Private m_APartirDE As Integer = 1
	Private m_NoMostrarForm As Integer = 0
	Private m_ExportarTXT As Integer = 0
	Private m_ExportarXML As Integer = 0
	Private m_ExportarFacturaE As Integer = 0
	Private m_ExportarCSV As Integer = 0
	Private m_certificado As String = ""
	Private m_DocDigitizer As Integer = 0
	Private m_MostrarDriverTwain As Integer = 1
	Private m_OmitirTIFF As Integer = 0
	Private m_MostarInfo As Integer = 1
	Private m_SelladoTiempo As Integer = 1
	Private m_OCRInteligente As Integer = 0
	Private m_AutoCorregir As Integer = 0
	Private m_ActualizacionAutomatica As Integer = 1
	Private m_AutoDetectarProveedores As Integer = 0
	Private m_MostrarSiempreAutoProv As Integer = 0
	Private m_DirConfigAutoProveedores As String = "" 'Ruta del archivo de Configuración de los proveedores no detectados a través de otros datos
	Private m_LeerImporte As Integer = 0 '0:Leer, si no se encuentra la leera desde el proveedor, 1:No leerla.
	'Datos para la configuracion de la forma de los menús, etc
	Private m_MostrarPorNombre As Integer = 1 '0 por Nif, 1 por Nombre
	Private m_ExtenderPlugins As Integer = 0
	Private m_EjecutarPluginsAlRegistrar As Integer = 1
	Private m_OrdenZonasNoContablesContables As Integer = 1
	Private m_Icono As String = "DigiFactin1.ico"
	Private m_NombrePrograma As String = "DigiFactIn"
	Private m_ColorDeFondo As String = "#F1EFE2"
	''' <summary>
	''' Field initialisers run before the constructor body, so ObtenerVersion is called before
	''' Cargar and before the constructor's first log entry.
	''' </summary>
	Private m_Version As String = ObtenerVersion()
	Private m_AdvertenciasOCR As Integer = 0
	Private m_PaginaSeparadora As Integer = 0
	Private m_RecargarBusqueda As Integer = 1

	'Modificaciones de las 7.1.2
	Private m_SeleccionarCertificadoAlEscanear As Integer = 0

	'Modificaciones para la 7.1.4
	Friend PermisoLicenciaActualizar As Integer = 0

	'Modificaciones para la 7.1.1
	Private m_SeparacionPorCodigoDeBarras As Integer = 0
	Private m_PosicioncodigoBarras As String = String.Empty
	Private m_TipoEsperadoCodigoBarras As String = String.Empty

	'Modificación 7.3.12
	Private m_tipoCompresionTif As Integer = 0

	'Modificaciones 7.3.18
	Private m_MascaraBusquedaCodeBar As String = ""

	'Modificaciones 5.3.23
	Private m_GestionPeriodosCerrados As Integer = 0  '0 No, 1 Si
	Private m_FacturasONotas As Integer = 1  '0 Notas 1 Facturas
	Private m_CopiarOMover As Integer = 0 '1 copiar 0 mover
	Private m_ControlDuplicados As Integer = 0 ' permisos para cambiar los registros ya digitalizados
	Private m_NoMostrarAviso90 As Integer = 0
	Private m_NoMostrarAviso95 As Integer = 0
	Private m_MostrarAvisoCadaDia As String = ""

	'modificaciones version 4.1
	Private _MostrarCuadroZoomDatos As Boolean = True
	''' <summary>
	''' Both OCR service flags start False and their key and endpoint strings start empty, so a new
	''' instance has neither service enabled in these fields.
	''' </summary>
	Private _utilizarOCRcognitivo As Boolean = False
	Private _ocrCognitivoKey As String = String.Empty
	Private _ocrCognitivoExtremo As String = String.Empty
	Private _utilizarOCRFormRecognizer As Boolean = False
	Private _OCRFormRecognizerKey As String = String.Empty
	Private _OCRFormRecognizerExtremo As String = String.Empty
	Private _GetConceptosOCRFormRecognizer As Boolean = False
	Private m_contadorseparador As Integer = 0
	'Modificación 8.1.5
	Private _uSarTwain32 As Integer = 0

	''' <summary>
	''' Runs the whole start-up sequence; the Finally below disposes the registration object on
	''' every exit from the Try, including the early Returns.
	''' </summary>
	Public Sub New
		QuararelLog.LogServidor("Entro a la configuracion")
		' Obtained before the Try so the Finally can dispose it whatever happens afterwards; if
		' Registrar itself throws, the Finally is never entered.
		Dim reg As DalteRix.CRegFuncion = M_Global.Registrar("CConfiguracion", "Constructor", 1, "Comienza la carga de la configuración de DigiFactIn", _
		1, 265)
		Try


			' Becomes True whenever a default path or file is filled in or the user picks another
			' source; only then is GuardarCambios called at the end.
			Dim lCambiosRealizados As Boolean

			' Cargar runs before every check below, and those checks only fill in values that are
			' still Nothing or empty after it.
			Cargar()
			' Returning here skips all path defaults, the updater and the save; reg is still
			' disposed by the Finally.
			If M_Global.SalirDeDigiFactIn Then
				Return
			End If
			' Any exception inside this block is logged. Execution then continues with the
			' document folders, the updater and the save.
			Try
				'Verificar la existencia del directorio de configuración de los proveedore 
				If Not String.IsNullOrEmpty(DirConfigAutoProveedores) AndAlso Directory.Exists(DirConfigAutoProveedores) Then
					'Configuración existente
				Else
					' When no existing auto-detection folder is configured, the default is an
					' AutoDetectarProveedores folder inside the user configuration directory,
					' created only if missing.
					If Not Directory.Exists(Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario(), "AutoDetectarProveedores")) Then
						M_Arrays.CreaRuta(Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario(), "AutoDetectarProveedores"))
					End If
					CambiarDirConfigAutoProveedores(Path.Combine(M_Utilidades.DirectorioConfiguracionUsuario(), "AutoDetectarProveedores"))
					lCambiosRealizados = True
				End If

				' Three cases: with an extended configuration, its PROVEEDORES section is split
				' into its own file beside it. With no recorded real path, the default
				' proveedores.xml in the XML configuration directory is used. Otherwise, the user
				' decides what to do about the path held in m_proveedores_real.
				If XMLConfigProveedores Is Nothing Then
					Dim docProveedores As New XmlDocument
					If Not ConfiguracionExtendida Is Nothing Then
						Dim docAuxConfig As New XmlDocument
						' The extended configuration is read from disk again for each section that
						' needs it; a missing or malformed file throws here and the outer Catch
						' logs it, leaving every later section in that block unresolved.
						docAuxConfig.Load(ConfiguracionExtendida)
						If Not docAuxConfig.DocumentElement("PROVEEDORES") Is Nothing Then
							' OuterXml includes the section element itself, so the saved file has
							' PROVEEDORES as its document element, the same shape as the empty
							' default.
							docProveedores.LoadXml(docAuxConfig.DocumentElement("PROVEEDORES").OuterXml)
						Else
							docProveedores.LoadXml("<PROVEEDORES/>")
						End If

						' The split file is written next to the extended configuration and becomes
						' the providers source; XmlDocument.Save overwrites any file of that name.
						docProveedores.Save(Path.Combine(Path.GetDirectoryName(ConfiguracionExtendida), "proveedores.xml"))
						m_XMLConfigProveedores = Path.Combine(Path.GetDirectoryName(ConfiguracionExtendida), "proveedores.xml")
					Else
						If String.IsNullOrEmpty(m_proveedores_real) Then
							Dim ArchivoProveedores As String = Path.Combine(M_Utilidades.DirectorioXMLConfiguracion(), "proveedores.xml")
							Dim ArchivoProveedoresTotal As String = Path.Combine(M_Utilidades.DirectorioXMLConfiguracion(), "proveedores.xml")
							' An existing file is kept untouched; only a missing one is created
							' with an empty PROVEEDORES root.
							If Not File.Exists(ArchivoProveedores) Then
								docProveedores.LoadXml("<PROVEEDORES/>")
								docProveedores.Save(ArchivoProveedores)
							End If
							m_XMLConfigProveedores = ArchivoProveedores
						Else
							Dim FrmNoCon As FrmNoConfiguracion
							' The second constructor argument is True only when even the root of
							' the recorded path is absent, e.g. no X:\ drive for
							' X:\conf\proveedores.xml; an existing root or an existing folder
							' gives False.
							If Not Directory.Exists(Path.GetDirectoryName(m_proveedores_real)) Then
								If Not Directory.Exists(Path.GetPathRoot(m_proveedores_real)) Then
									FrmNoCon = New FrmNoConfiguracion(m_proveedores_real, True, FrmNoConfiguracion.ETipo.Proveedor)
								Else
									FrmNoCon = New FrmNoConfiguracion(m_proveedores_real, False, FrmNoConfiguracion.ETipo.Proveedor)
								End If
							Else
								FrmNoCon = New FrmNoConfiguracion(m_proveedores_real, False, FrmNoConfiguracion.ETipo.Proveedor)
							End If

							' Any dialog result other than OK ends start-up exactly as choosing to
							' close does.
							If FrmNoCon.ShowDialog = Windows.Forms.DialogResult.OK Then
								If FrmNoCon.rbCerrarDigiFactIn.Checked Then
									M_Global.SalirDeDigiFactIn = True
									Return
								ElseIf FrmNoCon.rbContinuarConDigiFactIn.Checked Then
									m_proveedores_real = ""
									m_XMLConfigProveedores = FrmNoCon.txtNuevaRuta.Text
								ElseIf FrmNoCon.rbContinuarRecuperar.Checked Then
									' Deletion errors are ignored so the last backup is restored
									' to the recorded path whether or not the old file could be
									' removed.
									Try
										File.Delete(m_proveedores_real)
									Catch
									End Try
									BackupManager.RestaurarUltimaCopia(ControlCopiasSeguridad.TipoCopiaSeguridad.PROVEEDORES, m_proveedores_real)
									m_XMLConfigProveedores = m_proveedores_real
									m_proveedores_real = ""
								ElseIf FrmNoCon.rbContinuarNoGuardar.Checked Then
									' Without an existing backup an empty one is created first, so
									' there is always a backup path to point at; the providers
									' source then becomes that copy instead of the recorded file.
									If Not BackupManager.ExisteBackUp(ControlCopiasSeguridad.TipoCopiaSeguridad.PROVEEDORES) Then
										BackupManager.CrearBackUpVacio(ControlCopiasSeguridad.TipoCopiaSeguridad.PROVEEDORES)
									End If
									m_XMLConfigProveedores = BackupManager.RutaUltimaCopiaSeguridad(ControlCopiasSeguridad.TipoCopiaSeguridad.PROVEEDORES)
								End If
							Else
								M_Global.SalirDeDigiFactIn = True
								Return
							End If
						End If
					End If
					' Set for every resolution path, including a dialog choice that merely points
					' at an existing file.
					lCambiosRealizados = True
				End If

				' Same three-way resolution and dialog choices as the providers file, using the
				' CUENTASEXPLOTACION section, cuentasexplotacion.xml and the CUENTAS_EXPLOTACION
				' backup type.
				If XMLConfigCuentasExplotacion Is Nothing Then
					Dim docCuentas As New XmlDocument
					If Not ConfiguracionExtendida Is Nothing Then
						Dim docAuxConfig As New XmlDocument
						docAuxConfig.Load(ConfiguracionExtendida)
						If Not docAuxConfig.DocumentElement("CUENTASEXPLOTACION") Is Nothing Then
							docCuentas.LoadXml(docAuxConfig.DocumentElement("CUENTASEXPLOTACION").OuterXml)
						Else
							docCuentas.LoadXml("<CUENTASEXPLOTACION/>")
						End If

						docCuentas.Save(Path.Combine(Path.GetDirectoryName(ConfiguracionExtendida), "cuentasexplotacion.xml"))
						m_XMLConfigCuentasExplotacion = Path.Combine(Path.GetDirectoryName(ConfiguracionExtendida), "cuentasexplotacion.xml")
					Else
						If String.IsNullOrEmpty(m_cuentas_real) Then
							Dim ArchivoCuentas As String = Path.Combine(M_Utilidades.DirectorioXMLConfiguracion(), "cuentasexplotacion.xml")
							If Not File.Exists(ArchivoCuentas) Then
								docCuentas.LoadXml("<CUENTASEXPLOTACION/>")
								docCuentas.Save(ArchivoCuentas)
							End If
							m_XMLConfigCuentasExplotacion = ArchivoCuentas
						Else
							Dim FrmNoCon As FrmNoConfiguracion
							If Not Directory.Exists(Path.GetDirectoryName(m_cuentas_real)) Then
								If Not Directory.Exists(Path.GetPathRoot(m_cuentas_real)) Then
									FrmNoCon = New FrmNoConfiguracion(m_cuentas_real, True, FrmNoConfiguracion.ETipo.CuentaExplotacion)
								Else
									FrmNoCon = New FrmNoConfiguracion(m_cuentas_real, False, FrmNoConfiguracion.ETipo.CuentaExplotacion)
								End If
							Else
								FrmNoCon = New FrmNoConfiguracion(m_cuentas_real, False, FrmNoConfiguracion.ETipo.CuentaExplotacion)
							End If
							If FrmNoCon.ShowDialog = Windows.Forms.DialogResult.OK Then
								If FrmNoCon.rbCerrarDigiFactIn.Checked Then
									M_Global.SalirDeDigiFactIn = True
									Return
								ElseIf FrmNoCon.rbContinuarConDigiFactIn.Checked Then
									m_cuentas_real = ""
									m_XMLConfigCuentasExplotacion = FrmNoCon.txtNuevaRuta.Text
								ElseIf FrmNoCon.rbContinuarRecuperar.Checked Then
									Try
										File.Delete(m_cuentas_real)
									Catch
									End Try
									BackupManager.RestaurarUltimaCopia(ControlCopiasSeguridad.TipoCopiaSeguridad.CUENTAS_EXPLOTACION, m_cuentas_real)
									m_XMLConfigCuentasExplotacion = m_cuentas_real
									m_cuentas_real = ""
								ElseIf FrmNoCon.rbContinuarNoGuardar.Checked Then
									If Not BackupManager.ExisteBackUp(ControlCopiasSeguridad.TipoCopiaSeguridad.CUENTAS_EXPLOTACION) Then
										BackupManager.CrearBackUpVacio(ControlCopiasSeguridad.TipoCopiaSeguridad.CUENTAS_EXPLOTACION)
									End If
									m_XMLConfigCuentasExplotacion = BackupManager.RutaUltimaCopiaSeguridad(ControlCopiasSeguridad.TipoCopiaSeguridad.CUENTAS_EXPLOTACION)
								End If
							Else
								M_Global.SalirDeDigiFactIn = True
								Return
							End If
						End If
					End If
					lCambiosRealizados = True
				End If

				' VAT types differ from the other sections: the content always comes from the
				' embedded tiposiva resource, even with an extended configuration, and failures
				' are caught and logged here so the document-type and data-type steps still run.
				If XMLConfigImpuestos Is Nothing Then
					Try

						Dim docImpuestos As New XmlDocument
						Dim nodoinicio As String = Encoding.UTF8.GetString(My.Resources.Resources.tiposiva).Trim
						docImpuestos.LoadXml(nodoinicio)

						If Not ConfiguracionExtendida Is Nothing Then
							' With an extended configuration the embedded table is written beside
							' it whenever the VAT path is unset, replacing any file already there.
							docImpuestos.Save(Path.Combine(Path.GetDirectoryName(ConfiguracionExtendida), "tiposiva.xml"))
							m_XMLConfigImpuestos = Path.Combine(Path.GetDirectoryName(ConfiguracionExtendida), "tiposiva.xml")
						Else
							If String.IsNullOrEmpty(m_impuestos_real) Then
								Dim ArchivoImpuestos As String = Path.Combine(M_Utilidades.DirectorioXMLConfiguracion(), "tiposiva.xml")
								' Here, unlike the extended case, a file already present is kept
								' in preference to the embedded table.
								If Not File.Exists(ArchivoImpuestos) Then docImpuestos.Save(ArchivoImpuestos)
								m_XMLConfigImpuestos = ArchivoImpuestos
							Else
								Dim FrmNoCon As FrmNoConfiguracion
								If Not Directory.Exists(Path.GetDirectoryName(m_impuestos_real)) Then
									If Not Directory.Exists(Path.GetPathRoot(m_impuestos_real)) Then
										FrmNoCon = New FrmNoConfiguracion(m_impuestos_real, True, FrmNoConfiguracion.ETipo.Impuestos)
									Else
										FrmNoCon = New FrmNoConfiguracion(m_impuestos_real, False, FrmNoConfiguracion.ETipo.Impuestos)
									End If
								Else
									FrmNoCon = New FrmNoConfiguracion(m_impuestos_real, False, FrmNoConfiguracion.ETipo.Impuestos)
								End If

								If FrmNoCon.ShowDialog = Windows.Forms.DialogResult.OK Then
									If FrmNoCon.rbCerrarDigiFactIn.Checked Then
										M_Global.SalirDeDigiFactIn = True
										Return
									ElseIf FrmNoCon.rbContinuarConDigiFactIn.Checked Then
										m_impuestos_real = ""
										m_XMLConfigImpuestos = FrmNoCon.txtNuevaRuta.Text
									ElseIf FrmNoCon.rbContinuarRecuperar.Checked Then
										Try
											File.Delete(m_impuestos_real)
										Catch
										End Try
										BackupManager.RestaurarUltimaCopia(ControlCopiasSeguridad.TipoCopiaSeguridad.IMPUESTOS, m_impuestos_real)
										m_XMLConfigImpuestos = m_impuestos_real
										m_impuestos_real = ""
									ElseIf FrmNoCon.rbContinuarNoGuardar.Checked Then
										If Not BackupManager.ExisteBackUp(ControlCopiasSeguridad.TipoCopiaSeguridad.IMPUESTOS) Then
											' Unlike the other sections, a missing backup is
											' seeded with the embedded VAT table rather than an
											' empty document.
											BackupManager.CrearBackUpConDatos(ControlCopiasSeguridad.TipoCopiaSeguridad.IMPUESTOS, docImpuestos)
										End If
										m_XMLConfigImpuestos = BackupManager.RutaUltimaCopiaSeguridad(ControlCopiasSeguridad.TipoCopiaSeguridad.IMPUESTOS)
									End If
								Else
									M_Global.SalirDeDigiFactIn = True
									Return
								End If
							End If
						End If
					Catch ex As Exception
						M_Global.Log(ex)
					End Try
					' Set even after the Catch above has logged a failure, so GuardarCambios still
					' runs later even if the VAT step stopped part way.
					lCambiosRealizados = True
				End If

				' Checked on the field rather than a property; the built-in tiposdocumentos
				' resource supplies the default content instead of an empty root.
				If m_XMLConfigTiposDocumentos Is Nothing Then
					Dim docTiposDocumentos As New XmlDocument
					If Not ConfiguracionExtendida Is Nothing Then
						Dim docAuxConfig As New XmlDocument
						docAuxConfig.Load(ConfiguracionExtendida)
						If Not docAuxConfig.DocumentElement("TIPOSDOCUMENTOS") Is Nothing Then
							docTiposDocumentos.LoadXml(docAuxConfig.DocumentElement("TIPOSDOCUMENTOS").OuterXml)
						Else
							' The built-in types are the default both when the extended
							' configuration lacks the section and when no file exists yet.
							docTiposDocumentos.LoadXml(Encoding.UTF8.GetString(My.Resources.tiposdocumentos).Trim)

						End If

						docTiposDocumentos.Save(Path.Combine(Path.GetDirectoryName(ConfiguracionExtendida), "tiposdocumentos.xml"))
						m_XMLConfigTiposDocumentos = Path.Combine(Path.GetDirectoryName(ConfiguracionExtendida), "tiposdocumentos.xml")
					Else
						If String.IsNullOrEmpty(m_tiposdocumentos_real) Then
							Dim ArchivoTiposDocumentos As String = Path.Combine(M_Utilidades.DirectorioXMLConfiguracion(), "tiposdocumentos.xml")
							If Not File.Exists(ArchivoTiposDocumentos) Then
								docTiposDocumentos.LoadXml(Encoding.UTF8.GetString(My.Resources.tiposdocumentos).Trim)
								docTiposDocumentos.Save(ArchivoTiposDocumentos)
							End If
							m_XMLConfigTiposDocumentos = ArchivoTiposDocumentos
						Else
							Dim FrmNoCon As FrmNoConfiguracion
							If Not Directory.Exists(Path.GetDirectoryName(m_tiposdocumentos_real)) Then
								If Not Directory.Exists(Path.GetPathRoot(m_tiposdocumentos_real)) Then
									FrmNoCon = New FrmNoConfiguracion(m_tiposdocumentos_real, True, FrmNoConfiguracion.ETipo.TiposDocumentos)
								Else
									FrmNoCon = New FrmNoConfiguracion(m_tiposdocumentos_real, False, FrmNoConfiguracion.ETipo.TiposDocumentos)
								End If
							Else
								FrmNoCon = New FrmNoConfiguracion(m_tiposdocumentos_real, False, FrmNoConfiguracion.ETipo.TiposDocumentos)
							End If
							If FrmNoCon.ShowDialog = Windows.Forms.DialogResult.OK Then
								If FrmNoCon.rbCerrarDigiFactIn.Checked Then
									M_Global.SalirDeDigiFactIn = True
									Return
								ElseIf FrmNoCon.rbContinuarConDigiFactIn.Checked Then
									m_tiposdocumentos_real = ""
									m_XMLConfigTiposDocumentos = FrmNoCon.txtNuevaRuta.Text
								ElseIf FrmNoCon.rbContinuarRecuperar.Checked Then
									Try
										File.Delete(m_tiposdocumentos_real)
									Catch
									End Try
									BackupManager.RestaurarUltimaCopia(ControlCopiasSeguridad.TipoCopiaSeguridad.TIPOS_DOCUMENTOS, m_tiposdocumentos_real)
									m_XMLConfigTiposDocumentos = m_tiposdocumentos_real
									m_tiposdocumentos_real = ""
								ElseIf FrmNoCon.rbContinuarNoGuardar.Checked Then
									If Not BackupManager.ExisteBackUp(ControlCopiasSeguridad.TipoCopiaSeguridad.TIPOS_DOCUMENTOS) Then
										BackupManager.CrearBackUpVacio(ControlCopiasSeguridad.TipoCopiaSeguridad.TIPOS_DOCUMENTOS)
									End If
									m_XMLConfigTiposDocumentos = BackupManager.RutaUltimaCopiaSeguridad(ControlCopiasSeguridad.TipoCopiaSeguridad.TIPOS_DOCUMENTOS)
								End If
							Else
								M_Global.SalirDeDigiFactIn = True
								Return
							End If
						End If
					End If
					lCambiosRealizados = True
				End If

				' Data types have no extended-configuration branch: either the default
				' tiposdatos.xml, created with an empty TIPOSTIPODATOS root when missing, or the
				' dialog for the recorded path.
				If m_XMLConfigTiposDatos Is Nothing Then
					If String.IsNullOrEmpty(m_tiposdatos_real) Then
						Dim ArchivoTiposDatos As String = Path.Combine(M_Utilidades.DirectorioXMLConfiguracion(), "tiposdatos.xml")
						If Not File.Exists(ArchivoTiposDatos) Then
							Dim docTiposDatos As New XmlDocument
							docTiposDatos.LoadXml("<TIPOSTIPODATOS/>")
							docTiposDatos.Save(ArchivoTiposDatos)
						End If
						m_XMLConfigTiposDatos = ArchivoTiposDatos
					Else
						Dim FrmNoCon As FrmNoConfiguracion
						If Not Directory.Exists(Path.GetDirectoryName(m_tiposdatos_real)) Then
							If Not Directory.Exists(Path.GetPathRoot(m_tiposdatos_real)) Then
								FrmNoCon = New FrmNoConfiguracion(m_tiposdatos_real, True, FrmNoConfiguracion.ETipo.TiposDatos)
							Else
								FrmNoCon = New FrmNoConfiguracion(m_tiposdatos_real, False, FrmNoConfiguracion.ETipo.TiposDatos)
							End If
						Else
							FrmNoCon = New FrmNoConfiguracion(m_tiposdatos_real, False, FrmNoConfiguracion.ETipo.TiposDatos)
						End If
						If FrmNoCon.ShowDialog = Windows.Forms.DialogResult.OK Then
							If FrmNoCon.rbCerrarDigiFactIn.Checked Then
								M_Global.SalirDeDigiFactIn = True
								Return
							ElseIf FrmNoCon.rbContinuarConDigiFactIn.Checked Then
								m_tiposdatos_real = ""
								m_XMLConfigTiposDatos = FrmNoCon.txtNuevaRuta.Text
							ElseIf FrmNoCon.rbContinuarRecuperar.Checked Then
								Try
									File.Delete(m_tiposdatos_real)
								Catch
								End Try
								BackupManager.RestaurarUltimaCopia(ControlCopiasSeguridad.TipoCopiaSeguridad.TIPOS_DATOS, m_tiposdatos_real)
								m_XMLConfigTiposDatos = m_tiposdatos_real
								m_tiposdatos_real = ""
							ElseIf FrmNoCon.rbContinuarNoGuardar.Checked Then
								If Not BackupManager.ExisteBackUp(ControlCopiasSeguridad.TipoCopiaSeguridad.TIPOS_DATOS) Then
									BackupManager.CrearBackUpVacio(ControlCopiasSeguridad.TipoCopiaSeguridad.TIPOS_DATOS)
								End If
								m_XMLConfigTiposDatos = BackupManager.RutaUltimaCopiaSeguridad(ControlCopiasSeguridad.TipoCopiaSeguridad.TIPOS_DATOS)
							End If
						Else
							M_Global.SalirDeDigiFactIn = True
							Return
						End If
					End If
					lCambiosRealizados = True
				End If

				' Chooses the active VAT table from the file resolved above; an exception is
				' logged and leaves m_TiposIVA as it was.
				Try
					Dim docAux As New XmlDocument
					If M_Global.CargarXML(docAux, XMLConfigImpuestos, "archivo de configuración de tipos de IVA") Then
						Dim _nodoImpuestos As XmlNode
						' With no stored selection the first TIPOSIVA element is used, and its
						' seleccion attribute becomes the stored selection.
						If String.IsNullOrEmpty(SeleccionTipoImpuestos) Then
							_nodoImpuestos = docAux.DocumentElement("TIPOSIVA")
							SeleccionTipoImpuestos = _nodoImpuestos.Attributes("seleccion").Value
						Else
							' A stored selection matching no TIPOSIVA seleccion attribute falls
							' back to the first table: a stored "B" with tables "A" and "C" yields
							' table "A", and SeleccionTipoImpuestos becomes "A".
							_nodoImpuestos = docAux.DocumentElement.SelectSingleNode("TIPOSIVA[@seleccion=""" & SeleccionTipoImpuestos & """]")
							If _nodoImpuestos Is Nothing Then
								_nodoImpuestos = docAux.DocumentElement("TIPOSIVA")
								SeleccionTipoImpuestos = _nodoImpuestos.Attributes("seleccion").Value
							End If
						End If
						' Reloading docAux from the chosen node makes that TIPOSIVA element the
						' document root passed to ColTiposIVA, leaving the other tables out.
						docAux.LoadXml(_nodoImpuestos.OuterXml)
						m_TiposIVA = New ColTiposIVA(docAux)
					Else
						' When CargarXML reports failure, no VAT collection is available
						' afterwards.
						m_TiposIVA = Nothing
					End If
				Catch ex As Exception
					M_Global.Log(ex)
				End Try

				' Both template paths default to a Plantillas folder beside the user configuration
				' directory, because GetDirectoryName takes its parent: for C:\Cfg\Usuario (no
				' trailing separator) that is C:\Cfg\Plantillas.
				If String.IsNullOrEmpty(RutasPlantillas) Then
					m_RutasPlantillas = M_Arrays.CreaRuta(Path.Combine(Path.GetDirectoryName(M_Utilidades.DirectorioConfiguracionUsuario()), "Plantillas"))
					lCambiosRealizados = True
				End If

				If String.IsNullOrEmpty(RutaGuardarPlantillas) Then
					m_RutaGuardarPlantillas = M_Arrays.CreaRuta(Path.Combine(Path.GetDirectoryName(M_Utilidades.DirectorioConfiguracionUsuario()), "Plantillas"))
					lCambiosRealizados = True
				End If


			Catch ex As Exception
				M_Global.Log(ex)
			End Try


			' The image folders sit outside the inner Try, so an exception here leaves the
			' constructor once the Finally has run. Each defaults to a subfolder of
			' ArchivoImagenes under My Documents; the inner CreaRuta result is the parent the
			' subfolder is combined with.
			If Procesadas Is Nothing Then
				m_Procesadas = M_Arrays.CreaRuta(Path.Combine(M_Arrays.CreaRuta(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "ArchivoImagenes")), "Procesadas"))
				lCambiosRealizados = True
			End If

			If NoProcesadas Is Nothing Then
				m_NoProcesadas = M_Arrays.CreaRuta(Path.Combine(M_Arrays.CreaRuta(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "ArchivoImagenes")), "NoProcesadas"))
				lCambiosRealizados = True
			End If

			' The two export folders follow the same pattern, as ExportadosCSV and
			' ExportadosFacturaE.
			If RutaExportacionCSV Is Nothing Then
				m_rutaExportacionCSV = M_Arrays.CreaRuta(Path.Combine(M_Arrays.CreaRuta(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "ArchivoImagenes")), "ExportadosCSV"))
				lCambiosRealizados = True
			End If

			If RutaExportacionFacturaE Is Nothing Then
				m_rutaExportacionFacturaE = M_Arrays.CreaRuta(Path.Combine(M_Arrays.CreaRuta(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "ArchivoImagenes")), "ExportadosFacturaE"))
				lCambiosRealizados = True
			End If

			' The updater is created on every run that gets this far, from the file named by
			' M_Utilidades.ObtenerArchivoActualizacion, before any save.
			Actualizador = New CActualizador(M_Utilidades.ObtenerArchivoActualizacion)
			' Saving only when something was filled in or chosen avoids rewriting the
			' configuration on an ordinary start.
			If lCambiosRealizados Then
				GuardarCambios()
			End If
		Finally
			' Runs on normal completion, on every early Return and on exceptions thrown outside
			' the inner Catch.
			If Not IsNothing(reg) Then reg.dispose
		End Try
		' Reached only after a normal finish; an early Return or an exception skips this exit
		' entry in the server log.
		QuararelLog.LogServidor("Salgo de la configuracion")
	End Sub

End Class
End Namespace
