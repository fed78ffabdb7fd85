' Lets the user pick a scanned PDF, checks whether it needs a password, and fills DispositivoPDF
' with its signature certificate data, its Producer and Creator metadata, and the file owner's
' account name. ObtenerDatosPDF drives the sequence: choose the file, run ValidarTieneContraseña
' (which also loads the bytes into _PDFByte), then run GetDatos, which reads from _PDFByte and
' _ArchivoPDF. The password given to the constructor is passed to every library call. Failures are
' shown in a message box and reported as False.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Windows

Friend Class CargarDatosDesdePDFHelper
    ''' <summary>
    ''' Holds the results. Its PassWordEncriptacion also serves as input, set by the constructor and
    ''' read by every library call.
    ''' </summary>
    Public DispositivoPDF As New Lorvivex.DigiFactIn.HotFolder.Config.Dispositivo
    ''' <summary>
    ''' Set only inside ValidarTieneContraseña, which runs before GetDatos, so the metadata and
    ''' certificate readers always see the chosen file's bytes.
    ''' </summary>
    Private _PDFByte As Byte()
    Private _CarpetaOrigen As String = String.Empty
    Private _ArchivoPDF As String = String.Empty

    ''' <summary>
    ''' With an empty folder the dialog opens in its default directory. With an empty password,
    ''' protected PDFs are rejected in ValidarTieneContraseña.
    ''' </summary>
    Public Sub New(Optional ByVal CarpetaOrigen As String = "", Optional ByVal PassWord As String = "")
        _CarpetaOrigen = CarpetaOrigen
        DispositivoPDF.PassWordEncriptacion = PassWord
    End Sub

    ''' <summary>
    ''' Returns an empty string when the user cancels, and ObtenerDatosPDF treats that as nothing to
    ''' do.
    ''' </summary>
    Private Function ObtenerPDFSeleccionado() As String
        Dim PDFSeleccionado As String = String.Empty
        Dim openFileDialog As New Forms.OpenFileDialog With {
            .Title = "Seleccionar PDF digitalizado por el dipositivo a monitorizar",
            .Multiselect = False
        }

        If Not String.IsNullOrEmpty(_CarpetaOrigen) Then
            openFileDialog.InitialDirectory = _CarpetaOrigen
        End If

        If openFileDialog.ShowDialog = Forms.DialogResult.OK Then
            PDFSeleccionado = openFileDialog.FileName
        End If

        Return PDFSeleccionado
    End Function

    Private Sub ObtenerPDFByte(ByVal ArchivoPDF As String)
        _PDFByte = UseLibrerias.UsePdfSing.GetPDFBytes(ArchivoPDF)
    End Sub

    ''' <summary>
    ''' Returns True only when a file was chosen, the password check passed and every read in
    ''' GetDatos finished. Cancelling returns False without a message. An exception partway through
    ''' GetDatos can leave DispositivoPDF partly filled.
    ''' </summary>
    Public Function ObtenerDatosPDF() As Boolean
        Dim TodoCorrecto As Boolean = False
        Try
            _ArchivoPDF = ObtenerPDFSeleccionado()
            If String.IsNullOrEmpty(_ArchivoPDF) Then Return TodoCorrecto
            TodoCorrecto = ValidarTieneContraseña()
            If Not TodoCorrecto Then Return TodoCorrecto
            GetDatos()
        Catch ex As Exception : MessageBox.Show(ex.Message) : TodoCorrecto = False
        End Try
        Return TodoCorrecto
    End Function

    Private Sub GetDatos()
        getCertificado()
        GetMetadatoProductorPDF()
        GetMetadatoProductorAplicacion()
        GetAutor()
    End Sub

    ''' <summary>
    ''' Has three outcomes. An unprotected file loads its bytes and returns True. A protected file
    ''' with no password shows a message and returns False without loading bytes. A protected file
    ''' with a password loads its bytes and returns the result of ValidarEncriptacion.
    ''' </summary>
    Private Function ValidarTieneContraseña() As Boolean
        Dim TodoCorrecto As Boolean = False
        If UseLibrerias.UsePdfSing.TieneContraseñaPDF(_ArchivoPDF) Then
            If String.IsNullOrEmpty(DispositivoPDF.PassWordEncriptacion) Then
                MessageBox.Show("El archivo seleccionado tiene contraseña de encriptación." & vbCr &
                            "Rellene el campo Contraseña y vuelva a pulsar el botón", "PDF con contraseña", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                Return False
            Else
                ' The bytes must be loaded first because ValidarEncriptacion tests the password
                ' against _PDFByte, not against the path.
                ObtenerPDFByte(_ArchivoPDF)
                TodoCorrecto = ValidarEncriptacion()
            End If
        Else
            ObtenerPDFByte(_ArchivoPDF)
            TodoCorrecto = True
        End If
        Return TodoCorrecto
    End Function

    Private Function ValidarEncriptacion() As Boolean
        If Not UseLibrerias.UsePdfSing.ComprobarPassWord(_PDFByte, DispositivoPDF.PassWordEncriptacion) Then
            MessageBox.Show("Contraseña PDF no Válida." & vbCr &
                            "Introduzca Contraseña correcta y vuelva a pulsar el botón", "PDF con contraseña", MessageBoxButton.OK, MessageBoxImage.Asterisk)
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub getCertificado()
        Dim cert As String = UseLibrerias.UsePdfSing.ObtenerDatoCertificado(_PDFByte, DispositivoPDF.PassWordEncriptacion)
        DispositivoPDF.Certificado = cert
    End Sub

    Private Sub GetMetadatoProductorPDF()
        Dim MtdProductorPdf As String = UseLibrerias.UsePdfSing.ObtenerMetadato(_PDFByte, "Producer", DispositivoPDF.PassWordEncriptacion)
        DispositivoPDF.MetadatoProductorPdf = MtdProductorPdf
    End Sub

    Private Sub GetMetadatoProductorAplicacion()
        Dim MtdProductorAplicacion As String = UseLibrerias.UsePdfSing.ObtenerMetadato(_PDFByte, "Creator", DispositivoPDF.PassWordEncriptacion)
        DispositivoPDF.MetadatoAplicacionPdf = MtdProductorAplicacion
    End Sub

    Private Sub GetAutor()
        Dim Usuario As String = GetOwner(_ArchivoPDF)
        DispositivoPDF.UsuarioDispositivo = Usuario
    End Sub

    ''' <summary>
    ''' Throws ArgumentException for an empty name or a missing file. ObtenerDatosPDF catches it and
    ''' shows the message.
    ''' </summary>
    Private Function GetOwner(ByVal fileName As String) As String
        If String.IsNullOrEmpty(fileName) Then Throw New ArgumentException("No se ha especificado archivo alguno.")

        If Not File.Exists(fileName) Then Throw New ArgumentException(" No existe el archivo")
        Dim di As New DirectoryInfo(fileName)
        ' Translates the owner's security identifier into an account name.
        Return di.GetAccessControl().GetOwner(GetType(NTAccount)).Value
    End Function

End Class
