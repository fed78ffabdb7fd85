' Wraps the SignPdf class from GalreTec. The constructor creates the instance and validates its
' licence, and each method then delegates to it. The methods use the backing field directly, so
' they depend on the constructor having created it. The property applies the same lazy creation on
' access.
Imports System.IO
Imports GalreTec
Imports System.Windows

Public Class ntnUsePdfSing
    Private _ntnPdfSing As SignPdf
    ''' <summary>
    ''' Creates the instance and validates its licence only while the field is empty. Later calls
    ''' return the same instance.
    ''' </summary>
    Public ReadOnly Property ntnPdfSing As SignPdf
        Get
            If _ntnPdfSing Is Nothing Then
                _ntnPdfSing = New SignPdf
                _ntnPdfSing.ValidarLicencia(86, 4, 2, "Digifactin Digitalizar")
            End If
            Return _ntnPdfSing
        End Get
    End Property

    Public Metadatos_Eni As New List(Of SignPdf.MetadatosENI)
    Public ENI As Boolean = False

    ''' <summary>
    ''' FileShare.ReadWrite lets the file be read even while another process holds it open for
    ''' writing.
    ''' </summary>
    Public Function GetPDFBytes(ByVal strRutaPdf As String) As Byte()
        Dim pdfbytes As Byte()
        Using FileStream As FileStream = File.Open(strRutaPdf, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            FileStream.Position = 0 'Reinicia la posición del flujo de datos
            pdfbytes = _ntnPdfSing.ToByteArray(FileStream)
        End Using
        Dim tamArchivo As Integer = pdfbytes.Length
        Return pdfbytes
    End Function

    Public Function ObtenerMetadato(ByVal PdfByte As Byte(), ByVal key As String,
                                    Optional ByVal Pwd As String = "") As String

        ' Removes null characters and then surrounding whitespace. For example, a value of
        ' "Scanner" followed by a null and a space becomes "Scanner".
        Return _ntnPdfSing.GetMetadata(PdfByte, key, Pwd).Replace(vbNullChar, "").Trim
    End Function

    ''' <summary>
    ''' If creation or licence validation throws, a message is shown and construction still
    ''' completes.
    ''' </summary>
    Sub New()
        Try
            If _ntnPdfSing Is Nothing Then
                _ntnPdfSing = New SignPdf
                _ntnPdfSing.ValidarLicencia(86, 4, 2, "Digifactin Digitalizar")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Public Function ComprobarPassWord(ByVal PdfByte As Byte(), ByVal Password As String) As Boolean
        Return _ntnPdfSing.ComprobarContraseñaValidar(PdfByte, Password)
    End Function

    Public Function ObtenerDatoCertificado(ByVal PdfByte As Byte(), ByVal Password As String) As String
        Return _ntnPdfSing.GetDatoSignature(PdfByte, Password)
    End Function

    ''' <summary>
    ''' The argument is a file path, not bytes.
    ''' </summary>
    Public Function TieneContraseñaPDF(ByVal PdfByte As String) As Boolean
        Return _ntnPdfSing.tieneContraseña(PdfByte)
    End Function

End Class
