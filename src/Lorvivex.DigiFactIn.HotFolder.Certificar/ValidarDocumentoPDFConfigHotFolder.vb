Imports Lorvivex.DigiFactIn.HotFolder.Config

''' <summary>
''' Checks that the PDF comes from the hot folder's device: the device's values are the ones the console read
''' from a sample PDF of it (password, signing certificate, Producer, Creator, owner). A value the device does not
''' set is not checked; the first mismatch throws ExcepcionArchivo.
''' </summary>
Public Class ValidarDocumentoPDFConfigHotFolder
    Private ReadOnly _Doc As DocumentoPDF
    Private ReadOnly _Dispositivo As Dispositivo

    Public Sub New(Doc As DocumentoPDF, Dispositivo As Dispositivo)
        _Doc = Doc
        _Dispositivo = Dispositivo
    End Sub

    Public Sub ValidarDocPdf()
        If _Dispositivo.EstaEncriptado AndAlso Not UseLibrerias.UsePdfSing.ComprobarPassWord(_Doc.PDFByte, _Dispositivo.PassWordEncriptacion) Then
            Throw New ExcepcionArchivo("La contraseña de encriptación del PDF no es la del dispositivo.", _Doc.RutaFile)
        End If
        If _Dispositivo.EstaCertificado AndAlso UseLibrerias.UsePdfSing.ObtenerDatoCertificado(_Doc.PDFByte, _Dispositivo.PassWordEncriptacion) <> _Dispositivo.Certificado Then
            Throw New ExcepcionArchivo("El PDF no está firmado con el certificado del dispositivo.", _Doc.RutaFile)
        End If
        Comparar("Producer", _Dispositivo.MetadatoProductorPdf, "Productor PDF")
        Comparar("Creator", _Dispositivo.MetadatoAplicacionPdf, "Aplicación PDF")
        If Not String.IsNullOrEmpty(_Dispositivo.UsuarioDispositivo) AndAlso _Doc.DatosFile.UsuarioWindows <> _Dispositivo.UsuarioDispositivo Then
            Throw New ExcepcionArchivo("El propietario del archivo no es el usuario del dispositivo.", _Doc.RutaFile)
        End If
    End Sub

    Private Sub Comparar(Clave As String, Esperado As String, Nombre As String)
        If String.IsNullOrEmpty(Esperado) Then Return
        If UseLibrerias.UsePdfSing.ObtenerMetadato(_Doc.PDFByte, Clave, _Dispositivo.PassWordEncriptacion) <> Esperado Then
            Throw New ExcepcionArchivo("El metadato " & Nombre & " del PDF no es el del dispositivo.", _Doc.RutaFile)
        End If
    End Sub
End Class
