Imports RalraNix.RalraNix
Imports RalraNix

Imports System.Xml
Imports ObmezaAgent

Imports ObmezaAgent.Interfaces
Imports System.IO
Imports SignLib
Imports SignLib.Certificates

Imports System.Threading
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports FreeImageAPI
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography.Xml
Imports SignLib.Pdf

Imports System.Xml.Schema
Imports System.Xml.XPath
Imports System.Drawing
Imports System.Drawing.Imaging

Imports System.Text.RegularExpressions
Imports GalreTec.Configuracion

Imports System.Text
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports OpcionesFirmaDocumentos

Public Class SignPdf
    Implements IDisposable

    ''' <summary>
    ''' Passed to the constructor of every SignLib PdfSignature and XmlSignature created in this
    ''' class.
    ''' </summary>
    Private key As String = "YOUR-SIGNLIB-LICENSE-KEY"
    ''' <summary>
    ''' Registry subkey under LocalMachine, together with key_name, that getFilesSigned reads and
    ''' setFilesSigned writes; both create it with a value of 0 when it is missing.
    ''' </summary>
    Private key_reg As Object = "SOFTWARE\OBMEZA"
    Private key_name As Object = "WinNTNtotal"

    ''' <summary>
    ''' Compared by ImportarXML with each PDF's "Referencia de Homologacion" metadata entry, written
    ''' by CombinarPdfs into the merged PDF's Info dictionary, and substituted for
    ''' $ReferenciaHomologacion$ by sustituirVariable.
    ''' </summary>
    Private Const C_refHomologacion As String = "0520A319F218D85C"

    ''' <summary>
    ''' Element name of the single node appended under PERIODOCERRADO in ImportarXML; it carries the
    ''' id attribute that the XML signature references.
    ''' </summary>
    Private Const C_Nodo_Cierre As String = "CIERRE"

    ''' <summary>
    ''' Read by the private SignXML: IncludeKeyInfo adds the public key value clause and
    ''' IncludeSignatureCertificate adds the raw certificate clause to KeyInfo. The public SignXML
    ''' sets both to True before signing, which lets it read the certificates back afterwards.
    ''' </summary>
    Private IncludeKeyInfo As Boolean
    Private IncludeSignatureCertificate As Boolean

    ''' <summary>
    ''' Set to True by every failed license check and by XSDErrors; ValidateXmlWithXsd resets it
    ''' before validating and returns it, so it reflects only the latest validation.
    ''' </summary>
    Private errors As Boolean = False
    Public Configuracion As Configuracion
    Public ReescribirArchivos As Boolean = False
    Public lastError As String = ""
    ''' <summary>
    ''' Result code of configurarYfirmar: 9900 on success, 9901 no license, 9902 no certificate,
    ''' 9903 target file exists, 9904 metadata failure, 9905 signing exception, 9906 TIFF failure,
    ''' 9907 any other exception.
    ''' </summary>
    Public idError As Integer
    ''' <summary>
    ''' Signing reason and location, filled from the "Firma" section of the metadata ini file when
    ''' metadata are requested; they feed SigningReason, SigningLocation and the $RazonFirma$ and
    ''' $LocalizacionFirma$ variables, and keep their values between calls.
    ''' </summary>
    Public ps_reason As String
    Public ps_location As String
    ''' <summary>
    ''' Extra metadata passed to SetMetadata; configurarYfirmar replaces it with a non-empty
    ''' MetadataAdicional list and cleanVariables clears it only after a successful signature.
    ''' </summary>
    Public arrayMetadatos() As String
    ''' <summary>
    ''' Copied into obmezaUseSignLibForPDF.metadatosObligatorios right before each SetMetadata call,
    ''' so it must be set before signing to take effect.
    ''' </summary>
    Public metadatosObligatoriosHomologacionDigiFactIn As Boolean = True
    Public oldStyleAcrobat As Boolean = True

    ''' <summary>
    ''' Root folder for ConstruirRutaPDF; SignPDF(Atributos) also strips this many leading
    ''' characters from the signed path to return it relative to the root.
    ''' </summary>
    Public CarpetaBase As String = ""

    Public ENI As Boolean = False

    ''' <summary>
    ''' Passed to SetMetadata by configurarYfirmar; SignPDF(Atributos) passes Nothing instead.
    ''' </summary>
    Public ENI_Metadata As New List(Of MetadatosENI)

    ''' <summary>
    ''' sRutaFijaMetadatos is copied into ntnUsePdfNet and also passed to SetMetadata on both
    ''' signing paths.
    ''' </summary>
    Public bRutaFijaMetadatos As Boolean = False
    Public sRutaFijaMetadatos As String = ""


    ''' <summary>
    ''' Fallback folder: when a stored invoice path does not exist as given, ImportarXML,
    ''' searchInvoice and searchTiffInvoice combine it with this folder.
    ''' </summary>
    Public C_RUTAFACTURAS As String = ""
    ''' <summary>
    ''' These three values are copied into ntnUsePdfNet before rutaIniMetadatos() is asked for the
    ''' ini file that holds the "Firma" section.
    ''' </summary>
    Public rutaConfiguracion As String = "Lorvivex\" & My.Resources.C_APPLICATION_NAME_CONFIG
    Public nombreArchivoIniMetadatos As String = "Metadatos.ini"
    Public nombreSeccionMetadatos As String = "Metadatos"
    Public nombreSeccionFirma As String = "Firma"

    ''' <summary>
    ''' Set by ImportarXML from the current time and written as the id attribute of the CIERRE node;
    ''' the private SignXML uses it as the Signature Id and builds the reference "#" plus this
    ''' value, so the XML it signs must contain an element carrying the same id.
    ''' </summary>
    Dim idAFirmar As String = ""

    ''' <summary>
    ''' Created, initially owned, each time SincronizarConROA completes; each call replaces the
    ''' previous reference.
    ''' </summary>
    Private mtxComprobadaSincronizacion As System.Threading.Mutex

    ''' <summary>
    ''' Current SignLib object; replaced by each verify or sign call and read by sustituirVariable
    ''' for $Firmante$, so that variable only resolves while a certificate is loaded into it.
    ''' </summary>
    Dim ps As PdfSignature


    ''' <summary>
    ''' License parameters saved by ValidarLicencia and reused to validate the RalraNix helper in
    ''' SignPDF(Atributos) and crearPDFDesdeTIF.
    ''' </summary>
    Dim IdProduct As Integer, MajorVersion As Integer, ModeId As Integer, ProgramName As String
    Const NombreMetodo As String = "CanIRun"

    Private _disposed As Boolean = False
    Private ReadOnly _safeHandle As Microsoft.Win32.SafeHandles.SafeFileHandle
    Dim m_DigitalSignatureCertificate As X509Certificate2
    ''' <summary>
    ''' Matches a parenthesised string followed by the Tj text-showing operator; .* is greedy, so
    ''' two Tj operators on the same line are captured as one match.
    ''' </summary>
    Private Const PdfTableFormat As String = "\(.*\)Tj"
    Private PdfTableRegex As New Regex(PdfTableFormat, RegexOptions.Compiled)

    Dim certifyDocument As Integer = 2147483647
    Private Const _ID_TIME_STAMP_TOKEN_ As String = "1.2.840.113549.1.9.16.2.14"
    Private Const _PKCS7_DATA_ As String = "1.2.840.113549.1.7.1"
    Private Const _SIGBLOCKSIZE_ As Integer = 20480     'Tamaño asignado a la información de firma en el PDF. Si la información no cabe no se firma y provoca error.
    Private Const _MAXCRLSIZE_ As Integer = 1048576    '1 Mb
    Private CRLRevocationInfo As List(Of Byte())
    Private OCSPRevocationInfo As List(Of Byte())

    Private crlIsDownloaded As Boolean
    Private CRLSize As Integer
    Private signatureRectangle As iTextSharp.text.Rectangle

    Private textRunDirection As Integer

#Region " Propiedades "

    ''' <summary>
    ''' Certificate used by the private SignXML for the key algorithm, the private key and the
    ''' KeyInfo clauses; set by the public SignXML just before it calls the private one.
    ''' </summary>
    Private Property DigitalSignatureCertificate() As X509Certificate2
        Get
            Return m_DigitalSignatureCertificate
        End Get
        Set(value As X509Certificate2)
            m_DigitalSignatureCertificate = value
        End Set
    End Property
    ''' <summary>
    ''' Asks the license agent to run the function named by NombreMetodo with the program name,
    ''' version, major version and mode, in that order; any negative number or empty name returns
    ''' False before the call, and any exception from the agent also yields False.
    ''' </summary>
    Private Function Comprobar(ByVal versionId As Integer, ByVal MayorVersion As Integer, ByVal ModeId As Integer, ByVal ProgramName As String) As Boolean

        Dim objAgent As New Lorvivex.LicenseManagementSystem.ZaldaRen.Main.Agent
        If versionId < 0 OrElse MayorVersion < 0 OrElse ModeId < 0 OrElse String.IsNullOrEmpty(ProgramName) Then
            Return False
        End If

        Try
            Dim s As New List(Of String)
            s.Add(ProgramName)
            s.Add(versionId.ToString)
            s.Add(MayorVersion.ToString)
            s.Add(ModeId.ToString)
            ' The agent's Response is converted to Boolean on return, so whatever the agent
            ' answers decides the license outcome.
            Return objAgent.InvokeFunction(NombreMetodo, s.ToArray).Response
        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region

    Dim validado As Boolean = False
    Public ResolucionImagenes As Single = 200.0F

    ''' <summary>
    ''' Stores the license parameters for later reuse and caches the agent's answer in validado,
    ''' which every gated member reads; a later call with bad parameters turns an earlier success
    ''' back into False.
    ''' </summary>
    Public Function ValidarLicencia(ByVal PrdId As Integer, ByVal MVersion As Integer, ByVal Model As Integer, ByVal PrgName As String) As Boolean

        Me.IdProduct = PrdId
        Me.MajorVersion = MVersion
        Me.ModeId = Model
        Me.ProgramName = PrgName
        validado = Comprobar(Me.IdProduct, Me.MajorVersion, Me.ModeId, Me.ProgramName)


        Return validado
    End Function


    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()

        ' Configuracion created here supplies the measurement unit used to convert custom
        ' signature coordinates into points before they are applied.
        FreeImageHelper.Instance()    'Para internamente llamar al new() de FreeImageHelper y que ejecute el método
        Me.Configuracion = New Configuracion()

    End Sub

    ''' <summary>
    ''' Builds a one-page PDF whose page has exactly the image's width and height and returns its
    ''' bytes; unlicensed calls and any exception, which is swallowed without logging, both return
    ''' Nothing.
    ''' </summary>
    Public Function ConvertirImagenAPdf(ByVal image As Stream) As Byte()
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If
        Try
            '' Un stream en memoria siempre puede empezar desde el principio
            image.Position = 0
            '' We use Using construct so the PdfDocument is properly disposed once
            '' we're done.
            Using pdfDoc As New PdfSharp.Pdf.PdfDocument()
                '' Add a PdfPage otherwise the pdfDoc in Save(...) will fail
                Dim page As PdfPage = pdfDoc.AddPage()
                ' Declared outside the inner Using so the stream outlives the XImage and can be
                ' read after Save.
                Dim outFile As Stream
                '' Open image, create an instance of PdfSharp image, and set page 
                '' size to image width and heigth
                Using xImg As XImage = XImage.FromStream(image)
                    ' Sizing the page to the image lets DrawImage at the origin cover the page
                    ' exactly, with no margins or scaling.
                    page.Width = xImg.Width
                    page.Height = xImg.Height
                    '' Draw image onto 'canvas' which is PDF document page
                    XGraphics.FromPdfPage(page).DrawImage(xImg, 0, 0, xImg.Width, xImg.Height)
                End Using
                '' Create output stream and save to it
                outFile = New MemoryStream()
                ' The False argument keeps outFile open after saving, which ToByteArray needs
                ' because it rewinds and copies the stream.
                pdfDoc.Save(outFile, False)
                '' Return a byte array for easy DB insertion
                Return ToByteArray(outFile)
            End Using
        Catch ex As Exception

        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the text of each Tj string: for "(abc)Tj", Substring(1) gives "abc)Tj" and Remove at
    ''' the original length minus 4, index 3, drops ")Tj" to give "abc"; escaped parentheses are
    ''' then unescaped and the result trimmed.
    ''' </summary>
    Private Function ExtractPdfContent(rawPdfContent As String) As List(Of String)

        Return PdfTableRegex.Matches(rawPdfContent) _
    .Cast(Of Match) _
    .Select(
           Function(m As Match) m.Value.Substring(1).Remove(m.Value.Length - 4).Replace("\)", ")").Replace("\(", "(").Trim _
           ).ToList

    End Function

    ''' <summary>
    ''' Path overload: reads the whole file into memory and defers to the byte overload, which holds
    ''' the license check.
    ''' </summary>
    Private Function VerifySignature(ByVal pdf As String)

        Dim pdfstream() As Byte = System.IO.File.ReadAllBytes(pdf)

        Return VerifySignature(pdfstream)

    End Function

    ''' <summary>
    ''' Loads the bytes into a fresh SignLib object stored in ps; only the first digital signature
    ''' is checked, so a document with several signatures passes when the first one is valid, and an
    ''' unsigned document returns False.
    ''' </summary>
    Public Function VerifySignature(ByVal pdfstream As Byte()) As Boolean

        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return False
        End If

        ps = New SignLib.Pdf.PdfSignature(Me.key)
        ps.LoadPdfDocument(pdfstream)
        If ps.DocumentProperties.DigitalSignatures.Count < 1 Then Return False
        Return ps.DocumentProperties.DigitalSignatures.Item(0).SignatureIsValid

    End Function


    ''' <summary>
    ''' Returns the simple name from the first signature's certificate with the issuer flag set to
    ''' True, so the name comes from the issuer; an empty string means no license or no signatures.
    ''' </summary>
    Public Function GetDatoSignature(ByVal pdfstream() As Byte, password As String) As String

        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return String.Empty
        End If

        ps = New SignLib.Pdf.PdfSignature(Me.key)
        If String.IsNullOrEmpty(password) Then
            ps.LoadPdfDocument(pdfstream)
        Else
            ' The password must be set on DocumentProperties before LoadPdfDocument so encrypted
            ' documents can be opened.
            ps.DocumentProperties.Password = password
            ps.LoadPdfDocument(pdfstream)
        End If

        If ps.DocumentProperties.DigitalSignatures.Count < 1 Then Return String.Empty
        Return ps.DocumentProperties.DigitalSignatures.Item(0).SignatureCertificate.GetNameInfo(X509NameType.SimpleName, True)

    End Function


    Private Function VerifyMetadata(ByVal pdf As String, ByVal key As String, ByVal value As String) As Boolean

        Dim pdfstream() As Byte = System.IO.File.ReadAllBytes(pdf)

        Return VerifyMetadata(pdfstream, key, value)

    End Function

    ''' <summary>
    ''' Compares the Info dictionary entry for key with value as an exact, case-sensitive string.
    ''' </summary>
    Public Function VerifyMetadata(ByVal pdf As Byte(), ByVal key As String, ByVal value As String) As Boolean

        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return False
        End If

        Dim pd As New iTextSharp.text.pdf.PdfReader(pdf)
        If pd.Info(key) = value Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' An empty password opens the document without one; otherwise the password's ASCII bytes are
    ''' passed to PdfReader as its password.
    ''' </summary>
    Public Function GetMetadata(ByVal pdf As Byte(), key As String, Optional password As String = "") As String

        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return String.Empty
        End If

        Dim pd As iTextSharp.text.pdf.PdfReader

        If password = "" Then
            pd = New iTextSharp.text.pdf.PdfReader(pdf)
        Else
            pd = New iTextSharp.text.pdf.PdfReader(pdf, System.Text.Encoding.ASCII.GetBytes(password))
        End If

        Return pd.Info(key)

    End Function

    ''' <summary>
    ''' Builds a PERIODOCERRADO document with one CIERRE node holding the receptor data from
    ''' cuentaEx and one FACTURA per input invoice. Each invoice is accepted only if its PDF exists,
    ''' matches its SHA1 when one is given, has a valid first signature and the expected
    ''' homologation metadata, and falls inside the period. The first failed check returns Nothing
    ''' with lastError set; other per-invoice exceptions are logged and the loop goes on. The result
    ''' is the saved XML in a MemoryStream.
    ''' </summary>
    <ComVisible(True)>
    Public Function ImportarXML(ByVal indFacturas As XmlDocument, ByVal cuentaEx As CCuentaExplotacionSignPDF, ByRef sXMLFirmado As String, ByVal mes As Integer, ByVal anyo As Integer, Optional ByRef obj As Object = Nothing) As MemoryStream

        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        ' This timestamp-based value becomes both the CIERRE id and the target of the later XML
        ' signature reference.
        Me.idAFirmar = Format(Now, "yyyyMMddTHmssfff")


        Dim xmlMain As XmlNode

        Dim xmlDom As New XmlDocument()
        Dim mstr_result As MemoryStream

        Try
            ' An existing output file is renamed by inserting "_" and a yyyyMMddTHHmmss stamp
            ' before its extension, so a previous closing is kept rather than overwritten.
            If File.Exists(sXMLFirmado) Then Rename(sXMLFirmado, Path.Combine(Path.GetDirectoryName(sXMLFirmado), Path.GetFileNameWithoutExtension(sXMLFirmado) & "_" & Now.ToString("yyyyMMddTHHmmss") & Path.GetExtension(sXMLFirmado)))

            'Creamos la estructura del XML firmado
            xmlDom.LoadXml("<?xml version=""1.0"" encoding=""utf-8""?>" &
                             "<PERIODOCERRADO>" &
                             "</PERIODOCERRADO>")
            ' AppendChild returns the appended node, so xmlMain is the CIERRE element that all
            ' receptor and invoice data go under.
            xmlMain = xmlDom.DocumentElement.AppendChild(xmlDom.CreateElement(C_Nodo_Cierre))

            xmlMain.Attributes.Append(xmlDom.CreateAttribute("id"))
            xmlMain.Attributes("id").Value = idAFirmar

            xmlMain.AppendChild(xmlDom.CreateElement("RECEPTOR"))
            xmlMain("RECEPTOR").AppendChild(xmlDom.CreateElement("TIPOPERSONA"))
            xmlMain("RECEPTOR").Item("TIPOPERSONA").InnerText = cuentaEx.Tipo
            xmlMain("RECEPTOR").AppendChild(xmlDom.CreateElement("NIF"))
            xmlMain("RECEPTOR").Item("NIF").InnerText = cuentaEx.NIF
            xmlMain("RECEPTOR").AppendChild(xmlDom.CreateElement("NOMBRE"))
            xmlMain("RECEPTOR").Item("NOMBRE").InnerText = cuentaEx.Nombre
            xmlMain("RECEPTOR").AppendChild(xmlDom.CreateElement("DIRECCION"))
            xmlMain("RECEPTOR").Item("DIRECCION").InnerText = cuentaEx.Direccion
            xmlMain("RECEPTOR").AppendChild(xmlDom.CreateElement("CODPOSTAL"))
            xmlMain("RECEPTOR").Item("CODPOSTAL").InnerText = cuentaEx.CodPostal
            xmlMain("RECEPTOR").AppendChild(xmlDom.CreateElement("CIUDAD"))
            xmlMain("RECEPTOR").Item("CIUDAD").InnerText = cuentaEx.Ciudad
            xmlMain("RECEPTOR").AppendChild(xmlDom.CreateElement("PROVINCIA"))
            xmlMain("RECEPTOR").Item("PROVINCIA").InnerText = cuentaEx.Provincia

            xmlMain.AppendChild(xmlDom.CreateElement("FACTURAS"))

            Dim intNumFactura As Integer = 0
            Dim listaPDFs As New List(Of String)
            ' The XPath starts with "//", so FACTURA elements under any FACTURAS element anywhere
            ' in the input are processed, in document order.
            For Each node As XmlNode In indFacturas.DocumentElement.SelectNodes("//FACTURAS/FACTURA")
                Try
                    Dim intNumTotFacturas As Integer = indFacturas.DocumentElement.SelectNodes("//FACTURAS/FACTURA").Count
                    Dim xmlSubMain As XmlNode = xmlMain("FACTURAS").AppendChild(xmlDom.CreateElement("FACTURA"))
                    ' The pdffirmado attribute is either a single PDF path or "pdf;tif;sha1"; the
                    ' second and third parts switch on the SHA check and the TIFF path written to
                    ' PDF_FIRMADO.
                    Dim informacionPDF() As String = node.Attributes("pdffirmado").Value.Split(";")
                    Dim RutaPDF As String = informacionPDF(0)
                    Dim RutaPDFtif As String = ""
                    Dim sha As String = ""
                    ' The fallback combines the folder with the whole attribute value, not only
                    ' its first part.
                    If Not File.Exists(RutaPDF) Then RutaPDF = Path.Combine(C_RUTAFACTURAS, (node.Attributes("pdffirmado").Value))
                    If informacionPDF.Count > 1 Then
                        RutaPDFtif = informacionPDF(1)
                        sha = informacionPDF(2)
                    End If


                    ' A missing PDF ends the whole import, not just this invoice, with Nothing
                    ' returned.
                    If Not File.Exists(RutaPDF) Then
                        lastError = "El archivo PDF de la factura " & node.Attributes("numerofactura").Value & " no existe: " & RutaPDF
                        Return Nothing
                    End If
                    'COMPROBAR QUE EL SHA1 DEL FICHERO PDF COINCIDA CON EL ATRIBUTO @SHA
                    Dim shaObtenido As String = CalcularValoresHash.HashArchivo_Str(RutaPDF, CalcularValoresHash.Algorithm.SHA1)

                    If informacionPDF.Count > 1 Then
                        If Not shaObtenido.Equals(sha) Then
                            lastError = "El archivo PDF de la factura " & node.Attributes("numerofactura").Value & " no tiene el sha correcto: " & RutaPDF
                            Return Nothing
                        End If
                    End If
                    'Comprobar que no sea un pdf duplicado
                    For Each shaPDF As String In listaPDFs
                        If shaPDF = shaObtenido Then
                            If Not IsNothing(obj) Then obj = ("Se ha encontrado un PDF duplicado." & vbCrLf & " Factura: " & node.Attributes("numerofactura").Value)
                        End If
                    Next


                    'Comprobar la firma.
                    If Not VerifySignature(RutaPDF) Or Not VerifyMetadata(RutaPDF, "Referencia de Homologacion", C_refHomologacion) Then
                        lastError = "No se ha podido verificar la firma del pdf " & node.Attributes("pdffirmado").Value & "  o los metadatos no son correctos."
                        Return Nothing
                    End If

                    ' The hash joins the duplicate list only after the invoice passed every check,
                    ' so rejected files are never matched as duplicates.
                    listaPDFs.Add(shaObtenido)
                    ' The full set of child elements is created empty in this fixed order and
                    ' filled by name below; values missing from the input leave their element
                    ' empty.
                    xmlSubMain.AppendChild(xmlDom.CreateElement("PDF_FIRMADO"))
                    xmlSubMain.AppendChild(xmlDom.CreateElement("SHA1_PDF"))
                    xmlSubMain.AppendChild(xmlDom.CreateElement("ORDEN_RECEPCION"))
                    xmlSubMain.AppendChild(xmlDom.CreateElement("NUMERO_REGISTRO_IVA"))
                    xmlSubMain.AppendChild(xmlDom.CreateElement("EMISOR"))
                    xmlSubMain("EMISOR").AppendChild(xmlDom.CreateElement("TIPOPERSONA"))
                    xmlSubMain("EMISOR").AppendChild(xmlDom.CreateElement("TIPORESIDENCIA"))
                    xmlSubMain("EMISOR").AppendChild(xmlDom.CreateElement("NIF"))
                    xmlSubMain("EMISOR").AppendChild(xmlDom.CreateElement("NOMBRE"))
                    xmlSubMain("EMISOR").AppendChild(xmlDom.CreateElement("DIRECCION"))
                    xmlSubMain("EMISOR").AppendChild(xmlDom.CreateElement("CODPOSTAL"))
                    xmlSubMain("EMISOR").AppendChild(xmlDom.CreateElement("CIUDAD"))
                    xmlSubMain("EMISOR").AppendChild(xmlDom.CreateElement("PROVINCIA"))
                    xmlSubMain("EMISOR").AppendChild(xmlDom.CreateElement("PAIS"))
                    xmlSubMain.AppendChild(xmlDom.CreateElement("FECHA"))
                    xmlSubMain.AppendChild(xmlDom.CreateElement("NUMEROFACTURA"))
                    xmlSubMain.AppendChild(xmlDom.CreateElement("NUMEROPEDIDO"))
                    xmlSubMain.AppendChild(xmlDom.CreateElement("NUMEROALBARAN"))
                    xmlSubMain.AppendChild(xmlDom.CreateElement("FORMAPAGO"))
                    xmlSubMain.AppendChild(xmlDom.CreateElement("BASEEXENTA"))
                    xmlSubMain.AppendChild(xmlDom.CreateElement("TOTAL"))
                    xmlSubMain.AppendChild(xmlDom.CreateElement("REGISTROSIVA"))

                    ' With the three-part form PDF_FIRMADO records the TIFF path, otherwise the
                    ' PDF path; searchInvoice and searchTiffInvoice later read this element back.
                    If informacionPDF.Count > 1 Then
                        xmlSubMain("PDF_FIRMADO").InnerText = RutaPDFtif
                    Else
                        xmlSubMain("PDF_FIRMADO").InnerText = RutaPDF
                    End If

                    xmlSubMain("NUMEROFACTURA").InnerText = node.Attributes("numerofactura").Value
                    ' Invoices without a register number get "autonum-0", "autonum-1" and so on;
                    ' the counter only advances for these invoices, so numbering is dense among
                    ' them.
                    If Not String.IsNullOrEmpty(node.Attributes("numeroregistro").Value) Then
                        xmlSubMain("NUMERO_REGISTRO_IVA").InnerText = node.Attributes("numeroregistro").Value
                    Else
                        xmlSubMain("NUMERO_REGISTRO_IVA").InnerText = "autonum-" & intNumFactura.ToString
                        intNumFactura += 1
                    End If

                    ' The normalised date is split on "/" and, when that gives one part, on "-";
                    ' element 1 is read as the month and element 2 as the year, so a
                    ' day-month-year order is assumed.
                    Dim strFechaComoCorrecta As String = Funciones.EsFecha(node.Attributes("fecha").Value)
                    Dim arrayFecha As String() = Split(strFechaComoCorrecta, "/")
                    If arrayFecha.Count = 1 Then arrayFecha = Split(strFechaComoCorrecta, "-")
                    xmlSubMain("FECHA").InnerText = node.Attributes("fecha").Value

                    ' periodoTributario 0 means the period is the single month mes; otherwise
                    ' mesDesde becomes the last month of mes's quarter, for example mes = 5 gives
                    ' Ceiling(5 / 3) * 3 = 6, capped at 12.
                    Dim mesDesde As Integer = 0
                    If cuentaEx.periodoTributario = 0 Then
                        mesDesde = mes
                    Else
                        mesDesde = Math.Ceiling(mes / 3) * 3
                        If mesDesde >= 12 Then
                            mesDesde = 12
                        End If
                    End If

                    ' The invoice month must lie between mes and mesDesde and its year must equal
                    ' anyo; with quarterly periods and mes = 4, months 4 to 6 pass, while mes = 5
                    ' accepts only 5 and 6.
                    If CInt(arrayFecha(1)) < mes Or CInt(arrayFecha(1)) > mesDesde Or Not CInt(arrayFecha(2)) = anyo Then
                        ' The message appends the period start date, the raw invoice date and the
                        ' first day of the month after mesDesde, so the accepted range can be read
                        ' from the log.
                        lastError = "VERIFIQUE LA FECHA DE LA FACTURA ('DD/MM/YYYY'). Fecha incorrecta en factura " & node.Attributes("numerofactura").Value & New Date(anyo, mes, 1) & "--" & node.Attributes("fecha").Value & "--" & New Date(anyo, mesDesde, 1).AddMonths(1).ToString
                        Return Nothing
                    End If

                    xmlSubMain("TOTAL").InnerText = node.Attributes("total").Value

                    If Not IsNothing(node.Attributes("baseexenta")) Then
                        xmlSubMain("BASEEXENTA").InnerText = node.Attributes("baseexenta").Value
                    End If
                    ' The total is parsed with the current culture's number format, the same as
                    ' the VAT amounts below, so both sides of the totals check use one parsing
                    ' rule.
                    Dim importeTotal As Double = Convert.ToDouble(node.Attributes("total").Value)
                    xmlSubMain("SHA1_PDF").InnerText = shaObtenido
                    ' PROVEEDOR and its nif attribute are required; a missing one throws into the
                    ' per-invoice Catch, while the other supplier attributes are optional.
                    xmlSubMain("EMISOR")("NIF").InnerText = node("PROVEEDOR").Attributes("nif").Value
                    If Not IsNothing(node("PROVEEDOR").Attributes("nombre")) Then xmlSubMain("EMISOR")("NOMBRE").InnerText = node("PROVEEDOR").Attributes("nombre").Value
                    If Not IsNothing(node("PROVEEDOR").Attributes("direccion")) Then xmlSubMain("EMISOR")("DIRECCION").InnerText = node("PROVEEDOR").Attributes("direccion").Value
                    If Not IsNothing(node("PROVEEDOR").Attributes("codpostal")) Then xmlSubMain("EMISOR")("CODPOSTAL").InnerText = node("PROVEEDOR").Attributes("codpostal").Value
                    If Not IsNothing(node("PROVEEDOR").Attributes("ciudad")) Then xmlSubMain("EMISOR")("CIUDAD").InnerText = node("PROVEEDOR").Attributes("ciudad").Value
                    If Not IsNothing(node("PROVEEDOR").Attributes("provincia")) Then xmlSubMain("EMISOR")("PROVINCIA").InnerText = node("PROVEEDOR").Attributes("provincia").Value
                    If Not IsNothing(node("PROVEEDOR").Attributes("pais")) Then xmlSubMain("EMISOR")("PAIS").InnerText = node("PROVEEDOR").Attributes("pais").Value

                    ' Sums base plus VAT for every VAT record and compares the sum to the total at
                    ' two decimals, for example base 100 and VAT 21 against a total of 121.00
                    ' match; a mismatch is only logged and the invoice is kept.
                    Dim importeTotalBaseImponible As Double = 0
                    If node("REGISTROSIVA").HasChildNodes Then

                        For Each nodoChild In node("REGISTROSIVA").ChildNodes
                            Dim xmlsubsubmain As XmlNode = xmlSubMain("REGISTROSIVA").AppendChild(xmlDom.CreateElement("REGISTROIVA"))
                            Dim xmlNodeTipo As XmlNode = xmlsubsubmain.AppendChild(xmlDom.CreateElement("TIPOIVA"))
                            Dim xmlNodebaseimponible As XmlNode = xmlsubsubmain.AppendChild(xmlDom.CreateElement("BASEIMPONIBLE"))
                            Dim xmlNodeImporte As XmlNode = xmlsubsubmain.AppendChild(xmlDom.CreateElement("IMPORTEIVA"))
                            xmlNodeTipo.InnerText = nodoChild.Attributes("tipo").Value
                            xmlNodebaseimponible.InnerText = nodoChild.Attributes("baseimponible").Value
                            xmlNodeImporte.InnerText = nodoChild.Attributes("iva").Value
                            Dim impTipoIva As Double = Convert.ToDouble(nodoChild.Attributes("iva").Value)
                            Dim impBase As Double = Convert.ToDouble(nodoChild.Attributes("baseimponible").Value)
                            importeTotalBaseImponible = importeTotalBaseImponible + impTipoIva + impBase
                        Next

                        If Not Math.Round(importeTotalBaseImponible, 2) = Math.Round(importeTotal, 2) Then
                            LogearApp.AñadirLog("TOTALES INVALIDOS EN " & node.Attributes("numerofactura").Value, "")
                        End If
                    End If
                Catch ex As Exception
                    ' When an invoice fails here, the FACTURA element appended for it stays in the
                    ' output with whatever was filled in before the exception.
                    LogearApp.AñadirLog("liada en " & node.Attributes("numerofactura").Value, "")
                    LogearApp.AñadirLog(ex.Message, "")
                End Try
            Next

        Catch ex As Exception
            ' Failures outside the per-invoice loop, such as the rename or the input document
            ' having no root element, return Nothing.
            LogearApp.AñadirLog("Error signpdf: " & ex.Message, "")
            Return Nothing
        End Try
        ' XmlDocument.Save leaves the stream positioned at its end, so callers must rewind before
        ' reading it.
        mstr_result = New MemoryStream()
        xmlDom.Save(mstr_result)
        Return mstr_result

    End Function

    ''' <summary>
    ''' Compares the expected hash string with the computed one using case-sensitive String.Equals,
    ''' so both must use the same hex casing.
    ''' </summary>
    Private Function VerificarSHA(ByVal archivoOrigen As String, sha As String) As Boolean
        Dim shaObtenido As String = CalcularValoresHash.HashArchivo_Str(archivoOrigen, CalcularValoresHash.Algorithm.SHA1)
        Return sha.Equals(shaObtenido)
    End Function
    ''' <summary>
    ''' Checks only the first element named "Signature" in the file, using the key information
    ''' embedded in that signature.
    ''' </summary>
    Private Function VerifyXmlFile(ByVal Name As String) As [Boolean]

        If Name Is Nothing Then

            Throw New ArgumentNullException("Name")

        End If

        ' Create a new XML document.
        Dim xmlDoc As New XmlDocument()

        ' Load the passed XML file using it's name.
        xmlDoc.Load(Name)

        ' Create a new SignedXml object and pass it
        ' the XML document class.
        Dim signedXml As New SignedXml(xmlDoc)

        ' Find the "Signature" node and create a new
        ' XmlNodeList object.
        Dim nodeList As XmlNodeList = xmlDoc.GetElementsByTagName("Signature")

        ' Load the signature node.
        signedXml.LoadXml(CType(nodeList(0), XmlElement))

        ' Check the signature and return the result.
        Return signedXml.CheckSignature()
    End Function

    ''' <summary>
    ''' Appends a PERIODO entry (fecha, estado "1" for closed or "0" when abierto, invoice count,
    ''' signed XML path) to the index, recomputes the header totals and saves the index to
    ''' sXMLindPeriodos. The index must already contain CABECERA with CUENTAEXPLOTACION,
    ''' TOTALPERIODOS and TOTALFACTURAS, and a PERIODOS element.
    ''' </summary>
    Public Function CrearIndPeriodos(ByVal indPeriodos As XmlDocument, ByVal cuentaEx As CCuentaExplotacionSignPDF, ByVal periodo As String, ByVal sXMLFirmado As String, ByVal sXMLindPeriodos As String, ByVal indFacturas As XmlDocument, Optional ByVal abierto As Boolean = False)

        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        Dim intTotalFacturas As Integer = 0
        Dim xmlMainIndice As XmlNode = indPeriodos.SelectSingleNode("//CABECERA")
        ' The account NIF is written only when the header field is empty, so an existing value is
        ' kept.
        If String.IsNullOrEmpty(xmlMainIndice("CUENTAEXPLOTACION").InnerText) Then xmlMainIndice("CUENTAEXPLOTACION").InnerText = cuentaEx.NIF
        If indPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO").Count > 0 Then
            indPeriodos.DocumentElement("CABECERA")("TOTALPERIODOS").InnerText = indPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO").Count
        Else
            indPeriodos.DocumentElement("CABECERA")("TOTALPERIODOS").InnerText = 0
        End If

        ' The new PERIODO is appended before the totals are recalculated so it is counted in them.
        Dim xmlMainIndicePeriodos As XmlNode = indPeriodos.DocumentElement("PERIODOS").AppendChild(indPeriodos.CreateElement("PERIODO"))
        xmlMainIndicePeriodos.Attributes.Append(indPeriodos.CreateAttribute("fecha"))
        xmlMainIndicePeriodos.Attributes.Append(indPeriodos.CreateAttribute("estado"))
        xmlMainIndicePeriodos.Attributes.Append(indPeriodos.CreateAttribute("totalfacturas"))
        xmlMainIndicePeriodos.Attributes.Append(indPeriodos.CreateAttribute("rutaxml"))
        xmlMainIndicePeriodos.Attributes("fecha").Value = periodo
        xmlMainIndicePeriodos.Attributes("estado").Value = "1"
        If abierto Then
            xmlMainIndicePeriodos.Attributes("estado").Value = "0"

        End If
        ' totalfacturas counts FACTURA nodes in the invoice document, the same selection
        ' ImportarXML walks.
        xmlMainIndicePeriodos.Attributes("totalfacturas").Value = indFacturas.DocumentElement.SelectNodes("//FACTURAS/FACTURA").Count
        xmlMainIndicePeriodos.Attributes("rutaxml").Value = sXMLFirmado


        If indPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO").Count > 0 Then
            ' Only periods whose estado is "1" or "0" are counted; for periods with estado 1, 0
            ' and 2 holding 10, 5 and 7 invoices, TOTALPERIODOS becomes 2 and TOTALFACTURAS 15.
            indPeriodos.DocumentElement("CABECERA")("TOTALPERIODOS").InnerText = indPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO[@estado='1' or @estado='0']").Count
        Else
            indPeriodos.DocumentElement("CABECERA")("TOTALPERIODOS").InnerText = 0
        End If
        For Each node As XmlNode In indPeriodos.DocumentElement.SelectNodes("PERIODOS/PERIODO[@estado='1' or @estado='0']")
            ' The attribute string is converted to a number implicitly, so a non-numeric
            ' totalfacturas throws here.
            intTotalFacturas = intTotalFacturas + node.Attributes("totalfacturas").Value
        Next


        xmlMainIndice("TOTALFACTURAS").InnerText = intTotalFacturas
        indPeriodos.Save(sXMLindPeriodos)

        Return True
    End Function

    ''' <summary>
    ''' Same header and period bookkeeping as CrearIndPeriodos, applied to the integration document
    ''' itself; the new PERIODO gets an invoice count taken from that same document and the signed
    ''' XML path, and the result is saved to rutaXmlIntegracion.
    ''' </summary>
    Public Function CrearXMLIntegracion(ByVal xmlIntegracion As XmlDocument, ByVal cuentaEx As CCuentaExplotacionSignPDF, ByVal sXMLFirmado As String, ByVal rutaXmlIntegracion As String)

        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        Dim intTotalFacturas As Integer = 0
        Dim xmlMainIndice As XmlNode = xmlIntegracion.SelectSingleNode("//CABECERA")
        If String.IsNullOrEmpty(xmlMainIndice("CUENTAEXPLOTACION").InnerText) Then xmlMainIndice("CUENTAEXPLOTACION").InnerText = cuentaEx.NIF
        If xmlIntegracion.DocumentElement.SelectNodes("PERIODOS/PERIODO").Count > 0 Then
            xmlIntegracion.DocumentElement("CABECERA")("TOTALPERIODOS").InnerText = xmlIntegracion.DocumentElement.SelectNodes("PERIODOS/PERIODO").Count
        Else
            xmlIntegracion.DocumentElement("CABECERA")("TOTALPERIODOS").InnerText = 0
        End If

        ' The fecha and estado attributes are created with empty values here, so the estado filter
        ' below does not count this new period.
        Dim xmlMainIndicePeriodos As XmlNode = xmlIntegracion.DocumentElement("PERIODOS").AppendChild(xmlIntegracion.CreateElement("PERIODO"))
        xmlMainIndicePeriodos.Attributes.Append(xmlIntegracion.CreateAttribute("fecha"))
        xmlMainIndicePeriodos.Attributes.Append(xmlIntegracion.CreateAttribute("estado"))
        xmlMainIndicePeriodos.Attributes.Append(xmlIntegracion.CreateAttribute("totalfacturas"))
        xmlMainIndicePeriodos.Attributes.Append(xmlIntegracion.CreateAttribute("rutaxml"))
        xmlMainIndicePeriodos.Attributes("totalfacturas").Value = xmlIntegracion.DocumentElement.SelectNodes("//FACTURAS/FACTURA").Count
        xmlMainIndicePeriodos.Attributes("rutaxml").Value = sXMLFirmado


        If xmlIntegracion.DocumentElement.SelectNodes("PERIODOS/PERIODO").Count > 0 Then
            xmlIntegracion.DocumentElement("CABECERA")("TOTALPERIODOS").InnerText = xmlIntegracion.DocumentElement.SelectNodes("PERIODOS/PERIODO[@estado='1' or @estado='0']").Count
        Else
            xmlIntegracion.DocumentElement("CABECERA")("TOTALPERIODOS").InnerText = 0
        End If
        For Each node As XmlNode In xmlIntegracion.DocumentElement.SelectNodes("PERIODOS/PERIODO[@estado='1' or @estado='0']")
            intTotalFacturas = intTotalFacturas + node.Attributes("totalfacturas").Value
        Next


        xmlMainIndice("TOTALFACTURAS").InnerText = intTotalFacturas
        xmlIntegracion.Save(rutaXmlIntegracion)

        Return True
    End Function

    ''' <summary>
    ''' Reads the time from an NTP server without changing the clock; when the server time differs
    ''' from the local clock in year, month, day, hour or minute, Connect is called again with True.
    ''' Inner failures are only logged and still return 0; 500 is returned only when the client
    ''' cannot be created.
    ''' </summary>
    Private Function SincronizarConROA() As Integer

        Try
            Dim Client As New NTPClient("hora.roa.es")
            Dim horaSistema As Date = DateAndTime.Now
            Dim Comprobacion As Boolean = True
            Try
                Client.Connect(False)
                Dim d As Date = Client.ReceiveTimestamp
                If d.Year = horaSistema.Year Then
                    If d.Month = horaSistema.Month Then
                        If d.Day = horaSistema.Day Then
                            If d.Hour = horaSistema.Hour Then
                                ' The two minute tests together pass only when the difference is
                                ' exactly 0, so 10:00:59 locally against 10:01:00 from the server
                                ' still triggers the second call.
                                If d.Minute - horaSistema.Minute > -1 Then
                                    If d.Minute - horaSistema.Minute < 1 Then
                                        Comprobacion = False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                If Comprobacion Then

                    Client.Connect(True)

                End If

            Catch ex As Exception
                LogearApp.AñadirLog("No se ha podido comprobar de forma automática que la hora del sistema corresponda con la Oficial del Estado" & vbCrLf & vbCrLf & "Excépción de salida:" & ex.Message & vbCrLf, "")
            End Try

        Catch eSincro As Exception
            LogearApp.AñadirLog(eSincro.Message, "")
            Return 500
        End Try
        ' The named mutex is created owned by this thread each time a check completes, whatever
        ' the comparison found.
        Me.mtxComprobadaSincronizacion = New Mutex(True, "ComprobadaSincronizacion")
        Return 0


    End Function


    ''' <summary>
    ''' Valida un XML con un XSD.
    ''' </summary>
    ''' <param name="xml">XML que se quiere validar con el XSD.</param>
    ''' <param name="xsd">XSD para validar el XML.</param>
    ''' <returns>True si hay errores de validación o False en caso contrario.</returns>
    <ComVisible(True)>
    Public Function ValidateXmlWithXsd(ByVal xml As System.IO.Stream, ByVal xsd As XElement) As Object

        ' The schema is registered with an empty target namespace, so the XML being validated is
        ' expected to have no namespace.
        Dim schemas As New XmlSchemaSet()
        schemas.Add("", xsd.CreateReader())
        ' The stream is rewound and read as UTF-8 into a string, so it must be seekable and
        ' already hold the whole document.
        xml.Position = 0
        Dim xmlString As String = ""
        Using reader As New StreamReader(xml, System.Text.Encoding.UTF8)
            xmlString = reader.ReadToEnd
        End Using

        Dim xDoc As XDocument = XDocument.Parse(xmlString)
        ' errors is reset before validation so the returned value, True when the document is
        ' invalid, reflects only this call; XSDErrors sets it for every validation message.
        Me.errors = False
        xDoc.Validate(schemas, AddressOf XSDErrors)
        Return (Me.errors)

    End Function

    ''' <summary>
    ''' Validation callback: lastError is overwritten by each message, so after validation it holds
    ''' only the last one reported.
    ''' </summary>
    Private Sub XSDErrors(ByVal o As Object, ByVal e As ValidationEventArgs)

        Me.lastError = e.Message
        Me.errors = True

    End Sub

    ''' <summary>
    ''' Retorna si un pdf esta protegido.
    ''' </summary>
    ''' <param name="pdfFile">Ruta del archivo pdf.</param>
    ''' <returns></returns>
    <ComVisible(True)>
    Public Function tieneContraseña(pdfFile As String) As Boolean
        ' Opening without a password throws BadPasswordException only when one is required, which
        ' gives True; other exceptions are not caught and reach the caller.
        Try
            Dim reader As New iTextSharp.text.pdf.PdfReader(pdfFile)
        Catch ex As iTextSharp.text.pdf.BadPasswordException
            Return True
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Retorna si la contraseña corresponde con el pdf.
    ''' </summary>
    ''' <param name="pdfFile">Contenido del archivo pdf.</param>
    ''' <param name="password">Contraseña del archivo pdf.</param>
    ''' <returns>True is correcta, False en cualquier otro caso.</returns>
    <ComVisible(True)>
    Public Function ComprobarContraseñaValidar(pdfFile() As Byte, password As String) As Boolean

        ' Returns True only when the document opens with this password and is encrypted; an
        ' unencrypted document opens but still returns False, and a wrong password returns False.
        Dim result As Boolean = False

        Try
            Dim reader As New iTextSharp.text.pdf.PdfReader(pdfFile, System.Text.Encoding.ASCII.GetBytes(password))
            If reader.IsEncrypted = False Then
                result = False
            Else
                result = True
            End If

            reader.Close()
            Return result

        Catch ex As iTextSharp.text.pdf.BadPasswordException
            Return result
        End Try

    End Function

    ''' <summary>
    ''' Retorna si la contraseña corresponde con el pdf.
    ''' </summary>
    ''' <param name="pdfFile">Ruta del archivo pdf.</param>
    ''' <param name="password">Contraseña del archivo pdf.</param>
    ''' <returns>True is correcta, False en cualquier otro caso.</returns>
    <ComVisible(True)>
    Public Function comprobarContraseña(pdfFile As String, password As String) As Boolean
        ' Unlike ComprobarContraseñaValidar, this returns True for an unencrypted file as well,
        ' because only a BadPasswordException leads to False.
        Try
            Dim reader As New iTextSharp.text.pdf.PdfReader(pdfFile, System.Text.Encoding.ASCII.GetBytes(password))
        Catch ex As iTextSharp.text.pdf.BadPasswordException
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Devuelve el numero de firmas de un pdf. Devuelve -1 cuando hay error.
    ''' </summary>
    ''' <param name="pdfFile">PDF que queremos comprobar.</param>
    ''' <param name="password">Contraseña para desencriptar.</param>
    ''' <returns></returns>
    <ComVisible(True)>
    Public Function estaFirmado(pdfFile As String, password As String) As Integer

        ' Nothing converts to 0 for this Integer result, so an unlicensed call returns the same
        ' value as an unsigned document; load failures return -1 with the exception message in
        ' lastError.
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        Try
            ' A local PdfSignature is used here, so the shared ps field is left untouched.
            Dim ps As New PdfSignature(Me.key)
            ps.DocumentProperties.Password = password
            ps.LoadPdfDocument(pdfFile)
            Return ps.DocumentProperties.DigitalSignatures.Count
        Catch ex As Exception
            Me.lastError = ex.Message
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el pdf físico incluido en el xml que pasamos
    ''' </summary>
    ''' <param name="indPeriodos">Xml periodos</param>
    ''' <param name="facturaId">Identificador de la factura que buscamos</param>
    ''' <param name="borrarArchivo">Pasar a true si queremos borrar el pdf físico.</param>
    ''' <returns>El archivo pdf en bytes()</returns>
    <ComVisible(True)>
    Public Function searchInvoice(ByVal indPeriodos As XmlDocument, ByVal facturaId As String, ByVal borrarArchivo As Boolean) As Byte()

        ' Finds the invoice by exact, case-sensitive NUMEROFACTURA in a closed-period XML, checks
        ' the file's signature and SHA1 against SHA1_PDF, and returns the file's bytes; a missing
        ' invoice or a hash mismatch returns Nothing.
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        Dim Folder As String = "" 'rutaLectura
        Dim nFile As XmlNode
        For Each node As XmlNode In indPeriodos.DocumentElement.SelectNodes("//FACTURAS/FACTURA")
            Dim numeroFactura As String = node("NUMEROFACTURA").InnerText
            If (String.Compare(facturaId, numeroFactura) = 0) Then
                Folder = node("PDF_FIRMADO").InnerText
                ' Relative paths stored in PDF_FIRMADO are resolved against C_RUTAFACTURAS.
                If Not File.Exists(Folder) Then Folder = Path.Combine(C_RUTAFACTURAS, Folder)
                Dim reader As New iTextSharp.text.pdf.PdfReader(Folder)
                Dim acroFields As iTextSharp.text.pdf.AcroFields = reader.AcroFields
                Dim names As ArrayList = acroFields.GetSignatureNames()
                acroFields.VerifySignature(names(0))

                'COMPROBAR QUE EL SHA1 DEL FICHERO PDF COINCIDA CON EL ATRIBUTO @SHA
                Dim shaObtenido As String = CalcularValoresHash.HashArchivo_Str(Folder, CalcularValoresHash.Algorithm.SHA1)
                Dim shaNodo As String = node.SelectSingleNode("SHA1_PDF").InnerText
                ' The loop stops at the first matching invoice whether or not its hash agrees;
                ' nFile is set only when it does.
                If Not String.Compare(shaObtenido, shaNodo) = 0 Then
                    Exit For
                Else
                    nFile = node
                    Exit For
                End If

            End If
        Next

        ' nFile stays unset both when no invoice matched and when the hash differed, so the file
        ' is never opened in those cases.
        If IsNothing(nFile) Then
            Return Nothing
        End If

        Dim fileStream As New FileStream(Folder, FileMode.Open)

        Try
            Dim mstream As New MemoryStream()
            fileStream.CopyTo(mstream)
            fileStream.Dispose()
            ' The file is deleted only after its content has been copied and its stream disposed,
            ' so it is no longer held open.
            If borrarArchivo And mstream IsNot Nothing Then
                File.Delete(Folder)
            End If
            Return mstream.ToArray()

        Catch e As Exception
            'Si hay error devolvemos nothing
            LogearApp.AñadirLog("Error signpdf: " & e.Message, "")
        Finally
            ' Close after Dispose has no further effect on a FileStream; it covers the case where
            ' CopyTo throws before Dispose runs.
            fileStream.Close()
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Devuelve el tif físico incluido en el xml que pasamos
    ''' </summary>
    ''' <param name="indPeriodos">Xml periodos</param>
    ''' <param name="facturaId">Identificador de la factura que buscamos</param>
    ''' <param name="borrarArchivo">Pasar a true si queremos borrar el archivo físico.</param>
    ''' <returns>El archivo en bytes()</returns>
    Public Function searchTiffInvoice(ByVal indPeriodos As XmlDocument, ByVal facturaId As String, ByVal borrarArchivo As Boolean) As Byte()

        ' Same lookup as searchInvoice but with no signature or hash check: a stored path that
        ' exists is used as it is, otherwise the same name under C_RUTAFACTURAS with a .tif
        ' extension is opened.
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        Dim Folder As String = "" 'rutaLectura
        For Each node As XmlNode In indPeriodos.DocumentElement.SelectNodes("//FACTURAS/FACTURA")
            Dim numeroFactura As String = node("NUMEROFACTURA").InnerText

            If (String.Compare(facturaId, numeroFactura) = 0) Then
                Folder = node("PDF_FIRMADO").InnerText
                If Not File.Exists(Folder) Then
                    ' For example a stored "f001.pdf" that is not found becomes "f001.tif" under
                    ' C_RUTAFACTURAS.
                    Folder = System.IO.Path.ChangeExtension(Path.Combine(C_RUTAFACTURAS, Folder), "tif")
                    Exit For
                Else
                    Exit For
                End If
            End If
        Next

        ' When no invoice matches, Folder is still empty and this constructor, which is outside
        ' the Try, throws to the caller.
        Dim fileStream As New FileStream(Folder, FileMode.Open)

        Try
            Dim mstream As New MemoryStream()
            fileStream.CopyTo(mstream)
            fileStream.Dispose()
            If borrarArchivo And mstream IsNot Nothing Then
                File.Delete(Folder)
            End If
            Return mstream.ToArray()

        Catch e As Exception
            'Si hay error devolvemos nothing
            LogearApp.AñadirLog("Error signpdf: " & e.Message, "")
        Finally
            fileStream.Close()
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Busca y devuelve el nodo de la factura xml buscada en el periodo cerrado.
    ''' </summary>
    ''' <param name="indPeriodos">Xml periodos.</param>
    ''' <param name="facturaId">Identificador de la factura que buscamos.</param>
    ''' <returns></returns>
    <ComVisible(True)>
    Public Function searchInvoicePeriodoCerrado(ByVal indPeriodos As XmlDocument, ByVal facturaId As String) As XmlNode

        ' Looks the invoice up by its NUMEROFACTURA child element, the layout ImportarXML writes;
        ' the loop does not stop at a match, so the last matching node is returned.
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        Try
            Dim Folder As String = "" 'rutaLectura
            Dim nodeInvoice As XmlNode = Nothing
            For Each node As XmlNode In indPeriodos.DocumentElement.SelectNodes("//FACTURAS/FACTURA")
                Dim numeroFactura As String = node("NUMEROFACTURA").InnerText
                If (String.Compare(facturaId, numeroFactura) = 0) Then
                    Folder = node("PDF_FIRMADO").InnerText
                    nodeInvoice = node
                End If
            Next
            Return nodeInvoice
        Catch ex As Exception
            LogearApp.AñadirLog("Error signpdf: " & ex.Message, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Busca y devuelve el nodo de la factura xml buscada en el periodo abierto.
    ''' </summary>
    ''' <param name="indPeriodos">Xml periodos.</param>
    ''' <param name="facturaId">Identificador de la factura que buscamos.</param>
    ''' <returns></returns>
    Public Function searchInvoicePeriodoAbierto(ByVal indPeriodos As XmlDocument, ByVal facturaId As String) As XmlNode

        ' Open-period documents keep the invoice number in the numerofactura attribute, the input
        ' layout ImportarXML reads, so the lookup uses the attribute instead of the child element.
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        Try
            Dim Folder As String = "" 'rutaLectura
            Dim nodeInvoice As XmlNode = Nothing
            For Each node As XmlNode In indPeriodos.DocumentElement.SelectNodes("//FACTURAS/FACTURA")
                Dim numeroFactura As String = node.Attributes("numerofactura").Value
                If (String.Compare(facturaId, numeroFactura) = 0) Then
                    nodeInvoice = node
                End If
            Next
            Return nodeInvoice
        Catch ex As Exception
            LogearApp.AñadirLog("Error signpdf: " & ex.Message, "")
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Creamos el objeto en el servidor para pasarlo previamente por COM.
    ''' </summary>
    ''' <returns></returns>
    <ComVisible(True)>
    Public Function seleccionarUnidadMedida() As UnidadMedida

        Return Nothing

    End Function
    ''' <summary>
    ''' Permite firmar con xml.
    ''' </summary>
    ''' <param name="pdfstream">Archivo que queremos firmar en un stream de bytes.</param>
    ''' <param name="strnumseriecert">Numero de serie del certificado con el que queremos firmar.</param>
    ''' <param name="shaalgorithm">Algoritmo SHA con el que quiero firmar (SHA1, SHA256, SHA512...).</param>
    ''' <param name="strRutaPdf">Ruta del archivo.</param>
    ''' <param name="ext">Extencion del archivo (Sin punto).</param>
    ''' <returns></returns>
    <ComVisible(True)>
    Public Function SignXML(ByVal pdfstream() As Byte,
                                ByVal firmar As Boolean,
                                ByVal strnumseriecert As String,
                                ByVal shaalgorithm As String,
                                ByVal strRutaPdf As String,
                                ByVal ext As String,
                                ByVal textoPersonalizadoEnFirmaVisible As Boolean,
                                ByVal sTxtPersonalizadoVisible As String,
                                ByVal saveAsPDFA As Boolean,
                                ByVal encriptar As Boolean,
                                ByVal passwordAdmin As String,
                                ByVal passwordUser As String,
                                ByVal firmavisible As Boolean,
                                ByVal agnadirMetadatos As Boolean,
                                ByVal paginaFirma As Integer,
                                ByVal selladotiempo As Boolean,
                                ByVal urlSelladoTiempo As String,
                                ByVal userSelladoTiempo As String,
                                ByVal passSelladoTiempo As String,
                                ByVal incluirInformacionVisibleFirmaTodasPaginas As Boolean,
                                ByVal posicionTamannoPersonalizadoFirmaVisible As Boolean,
                                ByVal coordHorizontalFirmaVisible As Double,
                                ByVal coordVerticalFirmaVisible As Double,
                                ByVal anchoFirmaVisible As Double,
                                ByVal altoFirmaVisible As Double,
                                ByVal rotarFirmaVisible As Boolean,
                                ByVal anguloRotacionFV As Double,
                                ByVal rutaImagen As String,
                                ByVal Optional CertifySignature As Boolean = False) As IEnumerable(Of X509Certificate2)

        ' Writes the bytes to strRutaPdf (creating the folder), signs that file in place with the
        ' certificate found by serial, then returns one certificate per Signature element read
        ' back from the KeyInfo of the signed file.
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        Dim newXml As New XmlSignature(Me.key)

        If Not Directory.Exists(Path.GetDirectoryName(strRutaPdf)) Then Directory.CreateDirectory(Path.GetDirectoryName(strRutaPdf))
        File.WriteAllBytes(strRutaPdf, pdfstream)

        ' getCertificate accepts either a serial number to look up in the certificate stores or a
        ' path to a certificate file.
        Me.DigitalSignatureCertificate = Me.getCertificate(strnumseriecert)
        Me.IncludeKeyInfo = True
        Me.IncludeSignatureCertificate = True
        ' The same path is given as input and output, so the stored file is overwritten with its
        ' signed version; the signature references idAFirmar, so the file should contain the
        ' element with that id.
        Me.SignXML(strRutaPdf, strRutaPdf)

        Dim listacerts As XmlNodeList = Me.GetSignatures(strRutaPdf)
        Dim listCertificados As New List(Of X509Certificate2)
        For Each nodo As XmlNode In listacerts
            ' Reading X509Certificate through these child elements works because
            ' IncludeSignatureCertificate was set above; a Signature without KeyInfo would throw
            ' here.
            Dim b64Cert As String = nodo("KeyInfo")("X509Data")("X509Certificate").InnerText
            Dim cert As New X509Certificate2(System.Text.Encoding.UTF8.GetBytes(b64Cert))
            listCertificados.Add(cert)
        Next


        Return listCertificados
    End Function

    ''' <summary>
    ''' Obtiene las firmas de un xml.
    ''' </summary>
    ''' <param name="inputFile">Ruta del xml que queremos obtener las firmas.</param>
    ''' <returns></returns>
    Public Function GetSignatures(ByVal inputFile As String) As XmlNodeList
        ' Returns every element named Signature in the file; a missing file or load failure is
        ' logged and gives Nothing.
        Try
            If Not File.Exists(inputFile) Then Throw New System.IO.FileNotFoundException()
            Dim xmlDoc As New XmlDocument()
            xmlDoc.PreserveWhitespace = False
            xmlDoc.Load(inputFile)

            Dim signedXml As New SignedXml(xmlDoc)
            Return xmlDoc.GetElementsByTagName("Signature")

        Catch ex As Exception
            LogearApp.AñadirLog("Error al obtener firmas en el xml.", "")
        End Try
        Return Nothing


    End Function

    ''' <summary>
    ''' Signs the whole document with an enveloped XML-DSig signature whose reference points at the
    ''' element with id idAFirmar, appends the Signature element to the root and saves to
    ''' outputFile. Any failure is logged and returns False.
    ''' </summary>
    Private Function SignXML(ByVal inputFile As String, ByVal outputFile As String) As Boolean

        Try

            ' Default providers exist so both variables hold an object even when the certificate
            ' has no private key or uses the other algorithm.
            Dim DsaKey As New DSACryptoServiceProvider()
            Dim RsaKey As New RSACryptoServiceProvider()
            Dim strKeyAlgorithm As String

            'Obtengo que tipo de algoritmo se utiliza en la firma (OID 1.2.840.113549.1.1.1)
            strKeyAlgorithm = (New System.Security.Cryptography.Oid(DigitalSignatureCertificate.GetKeyAlgorithm())).FriendlyName

            If (DigitalSignatureCertificate.HasPrivateKey = True) Then

                ' Only "DSA" and "RSA" are handled; any other algorithm leaves SigningKey unset,
                ' so ComputeSignature below throws and the method returns False through the Catch.
                If String.Compare(strKeyAlgorithm, "DSA") = 0 Then
                    DsaKey = TryCast(DigitalSignatureCertificate.PrivateKey, DSACryptoServiceProvider)
                End If

                If String.Compare(strKeyAlgorithm, "RSA") = 0 Then
                    RsaKey = TryCast(DigitalSignatureCertificate.PrivateKey, RSACryptoServiceProvider)
                End If

                If String.Compare(strKeyAlgorithm, "DSA") <> 0 AndAlso
                   String.Compare(strKeyAlgorithm, "RSA") <> 0 Then

                    LogearApp.AñadirLog("XMLSigningAlgorithmNotSupported", "")
                End If

            End If

            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(inputFile)
            xmlDoc.PreserveWhitespace = True

            Dim SignedXml As New SignedXmlWithId(xmlDoc)

            '' Ajustar la clave en base a el algoritmo del certificado

            If String.Compare(strKeyAlgorithm, "DSA") = 0 Then SignedXml.SigningKey = DsaKey
            ' The key is chosen by the algorithm's friendly name so the matching KeyValue clause
            ' below uses the same key object.
            If String.Compare(strKeyAlgorithm, "RSA") = 0 Then SignedXml.SigningKey = RsaKey

            'Cuando quiere incluir el certificado con el que se firmó o la información de llave
            If Me.IncludeKeyInfo OrElse Me.IncludeSignatureCertificate Then

                Dim KeyInfo As New KeyInfo()

                'Cuando quiere incluir la información de la llave pública de la firma
                If Me.IncludeKeyInfo Then

                    If (String.Compare(strKeyAlgorithm, "DSA") = 0) Then KeyInfo.AddClause(New DSAKeyValue(DsaKey))
                    If (String.Compare(strKeyAlgorithm, "RSA") = 0) Then KeyInfo.AddClause(New RSAKeyValue(RsaKey))

                End If

                'Cuando quiere incluir la información del certificado
                If Me.IncludeSignatureCertificate Then KeyInfo.AddClause(New KeyInfoX509Data(DigitalSignatureCertificate.GetRawCertData()))

                'Establece la información de firma en el documento que se firma
                SignedXml.KeyInfo = KeyInfo

            End If


            'Se añade id
            SignedXml.Signature.Id = idAFirmar

            'Creamos la referencia del documento que se firma
            Dim Reference As New Reference()


            'Añadimos la transformación requerida para el XMLDSIG
            Reference.AddTransform(New XmlDsigEnvelopedSignatureTransform())

            ' The enveloped transform excludes the Signature element from the digest, which lets
            ' it be appended to the same document afterwards; exclusive canonicalisation then
            ' normalises the referenced content before hashing.
            Reference.AddTransform(New XmlDsigExcC14NTransform())
            Reference.Uri = "#" & idAFirmar


            'Añadimos la referencia al documento
            SignedXml.AddReference(Reference)

            'Compute the signature.
            SignedXml.ComputeSignature()

            'Agregamos la firma al documento
            Dim xSignatureElement As XmlElement = SignedXml.GetXml()

            'Se guarda la firma
            xmlDoc.DocumentElement.AppendChild(xmlDoc.ImportNode(xSignatureElement, True))
            ' The signature element is imported into this document before being appended, because
            ' GetXml returns an element created outside xmlDoc.
            xmlDoc.Save(outputFile)

        Catch ex As Exception
            LogearApp.AñadirLog(ex.Message, "")
            Return False

        End Try

        Return True

    End Function

    <ComVisible(True)>
    Public Function getTextLayerFromPDF(ByVal sourcePDF As String, outputPath As String) As String
        ' Opens the file as a stream and returns its text layer; any failure is logged and an
        ' empty string returned.
        Dim Text = ""
        Try
            '' Abrimos el archivo como stream

            Dim stream As System.IO.FileStream = File.OpenRead(sourcePDF)
            Text = getTextLayerFromPDF(stream, outputPath)

        Catch ex As Exception
            LogearApp.AñadirLog("Error al obtener capa de Texto.", "")
        End Try
        Return Text
    End Function

    <ComVisible(True)>
    Public Function getTextLayerFromPDF(ByVal sourcePDF As System.IO.Stream, outputPath As String) As String
        Dim Text = ""
        Dim extractor As New PdfExtract.Extractor()
        ' Text is decoded with Encoding.Default, the system's default code page on the .NET
        ' Framework, so non-ASCII results depend on the machine.
        Text = extractor.ExtractToString(sourcePDF, System.Text.Encoding.[Default])
        Return Text

    End Function
    ''' <summary>
    ''' Crea un nuevo archivo Tif desde un archivo pdf.
    ''' </summary>
    ''' <param name="sourcePDF">Archivo pdf.</param>
    ''' <param name="outputPath">archivo tif de salida.</param>
    ''' <param name="password">Contraseña del pdf.</param>
    ''' <returns>True si se ha creado, False si no se ha creado.</returns>
    <ComVisible(True)>
    Public Function crearTifDesdePDF(sourcePDF As String, outputPath As String, Optional password As String = "", Optional tifCompression As Integer = 1) As Boolean

        ' Renders every page of the PDF to a bitmap at ResolucionImagenes dpi and writes them as
        ' one LZW-compressed multi-page TIFF; True only when the file was written, and errors are
        ' logged as False.
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        Dim resultado As Boolean = False

        Try
            ' Name collisions are avoided by inserting "_" plus the current ticks before ".tif",
            ' e.g. "a.tif" becomes "a_<ticks>.tif"; String.Replace changes every ".tif" occurrence
            ' in the path, not only the extension.
            While File.Exists(outputPath)

                outputPath = outputPath.Replace(".tif", "_" & DateTime.Now.Ticks.ToString() & ".tif")

            End While

            Dim MyConvertPdftoTif As New ObdeMex.ConvertPdfToTif
            '' Comprobar que ResolucionImagenes tenga un valor
            If Me.ResolucionImagenes = 0 Then
                Me.ResolucionImagenes = 200
            End If
            Dim listaImagenesTif As List(Of System.Drawing.Bitmap) = MyConvertPdftoTif.Convert(sourcePDF, Me.ResolucionImagenes, Me.ResolucionImagenes, password)
            Dim imagenesTiff() As Byte = JoinTiffImages(listaImagenesTif, System.Drawing.Imaging.EncoderValue.CompressionLZW)
            File.WriteAllBytes(outputPath, imagenesTiff)
            resultado = True
            listaImagenesTif = Nothing
            imagenesTiff = Nothing
        Catch ex As Exception
            LogearApp.AñadirLog(ex.Message, "")
        End Try

        Return resultado

    End Function

    <ComVisible(True)>
    Public Function CrearTiffDesdePDF_aByte(pdf() As Byte, outputPath As String, Optional password As String = "") As Byte()
        ' Same conversion as crearTifDesdePDF but from bytes, overwriting outputPath without a
        ' collision check; it returns the TIFF bytes, or Nothing when unlicensed or after a logged
        ' error.
        Dim imagenesTiff() As Byte = Nothing
        Try
            If Not validado Then
                errors = True
                lastError = "No tiene licencia"
                Return Nothing
            End If

            Dim MyConvertPdftoTif As New ObdeMex.ConvertPdfToTif
            Dim listaImagenesTif As List(Of System.Drawing.Bitmap) = MyConvertPdftoTif.Convert(pdf, Me.ResolucionImagenes, Me.ResolucionImagenes, password)
            imagenesTiff = JoinTiffImages(listaImagenesTif, System.Drawing.Imaging.EncoderValue.CompressionLZW)
            File.WriteAllBytes(outputPath, imagenesTiff)
            listaImagenesTif = Nothing

        Catch ex As Exception
            LogearApp.AñadirLog(ex.Message, "")
        End Try
        Return imagenesTiff
    End Function

    <ComVisible(True)>
    Public Function crearTifDesdePDF_ObtenerRuta(sourcePDF As String, outputPath As String, Optional password As String = "", Optional tifCompression As Integer = 1) As String

        ' Converts at a fixed 200 dpi without a password and returns the final, collision-free
        ' path; a failed conversion is only logged, so the path is returned even when no file was
        ' written.
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        Try

            Dim fichero As New FileInfo(sourcePDF)


            While File.Exists(outputPath)

                outputPath = outputPath.Replace(".tif", "_" & DateTime.Now.Ticks.ToString() & ".tif")

            End While

            Dim MyConvertPdftoTif As New ObdeMex.ConvertPdfToTif
            Dim listaImagenesTif As List(Of System.Drawing.Bitmap) = MyConvertPdftoTif.Convert(sourcePDF, 200, 200)
            Dim imagenesTiff() As Byte = JoinTiffImages(listaImagenesTif, System.Drawing.Imaging.EncoderValue.CompressionLZW)
            File.WriteAllBytes(outputPath, imagenesTiff)
            listaImagenesTif = Nothing
            imagenesTiff = Nothing

        Catch ex As Exception
            LogearApp.AñadirLog(ex.Message, "")
        End Try

        Return outputPath

    End Function

    ''' <summary>
    ''' Joins the page bitmaps into one multi-page TIFF with GDI+: the first frame is saved with
    ''' MultiFrame, each further one added with FrameDimensionPage, and Flush after the last closes
    ''' the file. For three pages that is Save, SaveAdd, SaveAdd, Flush; a single page gets Save
    ''' then Flush. An empty list throws at images(0).
    ''' </summary>
    Private Function JoinTiffImages(ByVal images As List(Of System.Drawing.Bitmap), compressEncoder As Imaging.EncoderValue) As Byte()


        Dim FrameDimensionTIFF As Imaging.Encoder = Imaging.Encoder.SaveFlag

        Dim Params As Imaging.EncoderParameters = New Imaging.EncoderParameters(3)

        ' The same parameter set is reused for every frame; only Param(0), the save flag, is
        ' swapped as the frames progress, while colour depth 8 and the compression stay fixed.
        Params.Param(0) = New Imaging.EncoderParameter(FrameDimensionTIFF, CLng(Imaging.EncoderValue.MultiFrame))
        Params.Param(1) = New Imaging.EncoderParameter(Imaging.Encoder.ColorDepth, 8L)

        Params.Param(2) = New Imaging.EncoderParameter(Imaging.Encoder.Compression, CLng(compressEncoder))

        Dim imageOriginal As System.Drawing.Image = images(0)
        Dim currentFrame As Integer = 0

        ' GetEncoderInfo throws when no TIFF encoder is installed, before anything is written.
        Dim imageToReturn = GetEncoderInfo("image/tiff")

        Dim ms As New MemoryStream
        Try
        For Each ImgOfPDF As System.Drawing.Image In images

            If currentFrame = 0 Then
                imageOriginal = ImgOfPDF

                imageOriginal.Save(ms, imageToReturn, Params)

            Else

                Params.Param(0) = New Imaging.EncoderParameter(FrameDimensionTIFF, CLng(Imaging.EncoderValue.FrameDimensionPage))
                imageOriginal.SaveAdd(ImgOfPDF, Params)

            End If

            If currentFrame = (images.Count - 1) Then

                Params.Param(0) = New Imaging.EncoderParameter(FrameDimensionTIFF, CLng(Imaging.EncoderValue.Flush))
                imageOriginal.SaveAdd(Params)

            End If

            currentFrame = currentFrame + 1

        Next
        Catch ex As NotImplementedException
            ' libgdiplus cannot add frames to a TIFF (SaveAdd): the pages are joined with FreeImage in a temporary file.
            Dim temporal As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".tif")
            ' The multi-page file is created new in the temporary folder and filled one page at a
            ' time.
            Dim multipagina As FIMULTIBITMAP = FreeImage.OpenMultiBitmap(FREE_IMAGE_FORMAT.FIF_TIFF, temporal, True, False, False, FREE_IMAGE_LOAD_FLAGS.DEFAULT)
            For Each ImgOfPDF As System.Drawing.Bitmap In images
                Dim pagina As FIBITMAP = FreeImage.CreateFromBitmap(ImgOfPDF)
                FreeImage.AppendPage(multipagina, pagina)
                ' Each converted page is freed right after it is appended, so only one page's
                ' native bitmap is kept at a time.
                FreeImage.Unload(pagina)
            Next
            FreeImage.CloseMultiBitmap(multipagina, FREE_IMAGE_SAVE_FLAGS.DEFAULT)
            ' Any partial output GDI+ wrote before failing is discarded by replacing ms with the
            ' temporary file's content, which is then deleted.
            ms = New MemoryStream(File.ReadAllBytes(temporal))
            File.Delete(temporal)
        End Try

        ms.Position = 0

        Return ms.ToArray

    End Function

    ''' <summary>
    ''' Linear search over the installed encoders for an exact MIME type match; an absent type
    ''' throws instead of returning Nothing.
    ''' </summary>
    Private Shared Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo

        Dim j As Integer
        Dim encoders As ImageCodecInfo()
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then

                Return encoders(j)

            End If
        Next j

        Throw New Exception(mimeType & " mime type not found in ImageCodecInfo")

    End Function

    ''' <summary>
    ''' Crea un tif a partir de una página del multipáginas
    ''' </summary>
    ''' <param name="source">Multipagina Tif</param>
    ''' <param name="outputPath">Destino</param>
    ''' <param name="numPage">Página a extraer (empieza en 0)</param>
    ''' <returns></returns>
    <ComVisible(True)>
    Public Function obtenerPaginadeMultitif(source As String, outputPath As String, numPage As Integer) As Boolean

        ' Copies page numPage (zero-based) of a multi-page TIFF into a new single-page TIFF at
        ' outputPath; errors are only logged, so True is returned whether or not the page was
        ' written.
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        Try

            Dim dibInfo As FIMULTIBITMAP
            dibInfo = FreeImage.OpenMultiBitmapEx(source, True, False)

            ' The output is opened with create-new set, so the appended page starts a fresh file.
            Dim fiBmp As FIMULTIBITMAP = FreeImage.OpenMultiBitmap(FREE_IMAGE_FORMAT.FIF_TIFF, outputPath, True, False, False, 0)


            Dim dib As FIBITMAP = FreeImage.LockPage(dibInfo, numPage)

            'Empezamos a escribir páginas
            FreeImage.AppendPage(fiBmp, dib)

            FreeImage.Unload(dib)
            FreeImage.UnlockPage(dibInfo, dib, False)
            FreeImage.CloseMultiBitmap(fiBmp, 0)
            FreeImage.CloseMultiBitmapEx(dibInfo)

        Catch ex As Exception
            LogearApp.AñadirLog(ex.Message, "")

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Firmar pdf.
    ''' </summary>
    ''' <param name="pdfstream">Pdf que queremos firmar en memorystream.</param>
    ''' <param name="strnumseriecert">Numero de serie del certificado con el que queremos firmar.</param>
    ''' <param name="shaalgorithm">Algoritmo SHA con el que quiero firmar (SHA1, SHA256, SHA512...).</param>
    ''' <param name="strRutaPdf">Ruta del pdf.</param>
    ''' <param name="ext">Extencion del archivo pdf (Sin punto).</param>
    ''' <returns></returns>
    <ComVisible(True)>
    Public Function SignPDF_CertificadoTiempo(ByVal pdfstream As Object,
                             ByVal pwd As String,
                                ByVal firmar As Boolean,
                                ByVal strnumseriecert As String,
                                ByVal shaalgorithm As String,
                                ByVal strRutaPdf As String,
                                ByVal ext As String,
                                ByVal textoPersonalizadoEnFirmaVisible As Boolean,
                                ByVal sTxtPersonalizadoVisible As String,
                                ByVal saveAsPDFA As Boolean,
                                ByVal sincROA As Boolean,
                                ByVal encriptar As Boolean,
                                ByVal passwordAdmin As String,
                                ByVal passwordUser As String,
                                ByVal firmavisible As Boolean,
                                ByVal agnadirMetadatos As Boolean,
                                ByVal agnadirMetadatosENI As Boolean,
                                ByVal paginaFirma As Integer,
                                ByVal selladotiempo As Boolean,
                                ByVal urlSelladoTiempo As String,
                                ByVal certificadoTS As String,
                                ByVal PinTS As String,
                                ByVal certificadoTS_OID As String,
                                ByVal incluirInformacionVisibleFirmaTodasPaginas As Boolean,
                                ByVal posicionTamannoPersonalizadoFirmaVisible As Boolean,
                                ByVal coordHorizontalFirmaVisible As Double,
                                ByVal coordVerticalFirmaVisible As Double,
                                ByVal anchoFirmaVisible As Double,
                                ByVal altoFirmaVisible As Double,
                                ByVal rotarFirmaVisible As Boolean,
                                ByVal anguloRotacionFV As Double,
                                ByVal rutaImagen As String,
                                ByVal crearTif As Boolean,
                                Optional requisitos As Boolean = True,
                                ByVal Optional CertifySignature As Boolean = False,
                                ByVal Optional tipoPDFA As Integer = 0) As Boolean
        ' Timestamped variant: forwards the TS certificate, PIN and OID and passes empty user and
        ' password for the timestamp server; a missing license sets lastError without setting
        ' errors or idError.
        If Not validado Then
            lastError = "No validado"
            Return False
        End If
        Dim resultado = configurarYfirmar(pdfstream, pwd, firmar, strnumseriecert, shaalgorithm, strRutaPdf, ext, textoPersonalizadoEnFirmaVisible, sTxtPersonalizadoVisible, saveAsPDFA, sincROA, encriptar, passwordAdmin, passwordUser, firmavisible, agnadirMetadatos, agnadirMetadatosENI, paginaFirma, selladotiempo, urlSelladoTiempo, String.Empty, String.Empty, certificadoTS, PinTS, certificadoTS_OID, incluirInformacionVisibleFirmaTodasPaginas, posicionTamannoPersonalizadoFirmaVisible, coordHorizontalFirmaVisible, coordVerticalFirmaVisible, anchoFirmaVisible, altoFirmaVisible, rotarFirmaVisible, anguloRotacionFV, rutaImagen, crearTif, requisitos, CertifySignature, tipoPDFA, Nothing)
        ' Dropping the reference and forcing a collection releases the possibly large input buffer
        ' right away.
        pdfstream = Nothing
        GC.Collect()
        Return resultado

    End Function

    <ComVisible(True)>
    Public Function SignPDF(ByVal pdfstream As Object,
                             ByVal pwd As String,
                                ByVal firmar As Boolean,
                                ByVal strnumseriecert As String,
                                ByVal shaalgorithm As String,
                                ByVal strRutaPdf As String,
                                ByVal ext As String,
                                ByVal textoPersonalizadoEnFirmaVisible As Boolean,
                                ByVal sTxtPersonalizadoVisible As String,
                                ByVal saveAsPDFA As Boolean,
                                ByVal sincROA As Boolean,
                                ByVal encriptar As Boolean,
                                ByVal passwordAdmin As String,
                                ByVal passwordUser As String,
                                ByVal firmavisible As Boolean,
                                ByVal agnadirMetadatos As Boolean,
                                ByVal agnadirMetadatosENI As Boolean,
                                ByVal paginaFirma As Integer,
                                ByVal selladotiempo As Boolean,
                                ByVal urlSelladoTiempo As String,
                                ByVal userSelladoTiempo As String,
                                ByVal passSelladoTiempo As String,
                                ByVal incluirInformacionVisibleFirmaTodasPaginas As Boolean,
                                ByVal posicionTamannoPersonalizadoFirmaVisible As Boolean,
                                ByVal coordHorizontalFirmaVisible As Double,
                                ByVal coordVerticalFirmaVisible As Double,
                                ByVal anchoFirmaVisible As Double,
                                ByVal altoFirmaVisible As Double,
                                ByVal rotarFirmaVisible As Boolean,
                                ByVal anguloRotacionFV As Double,
                                ByVal rutaImagen As String,
                                ByVal crearTif As Boolean,
                                Optional requisitos As Boolean = True,
                                ByVal Optional CertifySignature As Boolean = False,
                                ByVal Optional tipoPDFA As Integer = 0, Optional metadataAdicional As List(Of String) = Nothing) As Boolean

        ' No license check here; configurarYfirmar performs it and reports 9901 in idError.
        Dim resultado = configurarYfirmar(pdfstream, pwd:=pwd, firmar:=firmar, strnumseriecert:=strnumseriecert, shaalgorithm:=shaalgorithm, strRutaPdf:=strRutaPdf, ext:=ext, textoPersonalizadoEnFirmaVisible:=textoPersonalizadoEnFirmaVisible, sTxtPersonalizadoVisible:=sTxtPersonalizadoVisible, saveAsPDFA:=saveAsPDFA, sincROA:=sincROA, encriptar:=encriptar, passwordAdmin:=passwordAdmin, passwordUser:=passwordUser, firmavisible:=firmavisible, agnadirMetadatos:=agnadirMetadatos, agnadirMetadatosENI:=agnadirMetadatosENI, paginaFirma:=paginaFirma, selladotiempo:=selladotiempo, urlSelladoTiempo:=urlSelladoTiempo, userSelladoTiempo:=userSelladoTiempo, passSelladoTiempo:=passSelladoTiempo, certificadoTS:=String.Empty, PinTS:=String.Empty, certificadoTS_OID:=String.Empty, incluirInformacionVisibleFirmaTodasPaginas:=incluirInformacionVisibleFirmaTodasPaginas, posicionTamannoPersonalizadoFirmaVisible:=posicionTamannoPersonalizadoFirmaVisible, coordHorizontalFirmaVisible:=coordHorizontalFirmaVisible, coordVerticalFirmaVisible:=coordVerticalFirmaVisible, anchoFirmaVisible:=anchoFirmaVisible, altoFirmaVisible:=altoFirmaVisible, rotarFirmaVisible:=rotarFirmaVisible, anguloRotacionFV:=anguloRotacionFV, rutaImagen:=rutaImagen, crearTif:=crearTif, requisitos:=requisitos, CertifySignature:=CertifySignature, tipoPDFA:=tipoPDFA, MetadataAdicional:=metadataAdicional)

        pdfstream = Nothing
        GC.Collect()

        Return resultado

    End Function

    ''' <summary>
    ''' Shared signing pipeline for the SignPDF overloads. It resolves the certificate, turns the
    ''' input into bytes and refuses to overwrite an existing output unless ReescribirArchivos is
    ''' set. It then signs either through PadesSignature when timestamping or through metadata plus
    ''' SignLib otherwise, writes the result and optionally renders a TIFF next to it. Every failure
    ''' returns False with its code in idError; success sets 9900.
    ''' </summary>
    Private Function configurarYfirmar(ByVal pdfstream As Object,
                                ByVal pwd As String,
                                ByVal firmar As Boolean,
                                ByVal strnumseriecert As String,
                                ByVal shaalgorithm As String,
                                ByVal strRutaPdf As String,
                                ByVal ext As String,
                                ByVal textoPersonalizadoEnFirmaVisible As Boolean,
                                ByVal sTxtPersonalizadoVisible As String,
                                ByVal saveAsPDFA As Boolean,
                                ByVal sincROA As Boolean,
                                ByVal encriptar As Boolean,
                                ByVal passwordAdmin As String,
                                ByVal passwordUser As String,
                                ByVal firmavisible As Boolean,
                                ByVal agnadirMetadatos As Boolean,
                                ByVal agnadirMetadatosENI As Boolean,
                                ByVal paginaFirma As Integer,
                                ByVal selladotiempo As Boolean,
                                ByVal urlSelladoTiempo As String,
                                ByVal userSelladoTiempo As String,
                                ByVal passSelladoTiempo As String,
                                ByVal certificadoTS As String,
                                ByVal PinTS As String,
                                ByVal certificadoTS_OID As String,
                                ByVal incluirInformacionVisibleFirmaTodasPaginas As Boolean,
                                ByVal posicionTamannoPersonalizadoFirmaVisible As Boolean,
                                ByVal coordHorizontalFirmaVisible As Double,
                                ByVal coordVerticalFirmaVisible As Double,
                                ByVal anchoFirmaVisible As Double,
                                ByVal altoFirmaVisible As Double,
                                ByVal rotarFirmaVisible As Boolean,
                                ByVal anguloRotacionFV As Double,
                                ByVal rutaImagen As String,
                                ByVal crearTif As Boolean,
                                ByVal requisitos As Boolean,
                                ByVal CertifySignature As Boolean,
                                ByVal tipoPDFA As Integer,
                                Optional ByVal MetadataAdicional As List(Of String) = Nothing) As Boolean


        Try

            If Not validado Then
                errors = True
                lastError = "No tiene licencia"
                idError = 9901
                Return False

            End If

            ' A new SignLib object is created for every call and stored in ps, which
            ' sustituirVariable also reads for the signer's name.
            ps = New SignLib.Pdf.PdfSignature(Me.key)
            ps.DigitalSignatureCertificate = getCertificate(strnumseriecert)

            If ps.DigitalSignatureCertificate Is Nothing Then
                lastError = "No existe el certificado."
                idError = 9902
                Return False
            End If

            Try

                Dim pdfstreamNotDefinitive As Byte() = Nothing
                ' pdfstream may be a path string, a Stream or a Byte array; the Stream branch is
                ' late-bound, so any other object type fails when Position is read.
                If TypeOf pdfstream Is String Then
                    ' A path that does not exist leaves pdfstreamNotDefinitive as Nothing, and the
                    ' later signing steps then fail inside this Try.
                    If File.Exists(pdfstream) Then

                        pdfstreamNotDefinitive = ToByteArray(pdfstream)

                    End If
                Else
                    If Not TypeOf pdfstream Is Byte() Then

                        pdfstream.Position = 0
                        pdfstreamNotDefinitive = ToByteArray(pdfstream)

                    Else

                        '' Ya hemos venido un byte()
                        pdfstreamNotDefinitive = pdfstream

                    End If

                End If

                ' The output path is checked before any signing work, so an existing file costs no
                ' signing time when overwriting is not allowed.
                If File.Exists(strRutaPdf) And ReescribirArchivos = False Then

                    idError = 9903
                    lastError = "El archivo ya existe."
                    Return False

                End If

                Dim bPdfStream_SignedDigital As Byte()
                Dim bPdfStream_Metadatos As Byte()

                ' The timestamp route goes through GemBox with the rotation fixed at 90 degrees;
                ' metadata, encryption, hash choice and signature text below apply only to the
                ' SignLib route.
                If selladotiempo Then

                    Dim pa As Stream = New MemoryStream(pdfstreamNotDefinitive)


                    bPdfStream_SignedDigital = PadesSignature(pa, ps.DigitalSignatureCertificate,
                                                                         firmaVisible:=firmavisible,
                                                                         firmaPosicionTamannoPersonalizado:=posicionTamannoPersonalizadoFirmaVisible,
                                                                         coordHorizontalFirmaVisible:=coordHorizontalFirmaVisible,
                                                                         coordVerticalFirmaVisible:=coordVerticalFirmaVisible,
                                                                         anchoFirmaVisible:=anchoFirmaVisible,
                                                                         altoFirmaVisible:=altoFirmaVisible,
                                                                         paginaFirma:=paginaFirma,
                                                                         rotarFirmaVisible:=rotarFirmaVisible,
                                                                         gradosRotacionFirmaVisible:=90,
                                                                         webSelladoTiempo:=urlSelladoTiempo,
                                                                         userSelladoTiempo:=userSelladoTiempo,
                                                                         passSelladoTiempo:=passSelladoTiempo)

                Else
                    ntnUsePdfNet.sRutaFijaMetadatos = Me.sRutaFijaMetadatos
                    If agnadirMetadatos = True Then
                        ntnUsePdfNet.rutaConfiguracion = Me.rutaConfiguracion
                        ntnUsePdfNet.nombreArchivoIniMetadatos = Me.nombreArchivoIniMetadatos
                        ntnUsePdfNet.nombreSeccionMetadatos = Me.nombreSeccionMetadatos

                        ' The ini section comes back as a flat list of alternating keys and
                        ' values, for example {"Localizacion", L, "RazonFirma", R}, so the loop
                        ' steps by two and reads each value at s + 1.
                        Dim datosconf As String() = ntnUsePdfNet.ObtenerClavesValoresSeccionIni(ntnUsePdfNet.rutaIniMetadatos(), "Firma").ToArray()

                        For s As Integer = 0 To datosconf.Count - 1 Step 2

                            If datosconf(s).Equals("Localizacion") Then Me.ps_location = datosconf(s + 1)
                            If datosconf(s).Equals("RazonFirma") Then Me.ps_reason = datosconf(s + 1)
                            ' A TextoPersonalizado entry replaces the caller's text; its
                            ' $RazonFirma$ and $LocalizacionFirma$ take the values held at that
                            ' moment, so RazonFirma and Localizacion must come earlier in the
                            ' section to be current.
                            If datosconf(s).Equals("TextoPersonalizado") Then
                                sTxtPersonalizadoVisible = datosconf(s + 1) _
                                    .Replace("$Firmante$", Me.ps.DigitalSignatureCertificate.GetNameInfo(X509NameType.SimpleName, False)) _
                                    .Replace("$FechaFirma$", Date.Now.ToString("yyyy.MM.dd HH:mm:ss zzz")) _
                                    .Replace("$\n$", vbCrLf) _
                                    .Replace("$CSV$", "") _
                                    .Replace("$RazonFirma$", Me.ps_reason) _
                                    .Replace("$LocalizacionFirma$", Me.ps_location)

                            End If
                        Next

                    End If

                    ' Extra metadata from the caller replace arrayMetadatos only when the list has
                    ' entries; otherwise whatever arrayMetadatos already held is used.
                    If Not IsNothing(MetadataAdicional) AndAlso
                       MetadataAdicional.Count > 0 Then
                        '' Add the additional metadata.
                        arrayMetadatos = MetadataAdicional.ToArray

                    End If

                    obmezaUseSignLibForPDF.metadatosObligatorios = Me.metadatosObligatoriosHomologacionDigiFactIn
                    ' SetMetadata returns new document bytes; Nothing stops the signature with
                    ' code 9904 and leaves lastError unchanged.
                    bPdfStream_Metadatos = obmezaUseSignLibForPDF.SetMetadata(pdfstreamNotDefinitive, pwd, agnadirMetadatos, agnadirMetadatosENI, "", Me.sRutaFijaMetadatos, arrayMetadatos, ENI_Metadata)

                    If bPdfStream_Metadatos Is Nothing Then

                        idError = 9904
                        Return False

                    End If
                    ' The document is loaded from the bytes that already carry the metadata, so
                    ' the signature covers them.
                    ps.LoadPdfDocument(bPdfStream_Metadatos)

                    ps.AppendSignature = True
                    ps.SignatureStandard = SignLib.SignatureStandard.Cades
                    ps.PadesLtvLevel = SignLib.Pdf.PadesLtvLevel.PadesLTV
                    Dim numeroFirmas = ps.DocumentProperties.DigitalSignatures.Count

                    ps.DigitalSignatureCertificate = getCertificate(strnumseriecert)
                    ps.SignatureImageType = SignLib.Pdf.SignatureImageType.SignatureImage
                    ps.SigningReason = Me.ps_reason
                    ps.SigningLocation = Me.ps_location

                    ' Without custom text the visible block shows the signer's simple name, the
                    ' current time as dd/MM/yyyyTHH:mm:ss, the reason and the location, one per
                    ' line.
                    If String.IsNullOrEmpty(sTxtPersonalizadoVisible) Then
                        ps.SignatureText = "Firmado por " & ps.DigitalSignatureCertificate.GetNameInfo(X509NameType.SimpleName, False) & vbCrLf &
                                           "Fecha: " & DateTime.Now().ToString("dd/MM/yyyyTHH:mm:ss") & vbCrLf &
                                           "Razón: " & ps.SigningReason & vbCrLf &
                                           "Localización: " & ps.SigningLocation
                    Else


                        ' Every name found between a pair of "$" is resolved through
                        ' sustituirVariable and replaced in the text; names it does not know come
                        ' back as "$name$" and stay unchanged, e.g. "Firma $FechaFirma$ $Otro$"
                        ' only changes the first.
                        Dim cadenasVariables As List(Of String) = Me.GetCadenasDeVariables(sTxtPersonalizadoVisible, "$", "$")
                        Dim nuevacadenavariable As String = String.Empty
                        Dim variableAntigua As String = String.Empty
                        For Each item In cadenasVariables
                            nuevacadenavariable = "$" & item & "$"
                            sustituirVariable(nuevacadenavariable, "")
                            sTxtPersonalizadoVisible = sTxtPersonalizadoVisible.Replace("$" & item & "$", nuevacadenavariable)
                        Next

                        ps.SignatureText = sTxtPersonalizadoVisible

                    End If
                    ps.SaveAsPdfA = saveAsPDFA
                    Dim windir As String = Environment.GetFolderPath(Environment.SpecialFolder.Fonts)
                    ' The font is taken from the Windows Fonts folder, so arial.ttf must be
                    ' present there.
                    ps.FontFile = System.IO.Path.Combine(windir, "arial.ttf")    'Soporta símbolos UTF8 que de otro modo salen como cuadrados.
                    ps.VisibleSignature = firmavisible
                    ps.SignatureAppearsOnAllPages = incluirInformacionVisibleFirmaTodasPaginas
                    ' Page choice: 0 keeps page 1, a positive value selects that page and a
                    ' negative value selects the last page.
                    ps.SignaturePage = 1

                    If (paginaFirma > 0) Then ps.SignaturePage = paginaFirma
                    If (paginaFirma < 0) Then ps.SignaturePage = ps.DocumentProperties.NumberOfPages

                    If Not String.IsNullOrEmpty(rutaImagen) Then ps.SignatureImage = File.ReadAllBytes(rutaImagen) Else ps.SignatureImage = Nothing

                    ' The clock check only logs its problems; signing goes on whatever it returns.
                    If sincROA Then SincronizarConROA()

                    If (posicionTamannoPersonalizadoFirmaVisible = True) Then

                        ' Custom coordinates and sizes are converted to points: centimetres times
                        ' 28.346, so 2 cm becomes 56.692, inches times 72, and points or pixels
                        ' unchanged.
                        Select Case Me.Configuracion.UnidadMedida

                            Case UnidadMedida.Centimetros

                                coordHorizontalFirmaVisible = coordHorizontalFirmaVisible * 28.346
                                coordVerticalFirmaVisible = coordVerticalFirmaVisible * 28.346
                                anchoFirmaVisible = anchoFirmaVisible * 28.346
                                altoFirmaVisible = altoFirmaVisible * 28.346

                            Case UnidadMedida.Inches

                                coordHorizontalFirmaVisible = coordHorizontalFirmaVisible * 72
                                coordVerticalFirmaVisible = coordVerticalFirmaVisible * 72
                                anchoFirmaVisible = anchoFirmaVisible * 72
                                altoFirmaVisible = altoFirmaVisible * 72

                            Case UnidadMedida.Puntos
                                '' No hay que hacer nada

                            Case UnidadMedida.Pixels
                                '' No hay que hacer nada

                        End Select

                        ' The box is clipped to the size of page 1 whatever page is signed; with a
                        ' width of 595, x = 500 and a width of 200, the width becomes 95.
                        Dim tamannoPagina As Point = ps.DocumentProperties.DocumentPageSize(1)

                        If (anchoFirmaVisible + coordHorizontalFirmaVisible) > tamannoPagina.X Then
                            anchoFirmaVisible = tamannoPagina.X - coordHorizontalFirmaVisible
                        End If

                        If (coordVerticalFirmaVisible + altoFirmaVisible) > tamannoPagina.Y Then
                            altoFirmaVisible = tamannoPagina.Y - coordVerticalFirmaVisible
                        End If

                        Dim rect As New iTextSharp.text.Rectangle(coordHorizontalFirmaVisible, coordVerticalFirmaVisible, coordVerticalFirmaVisible + altoFirmaVisible, coordHorizontalFirmaVisible + anchoFirmaVisible)

                        ' Rotate on an iTextSharp rectangle returns it with width and height
                        ' exchanged.
                        If (rotarFirmaVisible) Then rect = rect.Rotate()


                        ps.SignatureAdvancedPosition = New System.Drawing.Rectangle(rect.Left, rect.Top, rect.Width, rect.Height)

                    Else

                        ps.SignaturePosition = SignLib.Pdf.SignaturePosition.BottomRight

                    End If

                    If (encriptar) Then

                        ' Encryption is applied only when both passwords are non-empty; with
                        ' either one missing the document is signed without encryption and no
                        ' error is raised.
                        If Not (String.IsNullOrEmpty(passwordAdmin) Or String.IsNullOrEmpty(passwordUser)) Then
                            ps.Encryption.DocumentRestrictions = SignLib.Pdf.PdfDocumentRestrictions.None
                            ps.Encryption.EncryptionAlgorithm = SignLib.Pdf.PdfEncryptionAlgorithm.RC4_128bits
                            ps.Encryption.EncryptionMethod = SignLib.Pdf.PdfEncryptionMethod.Standard
                            ps.Encryption.OwnerPassword = passwordAdmin
                            ps.Encryption.UserPassword = passwordUser
                        End If


                    End If

                    ' "1", "256" and "512" select SHA-1, SHA-256 and SHA-512; any other value,
                    ' including an empty string, falls back to SHA-256.
                    Select Case shaalgorithm
                        Case "1"
                            ps.HashAlgorithm = SignLib.HashAlgorithm.SHA1
                        Case "256"
                            ps.HashAlgorithm = SignLib.HashAlgorithm.SHA256
                        Case "512"
                            ps.HashAlgorithm = SignLib.HashAlgorithm.SHA512
                        Case Else
                            ps.HashAlgorithm = SignLib.HashAlgorithm.SHA256
                    End Select

                    If CertifySignature Then
                        ps.CertifySignature = CertifyMethod.NoChanges
                        ps.CertifySignature = CertifyMethod.NoChanges_FillingAllowedAndSignaturesPermitted
                        ps.CertifySignature = CertifyMethod.NoChanges_FillingAllowedAndSignaturesPermitted_AutomaticalyInvalidated

                    End If

                    ps.AppendSignature = True
                    Select Case tipoPDFA
                        Case 0
                        Case 1
                        Case 2
                    End Select

                    ' The destination folder is created before signing so the write below cannot
                    ' fail on a missing directory.
                    If Not Directory.Exists(Path.GetDirectoryName(strRutaPdf)) Then Directory.CreateDirectory(Path.GetDirectoryName(strRutaPdf))

                    bPdfStream_SignedDigital = ps.ApplyDigitalSignature(Nothing)

                    bPdfStream_Metadatos = Nothing

                End If
                ' A Nothing result is only logged; no file is written and the method goes on
                ' toward the TIFF step and a successful return.
                If bPdfStream_SignedDigital IsNot Nothing Then

                    File.WriteAllBytes(strRutaPdf, bPdfStream_SignedDigital)

                Else

                    LogearApp.AñadirLog("El archivo devuelto esta vacio", "")

                End If

            Catch ex As Exception

                LogearApp.AñadirLog(ex.Message, "")
                Me.lastError = ex.Message
                Me.idError = 9905
                Return False

            End Try

            Try

                If crearTif Then

                    ' The TIFF goes next to the signed PDF with the same base name; an existing
                    ' one gets a yyyy-MM-ddThh_m_ss_fff stamp inserted before ".tif".
                    Dim rutaTif As String = Path.Combine(Path.GetDirectoryName(strRutaPdf), Path.GetFileNameWithoutExtension(strRutaPdf) & ".tif")

                    If File.Exists(rutaTif) Then

                        rutaTif = rutaTif.Replace(".tif", Format(Now, "yyyy-MM-ddThh_m_ss_fff") & ".tif")

                    End If

                    If Not File.Exists(rutaTif) Then

                        ' The TIFF conversion's own result is not checked; its errors are logged
                        ' inside crearTifDesdePDF.
                        crearTifDesdePDF(sourcePDF:=strRutaPdf, outputPath:=rutaTif)

                    Else

                        Throw New Exception("El archivo Tif no se ha podido crear porque ya existe.")

                    End If

                End If

            Catch ex As Exception
                LogearApp.AñadirLog("ERROR EN LIBRERIA SIGNPDF al crear tif: " & ex.Message, "")
                Me.lastError = ex.Message
                Me.idError = 9906
                Return False

            End Try

        Catch ex As Exception
            LogearApp.AñadirLog("ERROR EN LIBRERIA SIGNPDF: " & ex.Message, "")
            Me.lastError = ex.Message
            Me.idError = 9907
            Return False

        End Try

        ' Metadata are cleared only on this successful path; the early returns above leave
        ' arrayMetadatos set for the next call.
        cleanVariables()

        pdfstream = Nothing
        ps = Nothing
        idError = 9900
        Return True

    End Function


    ''' <summary>
    ''' Options-object variant: returns Id 200 with the signed file's path relative to CarpetaBase,
    ''' or Id 501 with IdError describing the failed step, or Id 500 with IdError 900 for any
    ''' unexpected exception. Files that are not PDF are first converted through the RalraNix helper
    ''' after revalidating its license with the stored parameters.
    ''' </summary>
    Public Function SignPDF(ByVal opt As Atributos) As RespuestaArchivoFirmado

        Try

            ps = New SignLib.Pdf.PdfSignature(Me.key)

            Dim dc2Cert As X509Certificate2 = getCertificate(opt.NumSerieCertificado)
            If IsNothing(dc2Cert) Then
                Return New RespuestaArchivoFirmado With {.Id = 501, .Error = "No existe el certificado.", .IdError = 1}
            End If

            ps.DigitalSignatureCertificate = dc2Cert

            If IsNothing(opt.Archivo) Then
                Return New RespuestaArchivoFirmado With {.Id = 501, .Error = "No existe el archivo origen.", .IdError = 2}
            End If

            Dim pdfstream As Byte() = opt.Archivo
            ' The extension is compared after ToUpper, so "pdf" and "PDF" both skip the
            ' conversion.
            If (String.Compare(opt.ExtensionArchivoOrigen.ToUpper, "PDF") <> 0) Then
                Dim nameType As String = ""
                Try
                    Dim stream As Stream = New MemoryStream(opt.Archivo)
                    If IsNothing(ntnUsePdfNet.propRalraNix) Then
                        Return New RespuestaArchivoFirmado With {.Id = 501, .Error = "No esta configurada RALRANIX. ", .IdError = 101}
                    End If
                    ntnUsePdfNet.propRalraNix.ValidarLicencia(Me.IdProduct, Me.MajorVersion, Me.ModeId, Me.ProgramName)
                    pdfstream = ntnUsePdfNet.propRalraNix.ConvertirImagenAPDF(stream, nameType, "", False)

                Catch ex As Exception
                    Return New RespuestaArchivoFirmado With {.Id = 501, .Error = String.Format("No esta configurada RALRANIX. {0}", ex.Message), .IdError = 103}
                End Try

                If IsNothing(pdfstream) Then
                    Return New RespuestaArchivoFirmado With {.Id = 501, .Error = String.Format("{0} {1} {2} {3}. No esta configurada RALRANIX. {4}", Me.IdProduct, Me.MajorVersion, Me.ModeId, Me.ProgramName, ntnUsePdfNet.propRalraNix.UltimoError()), .IdError = 3}
                End If
            End If

            If opt.IncluirSelladoTiempo Then
                If (String.IsNullOrEmpty(opt.st_URL)) Then
                    Return New RespuestaArchivoFirmado With {.Id = 501, .Error = "No esta configurada url de sellado de tiempo.", .IdError = 3}
                End If
                ' An invalid URL makes the Uri constructor throw, which the outer Catch turns into
                ' Id 500.
                ps.TimeStamping.ServerUrl = New Uri(opt.st_URL)
                ps.TimeStamping.UserName = opt.st_User
                ps.TimeStamping.Password = opt.st_password
            End If

            If (opt.Metadatos) Then
                ntnUsePdfNet.rutaConfiguracion = Me.rutaConfiguracion
                ntnUsePdfNet.nombreArchivoIniMetadatos = Me.nombreArchivoIniMetadatos
                ntnUsePdfNet.nombreSeccionMetadatos = Me.nombreSeccionMetadatos

                Dim datosconf As String() = ntnUsePdfNet.ObtenerClavesValoresSeccionIni(ntnUsePdfNet.rutaIniMetadatos(), "Firma").ToArray()

                For s As Integer = 0 To datosconf.Count - 1 Step 2

                    If datosconf(s).Equals("Localizacion") Then Me.ps_location = datosconf(s + 1)

                    If datosconf(s).Equals("RazonFirma") Then Me.ps_reason = datosconf(s + 1)

                    ' Here the ini text goes straight into SignatureText without the "$name$" loop
                    ' that configurarYfirmar runs.
                    If datosconf(s).Equals("TextoPersonalizado") Then ps.SignatureText = _
                                    datosconf(s + 1).Replace("$Firmante$", ps.DigitalSignatureCertificate.GetNameInfo(X509NameType.SimpleName, False)) _
                                    .Replace("$FechaFirma$", Date.Now.ToString("yyyy.MM.dd HH:mm:ss zzz")) _
                                    .Replace("$\n$", vbCrLf) _
                                    .Replace("$CSV$", "") _
                                    .Replace("$RazonFirma$", Me.ps_reason) _
                                    .Replace("$LocalizacionFirma$", Me.ps_location)

                Next
                Try

                    obmezaUseSignLibForPDF.metadatosObligatorios = Me.metadatosObligatoriosHomologacionDigiFactIn
                    ntnUsePdfNet.sRutaFijaMetadatos = Me.sRutaFijaMetadatos
                    ' The ENI argument is Nothing on this path, so only the regular metadata and
                    ' arrayMetadatos are written.
                    pdfstream = obmezaUseSignLibForPDF.SetMetadata(pdfstream, opt.Password, opt.Metadatos, opt.MetadatosENI, "", Me.sRutaFijaMetadatos, arrayMetadatos, Nothing)
                    If pdfstream Is Nothing Then
                        Return New RespuestaArchivoFirmado With {.Id = 501, .Error = "Error al introducir los metadatatos", .IdError = 4}
                    End If

                Catch ex As Exception
                    LogearApp.AñadirLog(ex.Message, "")
                    Return New RespuestaArchivoFirmado With {.Id = 501, .Error = "Error al introducir los metadatatos", .IdError = 4}
                End Try
            End If


            Dim windir As String = Environment.GetFolderPath(Environment.SpecialFolder.Fonts)
            ps.FontFile = System.IO.Path.Combine(windir, "arial.ttf")
            ps.VisibleSignature = opt.FirmaVisible
            ps.SignatureAppearsOnAllPages = opt.IncluirInformacionTodasPaginas
            ps.SignaturePage = 1

            If (opt.PaginaFirmaVisible > 0) Then ps.SignaturePage = opt.PaginaFirmaVisible

            If (opt.PaginaFirmaVisible < 0) Then ps.SignaturePage = ps.DocumentProperties.NumberOfPages

            If Not String.IsNullOrEmpty(opt.ImagenFirma) Then
                ps.SignatureImage = File.ReadAllBytes(opt.ImagenFirma)
            Else
                ps.SignatureImage = Nothing
            End If

            If opt.ROA Then SincronizarConROA()

            If (opt.ptpfv) Then

                Select Case Me.Configuracion.UnidadMedida

                    Case UnidadMedida.Centimetros

                        opt.chfv = opt.chfv * 28.346
                        opt.cvfv = opt.cvfv * 28.346
                        opt.anchofv = opt.anchofv * 28.346
                        opt.altofv = opt.altofv * 28.346

                    Case UnidadMedida.Inches

                        opt.chfv = opt.chfv * 72
                        opt.cvfv = opt.cvfv * 72
                        opt.anchofv = opt.anchofv * 72
                        opt.altofv = opt.altofv * 72

                    Case UnidadMedida.Puntos
                        '' No hay que hacer nada

                    Case UnidadMedida.Pixels
                        '' No hay que hacer nada

                End Select

                Dim tamannoPagina As Point = ps.DocumentProperties.DocumentPageSize(1)

                ' Same clipping against page 1 as in configurarYfirmar, applied to the options
                ' object's values, which are changed in place.
                If (opt.anchofv + opt.chfv) > tamannoPagina.X Then opt.anchofv = tamannoPagina.X - opt.chfv

                If (opt.altofv + opt.cvfv) > tamannoPagina.Y Then opt.altofv = tamannoPagina.Y - opt.cvfv

                ps.SignatureAdvancedPosition = New System.Drawing.Rectangle(opt.chfv, opt.cvfv, opt.anchofv, opt.altofv)

                Dim rect As New iTextSharp.text.Rectangle(opt.chfv, opt.anchofv, opt.cvfv + opt.altofv, opt.chfv + opt.anchofv)
                ps.SignatureAdvancedPosition = New System.Drawing.Rectangle(rect.Left, rect.Top, rect.Width, rect.Height)

            Else
                ps.SignaturePosition = SignLib.Pdf.SignaturePosition.BottomRight
            End If

            If (opt.encriptar = True) Then
                ' Unlike configurarYfirmar, requesting encryption without both passwords is an
                ' error here, with IdError 5.
                If Not (String.IsNullOrEmpty(opt.e_administrador) Or String.IsNullOrEmpty(opt.e_usuario)) Then
                    ps.Encryption.DocumentRestrictions = SignLib.Pdf.PdfDocumentRestrictions.None
                    ps.Encryption.EncryptionAlgorithm = SignLib.Pdf.PdfEncryptionAlgorithm.RC4_128bits
                    ps.Encryption.EncryptionMethod = SignLib.Pdf.PdfEncryptionMethod.Standard
                    ps.Encryption.OwnerPassword = opt.e_administrador
                    ps.Encryption.UserPassword = opt.e_usuario
                Else
                    Me.lastError = idError = 9905
                    Return New RespuestaArchivoFirmado With {.Id = 501, .Error = "Error al añadir la encriptacion. Compruebe los datos.", .IdError = 5}
                End If
            End If

            ' Same hash selection as configurarYfirmar: "1", "256" or "512", otherwise SHA-256.
            Select Case opt.SHA
                Case "1"
                    ps.HashAlgorithm = SignLib.HashAlgorithm.SHA1
                Case "256"
                    ps.HashAlgorithm = SignLib.HashAlgorithm.SHA256
                Case "512"
                    ps.HashAlgorithm = SignLib.HashAlgorithm.SHA512
                Case Else
                    ps.HashAlgorithm = SignLib.HashAlgorithm.SHA256
            End Select

            ps.AppendSignature = True

            Select Case opt.pdfa
                Case 0
                Case 1
                Case 2
            End Select

            '' Se firma en el certificado de Tiempo
            If opt.IncluirSelladoTiempo Then
                Return Nothing

            Else
                LogearApp.AñadirLog(opt.Archivo.Length.ToString, "")
                LogearApp.AñadirLog("error13", "")
                ps.LoadPdfDocument(pdfstream)
                LogearApp.AñadirLog("error14", "")

                ' ConstruirRutaPDF gives a path under CarpetaBase that does not exist yet, so
                ' earlier signed files are never overwritten.
                Dim rutaFirmado As String = ConstruirRutaPDF(opt.NombreDoc, opt.CarpetaDestino)
                LogearApp.AñadirLog("error15", "")

                File.WriteAllBytes(rutaFirmado, ps.ApplyDigitalSignature(Nothing))
                LogearApp.AñadirLog("error16", "")

                ' Cutting CarpetaBase.Length characters turns "base\out\doc.pdf" into
                ' "\out\doc.pdf" when CarpetaBase is "base".
                Return New RespuestaArchivoFirmado With {.Id = 200, .RutaArchivoFirmado = rutaFirmado.Substring(CarpetaBase.Length)}
            End If

        Catch ex As Exception

            ' Unexpected failures return no message, so the details are only in whatever was
            ' logged before.
            Return New RespuestaArchivoFirmado With {.Id = 500, .IdError = 900}

        End Try

    End Function

    ''' <summary>
    ''' Clears only arrayMetadatos; reason, location and ENI metadata keep their values for the next
    ''' call.
    ''' </summary>
    Private Sub cleanVariables()

        arrayMetadatos = Nothing

    End Sub

    ''' <summary>
    ''' Obtener el certificado en base al serial.
    ''' </summary>
    ''' <param name="serial"></param>
    ''' <returns></returns>
    <ComVisible(True)>
    Public Function getCertificate(ByVal serial As String, Optional pass As String = "") As X509Certificate2
        ' An argument naming an existing file is loaded as a certificate file with pass; anything
        ' else is treated as a serial number and searched in LocalMachine\My, then CurrentUser\My,
        ' returning the first hit or Nothing.
        If Not System.IO.File.Exists(serial) Then
            Try
                Dim store As New System.Security.Cryptography.X509Certificates.X509Store(System.Security.Cryptography.X509Certificates.StoreName.My, System.Security.Cryptography.X509Certificates.StoreLocation.LocalMachine)
                Dim dc2Collection As X509Certificate2Collection

                'Abrimos el lector del almacen de certificados
                store.Open(OpenFlags.ReadOnly)

                'Filtramos por el Serial del certificado.
                dc2Collection = store.Certificates.Find(X509FindType.FindBySerialNumber, serial.ToUpper, False)


                For Each cert As X509Certificate2 In store.Certificates
                    If (String.Compare(cert.SerialNumber, serial) = 0) Then
                        dc2Collection.Add(cert)
                    End If
                Next


                'Si hay más de un certificado, adjuntamos solo el primero.
                If dc2Collection.Count > 0 Then
                    Return (dc2Collection(0))

                Else
                    'Cambiamos el lector por el de perfil.
                    dc2Collection.Clear()

                    store = New System.Security.Cryptography.X509Certificates.X509Store(System.Security.Cryptography.X509Certificates.StoreName.My, System.Security.Cryptography.X509Certificates.StoreLocation.CurrentUser)
                    store.Open(OpenFlags.ReadOnly)

                    dc2Collection = store.Certificates.Find(X509FindType.FindBySerialNumber, serial.ToUpper, False)

                    Dim e As System.Security.Cryptography.X509Certificates.X509Certificate2Enumerator
                    e = store.Certificates.GetEnumerator()

                    While e.MoveNext
                        If (String.Compare(e.Current.SerialNumber, serial) = 0) Then
                            dc2Collection.Add(e.Current)
                        End If
                    End While
                    If dc2Collection.Count > 0 Then Return (dc2Collection(0))

                End If

            Catch ex As Exception
                LogearApp.AñadirLog(ex.Message, "")
            End Try
        Else
            Dim cert = SignLib.Certificates.DigitalCertificate.LoadCertificate(serial, pass)

            ' A certificate with an empty serial number is loaded a second time after the password
            ' has been set as the smart-card PIN.
            If String.IsNullOrEmpty(cert.SerialNumber) Then
                LogearApp.AñadirLog("Certificado no cargado.", "")
                SignLib.Certificates.DigitalCertificate.SmartCardPin = pass
                cert = SignLib.Certificates.DigitalCertificate.LoadCertificate(serial, pass)
            End If

            Return cert
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Genera un pdf concatenado desde varios pdfs.
    ''' </summary>
    ''' <param name="fileCollection">Pdfs que se van a concatenar.</param>
    ''' <param name="metadatos"></param>
    ''' <returns></returns>
    <ComVisible(True)>
    Public Function Merge(fileCollection As List(Of Byte()), metadatos As Boolean) As Byte()

        ' Merges the PDFs in list order through SignLib's merge and returns the combined bytes.
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        '' Merge each PDF into a single file
        Return SignLib.Pdf.PdfMerge.MergePdfFiles(fileCollection)

    End Function


    ''' <summary>
    ''' Permite combinar una cantidad de archivos en un único pdf.
    ''' (Por problemas de carga de memoria, Itsext35.dll).
    ''' </summary>
    ''' <param name="files">Lista de bytes de archivos</param>
    ''' <param name="fileFrom">Clave de archivo a buscar</param>
    ''' <param name="fileTo">Clave final de archivo</param>
    ''' <param name="securetoken">Token final de archivo (Huella securizada --> Grabar metadato)</param>
    ''' <returns></returns> 
    <ComVisible(True)>
    Public Function CombinarPdfs(files As List(Of Byte()), Optional fileFrom As Integer = -1, Optional fileTo As Integer = -1, Optional securetoken As String = "") As Byte()

        ' Copies every page of files fileFrom to fileTo inclusive, with -1 meaning the first or
        ' last file, into one PDF with SecureToken and the homologation reference in its Info
        ' dictionary. Any file that fails makes the whole call return Nothing.
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        Dim cuenta As Integer = 0

        Try
            Dim sourceDocument As New iTextSharp.text.Document()
            Dim memoryStream As New MemoryStream()
            Dim copiador As New iTextSharp.text.pdf.PdfCopy(sourceDocument, memoryStream)
            If (copiador Is Nothing) Then Return Nothing

            sourceDocument.Open()

            If fileFrom < 0 Then fileFrom = 0

            Dim secureTokenCryptoKey As Byte() = New Byte(31) {}
            Dim secureTokenCryptoIV As Byte() = New Byte(15) {}

            ' The Info entries are set before any page is copied, so they end up in the combined
            ' document however many files are merged.
            copiador.Info.Put(New iTextSharp.text.pdf.PdfName("SecureToken"), New iTextSharp.text.pdf.PdfString(securetoken))
            copiador.Info.Put(New iTextSharp.text.pdf.PdfName("Referencia Homologacion"), New iTextSharp.text.pdf.PdfString(C_refHomologacion))

            If fileTo < 0 Then fileTo = files.Count - 1

            For contador As Integer = fileFrom To fileTo
                Dim archivoPdf As Byte() = files.Item(contador)
                Try

                    Dim reader As New iTextSharp.text.pdf.PdfReader(archivoPdf)
                    ' Named destinations are consolidated before the pages are imported so
                    ' internal links keep working in the copy.
                    reader.ConsolidateNamedDestinations()

                    For pagnumAppended As Integer = 1 To reader.NumberOfPages

                        Dim page As iTextSharp.text.pdf.PdfImportedPage = copiador.GetImportedPage(reader, pagnumAppended)
                        copiador.AddPage(page)
                    Next

                    ' Form fields are copied only from documents that have an AcroForm.
                    If Not IsNothing(reader.AcroForm) Then copiador.CopyAcroForm(reader)
                    reader.Close()
                    cuenta += 1

                Catch excel As Exception
                    Return Nothing

                End Try
            Next

            copiador.Close()
            sourceDocument.Close()

            ' lastError carries the number of files merged, e.g. five files with fileFrom -1 and
            ' fileTo 2 merge files 0 to 2 and set "3"; after an OutOfMemoryException it holds how
            ' many were merged before the failure.
            lastError = cuenta.ToString()
            Return memoryStream.ToArray()

        Catch ex As Exception
            If (TypeOf ex Is OutOfMemoryException) Then lastError = cuenta.ToString()
            Return Nothing

        End Try

    End Function

    <ComVisible(True)>
    Public Function getFilesSigned() As String

        ' Reads the value under the LocalMachine subkey, creating both with 0 when missing, and
        ' returns the base64-decoded UTF-8 text; an empty value gives "0" and an exception is
        ' logged.
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        Try

            If My.Computer.Registry.LocalMachine.OpenSubKey(key_reg, False) Is Nothing Then
                My.Computer.Registry.LocalMachine.CreateSubKey(key_reg, True)
                My.Computer.Registry.SetValue(key_reg, key_name, 0)
            End If
            If My.Computer.Registry.LocalMachine.OpenSubKey(key_reg, False) IsNot Nothing Then

                Dim base64EncodedData As String = My.Computer.Registry.GetValue(My.Computer.Registry.LocalMachine.Name & "\" & key_reg, key_name, Nothing)
                If Not String.IsNullOrEmpty(base64EncodedData) Then

                    ' The stored value is base64 of UTF-8 text, the encoding setFilesSigned
                    ' writes.
                    Dim base64EncodedBytes() As Byte = Convert.FromBase64String(base64EncodedData)
                    Dim simpleData As String = System.Text.Encoding.UTF8.GetString(base64EncodedBytes)
                    Return simpleData

                Else
                    Return 0
                End If

            Else
                Return 0

            End If


        Catch ex As Exception
            LogearApp.AñadirLog("Error en SignPDF: " & ex.Message, "")
        End Try

    End Function

    <ComVisibleAttribute(False)> _
    Public Sub setFilesSigned(ByVal fSignedToAdd As String)

        ' Stores fSignedToAdd as base64 of its UTF-8 bytes, e.g. "12" becomes "MTI=", the form
        ' getFilesSigned decodes; writing under LocalMachine needs rights to that hive.
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
        End If

        Dim filesSigned As Integer = 0

        Try

            If My.Computer.Registry.LocalMachine.OpenSubKey(key_reg, False) Is Nothing Then
                My.Computer.Registry.LocalMachine.CreateSubKey(key_reg, True)
                My.Computer.Registry.SetValue(key_reg, key_name, 0)
            End If
            Dim bytesfSignedToAdd As Byte() = System.Text.Encoding.UTF8.GetBytes(fSignedToAdd)
            Dim base64EncodedStr As String = System.Convert.ToBase64String(bytesfSignedToAdd)
            My.Computer.Registry.SetValue(My.Computer.Registry.LocalMachine.Name + "\" + key_reg, key_name, base64EncodedStr)

        Catch ex As Exception
            LogearApp.AñadirLog("Error al asignar el valor de wintnttotal = " & filesSigned.ToString, "")
        End Try

    End Sub

    <ComVisibleAttribute(False)> _
    Public Function getInvoicesFromPeriod(ByVal rutaXML As String) As List(Of CResultado)

        ' Loads a closed-period XML and returns one CResultado per FACTURA, each built with the
        ' invoice node and the first RECEPTOR node found.
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        Dim xmlPeriod As New XmlDocument
        xmlPeriod.Load(rutaXML)
        Dim listInvoices As New List(Of CResultado)
        Dim DatosEmisor As XmlNode = xmlPeriod.DocumentElement.SelectNodes("//RECEPTOR ")(0)
        For Each nodo As XmlNode In xmlPeriod.DocumentElement.SelectNodes("//FACTURAS/FACTURA")
            Dim nuevoResultado As New CResultado(nodo, DatosEmisor, Nothing)
            listInvoices.Add(nuevoResultado)
        Next
        Return listInvoices

    End Function

    ''' <summary>
    ''' Lee un archivo pdf y lo pasa a array de bytes.
    ''' </summary>
    ''' <param name="pdfPath"></param>
    ''' <returns>Contenido del archivo pdf en array de bytes.</returns>
    <ComVisibleAttribute(True)>
    Public Function ToByteArray(pdfPath As String) As Byte()

        ' Reads the whole file into memory in one call.
        Return System.IO.File.ReadAllBytes(pdfPath)

    End Function

    ''' <summary>
    ''' Lee un archivo pdf desde un stream y lo pasa a bytes.
    ''' </summary>
    ''' <param name="pdfstream"></param>
    ''' <returns>Contenido del archivo pdf en array de bytes.</returns>
    <ComVisibleAttribute(True)>
    Public Function ToByteArray(pdfstream As Stream) As Byte()

        ' Rewinds before copying, so the stream must be seekable; failures are logged and return
        ' Nothing.
        Try
            Using ms As New MemoryStream()
                pdfstream.Position = 0
                pdfstream.CopyTo(ms)
                Return ms.ToArray()
            End Using

        Catch ex As Exception
            LogearApp.AñadirLog(ex.Message, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Crea un nuevo archivo pdf a partir de un tif.
    ''' </summary>
    ''' <param name="sourceTIF">Ruta del archivo Tif de origen.</param>
    ''' <param name="outputPath">Ruta donde obtendremos el pdf.</param>
    ''' <returns>True en caso de que se haya creado correctamente, False en caso contrario.</returns>
    <ComVisibleAttribute(True)>
    Public Function crearPDFDesdeTIF(sourceTIF As String, outputPath As String) As Boolean

        ' Converts the TIFF through the RalraNix helper after revalidating its license with the
        ' stored parameters; errors are logged and return False.
        If Not validado Then
            errors = True
            lastError = "No tiene licencia"
            Return Nothing
        End If

        Dim retorno As Boolean = False
        Try
            'Usamos RalraNix, método "ConvertirImagenToPDF"
            'Creamos el archivo pdf.
            ntnUsePdfNet.propRalraNix.ValidarLicencia(Me.IdProduct, Me.MajorVersion, Me.ModeId, Me.ProgramName)
            retorno = ntnUsePdfNet.ConvertirImagenToPDF(sourceTIF, False, False, False)
        Catch ex As Exception
            LogearApp.AñadirLog(ex.Message, "")
        End Try
        Return retorno

    End Function

    ''' <summary>
    ''' Sustituimos las cadenas variables por sus valores. Le podemos pasar cualquier cadena y sustituirá solo las que detecte (Ver lista de variables)
    ''' </summary>
    ''' <param name="variable">Cadena que se va a sustituir</param>
    ''' <param name="organo">Código de organo (Si se va a trabajar con entorno controlado)</param>
    Public Sub sustituirVariable(ByRef variable As String, organo As String)

        ' Replaces a full "$name$" token in place; unknown tokens are left as they are.
        ' $MarcaHora$ uses a 24-hour clock with the UTC offset, while $FechaHora$ uses a 12-hour
        ' clock with no AM/PM marker.
        Select Case variable
            Case "$Software+Version$"
                variable = My.Resources.C_APPLICATION_NAME
            Case "$ReferenciaHomologacion$"
                variable = C_refHomologacion
            Case "$MarcaHora$"
                variable = Format(Now, "yyyy-MM-ddTHH:mmzzz")
            Case "$FechaHora$"
                variable = Format(Now, "yyyy-MM-ddThh:mm:ss")
            Case "$Identificador$"
                variable = ntnUsePdfNet.CalcularIdentificador(organo)
            Case "$Firmante$"
                ' Uses the subject with "CN=" removed, so a subject "CN=A, O=B" gives "A, O=B",
                ' unlike the simple name used for the default signature text.
                variable = ps.DigitalSignatureCertificate.Subject.Replace("CN=", String.Empty)
            Case "$FechaFirma$"
                variable = Date.Now.ToString("yyyy.MM.dd HH:mm:ss zzz")
            Case "$RazonFirma$"
                variable = Me.ps_reason
            Case "$LocalizacionFirma$"
                variable = Me.ps_location
            Case "$\n$"
                variable = vbCrLf

        End Select

    End Sub

    ''' <summary>
    ''' Collects the text between each opening and the next closing delimiter; for "a $X$ b $Y$" it
    ''' returns X and Y. An unmatched trailing delimiter ends the scan, and "$$" yields an empty
    ''' name.
    ''' </summary>
    Private Function GetCadenasDeVariables(ByVal miCadena As String, OpenDelimiter As String, CloseDelimiter As String) As List(Of String)

        Dim miArray As New List(Of String)
        Dim startIndex As Integer
        Dim endIndex As Integer

        'Buscamos los extremos de las cadenas entre delimitadores
        Dim i As Integer = 0
        Do
            startIndex = miCadena.IndexOf(OpenDelimiter, i)
            If (startIndex < 0) Then
                i = -1
                Exit Do
            End If
            startIndex = startIndex + OpenDelimiter.Length

            endIndex = miCadena.IndexOf(CloseDelimiter, startIndex)
            If (endIndex < 0) Then
                i = -1
                Exit Do
            End If
            ' Scanning resumes after the closing delimiter, so a delimiter is never shared by two
            ' names.
            i = endIndex + CloseDelimiter.Length

            miArray.Add(miCadena.Substring(startIndex, endIndex - startIndex))

        Loop Until i > miCadena.Length - 1

        Return miArray

    End Function
    ''' <summary>
    ''' Construye nombre de documento añadiéndole un número secuencial si ya existe
    ''' </summary>
    ''' <param name="nombreDoc">nombre del documento</param>
    ''' <param name="carpetaDestino">carpeta de salida de documento</param>
    ''' <returns></returns>
    Private Function ConstruirRutaPDF(nombreDoc As String, carpetaDestino As String) As String

        ' Builds the target under CarpetaBase and rejects any path that resolves outside it, such
        ' as one built from "..\x" or from an absolute carpetaDestino; an empty CarpetaBase means
        ' the current directory.
        Dim rutaPDF As String = Path.Combine(CarpetaBase, carpetaDestino, String.Format("{0}.pdf", nombreDoc))
        Dim carpetaRaiz As String = Path.GetFullPath(If(String.IsNullOrEmpty(CarpetaBase), ".", CarpetaBase)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        If Not Path.GetFullPath(rutaPDF).StartsWith(carpetaRaiz, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("La ruta de destino no está dentro de la carpeta base.")
        End If
        If Not Directory.Exists(Path.GetDirectoryName(rutaPDF)) Then
            Directory.CreateDirectory(Path.GetDirectoryName(rutaPDF))
        End If

        ' Existing files get a numeric suffix: doc.pdf, then doc_1.pdf, doc_2.pdf, until a free
        ' name is found.
        Dim numCopia As Integer = 0
        Dim rutaFirmado As String = rutaPDF
        While File.Exists(rutaFirmado)
            numCopia += 1
            rutaFirmado = Path.Combine(Path.GetDirectoryName(rutaPDF), String.Format("{0}_{1}.pdf", Path.GetFileNameWithoutExtension(rutaPDF), numCopia))
        End While

        Return rutaFirmado

    End Function


    ''' <summary>
    ''' Standard dispose pattern; the finalizer is suppressed because there is nothing left to
    ''' release after Dispose.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        ' Repeated calls do nothing after the first.
        If Me._disposed Then Return

        If disposing Then
            If _safeHandle IsNot Nothing Then _safeHandle.Dispose()
        End If
        Me._disposed = True

    End Sub

    <ComVisible(True)>
    Public Function SplitPdfsByteNumeroPaginas(filepdf As Byte(), RutaOrigen As String, NumPags As Integer, Optional Password As String = "") As List(Of Byte())

        ' Splits the PDF into pieces of NumPags pages through SplitterPDFHelper with file output
        ' off, so the pieces come back as bytes; an unlicensed call or an error returns an empty
        ' list, the error in lastError.
        Dim _ListPdfs As New List(Of Byte())

        Try

            If Not validado Then
                errors = True
                lastError = "No tiene licencia"
                Return _ListPdfs
            End If

            'Comprobamos con qué filesearcher vamos a dividir el PDF
            Dim _fsHelper As New SplitterPDFHelper

            _fsHelper.SplitPdfsNumeroPaginas(filepdf, RutaOrigen, NumPags, False, Password, "")
            _ListPdfs = _fsHelper.ListPDFByte
        Catch ex As Exception
            Me.lastError = ex.Message
            _ListPdfs = New List(Of Byte())
        End Try

        Return _ListPdfs
    End Function

    <ComVisible(True)>
    Public Function SplitPdfsByteNumeroPaginasToPDFFile(filepdf As Byte(), RutaOrigen As String, NumPags As Integer, Optional Password As String = "", Optional RutaSalida As String = "") As List(Of String)

        ' File-output variant: the helper writes the pieces to RutaSalida and the list holds their
        ' paths.
        Dim _ListPdfs As New List(Of String)

        Try

            If Not validado Then
                errors = True
                lastError = "No tiene licencia"
                Return _ListPdfs
            End If

            'Comprobamos con qué filesearcher vamos a dividir el PDF
            Dim _fsHelper As New SplitterPDFHelper

            _fsHelper.SplitPdfsNumeroPaginas(filepdf, RutaOrigen, NumPags, True, Password, RutaSalida)
            _ListPdfs = _fsHelper.ListPDFPath
        Catch ex As Exception
            Me.lastError = ex.Message
            _ListPdfs = New List(Of String)
        End Try

        Return _ListPdfs
    End Function
    ''' <summary>
    ''' Guardar un PDF que entre por byte en ruta
    ''' </summary>
    ''' <param name="pdf_bytes">byte del pdf</param>
    ''' <param name="strRutaPdf">ruta donde se va a guardar (con el nombre de archivo y extension)</param>
    ''' <returns></returns>
    Public Function GuardarPDFByte(pdf_bytes As Byte(), strRutaPdf As String) As Boolean
        ' Overwrites any existing file; exceptions are not caught and reach the caller.
        File.WriteAllBytes(strRutaPdf, pdf_bytes)
        pdf_bytes = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Función que inserta selladoTiempo y firma en un PDF.
    ''' </summary>
    ''' <param name="pdfStream">PDF que quiere firmar</param>
    ''' <param name="certificate">Certificado</param>
    ''' <param name="firmaVisible">Booleano que indica si la firma es visible</param>
    ''' <returns></returns>
    Public Function PadesSignature(pdfStream As Stream, certificate As Object, firmaVisible As Boolean,
                                   firmaPosicionTamannoPersonalizado As Boolean, coordHorizontalFirmaVisible As Double,
                                   coordVerticalFirmaVisible As Double, anchoFirmaVisible As Double, altoFirmaVisible As Double,
                                   paginaFirma As Integer, rotarFirmaVisible As Boolean, gradosRotacionFirmaVisible As Integer,
                                    webSelladoTiempo As String, userSelladoTiempo As String, passSelladoTiempo As String) As Byte()

        'Insert component license code.
        GemBox.Pdf.ComponentInfo.SetLicense("YOUR-GEMBOX-PDF-LICENSE-KEY")

        ' Loads the PDF with GemBox, adds a signature field, signs it with the certificate and a
        ' timestamp from webSelladoTiempo at PAdES B-LTA level, and returns the saved bytes. Any
        ' exception is logged and returns Nothing, which configurarYfirmar reports as an empty
        ' file.
        Try
            'Primero cargamos el pdf como PdfDocument
            Dim PDFdoc As GemBox.Pdf.PdfDocument = GemBox.Pdf.PdfDocument.Load(pdfStream)

            'Creamos la firma
            Dim PFS As GemBox.Pdf.Forms.PdfSignatureField = PDFdoc.Form.Fields.AddSignature()

            'Añadimos información a la firma.
            If firmaVisible Then

                ' Default visible box: at the origin, a third of the first page's width and 50
                ' high.
                Dim posicionX As Double = 0
                Dim posicionY As Double = 0
                Dim ancho As Double = PDFdoc.Pages.Item(0).Size.Width / 3
                Dim alto As Integer = 50

                'Si queremos firma con posición y tamaño personalizada
                If firmaPosicionTamannoPersonalizado Then
                    ' Custom values are multiplied by 37.8; alto is an Integer, so 1.5 becomes
                    ' 56.7 and is rounded to 57.
                    posicionX = coordHorizontalFirmaVisible * 37.8
                    posicionY = coordVerticalFirmaVisible * 37.8
                    ancho = anchoFirmaVisible * 37.8
                    alto = altoFirmaVisible * 37.8
                End If

                'Si la página es 0, colocamos la firma en la última página.
                If paginaFirma = 0 Then paginaFirma = PDFdoc.Pages.Count

                'Eliminamos los campos existentes.
                PDFdoc.Form.Fields.Clear()

                'Creamos la firma.
                PFS = PDFdoc.Form.Fields.AddSignature(PDFdoc.Pages.Item(paginaFirma - 1), posicionX, posicionY, ancho, alto)

                'Eliminar los metadatos de la firma.
                PFS.Appearance.IncludeLabels = False

                If rotarFirmaVisible Then PFS.Appearance.Orientation = gradosRotacionFirmaVisible


            End If

            ' With a visible signature the field is shown; otherwise the field added at the start
            ' stays hidden.
            PFS.Hidden = Not firmaVisible

            Dim DigitalID As New GemBox.Pdf.Security.PdfDigitalId(certificate)

            Dim signer As New GemBox.Pdf.Forms.PdfSigner(DigitalID)

            'Se define que tipo de firma (PAdES/CMS detached), en este caso PAdEs
            signer.SignatureFormat = GemBox.Pdf.Forms.PdfSignatureFormat.CAdES

            signer.SignatureLevel = GemBox.Pdf.Forms.PdfSignatureLevel.None

            signer.Timestamper = New GemBox.Pdf.Security.PdfTimestamper(webSelladoTiempo)
            signer.Timestamper.Username = userSelladoTiempo
            signer.Timestamper.Password = passSelladoTiempo
            '' Tipo de Firma -TIMESTAMP
            signer.SignatureLevel = GemBox.Pdf.Forms.PdfSignatureLevel.PAdES_B_LTA
            ' If signing or the timestamp service fails, the error is only logged and the document
            ' is still saved and returned.
            Try
                LogearApp.AñadirLog(String.Format("TIMESTAMP => {0}", webSelladoTiempo), "")
                'Firmamos el PDF.
                PFS.Sign(signer)
            Catch tst As Exception
                LogearApp.AñadirLog("Error en el servicio de timestamping. " & tst.Message, "")
            End Try

            Dim pdfStreamSignedAndTimeStamped As MemoryStream = New MemoryStream

            'Guardamos el archivo
            PDFdoc.Save(pdfStreamSignedAndTimeStamped, GemBox.Pdf.SaveOptions.Pdf)

            'Se resetea la información, importantísimo.
            pdfStreamSignedAndTimeStamped.Position = 0

            Dim bytesFirmados() As Byte = pdfStreamSignedAndTimeStamped.ToArray

            'Añadido para incluir la validación de la firma en los datos de validación del doc.
            Dim validationInfo As GemBox.Pdf.Forms.PdfSignatureValidationInfo = PDFdoc.SecurityStore.GetValidationInfo(DigitalID.Certificate)
            PDFdoc.SecurityStore.AddValidationInfo(validationInfo)

            PDFdoc.Save()

            'Cerramos el fichero.
            PDFdoc.Close()
            Return bytesFirmados

        Catch ex As Exception
            LogearApp.AñadirLog("Error GEMBOX: " & ex.Message & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ""), "")
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Name and value pair for one ENI metadata entry in ENI_Metadata.
    ''' </summary>
    Public Structure MetadatosENI
        Public Campo As String
        Public Valor As String
    End Structure

    ''' <summary>
    ''' Permite convertir un PDF opcionalmente encriptado a una lista de Bitmaps (una por página)
    ''' </summary>
    ''' <param name="pdf">PDF a procesar</param>
    ''' <param name="password">PASSWORD a utilizar</param>
    ''' <returns></returns>
    <ComVisible(True)>
    Function GetListBMPDesdePDF_aByte(pdf() As Byte, Optional password As String = "") As List(Of Bitmap)

        ' Renders each page to a bitmap at ResolucionImagenes dpi without a license check; errors
        ' return an empty list with the message in lastError.
        Dim listaImagenesTif As New List(Of System.Drawing.Bitmap)
        Try

            Dim MyConvertPdftoTif As New ObdeMex.ConvertPdfToTif
            listaImagenesTif = MyConvertPdftoTif.Convert(pdf, Me.ResolucionImagenes, Me.ResolucionImagenes, password)
        Catch ex As Exception
            Me.lastError = ex.Message
            listaImagenesTif = New List(Of Bitmap)
        End Try

        Return listaImagenesTif

    End Function

    ''' <summary>
    ''' Función para diviir PDF por páginas pares o impares (o caras) o como sea, devuelve una colección de byte()'s
    ''' </summary>
    ''' <param name="filepdf">Bytes del PDF</param>
    ''' <param name="RutaOrigen">Ruta del archivo original para hacer pruebas</param>
    ''' <param name="Caras">Numero de caras, 2 partidas par e impar</param>
    ''' <param name="ListPaginasIntervalos">Colección de números de página que marcan el corte</param>
    ''' <param name="Password">Password del PDF de entrada</param>
    ''' <returns></returns>
    <ComVisible(True)>
    Public Function SplitPdfsByteIntervalos(filepdf As Byte(), RutaOrigen As String, Caras As Integer, ListPaginasIntervalos As List(Of Integer), Optional Password As String = "") As List(Of Byte())

        ' Splits the PDF by faces and the given page boundaries through SplitterPDFHelper and
        ' returns the pieces as bytes; no file names are supplied, so the helper chooses its own.
        Dim _ListPdfs As New List(Of Byte())

        Try
            If Not validado Then
                errors = True
                lastError = "No tiene licencia"
                Return _ListPdfs
            End If
            'Comprobamos con qué filesearcher vamos a dividir el PDF
            Dim _fsHelper As New SplitterPDFHelper

            _fsHelper.SplitPdfsIntervalosPaginas(filepdf, RutaOrigen, Caras, ListPaginasIntervalos, False, Password, "", Nothing)
            _ListPdfs = _fsHelper.ListPDFByte
        Catch ex As Exception
            Me.lastError = ex.Message
            _ListPdfs = New List(Of Byte())
        End Try

        Return _ListPdfs
    End Function

    ''' <summary>
    ''' Dividir un PDF en caras según rangos de página, guardando las partes en disco y
    ''' devolviendo la colección de nombres de archivo para que los integradores los puedan recoger.
    ''' </summary>
    ''' <param name="filepdf">Bytes del PDF a procesar</param>
    ''' <param name="RutaOrigen">Base en la que está el archivo a tratar</param>
    ''' <param name="Caras">Número de caras entrada</param>
    ''' <param name="ListPaginasIntervalos">Colección de divisiones</param>
    ''' <param name="Password">Contraseña del PDF</param>
    ''' <returns></returns>
    <ComVisible(True)>
    Public Function SplitPdfsByteIntervalosToPDFFile(filepdf As Byte(), RutaOrigen As String, Caras As Integer, ListPaginasIntervalos As List(Of Integer), Optional Password As String = "", Optional RutaSalida As String = "") As List(Of String)

        ' File-output variant of SplitPdfsByteIntervalos: the pieces are written to RutaSalida and
        ' their paths returned; errors give an empty list with lastError set.
        Dim _ListPdfs As New List(Of String)

        Try

            If Not validado Then
                errors = True
                lastError = "No tiene licencia"
                Return _ListPdfs
            End If

            'Comprobamos con qué filesearcher vamos a dividir el PDF
            Dim _fsHelper As New SplitterPDFHelper

            _fsHelper.SplitPdfsIntervalosPaginas(filepdf, RutaOrigen, Caras, ListPaginasIntervalos, True, Password, RutaSalida, Nothing)
            _ListPdfs = _fsHelper.ListPDFPath

        Catch ex As Exception
            Me.lastError = ex.Message
            _ListPdfs = New List(Of String)

        End Try

        Return _ListPdfs

    End Function


    ''' <summary> 
    ''' Función para diviir PDF por páginas pares o impares (o caras) o como sea, devuelve una colección de byte()'s
    ''' </summary>
    ''' <param name="filepdf">Bytes del PDF</param>
    ''' <param name="RutaOrigen">Ruta del archivo original para hacer pruebas</param>
    ''' <param name="Caras">Numero de caras, 2 partidas par e impar</param>
    ''' <param name="ListPaginasIntervalos">Colección de números de página que marcan el corte</param>
    ''' <param name="Password">Password del PDF de entrada</param>
    ''' <param name="ListNomArchIntervalos"></param>
    ''' <returns></returns>
    <ComVisible(True)>
    Public Function SplitPdfsByteIntervalosConNombre(filepdf As Byte(), RutaOrigen As String, Caras As Integer, ListPaginasIntervalos As List(Of Integer), ListNomArchIntervalos As List(Of String), Optional Password As String = "") As List(Of Byte())

        ' Same as SplitPdfsByteIntervalos, but the helper also receives ListNomArchIntervalos as
        ' the names for the pieces.
        Dim _ListPdfs As New List(Of Byte())

        Try
            If Not validado Then
                errors = True
                lastError = "No tiene licencia"
                Return _ListPdfs
            End If
            'Comprobamos con qué filesearcher vamos a dividir el PDF
            Dim _fsHelper As New SplitterPDFHelper

            _fsHelper.SplitPdfsIntervalosPaginas(filepdf, RutaOrigen, Caras, ListPaginasIntervalos, False, Password, "", ListNomArchIntervalos)
            _ListPdfs = _fsHelper.ListPDFByte
        Catch ex As Exception
            Me.lastError = ex.Message
            _ListPdfs = New List(Of Byte())
        End Try

        Return _ListPdfs
    End Function

    ''' <summary>
    ''' Dividir un PDF en caras según rangos de página, guardando las partes en disco y
    ''' devolviendo la colección de nombres de archivo para que los integradores los puedan recoger.
    ''' </summary>
    ''' <param name="filepdf">Bytes del PDF a procesar</param>
    ''' <param name="RutaOrigen">Base en la que está el archivo a tratar</param>
    ''' <param name="Caras">Número de caras entrada</param>
    ''' <param name="ListPaginasIntervalos">Colección de divisiones</param>
    ''' <param name="Password">Contraseña del PDF</param>
    ''' <param name="RutaSalida"></param>
    ''' <param name="ListNomArchIntervalos"></param>
    ''' <returns></returns>
    <ComVisible(True)>
    Public Function SplitPdfsByteIntervalosToPDFFileConNombre(filepdf As Byte(), RutaOrigen As String, Caras As Integer, ListPaginasIntervalos As List(Of Integer), ListNomArchIntervalos As List(Of String), Optional Password As String = "", Optional RutaSalida As String = "") As List(Of String)

        ' File-output variant with names: the pieces are written to RutaSalida using
        ' ListNomArchIntervalos, and their paths are returned.
        Dim _ListPdfs As New List(Of String)

        Try

            If Not validado Then
                errors = True
                lastError = "No tiene licencia"
                Return _ListPdfs
            End If

            'Comprobamos con qué filesearcher vamos a dividir el PDF
            Dim _fsHelper As New SplitterPDFHelper

            _fsHelper.SplitPdfsIntervalosPaginas(filepdf, RutaOrigen, Caras, ListPaginasIntervalos, True, Password, RutaSalida, ListNomArchIntervalos)
            _ListPdfs = _fsHelper.ListPDFPath

        Catch ex As Exception
            Me.lastError = ex.Message
            _ListPdfs = New List(Of String)

        End Try

        Return _ListPdfs

    End Function

End Class
