' Exposes one GalreTec.SignPdf instance, which is created and licence-validated in the constructor
' or on first access to the property, and forwards PDF operations to it. GetPDFBytes turns a file
' path into the byte array that ObtenerMetadato, ComprobarPassWord and ObtenerDatoCertificado each
' take as input. Those methods use the backing field directly rather than the property, so they
' rely on the constructor having created it.
Imports System.Windows.Forms

Public Class ntnUsePdfSing

    Private _ntnPdfSing As GalreTec.SignPdf
    Public Metadatos_Eni As New List(Of GalreTec.SignPdf.MetadatosENI)
    Public ENI As Boolean = False
    Public ReadOnly Property ntnPdfSing As GalreTec.SignPdf
        Get
            If _ntnPdfSing Is Nothing Then
                _ntnPdfSing = New GalreTec.SignPdf
                _ntnPdfSing.ValidarLicencia(CInt(86), CInt(4), CInt(2), "Digifactin Digitalizar")
            End If
            Return _ntnPdfSing
        End Get
    End Property

    Public Sub New()
        Try
            If _ntnPdfSing Is Nothing Then
                _ntnPdfSing = New GalreTec.SignPdf
                _ntnPdfSing.ValidarLicencia(CInt(86), CInt(4), CInt(2), "Digifactin Digitalizar")
            End If
        Catch ex As Exception
            ' Errors from creation or licence validation are shown in a message box and not
            ' rethrown, so construction still completes.
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Public Function GetPDFBytes(ByVal strRutaPdf As String) As Byte()
        Dim byteArray() As Byte

        ' Throws if the file is missing. The file is opened for reading only and shared with
        ' other readers and writers.
        Using stream = System.IO.File.Open(strRutaPdf, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            stream.Position = 0

            byteArray = _ntnPdfSing.ToByteArray(stream)
        End Using

        ' An empty file yields a zero-length array, which is reported as ExcepcionArchivo carrying
        ' the path instead of being returned.
        If (byteArray.Length = 0) Then
            throw New ExcepcionArchivo(MensajesExcepcionArchivo.DevolverMensaje(4, ""), strRutaPdf)
        End If

        Return byteArray
    End Function

    Public Function ObtenerMetadato(ByVal PdfByte() As Byte, ByVal key As String, Optional ByVal Pwd As String = "") As String
        Dim valuereturn = _ntnPdfSing.GetMetadata(PdfByte, key, Pwd)
        ' Null or empty values are returned unchanged; otherwise NUL characters are removed before
        ' trimming, so "ABC" followed by two NULs and a space becomes "ABC".
        If Not String.IsNullOrEmpty(valuereturn) Then
            valuereturn = valuereturn.Replace(Chr(0), "")
            valuereturn = valuereturn.Trim
        End If
        Return valuereturn
    End Function

    Public Function ComprobarPassWord(ByVal PdfByte() As Byte, ByVal Password As String) As Boolean
        Return _ntnPdfSing.ComprobarContraseñaValidar(PdfByte, Password)
    End Function

    Public Function ObtenerDatoCertificado(ByVal PdfByte() As Byte, ByVal Password As String) As String
        Return _ntnPdfSing.GetDatoSignature(PdfByte, Password)
    End Function

End Class
