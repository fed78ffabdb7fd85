' Reads settings from a CConfiguracion instance and copies them into public fields: the
' unprocessed-folder path, the certificate number, a PropiedadesFirma covering the visible
' signature, encryption, timestamping, PDF/A and metadata, and a PropiedadesENI. Establecer must
' run before these fields are read, because they stay Nothing until then and it builds new OFV and
' OENI objects on every call.
Imports PriviTix.DLLCOM
Imports OpcionesFirma
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports GalreTec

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

    ''' <summary>
    ''' Each instance builds its own settings object, and Establecer reads from it.
    ''' </summary>
    Private Configuracion As New CConfiguracion()

    Sub Establecer()

        LogearApp.AñadirLog("Establecer")

        LogearApp.AñadirLog(Configuracion.Certificado)
        ''Certificado
        RutaCarpetaNoProcesadas = Configuracion.NoProcesadas
        NumCertificado = Configuracion.Certificado

        OFV = New PropiedadesFirma()
        OENI = New PropiedadesENI()


        ' The profile password comes from the class constant, not from the stored settings.
        OFV.pdf_pass = ctePasswordPerfiles
        OFV.posicionFirmaVisible = Configuracion.PosicionTamanorectanguloFirmaPersonalizado

        ' The rectangle's size and coordinates are read only when a custom position is enabled.
        ' Otherwise this method leaves them unset.
        If (OFV.posicionFirmaVisible) Then
            OFV.altoFV = Convert.ToInt32(Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAlto)
            OFV.anchoFV = Convert.ToInt32(Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_DimensionAncho)

            OFV.coordVFV = Convert.ToDouble(Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenadaVertical)
            OFV.coordHFV = Convert.ToDouble(Configuracion.PosicionTamanoRectanguloCoordenadasDimensiones_CoordenaHorizontal)
        End If

        OFV.encriptar = Configuracion.PdfEncriptar
        OFV.encriptarAdministador = Configuracion.PdfEncriptarContrasenaPropetario
        OFV.encriptarUsuario = Configuracion.PdfEncriptarContrasenaUsuario

        ' Any nonzero stored value turns timestamping on.
        OFV.selladoTiempo = Configuracion.SelladoTiempo <> 0
        OFV.url_selladoTiempo = Configuracion.WebSelladoTiempo
        OFV.user_selladoTiempo = Configuracion.UserSelladoTiempo
        ' A missing timestamp password becomes an empty string, so OFV never holds Nothing there.
        If Configuracion.PasSelladoTiempo Is Nothing Then
            OFV.password_selladoTiempo = String.Empty
        Else
            OFV.password_selladoTiempo = Configuracion.PasSelladoTiempo
        End If

        ' The first-page flag wins over the last-page flag. The last page is encoded as -1. With
        ' both flags off, a stored page number of 3 gives 3.
        If (Configuracion.PaginaDondeDibujarFirmaPrimeraPagina) Then
            OFV.pagFirmaVisible = 1
        Else
            If (Configuracion.PaginaDondeDibujarFirmaUltimaPagina) Then
                OFV.pagFirmaVisible = -1
            Else
                OFV.pagFirmaVisible = Convert.ToInt32(Configuracion.NumeroPaginaDibujarFirma)
            End If
        End If

        OFV.IncluirInfoVisibleTodasPags = Configuracion.IncluirInformacionVisibleFirmaTodasPaginas

        OFV.ocultarInfoValidez = Configuracion.OcultarInformacionValidezEnfirmaVisible

        OFV.textoPersonalizado = Configuracion.TextoPersonalizadoFirmaVisible
        OFV.txt_textoPersonalizado = Configuracion.TextoPersonalizado

        OFV.convertirPDFA = Configuracion.ConvertirPdftoPdfA
        OFV.sha = Configuracion.PdfSha
        OFV.agnadirmetadatos = Configuracion.PdfAddMetadatos

        OFV.firmavisible = Configuracion.HacerfirmaVisible
        ' No TIF is requested here, whatever the settings say.
        OFV.crearTIF = False

        ''Logo de la firma visible
        OFV.rutaImagenFV = Configuracion.ImagenFirmaPath

        OFV.rutaIniMetadatos = Configuracion.RutaArchivoMetadatos

        OENI.ENI = Configuracion.ENI
        OENI.Organo = Configuracion.ENI_Organo
        OENI.TipoDocumental = Configuracion.ENI_TipoDocumental

    End Sub

End Class
