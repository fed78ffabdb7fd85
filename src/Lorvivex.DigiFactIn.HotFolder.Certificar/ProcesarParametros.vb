''' <summary>
''' Accepts two or three arguments: the source PDF, an optional configuration file, and the token,
''' which is always last. A "*" in a path becomes a space, so {"C:\Mis*Docs\a.pdf","tok"} gives
''' "C:\Mis Docs\a.pdf".
''' </summary>
Public Class ProcesarParametros

    Public RutaPdfOrigen As String = ""
    Public RutaArchivoConfiguracion As String = ""
    Public strToken As String = ""

    Public Sub ProcesarArgumentos(Args As String())
        If Args.Length < 2 OrElse Args.Length > 3 Then
            Throw New ExcepcionCanalSeguro(ExcepcionCanalSeguro.DiccMensajesCanalSeguro(2))
        End If

        RutaPdfOrigen = Args(0).Replace("*", " ")
        If Args.Length = 3 Then
            RutaArchivoConfiguracion = Args(1).Replace("*", " ")
        Else
            RutaArchivoConfiguracion = String.Empty
        End If
        strToken = Args(Args.Length - 1).ToString.Trim

    End Sub

End Class
