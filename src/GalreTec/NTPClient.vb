Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' SNTP client (RFC 4330) that SignPdf uses to compare the system clock with the official time server. The
''' appSettings keys ServidorNTP and PuertoNTP, when set, replace the server given and port 123.
''' </summary>
Public Class NTPClient
    Private ReadOnly servidor As String
    Private ReadOnly puerto As Integer = 123
    Private datos(47) As Byte

    Public Sub New(ByVal host As String)
        servidor = If(System.Configuration.ConfigurationManager.AppSettings("ServidorNTP"), host)
        Integer.TryParse(System.Configuration.ConfigurationManager.AppSettings("PuertoNTP"), puerto)
        If puerto = 0 Then puerto = 123
    End Sub

    ''' <summary>Time the server sent its answer (transmit timestamp), as local time.</summary>
    Public ReadOnly Property ReceiveTimestamp As Date
        Get
            Dim segundos As ULong = 0, fraccion As ULong = 0
            For i As Integer = 40 To 43
                segundos = (segundos << 8) Or datos(i)
                fraccion = (fraccion << 8) Or datos(i + 4)
            Next
            Return New Date(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(segundos).AddMilliseconds(fraccion * 1000.0 / 4294967296.0).ToLocalTime()
        End Get
    End Property

    ''' <summary>
    ''' Asks the server for the time. Setting the system clock (updateSystemTime) is a Windows call that is not
    ''' made here.
    ''' </summary>
    Public Sub Connect(ByVal updateSystemTime As Boolean)
        Using cliente As New UdpClient()
            cliente.Client.ReceiveTimeout = 5000
            cliente.Connect(servidor, puerto)
            Dim peticion(47) As Byte
            peticion(0) = &H1B ' LI 0, version 3, mode 3 (client)
            cliente.Send(peticion, peticion.Length)
            Dim remoto As IPEndPoint = Nothing
            Dim respuesta As Byte() = cliente.Receive(remoto)
            If respuesta.Length < 48 Then Throw New InvalidOperationException("Respuesta SNTP incompleta")
            datos = respuesta
        End Using
    End Sub
End Class
