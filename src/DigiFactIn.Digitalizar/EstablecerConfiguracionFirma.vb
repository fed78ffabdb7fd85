Imports PriviTix.DLLCOM
Imports OpcionesFirma
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports GalreTec

''' <summary>
''' Copies the user's saved configuration into the signature options OFV and the ENI options OENI.
''' </summary>
Friend Class EstablecerConfiguracionFirma

    ''' <summary>
    ''' Ruta de la carpeta de no procesadas del Lote
    ''' </summary>
    ''' <remarks>Leido del usuario</remarks>
    Public RutaCarpetaNoProcesadas As String

    Public NumCertificado As String
    Public OFV As PropiedadesFirma
    Public OENI As PropiedadesENI

    Private ctePasswordPerfiles As String = "<PDF_PROFILE_PASSWORD>"

    Private CUserFact1 As New CConfiguracion()

    ''' <summary>
    ''' Each call replaces OFV and OENI with new instances, so earlier references keep the old
    ''' values.
    ''' </summary>
    Sub Establecer()

        LogearApp.AñadirLog("Establecer")

        LogearApp.AñadirLog(CUserFact1.Certificado)
        ''Certificado
        RutaCarpetaNoProcesadas = CUserFact1.NoProcesadas
        NumCertificado = CUserFact1.Certificado

        OFV = New PropiedadesFirma()
        OENI = New PropiedadesENI()


        OFV.pdf_pass = ctePasswordPerfiles
        OFV.posicionFirmaVisible = CUserFact1.PosicionTamanorectanguloFirmaPersonalizado

        ' Size and coordinates are copied only for a custom position; otherwise they keep the new
        ' PropiedadesFirma's initial values.
        If (OFV.posicionFirmaVisible) Then
            OFV.altoFV = Convert.ToInt32(CUserFact1.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAlto)
            OFV.anchoFV = Convert.ToInt32(CUserFact1.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho)

            OFV.coordVFV = Convert.ToDouble(CUserFact1.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenadaVertical)
            OFV.coordHFV = Convert.ToDouble(CUserFact1.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenaHorizontal)
        End If

        OFV.encriptar = CUserFact1.PdfEncriptar
        OFV.encriptarAdministador = CUserFact1.PdfEncriptarContrasenaPropetario
        OFV.encriptarUsuario = CUserFact1.PdfEncriptarContrasenaUsuario

        ' Any nonzero value turns timestamping on.
        OFV.selladoTiempo = CUserFact1.SelladoTiempo <> 0
        OFV.url_selladoTiempo = CUserFact1.WebSelladoTiempo
        OFV.user_selladoTiempo = CUserFact1.UserSelladoTiempo
        ' A missing password becomes an empty string, so password_selladoTiempo is never Nothing
        ' after this.
        If CUserFact1.PasSelladoTiempo Is Nothing Then
            OFV.password_selladoTiempo = String.Empty
        Else
            OFV.password_selladoTiempo = CUserFact1.PasSelladoTiempo
        End If

        ' First page takes precedence over last page, which takes precedence over the explicit
        ' number; 1 means first and -1 means last.
        If (CUserFact1.PaginaDondeDibujarFirmaPrimeraPagina) Then
            OFV.pagFirmaVisible = 1
        Else
            If (CUserFact1.PaginaDondeDibujarFirmaUltimaPagina) Then
                OFV.pagFirmaVisible = -1
            Else
                OFV.pagFirmaVisible = Convert.ToInt32(CUserFact1.NumeroPaginaDibujarFirma)
            End If
        End If

        OFV.IncluirInfoVisibleTodasPags = CUserFact1.IncluirInformacionVisibleFirmaTodasPaginas

        OFV.ocultarInfoValidez = CUserFact1.OcultarInformacionValidezEnfirmaVisible

        OFV.textoPersonalizado = CUserFact1.TextoPersonalizadoFirmaVisible
        OFV.txt_textoPersonalizado = CUserFact1.TextoPersonalizado

        OFV.convertirPDFA = CUserFact1.ConvertirPdftoPdfA
        OFV.sha = CUserFact1.PdfSha
        OFV.agnadirmetadatos = CUserFact1.PdfAddMetadatos

        OFV.firmavisible = CUserFact1.HacerfirmaVisible
        ' Always off here, whatever the configuration says.
        OFV.crearTIF = False

        ''Logo de la firma visible
        OFV.rutaImagenFV = CUserFact1.ImagenFirmaPath

        OFV.rutaIniMetadatos = CUserFact1.RutaArchivoMetadatos

        OENI.ENI = CUserFact1.ENI
        OENI.Organo = CUserFact1.ENI_Organo
        OENI.TipoDocumental = CUserFact1.ENI_TipoDocumental

    End Sub

End Class
