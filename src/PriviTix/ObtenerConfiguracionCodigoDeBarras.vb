' Builds a barcode-separation configuration from the settings held in
' DLLCOM.CUserFact.m_Configuracion. Obtener reads the barcode position, expected barcode type and
' search mask from there. It turns the two text settings into enum values through the private
' parsers and copies the mask through unchanged. Each parser falls back to a default when the text
' matches none of its cases, so Obtener never fails on an unrecognised value.
Imports ValneRo
Imports ZXing

Public Class ObtenerConfiguracionCodigoDeBarras

    ''' <summary>
    ''' Builds a new object on each call, so a configuration reflects the settings as they were when
    ''' it was built.
    ''' </summary>
    Public Shared Function Obtener() As ConfiguracionSeparacionPorCodigoDeBarras
        Dim config As New ConfiguracionSeparacionPorCodigoDeBarras()
        config.LocalizacionBusqueda = parsearLocalizacionBusqueda(DLLCOM.CUserFact.m_Configuracion.PosicioncodigoBarras)
        config.TipoCodigoEsperado = parsearTipoCodigo(DLLCOM.CUserFact.m_Configuracion.TipoEsperadoCodigoBarras)
        ' The mask is passed on as-is, with no check here that it forms a valid regular
        ' expression.
        config.ExpresionRegular = DLLCOM.CUserFact.m_Configuracion.MascaraBusquedaCodeBar
        Return config
    End Function

    ''' <summary>
    ''' Maps display text to a ZXing BarcodeFormat by exact match against fifteen names. For
    ''' example, "EAN-13" gives EAN_13, while empty, Nothing or unlisted text falls to Case Else.
    ''' </summary>
    Private Shared Function parsearTipoCodigo(tipoEsperadoCodigoBarras As String) As BarcodeFormat
        Select Case tipoEsperadoCodigoBarras
            Case "Code 128"
                Return BarcodeFormat.CODE_128
            Case "Code 39"
                Return BarcodeFormat.CODE_39
            Case "Code 93"
                Return BarcodeFormat.CODE_93
            Case "UPC-A"
                Return BarcodeFormat.UPC_A
            Case "UPC-E"
                Return BarcodeFormat.UPC_E
            Case "EAN-8"
                Return BarcodeFormat.EAN_8
            Case "EAN-13"
                Return BarcodeFormat.EAN_13
            Case "ITF"
                Return BarcodeFormat.ITF
            Case "Codabar"
                Return BarcodeFormat.CODABAR
            Case "MSI"
                Return BarcodeFormat.MSI
            Case "RSS-14"
                Return BarcodeFormat.RSS_14
            Case "QR Code"
                Return BarcodeFormat.QR_CODE
            Case "Data Matrix"
                Return BarcodeFormat.DATA_MATRIX
            Case "Aztec"
                Return BarcodeFormat.AZTEC
            Case "PDF-417"
                Return BarcodeFormat.PDF_417
            ' This default equals the "Code 128" result, so an unmatched setting cannot be told
            ' apart from an explicit Code 128 choice.
            Case Else
                Return BarcodeFormat.CODE_128
        End Select
    End Function

    ''' <summary>
    ''' Maps the position text to a page region by exact match against five names. Any other text,
    ''' including empty text, searches the whole page.
    ''' </summary>
    Private Shared Function parsearLocalizacionBusqueda(posicioncodigoBarras As String) As LocalizacionCodigoDeBarras

        Select Case posicioncodigoBarras
            Case "Toda la página"
                Return LocalizacionCodigoDeBarras.toda_la_pagina
            Case "Cuadrante superior izquierdo"
                Return LocalizacionCodigoDeBarras.arriba_izquierda
            Case "Cuadrante superior derecho"
                Return LocalizacionCodigoDeBarras.arriba_derecha
            Case "Cuadrante inferiror izquierdo"
                Return LocalizacionCodigoDeBarras.abajo_izquierda
            Case "Cuadrante inferior derecho"
                Return LocalizacionCodigoDeBarras.abajo_derecha
            Case Else
                Return LocalizacionCodigoDeBarras.toda_la_pagina
        End Select

    End Function
End Class
