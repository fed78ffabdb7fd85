' Checks a token in order: the marker substring, exactly three dot-separated parts, then passes
' the third part to GestionCanalesSeguros and requires the resulting channel name to be HotFolder;
' every failure throws message 1.
Imports Lorvivex.DigiFactIn.HotFolder.Config


Public Class ValidarTokenSeguro
    ''' <summary>
    ''' Lanza excepcion si el Token no es correcto
    ''' </summary>
    Public Sub ValidarToken(ByVal strToken As String)
        If Not strToken.Contains("/token-digifactin.digitalizar") Then
            Throw New ExcepcionCanalSeguro(ExcepcionCanalSeguro.DiccMensajesCanalSeguro(1))
        End If

        Dim strArrToken() As String = strToken.Split("."c)
        ' The marker holds one dot, so three parts means exactly one other dot, e.g.
        ' "x/token-digifactin.digitalizar.y".
        If strArrToken.Length <> 3 Then
            Throw New ExcepcionCanalSeguro(ExcepcionCanalSeguro.DiccMensajesCanalSeguro(1))
        End If

        GestionCanalesSeguros.AsignarCanalSeguro(strArrToken(2))

        Dim NombreCanalesActual = GestionCanalesSeguros.NomCanalSeguro
        If NombreCanalesActual <> EnumNombreCanalesSeguros.HotFolder Then
            Throw New ExcepcionCanalSeguro(ExcepcionCanalSeguro.DiccMensajesCanalSeguro(1))
        End If
    End Sub
End Class
