' Splits a multi-page TIFF, or a PDF held as bytes, into several documents, cutting at a fixed
' page count, at separator sheets, or at pages that carry a barcode, and writes each piece as a
' PDF, signed through oSignPdf when requested. Public entry points that take a path or a byte
' array first store shared state (DirectorioLote, RutaImagen and the ENI metadata fields) and then
' hand a stream or byte array to a worker. The image workers group frames with WPF TIFF encoders,
' while the PDF workers ask oSignPdf to cut the document at computed page numbers. Separator pages
' are found in one of two ways: BuscarPatron compares the bottom of a rendered page with a
' reference image, and EsPatronSeparador measures dark bytes in a region of a FreeImage page whose
' settings come from an ini file. Output names come from the source name plus a counter, or from a
' sanitized barcode text, and results come back as a list of paths, with an error text in place of
' a path when signing fails.
Imports FreeImageAPI
Imports ValneRo
Imports RalraNix
Imports GalreTec
Imports ZXing
Imports ZXing.Common
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing
Imports PdfSharp
Imports System.Windows.Media.Imaging
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports GartaRia
Imports GalreTec.SignPdf
Imports PrileZo
Imports System.Linq

Public Class Separador


    ''' <summary>
    ''' Ratio between dots per metre and dots per inch: a page at 7874 dots per metre is 7874 /
    ''' 39.37 = 200 dpi.
    ''' </summary>
    Private Const C_PULGADAXMETRO As Double = 39.37
    ''' <summary>
    ''' Last result list of the path-based and separator entry points. PorPaginaSeparadora(String)
    ''' returns whatever PorPaginaSeparadoraDesdeImagen left here, so a call that cannot open its
    ''' TIFF hands back the previous call's list.
    ''' </summary>
    Dim Resultado As New List(Of String)
    ''' <summary>
    ''' Shared by every worker; its ValidarLicencia is called with the four license fields before
    ''' each conversion or signature.
    ''' </summary>
    Dim oSignPdf As New SignPdf
    Dim oPdfNet As New PdfNet
    ''' <summary>
    ''' Output folder for split PDFs. Entry points fill it with the source file's folder only when
    ''' it is empty, so a value set once by the caller or by a first call is kept for later calls on
    ''' the same instance. While it stays empty, the naming steps produce an empty path.
    ''' </summary>
    Public DirectorioLote As String = String.Empty
    ''' <summary>
    ''' Passed as the certificate argument to every SignPDF call.
    ''' </summary>
    Public Certificado As String = ""
    ''' <summary>
    ''' Source path used only to build output names. An empty value makes the page-count split name
    ''' files by timestamp and makes the barcode split drop the source-name part.
    ''' </summary>
    Public RutaImagen As String = ""
    ''' <summary>
    ''' License parameters forwarded to ValidarLicencia on oSignPdf and oPdfNet before each use;
    ''' ValidarLicencia below replaces these defaults.
    ''' </summary>
    Dim idVersion As Integer = 83
    Dim MayorVersion As Integer = 4
    Dim ModeId As Integer = 2
    Dim ProgramName As String = "DigiFactIn"

    ''' <summary>
    ''' ENI flag and its two metadata objects, stored by the public entry points and read by the
    ''' stream and PDF workers, which append both objects to oSignPdf.ENI_Metadata before each
    ''' signature.
    ''' </summary>
    Private MetaENI As Boolean = False
    Private MetaENIOrgano As MetadatosENI
    Private MetaENITipoDocumental As MetadatosENI


    ''' <summary>
    ''' FreeImageHelper.Instance is called here, so it has run before any FreeImage call in the
    ''' methods below.
    ''' </summary>
    Sub New()
        FreeImageHelper.Instance()
    End Sub

    ''' <summary>
    ''' Only stores the values; they take effect at the next ValidarLicencia call made before a
    ''' conversion or signature.
    ''' </summary>
    Public Sub ValidarLicencia(ByVal VersionID As Int32, MajorVersion As Integer, ModelId As Integer, ProgramName As String)
        idVersion = VersionID
        MayorVersion = MajorVersion
        ModeId = ModelId
        Me.ProgramName = ProgramName
    End Sub


    ''' <summary>
    ''' Reads the whole file into memory, records the shared naming and metadata state, splits
    ''' through the stream overload and, when asked, deletes the source. The deletion happens only
    ''' after every output is produced, so an exception during the split leaves the source in place.
    ''' </summary>
    Public Function PorNumeroDePaginas(strRutaImagen As String, num As Integer, firmar As Boolean, OpcionesFirma As OpcionesFirma.PropiedadesFirma, eliminarArchivoOrigen As Boolean, ENI As Boolean, ENIOrgano As MetadatosENI, ENITipoDocumental As MetadatosENI, Optional ByVal MachineSerialNumber As List(Of String) = Nothing) As List(Of String)
        Dim NomPdf As String = Path.Combine(Path.GetDirectoryName(strRutaImagen), Date.Now.ToString("ddMMyyyyHHmmssfff"))
        Dim memoryStream = New MemoryStream()
        ' The buffer is sized to the file and filled through GetBuffer, so the stream's Position
        ' stays at 0 for the decoder.
        Using stream = File.OpenRead(strRutaImagen)
            memoryStream.SetLength(stream.Length)
            stream.Read(memoryStream.GetBuffer(), 0, Fix(stream.Length))
        End Using

        If String.IsNullOrEmpty(DirectorioLote) Then
            DirectorioLote = Path.GetDirectoryName(strRutaImagen)
        End If
        RutaImagen = strRutaImagen
        MetaENI = ENI
        MetaENIOrgano = ENIOrgano
        MetaENITipoDocumental = ENITipoDocumental

        ' MachineSerialNumber is forwarded as the worker's MetadataAdicional, which reaches
        ' SignPDF.
        Dim lst = PorNumeroDePaginas(memoryStream, num, firmar, OpcionesFirma, MachineSerialNumber)
        If eliminarArchivoOrigen Then File.Delete(strRutaImagen)
        Return lst
    End Function

    ''' <summary>
    ''' Cuts the TIFF into consecutive chunks of num pages. Frames are added to a WPF encoder, which
    ''' is flushed into one output when num frames have gathered or the last page is reached. With 7
    ''' pages and num = 3, flushes after indexes 2, 5 and 6 give _1 (3 pages), _2 (3 pages) and _3
    ''' (1 page). With num = -1 or 0, page_enc never matches, so the whole TIFF becomes one output,
    ''' named without a suffix for -1.
    ''' </summary>
    Public Function PorNumeroDePaginas(imageStream As MemoryStream, num As Integer, firmar As Boolean, OpcionesFirma As OpcionesFirma.PropiedadesFirma, Optional ByVal MetadataAdicional As List(Of String) = Nothing) As List(Of String)
        Dim decoder As TiffBitmapDecoder

        decoder = New TiffBitmapDecoder(imageStream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.Default)
        Dim totalPages As Integer = decoder.Frames.Count
        Dim result As New List(Of String)
        Dim encoder As TiffBitmapEncoder

        encoder = New TiffBitmapEncoder()

        Dim tiffAdded As Stream = Nothing
        ' page_enc counts the frames of the current chunk starting at 1. IdArch numbers the chunks
        ' and, although it is a String, grows 1, 2, 3, because += with a numeric operand adds.
        Dim page_enc = 1
        Dim IdArch As String
        IdArch = 1

        For Contador As Integer = 0 To totalPages - 1
            Dim temporary As BitmapSource = decoder.Frames(Contador)
            Dim bmp = BitmapFromSource(temporary)
            encoder.Frames.Add(temporary)
            ' Or evaluates both sides; either condition closes the chunk.
            If page_enc = num Or Contador = totalPages - 1 Then
                tiffAdded = New MemoryStream()
                encoder.Save(tiffAdded)
                ' Outputs are built only when firmar is True. Otherwise the frames are still
                ' grouped and then discarded, and the returned list stays empty.
                If firmar Then
                    oSignPdf.ValidarLicencia(idVersion, MayorVersion, ModeId, ProgramName)
                    oPdfNet.ValidarLicencia(idVersion, MayorVersion, ModeId, ProgramName)
                    Dim pdf() As Byte = oPdfNet.ConvertirImagenAPDF(tiffAdded, "", "tif")

                    Dim firmado As Boolean
                    Dim NomArchTemp = String.Empty
                    If Not String.IsNullOrEmpty(Me.DirectorioLote) Then
                        If RutaImagen <> "" Then
                            ' num = -1 means a single output, so no _n suffix is added. Otherwise
                            ' the suffix is the chunk number, so scan.tif split into threes yields
                            ' scan_1.pdf, scan_2.pdf and so on.
                            If num = -1 Then
                                NomArchTemp = Path.Combine(Me.DirectorioLote, $"{Path.GetFileNameWithoutExtension(RutaImagen)}.pdf")
                            Else
                                NomArchTemp = Path.Combine(Me.DirectorioLote, $"{Path.GetFileNameWithoutExtension(RutaImagen) & "_" & IdArch}.pdf")
                            End If
                            NomArchTemp = Path.Combine(Path.GetDirectoryName(NomArchTemp), Path.GetFileName(NomArchTemp).Replace("/", "-"))
                        Else
                            ' Without a source path, the name is the current time down to
                            ' milliseconds.
                            NomArchTemp = Path.Combine(Me.DirectorioLote, $"{Date.Now.ToString("ddMMyyyyHHmmssfff")}.pdf")
                        End If
                    End If

                    ' Appended before every output, so the two objects are added once per chunk.
                    If MetaENI Then
                        oSignPdf.ENI_Metadata.Add(MetaENIOrgano)
                        oSignPdf.ENI_Metadata.Add(MetaENITipoDocumental)
                    End If
                    ' The returned flag decides whether the path or oSignPdf.lastError goes into
                    ' the list; the PDF byte count and lastError are logged in both cases.
                    firmado = oSignPdf.SignPDF(pdf, OpcionesFirma.pdf_pass, True, Certificado, OpcionesFirma.sha, NomArchTemp, "pdf", OpcionesFirma.textoPersonalizado, OpcionesFirma.txt_textoPersonalizado, OpcionesFirma.convertirPDFA, OpcionesFirma.sincROA, OpcionesFirma.encriptar, OpcionesFirma.encriptarAdministador, OpcionesFirma.encriptarUsuario, OpcionesFirma.firmavisible, True, MetaENI, OpcionesFirma.pagFirmaVisible, OpcionesFirma.selladoTiempo, OpcionesFirma.url_selladoTiempo, OpcionesFirma.user_selladoTiempo, OpcionesFirma.password_selladoTiempo, OpcionesFirma.IncluirInfoVisibleTodasPags, OpcionesFirma.posicionFirmaVisible, OpcionesFirma.coordHFV, OpcionesFirma.coordVFV, OpcionesFirma.anchoFV, OpcionesFirma.altoFV, False, 0, OpcionesFirma.rutaImagenFV, OpcionesFirma.crearTIF, True, False, 0, MetadataAdicional)
                    GartaRia.M_UtlConfiguracion.Log(pdf.Length.ToString & " " & oSignPdf.lastError)
                    If firmado Then
                        result.Add(NomArchTemp)
                    Else
                        result.Add(oSignPdf.lastError)
                    End If
                End If
                ' Resetting page_enc to 0 before the increment below makes the next frame count as
                ' 1, and the fresh encoder starts the next chunk empty.
                IdArch += 1
                page_enc = 0
                encoder = New TiffBitmapEncoder()
                tiffAdded = Nothing
            End If
            page_enc += 1
        Next

        Return result
    End Function


    ''' <summary>
    ''' Splits by barcode, walking pages from last to first. Each frame is appended to the encoder;
    ''' when a page carries a code, the collected frames are reversed back into reading order and
    ''' written as one document named after that code. With 5 pages and codes on pages 0 and 3,
    ''' pages 3 and 4 become one document and pages 0, 1 and 2 another. The results therefore list
    ''' the last document first.
    ''' </summary>
    Public Function PorCodigoDeBarras(imageStream As MemoryStream, codeType As BarcodeFormat, LocalizacionBarCode As LocalizacionCodigoDeBarras, ExpresionRegular As String, firmar As Boolean, OpcionesFirma As OpcionesFirma.PropiedadesFirma, Optional ByVal MetadataAdicional As List(Of String) = Nothing) As List(Of String)
        Dim result As New List(Of String)
        Dim encoder As TiffBitmapEncoder
        encoder = New TiffBitmapEncoder()
        Dim tiffAdded As Stream = Nothing
        Dim img As Bitmap = Bitmap.FromStream(imageStream)
        ' GDI+ frame count of the page dimension. Each iteration clones the image and selects a
        ' frame on the clone, so the active frame of img is not changed.
        Dim frames As Integer = img.GetFrameCount(FrameDimension.Page)
        ' Walking backward lets each barcode page close the group of pages that follow it.
        For page As Integer = frames - 1 To 0 Step -1
            Dim bmp As Bitmap = CType(img.Clone(), Bitmap)
            bmp.SelectActiveFrame(FrameDimension.Page, page)
            Dim stream = New MemoryStream()
            bmp.Save(stream, ImageFormat.Tiff)
            ' The selected frame is re-encoded to a TIFF stream so the WPF encoder can take it as
            ' a BitmapFrame.
            encoder.Frames.Add(BitmapFrame.Create(stream))
            Dim cod As New CodigosDeBarras
            Dim parametrosLeerCodActual As New ConfiguracionSeparacionPorCodigoDeBarras
            parametrosLeerCodActual.TipoCodigoEsperado = codeType
            parametrosLeerCodActual.LocalizacionBusqueda = LocalizacionBarCode
            parametrosLeerCodActual.ExpresionRegular = ExpresionRegular
            ' Reader settings are rebuilt for each page from the same three arguments; an empty
            ' result is treated as no code on this page.
            Dim Codigo As String = cod.LeerCodigoDeBarras(bmp, parametrosLeerCodActual)
            ' The first page always closes a document, named by timestamp when it has no code, so
            ' pages before the first barcode are kept.
            If page.Equals(0) And String.IsNullOrEmpty(Codigo) Then Codigo = Date.Now.ToString("ddMMyyyyHHmmssfff")
            If Not String.IsNullOrEmpty(Codigo) Then
                ' Frames were added last to first, so reversing them restores the pages' original
                ' order before saving.
                encoder.Frames = encoder.Frames.Reverse.ToList
                tiffAdded = New MemoryStream()
                encoder.Save(tiffAdded)
                ' As in PorNumeroDePaginas, nothing is written unless firmar is True; the encoder
                ' is still reset below.
                If firmar Then
                    oSignPdf.ValidarLicencia(idVersion, MayorVersion, ModeId, ProgramName)
                    oPdfNet.ValidarLicencia(idVersion, MayorVersion, ModeId, ProgramName)
                    Dim pdf() As Byte = oPdfNet.ConvertirImagenAPDF(tiffAdded, "", "tif")
                    Dim NomArchTemp = String.Empty
                    If Not String.IsNullOrEmpty(Me.DirectorioLote) Then

                        If RutaImagen <> "" Then

                            ' The name is the sanitized code, an underscore and the source name:
                            ' code "INV/7" with source scan.tif gives INV-7_scan.pdf in
                            ' DirectorioLote. Two documents with the same code get the same path.
                            NomArchTemp = Path.Combine(Me.DirectorioLote, $"{$"{NombreArchivoValido(Codigo)}_"}{Path.GetFileNameWithoutExtension(RutaImagen)}.pdf")
                        Else
                            NomArchTemp = Path.Combine(Me.DirectorioLote, $"{NombreArchivoValido(Codigo)}.pdf")
                        End If

                        NomArchTemp = Path.Combine(Path.GetDirectoryName(NomArchTemp), Path.GetFileName(NomArchTemp).Replace("/", "-"))
                    End If

                    If MetaENI Then
                        oSignPdf.ENI_Metadata.Add(MetaENIOrgano)
                        oSignPdf.ENI_Metadata.Add(MetaENITipoDocumental)
                    End If
                    ' As in the page-count split, the list gets the path on success and lastError
                    ' otherwise.
                    If oSignPdf.SignPDF(pdf, OpcionesFirma.pdf_pass, True, Certificado, OpcionesFirma.sha, NomArchTemp, "pdf", OpcionesFirma.textoPersonalizado, OpcionesFirma.txt_textoPersonalizado, OpcionesFirma.convertirPDFA, OpcionesFirma.sincROA, OpcionesFirma.encriptar, OpcionesFirma.encriptarAdministador, OpcionesFirma.encriptarUsuario, OpcionesFirma.firmavisible, True, MetaENI, OpcionesFirma.pagFirmaVisible, OpcionesFirma.selladoTiempo, OpcionesFirma.url_selladoTiempo, OpcionesFirma.user_selladoTiempo, OpcionesFirma.password_selladoTiempo, OpcionesFirma.IncluirInfoVisibleTodasPags, OpcionesFirma.posicionFirmaVisible, OpcionesFirma.coordHFV, OpcionesFirma.coordVFV, OpcionesFirma.anchoFV, OpcionesFirma.altoFV, False, 0, OpcionesFirma.rutaImagenFV, OpcionesFirma.crearTIF, True, False, 0, MetadataAdicional) Then
                        result.Add(NomArchTemp)
                    Else
                        result.Add(oSignPdf.lastError)
                    End If
                End If
                ' A new encoder starts collecting the frames that come before this document's
                ' first page.
                encoder = New TiffBitmapEncoder()
                tiffAdded = Nothing
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Loads the file into a MemoryStream, records the ENI and naming state, runs the stream
    ''' overload and, when asked, deletes the source after it returns. Unlike PorNumeroDePaginas it
    ''' does not set DirectorioLote, so the naming step yields an empty path when no folder was set
    ''' earlier.
    ''' </summary>
    Public Function PorCodigoDeBarras(strRutaImagen As String, codeType As BarcodeFormat, LocalizacionBarcode As LocalizacionCodigoDeBarras, ExpresionRegular As String, firmar As Boolean, OpcionesFirma As OpcionesFirma.PropiedadesFirma, eliminarArchivoOrigen As Boolean, ENI As Boolean, ENIOrgano As MetadatosENI, ENITipoDocumental As MetadatosENI, Optional ByVal MetadataAdicional As List(Of String) = Nothing) As List(Of String)
        Dim reader As New BinaryReader(File.OpenRead(strRutaImagen))
        Dim allImageContent() As Byte = reader.ReadBytes(CInt(reader.BaseStream.Length))
        reader.Close()
        Dim ms As New MemoryStream(allImageContent, 0, allImageContent.Length)
        ms.Write(allImageContent, 0, allImageContent.Length)

        MetaENI = ENI
        MetaENIOrgano = ENIOrgano
        MetaENITipoDocumental = ENITipoDocumental
        RutaImagen = strRutaImagen
        ' The list is also kept in Resultado.
        Resultado = PorCodigoDeBarras(ms, codeType, LocalizacionBarcode, ExpresionRegular, firmar, OpcionesFirma, MetadataAdicional)
        If eliminarArchivoOrigen Then File.Delete(strRutaImagen)
        Return Resultado
    End Function

    ''' <summary>
    ''' Separator split of a TIFF file using FreeImage detection. caras is "1" for simplex scans or
    ''' "2" when each separator sheet has a back side to drop. Returns Resultado as
    ''' PorPaginaSeparadoraDesdeImagen left it and, when asked, deletes the source afterwards.
    ''' </summary>
    Public Function PorPaginaSeparadora(strRutaImagen As String, firmar As Boolean, OpcionesFirma As OpcionesFirma.PropiedadesFirma, eliminarArchivoOrigen As Boolean, caras As String, ENI As Boolean, ENIOrgano As MetadatosENI, ENITipoDocumental As MetadatosENI, Optional ByVal MetadataAdicional As List(Of String) = Nothing) As List(Of String)
        PorPaginaSeparadoraDesdeImagen(strRutaImagen, firmar, OpcionesFirma, caras, ENI, ENIOrgano, ENITipoDocumental, MetadataAdicional)
        If eliminarArchivoOrigen Then File.Delete(strRutaImagen)

        Return Resultado
    End Function

    ''' <summary>
    ''' Finds separator pages by running the image-comparison BuscarPatron on every frame, then
    ''' leaves cutting and writing to SepararDocumentos, without ENI metadata. It collects the
    ''' 0-based indexes of separators found after the first page.
    ''' </summary>
    Public Function PorPaginaSeparadora(imageStream As MemoryStream, filename As String, caras As Integer, firmar As Boolean, OpcionesFirma As OpcionesFirma.PropiedadesFirma) As List(Of String)
        Dim paginasSeparadoras As New List(Of Integer)
        Dim image As System.Drawing.Image

        ' Rewinds so GDI+ reads the TIFF from its first byte.
        imageStream.Position = 0
        image = System.Drawing.Image.FromStream(imageStream)
        Dim frames As Integer = image.GetFrameCount(FrameDimension.Page)
        Dim ListaArchivos As New List(Of String)
        Dim archivoOriginal As String = String.Empty
        Dim strRuta As String = String.Empty

        Dim facturas = 1
        For page As Integer = 0 To frames - 1
            image.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, page)
            Using stream = New MemoryStream()
                ' Each frame is copied to a separate BMP-backed Bitmap because BuscarPatron
                ' disposes the bitmap it is given.
                image.Save(stream, ImageFormat.Bmp)
                Using bmp = Bitmap.FromStream(stream)
                    Dim isPageSeparator As Boolean = BuscarPatron(bmp)
                    ' A separator on page 0 is not recorded, since SepararDocumentos already skips
                    ' the leading caras pages.
                    If isPageSeparator And page <> 0 Then

                        If Not String.IsNullOrEmpty(Me.DirectorioLote) Then
                            strRuta = Path.Combine(Me.DirectorioLote, $"{Path.GetFileNameWithoutExtension(filename)}.tif")
                            strRuta = Path.Combine(Path.GetDirectoryName(strRuta), Path.GetFileName(strRuta).Replace("/", "-"))
                        End If
                        paginasSeparadoras.Add(page)
                    End If

                    ' In duplex scans, the back of a separator sheet is skipped by advancing the
                    ' loop counter, so it is never tested and never recorded.
                    If isPageSeparator AndAlso caras.Equals(2) Then
                        page += 1
                    End If
                End Using
            End Using
        Next
        If Not String.IsNullOrEmpty(Me.DirectorioLote) Then
            strRuta = Path.Combine(Me.DirectorioLote, $"{Path.GetFileNameWithoutExtension(filename)}.tif")
            strRuta = Path.Combine(Path.GetDirectoryName(strRuta), Path.GetFileName(strRuta).Replace("/", "-"))
        End If

        ' strRuta, built from filename inside DirectorioLote, serves as the base name, and outputs
        ' are numbered from 1.
        Resultado = SepararDocumentos(imageStream, caras, firmar, OpcionesFirma, strRuta, facturas, False, Nothing, Nothing, Nothing, paginasSeparadoras)
        image.Dispose()
        Return Resultado
    End Function

    ''' <summary>
    ''' Cuts the TIFF between separator indexes: for each bound, it encodes the frames from the
    ''' previous separator plus caras up to the frame before the bound. With 10 pages, separators at
    ''' 4 and 7 and caras = 1, the list becomes [4,7,10] and the documents hold pages 1-3, 5-6 and
    ''' 8-9. With caras = 2 they hold 2-3, 6 and 9. Signed output goes to DirectorioLote and
    ''' unsigned output goes next to archivoOriginal.
    ''' </summary>
    Private Function SepararDocumentos(imageStream As MemoryStream, caras As Integer, firmar As Boolean, opcionesFirma As OpcionesFirma.PropiedadesFirma, archivoOriginal As String, facturas As Integer, ENI As Boolean, ENIOrgano As MetadatosENI, ENITipoDocumental As MetadatosENI, MetadataAdicional As List(Of String), listPagesSeparator As List(Of Integer)) As List(Of String)
        Dim result As New List(Of String)
        Dim delta As Integer = caras
        Dim encoder As TiffBitmapEncoder
        Dim tiffAdded As Stream

        ' The total frame count is appended as the final bound, so the last document runs to the
        ' end. This changes the caller's list.
        listPagesSeparator.Add(System.Drawing.Image.FromStream(imageStream).GetFrameCount(FrameDimension.Page))

        Dim separadorAnterior As Integer = 0
        For Each page_max In listPagesSeparator
            encoder = New TiffBitmapEncoder()

            Dim decoderFilter As TiffBitmapDecoder
            ' When a bound lies within caras of the previous one, the range is empty and the
            ' encoder gets no frames.
            For i As Integer = separadorAnterior + delta To page_max - 1

                imageStream.Position = 0
                ' A new decoder is built for every frame after rewinding, so each frame is read
                ' from the shared imageStream from its start.
                decoderFilter = New TiffBitmapDecoder(imageStream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.Default)
                encoder.Frames.Add(decoderFilter.Frames(i))
                decoderFilter = Nothing

            Next
            tiffAdded = New MemoryStream()
            encoder.Save(tiffAdded)
            ' The signed branch does not check the frame count; the unsigned branch requires at
            ' least one frame.
            If firmar Then
                oSignPdf.ValidarLicencia(idVersion, MayorVersion, ModeId, ProgramName)
                oPdfNet.ValidarLicencia(idVersion, MayorVersion, ModeId, ProgramName)
                Dim pdf() As Byte
                ' StreamToPdf renders the TIFF through PdfSharp here rather than through oPdfNet;
                ' on failure it logs the error and returns whatever bytes were saved.
                StreamToPdf(tiffAdded, pdf)

                Dim strRuta = String.Empty
                If Not String.IsNullOrEmpty(Me.DirectorioLote) Then
                    ' With archivoOriginal lote.tif and facturas 1, this gives lote_1.pdf in
                    ' DirectorioLote.
                    strRuta = Path.Combine(Me.DirectorioLote, $"{Path.GetFileNameWithoutExtension(archivoOriginal) & "_" & facturas}.pdf")
                    strRuta = Path.Combine(Path.GetDirectoryName(strRuta), Path.GetFileName(strRuta).Replace("/", "-"))
                End If

                If ENI Then
                    oSignPdf.ENI_Metadata.Add(ENIOrgano)
                    oSignPdf.ENI_Metadata.Add(ENITipoDocumental)
                End If

                ' crearTIF is passed as False here; the TIFF copy is written below, only after a
                ' successful signature.
                If oSignPdf.SignPDF(pdf, opcionesFirma.pdf_pass, True, Certificado, opcionesFirma.sha, strRuta, "pdf", opcionesFirma.textoPersonalizado, opcionesFirma.txt_textoPersonalizado, opcionesFirma.convertirPDFA, opcionesFirma.sincROA, opcionesFirma.encriptar, opcionesFirma.encriptarAdministador, opcionesFirma.encriptarUsuario, opcionesFirma.firmavisible, True, ENI, opcionesFirma.pagFirmaVisible, opcionesFirma.selladoTiempo, opcionesFirma.url_selladoTiempo, opcionesFirma.user_selladoTiempo, opcionesFirma.password_selladoTiempo, opcionesFirma.IncluirInfoVisibleTodasPags, opcionesFirma.posicionFirmaVisible, opcionesFirma.coordHFV, opcionesFirma.coordVFV, opcionesFirma.anchoFV, opcionesFirma.altoFV, False, 0, opcionesFirma.rutaImagenFV, False, True, False, 0, MetadataAdicional) Then
                    result.Add(strRuta)
                    If opcionesFirma.crearTIF Then
                        ' Copiamos el tiff original
                        Dim NomArch As String = Path.ChangeExtension(strRuta, "tif")
                        ' The TIFF copy uses the PDF path with a .tif extension; the stream is
                        ' rewound first because encoder.Save left it at the end.
                        Dim _fs = New FileStream(NomArch, FileMode.Create, FileAccess.Write)
                        If Not Directory.Exists(Path.GetDirectoryName(NomArch)) Then
                            Directory.CreateDirectory(Path.GetDirectoryName(NomArch))
                        End If
                        tiffAdded.Position = 0
                        tiffAdded.CopyTo(_fs)
                        _fs.Close()
                    End If
                Else
                    result.Add(oSignPdf.lastError)
                End If
                facturas += 1
                pdf = Nothing
            ElseIf Not firmar And encoder.Frames.Count > 0 Then
                Dim archivo As String = String.Empty
                ' Unsigned files go to archivoOriginal's own folder, numbered from facturas, not
                ' to DirectorioLote.
                archivo = Path.Combine(Path.GetDirectoryName(archivoOriginal), $"{Path.GetFileNameWithoutExtension(archivoOriginal) & "_" & facturas}.pdf")
                archivo = Path.Combine(Path.GetDirectoryName(archivo), Path.GetFileName(archivo).Replace("/", "-"))

                ' Guardamos el tiff
                If opcionesFirma.crearTIF Then
                    Dim _fs = New FileStream(Path.ChangeExtension(archivo, "tif"), FileMode.Create, FileAccess.Write)
                    tiffAdded.Position = 0
                    tiffAdded.CopyTo(_fs)
                    _fs.Close()
                    ' Clearing crearTIF on the options means that, after the first unsigned
                    ' document, later ones get no TIFF copy.
                    opcionesFirma.crearTIF = False
                End If

                Dim pdf As Byte()
                Dim conversorPdf = New PdfNet()
                conversorPdf.ValidarLicencia(83, 4, 5, "Digifactin")
                pdf = conversorPdf.ConvertirImagenAPDF(tiffAdded, "", "tif")
                System.IO.File.WriteAllBytes(archivo, pdf)
                ' The counter advances only when an output was attempted, so skipped empty ranges
                ' leave no gap in the unsigned numbering.
                facturas += 1
                Array.Clear(pdf, 0, pdf.Length)
                pdf = Nothing
            End If
            tiffAdded.Dispose()
            ' The next range starts at this bound, and the caras pages after it are skipped.
            separadorAnterior = page_max
        Next
        Return result
    End Function

    ''' <summary>
    ''' Writes the frames gathered so far in encoder as one document and resets the encoder, using
    ''' the same steps as one iteration of SepararDocumentos. encoder and facturas are ByRef, so the
    ''' caller sees the fresh encoder and the advanced counter. result is the caller's list,
    ''' appended to and then returned. An empty encoder leaves everything unchanged.
    ''' </summary>
    Private Function GuardarArchivo(result As List(Of String), tiffAdded As Stream, OpcionesFirma As OpcionesFirma.PropiedadesFirma, firmar As Boolean, ByRef encoder As TiffBitmapEncoder, archivoOriginal As String, ByRef facturas As Integer, ENI As Boolean, ENIOrgano As MetadatosENI, ENITipoDocumental As MetadatosENI, Optional ByVal MetadataAdicional As List(Of String) = Nothing) As List(Of String)
        If encoder.Frames.Count > 0 Then
            ' tiffAdded is ByVal, so this new stream is local and the caller's variable stays
            ' Nothing.
            tiffAdded = New MemoryStream()
            encoder.Save(tiffAdded)
            If firmar Then
                oSignPdf.ValidarLicencia(idVersion, MayorVersion, ModeId, ProgramName)
                oPdfNet.ValidarLicencia(idVersion, MayorVersion, ModeId, ProgramName)
                Dim pdf() As Byte

                StreamToPdf(tiffAdded, pdf)


                Dim strRuta = String.Empty
                If Not String.IsNullOrEmpty(Me.DirectorioLote) Then
                    strRuta = Path.Combine(Me.DirectorioLote, $"{Path.GetFileNameWithoutExtension(archivoOriginal) & "_" & facturas}.pdf")
                    strRuta = Path.Combine(Path.GetDirectoryName(strRuta), Path.GetFileName(strRuta).Replace("/", "-"))
                End If

                If ENI Then
                    oSignPdf.ENI_Metadata.Add(ENIOrgano)
                    oSignPdf.ENI_Metadata.Add(ENITipoDocumental)
                End If

                If oSignPdf.SignPDF(pdf, OpcionesFirma.pdf_pass, True, Certificado, OpcionesFirma.sha, strRuta, "pdf", OpcionesFirma.textoPersonalizado, OpcionesFirma.txt_textoPersonalizado, OpcionesFirma.convertirPDFA, OpcionesFirma.sincROA, OpcionesFirma.encriptar, OpcionesFirma.encriptarAdministador, OpcionesFirma.encriptarUsuario, OpcionesFirma.firmavisible, True, ENI, OpcionesFirma.pagFirmaVisible, OpcionesFirma.selladoTiempo, OpcionesFirma.url_selladoTiempo, OpcionesFirma.user_selladoTiempo, OpcionesFirma.password_selladoTiempo, OpcionesFirma.IncluirInfoVisibleTodasPags, OpcionesFirma.posicionFirmaVisible, OpcionesFirma.coordHFV, OpcionesFirma.coordVFV, OpcionesFirma.anchoFV, OpcionesFirma.altoFV, False, 0, OpcionesFirma.rutaImagenFV, False, True, False, 0, MetadataAdicional) Then
                    result.Add(strRuta)
                    If OpcionesFirma.crearTIF Then
                        ' Copiamos el tiff original
                        Dim NomArch As String = Path.ChangeExtension(strRuta, "tif")
                        Dim _fs = New FileStream(NomArch, FileMode.Create, FileAccess.Write)
                        If Not Directory.Exists(Path.GetDirectoryName(NomArch)) Then
                            Directory.CreateDirectory(Path.GetDirectoryName(NomArch))
                        End If
                        tiffAdded.Position = 0
                        tiffAdded.CopyTo(_fs)
                        _fs.Close()
                    End If
                Else
                    result.Add(oSignPdf.lastError)
                End If
                facturas += 1
                pdf = Nothing
            ElseIf Not firmar And encoder.Frames.Count > 0 Then
                Dim archivo As String = String.Empty
                archivo = Path.Combine(Path.GetDirectoryName(archivoOriginal), $"{Path.GetFileNameWithoutExtension(archivoOriginal) & "_" & facturas}.pdf")
                archivo = Path.Combine(Path.GetDirectoryName(archivo), Path.GetFileName(archivo).Replace("/", "-"))

                ' Guardamos el tiff
                If OpcionesFirma.crearTIF Then
                    Dim _fs = New FileStream(Path.ChangeExtension(archivo, "tif"), FileMode.Create, FileAccess.Write)
                    tiffAdded.Position = 0
                    tiffAdded.CopyTo(_fs)
                    _fs.Close()
                    OpcionesFirma.crearTIF = False
                End If

                Dim pdf As Byte()
                Dim conversorPdf = New PdfNet()
                conversorPdf.ValidarLicencia(83, 4, 5, "Digifactin")
                pdf = conversorPdf.ConvertirImagenAPDF(tiffAdded, "", "tif")
                System.IO.File.WriteAllBytes(archivo, pdf)
                facturas += 1
                Array.Clear(pdf, 0, pdf.Length)
                pdf = Nothing
            End If
            tiffAdded.Dispose()
            ' The fresh encoder goes back to the caller through the ByRef parameter.
            encoder = New TiffBitmapEncoder()
        End If
        Return result

    End Function

    ''' <summary>
    ''' Converts each TIFF frame to PNG and draws it on its own PdfSharp page, landscape when the
    ''' image is wider than tall, then returns the saved document bytes through the ByRef array. Any
    ''' exception is logged, and the bytes saved so far are returned, which is none when Save was
    ''' not reached, so pdf is always an array.
    ''' </summary>
    Private Sub StreamToPdf(tiff As Stream, ByRef pdf() As Byte)
        Dim outDocStream As New MemoryStream
        Try
            Dim img As System.Drawing.Image = System.Drawing.Image.FromStream(tiff)
            Dim document As New PdfDocument
            Dim frames = img.GetFrameCount(FrameDimension.Page)
            For page As Integer = 0 To frames - 1
                img.SelectActiveFrame(FrameDimension.Page, page)
                ' PNG keeps the frame lossless for XImage.FromStream.
                Dim frame As New MemoryStream : img.Save(frame, ImageFormat.Png)
                Dim ximg As XImage = XImage.FromStream(frame)
                Dim pagina As New PdfPage
                If ximg.Width > ximg.Height Then
                    pagina.Orientation = PageOrientation.Landscape
                Else
                    pagina.Orientation = PageOrientation.Portrait
                End If
                document.Pages.Add(pagina)
                Dim xgr As XGraphics = XGraphics.FromPdfPage(document.Pages(page))
                ' The image is drawn at the origin with no explicit size, so its own resolution
                ' decides its size on the page.
                xgr.DrawImage(ximg, 0, 0)
            Next
            document.Save(outDocStream, True)
            document.Close()
            img.Dispose()
        Catch ex As Exception
            GartaRia.M_UtlConfiguracion.Log(ex)
        End Try
        pdf = outDocStream.ToArray
        outDocStream.Dispose()
    End Sub

    ''' <summary>
    ''' Splits a TIFF file at separator sheets found with FreeImage and writes each group through
    ''' GuardarArchivo. FreeImage supplies the pages for detection, while a WPF decoder over the
    ''' same bytes supplies the frames to encode. Pages before the first separator are dropped; each
    ''' separator flushes the pages gathered since the previous one, and a final flush writes the
    ''' last group. In simplex, S A B S C gives lote_1 (A,B) and lote_2 (C); in duplex, the page
    ''' right after each S is also dropped.
    ''' </summary>
    Public Function PorPaginaSeparadoraDesdeImagen(archivoOriginal As String, firmar As Boolean, OpcionesFirma As OpcionesFirma.PropiedadesFirma, caras As String, ENI As Boolean, ENIOrgano As MetadatosENI, ENITipoDocumental As MetadatosENI, Optional ByVal MetadataAdicional As List(Of String) = Nothing) As List(Of String)

        ' Opened with read_only False and the cache kept in memory; pages are locked one at a time
        ' and unlocked as changed.
        Dim img As FIMULTIBITMAP = FreeImage.OpenMultiBitmap(FREE_IMAGE_FORMAT.FIF_TIFF, archivoOriginal, False, False, True, FREE_IMAGE_LOAD_FLAGS.DEFAULT)
        Dim reader As New BinaryReader(File.OpenRead(archivoOriginal))
        Dim allImageContent() As Byte = reader.ReadBytes(CInt(reader.BaseStream.Length))
        reader.Close()
        Dim ms As New MemoryStream(allImageContent, 0, allImageContent.Length)
        ms.Write(allImageContent, 0, allImageContent.Length)

        ' The frames to encode come from this WPF decoder, indexed by the same page numbers that
        ' FreeImage locks, so both views must report the same pages.
        Dim decoder As New TiffBitmapDecoder(ms, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.Default)

        ' When FreeImage cannot open the file, nothing is written and Resultado keeps its earlier
        ' value.
        If Not img.IsNull Then
            Dim dpm As Integer
            Dim result As New List(Of String)
            Dim encoder As TiffBitmapEncoder
            encoder = New TiffBitmapEncoder()
            Dim tiffAdded As Stream = Nothing
            Dim totalPages As Integer = FreeImage.GetPageCount(img)
            Dim paginaSeparadoraEncontrada As Boolean = False
            Dim paginaInicial As Integer = 0
            Dim facturas As Integer = 1

            For page As Integer = 0 To totalPages - 1

                Dim temporary As BitmapSource = decoder.Frames(page)
                Dim paginaBloqueada As FIBITMAP = FreeImage.LockPage(img, page)
                If Not paginaBloqueada.IsNull Then
                    ' dpm is dots per metre (7874 for 200 dpi), the scale EsPatronSeparador
                    ' applies to its millimetre settings.
                    dpm = FreeImage.GetDotsPerMeterX(paginaBloqueada)
                    ' The Y resolution is set equal to X, so the page has one square resolution.
                    FreeImage.SetDotsPerMeterX(paginaBloqueada, dpm)
                    FreeImage.SetDotsPerMeterY(paginaBloqueada, dpm)
                    ' EsPatronSeparador decides from a configured region; a separator page is
                    ' never added to a document itself.
                    If EsPatronSeparador(paginaBloqueada, dpm) Then ' es separador
                        ' The return value is ignored: GuardarArchivo appends to result and resets
                        ' encoder and facturas through its ByRef parameters. Before the first
                        ' separator the encoder is empty, so this flush does nothing.
                        GuardarArchivo(result, tiffAdded, OpcionesFirma, firmar, encoder, archivoOriginal, facturas, ENI, ENIOrgano, ENITipoDocumental, MetadataAdicional)
                        paginaSeparadoraEncontrada = True
                        ' paginaInicial marks the page right after the separator, which is the
                        ' back side in duplex scans.
                        paginaInicial = page + 1
                    Else
                        If paginaSeparadoraEncontrada Then
                            ' Simplex keeps every page, and duplex drops only the page right after
                            ' a separator; any caras value other than "1" or "2" keeps nothing.
                            If caras = "1" OrElse (caras = "2" AndAlso paginaInicial <> page) Then
                                encoder.Frames.Add(temporary)
                            End If
                        End If
                    End If
                    ' Unlocked as changed, so the resolution set above stays with the page.
                    FreeImage.UnlockPage(img, paginaBloqueada, True)
                End If
            Next
            ' Final flush for the pages after the last separator; with no separator at all, the
            ' encoder is empty and result stays empty.
            Resultado = GuardarArchivo(result, tiffAdded, OpcionesFirma, firmar, encoder, archivoOriginal, facturas, ENI, ENIOrgano, ENITipoDocumental, MetadataAdicional)

            FreeImage.CloseMultiBitmapEx(img)
            ' Removes a FreeImage .fispool spool file beside the source, if one is left after
            ' closing.
            If File.Exists(Path.Combine(Path.GetDirectoryName(archivoOriginal), $"{Path.GetFileNameWithoutExtension(archivoOriginal)}.fispool")) Then File.Delete(Path.Combine(Path.GetDirectoryName(archivoOriginal), $"{Path.GetFileNameWithoutExtension(archivoOriginal)}.fispool"))
        End If


        ' Resultado is either this call's list or, when the TIFF did not open, the previous one.
        Return Resultado

    End Function

    ''' <summary>
    ''' Tests whether a page matches the reference separator image. The bottom seventh of both the
    ''' page and the reference is stretched to 600 by 600 pixels, reduced to 1 bit per pixel, and
    ''' its black pixels are counted; the page matches when its black count exceeds 90 percent of
    ''' the reference's. It disposes the bitmap it receives, so callers must pass one they no longer
    ''' need.
    ''' </summary>
    Public Function BuscarPatron(sourceImage As System.Drawing.Bitmap) As Boolean
        Dim negrosPatron As Integer = 0
        Dim negrosPagina As Integer = 0
        Dim result As Boolean
        Dim encontrado As Boolean
        Dim trozos As Integer = 7
        Dim myWidth As Integer = 600
        Dim myHeight As Integer = 600
        Dim croppedBitmap As Bitmap
        Dim sourceBitmap As Bitmap = sourceImage
        Dim ruta As String = ""
        ' The reference PaginaSeparadora.tif is looked up in the folder stored as PATH under the
        ' application's HKLM key, using the WOW6432Node view when the process is 64-bit.
        If Environment.Is64BitProcess Then
            ruta = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\LorviVex\DigiFactIn 4", "PATH", "").ToString
        Else
            ruta = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\LorviVex\DigiFactIn 4", "PATH", "").ToString
        End If
        ' The reference is loaded on every call and disposed at the end.
        Dim imagenSeparadora As Bitmap = New Bitmap(Path.Combine(ruta, "PaginaSeparadora.tif"))

        Dim rect_w As Int32 = sourceBitmap.Width
        ' Assigning to an integer rounds: a 2339-pixel page gives 2339 / 7 = 334.1, so rect_h =
        ' 334 and the strip starts at row 6 * 334 = 2004.
        Dim rect_h As Int32 = sourceBitmap.Height / trozos
        Dim myRect As New Rectangle(New Point(0, (trozos - 1) * rect_h), New Size(rect_w, rect_h))
        ' Both strips are scaled to the same 600 by 600 canvas, so counts from pages and
        ' references of different sizes are comparable.
        croppedBitmap = New Bitmap(myWidth, myHeight)
        Using g As Graphics = Graphics.FromImage(croppedBitmap)
            g.DrawImage(sourceBitmap, New Rectangle(0, 0, myWidth, myHeight), myRect, GraphicsUnit.Pixel)
        End Using

        Dim croppedBitmapPatron As Bitmap
        Dim sourceBitmapPatron As Bitmap = imagenSeparadora

        rect_w = sourceBitmapPatron.Width
        rect_h = sourceBitmapPatron.Height / trozos
        myRect = New Rectangle(New Point(0, (trozos - 1) * rect_h), New Size(rect_w, rect_h))
        croppedBitmapPatron = New Bitmap(myWidth, myHeight)
        Using g As Graphics = Graphics.FromImage(croppedBitmapPatron)
            g.DrawImage(sourceBitmapPatron, New Rectangle(0, 0, myWidth, myHeight), myRect, GraphicsUnit.Pixel)
        End Using

        ' Cloning with Format1bppIndexed reduces each strip to black and white before counting.
        Dim bmp_1 As Bitmap = croppedBitmap.Clone(New Rectangle(0, 0, croppedBitmap.Width, croppedBitmap.Height), PixelFormat.Format1bppIndexed)
        Dim bmpPatron_1 As Bitmap = croppedBitmapPatron.Clone(New Rectangle(0, 0, croppedBitmapPatron.Width, croppedBitmapPatron.Height), PixelFormat.Format1bppIndexed)
        If bmp_1.Width = bmpPatron_1.Width AndAlso bmp_1.Height = bmpPatron_1.Height Then
            For x = 0 To bmp_1.Width - 1
                For y = 0 To bmp_1.Height - 1
                    Dim cTmp As Color = bmp_1.GetPixel(x, y)
                    Dim cTmpPatron As Color = bmpPatron_1.GetPixel(x, y)
                    ' Only totals are kept; which positions are black is not compared, so any
                    ' strip with enough black matches.
                    If cTmp.ToArgb = Color.Black.ToArgb Then
                        negrosPagina += 1
                    End If
                    If cTmpPatron.ToArgb() = Color.Black.ToArgb() Then
                        negrosPatron += 1
                    End If
                Next
            Next
        End If
        ' With 40000 black pixels in the reference and 37000 in the page, 0.925 > 0.9 is a match;
        ' a page with more black than the reference also matches.
        encontrado = (negrosPagina / negrosPatron) > 0.9
        If encontrado Then
            result = True
        End If
        ' The caller's bitmap is disposed along with all temporaries.
        sourceImage.Dispose()
        imagenSeparadora.Dispose()
        croppedBitmap.Dispose()
        croppedBitmapPatron.Dispose()
        bmp_1.Dispose()
        bmpPatron_1.Dispose()
        Return result
    End Function

    ''' <summary>
    ''' Copies a WPF BitmapSource's pixels directly into a locked GDI+ bitmap of the same size.
    ''' Int32Rect.Empty selects the whole source, and the buffer size is Height times Stride of the
    ''' locked data.
    ''' </summary>
    Private Function GetBitmap(source As BitmapSource) As Bitmap
        Dim bmp As New Bitmap(source.PixelWidth, source.PixelHeight, PixelFormat.Undefined)
        Dim data As BitmapData = bmp.LockBits(New Rectangle(Point.Empty, bmp.Size), ImageLockMode.WriteOnly, PixelFormat.Undefined)

        source.CopyPixels(System.Windows.Int32Rect.Empty, data.Scan0, data.Height * data.Stride, data.Stride)
        bmp.UnlockBits(data)
        Return bmp
    End Function

    ''' <summary>
    ''' Round-trips the source through an in-memory BMP and builds a GDI+ Bitmap from it;
    ''' PorNumeroDePaginas calls it for each page.
    ''' </summary>
    Public Shared Function BitmapFromSource(ByVal bitmapsource As BitmapSource) As Bitmap
        Dim bmpResultado As Bitmap
        Using outStream As New MemoryStream()
            Dim enc As BmpBitmapEncoder = New BmpBitmapEncoder()
            enc.Frames.Add(BitmapFrame.Create(bitmapsource))
            enc.Save(outStream)
            bmpResultado = New Bitmap(outStream)
        End Using
        Return bmpResultado
    End Function

    Private Function BuscarPatron(FImg As FIBITMAP, dpm As Double) As Boolean
        Dim FImg_copy As FIBITMAP, _
        height As Long, _
        i As UInteger, p As Long, _
        corteImagen As Byte, _
        fondoAHoja As Boolean, _
        pixelCount As Long, _
        coN As UInt32, c As Long, pitch As Long, _
        bits_vec() As Byte, ptr As IntPtr
        Dim porcentajeAHojaOcupado As Double
        Try
            ' Default cut point, kept when the ini file cannot be read.
            corteImagen = 122

            Try
                Dim pathConfiguracion As String = ""
                ' The ini file sits in a subfolder of the user's roaming application-data folder
                ' and is created from the embedded conftwain resource when missing.
                pathConfiguracion = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\QuabeTra", "conftwain.ini")
                If Not File.Exists(pathConfiguracion) Then
                    Dim objArchivo As FileStream = File.Open(pathConfiguracion, FileMode.Create)
                    objArchivo.Write(My.Resources.conftwain, 0, My.Resources.conftwain.Length) : objArchivo.Close()
                End If

                Try
                    ' A failed read keeps the default 122; the value is the FreeImage threshold
                    ' level, from 0 to 255.
                    corteImagen = CIniArray.ObtenerValor(pathConfiguracion, "PATRON", "PUNTOCORTE", "122")
                Catch : End Try

                Try
                    porcentajeAHojaOcupado = CIniArray.ObtenerValor(pathConfiguracion, "PATRON", "PORCENTAJE", "0,67")
                Catch
                Finally
                    ' The Finally writes PORCENTAJE back after every read, so the file always
                    ' holds the value this call used.
                    Call CIniArray.EscribirValor(pathConfiguracion, "PATRON", "PORCENTAJE", porcentajeAHojaOcupado)
                End Try

            Catch ex As Exception
            End Try

            ' Images deeper than 1 bpp are thresholded at corteImagen; a 1-bpp image is used as it
            ' is.
            If FreeImage.GetBPP(FImg) > 1 Then
                FImg_copy = FreeImage.Threshold(FImg, corteImagen)
            Else : FImg_copy = FImg
            End If
            ' EstaInvertida chooses which byte values count as dark in the loop below.
            fondoAHoja = EstaInvertida(FImg_copy)
            pitch = FreeImage.GetPitch(FImg_copy)
            ' At 7874 dpm this reads 0.03 * 7874 = 236 lines.
            For i = 1 To CUInt(0.03 * dpm)
                pixelCount = 0
                bits_vec = Nothing
                ptr = FreeImage.GetScanLine(FImg_copy, i)
                ReDim bits_vec(pitch)
                Marshal.Copy(ptr, bits_vec, 0, pitch)
                ' corteImagen is reused as the loop variable over the line's bytes, since the
                ' threshold has already been applied; each byte covers eight 1-bpp pixels.
                For Each corteImagen In bits_vec
                    If fondoAHoja Then
                        If corteImagen > 0 Then pixelCount += 1
                    Else
                        If corteImagen < 255 Then pixelCount += 1
                    End If
                Next
                ' With 0.67 and a 188-byte pitch, a line is filled when more than 125.96 bytes,
                ' that is 126 or more, are dark. At 7874 dpm the early rejection below fires when
                ' a run passes 23.6 lines while i is at most 27.6.
                If pixelCount > pitch * porcentajeAHojaOcupado Then
                    ' si estamos debajo del 0,003 * dpm (3 milesiones del dpm) no tiene en cuenta lo que encuentre 
                    If coN > 0.003 * dpm AndAlso i <= 0.0035 * dpm Then Return False

                    coN += 1
                Else
                    ' At 7874 dpm, a run that ends with more than 39.37 and fewer than 157.48
                    ' lines, that is 40 to 157 lines or about 5 to 20 mm, marks a separator; any
                    ' other run length resets the counter.
                    If coN > 0.005 * dpm AndAlso coN < 0.02 * dpm Then Return True
                    coN = 0
                End If
            Next
        Catch e As Exception
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Linear search of the installed GDI+ encoders by format GUID; returns Nothing when none
    ''' matches.
    ''' </summary>
    Private Shared Function GetEncoderInfo(format As ImageFormat) As ImageCodecInfo
        Dim j As Integer
        Dim encoders() As ImageCodecInfo
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).FormatID = format.Guid Then
                Return encoders(j)
            End If
        Next j
        Return Nothing
    End Function

    ''' <summary>
    ''' PDF entry point for fixed page counts. It records DirectorioLote (defaulting to the source
    ''' folder), the naming path and the ENI metadata, then splits; MachineSerialNumber reaches
    ''' SignPDF as its additional metadata.
    ''' </summary>
    Public Function PorNumeroDePaginasPDFByte(Pdf() As Byte, strRutaImagen As String, num As Integer, firmar As Boolean, opcionesFirma As OpcionesFirma.PropiedadesFirma, Password As String, ENI As Boolean, ENIOrgano As MetadatosENI, ENITipoDocumental As MetadatosENI, Optional ByVal MachineSerialNumber As List(Of String) = Nothing) As List(Of String)
        If String.IsNullOrEmpty(DirectorioLote) Then
            DirectorioLote = Path.GetDirectoryName(strRutaImagen)
        End If
        RutaImagen = strRutaImagen
        MetaENI = ENI
        MetaENIOrgano = ENIOrgano
        MetaENITipoDocumental = ENITipoDocumental

        Return PorNumeroDePaginasPDF(Pdf, num, firmar, opcionesFirma, Password, MachineSerialNumber)

    End Function
    ''' <summary>
    ''' Lets oSignPdf cut the PDF into parts of num pages, then names each part with
    ''' CalcularNombre(1, 2, ...) and either signs it or writes it through CrearPDFMetadatoSeguro
    ''' with the same password. An empty split throws with lastError in the message; a failed part
    ''' is reported as "path; error" and the loop goes on.
    ''' </summary>
    Private Function PorNumeroDePaginasPDF(Pdf() As Byte, num As Integer, firmar As Boolean, OpcionesFirma As OpcionesFirma.PropiedadesFirma, Password As String, Optional ByVal MetadataAdicional As List(Of String) = Nothing) As List(Of String)
        oSignPdf.ValidarLicencia(idVersion, MayorVersion, ModeId, ProgramName)
        Dim ListPdf As New List(Of Byte())
        Dim ResultsArchPDF As New List(Of String)
        ListPdf = oSignPdf.SplitPdfsByteNumeroPaginas(Pdf, Me.RutaImagen, num, Password)
        If ListPdf.Count = 0 Then
            Throw New Exception("Error Split PDF " & oSignPdf.lastError)
        Else
            For index As Integer = 0 To ListPdf.Count - 1

                ' Part numbers start at 1, so CalcularNombre's -1 single-file case does not occur
                ' here.
                Dim RutaSalida As String = CalcularNombre(index + 1)

                If MetaENI Then
                    oSignPdf.ENI_Metadata.Add(MetaENIOrgano)
                    oSignPdf.ENI_Metadata.Add(MetaENITipoDocumental)
                End If

                Dim ArchFirmadoOk As Boolean
                If firmar Then
                    ArchFirmadoOk = oSignPdf.SignPDF(ListPdf(index), OpcionesFirma.pdf_pass, True, Me.Certificado, OpcionesFirma.sha, RutaSalida, "pdf", OpcionesFirma.textoPersonalizado, OpcionesFirma.txt_textoPersonalizado, OpcionesFirma.convertirPDFA, OpcionesFirma.sincROA, OpcionesFirma.encriptar, OpcionesFirma.encriptarAdministador, OpcionesFirma.encriptarUsuario, OpcionesFirma.firmavisible, True, Me.MetaENI, OpcionesFirma.pagFirmaVisible, OpcionesFirma.selladoTiempo, OpcionesFirma.url_selladoTiempo, OpcionesFirma.user_selladoTiempo, OpcionesFirma.password_selladoTiempo, OpcionesFirma.IncluirInfoVisibleTodasPags, OpcionesFirma.posicionFirmaVisible, OpcionesFirma.coordHFV, OpcionesFirma.coordVFV, OpcionesFirma.anchoFV, OpcionesFirma.altoFV, False, 0, OpcionesFirma.rutaImagenFV, OpcionesFirma.crearTIF, True, False, 0, MetadataAdicional)
                Else
                    ArchFirmadoOk = CrearPDFMetadatoSeguro(ListPdf(index), Password, RutaSalida)
                End If

                If ArchFirmadoOk Then
                    ResultsArchPDF.Add(RutaSalida)
                Else
                    ' In the unsigned branch, CrearPDFMetadatoSeguro returns True or throws, so
                    ' this text only appears after a failed signature.
                    ResultsArchPDF.Add(RutaSalida & "; " & oSignPdf.lastError)
                End If
            Next
        End If
        Return ResultsArchPDF
    End Function


    ''' <summary>
    ''' Builds source_num.pdf inside DirectorioLote, with no suffix for -1 and a timestamp name when
    ''' there is no source path. When that file already exists, the current time is inserted before
    ''' the extension. Returns an empty string when DirectorioLote is empty.
    ''' </summary>
    Private Function CalcularNombre(num As Integer) As String
        Dim NomArchTemp As String = ""
        If Not String.IsNullOrEmpty(Me.DirectorioLote) Then
            If RutaImagen <> "" Then
                If num = -1 Then
                    NomArchTemp = Path.Combine(Me.DirectorioLote, $"{Path.GetFileNameWithoutExtension(RutaImagen)}.pdf")
                Else
                    NomArchTemp = Path.Combine(Me.DirectorioLote, $"{Path.GetFileNameWithoutExtension(RutaImagen) & "_" & num}.pdf")
                End If
                NomArchTemp = Path.Combine(Path.GetDirectoryName(NomArchTemp), Path.GetFileName(NomArchTemp).Replace("/", "-"))
            Else
                NomArchTemp = Path.Combine(Me.DirectorioLote, $"{Date.Now.ToString("ddMMyyyyHHmmssfff")}.pdf")
            End If
            ' lote_2.pdf becomes lote_2 followed by a yyyy-MM-ddThh_m_ss_fff stamp and .pdf; hh is
            ' the 12-hour clock.
            If File.Exists(NomArchTemp) Then NomArchTemp = NomArchTemp.Replace(".pdf", Format(Now, "yyyy-MM-ddThh_m_ss_fff") & ".pdf")
        End If
        Return NomArchTemp
    End Function

    ''' <summary>
    ''' Separator split of a PDF using rendered page images and BuscarPatron. When ContadorInicial
    ''' is above zero, the parts are named by a running counter through PorIntervalosConNombrePDF: 5
    ''' with three separators gives 5.pdf, 6.pdf and 7.pdf. Otherwise PorPaginaSeparadoraPDF numbers
    ''' them from the source name.
    ''' </summary>
    Public Function PorPaginaSeparadoraPDFByte(Pdf() As Byte, RutaPdfCertificado As String, caras As Integer, firmar As Boolean, opcionesFirma As OpcionesFirma.PropiedadesFirma, Password As String, ENI As Boolean, ENIOrgano As MetadatosENI, ENITipoDocumental As MetadatosENI, Optional ByVal MetadataAdicional As List(Of String) = Nothing, Optional ByVal ContadorInicial As Integer = 0) As List(Of String)
        If String.IsNullOrEmpty(DirectorioLote) Then
            DirectorioLote = Path.GetDirectoryName(RutaPdfCertificado)
        End If
        RutaImagen = RutaPdfCertificado
        MetaENI = ENI
        MetaENIOrgano = ENIOrgano
        MetaENITipoDocumental = ENITipoDocumental

        Dim ResultPDf As New List(Of String)
        ' Throws when the PDF has no more pages than caras, or when page 1 is not a separator.
        Dim ListPageSep As List(Of Integer) = GetPaginasSeparadorasDesdePdfByte(Pdf, Password, caras)
        Dim ArchivosTemp As New List(Of String)
        If ContadorInicial > 0 Then
            ArchivosTemp.Add(ContadorInicial)
            For index As Integer = 1 To ListPageSep.Count - 1
                ArchivosTemp.Add(ContadorInicial + index)
            Next
            ResultPDf = PorIntervalosConNombrePDF(Pdf, caras, firmar, opcionesFirma, Password, ListPageSep, ArchivosTemp, MetadataAdicional)
        Else
            ResultPDf = PorPaginaSeparadoraPDF(Pdf, caras, firmar, opcionesFirma, Password, ListPageSep, MetadataAdicional)
        End If
        Return ResultPDf

    End Function
    ''' <summary>
    ''' Same flow as PorNumeroDePaginasPDF, except that oSignPdf cuts at the 1-based separator page
    ''' numbers in listPages, given caras, and the parts are numbered name_1, name_2 and so on.
    ''' </summary>
    Private Function PorPaginaSeparadoraPDF(Pdf() As Byte, caras As Integer, firmar As Boolean, OpcionesFirma As OpcionesFirma.PropiedadesFirma, Password As String, listPages As List(Of Integer), Optional ByVal MetadataAdicional As List(Of String) = Nothing) As List(Of String)
        oSignPdf.ValidarLicencia(idVersion, MayorVersion, ModeId, ProgramName)
        Dim ListPdf As New List(Of Byte())
        Dim ResultsArchPDF As New List(Of String)
        ListPdf = oSignPdf.SplitPdfsByteIntervalos(Pdf, Me.RutaImagen, caras, listPages, Password)
        If ListPdf.Count = 0 Then
            Throw New Exception("Error Split PDF " & oSignPdf.lastError)
        Else
            For index As Integer = 0 To ListPdf.Count - 1

                Dim RutaSalida As String = CalcularNombre(index + 1)

                If MetaENI Then
                    oSignPdf.ENI_Metadata.Add(MetaENIOrgano)
                    oSignPdf.ENI_Metadata.Add(MetaENITipoDocumental)
                End If

                Dim ArchFirmadoOk As Boolean
                If firmar Then
                    ArchFirmadoOk = oSignPdf.SignPDF(ListPdf(index), OpcionesFirma.pdf_pass, True, Me.Certificado, OpcionesFirma.sha, RutaSalida, "pdf", OpcionesFirma.textoPersonalizado, OpcionesFirma.txt_textoPersonalizado, OpcionesFirma.convertirPDFA, OpcionesFirma.sincROA, OpcionesFirma.encriptar, OpcionesFirma.encriptarAdministador, OpcionesFirma.encriptarUsuario, OpcionesFirma.firmavisible, True, Me.MetaENI, OpcionesFirma.pagFirmaVisible, OpcionesFirma.selladoTiempo, OpcionesFirma.url_selladoTiempo, OpcionesFirma.user_selladoTiempo, OpcionesFirma.password_selladoTiempo, OpcionesFirma.IncluirInfoVisibleTodasPags, OpcionesFirma.posicionFirmaVisible, OpcionesFirma.coordHFV, OpcionesFirma.coordVFV, OpcionesFirma.anchoFV, OpcionesFirma.altoFV, False, 0, OpcionesFirma.rutaImagenFV, OpcionesFirma.crearTIF, True, False, 0, MetadataAdicional)
                Else
                    ArchFirmadoOk = CrearPDFMetadatoSeguro(ListPdf(index), Password, RutaSalida)
                End If

                If ArchFirmadoOk Then
                    ResultsArchPDF.Add(RutaSalida)
                Else
                    ResultsArchPDF.Add(RutaSalida & "; " & oSignPdf.lastError)
                End If
            Next
        End If
        Return ResultsArchPDF
    End Function


    ''' <summary>
    ''' Renders each PDF page to a Bitmap through oSignPdf and returns the 1-based numbers of the
    ''' pages that BuscarPatron accepts. The batch must start with a separator: more pages than
    ''' caras are required, and a first page that fails the test raises an exception. BuscarPatron
    ''' disposes each bitmap.
    ''' </summary>
    Private Function GetPaginasSeparadorasDesdePdfByte(Pdf() As Byte, Password As String, caras As Integer) As List(Of Integer)
        Dim result As New List(Of Integer)
        Dim ListBMPPdf As New List(Of Bitmap)
        ListBMPPdf = Me.oSignPdf.GetListBMPDesdePDF_aByte(Pdf, Password)
        ' With caras 2, at least three pages are needed.
        If ListBMPPdf.Count <= caras Then
            Throw New Exception("El documento solo contiene una página, por lo que no es correcto el lote con Hoja Separadora.")
        End If
        For Index = 0 To ListBMPPdf.Count - 1
            If BuscarPatron(ListBMPPdf(Index)) Then
                result.Add(Index + 1)
            Else
                If Index = 0 Then
                    Throw New Exception("En la primera página no se ha encontrado un separador.")
                End If
            End If
        Next

        Return result
    End Function
    ''' <summary>
    ''' Separator split of a PDF where detection runs on a TIFF rendering made by
    ''' ProcesarLoteHotFolderHelper, using the FreeImage region test. The TIFF is deleted after
    ''' detection, the original PDF bytes are cut, and an empty TIFF name raises an exception.
    ''' </summary>
    Public Function PorPaginaSeparadoraPDFByteDesdeTif(Pdf() As Byte, RutaPdfCertificado As String, caras As Integer, firmar As Boolean, opcionesFirma As OpcionesFirma.PropiedadesFirma, Password As String, eliminarArchivoOrigen As Boolean, ENI As Boolean, ENIOrgano As MetadatosENI, ENITipoDocumental As MetadatosENI, Optional ByVal MetadataAdicional As List(Of String) = Nothing) As List(Of String)
        Dim ListPageSep As List(Of Integer)
        Dim ResultPDf As New List(Of String)
        Dim NomTif As String

        If String.IsNullOrEmpty(DirectorioLote) Then
            DirectorioLote = Path.GetDirectoryName(RutaPdfCertificado)
        End If
        RutaImagen = RutaPdfCertificado

        MetaENI = ENI
        MetaENIOrgano = ENIOrgano
        MetaENITipoDocumental = ENITipoDocumental

        Dim newCarptmp As ProcesarLoteHotFolderHelper
        newCarptmp = New ProcesarLoteHotFolderHelper()

        NomTif = newCarptmp.ConvertirPdfToTif(Pdf, RutaPdfCertificado, Password, Me.oSignPdf)
        If NomTif = "" Then
            Throw New Exception("No se ha podido convertir el Pdf en Tif para ser Divido")
        Else
            ' Page numbers from the TIFF are 1-based, like those from
            ' GetPaginasSeparadorasDesdePdfByte, so PorPaginaSeparadoraPDF accepts either.
            ListPageSep = GetPaginasSeparadorasDesdeTIFF(NomTif, True, caras)
            ResultPDf = PorPaginaSeparadoraPDF(Pdf, caras, firmar, opcionesFirma, Password, ListPageSep, MetadataAdicional)
        End If
        Return ResultPDf

    End Function
    ''' <summary>
    ''' Returns the 1-based numbers of the TIFF pages that EsPatronSeparador accepts, each tested at
    ''' its own X resolution; unlike the rendered-PDF path, page 1 need not be a separator. When
    ''' eliminarArchivoOrigen is True the file is deleted at the end, even if FreeImage could not
    ''' open it.
    ''' </summary>
    Private Function GetPaginasSeparadorasDesdeTIFF(strRutaImagen As String, eliminarArchivoOrigen As Boolean, caras As String) As List(Of Integer)
        Dim result As New List(Of Integer)
        Dim img As FIMULTIBITMAP = FreeImage.OpenMultiBitmap(FREE_IMAGE_FORMAT.FIF_TIFF, strRutaImagen, False, False, True, FREE_IMAGE_LOAD_FLAGS.DEFAULT)
        Dim reader As New BinaryReader(File.OpenRead(strRutaImagen))
        Dim allImageContent() As Byte = reader.ReadBytes(CInt(reader.BaseStream.Length))
        reader.Close()
        Dim ms As New MemoryStream(allImageContent, 0, allImageContent.Length)
        ms.Write(allImageContent, 0, allImageContent.Length)
        Dim decoder As TiffBitmapDecoder
        Dim resolucion As Integer
        decoder = New TiffBitmapDecoder(ms, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.Default)

        If Not img.IsNull Then

            Dim ImgsProcesadas As New List(Of String)
            Dim encoder As New TiffBitmapEncoder()
            Dim tiffAdded As Stream = Nothing
            Dim totalPages As Integer = FreeImage.GetPageCount(img)
            Dim paginaActual As Integer = 0
            Dim paginaSeparadoraEncontrada As Boolean = False

            For page As Integer = 0 To totalPages - 1
                Dim temporary As BitmapSource = decoder.Frames(page)
                Dim paginaBloqueada As FIBITMAP = FreeImage.LockPage(img, page)
                If Not paginaBloqueada.IsNull Then
                    ' The resolution is passed as whole dots per metre.
                    resolucion = CInt(FreeImage.GetDotsPerMeterX(paginaBloqueada))
                    FreeImage.SetDotsPerMeterX(paginaBloqueada, CUInt(resolucion))
                    FreeImage.SetDotsPerMeterY(paginaBloqueada, CUInt(resolucion))
                    If EsPatronSeparador(paginaBloqueada, resolucion) Then
                        paginaSeparadoraEncontrada = True
                        paginaActual = page + 1
                        result.Add(paginaActual)
                    Else
                        If paginaSeparadoraEncontrada Then
                            If caras <> "1" AndAlso caras = "2" Then
                            End If
                        End If
                    End If
                    FreeImage.UnlockPage(img, paginaBloqueada, True)
                End If
            Next

            FreeImage.CloseMultiBitmapEx(img)
            If File.Exists(Path.Combine(Path.GetDirectoryName(strRutaImagen), $"{Path.GetFileNameWithoutExtension(strRutaImagen)}.fispool")) Then File.Delete(Path.Combine(Path.GetDirectoryName(strRutaImagen), $"{Path.GetFileNameWithoutExtension(strRutaImagen)}.fispool"))
        End If

        If eliminarArchivoOrigen Then
            File.Delete(strRutaImagen)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Barcode split of a PDF. GetCodigoBarrasDesdePdfByte fills ResultsArchPDF with the code texts
    ''' and returns the page numbers where they appear; PorIntervalosConNombrePDF then cuts at those
    ''' pages, with caras passed as 0, and names each part after its code.
    ''' </summary>
    Public Function PorCodigoDeBarrasPDFByte(Pdf() As Byte, RutaPdfCertificado As String, Password As String, codeType As BarcodeFormat, LocalizacionBarcode As LocalizacionCodigoDeBarras, ExpresionRegular As String, firmar As Boolean, OpcionesFirma As OpcionesFirma.PropiedadesFirma, ENI As Boolean, ENIOrgano As MetadatosENI, ENITipoDocumental As MetadatosENI, Optional ByVal MetadataAdicional As List(Of String) = Nothing) As List(Of String)

        MetaENI = ENI
        MetaENIOrgano = ENIOrgano
        MetaENITipoDocumental = ENITipoDocumental



        Me.RutaImagen = RutaPdfCertificado

        If String.IsNullOrEmpty(DirectorioLote) Then
            DirectorioLote = Path.GetDirectoryName(RutaPdfCertificado)
        End If

        Dim ResultsArchPDF As New List(Of String)

        ' Here ResultsArchPDF holds code texts, not paths, and becomes ListNomLeidos below.
        Dim ListPage_ArchNom As List(Of Integer) = GetCodigoBarrasDesdePdfByte(Pdf, Password, codeType, LocalizacionBarcode, ExpresionRegular, ResultsArchPDF)
        Return PorIntervalosConNombrePDF(Pdf, 0, firmar, OpcionesFirma, Password, ListPage_ArchNom, ResultsArchPDF, MetadataAdicional)
    End Function


    ''' <summary>
    ''' Cuts the PDF at listPages with oSignPdf and names part index from ListNomLeidos(index)
    ''' through CalcularPathRutaSalida, so ListNomLeidos must have at least as many entries as there
    ''' are parts. Signing, unsigned writing and error reporting follow PorNumeroDePaginasPDF.
    ''' </summary>
    Private Function PorIntervalosConNombrePDF(Pdf() As Byte, caras As Integer, firmar As Boolean, OpcionesFirma As OpcionesFirma.PropiedadesFirma, Password As String, listPages As List(Of Integer), ListNomLeidos As List(Of String), Optional ByVal MetadataAdicional As List(Of String) = Nothing) As List(Of String)
        oSignPdf.ValidarLicencia(idVersion, MayorVersion, ModeId, ProgramName)
        Dim ListPdf As New List(Of Byte())
        Dim ResultsArchPDF As New List(Of String)
        ListPdf = oSignPdf.SplitPdfsByteIntervalosConNombre(Pdf, Me.RutaImagen, caras, listPages, ListNomLeidos, Password)
        If ListPdf.Count = 0 Then
            Throw New Exception("Error Split PDF " & oSignPdf.lastError)
        Else
            For index As Integer = 0 To ListPdf.Count - 1
                Dim RutaSalida As String = CalcularPathRutaSalida(ListNomLeidos.Item(index))
                If MetaENI Then
                    oSignPdf.ENI_Metadata.Add(MetaENIOrgano)
                    oSignPdf.ENI_Metadata.Add(MetaENITipoDocumental)
                End If

                Dim ArchFirmadoOk As Boolean
                If firmar Then
                    ' Passes firmar, which is True in this branch, where the other signing calls
                    ' pass a literal True.
                    ArchFirmadoOk = oSignPdf.SignPDF(ListPdf(index), OpcionesFirma.pdf_pass, firmar, Me.Certificado, OpcionesFirma.sha, RutaSalida, "pdf", OpcionesFirma.textoPersonalizado, OpcionesFirma.txt_textoPersonalizado, OpcionesFirma.convertirPDFA, OpcionesFirma.sincROA, OpcionesFirma.encriptar, OpcionesFirma.encriptarAdministador, OpcionesFirma.encriptarUsuario, OpcionesFirma.firmavisible, True, MetaENI, OpcionesFirma.pagFirmaVisible, OpcionesFirma.selladoTiempo, OpcionesFirma.url_selladoTiempo, OpcionesFirma.user_selladoTiempo, OpcionesFirma.password_selladoTiempo, OpcionesFirma.IncluirInfoVisibleTodasPags, OpcionesFirma.posicionFirmaVisible, OpcionesFirma.coordHFV, OpcionesFirma.coordVFV, OpcionesFirma.anchoFV, OpcionesFirma.altoFV, False, 0, OpcionesFirma.rutaImagenFV, OpcionesFirma.crearTIF, True, False, 0, MetadataAdicional)
                Else
                    ArchFirmadoOk = CrearPDFMetadatoSeguro(ListPdf(index), Password, RutaSalida)
                End If

                If ArchFirmadoOk Then
                    ResultsArchPDF.Add(RutaSalida)
                Else
                    ResultsArchPDF.Add(RutaSalida & "; " & oSignPdf.lastError)
                End If

            Next
        End If
        Return ResultsArchPDF
    End Function
    ''' <summary>
    ''' Reads a barcode on every rendered page with a single reader configuration. Each page with a
    ''' code starts a document: its text goes into ListNomLeidos and its 1-based number into the
    ''' result. Page 1 always starts one, named by timestamp when it has no code, so both lists have
    ''' the same length and begin at page 1.
    ''' </summary>
    Private Function GetCodigoBarrasDesdePdfByte(Pdf() As Byte, Password As String, codeType As BarcodeFormat, LocalizacionBarcode As LocalizacionCodigoDeBarras, ExpresionRegular As String, ByRef ListNomLeidos As List(Of String)) As List(Of Integer)
        Dim result As New List(Of Integer)
        Dim ListBMPPdf As New List(Of Bitmap)
        ListBMPPdf = Me.oSignPdf.GetListBMPDesdePDF_aByte(Pdf, Password)
        Dim CodeText = String.Empty
        Dim cod As New CodigosDeBarras
        Dim parametrosLeerCodActual As New ConfiguracionSeparacionPorCodigoDeBarras
        parametrosLeerCodActual.TipoCodigoEsperado = codeType
        parametrosLeerCodActual.LocalizacionBusqueda = LocalizacionBarcode
        parametrosLeerCodActual.ExpresionRegular = ExpresionRegular
        For Index = 0 To ListBMPPdf.Count - 1
            CodeText = cod.LeerCodigoDeBarras(ListBMPPdf(Index), parametrosLeerCodActual)
            If Not String.IsNullOrEmpty(CodeText) Then
                result.Add(Index + 1)
                ListNomLeidos.Add(CodeText)
            Else
                If Index = 0 Then
                    CodeText = Date.Now.ToString("ddMMyyyyHHmmssfff")
                    result.Add(Index + 1)
                    ListNomLeidos.Add(CodeText)
                End If
            End If
            CodeText = ""
        Next

        Return result
    End Function
    ''' <summary>
    ''' Builds the sanitized name plus .pdf inside DirectorioLote; an existing file gets a timestamp
    ''' before the extension, as in CalcularNombre. Returns an empty string when DirectorioLote is
    ''' empty.
    ''' </summary>
    Private Function CalcularPathRutaSalida(NomArch As String) As String
        Dim RutaSalida As String = ""

        If Not String.IsNullOrEmpty(Me.DirectorioLote) Then
            RutaSalida = Path.Combine(Me.DirectorioLote, $"{NombreArchivoValido(NomArch)}.pdf")
            If File.Exists(RutaSalida) Then RutaSalida = RutaSalida.Replace(".pdf", Format(Now, "yyyy-MM-ddThh_m_ss_fff") & ".pdf")
        End If
        Return RutaSalida
    End Function
    ''' <summary>
    ''' Replaces each character reported by Path.GetInvalidFileNameChars with a hyphen, so "INV/7:A"
    ''' becomes "INV-7-A"; null or empty input is returned unchanged.
    ''' </summary>
    Private Shared Function NombreArchivoValido(nombre As String) As String
        If String.IsNullOrEmpty(nombre) Then Return nombre
        Dim invalidos() As Char = Path.GetInvalidFileNameChars()
        Return New String(nombre.Select(Function(ch) If(Array.IndexOf(invalidos, ch) >= 0, "-"c, ch)).ToArray())
    End Function
    ''' <summary>
    ''' Passes the bytes and password to SecureDoc.SecurePDF and writes the result to NomPDF. It
    ''' returns True whenever no exception escapes, so failures surface as exceptions, not as False.
    ''' </summary>
    Private Function CrearPDFMetadatoSeguro(FilePDF() As Byte, Pwd As String, NomPDF As String) As Boolean
        Dim ocSecure As New SecureDoc
        Dim fileSalida() As Byte
        fileSalida = ocSecure.SecurePDF(FilePDF, Pwd)
        File.WriteAllBytes(NomPDF, fileSalida)
        Return True
    End Function
    ''' <summary>
    ''' Decides whether a page is a separator by how dark a configured rectangle is. The page is
    ''' thresholded to 1 bpp, the rectangle is copied out, and the method returns True as soon as
    ''' the number of dark bytes exceeds height times pitch times PORCENTAJE (0.65 by default).
    ''' Rectangle values in the ini file are millimetres, scaled by dpm / 1000.
    ''' </summary>
    Private Function EsPatronSeparador(FImg As FIBITMAP, dpm As Double) As Boolean

        Dim FImg_copy As FIBITMAP, _
        numBitsPorPixel As Long, _
        height As Long, _
        i As Byte, p As Long, _
        corteImagen As Byte, _
        fondoAHoja As Boolean, _
        pixelCount As Long, _
        coN As UInt32, c As Long, pitch As Long, _
        bits_vec() As Byte, ptr As IntPtr, _
        left As Integer = 0, top As Integer = 0, anchoCrop As Integer = 1, altoCrop As Integer = 1, _
        T_img As FIBITMAP

        ' Defaults kept when the ini file or a key cannot be read: threshold 122 and fraction
        ' 0.65.
        Dim corteImagenPorPuntoCorte As Byte = 122
        Dim factordecimacion As Double = 0.65

        Try

            Try
                Dim pathConfiguracion As String = ""
                ' Same ini file as BuscarPatron, created from the embedded resource when missing.
                pathConfiguracion = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex/QuabeTra", "conftwain.ini")
                If Not File.Exists(pathConfiguracion) Then
                    Dim objArchivo As FileStream = File.Open(pathConfiguracion, FileMode.Create)
                    objArchivo.Write(My.Resources.conftwain, 0, My.Resources.conftwain.Length) : objArchivo.Close()
                End If

                Try
                    corteImagenPorPuntoCorte = CIniArray.ObtenerValor(pathConfiguracion, "PATRON", "PUNTOCORTE", "122")

                Catch : End Try

                Try
                    factordecimacion = CIniArray.ObtenerValor(pathConfiguracion, "PATRON", "PORCENTAJE", "0,65")
                Catch : End Try


                ' The keys are read in this order inside one Try, so a failing key leaves itself
                ' and the keys after it at their defaults (ARRIBA 270, IZQUIERDA 10, DERECHA 200,
                ' ABAJO 290). The ARRIBA value goes into left, which is used as a row offset
                ' below.
                left = CIniArray.ObtenerValor(pathConfiguracion, "PATRON", "ARRIBA", "270")
                top = CIniArray.ObtenerValor(pathConfiguracion, "PATRON", "IZQUIERDA", "10")
                anchoCrop = CIniArray.ObtenerValor(pathConfiguracion, "PATRON", "DERECHA", "200")
                altoCrop = CIniArray.ObtenerValor(pathConfiguracion, "PATRON", "ABAJO", "290")
            Catch ex As Exception
            End Try


            If FreeImage.GetBPP(FImg) > 1 Then
                T_img = FreeImage.Threshold(FImg, corteImagenPorPuntoCorte)
            Else : T_img = FImg
            End If

            ' Chooses which byte values count as dark.
            Dim estoyPintandoPixelBlanco As Boolean = EstaInvertida(T_img)



            ' Converts millimetres to pixels: 270 / 1000 * 7874 gives 2126 rows at 200 dpi. The
            ' value is clamped against the image height because it becomes the vertical offset.
            left = left / 1000 * dpm
            If left < 0 Then
                left = 0
            ElseIf left > FreeImage.GetHeight(T_img) Then
                left = FreeImage.GetHeight(T_img) - 10
            End If

            ' 10 mm gives 79 columns at 7874 dpm; the value is clamped against the width because
            ' it becomes the horizontal offset.
            top = top / 1000 * dpm
            If top < 0 Then
                top = 0
            ElseIf top > FreeImage.GetWidth(T_img) Then
                top = FreeImage.GetWidth(T_img) - 10
            End If

            ' 200 mm gives 1575 at 7874 dpm; a value beyond the width becomes width - 1.
            anchoCrop = anchoCrop / 1000 * dpm
            If anchoCrop < 0 Then
                anchoCrop = 10
            ElseIf anchoCrop > FreeImage.GetWidth(T_img) Then
                anchoCrop = FreeImage.GetWidth(T_img) - 1
            End If

            ' 290 mm gives 2283 at 7874 dpm; a value beyond the height becomes height - 1.
            altoCrop = altoCrop / 1000 * dpm
            If altoCrop < 0 Then
                altoCrop = 10
            ElseIf altoCrop > FreeImage.GetHeight(T_img) Then
                altoCrop = FreeImage.GetHeight(T_img) - 1
            End If
            ' FreeImage.Copy takes left, top, right and bottom. So top and left act as the
            ' horizontal and vertical start, and anchoCrop and altoCrop act as the right and
            ' bottom edges. With the defaults at 200 dpi, the region spans columns 79 to 1575 and
            ' rows 2126 to 2283.
            FImg_copy = FreeImage.Copy(T_img, top, left, anchoCrop, altoCrop)

            If Not FImg_copy.IsNull Then
                height = FreeImage.GetHeight(FImg_copy)
                pitch = FreeImage.GetPitch(FImg_copy)
                c = 0
                ptr = FreeImage.GetBits(FImg_copy)
                ' The region's bits, height times pitch bytes, are copied into a managed array,
                ' with each byte holding eight pixels.
                ReDim bits_vec(height * pitch - 1) : Marshal.Copy(ptr, bits_vec, 0, height * pitch)
                For Each corteImagen In bits_vec
                    If estoyPintandoPixelBlanco Then
                        If corteImagen > 0 Then c += 1
                    Else
                        If corteImagen < 255 Then c += 1
                    End If
                    ' The check runs after every byte, so the loop stops as soon as enough dark
                    ' bytes are seen. For example, 157 rows of 188 bytes give 29516 bytes and a
                    ' limit of 19185.4.
                    If c > height * pitch * factordecimacion Then Return True
                Next
            End If
        Catch e As Exception
            Return False
        Finally
            ' The Finally also runs on the early Return True. The thresholded copy is unloaded
            ' only when it is not the caller's bitmap, which the caller unlocks itself.
            If Not FImg_copy.IsNull Then FreeImage.Unload(FImg_copy)
            If Not T_img.IsNull AndAlso T_img <> FImg Then FreeImage.Unload(T_img)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Samples the middle row of a 1-bpp image and returns True when more of its pixels have index
    ''' 0 than any other index; images deeper than 1 bpp, and any error, give False.
    ''' </summary>
    Private Shared Function EstaInvertida(fImg As FIBITMAP) As Boolean
        Try
            If FreeImage.GetBPP(fImg) > 1 Then Return False
            Dim img As FIBITMAP, blancos As Long, negros As Long, cBiwPix As Byte, i As Integer, j As Integer
            img = fImg
            blancos = 0 : negros = 0
            ' Height / 2 is rounded into the Integer row index, so a height of 2339 gives 1170.
            j = FreeImage.GetHeight(img) / 2
            For i = 0 To FreeImage.GetWidth(img) - 1
                If FreeImage.GetPixelIndex(img, CUInt(i), CUInt(j), cBiwPix) Then
                    If cBiwPix = 0 Then
                        negros += 1
                    Else : blancos += 1
                    End If
                End If
            Next
            If img <> fImg Then FreeImage.Unload(img)
            Return blancos < negros
        Catch
        End Try
        ' Nothing converts to False for a Boolean function.
        Return Nothing
    End Function

End Class
