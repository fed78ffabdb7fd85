''' <summary>
''' Copies the shared configuration in DLLCOM.CUserFact.m_Configuracion onto a ScanDoc's signing
''' options (OpcionesFV) and its ENI options before the document is signed. It only writes to the
''' object it is given. Several fields are set only when their switch is on, so otherwise those
''' fields keep the values they already had.
''' </summary>
Public Class EstablecerConfiguracionFirmaVisible
    Public Shared Sub Establecer(ByRef scan As Quabetra.ScanDoc)
        scan.OpcionesFV.posicionFirmaVisible = DLLCOM.CUserFact.m_Configuracion.PosicionTamanorectanguloFirmaPersonalizado
        ' Rectangle size and coordinates are copied only for a custom position; otherwise the scan
        ' keeps whatever dimensions it already had. Convert throws if a stored value cannot be
        ' turned into a number.
        If scan.OpcionesFV.posicionFirmaVisible Then
            scan.OpcionesFV.altoFV = Convert.ToInt32(DLLCOM.CUserFact.m_Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAlto)
            scan.OpcionesFV.anchoFV = Convert.ToInt32(DLLCOM.CUserFact.m_Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho)
            scan.OpcionesFV.coordVFV = Convert.ToDouble(DLLCOM.CUserFact.m_Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenadaVertical)
            scan.OpcionesFV.coordHFV = Convert.ToDouble(DLLCOM.CUserFact.m_Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenaHorizontal)
        End If
        scan.OpcionesFV.encriptar = DLLCOM.CUserFact.m_Configuracion.PdfEncriptar
        If DLLCOM.CUserFact.m_Configuracion.PdfEncriptar Then
            ' Both passwords are stored encrypted in the configuration and are decrypted here with
            ' Key and IV.
            scan.OpcionesFV.encriptarAdministador = M_Encriptar.Decriptar(DLLCOM.CUserFact.m_Configuracion.PdfEncriptarContrasenaPropetario, Key, IV)
            scan.OpcionesFV.encriptarUsuario = M_Encriptar.Decriptar(DLLCOM.CUserFact.m_Configuracion.PdfEncriptarContrasenaUsuario, Key, IV)
        End If
        ' TimeStamping and SincronizacionROA are values of the same setting, so at most one of
        ' these two blocks runs. Neither block ever resets its flag to False.
        If DLLCOM.CUserFact.m_Configuracion.SelladoTiempo = E_TipoSellado.TimeStamping Then
            scan.OpcionesFV.selladoTiempo = True
            scan.OpcionesFV.url_selladoTiempo = DLLCOM.CUserFact.m_Configuracion.WebSelladoTiempo
            scan.OpcionesFV.user_selladoTiempo = DLLCOM.CUserFact.m_Configuracion.UserSelladoTiempo
            scan.OpcionesFV.password_selladoTiempo = DLLCOM.CUserFact.m_Configuracion.PasSelladoTiempo

        End If
        If DLLCOM.CUserFact.m_Configuracion.SelladoTiempo = E_TipoSellado.SincronizacionROA Then

            scan.OpcionesFV.sincROA = True
        End If
        ' First page gives 1 and last page gives -1; anything else uses the configured page
        ' number. If both the first and last flags are set, first wins.
        If DLLCOM.CUserFact.m_Configuracion.PaginaDondeDibujarFirmaPrimeraPagina Then
            scan.OpcionesFV.pagFirmaVisible = 1
        ElseIf DLLCOM.CUserFact.m_Configuracion.PaginaDondeDibujarFirmaUltimaPagina Then
            scan.OpcionesFV.pagFirmaVisible = -1
        Else
            scan.OpcionesFV.pagFirmaVisible = Convert.ToInt32(DLLCOM.CUserFact.m_Configuracion.NumeroPaginaDibujarFirma)
        End If


        scan.OpcionesFV.IncluirInfoVisibleTodasPags = DLLCOM.CUserFact.m_Configuracion.IncluirInformacionVisibleFirmaTodasPaginas
        scan.OpcionesFV.ocultarInfoValidez = DLLCOM.CUserFact.m_Configuracion.OcultarInformacionValidezEnfirmaVisible

        scan.OpcionesFV.textoPersonalizado = DLLCOM.CUserFact.m_Configuracion.TextoPersonalizadoFirmaVisible

        scan.OpcionesFV.txt_textoPersonalizado = DLLCOM.CUserFact.m_Configuracion.TextoPersonalizado


        scan.OpcionesFV.convertirPDFA = DLLCOM.CUserFact.m_Configuracion.ConvertirPdftoPdfA


        scan.OpcionesFV.sha = DLLCOM.CUserFact.m_Configuracion.PdfSha
        scan.OpcionesFV.agnadirmetadatos = DLLCOM.CUserFact.m_Configuracion.PdfAddMetadatos
        scan.OpcionesFV.firmavisible = DLLCOM.CUserFact.m_Configuracion.HacerfirmaVisible
        scan.OpcionesFV.crearTIF = False 'Ya generamos el TIF al abrir
        scan.OpcionesFV.pdf_pass = "" 'Se comprueba en el momento de firmar la contraseña
        scan.OpcionesFV.rutaImagenFV = DLLCOM.CUserFact.m_Configuracion.ImagenFirmaPath
        scan.OpcionesFV.rutaIniMetadatos = DLLCOM.CUserFact.m_Configuracion.RutaArchivoMetadatos
        scan.OpcionesENI.ENI = DLLCOM.CUserFact.m_Configuracion.ENI
        ' The configured organ passes through ENI_ObtenerCodigoOrgano rather than being copied
        ' directly.
        scan.OpcionesENI.Organo = DLLCOM.CUserFact.ENI_ObtenerCodigoOrgano(DLLCOM.CUserFact.m_Configuracion.ENI_Organo)
        scan.OpcionesENI.TipoDocumental = DLLCOM.CUserFact.m_Configuracion.ENI_TipoDocumental
    End Sub
End Class
