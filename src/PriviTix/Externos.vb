' Keeps licence state that the whole program shares, and asks an external licensing agent, with no
' UI, whether the product may run for a given user and password. The constructor reads the
' modality from the registry and sets NivelLicencia. PreSolicitud then maps that level to an
' EnumModalidad, builds ControlLicencias from it and sends the product data and credentials to the
' agent. The reply becomes one EnumResultadoPresolicitud value, and any exception becomes
' FalloDeSistema.
Imports System.Collections.Generic
Imports System.Data
Imports System.Text
Imports System.Reflection
Imports Lorvivex.LicenseManagementSystem.ZaldaRen
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports ObmezaAgent.Util
Imports ObmezaAgent.Model
Imports System.Windows.Forms


''' <summary>
''' Module-level values last for the whole process, so every caller sees the same state. The
''' starting values, such as 365 days and one attempt, hold until other code changes them.
''' </summary>
Module EstadoLicencia

    Friend Property YaComprobado As Boolean = False
    Friend Property PermisoEjecutar As Boolean = False
    Friend Property PermisoActualizar As Boolean = False
    Friend Property DeboReintentar As Boolean = False
    Friend Property Intentos As Integer = 1
    Friend Property FechaCaducidad As Date = Nothing
    Friend Property EsDemo As Boolean = False
    Friend Property LimiteDocumentosLite As Integer = 0
    Friend Property LimiteCuentasExplotacionLite As Integer = 0
    Friend Property MaxDocumentos As Integer = 0
    Friend Property DocsRegistrados As Integer = 0
    Friend Property DocsDigitalizados As Integer = 0
    Friend Property MaxNumeroDias As Integer = 365
    Friend Property ListMaxNumeroDias As New List(Of Integer)
    Friend Property ListMaxDocumentos As New List(Of Integer)
    Friend Property FechaAltaServicio As Date = Nothing

    Friend Property DeboInformarEstadoPrograma As Boolean
    Friend Property DeboBloquearDigitalizacionNoCertificada As Boolean
    Friend Property DeboBloquearLaIUDelPanelPrincipal As Boolean
    Friend Property DeboBloquearLaIUDeProcesadoDeDocumentos As Boolean
    Friend Property DeboBloquearLaIUDeOpciones As Boolean
    Friend Property DeboBloquearLaIUDelBuscador As Boolean
    Friend Property DeboBloquearLaIUDePeriodosDeLiquidacion As Boolean
    Friend Property VersionNotasDeDespacho As Boolean
    Friend Property HotFolder As Boolean
    Friend Property MaxDispositivosConectados As Integer

End Module

Public Class LectorDeModalidad

    ''' <summary>
    ''' If NivelLicencia matches none of the three cases, modalidad keeps the enum's zero value.
    ''' </summary>
    Public Function ObtenerModalidad() As EnumModalidad
        Dim modalidad As EnumModalidad
        Select Case NivelLicencia
            Case ENivelLicencia.Lite
                modalidad = EnumModalidad.Lite
            Case ENivelLicencia.Buscador
                modalidad = EnumModalidad.Buscador
            Case ENivelLicencia.Completa
                modalidad = EnumModalidad.Completa
        End Select
        Return modalidad
    End Function

End Class


Friend Class PreSolicitudLicencia

    Public Sub New()
        Dim rm As System.Resources.ResourceManager
        rm = My.Resources.Resources.ResourceManager
        Dim _regKey As Microsoft.Win32.RegistryKey
        _regKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\LORVIVEX\" & rm.GetString("C_APPLICATION_NAME_CONFIG"))
        ' Modalidad is overwritten only when the registry value exists and is not empty; otherwise
        ' it keeps its earlier value.
        If _regKey.GetValue("Modalidad") IsNot Nothing AndAlso _regKey.GetValue("Modalidad") <> String.Empty Then
            Modalidad = CStr(_regKey.GetValue("Modalidad"))
        End If
        ' NivelLicencia becomes the character count of Modalidad, and ObtenerModalidad reads this
        ' value.
        NivelLicencia = Modalidad.Length
    End Sub

    Public Function PreSolicitud(user As String, passwd As String) As EnumResultadoPresolicitud
        Try


            ' The agent is declared as Object, so InvokeFunction and the reply's members are
            ' resolved by late binding at run time.
            Dim controlAgente As Object = New Lorvivex.LicenseManagementSystem.ZaldaRen.Main.Agent()
            Dim reader As New LectorDeModalidad()
            Dim infoPrograma As New ControlLicencias(reader.ObtenerModalidad())
            Dim response As Object
            ' In Visual Basic, 5 is the upper index, which gives six slots.
            Dim argumentos As String() = New String(5) {}
            argumentos(0) = infoPrograma._ProductName
            argumentos(1) = infoPrograma._VersionId
            argumentos(2) = infoPrograma._MayorVersion
            argumentos(3) = infoPrograma._ModeId
            argumentos(4) = user
            argumentos(5) = passwd

            response = controlAgente.InvokeFunction("CanIRunWithoutUI", argumentos)

            If response.Response Then
                Return EnumResultadoPresolicitud.Ok
            End If
            ' When the reply is false, only AdditionalData tells the cases apart: trimmed text
            ' equal to Login Failed means bad credentials, and anything else means no licence.
            If Not IsNothing(response.AdditionalData) AndAlso response.AdditionalData.ToString().Trim() = "Login Failed" Then
                Return EnumResultadoPresolicitud.LoginErroneo
            End If
            Return EnumResultadoPresolicitud.LicenciaNoDisponible
        Catch ex As Exception
            Return EnumResultadoPresolicitud.FalloDeSistema
        End Try
    End Function

End Class
