''' <summary>
''' Turns a capture channel name into an enumeration value and answers whether that channel produces
''' PDF and whether it supports password-protected PDF. The value lives in a Shared field, so one
''' AsignarCanalSeguro call sets it for every instance, and the two instance methods read it. Until
''' that call, it holds the enumeration's default value. Names outside the listed ones become
''' NoEsCanalSeguro. FujitsuPsCapture, TokenTiff and NoEsCanalSeguro give False in both methods,
''' while KodakSmartTouch gives True for PDF but False for password. Any enumeration value not
''' listed in a Select Case keeps the initial False.
''' </summary>
Public Class GestionCanalesSeguros

    Private Shared _NomCanalSeguro As EnumNombreCanalesSeguros
    Public Shared Property NomCanalSeguro As EnumNombreCanalesSeguros
        Get
            Return _NomCanalSeguro
        End Get
        Set(value As EnumNombreCanalesSeguros)
            _NomCanalSeguro = value
        End Set
    End Property

    Public Shared Sub AsignarCanalSeguro(ByVal StrNomCanalSeguro As String)
        Select Case StrNomCanalSeguro
            Case "FujitsuScanSnap"
                NomCanalSeguro = EnumNombreCanalesSeguros.FujitsuScanSnap
            Case "FujitsuPsCapture"
                NomCanalSeguro = EnumNombreCanalesSeguros.FujitsuPsCapture
            Case "FujitsuPsCapturePro"
                NomCanalSeguro = EnumNombreCanalesSeguros.FujitsuPsCapturePro
            Case "KodakPro"
                NomCanalSeguro = EnumNombreCanalesSeguros.KodakPro
            Case "KodakSmartTouch"
                NomCanalSeguro = EnumNombreCanalesSeguros.KodakSmartTouch
            Case "KofaxPro"
                NomCanalSeguro = EnumNombreCanalesSeguros.KofaxPro
            Case "TokenPdf"
                NomCanalSeguro = EnumNombreCanalesSeguros.TokenPdf
            Case "TokenTiff"
                NomCanalSeguro = EnumNombreCanalesSeguros.TokenTiff
            Case "HotFolder"
                NomCanalSeguro = EnumNombreCanalesSeguros.HotFolder
            Case Else
                NomCanalSeguro = EnumNombreCanalesSeguros.NoEsCanalSeguro
        End Select
    End Sub


    Public Function EsCanalSeguroPdf() As Boolean
        Dim resultado As Boolean = False
        Select Case NomCanalSeguro
            Case EnumNombreCanalesSeguros.FujitsuScanSnap
                resultado = True
            Case EnumNombreCanalesSeguros.FujitsuPsCapture
                resultado = False
            Case EnumNombreCanalesSeguros.FujitsuPsCapturePro
                resultado = True
            Case EnumNombreCanalesSeguros.KodakPro
                resultado = True
            Case EnumNombreCanalesSeguros.KodakSmartTouch
                resultado = True
            Case EnumNombreCanalesSeguros.KofaxPro
                resultado = True
            Case EnumNombreCanalesSeguros.TokenPdf
                resultado = True
            Case EnumNombreCanalesSeguros.HotFolder
                resultado = True
            Case EnumNombreCanalesSeguros.TokenTiff
                resultado = False
            Case EnumNombreCanalesSeguros.NoEsCanalSeguro
                resultado = False
        End Select
        Return resultado
    End Function

    Public Function EsCanalSeguroPdfContrasenna() As Boolean
        Dim resultado As Boolean = False
        Select Case NomCanalSeguro
            Case EnumNombreCanalesSeguros.FujitsuScanSnap
                resultado = True
            Case EnumNombreCanalesSeguros.FujitsuPsCapture
                resultado = False
            Case EnumNombreCanalesSeguros.FujitsuPsCapturePro
                resultado = True
            Case EnumNombreCanalesSeguros.KodakPro
                resultado = True
            Case EnumNombreCanalesSeguros.KodakSmartTouch
                resultado = False
            Case EnumNombreCanalesSeguros.KofaxPro
                resultado = True
            Case EnumNombreCanalesSeguros.TokenPdf
                resultado = True
            Case EnumNombreCanalesSeguros.TokenTiff
                resultado = False
            Case EnumNombreCanalesSeguros.HotFolder
                resultado = True
            Case EnumNombreCanalesSeguros.NoEsCanalSeguro
                resultado = False
        End Select
        Return resultado
    End Function
End Class
