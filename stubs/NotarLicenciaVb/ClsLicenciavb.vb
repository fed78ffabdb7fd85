' Stand-in for the COM licence class NotarLicenciaVb.ClsLicenciavb (the key system that 008 and 044
' create through CreateObject), which is in no part. Like the licence server it always refuses:
' no key is valid, no application class is licensed, and a key cannot be requested here.
Imports System.Runtime.InteropServices

<ComVisible(True), ProgId("NotarLicenciaVb.ClsLicenciavb")>
Public Class ClsLicenciavb

    ''' <summary>The calling program, as the callers set it ("DigiFactIn", ...).</summary>
    Public mTipoProgramaLlamante As String

    Public ReadOnly Property TipoLicencia As String = String.Empty
    Public ReadOnly Property ClaseLicencia As String = String.Empty
    Public ReadOnly Property PrivadoAp As String = String.Empty
    Public ReadOnly Property NombreCliente As String = String.Empty
    Public ReadOnly Property NumeroNotarios As Integer = 0
    Public ReadOnly Property FechaLimiteActualizacion As Date = Date.MinValue

    Public Function validarContraClave() As Boolean
        Return False
    End Function

    Public Function ValidarClaveAplicacion(ClaseAplicacion As String) As Boolean
        Return False
    End Function

    ''' <summary>The key request: there is no key service to ask, so nothing is granted.</summary>
    Public Sub SolicitarClave()
        Trace.WriteLine("NotarLicenciaVb: " & mTipoProgramaLlamante & " sin clave de licencia")
    End Sub

End Class
