' Converts a PDF on disk into a TIF file in the same folder using the GalreTec SignPdf component.
' The component's licence is first validated with the global licence data. The method returns the
' path of the TIF it asked the component to write.
Imports System.IO
Friend Class ProcesarLoteHotFolderHelper

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Convierte pdf a Tif
    ''' </summary>
    ''' <param name="pdfstream"></param>
    ''' <param name="strRutaPdf"></param>
    ''' <param name="pwd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvertirPdfToTif(ByVal pdfstream As Byte(), ByVal strRutaPdf As String, ByVal pwd As String) As String
        'Crear el stream del tif
        Dim m_SignPdfObj As New GalreTec.SignPdf()
        m_SignPdfObj.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)
        ' The TIF takes the PDF's folder and base name, so C:\x\a.pdf gives C:\x\a.tif. If that
        ' file exists, a timestamp is inserted before ".tif".
        Dim snomTif = Path.Combine(Path.GetDirectoryName(strRutaPdf), Path.GetFileNameWithoutExtension(strRutaPdf) + ".tif")
        If File.Exists(snomTif) Then
            snomTif = snomTif.Replace(".tif", Format$(Now, "yyyy-MM-ddThh_m_ss_fff") + ".tif")
        End If
        m_SignPdfObj.crearTifDesdePDF(strRutaPdf, snomTif, pwd, 1)
        Return snomTif
    End Function

End Class
