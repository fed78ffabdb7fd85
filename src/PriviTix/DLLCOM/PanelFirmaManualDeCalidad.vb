' Runs the signing of the quality manual. FirmarManualDeCalidad shows a dialog; if the user
' chooses to sign, preparemanualdecalidadtiff writes the customer's details onto an embedded page
' image, combines it with a second embedded image into a TIFF and converts that to PDF bytes. The
' user then picks a certificate, the PDF is signed with _rutaManualDeCalidad as its output path,
' and enviarManualPorCorreo mails that file to each fixed recipient. Whether a signed manual
' exists is judged only by that file's presence, unless SkipFirmaManual is set. On success
' CuentaExplotacion is built from the dialog data; when the user skips or declines it is Nothing.
Imports GalreTec
Imports System.IO
Imports System.Net.Mail
Imports System.Text
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports TiffImage
Namespace DLLCOM
Class PanelFirmaManualDeCalidad
    ''' <summary>
    ''' Path of the signed PDF under the user's roaming application data; EstaFirmadoManual checks
    ''' for this file, and a failed mail send deletes it.
    ''' </summary>
    Private _rutaManualDeCalidad As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex", My.Resources.C_APPLICATION_NAME_CONFIG, "Mdc.pdf")
    Private _estafirmadoManual As Boolean
    Private _skipFirmaManual As Boolean
    Private _CuentaExplotacion As CCuentaExplotacion
    Private mbytes As Byte() = System.Text.Encoding.ASCII.GetBytes("SMTP_PASSWORD")

    Public Sub New()
        CuentaExplotacion = Nothing
        Me.SkipFirmaManual = False
    End Sub

    Public Property SkipFirmaManual As Boolean
        Get
            Return Me._SkipFirmaManual
        End Get
        Set(value As Boolean)
            Me._SkipFirmaManual = value
        End Set
    End Property

    ''' <summary>
    ''' True when signing was skipped or the signed PDF is on disk; neither the file's contents nor
    ''' its signature is examined.
    ''' </summary>
    Friend ReadOnly Property EstaFirmadoManual As Boolean
        Get
            If Me._SkipFirmaManual Then
                Return True
            End If
            Return System.IO.File.Exists(_rutaManualDeCalidad)
        End Get
    End Property

    Public Property CuentaExplotacion() As CCuentaExplotacion
        Get
            Return Me._CuentaExplotacion
        End Get
        Set(value As CCuentaExplotacion)
            Me._CuentaExplotacion = value
        End Set
    End Property

    Friend Sub FirmarManualDeCalidad()
        Dim frm = New ManualDeCalidadWindow()
        frm.ShowDialog()
        ' A skip clears any earlier account and makes EstaFirmadoManual report True for as long as
        ' SkipFirmaManual stays set.
        If frm.SkipFirmaManual Then
            CuentaExplotacion = Nothing
            Me.SkipFirmaManual = frm.SkipFirmaManual
            Return
        End If
        If frm.FirmarManual = True Then
            ' The PDF is built before a certificate is chosen, so cancelling the certificate
            ' picker discards it and leaves CuentaExplotacion as it was.
            Dim manualTiff As Byte() = preparemanualdecalidadtiff(frm.DatosCliente)
            Dim pdfsign As New SignPdf()
            Dim certificate As String = selectcertificate()
            If String.IsNullOrEmpty(certificate) Then Return
            If Not pdfsign.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName) Then MsgBox("No se tiene licencia correcta para firmal el PDF.")
            pdfsign.ps_location = frm.DatosCliente.Ciudad
            pdfsign.ps_reason = "Firma manual de calidad DigiFactIn 4"
            pdfsign.SignPDF(manualTiff, "", True, certificate, "256", _rutaManualDeCalidad, "", True, "", True, False, False, "", "", True, False, False, 10, False, "", "", "", False, True, 3.5, 10.5, 15, 2, False, 0, "", False, False, False, 0, Nothing)
            ' On a failed send this returns without the success message or account, and by then
            ' enviarManualPorCorreo has deleted the signed file and set the skip flag.
            If Not enviarManualPorCorreo(frm.DatosCliente) Then Return
            MessageBox.Show("El manual de calidad ha sido firmado con éxito", "Lorvivex - Digifactin")
            CuentaExplotacion = New CCuentaExplotacion(CEmpresa.Persona.Juridica, CCuentaExplotacion.EPeriodoTributario.Trismestral, frm.DatosCliente.CIFNIF, frm.DatosCliente.Empresa, frm.DatosCliente.Direccion, frm.DatosCliente.CodigoPostal, frm.DatosCliente.Ciudad, frm.DatosCliente.Provincia)
        Else
            CuentaExplotacion = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Draws each mapped field of cliente in gray 12-point Arial inside its DictionaryManualValues
    ''' rectangle on the embedded page image. It then combines that image with a second embedded
    ''' image into a TIFF in the temp folder, converts the TIFF to PDF bytes and deletes the temp
    ''' file.
    ''' </summary>
    Private Function preparemanualdecalidadtiff(ByVal cliente As Datoscliente) As Byte()

        Dim dic = New DictionaryManualValues()
        ' Resource names include the PriviTix prefix; if the name does not match an embedded file,
        ' GetManifestResourceStream returns Nothing and the next line fails.
        Dim streamTiff As Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("PriviTix.mdc_tif_final.tif")
        Dim bmpTiff As System.Drawing.Bitmap = System.Drawing.Image.FromStream(streamTiff)
        Dim fuente As Font = New Font("Arial", 12)
        Using gr As Graphics = Graphics.FromImage(bmpTiff)
            gr.SmoothingMode = SmoothingMode.AntiAlias
            gr.InterpolationMode = InterpolationMode.HighQualityBicubic
            gr.PixelOffsetMode = PixelOffsetMode.HighQuality
            For Each dato As KeyValuePair(Of String, RectangleF) In dic
                Dim txt As String = String.Empty
                Dim rec As New RectangleF
                ' Keys without a case here, such as Firma, leave txt empty and rec as an empty
                ' rectangle, so nothing visible is drawn for them.
                Select Case dato.Key
                    Case "Empresa"
                        txt = cliente.Empresa
                        rec = dato.Value
                    Case "Responsable"
                        txt = cliente.Responsable
                        rec = dato.Value
                    Case "Email"
                        txt = cliente.CorreoElectronico
                        rec = dato.Value
                    Case "Direccion"
                        txt = cliente.Direccion
                        rec = dato.Value
                    Case "CodigoPostal"
                        txt = cliente.CodigoPostal
                        rec = dato.Value
                    Case "Provincia"
                        txt = cliente.Provincia
                        rec = dato.Value
                    Case "CIFNIF"
                        txt = cliente.CIFNIF
                        rec = dato.Value
                    Case "Ciudad"
                        txt = cliente.Ciudad
                        rec = dato.Value
                    Case "Fecha"
                        ' Uses the machine's current date in its short date format, not a value
                        ' from the dialog.
                        txt = DateTime.Now.ToShortDateString
                        rec = dato.Value
                End Select
                gr.DrawString(txt, fuente, Brushes.Gray, rec)
            Next
            gr.Flush()
        End Using

        'simulando formato tiff final
        Dim streamTiff3 = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("PriviTix.mdc_tif.tif")
        streamTiff3.Position = 0
        Dim imageTiff3 As System.Drawing.Image = Drawing.Image.FromStream(streamTiff3)

        ' tiffmanual wraps the second embedded image and tiffinput the filled page, which
        ' MergeToFile combines with it into outputpath.
        Dim tiffmanual = New TiffImage.InMemoryTiff(imageTiff3)
        Dim tiffinput = New TiffImage.InMemoryTiff(bmpTiff)


        Dim outputpath = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName)
        tiffmanual.MergeToFile(outputpath, {tiffinput.Image})
        ' The images, streams and font are released here, before the temp file is reopened below.
        streamTiff3.Dispose()
        imageTiff3.Dispose()
        tiffmanual.Dispose()
        tiffinput.Dispose()
        bmpTiff.Dispose()
        streamTiff.Dispose()
        fuente.Dispose()
        Dim pdfBytes As Byte()
        Dim streamsalida As New MemoryStream
        Using outputfilestream = File.OpenRead(outputpath)
            ' Sizes the MemoryStream to the file length and reads directly into its buffer; the
            ' stream is rewound afterwards so the converter starts at byte 0.
            streamsalida.SetLength(outputfilestream.Length)
            outputfilestream.Read(streamsalida.GetBuffer, 0, outputfilestream.Length)
            Dim pdfNet = New RalraNix.PdfNet()
            pdfNet.ValidarLicencia(M_Global.ControlLicencia._VersionId, M_Global.ControlLicencia._MayorVersion, M_Global.ControlLicencia._ModeId, M_Global.ControlLicencia._ProductName)
            streamsalida.Position = 0
            pdfBytes = pdfNet.ConvertirImagenAPDF(streamsalida, "")
        End Using
        streamsalida.Dispose()
        ' The temp TIFF is removed once converted, so only the PDF bytes leave this method.
        File.Delete(outputpath)

        Return pdfBytes

    End Function


    ''' <summary>
    ''' A positive return code yields an empty string and shows the library's last error unless the
    ''' code is the cancel value; any other code returns the name left in strcertName.
    ''' </summary>
    Private Function selectcertificate() As String
        Dim certificateobj = New LorroRa.CertificarDoc()
        Dim strcertName As String = String.Empty

        Dim returnvalue = certificateobj.SeleccionarCertificado(strcertName)

        If returnvalue > 0 Then
            If returnvalue <> 5 Then 'Cancelado por el usuario.
                MessageBox.Show(certificateobj.UltimoError)
            End If
            Return String.Empty
        End If
        Return strcertName
    End Function

    ''' <summary>
    ''' Sends one mail per recipient, in order, each with the signed PDF attached and the customer
    ''' data in the body, over SMTP on port 25 without SSL and with a 10-second timeout. The first
    ''' failure logs the exception, deletes the signed PDF, sets the skip flag and returns False, so
    ''' earlier recipients may already have the mail.
    ''' </summary>
    Private Function enviarManualPorCorreo(ByVal cliente As Datoscliente) As Boolean


        Dim correos = {"info@vendor.example", "administracion@mail.vendor.example"}
        For Each correo In correos
            Try
                ' A new attachment is created for each recipient because it is disposed at the end
                ' of each iteration.
                Using adjunto As Attachment = New Attachment(_rutaManualDeCalidad, "application/pdf")

                Using clientSMTP As New SmtpClient
                clientSMTP.Port = 25
                clientSMTP.Host = "smtp.vendor.example"
                clientSMTP.EnableSsl = False
                clientSMTP.Timeout = 10000
                clientSMTP.DeliveryMethod = SmtpDeliveryMethod.Network
                clientSMTP.UseDefaultCredentials = False
                clientSMTP.Credentials = New System.Net.NetworkCredential("info@vendor.example", System.Text.Encoding.ASCII.GetString(mbytes))

                Dim cuerpoBody As New StringBuilder
                cuerpoBody.AppendLine($"Empresa: {cliente.Empresa}")
                cuerpoBody.AppendLine($"CIF/NIF: {cliente.CIFNIF}")
                cuerpoBody.AppendLine($"Responsable: {cliente.Responsable}")
                cuerpoBody.AppendLine($"Correo Electrónico: {cliente.CorreoElectronico}")
                cuerpoBody.AppendLine($"Dirección: {cliente.Direccion}")
                cuerpoBody.AppendLine($"Código Postal: {cliente.CodigoPostal}")
                cuerpoBody.AppendLine($"Ciudad: {cliente.Ciudad}")
                cuerpoBody.AppendLine($"Provincia {cliente.Provincia}")
                Using correoMdC As New MailMessage("info@vendor.example", correo, $"Manual de calidad {cliente.CorreoElectronico}", cuerpoBody.ToString)
                correoMdC.BodyEncoding = System.Text.Encoding.UTF8
                correoMdC.DeliveryNotificationOptions = DeliveryNotificationOptions.OnFailure 'las notificaciones se envía si hay errores al entregar el cc
                correoMdC.Attachments.Add(adjunto)
                clientSMTP.Send(correoMdC)
                End Using
                End Using
                End Using

            Catch ex As Exception
                Log(ex)
                cleanrubbishfiles()
                ' Setting the skip flag makes EstaFirmadoManual return True even though the signed
                ' file was just deleted.
                Me._SkipFirmaManual = True
                Return False
            End Try
        Next
        Return True
    End Function

    ''' <summary>
    ''' Any delete error is swallowed, so the caller still gets False and the original exception is
    ''' the one that was logged.
    ''' </summary>
    Private Sub cleanrubbishfiles()
        Try
            IO.File.Delete(_rutaManualDeCalidad)
        Catch ex As Exception

        End Try
    End Sub

End Class

End Namespace
