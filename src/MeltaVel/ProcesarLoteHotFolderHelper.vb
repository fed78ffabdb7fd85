Imports System.IO
''' <summary>
''' Converts a PDF to a TIFF beside it, for the separator search. 044 holds the same helper with its own licence
''' state; this library cannot reach 044 (044 calls it), so the caller hands in its signer.
''' </summary>
Friend Class ProcesarLoteHotFolderHelper
    Public Function ConvertirPdfToTif(ByVal pdfstream As Byte(), ByVal strRutaPdf As String, ByVal pwd As String, ByVal signPdf As GalreTec.SignPdf) As String
        Dim snomTif = Path.Combine(Path.GetDirectoryName(strRutaPdf), Path.GetFileNameWithoutExtension(strRutaPdf) + ".tif")
        If File.Exists(snomTif) Then snomTif = snomTif.Replace(".tif", Format$(Now, "yyyy-MM-ddThh_m_ss_fff") + ".tif")
        If Not signPdf.crearTifDesdePDF(strRutaPdf, snomTif, pwd, 1) Then Return ""
        Return snomTif
    End Function
End Class
