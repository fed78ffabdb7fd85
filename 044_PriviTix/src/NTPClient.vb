Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Cliente SNTP (RFC 2030) para comparar la hora del sistema con la hora oficial: pide la hora al
''' servidor por UDP 123 y expone los campos de la respuesta.
''' </summary>
Friend Class NTPClient

    Private Const C_PUERTO As Integer = 123
    Private ReadOnly servidor As String
    Private datos(47) As Byte

    Public Sub New(ByVal host As String)
        servidor = host
    End Sub

    ''' <summary>
    ''' Consulta al servidor. Con actualizarHoraSistema la hora del sistema se pondría a la del
    ''' servidor; aquí no se cambia (el proceso no tiene ese permiso), solo se lee.
    ''' </summary>
    Public Sub Connect(ByVal actualizarHoraSistema As Boolean)
        datos = New Byte(47) {}
        ' LI = 0, versión 3, modo cliente.
        datos(0) = &H1B
        EscribirMarca(40, DateTime.UtcNow)
        Using cliente As New UdpClient()
            cliente.Client.ReceiveTimeout = 5000
            cliente.Connect(servidor, C_PUERTO)
            cliente.Send(datos, datos.Length)
            Dim remoto As New IPEndPoint(IPAddress.Any, 0)
            datos = cliente.Receive(remoto)
        End Using
        If datos.Length < 48 Then Throw New InvalidOperationException("Respuesta SNTP incompleta")
    End Sub

    Public ReadOnly Property LeapIndicator As ELeapIndicator
        Get
            Return CType(datos(0) >> 6, ELeapIndicator)
        End Get
    End Property

    Public ReadOnly Property Mode As EMode
        Get
            Return CType((datos(0) And &H7) - 1, EMode)
        End Get
    End Property

    Public ReadOnly Property Stratum As EStratum
        Get
            Return If(datos(1) > 1, EStratum.SecondaryReference, CType(datos(1), EStratum))
        End Get
    End Property

    ''' <summary>
    ''' Hora local a la que el servidor recibió la petición.
    ''' </summary>
    Public ReadOnly Property ReceiveTimestamp As DateTime
        Get
            Return LeerMarca(32).ToLocalTime()
        End Get
    End Property

    ''' <summary>
    ''' Hora local a la que el servidor envió la respuesta.
    ''' </summary>
    Public ReadOnly Property TransmitTimestamp As DateTime
        Get
            Return LeerMarca(40).ToLocalTime()
        End Get
    End Property

    Private Shared ReadOnly Epoca As New DateTime(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc)

    Private Function LeerMarca(desplazamiento As Integer) As DateTime
        Dim segundos As ULong = 0, fraccion As ULong = 0
        For i As Integer = 0 To 3
            segundos = (segundos << 8) Or datos(desplazamiento + i)
            fraccion = (fraccion << 8) Or datos(desplazamiento + 4 + i)
        Next
        Return Epoca.AddMilliseconds(segundos * 1000.0 + fraccion * 1000.0 / 4294967296.0)
    End Function

    Private Sub EscribirMarca(desplazamiento As Integer, fecha As DateTime)
        Dim ms As Double = (fecha - Epoca).TotalMilliseconds
        Dim segundos As ULong = CULng(Math.Floor(ms / 1000))
        Dim fraccion As ULong = CULng((ms Mod 1000) * 4294967296.0 / 1000) And &HFFFFFFFFUL
        For i As Integer = 3 To 0 Step -1
            datos(desplazamiento + i) = CByte(segundos And &HFF) : segundos >>= 8
            datos(desplazamiento + 4 + i) = CByte(fraccion And &HFF) : fraccion >>= 8
        Next
    End Sub
End Class
