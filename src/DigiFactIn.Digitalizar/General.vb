' Turns scanned TIFF or PDF files into signed PDFs and files them into category folders.
' ProcesarArchivo routes each file by extension: a TIFF is either split by CUserFact routines or
' converted to one PDF by ntnUsePdfSing, and a PDF goes through tratarPDF, which attaches ENI
' organ and document-type metadata and calls FirmaPDF. FirmaPDF first signs in-process with the
' GalreTec library. If that fails, it launches an external signing executable and sends it the job
' over a WCF named-pipe channel. The modules share state through module-level fields (UsePdfSing,
' GestionCanales, the ENI values, MetadataAdicional) that callers set before processing, and
' LogearApp writes timestamped logs and small config files under the user's roaming AppData
' folder.
Imports PriviTix.DLLCOM
Imports System.IO
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Text
Imports System.Configuration

''' <summary>
''' Members take implicit values from 0 in declaration order, so inserting or reordering members
''' changes any integer already stored for them.
''' </summary>
Public Enum EnumNombreCanalesSeguros As Integer
    FujitsuScanSnap
    FujitsuPsCapture
    FujitsuPsCapturePro
    KodakPro
    KodakSmartTouch
    KofaxPro
    TokenPdf
    TokenTiff
    HotFolder
End Enum

Module General
    Friend NomCanalSeguro As EnumNombreCanalesSeguros
    ''' <summary>
    ''' Organ and document-type values copied into ENI metadata for each TIFF or PDF processed; ENI
    ''' switches ENI handling on in the signing library.
    ''' </summary>
    Public ENI_Organo As String
    Public ENI_TipoDocumental As String
    Public ENI As Boolean

    Private Declare Ansi Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As _
                                                      String, ByVal lpKeyName As String, ByVal lpString _
                                                       As String, ByVal lpFileName As String) As Integer

    Friend Key() As Byte = New Byte(31) {}
    Friend IV() As Byte = New Byte(15) {}
    ''' <summary>
    ''' Created when the module is first used; its constructor validates the signing licence and
    ''' loads the signing configuration, reporting failures in a message box instead of throwing.
    ''' </summary>
    Public UsePdfSing As New ntnUsePdfSing
    Public GestionCanales As New GestionCanalesSeguros
    ''' <summary>
    ''' Extra metadata strings passed unchanged to each CUserFact splitting call.
    ''' </summary>
    Public MetadataAdicional As New List(Of String)


    ''' <summary>
    ''' Keeps the directory and base name and swaps the extension, e.g. C:\in\scan.tif gives
    ''' C:\in\scan.pdf; no file is touched.
    ''' </summary>
    Public Function calcularRutaPDFSalida(archivoEntrada As String) As String
        Dim directorio As String = Path.GetDirectoryName(archivoEntrada)
        Dim nombreArchivoSinExtension As String = Path.GetFileNameWithoutExtension(archivoEntrada)
        Return Path.Combine(directorio, nombreArchivoSinExtension & ".pdf")
    End Function
    ''' <summary>
    ''' Adds the organ and document-type entries to the list held by UsePdfSing, which FirmaPDF
    ''' hands to the signing library, then signs. The move block runs only when
    ''' moverArchivoResultado is True; ProcesarArchivo calls this with defaults, so from there only
    ''' signing happens. The returned value reflects signing alone, and move problems are only
    ''' logged.
    ''' </summary>
    Private Function tratarPDF(rutaPDF As String, Optional carpetaDestino As String = "", Optional eliminarArchivoOrigen As Boolean = False,
    Optional moverArchivoOrigen As Boolean = False,
    Optional moverArchivoResultado As Boolean = False) As Boolean
        'Tratar documento para que cumpla con requerimientos de la norma
        Dim ok As Boolean

        Dim metadatos As New GalreTec.SignPdf.MetadatosENI
        metadatos.Campo = "Organo"
        metadatos.Valor = ENI_Organo
        UsePdfSing.Metadatos_Eni.Add(metadatos)
        metadatos.Campo = ("Tipo Documental")
        metadatos.Valor = ENI_TipoDocumental
        UsePdfSing.Metadatos_Eni.Add(metadatos)
        UsePdfSing.ENI = ENI
        ok = UsePdfSing.FirmaPDF(rutaPDF)

        If moverArchivoResultado Then
            If String.IsNullOrEmpty(carpetaDestino) Then
                LogearApp.AñadirLog("Debe especificar la carpeta de destino. El arhivo resultado no se moverá")
            ElseIf Not Directory.Exists(carpetaDestino) Then
                LogearApp.AñadirLog("La carpeta de destino no existe. El arhivo resultado no se moverá")
            Else
                ' Skips the move when the file already sits in the target folder; a same-named
                ' file there is deleted first because File.Move does not overwrite.
                If Not Equals(Path.GetDirectoryName(rutaPDF), carpetaDestino) Then
                    Dim rutaNueva = Path.Combine(carpetaDestino, Path.GetFileName(rutaPDF))
                    If File.Exists(rutaNueva) Then
                        BorrarArchivo(rutaNueva)
                    End If
                    File.Move(rutaPDF, rutaNueva)
                End If
            End If
        End If

        Return ok
    End Function
    ''' <summary>
    ''' Walks up from the child's parent comparing each ancestor with the parent as a Uri. A path is
    ''' therefore never a subfolder of itself. For example, parent C:\a and child C:\a\b\c checks
    ''' C:\a\b and then C:\a, which returns True.
    ''' </summary>
    Public Function IsSubfolder(ByVal parentPath As String, ByVal childPath As String) As Boolean
        Dim parentUri As Object = New Uri(parentPath)

        Dim dir As Object = New IO.DirectoryInfo(childPath).Parent
        While dir IsNot Nothing
            If New Uri(dir.FullName) = CType(parentUri, Uri) Then Return True
            dir = dir.Parent
        End While

        Return False
    End Function
    Private Function IsFileReadOnly(ByVal FileName As String) As Boolean
        Dim fi As New FileInfo(FileName)
        Return fi.IsReadOnly
    End Function
    ''' <summary>
    ''' Clears the read-only attribute first, since File.Delete throws on a read-only file.
    ''' </summary>
    Friend Sub BorrarArchivo(ByVal FileName As String)
        If IsFileReadOnly(FileName) Then
            File.SetAttributes(FileName, FileAttributes.Normal)
        End If
        File.Delete(FileName)
    End Sub
    ''' <summary>
    ''' Entry point for one file. TIFFs are split or converted and then signed, PDFs are signed
    ''' directly, and known side extensions are ignored. Only the options that pick a TIFF splitting
    ''' mode, plus firma, caras, numeroPagina and tipoDocumento, reach the processing code. Returns
    ''' True only when the chosen path reports success.
    ''' </summary>
    Public Function ProcesarArchivo(ByVal strRutaFile As String,
    Optional ByVal carpetaDestino As String = "",
    Optional ByVal paginaSeparadora As Boolean = False,
    Optional ByVal firma As Boolean = False,
    Optional ByVal caras As String = "1",
    Optional ByVal separarPorNumeroPagina As Boolean = False,
    Optional ByVal numeroPagina As Integer = -1,
    Optional ByVal codigoBarras As Boolean = False,
    Optional ByVal tipoDocumento As String = "") As Boolean
        Dim lresultado As Boolean = False
        Dim strExtension As String = ""
        Dim strNombre As String = ""
        Dim strPath As String = ""
        Try
            LogearApp.AñadirLog("" & vbNewLine & "////////////////////////////")
            LogearApp.AñadirLog(strRutaFile)
            LogearApp.AñadirLog(strPath)
            ' Only paths containing a backslash are accepted; a bare file name is logged and
            ' rejected with False.
            If Not strRutaFile.Contains("\") Then
                LogearApp.AñadirLog("Error en la entrada: No ha indicado la ruta en el archivo indicado en el parámetro: " & strRutaFile)
                LogearApp.AñadirLog("Error en la entrada: No ha indicado la ruta en el archivo indicado en el parámetro, y tampoco ha definido la carpeta origen. Abra las opciones e indique la carpeta. O indique la ruta completa en el parámetro")
                Return lresultado
            End If

            strPath = Path.GetPathRoot(strRutaFile)
            strExtension = Path.GetExtension(strRutaFile).ToUpper
            LogearApp.AñadirLog("Extensión" & strExtension & vbNewLine & strRutaFile)
            Select Case strExtension
                ' These extensions and a missing extension return False at once, without any error
                ' log or dialog.
                Case ".PDFFIRMADO",
                ".PDFMETADATOS",
                ".PDFENCRIPTADO",
                ".PDFCONVERTIDO",
                ".DB",
                ""
                    Return False
                Case ".TIF", ".TIFF"
                    Dim file_size As Long = -1
                    Try
                        ' Length is divided by 1024 and rounded by CLng using banker's rounding,
                        ' e.g. 1536 bytes gives 1.5 and then 2 KB. Failure leaves -1, which
                        ' selects the log line without a size.
                        file_size = CLng(New FileInfo(strRutaFile).Length / 1024) ' Convertir a KB
                    Catch ex As Exception
                        LogearApp.AñadirLog("Excepción al calcular el tamaño del archivo " & strRutaFile & vbNewLine & ex.ToString)
                    End Try

                    If file_size <> -1 Then
                        LogearApp.AñadirLog("Se va a llamar a desde línea de comandos a Convertir el fichero " & vbNewLine & strRutaFile & " Tamaño: " & file_size & " KB")
                    Else
                        LogearApp.AñadirLog("Se va a llamar a desde línea de comandos a Convertir el fichero " & vbNewLine & strRutaFile)
                    End If


                    ' Two separate metadata objects for organ and document type, passed to
                    ' whichever splitting routine runs.
                    Dim metadatos As GalreTec.SignPdf.MetadatosENI
                    metadatos = New GalreTec.SignPdf.MetadatosENI
                    metadatos.Campo = "Organo"
                    metadatos.Valor = ENI_Organo

                    Dim metadatos2 As GalreTec.SignPdf.MetadatosENI
                    metadatos2 = New GalreTec.SignPdf.MetadatosENI
                    metadatos2.Campo = "Tipo Documental"
                    metadatos2.Valor = ENI_TipoDocumental

                    LogearApp.AñadirLog("APPDATA1:" & System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))

                    ' Only the first enabled mode runs, in this order: separator page, fixed page
                    ' count, barcode. With none set, the whole TIFF is converted into one PDF. All
                    ' three CUserFact calls receive the same document type, ENI flag and metadata.
                    If paginaSeparadora Then
                        LogearApp.AñadirLog("PAGINA SEPARADORA")
                        Dim userFact As New PriviTix.DLLCOM.CUserFact("DigiFactIn.Digitalizar")
                        lresultado = userFact.SepararDocumentoPorPaginaSeparadora(strRutaFile, firma, False, caras, tipoDocumento, ENI, metadatos, metadatos2, MetadataAdicional)
                    ElseIf separarPorNumeroPagina Then
                        LogearApp.AñadirLog("POR NUMERO DE PAGINAS")
                        Dim userFact As New PriviTix.DLLCOM.CUserFact("DigiFactIn.Digitalizar")
                        lresultado = userFact.SepararDocumentoPorNumeroPaginas(strRutaFile, numeroPagina, False, tipoDocumento, ENI, metadatos, metadatos2, MetadataAdicional)
                    ElseIf codigoBarras Then
                        LogearApp.AñadirLog("BARCODE")
                        Dim userFact As New PriviTix.DLLCOM.CUserFact("DigiFactIn.Digitalizar")
                        lresultado = userFact.SepararDocumentoPorCodigodeBarras(strRutaFile, firma, True, tipoDocumento, ENI, metadatos, metadatos2, MetadataAdicional) 'OJO true
                    Else

                        ' An empty path means conversion threw. Otherwise tratarPDF signs the PDF
                        ' created next to the TIFF.
                        Dim strRutaPDF As String = UsePdfSing.ConvertirTifftoPDF(strRutaFile)
                        If Not String.IsNullOrEmpty(strRutaPDF) Then
                            lresultado = tratarPDF(strRutaPDF)
                        End If
                    End If

                    If lresultado Then
                        LogearApp.AñadirLog("Convertido correctamente " & vbNewLine & strRutaFile)
                    Else
                        LogearApp.AñadirLog("No se ha Convertido correctamente " & vbNewLine & strRutaFile)
                    End If
                ' PDFs skip conversion and go straight to metadata and signing.
                Case ".PDF"
                    lresultado = tratarPDF(strRutaFile)
                Case Else
                    LogearApp.AñadirLog("Error en archivo orígen: el archivo indicado es de un formato incompatible")
                    ' The dialog blocks until dismissed; the result stays False.
                    MsgBox("El archivo indicado es de un formato incompatible", MsgBoxStyle.Information, "Error en arhivo orígen")
            End Select
        Catch ex As Exception
            ' Any exception is logged by message only and turns into a False result.
            LogearApp.AñadirLog("Excepción al procesar archivo: " & ex.Message)
        End Try
        Return lresultado
    End Function
    ''' <summary>
    ''' Sets the shared static path and file name that CUserFact reads, then runs
    ''' DigitalizarFacturas for the given document type. The file name may first be prefixed with a
    ''' centre name.
    ''' </summary>
    Friend Function DigitalizarFactura(tipoDocumento As String, ruta As String, nombreArchivo As String) As Boolean
        Dim lresultado As Boolean = True
        Dim oBLL As New PriviTix.DLLCOM.CUserFact("DigiFactIn.Digitalizar")
        'Almacenar la ruta a mover la factura
        PriviTix.DLLCOM.CUserFact.RutaArchivoWebApi = ruta

        ' The centre lookup only runs when the ModeTypeEnabled app setting converts to True.
        If ConfigurationManager.AppSettings("ModeTypeEnabled") Then
            For Each cuentaExplotacion As PriviTix.DLLCOM.CCuentaExplotacion In oBLL.CuentasExplotacion
                If Not IsNothing(cuentaExplotacion.Centros) Then

                    For Each centro As PriviTix.DLLCOM.CCuentaExplotacion.CCentro In cuentaExplotacion.Centros
                        ' The registry value defaults to 0 when absent. Each centre whose code
                        ' matches adds its name as a prefix, e.g. centre Norte with file f1.pdf
                        ' gives Norte_f1.pdf.
                        If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\Mode", "Type", 0) = centro.Codigo Then nombreArchivo = String.Format("{0}_{1}", centro.NombreCentro, nombreArchivo)
                    Next

                End If
            Next
        End If
        'Completar el nombre del documento con los datos del centro al que pertenece
        PriviTix.DLLCOM.CUserFact.NombreArchivoWebApi = nombreArchivo
        ' Any positive value from DigitalizarFacturas makes the result False; zero or negative
        ' counts as success.
        Dim res = oBLL.DigitalizarFacturas(New CTipoDocumento(tipoDocumento), "", False)
        If res > 0 Then
            lresultado = False
        End If

        Return lresultado
    End Function

    ''' <summary>
    ''' Reads the file into a byte array with a single Read call and closes the stream before
    ''' returning.
    ''' </summary>
    Function ReadFile(ByVal fileName As String) As Byte()
        Dim f As New FileStream(fileName, FileMode.Open, FileAccess.Read)
        Dim size As Integer = Fix(f.Length)
        Dim rawData() As Byte = New Byte(size) {}
        size = f.Read(rawData, 0, size)
        f.Close()
        Return rawData
    End Function

    ''' <summary>
    ''' Loads the certificate file into X509Certificate2 and returns its serial number as that
    ''' property's hexadecimal string; Import throws if the bytes are not a certificate.
    ''' </summary>
    Public Function getSerialNumber(ByVal fileName As String) As String
        'Verificación
        Dim x509 As New System.Security.Cryptography.X509Certificates.X509Certificate2
        Dim cert As Byte()
        cert = ReadFile(fileName)
        x509.Import(cert)
        Return x509.SerialNumber
    End Function

End Module
Module LogearApp
    ''' <summary>
    ''' sRutaConfiguracion caches the AppData folder once RutaConfiguracionAppdata has resolved it.
    ''' </summary>
    Dim SNumCertificado As String = ""
    Dim sRutaConfiguracion As String = ""
    Const rutaConfiguracion As String = "Lorvivex\DigiFactIn\"
    Dim NombreLog As String = "LogDigiFactInDigitalizarParam.txt"
    Dim bFirmaVisible As Boolean

    ''' <summary>
    ''' Prefixes the line with the current date-time and appends it as UTF-8 with a newline. All
    ''' errors are swallowed, so logging never interrupts processing.
    ''' </summary>
    Public Sub AñadirLog(ByVal strcad As String)
        Try
            strcad = Date.Now.ToString & " " & strcad
            Dim fi As FileStream
            Dim rutaFichero As String = ""
            rutaFichero = RutaLog()
            ' Drops .txt from RutaLog and appends the current date-time text with slashes and
            ' colons stripped, then .txt again. Lines that produce the same text share one file,
            ' and a different time text starts a new file.
            rutaFichero = rutaFichero.Replace(".txt", "") & Date.Now.ToString.Replace("/", "").Replace(":", "") & ".txt"

            ' Determina si el archivo existe.
            If System.IO.File.Exists(rutaFichero) Then
                fi = New FileStream(rutaFichero, FileMode.Append)
            Else
                fi = New FileStream(rutaFichero, FileMode.Create)
            End If
            Dim info As Byte() = UTF8Encoding.UTF8.GetBytes(strcad & ControlChars.NewLine)
            fi.Write(info, 0, info.Length)
            fi.Close()

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Registers appName as a source under logName if it is not registered yet, then writes the
    ''' entry. Any exception, including failure to create the source, returns False.
    ''' </summary>
    Public Function WriteToEventLog(ByVal entry As String, Optional ByVal appName As String = "Lorvivex",
          Optional ByVal eventType As System.Diagnostics.EventLogEntryType =
          EventLogEntryType.Information,
          Optional ByVal logName As String = "DigiFirmaCertificada") As Boolean
        Dim objEventLog As New EventLog()
        Try
            'Register the App as an Event Source
            If Not EventLog.SourceExists(appName) Then
                EventLog.CreateEventSource(appName, logName)
            End If
            objEventLog.Source = appName
            'WriteEntry is overloaded; this is one
            'of 10 ways to call it
            objEventLog.WriteEntry(entry, eventType)

            Return True
        Catch Ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the file at RutaLog with strcad, deleting any existing copy through BorrarArchivo
    ''' first so a read-only file does not block it. Failures are swallowed.
    ''' </summary>
    Public Sub AñadirConfig(ByVal strcad As String)
        Try
            Dim fi As FileStream
            Dim rutaFichero As String = ""
            rutaFichero = RutaLog()
            ' Determina si el archivo existe.
            If System.IO.File.Exists(rutaFichero) Then
                Call General.BorrarArchivo(rutaFichero)

            End If
            fi = New FileStream(rutaFichero, FileMode.Create)
            Dim info As Byte() = UTF8Encoding.UTF8.GetBytes(strcad)
            fi.Write(info, 0, info.Length)
            fi.Close()

        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Writes the visible-signature flag to ConfigControlDigiFirma.txt in the AppData folder: 1
    ''' when True, otherwise the initial ValorVisible text.
    ''' </summary>
    Public Sub AñadirConfigFirmaVisible(ByVal BoolValor As Boolean)
        Try

            Dim ValorVisible As String = "0"""

            Dim fi As FileStream
            Dim rutaFichero As String = ""
            If BoolValor Then ValorVisible = "1"
            rutaFichero = RutaConfiguracionAppdata() & "\" & "ConfigControlDigiFirma.txt"
            ' Determina si el archivo existe.
            If System.IO.File.Exists(rutaFichero) Then
                Call General.BorrarArchivo(rutaFichero)

            End If
            fi = New FileStream(rutaFichero, FileMode.Create)
            Dim info As Byte() = UTF8Encoding.UTF8.GetBytes(ValorVisible)
            fi.Write(info, 0, info.Length)
            fi.Close()

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The first call builds the folder under roaming AppData, creates it if needed and caches it;
    ''' later calls return the cached path without checking that it still exists.
    ''' </summary>
    Public Function RutaConfiguracionAppdata() As String
        Dim rutaFichero As String = ""
        If (Not String.IsNullOrEmpty(sRutaConfiguracion)) Then Return sRutaConfiguracion
        rutaFichero = System.IO.Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData),
        rutaConfiguracion)

        If Not System.IO.Directory.Exists(rutaFichero) Then
            System.IO.Directory.CreateDirectory(rutaFichero)
        End If
        sRutaConfiguracion = rutaFichero
        Return rutaFichero
    End Function
    Public Function RutaLog() As String
        ' The base log path; AñadirLog adds a time suffix to it, while AñadirConfig writes to it
        ' directly.
        Return Path.Combine(RutaConfiguracionAppdata(), NombreLog)
    End Function

End Module

''' <summary>
''' Wraps the GalreTec signer and the signing configuration loaded by EstablecerConfiguracionFirma.
''' It converts TIFF to PDF, picks destination folders and signs, falling back to an external
''' process over WCF.
''' </summary>
Public Class ntnUsePdfSing


    Private _ntnPdfSing As GalreTec.SignPdf
    ''' <summary>
    ''' Creates the signer on first access if the constructor did not; an instance made here skips
    ''' the ValidarLicencia call.
    ''' </summary>
    Public ReadOnly Property ntnPdfSing As GalreTec.SignPdf
        Get
            If _ntnPdfSing Is Nothing Then
                _ntnPdfSing = New GalreTec.SignPdf
            End If
            Return _ntnPdfSing
        End Get
    End Property
    Private canal As WCF_Interprocess_Common.ITestServer
    Public Metadatos_Eni As New List(Of GalreTec.SignPdf.MetadatosENI)
    Public ENI As Boolean = False
    Private Declare Function Wow64DisableWow64FsRedirection Lib "kernel32.dll" (ByRef ptr As IntPtr) As Boolean
    Private Declare Function Wow64RevertWow64FsRedirection Lib "kernel32.dll" (ByVal ptr As IntPtr) As Boolean
    Private _CF As EstablecerConfiguracionFirma

    ''' <summary>
    ''' Validates the licence and loads signing settings once. Every later method relies on
    ''' _ntnPdfSing and _CF being set, and exceptions here are only shown in a message box.
    ''' </summary>
    Public Sub New()
        Try
            If _ntnPdfSing Is Nothing Then
                _ntnPdfSing = New GalreTec.SignPdf
                _ntnPdfSing.ValidarLicencia(86, 4, 2, "Digifactin Digitalizar")
            End If
            If _CF Is Nothing Then
                _CF = New EstablecerConfiguracionFirma
                _CF.Establecer()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Kills a running DigiSignDocs process and starts a fresh one from the path in the configpath
    ''' file, or from the default under CommonApplicationData. It then builds the named-pipe channel
    ''' stored in canal. Returns False on any exception.
    ''' </summary>
    Function wcfEjecutableFirma() As Boolean
        Try
            If Process.GetProcessesByName("DigiSignDocs").Count > 0 Then
                Process.GetProcessesByName("DigiSignDocs")(0).Kill()
            End If
            Dim Wow64FsEnableRedirection As IntPtr = IntPtr.Zero
            Wow64RevertWow64FsRedirection(Wow64FsEnableRedirection)
            Dim ruta As String = "D:\Proyectos\WCFSignDoc\WCF_Interprocess_Server\bin\Debug\DigiSignDocs.exe"
            If (System.IO.File.Exists(System.IO.Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "Lorvivex\QuabeTra", "configpath"))) Then
                Dim sr As New System.IO.StreamReader(System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "Lorvivex\QuabeTra", "configpath"))
                ' Reads to the end, so the last line of configpath is used as the executable path.
                Do Until (sr.Peek() < 0)
                    ruta = sr.ReadLine
                Loop
                sr.Close()
            Else
                ruta = IO.Path.Combine({System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "Lorvivex", "DigiFactIn 4", "DigiSignDocs", "DigiSignDocs.exe"})
            End If
            Dim pro As New ProcessStartInfo
            pro.FileName = ruta
            pro.UseShellExecute = True
            pro.WindowStyle = ProcessWindowStyle.Normal
            Dim miproceso As New Process
            Dim resultado As Object = Process.Start(pro)
            ' Gives the new process a short head start. CreateChannel only builds a proxy, so
            ' connection errors appear on the first call through canal.
            Threading.Thread.Sleep(100)
            Wow64DisableWow64FsRedirection(Wow64FsEnableRedirection)
            Dim serverAddress As String = "net.pipe://localhost/lorvivex/digisigndocs"
            Dim binding As Object = New ServiceModel.NetNamedPipeBinding(ServiceModel.NetNamedPipeSecurityMode.None)
            Dim EndPoint As Object = New ServiceModel.EndpointAddress(serverAddress)
            canal = ServiceModel.ChannelFactory(Of WCF_Interprocess_Common.ITestServer).CreateChannel(binding, EndPoint)
            Return True
        Catch ex As Exception
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Signs strRutaPdf into the path from CalcularRutaDestino, reading the source into memory and
    ''' deleting it before signing. If in-process signing fails, it retries through the external
    ''' executable. All signature options come from the loaded configuration.
    ''' </summary>
    Public Function FirmaPDF(ByVal strRutaPdf As String) As Boolean

        Dim bFirmar As Boolean = False
        Dim documentoDestino As String = String.Empty

        Try
            documentoDestino = Me.CalcularRutaDestino(strRutaPdf)
            ' An empty destination means CalcularRutaDestino hit an exception, so nothing is
            ' signed.
            If String.IsNullOrEmpty(documentoDestino) Then Return False

            ' For password-protected secure channels the PDF must open with the configured
            ' password, otherwise signing is refused with an exception.
            If GestionCanales.EsCanalSeguroPdfContrasenna = True Then
                If _ntnPdfSing.comprobarContraseña(strRutaPdf, _CF.OFV.pdf_pass) = False Then
                    Throw New Exception("Fallo 4.- El documento no se ha digitalizado en un proceso ininterrumpido desde un canal seguro homologado, no se puede certificar." & vbCr & "Contraseña Incorrecta")
                End If
            End If

            Dim bytes() As Byte
            ' The whole source is read into memory before the file is deleted, because signing
            ' writes these bytes to documentoDestino.
            Using fs1 = IO.File.Open(strRutaPdf, IO.FileMode.Open)
                fs1.Position = 0
                bytes = _ntnPdfSing.ToByteArray(fs1)
            End Using

            Dim PropiedadesFirma1 As New OpcionesFirma.PropiedadesFirma
            _ntnPdfSing.ENI_Metadata = Me.Metadatos_Eni
            _CF.OENI.ENI = ENI
            If (IO.File.Exists(strRutaPdf)) Then
                LogearApp.AñadirLog("Archivo borrado")
                IO.File.Delete(strRutaPdf)
            End If
            LogearApp.AñadirLog(documentoDestino)
            LogearApp.AñadirLog("APPDATA:" & System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))
            bFirmar = _ntnPdfSing.SignPDF(bytes, _CF.OFV.pdf_pass, True, _CF.NumCertificado, _CF.OFV.sha, documentoDestino, "pdf", _CF.OFV.textoPersonalizado, _CF.OFV.txt_textoPersonalizado,
                                _CF.OFV.convertirPDFA, False, _CF.OFV.encriptar, _CF.OFV.encriptarAdministador, _CF.OFV.encriptarUsuario, _CF.OFV.firmavisible, _CF.OFV.agnadirmetadatos, _CF.OENI.ENI,
                                _CF.OFV.pagFirmaVisible, _CF.OFV.selladoTiempo, _CF.OFV.url_selladoTiempo, _CF.OFV.user_selladoTiempo, _CF.OFV.password_selladoTiempo, _CF.OFV.IncluirInfoVisibleTodasPags,
                                _CF.OFV.posicionFirmaVisible, _CF.OFV.coordHFV, _CF.OFV.coordVFV, CDbl(_CF.OFV.anchoFV), CDbl(_CF.OFV.altoFV),
                                False, 0.0, "", False, False, False, 0, Nothing)
            ' Fallback route: logs the library error, starts the external signer and sends it the
            ' paths, certificate number and visible-signature options.
            If bFirmar = False Then
                LogearApp.AñadirLog(Me.ntnPdfSing.lastError)
                wcfEjecutableFirma()
                EsperaPlain.ComenzarEsperaPlain("Firmando Documento...")
                canal.FirmarPdfRuta(strRutaPdf, documentoDestino, _CF.NumCertificado, _CF.OFV)
                bFirmar = True
                ' The external route counts as successful only if the destination file exists
                ' afterwards.
                If IO.File.Exists(documentoDestino) = False Then
                    bFirmar = False
                    LogearApp.AñadirLog("Error al firmar -> No se ha podido firmar con el ejecutable")
                End If


            Else
                LogearApp.AñadirLog("Firmado correctamente-> " & documentoDestino)
            End If

        Catch ex As Exception
            ' Errors are logged and shown in a dialog, and the method returns False.
            LogearApp.AñadirLog("Error al firmar -> " & ex.Message)
            MessageBox.Show(ex.Message, "DigiFactIn.- Error al certificar documento", MessageBoxButtons.OK, MessageBoxIcon.Information)
            bFirmar = False
        End Try

        Return bFirmar

    End Function
    ''' <summary>
    ''' Builds a PDF next to the TIFF and, on success, moves the TIFF into the destination folder
    ''' chosen by its own file name. Returns the PDF path whether or not creation reported success;
    ''' only an exception gives an empty string.
    ''' </summary>
    Public Function ConvertirTifftoPDF(ByVal strRutaTIFF As String) As String
        Dim convertido As Boolean = False
        Try
            Dim documentoDestino As String = CalcularRutaDestino(strRutaTIFF)
            ' The whole path is upper-cased before the swap, e.g. C:\scan\doc.tif becomes
            ' C:\SCAN\DOC.PDF. .TIFF is replaced first so it does not become .PDFF.
            Dim documentoDestinoPDFTemp As String = strRutaTIFF.ToUpper.Replace(".TIFF", ".PDF").Replace(".TIF", ".PDF")
            LogearApp.AñadirLog(documentoDestinoPDFTemp)
            Dim objResult = _ntnPdfSing.crearPDFDesdeTIF(strRutaTIFF, documentoDestinoPDFTemp)
            If objResult Then

                Try
                    System.IO.File.Move(strRutaTIFF, documentoDestino)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try
            End If
            Return documentoDestinoPDFTemp
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Places the file under the configured unprocessed-documents folder, in a subfolder picked
    ''' from its name, and creates both folders when missing. Returns an empty string on any
    ''' exception.
    ''' </summary>
    Function CalcularRutaDestino(strRutaOrigen As String) As String
        Try
            Dim CarpetaDestino As String = _CF.RutaCarpetaNoProcesadas
            If Not System.IO.Directory.Exists(CarpetaDestino) Then System.IO.Directory.CreateDirectory(CarpetaDestino)

            Dim SubCarpeta As String = "Factura Certificada"
            Dim Nomarchivo As String = System.IO.Path.GetFileName(strRutaOrigen)
            ' Checks run in order and the first match wins, e.g. NGC_FE_01.pdf goes to Nota de
            ' Gasto Certificada; a name without any marker goes to Factura Certificada.
            If Nomarchivo.Contains("NGC") Then
                SubCarpeta = "Nota de Gasto Certificada"
            ElseIf Nomarchivo.Contains("FE") Then
                SubCarpeta = "Factura Electronica"
            ElseIf Nomarchivo.Contains("CAD") Then
                SubCarpeta = "Copia Auténtica (ENI)"
            End If
            CarpetaDestino = IO.Path.Combine(CarpetaDestino, SubCarpeta)

            If Not System.IO.Directory.Exists(CarpetaDestino) Then System.IO.Directory.CreateDirectory(CarpetaDestino)
            CarpetaDestino = IO.Path.Combine(CarpetaDestino, Nomarchivo)
            Return CarpetaDestino
        Catch ex As Exception
            Return ""
        End Try


    End Function


End Class
