' Pairs a scanned TIFF with a PDF of the same base name in the same folder, builds either path by
' swapping the extension, and checks whether a PDF came from this application. One PDF check reads
' a secure token. The other reads the file's metadata after validating the PDF library license. On
' failure these checks append a message to the shared DLLCOM.CUserFact.MensajesError and return
' False, so callers read that text after the call.
Imports DigiFactIn.DatosAInterpretar

Friend Module ControlArchivoOrigenPorTipoDocumento
    Public Function ExistePDFdelTIFF(RutaTiFF As String) As Boolean
        Dim vRes As Boolean = False
        If String.IsNullOrEmpty(RutaTiFF) Then
            Return False
        End If
        ' Example: C:\scan\doc1.tif leads to a check for C:\scan\doc1.pdf.
        If System.IO.File.Exists(IO.Path.Combine(IO.Path.GetDirectoryName(RutaTiFF), IO.Path.GetFileNameWithoutExtension(RutaTiFF) & ".pdf")) Then
            vRes = True
        End If

        Return vRes
    End Function
    Public Function ExisteTIFFdelPDF(RutaPDF As String) As Boolean
        Dim vRes As Boolean = False
        If String.IsNullOrEmpty(RutaPDF) Then
            Return False
        End If
        ' Both .tif and .tiff count here, but GetRutaTIFdesdePDF below always builds the .tif
        ' name, so a pair found only through .tiff will not match that path.
        If System.IO.File.Exists(IO.Path.Combine(IO.Path.GetDirectoryName(RutaPDF), IO.Path.GetFileNameWithoutExtension(RutaPDF) & ".tif")) _
        OrElse System.IO.File.Exists(IO.Path.Combine(IO.Path.GetDirectoryName(RutaPDF), IO.Path.GetFileNameWithoutExtension(RutaPDF) & ".tiff")) Then
            vRes = True
        End If

        Return vRes
    End Function
 
    Public Function GetRutaPDFdesdeTIFF(RutaTiFF As String) As String
        Dim vRes As String = ""
        If String.IsNullOrEmpty(RutaTiFF) Then
            Return vRes
        End If
        vRes = IO.Path.Combine(IO.Path.GetDirectoryName(RutaTiFF), IO.Path.GetFileNameWithoutExtension(RutaTiFF) & ".pdf")

        Return vRes
    End Function
    Public Function GetRutaTIFdesdePDF(RutaPDF As String) As String
        Dim vRes As String = ""
        If String.IsNullOrEmpty(RutaPDF) Then
            Return vRes
        End If
        vRes = IO.Path.Combine(IO.Path.GetDirectoryName(RutaPDF), IO.Path.GetFileNameWithoutExtension(RutaPDF) & ".tif")

        Return vRes
    End Function
    Public Function DocumentoConTokenSeguro(ByVal sRutaPDF As String) As Boolean


        Dim wsd As New PrileZo.SecureDoc
        Return wsd.IsSetSecureToken(sRutaPDF, "")

    End Function
    Public Function DocumentoConTokenSeguroMensaje(ByVal sRutaPDF As String) As Boolean
        If Not DocumentoConTokenSeguro(sRutaPDF) Then
            DLLCOM.CUserFact.MensajesError &= vbCrLf & "El Pdf: """ & sRutaPDF & """ no ha sido digitalizado por DigiFactIn" & vbCrLf
            Return False
        End If
        Return True

    End Function
    Public Function DocumentoConMetadatos(ByVal sRutaPDF As String) As Boolean
        Dim res As Boolean = True
        Dim hs As New Hashtable
        Dim wp As New RalraNix.PdfNet()
        wp.ValidarLicencia(ControlLicencia._VersionId, ControlLicencia._MayorVersion, ControlLicencia._ModeId, ControlLicencia._ProductName)
        Dim r As Integer = wp.LeerMetadatos(sRutaPDF, hs)
        ' A positive return from LeerMetadatos marks a read failure. The table may then be empty,
        ' in which case the check below fails too and a second message is appended.
        If r > 0 Then
            DLLCOM.CUserFact.MensajesError &= vbCrLf & "El Pdf: """ & sRutaPDF & """ no ha sido creado por DigiFactIn" & vbCrLf
            res = False
        End If
        ' The file is accepted only when the homologation entry equals the fixed reference and the
        ' software entry starts with the configured application name. A missing key gives Nothing
        ' from the Hashtable and fails the test.
        If IsNothing(hs.Item("Referencia de Homologacion")) OrElse hs.Item("Referencia de Homologacion") <> "0520A319F218D85C" OrElse hs.Item("Software+Version") Is Nothing OrElse hs.Item("Software+Version").ToString.StartsWith(My.Resources.ResourceManager.GetString("C_APPLICATION_NAME_CONFIG")) = False Then
            DLLCOM.CUserFact.MensajesError &= vbCrLf & "El Pdf: """ & sRutaPDF & """ no ha sido digitalizado por DigiFactIn" & vbCrLf
            res = False
        End If

        Return res
    End Function
End Module
