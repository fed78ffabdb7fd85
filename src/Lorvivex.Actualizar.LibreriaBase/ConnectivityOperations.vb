' Classifies the machine's connectivity in two stages and logs each step through SimpleLog. Check
' first asks getNetworkAdapterWorking for an adapter that is Up and for an IPv4 address of the
' host name. Only when that passes does it send an HTTP HEAD request to a public web site, using
' the timeout from the QuameTraConfig given to the constructor. The outcome maps to None, Local or
' Internet.
Imports System.Net
Imports System.Net.NetworkInformation

Public Class ConnectivityOperationResult
    Public Property Connectivity() As Boolean
    Public Property ConnectivityScope() As ConnectivityScopeEnum
End Class
Public Class ConnectivityOperations
    Private _config As QuameTraConfig
    Public Sub New(config As QuameTraConfig)
        _config = config
    End Sub
    ''' <summary>
    ''' Local means the adapter stage passed but the HEAD request did not return 200; Internet is
    ''' only reported after the local stage has passed.
    ''' </summary>
    Public Function Check() As ConnectivityScopeEnum
        Dim result = New ConnectivityOperationResult
        Dim isNetworkUp = Me.getNetworkAdapterWorking
        If isNetworkUp Then
            Dim isInternetUp = Me.getInternetConnectionWorking
            If isInternetUp Then
                Return ConnectivityScopeEnum.Internet
            End If
            Return ConnectivityScopeEnum.Local
        Else
            Return ConnectivityScopeEnum.None
        End If
    End Function
    
    Private Function getInternetConnectionWorking() As Boolean
        Try
            SimpleLog.Log("Intentando acceder a http://www.google.com ...")
            Dim wreq = DirectCast(WebRequest.Create("http://www.google.com"), HttpWebRequest)
            wreq.Method = "HEAD"
            wreq.Timeout = _config.ConnectivityCheck.HttpMiliSecondsTimeOut
            ' GetResponse raises a WebException for error statuses and for timeouts, which the
            ' Catch turns into False, so the Else branch only sees other statuses besides 200.
            Using wresp = DirectCast(wreq.GetResponse(), HttpWebResponse)
            If wresp.StatusCode = HttpStatusCode.OK Then
                SimpleLog.Log("Acceso con éxito")
                Return True
            Else
                SimpleLog.Log("Error en el acceso: " + wresp.StatusDescription)
                Return False
            End If
            End Using
        Catch ex As Exception
            SimpleLog.Log("Se ha producido una excepción: " + ex.Message)
            Return False
        End Try
    End Function

    Private Function getNetworkAdapterWorking() As Boolean
        ' Any exception, including a failed host-name lookup, returns False without being logged.
        Try
            SimpleLog.Log("Localizando adaptadores de red operativos ...")
            Dim lista = NetworkInterface.GetAllNetworkInterfaces()
            Dim operationals = lista.Where(Function(x) x.OperationalStatus = OperationalStatus.Up)
            If operationals.Count < 1 Then
                SimpleLog.Log("No se han encontrado adaptadores de red cuya propiedad OperationalStatus sea 'Up'")
                Return False
            End If
            SimpleLog.Log("Se han encontrado " & operationals.Count & " adaptadores de red operativos")
            SimpleLog.Log("Buscando adaptadores con dirección ipv4 asignada ...")

            ' The IPv4 list comes from resolving the host name, not from the Up adapters counted
            ' above, so the two tests do not look at the same adapters.
            Dim ips = ObtenerDireccionesIP()
            If ips.Count = 0 Then
                SimpleLog.Log("No se han encontrado adaptadores de red con dirección ipv4 asignada")
                Return False
            End If
            SimpleLog.Log("Encontradas " & ips.Count & " direcciones IP")
            For Each ip In ips
                SimpleLog.Log(ip)
            Next
            Return True
        Catch nie As NetworkInformationException
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only InterNetwork (IPv4) addresses are kept, as text, so a host with only IPv6 addresses
    ''' yields an empty list; when this is called directly, a failure in GetHostEntry reaches the
    ''' caller.
    ''' </summary>
    Public Function ObtenerDireccionesIP() As List(Of String)
        Dim address As New List(Of String)
        Dim direcciones = Dns.GetHostEntry(Dns.GetHostName).AddressList
        For Each direccion In direcciones
            If direccion.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                Dim sipcliente = direccion.ToString()
                address.Add(sipcliente)
            End If
        Next
        Return address
    End Function

End Class
