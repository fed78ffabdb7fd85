' Runs at application start and decides from the command-line arguments whether to process
' documents without showing the main form. With one argument, that argument is a token whose
' validation returns a list of files, and each file is processed with default options. With more
' arguments, the last one must be a token naming a secure channel, and the earlier ones are option
' switches or file paths that set how ProcessarArchivo or DigitalizarFactura is called. Setting
' e.Cancel ends the application once the work is done. With no arguments, or after an exception,
' startup goes on to the main form.
Imports TorneRo.OpcionesFirma
Imports System.IO
Imports TorneRo.Digitalizar

Imports ScanntechC


Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup

            Dim mTipoDocumento As String = ""
            Dim mCodigoBarras As Boolean = False

            Dim mNumPag As Integer = 0

            Try
                ' The log is deleted first, so it only holds entries from this run.
                If File.Exists(LogearApp.RutaLog) Then
                    BorrarArchivo(LogearApp.RutaLog)
                End If
                Dim resultAux As Boolean = True
                LogearApp.AñadirLog("Numero de parametros: " & e.CommandLine.Count)
                If e.CommandLine.Count = 1 Then
                    'APERTURA DIRECTA DESDE ARCHIVO O SERVICIO WEB
                    'Llamada desde Servicio Web Interprocess
                    '(Sólo  un  parámetro. Contiene el token dentro)

                    Dim mToken As String = e.CommandLine(e.CommandLine.Count - 1).ToString.ToLower
                    Dim mKodak As New KodakPro
                    Dim mListaArchivos As LoteKodakProResultado
                    mListaArchivos = mKodak.ValidarTokenKodak(mToken)

                    ' If the token does not validate, startup is cancelled without a message.
                    If (mListaArchivos Is Nothing) Then
                        e.Cancel = True
                        Exit Sub
                    Else

                        For Each mNombreArchivo As String In mListaArchivos.ListaArchivos

                            ' ComenzarEsperaPlain closes any open wait window before opening a new
                            ' one, so each file gets a fresh window. The Finally block closes the
                            ' last one.
                            EsperaPlain.comenzarEsperaPlain("Trabajando, espere un momento...")

                            ' Default options: no separator page, separator code "1", no page
                            ' number (-1), no barcode and an empty document type.
                            resultAux = ProcesarArchivo(mNombreArchivo, "", False, False, "1", False, -1, False, "")

                        Next

                        ' Cancelling after the loop ends the application here, whether or not each
                        ' file succeeded.
                        e.Cancel = True
                        Exit Sub
                    End If
                ElseIf e.CommandLine.Count > 1 Then

                    'Es desde servicio web Interprocess? primer argumento: comando o nulo, segundo: token
                    LogearApp.AñadirLog("Línea de comandos  primera instancia:  Numero Parametros =  " + e.CommandLine.Count.ToString + vbCrLf)
                    LogearApp.AñadirLog("aRCHIVO:  =  " + e.CommandLine(1) + vbCrLf)

                    ' Only the last argument is taken as the token. It is trimmed but not
                    ' lowercased, so the Contains checks below are case-sensitive.
                    Dim mToken As String = e.CommandLine(e.CommandLine.Count - 1).ToString.Trim
                    LogearApp.AñadirLog("Token:  =  " + mToken + vbCrLf)
                    If Not (mToken.Contains("\token tornero.digitalizar") OrElse mToken.Contains("/token-tornero.digitalizar")) Then
                        MessageBox.Show(" Fallo 1.- El documento no se ha digitalizado en un proceso ininterrumpido desde un canal seguro homologado, no se puede certificar", "Error. Documento orígen no válido", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        e.Cancel = True
                        Exit Sub
                    End If
                    ' The split on '.' must give exactly three parts. For example,
                    ' "/token-tornero.digitalizar.Canal" gives "/token-tornero", "digitalizar" and
                    ' "Canal". A channel name that contains a dot gives more parts and is
                    ' rejected.
                    Dim mArgsToken() As String = mToken.Split("."c)
                    If Not (mArgsToken.Length = 3) Then
                        MessageBox.Show("Fallo 2.- El documento no se ha digitalizado en un proceso ininterrumpido desde un canal seguro homologado, no se puede certificar", "Error. Documento orígen no válido", MessageBoxButtons.OK, MessageBoxIcon.Warning)


                        e.Cancel = True
                        Exit Sub
                    End If
                    GestionCanales.AsignarCanalSeguro(mArgsToken(2))
                    ' The token is accepted only if NomCanalSeguro is not empty after
                    ' AsignarCanalSeguro runs.
                    If String.IsNullOrEmpty(NomCanalSeguro) Then
                        MessageBox.Show("Fallo 3.- El Token recibido no es válido. El documento no se ha digitalizado en un proceso ininterrumpido desde un canal seguro homologado, no se puede certificar", "Error. Documento orígen no válido", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        e.Cancel = True
                        Exit Sub
                    End If

                    LogearApp.AñadirLog("Validado Token. Nombre Canal Seguro=  " + mArgsToken(2) + vbCrLf)

                    Dim mPaginaSeparadora As Boolean = False
                    Dim mPaginaSeparadoraFirma As Boolean = False
                    Dim mCodigoSeparadorPag As String = "1"
                    Dim mUsarNumPag As Boolean = False
                    mCodigoBarras = False
                    mNumPag = -1
                    Dim mScan As Boolean = False
                    Dim mCarpetaGuardar As String = ""
                    Dim mFileNameGuardar As String = ""
                    Dim mArchivos As New List(Of String)
                    ' Options that take a value move index forward inside the loop, so the value
                    ' is not read again as a switch or a file.
                    For index As Integer = 0 To e.CommandLine.Count - 1
                        Select Case e.CommandLine(index).ToString
                            Case "/organo"
                                ' The value is read only if at least one argument follows the
                                ' switch.
                                If e.CommandLine.Count >= index + 2 Then
                                    index += 1
                                    General.ENI_Organo = e.CommandLine(index).ToString
                                End If
                            Case "/tipodocumental"
                                If e.CommandLine.Count >= index + 2 Then
                                    index += 1
                                    General.ENI_TipoDocumental = e.CommandLine(index).ToString
                                End If
                            Case "/SN"
                                If e.CommandLine.Count >= index + 2 Then
                                    index += 1
                                    ' Several metadata values can be passed in one argument,
                                    ' separated by ';'.
                                    For Each it As String In e.CommandLine(index).ToString.Split(";"c)
                                        MetadataAdicional.Add(it)
                                    Next
                                End If
                            Case "/eni"
                                ENI = True
                            Case "/paginaSeparadora"
                                index += 1
                                mCodigoSeparadorPag = e.CommandLine(index).ToString
                                mPaginaSeparadora = True
                            Case "/paginaSeparadoraFirma"
                                index += 1
                                mCodigoSeparadorPag = e.CommandLine(index).ToString
                                mPaginaSeparadora = True
                                mPaginaSeparadoraFirma = True
                            Case "/codigoBarras"
                                mCodigoBarras = True
                            Case "/codigoBarrasFirma"
                                mCodigoBarras = True
                                mPaginaSeparadoraFirma = True
                            Case "/numeroPagina"
                                index += 1
                                mUsarNumPag = True
                                Dim AuxNumPag As Integer
                                ' If the value is not an integer, mUsarNumPag is still True and
                                ' mNumPag stays -1.
                                If Integer.TryParse(e.CommandLine(index), AuxNumPag) Then
                                    mNumPag = AuxNumPag
                                End If
                            Case "/tipoDocumento"
                                index += 1
                                mTipoDocumento = e.CommandLine(index).ToString
                            Case "/scan"
                                ' The argument after /scan is skipped without being read.
                                index += 1
                                'apertura para digitalizar directamente
                                mScan = True
                            Case "/folder"
                                If e.CommandLine.Count >= index + 2 Then
                                    index += 1
                                    mCarpetaGuardar = e.CommandLine(index).ToString
                                End If
                            Case "/filename"
                                If e.CommandLine.Count >= index + 2 Then
                                    index += 1
                                    mFileNameGuardar = e.CommandLine(index).ToString
                                End If
                            Case Else
                                ' Any argument that is not a switch becomes a file to process,
                                ' except the last one, which is the token.
                                If index < e.CommandLine.Count - 1 Then mArchivos.Add(e.CommandLine(index).ToString)
                        End Select
                    Next

                    If mScan Then
                        Dim parResult As Boolean

                        parResult = DigitalizarFactura(mTipoDocumento, mCarpetaGuardar, mFileNameGuardar)

                        ' If scanning succeeds, the sub exits without setting e.Cancel, so the
                        ' application goes on to its main form. If it fails, the files in the list
                        ' are processed instead.
                        If parResult = True Then
                            Exit Sub
                        End If

                    End If


                    For Each mArchivo As String In mArchivos
                        LogearApp.AñadirLog("Procesar Archivo -> " + mArchivo)
                        resultAux = ProcesarArchivo(mArchivo, "", mPaginaSeparadora, mPaginaSeparadoraFirma, mCodigoSeparadorPag, mUsarNumPag, mNumPag, mCodigoBarras, mTipoDocumento)
                        ' Processing stops at the first file that fails, and the remaining files
                        ' are not attempted.
                        If resultAux = False Then Exit For
                    Next


                    e.Cancel = True

                    Exit Sub

                End If

            Catch ex As Exception
                ' An exception is logged and shown, but e.Cancel is not set, so startup continues
                ' to the main form.
                LogearApp.AñadirLog(ex.Message)
                MessageBox.Show(ex.Message)
            Finally
                ' This runs on every path, including each Exit Sub, so no wait window is left
                ' open.
                EsperaPlain.terminarEsperaPlain()
            End Try

        End Sub

    End Class
End Namespace
