' Declares barcode enumerations: page regions whose alias names share the base members' values, a
' first-or-last page choice, and formats valued as powers of two so they can be combined as bit
' flags.
Imports Spire.Barcode

Public Enum LocalizacionCodigoDeBarras
    EnTodaLaPagina
    MitadSuperior
    MitadInferior
    CuadranteArribaDerecha
    CuadranteArribaIzquierda
    CuadranteAbajoDerecha
    CuadranteAbajoIzquierda
    ' Names the callers (PriviTix, Quabetra, MeltaVel) use for the same places.
    General = EnTodaLaPagina
    TodoElDocumento = EnTodaLaPagina
    toda_la_pagina = EnTodaLaPagina
    arriba_derecha = CuadranteArribaDerecha
    arriba_izquierda = CuadranteArribaIzquierda
    abajo_derecha = CuadranteAbajoDerecha
    abajo_izquierda = CuadranteAbajoIzquierda
End Enum

Public Enum PaginaContenedoraCodigoDeBarras
    Primera
    UltimaPagina
End Enum

Public Enum FormatosCodigoBarras As Integer
    None = 0
    AZTEC = 1
    CODABAR = 2
    CODE_39 = 4
    CODE_93 = 8
    CODE_128 = 16
    DATA_MATRIX = 32
    EAN_8 = 64
    EAN_13 = 128
    ITF = 256
    MAXICODE = 512
    PDF_417 = 1024
    QR_CODE = 2048
    RSS_14 = 4096
    RSS_EXPANDED = 8192
    UPC_A = 16384
    UPC_E = 32768
    ''' <summary>
    ''' 61918 is the Or of the eleven 1D formats CODABAR, CODE_39, CODE_93, CODE_128, EAN_8, EAN_13,
    ''' ITF, RSS_14, RSS_EXPANDED, UPC_A and UPC_E.
    ''' </summary>
    All_1D = 61918
    UPC_EAN_EXTENSION = 65536
    MSI = 131072
    PLESSEY = 262144
    IMB = 524288
End Enum
