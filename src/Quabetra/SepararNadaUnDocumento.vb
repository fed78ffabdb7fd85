' Never splits. A document starts only while the page counter is zero, and every page returns
' Continuar, so all pages go into one timestamp-named document.
Imports FreeImageAPI
Friend Class SepararNadaUnDocumento
    Inherits SeparadorBase

    Public Sub New(ByRef meProxHander As ProxyWnd)
        _meProxy = meProxHander
    End Sub

    Public Overrides Function ProcesarLotePaginas() As EnumResultadoSeparador
        Dim resultadoAccion As EnumResultadoSeparador = EnumResultadoSeparador.ErrorImagen
        If _meProxy.itPgCertAdd = 0 Then
            InciarNuevoDocumento()
        End If
        resultadoAccion = EnumResultadoSeparador.Continuar
        Return resultadoAccion
    End Function

    Public Overrides Sub NombrarDocumento()
        _meProxy.nombreArchivoPorLote = Format(Now, "yyyy-MM-ddThh_m_ss_fff")
    End Sub
End Class
