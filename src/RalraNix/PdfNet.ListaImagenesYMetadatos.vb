' Builds PDFs from images that FreeImage decodes, appends images to a multipage bitmap, reads
' signing certificates from a PDF's signature fields, and keeps a title-to-text metadata table.
' Each converter first checks the validado flag and reports failures through m_UltimaExcepcion
' instead of throwing. An image is loaded from its stream, re-encoded into FreeImage memory,
' copied into a managed byte array and handed to iText. Page size and scale come from pixel count
' and DPI, so one pixel spans 72/dpi points. CMetaDatos entries reach a PDF's Info dictionary only
' when the table is marked initialized and the caller asks for metadata.
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Imports System.IO
Imports System.Security.Cryptography

Imports NtnAgent
Imports NtnAgent.Agent

Imports FreeImageAPI
Imports iTextSharp.text.xml
Imports System.Runtime.InteropServices.Marshal
Imports Org.BouncyCastle.X509
Imports iTextSharp.text.pdf.security

Partial Public Class PdfNet

#Region "METADATA"

    '<summary>
    'Método que añade un objeto con los datos obtenidos del archivo ini introducido.
    '</summary>

    '<param name="inimetadatos">Ruta del archivo de metadatos en formato ini.</param>
    '<param name="metadata">Título de los metadatos cuya información queremos obtener.</param>
    '<returns>Si ha tenido éxito</returns>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function annadirMetadatosIni(ByVal inimetadatos As String, ByVal metadata As String) As Boolean
        ' Loads an ini section into a fresh CMetaDatos held by ntnUsePdfNet, then copies each of
        ' its pairs into this instance's oMetaDatos. Any exception, including one from the ini
        ' loader, gives False.
        Try
            If String.IsNullOrEmpty(inimetadatos) Then
                inimetadatos = ntnUsePdfNet.rutaIniMetadatos
            End If
            ' A new table is created on every call, so pairs from an earlier ini load do not carry
            ' over into resultado.
            ntnUsePdfNet.propRalraNix.oMetaDatos = New PdfNet.CMetaDatos
            ntnUsePdfNet.nombreSeccionMetadatos = metadata
            ntnUsePdfNet.annadirMetadatosIni(inimetadatos)
            Dim resultado As IDictionary = ntnUsePdfNet.propRalraNix.oMetaDatos.ObtenerInfo()
            ' A VB array bound is the upper index, so each array has Count+1 slots. The last slot
            ' stays Nothing, and the loop below never reads it.
            Dim oArrValores(resultado.Count) As String
            Dim oArrTitulos(resultado.Count) As String
            resultado.Keys.CopyTo(oArrTitulos, 0)
            resultado.Values.CopyTo(oArrValores, 0)

            ' If AnnadirMetaDato rejects a pair, it returns 1 without throwing. This loop ignores
            ' that code, so the remaining pairs are still added and the function still returns
            ' True.
            For i As Integer = 0 To resultado.Count - 1
                oMetaDatos.AnnadirMetaDato(oArrTitulos(i), oArrValores(i))
            Next
            annadirMetadatosIni = True
        Catch ex As Exception
            annadirMetadatosIni = False
        End Try
    End Function


#End Region

#Region "CONVERSION A PDF"

    ''' <summary>
    ''' Builds one PDF in memory with one page per decodable stream and returns its bytes, or
    ''' Nothing on failure. Streams FreeImage cannot decode are skipped.
    ''' </summary>
    Public Function ConvertirListaImagenAPDF(ByVal ImgList As List(Of Stream), ByRef rutaPDF As String, ByVal agnadirMetadatos As Boolean) As Byte()
        If validado = False Then
            m_UltimaExcepcion = Excepciones(10)
            Return Nothing

        End If

        Try
            ' The same rutaPDF variable is passed back to the caller because it is ByRef.
            ResolverRuta(rutaPDF)
            '--------------------------------------------------------------------------------------
            Dim Count As Integer = 1
            Dim ImgListBytes2() As Byte

            Dim DirectContent As PdfContentByte
            Dim rect As Rectangle

            Dim pdfBuilder As iTextSharp.text.Document
            Dim escritorPdf As PdfWriter
            Dim msBytes As MemoryStream = New MemoryStream()

            Dim bitmapFT As FIBITMAP
            Dim memoriaImagen As FIMEMORY

            ' Each stream is rewound first, because format detection and loading both read from
            ' its current position.
            For Each img As Stream In ImgList
                img.Position = 0
                Dim formato As FREE_IMAGE_FORMAT = FreeImage.GetFileTypeFromStream(img)
                bitmapFT = FreeImage.LoadFromStream(img, formato)
                If bitmapFT.IsNull = False Then
                    ' Count only advances for decoded images, so the document and writer are
                    ' created for the first image that decodes, even if earlier streams failed. If
                    ' none decode, pdfBuilder stays Nothing, the Close call below throws, and the
                    ' Catch returns Nothing.
                    If Count = 1 Then
                        ' Page size in points is pixels * 72 / dpi. For example, 1700 x 2200 px at
                        ' 200 dpi gives 612 x 792 pt. CLng makes the product Long arithmetic.
                        Dim tWidth As Single = (CLng(FreeImage.GetWidth(bitmapFT)) * 72 / FreeImage.GetResolutionX(bitmapFT))
                        Dim tHeight As Single = (CLng(FreeImage.GetHeight(bitmapFT)) * 72 / FreeImage.GetResolutionY(bitmapFT))
                        rect = New iTextSharp.text.Rectangle(tWidth, tHeight)
                        pdfBuilder = New Document(rect)
                        escritorPdf = PdfWriter.GetInstance(pdfBuilder, msBytes)
                        escritorPdf.SetPdfVersion(PdfWriter.PdfVersion16)
                        If Not String.IsNullOrEmpty(m_PalabrasClave) Then pdfBuilder.AddKeywords(m_PalabrasClave)
                        ' Info entries must be put before Open, so metadata is only written in
                        ' this first-image block, and only when the table is initialized and
                        ' agnadirMetadatos is True.
                        If oMetaDatos.bYaInicializado Then
                            If agnadirMetadatos Then
                                Dim info As IDictionary = oMetaDatos.ObtenerInfo
                                If info IsNot Nothing Then
                                    Dim values As IDictionaryEnumerator = info.GetEnumerator()
                                    While (values.MoveNext())
                                        Dim i As DictionaryEntry = values.Current
                                        escritorPdf.Info.Put(New PdfName(i.Key.ToString), New PdfString(i.Value.ToString))
                                    End While
                                End If
                            End If
                        End If
                        pdfBuilder.Open()
                    End If
                    Count += 1
                    DirectContent = escritorPdf.DirectContent
                    ' The size is set before NewPage so the page NewPage starts matches this
                    ' image. Otherwise every page would keep the first image's size.
                    pdfBuilder.SetPageSize(New Rectangle(CLng(FreeImage.GetWidth(bitmapFT)) * 72 / FreeImage.GetResolutionX(bitmapFT), CLng(FreeImage.GetHeight(bitmapFT)) * 72 / FreeImage.GetResolutionY(bitmapFT)))
                    pdfBuilder.NewPage()
                    Dim DPIresX As Integer = FreeImage.GetResolutionX(bitmapFT)
                    ' A zero-sized FreeImage memory stream grows as SaveToMemory writes the PNG
                    ' encoding into it.
                    memoriaImagen = FreeImage.OpenMemory(IntPtr.Zero, 0)
                    Dim Result As Boolean = FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_PNG, bitmapFT, memoriaImagen, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                    '******************************************
                    Dim data As IntPtr = IntPtr.Zero
                    Dim longitud As Integer = 0
                    FreeImage.AcquireMemory(memoriaImagen, data, longitud)
                    '******************************************

                    '******************************************
                    ReDim ImgListBytes2(longitud)
                    ' The FreeImage buffer belongs to memoriaImagen, so its bytes are copied into
                    ' a managed array before CloseMemory frees it. ReDim gives longitud+1
                    ' elements, so the array ends with one extra zero byte.
                    Copy(data, ImgListBytes2, 0, longitud)
                    FreeImage.CloseMemory(memoriaImagen)
                    '******************************************

                    Dim pdfImage As Image = Image.GetInstance(ImgListBytes2)
                    ' The scale is 72 / dpi as a percentage: 300 dpi gives 24%, so 2480 px draws
                    ' at 595.2 pt and fills the page width. Each axis is scaled by its own resolution.
                    pdfImage.ScalePercent((72.0F / DPIresX) * 100.0F, (72.0F / FreeImage.GetResolutionY(bitmapFT)) * 100.0F)
                    pdfImage.SetAbsolutePosition(0, 0)
                    DirectContent.AddImage(pdfImage, True)
                    ' Unload frees the native bitmap after its bytes have been copied, so each
                    ' iteration releases its own image.
                    FreeImage.Unload(bitmapFT)
                End If
            Next
            pdfBuilder.Close()
            Dim lector As PdfReader = New PdfReader(msBytes.ToArray)

            Return msBytes.ToArray
        Catch ex As Exception
            ' Any failure, including a stream FreeImage cannot handle, ends the whole conversion:
            ' no partial PDF is returned.
            m_UltimaExcepcion = ex.Message
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Appends each decodable stream's image to fmult as a page, returning False with
    ''' m_UltimaExcepcion set on error.
    ''' </summary>
    Function ConvertirListaImagenATIF(ByRef ImgList As List(Of Stream), ByRef fmult As FIMULTIBITMAP) As Boolean
        If validado = False Then
            m_UltimaExcepcion = Excepciones(10)
            Return False
        End If
        Try
            '--------------------------------------------------------------------------------------
            Dim Count As Integer = 1
            'Agregando los FIMULTIBIMAP creados a partir de los bytes de las imágenes.
            Dim bitmapFT As FIBITMAP
            For Each img As Stream In ImgList
                If img IsNot Nothing Then
                    img.Position = 0
                    Dim formato As FREE_IMAGE_FORMAT = FreeImage.GetFileTypeFromStream(img)
                    bitmapFT = FreeImage.LoadFromStream(img, formato)
                    If bitmapFT.IsNull = False Then
                        ' Count advances only for decoded images, so the first decodable image is
                        ' never appended. fmult receives pages from the second decodable image
                        ' onward.
                        If Count <> 1 Then
                            FreeImage.AppendPage(fmult, bitmapFT)
                        End If
                        Count += 1
                        FreeImage.Unload(bitmapFT)
                    End If
                    ' Every non-null stream is closed and disposed here, whether or not it
                    ' decoded, so the caller's list holds unusable streams afterwards.
                    img.Close()
                    img.Dispose()
                End If
            Next
            Return True
        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Converts one image stream to a single-page PDF sized to that image. The image is embedded as
    ''' TIFF rather than PNG, and no keywords are added.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function ConvertirStreamAPDF(ByVal rutaTiff As Stream, Optional addMetadata As Boolean = False) As Byte()
        Dim bytesSalida() As Byte
        If validado = False Then
            m_UltimaExcepcion = Excepciones(10)
            Return Nothing
        End If
        Try
            '--------------------------------------------------------------------------------------
            rutaTiff.Position = 0
            Dim formato As FREE_IMAGE_FORMAT = FreeImage.GetFileTypeFromStream(rutaTiff)
            Dim bitmapFT As FIBITMAP = FreeImage.LoadFromStream(rutaTiff, formato)
            If bitmapFT.IsNull = False Then
                Dim msBytes As MemoryStream = New MemoryStream()
                Dim rect As Rectangle

                Dim tWidth As Single = (CLng(FreeImage.GetWidth(bitmapFT)) * 72 / FreeImage.GetResolutionX(bitmapFT))

                Dim tHeight As Single = (CLng(FreeImage.GetHeight(bitmapFT)) * 72 / FreeImage.GetResolutionY(bitmapFT))
                rect = New iTextSharp.text.Rectangle(tWidth, tHeight)

                Dim pdfBuilder As Document = New Document(rect)
                ' Finally runs on success and on the inner Catch's Return, so the native bitmap is
                ' always unloaded and the document closed before any result leaves.
                Try
                    Dim escritorPdf As PdfWriter = PdfWriter.GetInstance(pdfBuilder, msBytes)

                    escritorPdf.SetPdfVersion(PdfWriter.PdfVersion16)
                    If oMetaDatos.bYaInicializado Then
                        If addMetadata Then
                            Dim info As IDictionary = oMetaDatos.ObtenerInfo
                            If info IsNot Nothing Then
                                Dim values As IDictionaryEnumerator = info.GetEnumerator()
                                While (values.MoveNext())
                                    Dim i As DictionaryEntry = values.Current
                                    escritorPdf.Info.Put(New PdfName(i.Key.ToString), New PdfString(i.Value.ToString))
                                End While
                            End If
                        End If
                    End If
                    pdfBuilder.Open()

                    Dim DirectContent As PdfContentByte = escritorPdf.DirectContent

                    Dim DPIresX As Integer = FreeImage.GetResolutionX(bitmapFT)
                    Dim memoriaImagen As FIMEMORY = FreeImage.OpenMemory(IntPtr.Zero, 0)
                    ' SaveToMemory's result is not checked. A failed encode would surface when
                    ' iText's Image.GetInstance parses the copied bytes.
                    Dim Result As Boolean = FreeImage.SaveToMemory(FREE_IMAGE_FORMAT.FIF_TIFF, bitmapFT, memoriaImagen, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
                    '******************************************
                    Dim data As IntPtr = IntPtr.Zero
                    Dim longitud As Integer = 0
                    FreeImage.AcquireMemory(memoriaImagen, data, longitud)
                    '******************************************

                    '******************************************
                    Dim ImgListByte(longitud) As Byte
                    Copy(data, ImgListByte, 0, longitud)
                    FreeImage.CloseMemory(memoriaImagen)
                    '******************************************

                    Dim pdfImage As Image = Image.GetInstance(ImgListByte)
                    pdfImage.ScalePercent((72.0F / DPIresX) * 100.0F, (72.0F / FreeImage.GetResolutionY(bitmapFT)) * 100.0F)
                    pdfImage.SetAbsolutePosition(0, 0)
                    DirectContent.AddImage(pdfImage, True)
                Catch ex As Exception
                    m_UltimaExcepcion = ex.Message
                    Return Nothing
                Finally
                    FreeImage.Unload(bitmapFT)
                    pdfBuilder.Close()
                End Try

                ' The bytes are read only after Close in Finally has written the PDF trailer into
                ' msBytes.
                Return msBytes.ToArray

            Else
                ' FreeImage could not decode the stream, so no document is created.
                m_UltimaExcepcion = "No se podido cargar el stream pasado por parámetro"
                Return Nothing
            End If
            '--------------------------------------------------------------------------------------
        Catch ex As Exception

        End Try

        Return bytesSalida
    End Function

#End Region

    ''' <summary>
    ''' Obtiene los certificados que se utilizaron para firmar la informacion
    ''' </summary>
    ''' <param name="filename">Ruta completa del archivo pdf</param>
    ''' <param name="pdfPassword">clave del pdf</param>
    ''' <returns>Lista de certificados</returns>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function ObtenerFirmas(filename As String, Optional pdfPassword As String = "") As List(Of X509Certificate)
        ' Lists the signing certificate of each signature field in the PDF. Exceptions from
        ' opening the file or verifying a signature are not caught here and reach the caller.
        Dim certs As New List(Of X509Certificate)
        ' The password is turned into bytes with the system's default code page. An empty password
        ' gives an empty byte array.
        Dim reader As PdfReader = New PdfReader(filename, System.Text.Encoding.Default.GetBytes(pdfPassword))

        Dim fields As AcroFields = reader.AcroFields
        Dim campo As Object = fields.GetFieldItem("Signature1")
        Dim names As Object = fields.GetSignatureNames

        For Each name As String In names
            ' VerifySignature rebuilds the signature data for the named field, and only a non-null
            ' signing certificate is kept. With no signature fields, the list comes back empty.
            Dim signingCert As X509Certificate = fields.VerifySignature(name).SigningCertificate
            If Not IsNothing(signingCert) Then
                certs.Add(signingCert)

            End If
        Next
        Return certs
    End Function
    ''' <summary>
    ''' Exposes the validado flag that each converter checks before doing any work.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public ReadOnly Property estadoValidacion() As Boolean
        Get
            Return validado
        End Get
    End Property
    ''' <summary>
    ''' Holds the title-to-text pairs that the converters put into a PDF's Info dictionary, and can
    ''' also serialize them as an XMP packet.
    ''' </summary>
    <Microsoft.VisualBasic.ComClass("A891245E-6E28-4087-94F2-4B9733824FCB", "80F947E4-8144-4ccc-8298-C1E15FB46DCC", "3CE9AE9C-8A88-429a-8E53-BB5101F03C50")>
    Public Class CMetaDatos
        ''' <summary>
        ''' True while the table is meant to be used. ObtenerInfo, ObtenerMetadato,
        ''' ObtenerColeccionMetadatos, ObtenerStream and the converters all check it before reading
        ''' metadatos.
        ''' </summary>
        Friend bYaInicializado As Boolean = False
        Friend metadatos As System.util.NullValueDictionary(Of String, String)
        Public Sub New()
            ' Because the default constructor adds an entry, every instance built this way starts
            ' with one pair and bYaInicializado True.
            AnnadirMetaDato("Producer", "Ejemplo Software S.L.")
        End Sub
        ''' <summary>
        ''' The given table (a reader's Info) is copied.
        ''' </summary>
        Friend Sub New(info As System.util.INullValueDictionary(Of String, String))
            ' Sets the flag even when the source table is empty, unlike AnnadirMetaDato, which
            ' sets it by adding a pair.
            metadatos = New System.util.NullValueDictionary(Of String, String)(info)
            bYaInicializado = True
        End Sub


        '<summary>
        'Función que permite añadir información relevante dentro de los metadatos.
        '</summary>
        '<param name="Titulo">Título que designa la cadena de texto con información</param>
        '<param name="Descripcion">Cadena de texto con información relevante.</param>
        '<returns>Integer que indica el resultado de la suma de Metadatos.
        '0 = Exito
        '1 = Error
        '</returns>
        <System.Runtime.InteropServices.ComVisible(True)>
        Public Function AnnadirMetaDato(ByVal Titulo As String, ByVal Descripcion As String) As Integer
            ' Returns 0 on success and 1 on any exception from Add, such as a key the dictionary
            ' rejects. The dictionary is created lazily on the first add.
            Try
                If Not bYaInicializado Then bYaInicializado = True
                If metadatos Is Nothing Then metadatos = New System.util.NullValueDictionary(Of String, String)

                metadatos.Add(Titulo, Descripcion)

            Catch ex As Exception
                Return 1
            End Try
            Return 0
        End Function

        '<summary>
        'Función que permite eliminar información relevante dentro de los metadatos.
        '</summary>
        '<param name="Titulo">Título que designa la cadena de texto con información</param>
        '<returns>Integer que indica el resultado de la suma de Metadatos.
        '0 = Exito
        '1 = Error
        '</returns>
        <System.Runtime.InteropServices.ComVisible(True)>
        Public Function EliminarMetaDato(ByVal Titulo As String) As Integer

            Try
                ' Returns 1 when the table was never initialized. On success the function ends
                ' without a Return, so VB yields the Integer default, 0.
                If Not bYaInicializado Then Return 1
                metadatos.Remove(Titulo)
                ' Once the last pair is gone the flag is cleared, so ObtenerInfo returns Nothing
                ' and the converters write no metadata.
                If metadatos.Count = 0 Then bYaInicializado = False
            Catch ex As Exception
                Return 1
            End Try
        End Function

        '<summary>
        'Función que permite obtener la información indexada a un Título de METADATO.
        '</summary>
        '<param name="Titulo">Título que designa la cadena de texto con información</param>
        '<returns>Cadena de texto con la información obtenida en los METADATOS</returns>
        <System.Runtime.InteropServices.ComVisible(True)>
        Public Function ObtenerMetadato(ByVal Titulo As String) As String
            ' Gives an empty string when the table is not initialized, the title is absent, or the
            ' lookup throws, so "" cannot be told apart from a stored empty value.
            Try
                If bYaInicializado Then

                    If metadatos.ContainsKey(Titulo) Then
                        Return metadatos(Titulo)
                    End If
                End If
            Catch ex As Exception
                Return ""
            End Try
            Return ""
        End Function

        '<summary>
        'Función que devuelve la colección de TODOS los METADATOS añadidos en el documento CMetaDatos
        '</summary>
        '<returns> Objeto de tipo Collection que contiene todos los metadatos añadidos.</returns>
        <System.Runtime.InteropServices.ComVisible(False)>
        Public Function ObtenerColeccionMetadatos() As Microsoft.VisualBasic.Collection
            Dim colec As New Microsoft.VisualBasic.Collection
            Try

                ' Returns Nothing when the table is not initialized or when filling the Collection
                ' throws.
                If Me.bYaInicializado Then

                    For Each i In metadatos
                        ' VB Collection keys ignore case, so titles "Title" and "title" collide
                        ' here. The second Add throws, and the method returns Nothing.
                        colec.Add(i.Value, i.Key)
                    Next
                    Return colec
                End If
            Catch ex As Exception
                Return Nothing
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the instance's own dictionary, so changes a caller makes to it change this
        ''' table. Returns Nothing while the flag is False.
        ''' </summary>
        Public Function ObtenerInfo() As System.util.NullValueDictionary(Of String, String)
            If bYaInicializado Then
                Return metadatos
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Serializes the table as an XMP packet, or returns Nothing when it is not initialized.
        ''' </summary>
        Public Function ObtenerStream() As Byte()
            If bYaInicializado Then
                Dim st As New MemoryStream
                Dim escritorXmp As New xmp.XmpWriter(st, metadatos)
                ' Close finishes the packet before the bytes are read. MemoryStream.ToArray works
                ' even if the stream has been closed.
                escritorXmp.Close()
                Return st.ToArray
            Else
                Return Nothing
            End If

        End Function

    End Class

End Class
