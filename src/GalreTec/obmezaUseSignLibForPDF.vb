' Checks that a PDF or raster image meets minimum resolution rules, rebuilds PDFs with a fresh
' document information dictionary, and hands the result to a shared SignPdf instance for signing.
' firmarPDF drives the flow: destination checks, the optional requirement check through
' comprobarRequisitos, then image conversion or reading of PDF bytes, then SetMetadata, then
' loading of signing properties and SignPDF. Each metadata block in SetMetadata relies on shared
' state: it puts a fresh CMetaDatos in propRalraNix.oMetaDatos and sets nombreSeccionMetadatos
' before calling annadirMetadatosIni, then reads the keys back from oMetaDatos. Failed checks
' leave a Spanish message in LogError, while exceptions go to LogearApp.
Imports System.IO
Imports System.Text
Imports SignLib
Imports OpcionesFirmaDocumentos
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions
Imports PdfExtract

Imports FreeImageAPI

Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.xml

Imports RalraNix.PdfNet
Imports ObmezaAgent.Agente
Imports ObmezaAgent.Interfaces
Imports System.Xml.Linq

Public Module obmezaUseSignLibForPDF

    ''' <summary>
    ''' Single shared signer: firmarPDF uses it for ToByteArray and SignPDF and sets its ps_location
    ''' and ps_reason before each signing, so those values persist between calls.
    ''' </summary>
    Public propGalreTec As New SignPdf

    ''' <summary>
    ''' Only failing checks write this; a passing check leaves any earlier message in place.
    ''' </summary>
    Private LogError As String = ""

    ' Firma de Lorvivex
    Private Const C_refHomologacion As String = "0520A319F218D85C"
    ''' <summary>
    ''' Seeded from the application resources and written as "Software+Version" in that same
    ''' fallback branch.
    ''' </summary>
    Private _C_SoftVer As String = My.Resources.C_APPLICATION_NAME
    Private Property C_SoftVer() As String
        Get
            Return _C_SoftVer
        End Get
        Set(ByVal value As String)
            _C_SoftVer = value
        End Set
    End Property
    ''' <summary>
    ''' Used as Creator and Author on every rebuilt PDF, and as Producer in the fallback branch.
    ''' </summary>
    Private Const C_Manufacturer As String = "Lorvivex S.L."

    ''' <summary>
    ''' When True, SetMetadata writes the mandatory keys and MarcaHora; when False it skips that
    ''' whole block.
    ''' </summary>
    Public metadatosObligatorios As Boolean = True


#Region "Ventana Identificaciones"
    ''' <summary>
    ''' Depth-first search of a page's or XObject's /Resources /XObject dictionary for the first
    ''' indirect XObject whose Subtype is Image. Form and Group XObjects are searched through their
    ''' own resources. Direct entries are skipped. The indirect reference is returned, so the caller
    ''' must resolve it.
    ''' </summary>
    Private Function FindImageInPDFDictionary(ByVal pg As PdfDictionary) As PdfObject
        Dim res As PdfDictionary = DirectCast(PdfReader.GetPdfObject(pg.Get(PdfName.RESOURCES)), PdfDictionary)
        Dim xobj As PdfDictionary = DirectCast(PdfReader.GetPdfObject(res.Get(PdfName.XOBJECT)), PdfDictionary)
        Dim hallado As PdfObject
        If xobj IsNot Nothing Then
            For Each name As PdfName In xobj.Keys
                Dim obj As PdfObject = xobj.Get(name)
                If obj.IsIndirect() Then
                    Dim tg As PdfDictionary = DirectCast(PdfReader.GetPdfObject(obj), PdfDictionary)
                    Dim subtype As PdfName = DirectCast(PdfReader.GetPdfObject(tg.Get(PdfName.SUBTYPE)), PdfName)
                    If PdfName.IMAGE.Equals(subtype) Then
                        Return obj
                    Else
                        If PdfName.FORM.Equals(subtype) Then
                            ' A form or group XObject without an image lets the search go on
                            ' with the later entries of this dictionary.
                            hallado = FindImageInPDFDictionary(tg)
                            If hallado IsNot Nothing Then Return hallado
                        Else
                            If PdfName.GROUP.Equals(subtype) Then
                                hallado = FindImageInPDFDictionary(tg)
                                If hallado IsNot Nothing Then Return hallado
                            End If
                        End If
                    End If
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Size of the first image of the PDF's first page, in megapixels of 1,048,576 pixels as ComprobarImagen counts
    ''' them; 0 when the page holds no image.
    ''' </summary>
    Private Function ExtractImagesFromPDF(ByVal file As Stream) As Double
        ' Rewinds the stream so a stream already read by a caller is parsed from its start.
        file.Position = 0
        Dim reader As New PdfReader(file, Nothing, True)
        Try
            Dim obj As PdfObject = FindImageInPDFDictionary(reader.GetPageN(1))
            If obj Is Nothing Then Return 0
            Dim imagen As PdfDictionary = DirectCast(PdfReader.GetPdfObject(obj), PdfDictionary)
            ' Example: a 2480 x 3508 scan gives 8,699,840 / 1,048,576 ≈ 8.30, which passes
            ' ComprobarPDF's 5.0 limit.
            Return imagen.GetAsNumber(PdfName.WIDTH).DoubleValue * imagen.GetAsNumber(PdfName.HEIGHT).DoubleValue / (1024 * 1024)
        Finally
            reader.Close()
        End Try
    End Function

#End Region

#Region "Chequeo260 de firma"

    Private Function ComprobarPDF(ByVal file As Stream) As Boolean

        Dim cantidaddePixeles As Double

        Dim tamannoDoc As Double

        cantidaddePixeles = ExtractImagesFromPDF(file)

        tamannoDoc = Math.Round((file.Length / (1024 * 1024)), 2)


        ' Example: a 2000 x 2000 image gives about 3.81 and fails. A page with no image returns 0
        ' and gets the same message.
        If cantidaddePixeles < 5.0 Then
            LogError = "No se ha podido localizar la imagen del PDF o la resolucion es menor de 5Mpx."
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Accepts the image when either axis rounds above 200 dpi, or else when it has at least 3.6
    ''' megapixels. The stream is not rewound here, unlike the PDF path. A stream Bitmap cannot read
    ''' ends in the empty Catch, so the function returns its default False and leaves LogError
    ''' unchanged.
    ''' </summary>
    Private Function ComprobarImagen(ByVal file As Stream) As Boolean

        Dim bm As Bitmap
        Dim g As Graphics

        Try
            bm = Bitmap.FromStream(file)
            Dim length, height, tamannoimagen As Decimal

            length = Math.Round(CDec(bm.Width))
            height = Math.Round(CDec(bm.Height))
            tamannoimagen = length * height / (1024 * 1024)

            Dim hr As Double = bm.HorizontalResolution
            Dim vr As Double = bm.VerticalResolution

            hr = Math.Round(hr)
            vr = Math.Round(vr)

            ' Exactly 200 dpi does not pass this branch and falls through to the pixel count.
            ' Example: a 72 dpi 2000 x 2000 image gives ≈3.81 and passes, while 1600 x 2000 gives
            ' ≈3.05 and fails.
            If hr > 200 Or vr > 200 Then
                Return True
            End If


            If tamannoimagen >= 3.6 Then
                Return True
            Else
                LogError = "La resolucion es menor de 200 dpi."
                Return False
            End If
        Catch ex As Exception
        Finally
            If Not IsNothing(g) Then g.Dispose()
            ' Runs on every exit path, including the early returns.
            If Not IsNothing(bm) Then bm.Dispose()
        End Try

    End Function


    Public Function comprobarRequisitos(ByVal file As Stream, ByVal ext As String, Optional ByVal pass As String = "") As Boolean

        ' UCase makes the test case-insensitive, so ".pdf" and "pdf" both take the PDF path. Any
        ' other extension, including an empty one, is decoded as a raster image.
        Select Case UCase(ext)
            Case ".PDF"
                Return ComprobarPDF(file)
            Case "PDF"
                Return ComprobarPDF(file)
            Case Else
                Return ComprobarImagen(file)
        End Select

    End Function

#End Region


#Region "Chequeo180 de firma"


    ''' <summary>
    ''' Loads the stream through FreeImage as a multi-page bitmap and reads the resolution of the
    ''' first page only. Both axes must be at least 200: 200 x 200 passes, 200 x 199 fails. This is
    ''' stricter than ComprobarImagen, which needs only one axis above 200. Exceptions are logged to
    ''' LogearApp.
    ''' </summary>
    Public Function checkImageDPI(file As Stream) As Boolean
        Dim hr As Uint32
        Try
            ' Rewinds the stream so FreeImage detects the file type from the first bytes.
            file.Position = 0
            Dim multimapa As FIMULTIBITMAP
            Dim fiDocumentoMemoria As New FIMEMORY
            multimapa = FreeImage.LoadMultiBitmapFromStream(file, FreeImage.GetFileTypeFromStream(file), FREE_IMAGE_LOAD_FLAGS.DEFAULT, fiDocumentoMemoria)
            Dim pagina As FIBITMAP
            Dim paginas As Integer = FreeImage.GetPageCount(multimapa)
            If multimapa.IsNull = False AndAlso paginas > 0 Then
                pagina = FreeImage.LockPage(multimapa, 0)
            End If
            hr = FreeImage.GetResolutionX(pagina)
            Dim vr As Uint32 = FreeImage.GetResolutionY(pagina)
            ' Passing False unlocks the page without writing changes back to the bitmap.
            If Not pagina.IsNull Then FreeImage.UnlockPage(multimapa, pagina, False)
            If Not multimapa.IsNull Then FreeImage.CloseMultiBitmap(multimapa, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
            If hr < 200 Or vr < 200 Then Return False
            Return True
        Catch ex As Exception
            LogearApp.AñadirLog(ex.Message, "")
        End Try
    End Function


#End Region

#Region "Modificar Propiedades Documento"


    'Este modulo modifica los metadato que habia en los docs y mete los de Lorvivex :)

    Public Function SetMetadata(ByVal result() As Byte, pass As String, metadatos As Boolean, eni As Boolean, Optional otraSeccion As String = "", Optional rutaFijaMetadatos As String = "", Optional ByVal masMetadatos() As String = Nothing, Optional Metadatos_ENI As List(Of SignPdf.MetadatosENI) = Nothing) As Byte()
        ' Any exception in the rebuild is logged and turned into Nothing, which firmarPDF treats
        ' as failure.
        Try
            Using inStream = New MemoryStream(result)

                Dim outStream = New MemoryStream()
                ' A missing password becomes an empty string so ASCII.GetBytes always gets a
                ' string.
                If pass Is Nothing Or String.IsNullOrEmpty(pass) Then pass = String.Empty

                Dim fileReader = New PdfReader(inStream, ASCIIEncoding.ASCII.GetBytes(pass))

                ' The first page's size only opens the document; the loop resets the size for
                ' every page, so mixed page sizes are kept.
                Dim newFile = New Document(fileReader.GetPageSize(1))

                Dim writer = PdfWriter.GetInstance(newFile, outStream)

                newFile.Open()

                Dim cb = writer.DirectContent

                Dim pages As Integer = fileReader.NumberOfPages
                Dim i = 1

                ' Each page is copied as an imported template drawn at the origin. The old
                ' document information is not carried over; only the keys put below reach the new
                ' file.
                While i <= pages

                    Dim page = writer.GetImportedPage(fileReader, i)
                    ' SetPageSize applies to the next page, so it must come before NewPage.
                    newFile.SetPageSize(New iTextSharp.text.Rectangle(page.Width, page.Height))
                    newFile.NewPage()
                    cb.AddTemplate(page, 0, 0)
                    i += 1

                End While
                newFile.AddCreator(C_Manufacturer)
                newFile.AddAuthor(C_Manufacturer)

                If metadatosObligatorios Then

                    ' The presence of a file with extension "integrador" next to the metadata ini
                    ' decides where the mandatory keys come from.
                    If File.Exists(Path.ChangeExtension(rutaIniMetadatos, "integrador")) Then

                        Dim rutaIniMetadatosIntegrador As String = Path.ChangeExtension(rutaIniMetadatos, "integrador")

                        propRalraNix.oMetaDatos = New CMetaDatos
                        nombreSeccionMetadatos = "Integrador"
                        'primero del fichero integrador.ini de metadato van los obligatorios
                        ntnUsePdfNet.annadirMetadatosIni(rutaIniMetadatosIntegrador)

                        ' Keys and values are read as two parallel collections indexed by
                        ' position. The loop count comes from ObtenerColeccionMetadatos, so it
                        ' assumes that collection has as many entries as ObtenerInfo.
                        Dim valores As ICollection = propRalraNix.oMetaDatos.ObtenerInfo().Values
                        Dim claves As ICollection = propRalraNix.oMetaDatos.ObtenerInfo().Keys
                        Dim Cantidad As Int32 = propRalraNix.oMetaDatos.ObtenerColeccionMetadatos.Count - 1

                        For i2 = 0 To Cantidad

                            ' Only these three keys are taken from the integrador file; any other
                            ' key in it is ignored.
                            If claves(i2).ToString.Equals("Referencia de Homologacion") Or claves(i2).ToString.Equals("Software+Version") Or claves(i2).ToString.Equals("MarcaHora") Then
                                writer.Info.Put(New PdfName(claves(i2).ToString), New PdfString(valores(i2).ToString))
                            End If
                        Next

                    Else
                        ' Fallback when there is no integrador file: module constants supply
                        ' Producer, the homologation reference and the software name.
                        writer.Info.Put(New PdfName("Producer"), New PdfString(C_Manufacturer))
                        writer.Info.Put(New PdfName("Referencia de Homologacion"), New PdfString(C_refHomologacion))
                        writer.Info.Put(New PdfName("Software+Version"), New PdfString(C_SoftVer))

                    End If
                    ' Runs after either branch, so it replaces any MarcaHora taken from the
                    ' integrador file. Hours and minutes are zero-padded and the offset is the
                    ' local one: 9:05 gives "T09:05" followed by the local offset.
                    writer.Info.Put(New PdfName("MarcaHora"), New PdfString(Now().ToString("yyyy-MM-dd'T'HH:mmzzz")))

                End If

                sRutaFijaMetadatos = sRutaFijaMetadatos

                ' Keys from this section are written unfiltered. Put replaces an existing key, so
                ' this section can override the mandatory values set above.
                If Not String.IsNullOrEmpty(otraSeccion) Then
                    Dim rutaIniMetadatosPOtraSeccion As String = rutaIniMetadatos()
                    propRalraNix.oMetaDatos = New CMetaDatos
                    nombreSeccionMetadatos = otraSeccion
                    ntnUsePdfNet.annadirMetadatosIni(rutaIniMetadatosPOtraSeccion)

                    Dim valores As ICollection = propRalraNix.oMetaDatos.ObtenerInfo().Values
                    Dim claves As ICollection = propRalraNix.oMetaDatos.ObtenerInfo().Keys
                    Dim Cantidad As Int32 = propRalraNix.oMetaDatos.ObtenerColeccionMetadatos.Count - 1

                    For i2 = 0 To Cantidad
                        writer.Info.Put(New PdfName(claves(i2).ToString), New PdfString(valores(i2).ToString))
                    Next

                End If

                If metadatos Then
                    Dim rutaIniMetadatosdos As String = rutaIniMetadatos()
                    propRalraNix.oMetaDatos = New CMetaDatos
                    nombreSeccionMetadatos = "Metadatos"
                    ntnUsePdfNet.annadirMetadatosIni(rutaIniMetadatosdos)

                    Dim valores As ICollection = propRalraNix.oMetaDatos.ObtenerInfo().Values
                    Dim claves As ICollection = propRalraNix.oMetaDatos.ObtenerInfo().Keys
                    Dim Cantidad As Int32 = propRalraNix.oMetaDatos.ObtenerColeccionMetadatos.Count - 1

                    For i2 = 0 To Cantidad

                        ' The general Metadatos section may not replace the three mandatory keys,
                        ' so the values set earlier survive.
                        If claves(i2).ToString.Equals("Referencia de Homologacion") = False And claves(i2).ToString.Equals("Software+Version") = False And claves(i2).ToString.Equals("MarcaHora") = False Then
                            writer.Info.Put(New PdfName(claves(i2).ToString), New PdfString(valores(i2).ToString))
                        End If

                    Next

                End If

                If eni Then
                    Dim rutaIniMetadatosdos As String = rutaIniMetadatos()
                    propRalraNix.oMetaDatos = New CMetaDatos
                    nombreSeccionMetadatos = "ENI"
                    ntnUsePdfNet.annadirMetadatosIni(rutaIniMetadatosdos)

                    Dim valores As ICollection = propRalraNix.oMetaDatos.ObtenerInfo().Values
                    Dim claves As ICollection = propRalraNix.oMetaDatos.ObtenerInfo().Keys
                    Dim Cantidad As Int32 = propRalraNix.oMetaDatos.ObtenerColeccionMetadatos.Count - 1

                    For i2 = 0 To Cantidad
                        ' ENI keys are uppercased. PdfName is case-sensitive, so "ORGANO" can sit
                        ' beside a mixed-case "Organo" written by an earlier block.
                        writer.Info.Put(New PdfName(claves(i2).ToString.ToUpper), New PdfString(valores(i2).ToString))
                    Next

                    'Gestion de metadatos ENI a partir de la clase metadatosENI
                    If Not IsNothing(Metadatos_ENI) Then
                        For Each mEni As SignPdf.MetadatosENI In Metadatos_ENI
                            ' This check runs before the Nothing check, so a NOMBRECARPETA entry
                            ' writes TIPO DOCUMENTAL even when its Valor is empty.
                            If mEni.Campo.ToUpper.Contains("NOMBRECARPETA") Then
                                writer.Info.Put(New PdfName("TIPO DOCUMENTAL".ToUpper), New PdfString(CalcularIdentificador(mEni.Valor)))
                            End If
                            ' VB string "= Nothing" is also true for "", so entries with an empty
                            ' field or value are skipped.
                            If mEni.Campo = Nothing Or mEni.Valor = Nothing Then Continue For
                            writer.Info.Put(New PdfName(mEni.Campo.ToUpper), New PdfString(mEni.Valor))
                            ' An ORGANO entry writes its own value and also an IDENTIFICADOR
                            ' derived from it.
                            If mEni.Campo.ToUpper.Contains("ORGANO") Then
                                writer.Info.Put(New PdfName("IDENTIFICADOR".ToUpper), New PdfString(CalcularIdentificador(mEni.Valor)))
                            End If
                        Next
                    End If
                    ' Logs the path of the ini file used for the ENI section.
                    LogearApp.AñadirLog(rutaIniMetadatosdos, "")

                End If
                If Not IsNothing(masMetadatos) Then
                    Dim rutaIniMetadatosdos As String = rutaIniMetadatos()
                    propRalraNix.oMetaDatos = New CMetaDatos
                    nombreSeccionMetadatos = "Metadatos"
                    ntnUsePdfNet.annadirMetadatosIni(rutaIniMetadatosdos)

                    Dim oMetaD As New CMetaDatos
                    For Each mStr As String In masMetadatos
                        ' The text is split at the first "=" only: "Clave=a=b" yields key
                        ' "Clave" and value "a=b". An entry with no "=" throws, and SetMetadata then
                        ' returns Nothing.
                        oMetaD.AnnadirMetaDato(mStr.Split(New Char() {"="c}, 2)(0), mStr.Split(New Char() {"="c}, 2)(1))
                    Next
                    ' This replaces the ini section loaded just above, so only masMetadatos pairs
                    ' are written. This object stays in propRalraNix after return.
                    propRalraNix.oMetaDatos = oMetaD

                    Dim valores As ICollection = propRalraNix.oMetaDatos.ObtenerInfo().Values
                    Dim claves As ICollection = propRalraNix.oMetaDatos.ObtenerInfo().Keys
                    Dim Cantidad As Int32 = propRalraNix.oMetaDatos.ObtenerColeccionMetadatos.Count - 1

                    For i2 = 0 To Cantidad
                        writer.Info.Put(New PdfName(claves(i2).ToString), New PdfString(valores(i2).ToString))
                    Next
                End If

                ' Closing finishes the PDF and writes the information dictionary.
                ' MemoryStream.ToArray still works after the writer closes the stream.
                newFile.Close()
                Return outStream.ToArray()
            End Using


        Catch ex As Exception

            LogearApp.AñadirLog(ex.Message, "")
            Return Nothing
        End Try
    End Function


#End Region

    '''' <summary>
    '''' Pasamos el PDF a un flujo de bytes y lo firmamos
    '''' </summary>
    Public Function firmarPDF(ByVal pdfstream As Object, ByVal pass As String, ByVal firmar As Boolean, ByVal strRutaPdf As String, _
                              ByVal ext As String, _
                              ByVal textoPersonalizadoEnFirmaVisible As Boolean, _
                              ByVal sTxtPersonalizadoVisible As String, _
                              ByVal saveAsPDFA As Boolean, _
                              ByVal encriptar As Boolean, _
                              ByVal passwordAdmin As String, _
                              ByVal passwordUser As String, _
                              ByVal firmavisible As Boolean, _
                              ByVal agnadirMetadatos As Boolean, _
                              ByVal agnadirMetadatosENI As Boolean, _
                              ByVal paginaFirma As Integer, _
                              ByVal selladotiempo As Boolean, _
                              ByVal urlSelladoTiempo As String, _
                              ByVal userSelladoTiempo As String, _
                              ByVal passwordSelladoTiempo As String, _
                              ByVal incluirInformacionVisibleFirmaTodasPaginas As Boolean, _
                              ByVal posicionTamannoPersonalizadoFirmaVisible As Boolean, _
                              ByVal coordHorizontalFirmaVisible As Double, _
                              ByVal coordVerticalFirmaVisible As Double, _
                              ByVal anchoFirmaVisible As Double, _
                              ByVal altoFirmaVisible As Double, _
                              ByVal rotarFirmaVisible As Boolean, _
                              ByVal anguloRotacionFV As Double, _
                              ByVal rutaImagen As String, ByVal crearTif As Boolean, Optional CertifySignature As Boolean = False, Optional ByVal requisitos As Boolean = True) As Boolean

        ' Stays Nothing for any extension not listed in the Select below, so such files end in
        ' False.
        Dim bytesDelPdf() As Byte


        ' Destination checks run before anything is read from the input stream.
        If Not comprobarDestino(strRutaPdf) Then
            Return False
        End If

        ' The target folder must already exist; it is not created here.
        If System.IO.Directory.Exists(IO.Path.GetDirectoryName(strRutaPdf)) = False Then
            Return False
        End If

        Try
            If requisitos Then
                ' pdfstream is typed Object and reaches the Stream parameter by late-bound
                ' conversion.
                If Not comprobarRequisitos(pdfstream, ext, pass) Then
                    Return False
                End If
            End If

            ' Comparison is on the uppercased extension. Work files with the listed extensions and
            ' files with no extension are refused outright.
            Select Case UCase(ext)
                Case ".PDFFIRMADO"

                    Return False

                Case ".PDFMETADATOS"

                    Return False

                Case ".PDFENCRIPTADO"

                    Return False

                Case ".PDFCONVERTIDO"

                    Return False

                Case ".DB"

                    Return False

                Case ""

                    Return False


                ' Only these extensions are converted from images. ".TIFF" or ".BMP" match no case
                ' and end in False.
                Case ".TIF", ".", ".JPG", ".JPEG", ".PNG"

                    'si es imagen la convertimos en PDF
                    bytesDelPdf = ntnUsePdfNet.propRalraNix.ConvertirImagenAPDF(pdfstream, strRutaPdf, ext, agnadirMetadatos)

                Case ".PDF"

                    bytesDelPdf = propGalreTec.ToByteArray(pdfstream)

            End Select

            If Not IsNothing(bytesDelPdf) Then

                ntnUsePdfNet.sRutaFijaMetadatos = ntnUsePdfNet.sRutaFijaMetadatos
                ' Only the Metadatos and ENI flags are passed, so otraSeccion and masMetadatos are
                ' never used on this path.
                bytesDelPdf = SetMetadata(bytesDelPdf, pass, agnadirMetadatos, agnadirMetadatosENI)
                If IsNothing(bytesDelPdf) Then Return False

                ' Signing properties must be loaded from the ini before Localizacion and
                ' RazondeFirma are copied to the signer.
                ntnUsePdfNet.annadirPropiedadesFirmaMetadatosIni(ntnUsePdfNet.rutaIniMetadatos)

                propGalreTec.ps_location = ntnUsePdfNet.propRalraNix.Localizacion
                propGalreTec.ps_reason = ntnUsePdfNet.propRalraNix.RazondeFirma
                ' SignPDF takes the certificate serial and hash algorithm from shared fields. Its
                ' exceptions are logged with the "ERROR EN SIGNLIB" prefix and make firmarPDF
                ' return False.
                propGalreTec.SignPDF(bytesDelPdf, pass, firmar, strnumseriecert, shaalgorithm, strRutaPdf, ext, textoPersonalizadoEnFirmaVisible, sTxtPersonalizadoVisible, saveAsPDFA, encriptar, passwordAdmin, passwordUser, firmavisible, agnadirMetadatos, agnadirMetadatosENI, paginaFirma, selladotiempo, urlSelladoTiempo, userSelladoTiempo, passwordSelladoTiempo, incluirInformacionVisibleFirmaTodasPaginas, posicionTamannoPersonalizadoFirmaVisible, coordHorizontalFirmaVisible, coordVerticalFirmaVisible, anchoFirmaVisible, altoFirmaVisible, rotarFirmaVisible, anguloRotacionFV, rutaImagen, crearTif, requisitos, CertifySignature, False, 0, Nothing)
            End If

        Catch ex As Exception
            LogearApp.AñadirLog("ERROR EN SIGNLIB: " & ex.Message, "")
            Return False

        End Try

        If IsNothing(bytesDelPdf) Then Return False
        Dim reader As New PdfReader(bytesDelPdf)

        Return True
    End Function

    Public Function comprobarDestino(ByVal ruta As String) As Boolean

        ' Any path containing ".." or ":" is refused. Example: "C:\firmas\a.pdf" returns False,
        ' while "\\srv\firmas\a.pdf" passes.
        If ruta.Contains("..") Or ruta.Contains(":") Then Return False

        Return True
    End Function

End Module
