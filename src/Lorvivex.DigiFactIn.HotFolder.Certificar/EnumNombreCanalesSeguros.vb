''' <summary>
''' Assigns fixed integer values 0 through 9 to the channel names listed below.
''' </summary>
Public Enum EnumNombreCanalesSeguros
    FujitsuScanSnap = 0
    FujitsuPsCapture = 1
    FujitsuPsCapturePro = 2
    KodakPro = 3
    KodakSmartTouch = 4
    KofaxPro = 5
    TokenPdf = 6
    TokenTiff = 7
    HotFolder = 8
    NoEsCanalSeguro = 9
End Enum
