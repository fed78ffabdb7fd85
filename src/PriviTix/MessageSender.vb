Imports Newtonsoft.Json

''' <summary>
''' Informa del estado del puesto al servicio Mensajero (contrato IntnMensajero) y devuelve su
''' respuesta: un XML con totalEscaneados y totalRegistrados, los documentos que el servidor
''' tiene contados para esta licencia.
''' </summary>
Friend Class MessageSender

    Private Const C_URL_MENSAJERO As String = "http://mensajero.example/Lorvivex.ntnMensajero.Implementacion.ntnMensajero.svc/ntnMensajero"

    ''' <summary>
    ''' Dirección del servicio: el valor URLMENSAJERO de HKCU\Software\LorviVex\&lt;aplicación&gt;, o la
    ''' del producto.
    ''' </summary>
    Private ReadOnly Property UrlMensajero As String
        Get
            Return CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\" & My.Resources.C_APPLICATION_NAME_CONFIG, "URLMENSAJERO", C_URL_MENSAJERO))
        End Get
    End Property

    ''' <summary>
    ''' False si no se ha podido hablar con el servicio; xmlResultado queda vacío.
    ''' </summary>
    Public Function ComunicationProcess(ByRef xmlResultado As String) As Boolean
        xmlResultado = ""
        Dim factoria As ServiceModel.ChannelFactory(Of MensajeroT.IntnMensajero) = Nothing
        Try
            Dim mensaje As New MensajeroT.obmezaMensaje With {
                .TipoMensaje = "digifactin-estado",
                .TextData = JsonConvert.SerializeObject(New DigiFactInMessageCreator().CreateDigiFactInMessage())}
            factoria = New ServiceModel.ChannelFactory(Of MensajeroT.IntnMensajero)(New ServiceModel.BasicHttpBinding(), New ServiceModel.EndpointAddress(UrlMensajero))
            Dim respuesta As MensajeroT.obmezaMensaje = factoria.CreateChannel().Enviar_y_Recibir(mensaje)
            factoria.Close()
            If respuesta IsNot Nothing AndAlso respuesta.XMLData IsNot Nothing Then xmlResultado = respuesta.XMLData
            Return True
        Catch ex As Exception
            If factoria IsNot Nothing Then factoria.Abort()
            Log(ex)
            Return False
        End Try
    End Function
End Class
