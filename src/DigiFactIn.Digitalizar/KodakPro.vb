' Checks that a scanned batch came straight from the capture software before it is accepted.
' ValidarTokenKodak checks the token string and the running processes, then calls
' ObtenerArchivosLotePath. That method loads three XML files in turn through GetXmlFile: the token
' file, the batch file it names, and an image file whose name is built from the batch file's name.
' GetXmlFile picks a parse method by the requested type, and each parse method returns raw
' strings. ObtenerArchivosLotePath converts those strings into a LoteKodakProResultado.
' ValidarTokenKodak then runs a chain of time, consistency, quality and file-date checks on it;
' each failure shows a message box and returns Nothing.
Imports System.IO
Imports Seguridad.Seguridad
Imports PriviTix
Imports DigitalizacionIntegrada.DigitalizacionIntegrada
Imports DigitalizacionIntegrada
Imports System.Windows.Forms
Imports System.Xml

Public Class KodakPro
    ''' <summary>
    ''' Extension added to every file name built in ObtenerArchivosLotePath.
    ''' </summary>
    Dim TipoArchivoPorDefecto As String = ".tif"
    ''' <summary>
    ''' The argument is loaded as an XML file path, so the token string must also be a readable
    ''' file. Any load, parse or conversion error is thrown to the caller rather than handled here.
    ''' </summary>
    Function ObtenerArchivosLotePath(
                                   ficheroXmlLotes As String
                                    ) As LoteKodakProResultado

        Dim r As New LoteKodakProResultado

        ' The token file's top-level element must be KCCustomApplication. If its
        ' FILE1_BATCH_INDEX_FILE child is missing, the parser only shows a message, so the path
        ' stays Nothing and the next load throws.
        Dim ficheroXmlIndexFile As FicheroXmlIndexFile = GetXmlFile(Of FicheroXmlIndexFile)(ficheroXmlLotes, "KCCustomApplication")
        Dim ficheroXmlFicheros As FicheroXmlFicheros = GetXmlFile(Of FicheroXmlFicheros)(ficheroXmlIndexFile.FILE1_BATCH_INDEX_FILE, "root")

        ''Obtener nombre fichero de información de la imagen digitalizada
        Dim ficheroXmlImagenes = ficheroXmlIndexFile.FILE1_BATCH_INDEX_FILE.ToUpper.Replace(".XML", "IMAGE.XML")

        ' The image file path is the batch path upper-cased with every ".XML" replaced by
        ' "IMAGE.XML", e.g. C:\Lotes\B1.xml becomes C:\LOTES\B1IMAGE.XML.
        Dim ficheroXmlImages As FicheroXmlImages = GetXmlFile(Of FicheroXmlImages)(ficheroXmlImagenes, "root")


        ' Convert.ToInt16 limits document IDs to -32768..32767; a larger or non-numeric value
        ' throws, and ValidarTokenKodak catches it.
        Dim minimoId As Integer = Convert.ToInt16(ficheroXmlFicheros.FirstDocumentId)
        Dim maximoId As Integer = Convert.ToInt16(ficheroXmlFicheros.LastDocumentId)


        ''Kodak
        Date.TryParse(ficheroXmlFicheros.CreatedDate, r.FechaDeCreacion)

        ' A date that fails TryParse leaves its target at the default Date value instead of
        ' throwing; the later minute checks then see that value.
        Date.TryParse(ficheroXmlFicheros.LastModification, r.UltimaModificacion)

        Date.TryParse(ficheroXmlFicheros.OutPutDate, r.SalidaLote)

        r.RutaLote = ficheroXmlFicheros.BatchLocation

        r.NombreLote = ficheroXmlFicheros.BatchName
        ' Both bounds are inclusive, and names are BatchName plus the number plus ".tif". For
        ' example, LOTE with IDs 1 to 3 gives LOTE1.tif, LOTE2.tif and LOTE3.tif in BatchLocation.
        ' If the first ID is above the last, the list stays empty.
        For i As Integer = minimoId To maximoId
            Dim nombreFichero = String.Format("{0}{1}", ficheroXmlFicheros.BatchName, i) & TipoArchivoPorDefecto
            Dim rutaCompletaFicheroTrabajo = Path.Combine(ficheroXmlFicheros.BatchLocation, nombreFichero)
            r.ListaArchivos.Add(rutaCompletaFicheroTrabajo)
        Next

        ' The parser has already stripped " DPI", so only the number remains to convert.
        r.Imageresolution = Convert.ToInt16(ficheroXmlImages.Imageresolution)
        ' Upper-casing makes the later "JPEG" test ignore case.
        r.Imagecompression = ficheroXmlImages.Imagecompression.ToUpper
        Date.TryParse(ficheroXmlImages.CreatedDate, r.FechaDeCreacionImagen)
        Date.TryParse(ficheroXmlImages.LastModification, r.UltimaModificacionImagen)
        r.NombreLoteImagen = ficheroXmlImages.BatchName
        r.RutaLoteImagen = ficheroXmlImages.BatchLocation

        Try
        Catch ex As Exception
            LogearApp.AñadirLog("error al eliminar " & ficheroXmlIndexFile.FILE1_BATCH_INDEX_FILE & "----> " & ex.Message)
        End Try
        Try
        Catch ex As Exception
            LogearApp.AñadirLog("error al eliminar " & ficheroXmlImagenes & "----> " & ex.Message)
        End Try

        Return r

    End Function
    ''' <summary>
    ''' Matches any running process whose name contains "capture" in any case, and stops at the
    ''' first match.
    ''' </summary>
    Public Function KodakProEstaAbierto() As Boolean
        Dim lstProcess As Process() = System.Diagnostics.Process.GetProcesses()
        For Each singleProcess As Process In lstProcess
            If singleProcess.ProcessName.ToLower().Contains("capture") Then
                Return True
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' Returns the batch result only when every check passes; each failure shows a message and
    ''' returns Nothing. The checks run in a fixed order: token text, token shape, capture process,
    ''' batch loading, then the timing, matching, resolution, compression and file-date checks.
    ''' </summary>
    Public Function ValidarTokenKodak(strToken As String) As LoteKodakProResultado

        Dim archivosKodakPro As LoteKodakProResultado = Nothing

        ' Case-sensitive substring test, so the marker can appear anywhere in the path.
        If Not strToken.Contains("token.digifactin.kodakpro") Then

            MessageBox.Show("El documento no se ha digitalizado en un proceso ininterrumpido desde un canal seguro homologado, no se puede certificar" & vbCr & "Token no válido",
                            "Error. Documento orígen no válido",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return archivosKodakPro
        End If

        ' The token must split into exactly four dot-separated parts, e.g.
        ' C:\lotes\token.digifactin.kodakpro.xml. A dot anywhere else in the path changes the
        ' count and fails this check.
        Dim tokensplited = strToken.Split("."c)
        If tokensplited.Length <> 4 Then

            MessageBox.Show("El documento no se ha digitalizado en un proceso ininterrumpido desde un canal seguro homologado, no se puede certificar." & vbCr & "Token no válido",
                            "Error. Documento orígen no válido",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return archivosKodakPro
        End If

        ' The channel name is set before the remaining checks, so it stays set even when a later
        ' check rejects the batch.
        General.NomCanalSeguro = EnumNombreCanalesSeguros.KodakPro
        LogearApp.AñadirLog("Validado Token. Nombre Canal Seguro=  " & tokensplited(2) & vbCrLf)
        If Not KodakProEstaAbierto() Then
            MessageBox.Show("El documento no se ha digitalizado en un proceso ininterrumpido desde un canal seguro homologado, no se puede certificar." & vbCr & "Alaris Capture Pro no está en ejecución.",
                            "Error. Documento orígen no válido",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return archivosKodakPro
        End If


        ' Catches any failure while loading or parsing the three XML files, including missing
        ' nodes and numeric overflow.
        Try
            archivosKodakPro = ObtenerArchivosLotePath(strToken)
        Catch ex As Exception

            MessageBox.Show(ex.Message & vbCr & "Alaris Capture Pro definición lote incorrecto.",
                            "Error. Documento orígen no válido",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return Nothing

        End Try


        ' DateDiff with minutes counts minute boundaries crossed, not elapsed time. Output may be
        ' at most 5 after the last modification, and now at most 4 after output. For example,
        ' modified 10:00, output 10:03 and now 10:06 give 3 and 3, so the batch passes. Negative
        ' differences also pass.
        If DateDiff(DateInterval.Minute, archivosKodakPro.UltimaModificacion, archivosKodakPro.SalidaLote) > 5 OrElse DateDiff(DateInterval.Minute, archivosKodakPro.SalidaLote, Date.Now) > 4 Then

            MessageBox.Show("El documento no se ha digitalizado en un proceso ininterrumpido desde un canal seguro homologado, no se puede certificar." & vbCr & "Demasiado tiempo para la generación del Lote.",
                            "Error. Documento orígen no válido",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return Nothing
        Else
            ' The batch file and the image file must report the same minute for both last
            ' modification and creation.
            If DateDiff(DateInterval.Minute, archivosKodakPro.UltimaModificacion, archivosKodakPro.UltimaModificacionImagen) <> 0 OrElse DateDiff(DateInterval.Minute, archivosKodakPro.FechaDeCreacion, archivosKodakPro.FechaDeCreacionImagen) <> 0 Then
                MessageBox.Show("El documento no se ha digitalizado en un proceso ininterrumpido desde un canal seguro homologado, no se puede certificar." & vbCr & "No coinciden las fechas del lote y de las imagenes.",
                                "Error. Documento orígen no válido",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return Nothing
            Else

                ' The batch must have been created within 10 minute boundaries of now.
                If DateDiff(DateInterval.Minute, archivosKodakPro.FechaDeCreacion, Date.Now) > 10 Then
                    MessageBox.Show("El documento no se ha digitalizado en un proceso ininterrumpido desde un canal seguro homologado, no se puede certificar." & vbCr & "Demasiado tiempo para la generación del Lote.",
                                    "Error. Documento orígen no válido",
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return Nothing
                Else
                    ' Batch and image names and locations must match as exact strings.
                    If archivosKodakPro.NombreLote <> archivosKodakPro.NombreLoteImagen OrElse archivosKodakPro.RutaLote <> archivosKodakPro.RutaLoteImagen Then
                        MessageBox.Show("El documento no se ha digitalizado en un proceso ininterrumpido desde un canal seguro homologado, no se puede certificar." & vbCr & "No coinciden el lote con las imagenes.",
                                        "Error. Documento orígen no válido",
                                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return Nothing
                    Else

                        ' 200 DPI is the lowest resolution accepted; 199 is rejected.
                        If archivosKodakPro.Imageresolution < 200 Then
                            MessageBox.Show("El documento no se ha digitalizado en un proceso ininterrumpido desde un canal seguro homologado, no se puede certificar." & vbCr & "La resolución de las imágenes es inferior a 200 DPI.",
                                            "Error. Documento orígen no válido",
                                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Return Nothing
                        Else
                            ' Any compression text containing JPEG is rejected.
                            If archivosKodakPro.Imagecompression.Contains("JPEG") Then
                                MessageBox.Show("El documento no se ha digitalizado en un proceso ininterrumpido desde un canal seguro homologado, no se puede certificar." & vbCr & "Se ha aplicado compresión JPEG, con perdidas.",
                                                "Error. Documento orígen no válido",
                                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return Nothing
                            Else
                                ' Only the first generated file is compared. A missing file gives
                                ' a placeholder write time that fails the next check.
                                Dim fileInfo = New FileInfo(archivosKodakPro.ListaArchivos(0))
                                ' Math.Abs lets the file be up to 2 minute boundaries before or
                                ' after the image record's modification time.
                                If Math.Abs(DateDiff(DateInterval.Minute, fileInfo.LastWriteTime, archivosKodakPro.UltimaModificacionImagen)) > 2 Then
                                    MessageBox.Show("El documento no se ha digitalizado en un proceso ininterrumpido desde un canal seguro homologado, no se puede certificar." & vbCr & "No coinciden las fechas del lote y las del archivo.",
                                                    "Error. Documento orígen no válido",
                                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Return Nothing
                                Else
                                    Return archivosKodakPro
                                End If
                            End If
                        End If

                    End If
                End If

            End If
        End If
    End Function
    ''' <summary>
    ''' Loads the file, finds the top-level node named by the second argument, then dispatches on T
    ''' to the matching parser. For any other T, no branch returns a value, so the function yields
    ''' T's default.
    ''' </summary>
    Private Function GetXmlFile(Of T)(filePath As String, defaultNameSpace As String) As T

        Dim xmlDocument As New XmlDocument()
        xmlDocument.Load(filePath)

        Dim node As XmlNode = getXmlNode(xmlDocument, defaultNameSpace)

        Select Case GetType(T)
            Case GetType(FicheroXmlIndexFile)
                Return CType(Convert.ChangeType(parseFicheroXmlIndexFile(node), GetType(T)), T)
            Case GetType(FicheroXmlFicheros)
                Return CType(Convert.ChangeType(parseFicheroXmlFicheros(node), GetType(T)), T)
            Case GetType(FicheroXmlImages)
                Return CType(Convert.ChangeType(parseFicheroXmlImages(node), GetType(T)), T)

            Case Else

        End Select


    End Function
    ''' <summary>
    ''' Searches only the document's direct children; returns Nothing when none has that name, and
    ''' the parsers then fail on it.
    ''' </summary>
    Private Function getXmlNode(xmlDocument As XmlDocument, nodeName As String) As XmlNode
        Return xmlDocument.ChildNodes() _
                             .Cast(Of XmlNode) _
                             .Where(Function(f) f.Name = nodeName).FirstOrDefault()
    End Function

    ''' <summary>
    ''' A missing node or element raises an exception that is caught here. The user sees a
    ''' configuration message, and the returned object keeps a Nothing path.
    ''' </summary>
    Private Function parseFicheroXmlIndexFile(node As XmlNode) As FicheroXmlIndexFile

        Dim result As New FicheroXmlIndexFile

        Try

            result.FILE1_BATCH_INDEX_FILE = node.ChildNodes() _
                            .Cast(Of XmlNode) _
                            .Where(Function(f) f.Name = "FILE1_BATCH_INDEX_FILE").FirstOrDefault.InnerText
        Catch ex As Exception
            MessageBox.Show("El perfil de trabajo de Kodak Pro está mal definido.",
                            "Error configuración trabajo de Kodak",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
        End Try


        Return result

    End Function

    ''' <summary>
    ''' Expects root &gt; batch, where each child element carries a "name" label and a "value"
    ''' attribute. A missing label, a missing attribute or a non-element child throws, and
    ''' ValidarTokenKodak catches it. Values stay as raw strings.
    ''' </summary>
    Private Function parseFicheroXmlFicheros(node As XmlNode) As FicheroXmlFicheros

        Dim result As New FicheroXmlFicheros

        Dim fileBatchNode As XmlNode = node.ChildNodes() _
                             .Cast(Of XmlNode) _
                             .Where(Function(f) f.Name = "batch").FirstOrDefault

        result.BatchLocation = fileBatchNode.ChildNodes() _
                              .Cast(Of XmlElement) _
                              .Where(Function(f) f.Attributes("name").Value = "Batch Location").FirstOrDefault.Attributes("value").Value

        result.BatchName = fileBatchNode.ChildNodes() _
                              .Cast(Of XmlElement) _
                              .Where(Function(f) f.Attributes("name").Value = "Batch name").FirstOrDefault.Attributes("value").Value

        result.CreatedDate = fileBatchNode.ChildNodes() _
                              .Cast(Of XmlElement) _
                              .Where(Function(f) f.Attributes("name").Value = "Created date & time").FirstOrDefault.Attributes("value").Value

        result.LastDocumentId = fileBatchNode.ChildNodes() _
                              .Cast(Of XmlElement) _
                              .Where(Function(f) f.Attributes("name").Value = "Last document ID").FirstOrDefault.Attributes("value").Value

        result.FirstDocumentId = fileBatchNode.ChildNodes() _
                              .Cast(Of XmlElement) _
                              .Where(Function(f) f.Attributes("name").Value = "First document ID").FirstOrDefault.Attributes("value").Value

        result.LastModification = fileBatchNode.ChildNodes() _
                              .Cast(Of XmlElement) _
                              .Where(Function(f) f.Attributes("name").Value = "Last modified date & time").FirstOrDefault.Attributes("value").Value

        result.OutPutDate = fileBatchNode.ChildNodes() _
                              .Cast(Of XmlElement) _
                              .Where(Function(f) f.Attributes("name").Value = "Output date & time").FirstOrDefault.Attributes("value").Value


        Return result

    End Function


    ''' <summary>
    ''' Same label and value lookup as the batch parser, applied to the "image" node, with
    ''' resolution and compression in place of the document IDs.
    ''' </summary>
    Private Function parseFicheroXmlImages(node As XmlNode) As FicheroXmlImages

        Dim result As New FicheroXmlImages

        Dim fileBatchNode As XmlNode = node.ChildNodes() _
                             .Cast(Of XmlNode) _
                             .Where(Function(f) f.Name = "image").FirstOrDefault

        result.BatchLocation = fileBatchNode.ChildNodes() _
                              .Cast(Of XmlElement) _
                              .Where(Function(f) f.Attributes("name").Value = "Batch Location").FirstOrDefault.Attributes("value").Value

        result.BatchName = fileBatchNode.ChildNodes() _
                              .Cast(Of XmlElement) _
                              .Where(Function(f) f.Attributes("name").Value = "Batch name").FirstOrDefault.Attributes("value").Value

        result.CreatedDate = fileBatchNode.ChildNodes() _
                              .Cast(Of XmlElement) _
                              .Where(Function(f) f.Attributes("name").Value = "Created date & time").FirstOrDefault.Attributes("value").Value

        result.Imagecompression = fileBatchNode.ChildNodes() _
                              .Cast(Of XmlElement) _
                              .Where(Function(f) f.Attributes("name").Value = "Image compression").FirstOrDefault.Attributes("value").Value

        result.Imageresolution = fileBatchNode.ChildNodes() _
                              .Cast(Of XmlElement) _
                              .Where(Function(f) f.Attributes("name").Value = "Image resolution").FirstOrDefault.Attributes("value").Value
        ' Turns text such as "300 DPI" into "300" so that ObtenerArchivosLotePath can convert it.
        result.Imageresolution = result.Imageresolution.Replace(" DPI", "").Trim

        result.LastModification = fileBatchNode.ChildNodes() _
                              .Cast(Of XmlElement) _
                              .Where(Function(f) f.Attributes("name").Value = "Last modified date & time").FirstOrDefault.Attributes("value").Value

        Return result

    End Function
End Class
