' Maps a channel name to a value in the shared General.NomCanalSeguro, which two queries then read
' back. AsignarCanalSeguro must run first for the queries to reflect the chosen channel.
' EsCanalSeguroPdf and EsCanalSeguroPdfContrasenna each answer from a fixed per-channel table.
Imports PriviTix.ModuloGeneral
Public Class GestionCanalesSeguros

    Public Sub AsignarCanalSeguro(StrNomCanalSeguro As String)
        ' The name must equal one of the listed strings exactly. Any other string matches no case,
        ' so nothing is assigned and NomCanalSeguro keeps whatever it held before.
        Select Case StrNomCanalSeguro
            Case "FujitsuScanSnap"
                General.NomCanalSeguro = EnumNombreCanalesSeguros.FujitsuScanSnap
            Case "FujitsuPsCapture"
                General.NomCanalSeguro = EnumNombreCanalesSeguros.FujitsuPsCapture
            Case "FujitsuPsCapturePro"
                General.NomCanalSeguro = EnumNombreCanalesSeguros.FujitsuPsCapturePro
            Case "KodakPro"
                General.NomCanalSeguro = EnumNombreCanalesSeguros.KodakPro
            Case "KodakSmartTouch"
                General.NomCanalSeguro = EnumNombreCanalesSeguros.KodakSmartTouch
            Case "KofaxPro"
                General.NomCanalSeguro = EnumNombreCanalesSeguros.KofaxPro
            Case "TokenPdf"
                General.NomCanalSeguro = EnumNombreCanalesSeguros.TokenPdf
            Case "TokenTiff"
                General.NomCanalSeguro = EnumNombreCanalesSeguros.TokenTiff
            Case "HotFolder"
                General.NomCanalSeguro = EnumNombreCanalesSeguros.HotFolder
        End Select
    End Sub

    ''' <summary>
    ''' Gives True for every listed channel except FujitsuPsCapture and TokenTiff, and an unlisted
    ''' value keeps the initial False. For example, after AsignarCanalSeguro("HotFolder") it returns
    ''' True, and after AsignarCanalSeguro("TokenTiff") it returns False.
    ''' </summary>
    Public Function EsCanalSeguroPdf() As Boolean
        'Con firma GVA
        Dim Resultado As Boolean = False

        ' Reads the shared value at call time, so the answer follows the latest AsignarCanalSeguro
        ' call made anywhere, not the state when this object was created.
        Select Case General.NomCanalSeguro
            Case EnumNombreCanalesSeguros.FujitsuScanSnap
                Resultado = True
            Case EnumNombreCanalesSeguros.FujitsuPsCapture
                Resultado = False
            Case EnumNombreCanalesSeguros.FujitsuPsCapturePro
                Resultado = True
            Case EnumNombreCanalesSeguros.KodakPro
                Resultado = True
            Case EnumNombreCanalesSeguros.KodakSmartTouch
                Resultado = True
            Case EnumNombreCanalesSeguros.KofaxPro
                Resultado = True
            Case EnumNombreCanalesSeguros.TokenPdf
                Resultado = True
            Case EnumNombreCanalesSeguros.HotFolder
                Resultado = True
            Case EnumNombreCanalesSeguros.TokenTiff
                Resultado = False
        End Select

        Return Resultado
    End Function

    ''' <summary>
    ''' KodakSmartTouch is the one channel giving True in EsCanalSeguroPdf but False here: signed
    ''' PDF without a password. A channel missing from the list gives False.
    ''' </summary>
    Public Function EsCanalSeguroPdfContrasenna() As Boolean
        'Se necesita introducir contraseña. Con firma GVA
        Dim Resultado As Boolean = False

        Select Case General.NomCanalSeguro
            Case EnumNombreCanalesSeguros.FujitsuScanSnap
                Resultado = True
            Case EnumNombreCanalesSeguros.FujitsuPsCapture
                Resultado = False
            Case EnumNombreCanalesSeguros.FujitsuPsCapturePro
                Resultado = True
            Case EnumNombreCanalesSeguros.KodakPro
                Resultado = True
            Case EnumNombreCanalesSeguros.KodakSmartTouch
                Resultado = False
            Case EnumNombreCanalesSeguros.KofaxPro
                Resultado = True
            Case EnumNombreCanalesSeguros.TokenPdf
                Resultado = True
            ' TokenTiff, like FujitsuPsCapture, is False in both queries, so neither channel is
            ' treated as signed PDF or as needing a password.
            Case EnumNombreCanalesSeguros.TokenTiff
                Resultado = False
            Case EnumNombreCanalesSeguros.HotFolder
                Resultado = True
        End Select

        Return Resultado
    End Function
End Class
