Imports GarlaVik
Imports System.Deployment.Application
Imports System.Drawing
Imports ObmezaFrormRecognitionNETF
Imports BelraFen
Imports TorneTra
Imports PrileZo
Imports DigiFactIn.DatosAInterpretar


Imports System.Net.Mail
Imports Quabetra.FtpWorker
Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl

Imports System.Security.Cryptography
Imports System.Windows.Xps.Packaging



Imports System.Web.Script.Serialization
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Diagnostics.Eventing
Imports System.Data.SQLite


Imports System.Text.Json
Imports DalteRix
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports FenbeNia

Partial Module M_Global


    ''' <summary>
    ''' Index folders under the database path are excluded when documents are counted per year.
    ''' </summary>
    Public Const C_DIR_INDX As String = "indx"
    Public Const C_DIR_INDX_NOTAS As String = "indxNotas"
    Public Const C_DIR_INDX_ELECTRONICA As String = "indxElectronica"


#Region "Funciones que comprueban los limites establecidos a la hora de registrar (creo)"

    ''' <summary>
    ''' Counts one registered document for the year in both control documents, keeping them
    ''' equal. Returns False when the edition is locked by a mismatch or by the licence limit.
    ''' Both documents are saved back to their paths.
    ''' </summary>
    Friend Function incrementarRegistrosLite(anno As Integer, ByRef xmlControlLocal As XmlDocument, ByRef xmlControlBD As XmlDocument, pathficControlLocal As String, pathficControlBD As String) As Boolean
        Dim ficControl As String
        Dim numNoProc As Long


        Log("Incrementar contador Registros")

        ' While the control lite thread is running, the year is only queued and True is
        ' returned. The count is applied on a later call, after the thread has finished.
        If DLLCOM.CUserFact.hiloControlLite IsNot Nothing Then
            If DLLCOM.CUserFact.hiloControlLite.IsAlive = True Then
                'si el hilo que controla lite está trabajando...
                'aumentamos el num de docs registrados a contabilizar cuando termine el hilo
                DLLCOM.CUserFact.annosConDocsRegistradosAntesTerminarHiloControlLite.Add(anno)
                Return True
            End If
        End If
        ' The queue is copied and cleared before the recursive calls. Each nested call
        ' re-checks this same list, so a year left in it would be counted again. A year queued
        ' twice is counted twice, one registration per entry.
        If DLLCOM.CUserFact.annosConDocsRegistradosAntesTerminarHiloControlLite.Count > 0 Then
            Dim annosARegistrar As New List(Of Integer)
            For Each annoEnRegistro In DLLCOM.CUserFact.annosConDocsRegistradosAntesTerminarHiloControlLite
                annosARegistrar.Add(annoEnRegistro)
            Next
            'limpiamos el array
            DLLCOM.CUserFact.annosConDocsRegistradosAntesTerminarHiloControlLite.Clear()
            For Each annoARegist In annosARegistrar
                'aumentamos el num de docs registrados a contabilizar cuando termine el hilo
                incrementarRegistrosLite(annoARegist, xmlControlLocal, xmlControlBD, pathficControlLocal, pathficControlBD)
            Next
        End If


        Dim nodoXmlLocalAnno As XmlNode = Nothing
        Dim nodoXmlBDAnno As XmlNode = Nothing
        Dim contNumeroLocal As Integer = 0
        Dim contNumeroBD As Integer = 0
        Dim BloquearHilo As Boolean = False
        Dim procLocal As String = ""
        Dim procBD As String = ""
        Try
            'intento acceder al nodo año del XML local
            nodoXmlLocalAnno = xmlControlLocal.DocumentElement.SelectSingleNode("//ANNO[@num='" & anno & "']")
            If nodoXmlLocalAnno IsNot Nothing Then
                'capturar el número de documentos registrados
                contNumeroLocal = nodoXmlLocalAnno.Attributes("docregistrados").Value
            End If

            'intento acceder al nodo año del XML BD
            nodoXmlBDAnno = xmlControlBD.DocumentElement.SelectSingleNode("//ANNO[@num='" & anno & "']")
            If nodoXmlBDAnno IsNot Nothing Then
                'capturar el número de documentos registrados
                contNumeroBD = nodoXmlBDAnno.Attributes("docregistrados").Value
            End If

            'obtener el campo donde almacenamos la ultima ruta procesada en configuracion
            'control de valores de bd de que no sea en alguna unidad removible
            Dim nodeXmlRutaBaseDatosControlLocal As XmlNode = xmlControlLocal.DocumentElement.SelectSingleNode("BASEDATOS")
            If nodeXmlRutaBaseDatosControlLocal IsNot Nothing Then
                procLocal = nodeXmlRutaBaseDatosControlLocal.Attributes("ruta").Value
            End If

            'obtener el campo donde almacenamos la ultima ruta procesada en configuracion
            'control de valores de bd de que no sea en alguna unidad removible
            Dim nodeXmlRutaBaseDatosControlBD As XmlNode = xmlControlBD.DocumentElement.SelectSingleNode("BASEDATOS")
            If nodeXmlRutaBaseDatosControlBD IsNot Nothing Then
                procBD = nodeXmlRutaBaseDatosControlBD.Attributes("ruta").Value
            End If

            ' The edition locks unless both control files hold the same non-empty BASEDATOS
            ' ruta and that ruta equals the identifier of the current Procesadas folder. This
            ' lock writes -1 to BLOQUEADO, while the limit lock below writes 1, so the two
            ' causes stay distinguishable. Both files need a BLOQUEADO node.
            If Not (procLocal = procBD AndAlso procLocal <> "") OrElse procLocal <> ObtenerIDFicheroOCarpeta(DLLCOM.CUserFact.m_Configuracion.Procesadas) Then
                'Bloqueo por usar distintos ficheros en Lite
                Dim nodoXmlLocalBloqueado As XmlNode = xmlControlLocal.DocumentElement.SelectSingleNode("BLOQUEADO")
                nodoXmlLocalBloqueado.Attributes("valor").Value = -1

                Dim nodoXmlBDBloqueado As XmlNode = xmlControlBD.DocumentElement.SelectSingleNode("BLOQUEADO")
                nodoXmlBDBloqueado.Attributes("valor").Value = -1
                BloquearHilo = True
                LiteBloqueada = True

                guardarXmlEnArchivoControlLocal(xmlControlLocal, ficControl, pathficControlLocal)
                guardarXmlEnArchivoControlNoLocal(xmlControlBD, ficControl, pathficControlBD)
                mostrarMensajeBloqueoPorInconsistencia()
                Return False
            End If

            ' Neither file has the year, so its counts are rebuilt from disk instead of adding
            ' 1. For example, 40 TIFF or PDF files under that year's Procesadas folders and 5
            ' TIFFs pending in NoProcesadas give docregistrados 40 and docdigitalizados 45.
            ' The pending files are added only when the year is the current one.
            If nodoXmlLocalAnno Is Nothing AndAlso nodoXmlBDAnno Is Nothing Then
                'no hay nada guardado en el xml y se trata por primera vez
                'este codigo ejecutable es para si se elimina el fichero de control local o el de BD
                'en caso que no exista alguno de los dos y exista el otro, hace un merge pero no contabiliza
                'a no ser que haya que contabilizar porque no se hayan digitalizado archivos de tiff o pdf de ese año
                'cuya cantidad actual de archivos es contnum.
                Dim numTotalDigitalizados = numeroDocumentosRegistradosAnno(DLLCOM.CUserFact.m_Configuracion.Procesadas, anno) 'contnum
                Dim numTotalRegistrados = numTotalDigitalizados
                ' The test is >= so reaching MaxDocumentos exactly already locks.
                If numTotalDigitalizados >= EstadoLicencia.MaxDocumentos Then
                    BloquearHilo = True
                End If
                'Control lo digitalizado (docdigitalizados) en el caso que haya cambiado de año
                If anno = Today.Year Then
                    ' numNoProc is only added to, never reset here. It starts at 0 because it
                    ' is declared without a value. If the folder cannot be opened, nothing is
                    ' added.
                    Dim hayFicherosPorDigitalizar As Boolean = numeroArchivosTifEnCarpeta(DLLCOM.CUserFact.m_Configuracion.NoProcesadas, numNoProc, True)
                    If hayFicherosPorDigitalizar Then
                        numTotalDigitalizados += numNoProc
                    End If
                End If
                'no existe ese año en el xml cargado
                'construimos xml 
                Dim dXmlControlLite As New XmlDocument()
                dXmlControlLite.LoadXml(My.Resources.EsqControlLite)
                Dim nodoXmlAnnoACopiar As XmlNode = dXmlControlLite("CONTROLLITE")("ANNO")
                nodoXmlAnnoACopiar.Attributes("num").Value = anno
                nodoXmlAnnoACopiar.Attributes("docdigitalizados").Value = numTotalDigitalizados
                nodoXmlAnnoACopiar.Attributes("docregistrados").Value = numTotalRegistrados

                'copiamos el año en el xml local y en el xml de BD
                Dim nodoXmlAnnoImportado As XmlNode = xmlControlLocal.ImportNode(nodoXmlAnnoACopiar, True)
                xmlControlLocal.DocumentElement.AppendChild(nodoXmlAnnoImportado)
                Dim nodoXmlAnnoImportadoBD As XmlNode = xmlControlBD.ImportNode(nodoXmlAnnoACopiar, True)
                xmlControlBD.DocumentElement.AppendChild(nodoXmlAnnoImportadoBD)
            ElseIf nodoXmlBDAnno Is Nothing Then
                'incremento los documentos registrados para el XML local
                'no hace una suma simplemente aumento 1 porque esto se debe caer en caso que no lo haya
                nodoXmlLocalAnno.Attributes("docregistrados").Value += 1
                If nodoXmlLocalAnno.Attributes("docregistrados").Value >= EstadoLicencia.MaxDocumentos Then
                    BloquearHilo = True
                End If
                comprobarLimiteDocumentos(0, nodoXmlLocalAnno.Attributes("docregistrados").Value)

                'copiar nodoXmlLocalAnno en el parte de BD, ya que en local esta actualizado y en BD no
                Dim nodoXmlAnnoImportado As XmlNode = xmlControlBD.ImportNode(nodoXmlLocalAnno, True)
                xmlControlBD.DocumentElement.AppendChild(nodoXmlAnnoImportado)
            ElseIf nodoXmlLocalAnno Is Nothing Then
                'incremento los documentos registrados para el XML de BD
                'no hace una suma simplemente aumento 1 porque esto se debe caer en caso que no lo haya
                nodoXmlBDAnno.Attributes("docregistrados").Value += 1
                If nodoXmlBDAnno.Attributes("docregistrados").Value >= EstadoLicencia.MaxDocumentos Then
                    BloquearHilo = True
                End If
                comprobarLimiteDocumentos(0, nodoXmlBDAnno.Attributes("docregistrados").Value)

                'copiar nodoXmlBDAnno en el parte local, ya que en BD esta actualizado y en local no
                Dim nodoXmlAnnoImportado As XmlNode = xmlControlLocal.ImportNode(nodoXmlBDAnno, True)
                xmlControlLocal.DocumentElement.AppendChild(nodoXmlAnnoImportado)
            Else
                'existe ese año en el xml cargado
                'obtenemos el num de documentos digitalizados (realizamos la sustitucion del registro)
                Dim nuevoNumDigitalizadosControlLocal As Integer = nodoXmlLocalAnno.Attributes("docdigitalizados").Value
                Dim nuevoNumDigitalizadosControlBD As Integer = nodoXmlBDAnno.Attributes("docdigitalizados").Value
                ' When both files have the year, each count takes the larger value of the two.
                ' A file that fell behind or was restored from an older copy therefore cannot
                ' lower the total.
                Dim nuevoNumDigitalizados As Integer = Math.Max(nuevoNumDigitalizadosControlLocal, nuevoNumDigitalizadosControlBD)

                'obtenemos el num de documentos registrados (mayor numero da igual)
                Dim nuevoNumRegistrados As Integer = Math.Max(contNumeroLocal, contNumeroBD)
                'como diferencia a la BLOQUEO existe que aqui vamos a permitir incrementar 1 al registro actual 
                'aunque se supere la cantidad de documentos, si estuviese quieto podríamos establecer como máximo 100, 
                'pero incrementando podemos llegar a 101 por eso controlamos el limite documental aquí tambien
                'por ejemplo, la licencia de 100 docs puede registrar máximo 100, la de 250 máximo 250 ...
                nuevoNumRegistrados += 1 'incrementamos una unidad
                ' The registration that reaches the limit is still counted and saved, but the
                ' function then returns False. For example, with MaxDocumentos 100 and stored
                ' counts 57 local and 60 BD, both become 61; at 99 the new value 100 locks.
                If nuevoNumRegistrados >= EstadoLicencia.MaxDocumentos Then
                    BloquearHilo = True
                End If
                'fijamos el num de docs registrados para ese año tanto para local como para BD
                comprobarLimiteDocumentos(0, nuevoNumRegistrados)
                nodoXmlLocalAnno.Attributes("docregistrados").Value = nuevoNumRegistrados
                nodoXmlBDAnno.Attributes("docregistrados").Value = nuevoNumRegistrados

                'fijamos el numero de docs digitalizados para ese año tanto para local como para BD
                nodoXmlLocalAnno.Attributes("docdigitalizados").Value = nuevoNumDigitalizados
                nodoXmlBDAnno.Attributes("docdigitalizados").Value = nuevoNumDigitalizados

            End If

            ' Nothing in this function ever resets BLOQUEADO or LiteBloqueada; it only sets
            ' them.
            If BloquearHilo Then
                Dim nodoXmlLocalBloqueado As XmlNode = xmlControlLocal.DocumentElement.SelectSingleNode("BLOQUEADO")
                nodoXmlLocalBloqueado.Attributes("valor").Value = 1

                Dim nodoXmlBDBloqueado As XmlNode = xmlControlBD.DocumentElement.SelectSingleNode("BLOQUEADO")
                nodoXmlBDBloqueado.Attributes("valor").Value = 1
                LiteBloqueada = True
            End If

            'salvamos el fichero de control  
            guardarXmlEnArchivoControlLocal(xmlControlLocal, ficControl, pathficControlLocal)
            guardarXmlEnArchivoControlNoLocal(xmlControlBD, ficControl, pathficControlBD)


            'si hay algun documento digitalizado y todavía no ha terminado el hilo Control Lite que actualiza el docdigitalizados, preparamos el ultimo proceso
            If DLLCOM.CUserFact.docsDigitalizadosAntesTerminarHiloControlLite > 0 Then
                incrementarDigitalizacionesLite(0, xmlControlLocal, xmlControlBD, pathficControlLocal, pathficControlBD)
            End If

            If BloquearHilo Then
                mostrarMensajeBloqueoPorPasarNumeroRegistros()
            End If


            Return Not BloquearHilo

        Catch exc As Exception

            Log(exc)
            ' Any exception before a lock is flagged returns True. Changes made in memory up
            ' to that point are not saved by this call.
            Return Not BloquearHilo

        End Try
    End Function


    ''' <summary>
    ''' Adds the number of .tif and .tiff files to NumArchivos without resetting it, so the
    ''' caller must pass 0 to get a plain count. Returns False only when the top folder cannot
    ''' be opened.
    ''' </summary>
    Function numeroArchivosTifEnCarpeta(ByVal strPath As String, ByRef NumArchivos As Long, Optional blnRecursive As Boolean = False) As Boolean

        Dim objFSO As Object = CreateObject("Scripting.FileSystemObject")
        Dim objFolder As Object
        Dim objFile As Object

        On Error Resume Next
        objFolder = objFSO.GetFolder(strPath)

        ' Only a failure to open the top folder is caught; On Error GoTo 0 below makes any
        ' later error throw.
        If Err.Number <> 0 Then Return False

        On Error GoTo 0

        ' Procesa los archivos, contando el número de archivos de No Procesadas
        For Each objFile In objFolder.Files
            ' The extension is compared in lower case, so TIF and Tiff also count. Files
            ' without an extension never match.
            Select Case CStr(objFSO.GetExtensionName(objFile))?.ToLower
                Case "tif", "tiff"
                    NumArchivos += 1
            End Select
        Next

        If blnRecursive Then
            '# Procede recursivamente
            Dim objSubFolder As Object
            For Each objSubFolder In objFolder.SubFolders

                Call numeroArchivosTifEnCarpeta(objSubFolder.Path, NumArchivos, True)
            Next
        End If

        Return True
    End Function
    ''' <summary>
    ''' Same as numeroArchivosTifEnCarpeta but also counts .pdf. It likewise adds to the value
    ''' passed in.
    ''' </summary>
    Function numeroArchivosTifPdfEnCarpeta(ByVal strPath As String, ByRef NumArchivos As Long, Optional blnRecursive As Boolean = False) As Boolean

        Dim objFSO As Object = CreateObject("Scripting.FileSystemObject")
        Dim objFolder As Object
        Dim objFile As Object

        On Error Resume Next
        objFolder = objFSO.GetFolder(strPath)

        If Err.Number <> 0 Then Return False

        On Error GoTo 0

        ' Procesa los archivos, contando el número de archivos de No Procesadas
        For Each objFile In objFolder.Files
            Select Case CStr(objFSO.GetExtensionName(objFile))?.ToLower
                Case "pdf", "tif", "tiff"
                    NumArchivos += 1
            End Select
        Next

        If blnRecursive Then
            '# Procede recursivamente
            Dim objSubFolder As Object
            For Each objSubFolder In objFolder.SubFolders

                Call numeroArchivosTifPdfEnCarpeta(objSubFolder.Path, NumArchivos, True)
            Next
        End If

        Return True
    End Function
    ''' <summary>
    ''' Expects the layout rutaBD\category\year folder, where a year folder's name starts with
    ''' the four-digit year. The three index folders are skipped. An unreachable rutaBD returns
    ''' Nothing, which is 0 for an Integer, the same as having no documents.
    ''' </summary>
    Friend Function numeroDocumentosRegistradosAnno(rutaBD As String, anno As Integer) As Integer
        Dim numDocs As Integer = 0
        Dim objFSO As Object = CreateObject("Scripting.FileSystemObject")
        Dim objUnit As Object

        On Error Resume Next
        objUnit = objFSO.GetFolder(rutaBD)
        If Err.Number <> 0 Then Return Nothing

        On Error GoTo 0

        For Each objFolder As Object In objUnit.SubFolders

            If objFolder.Name <> C_DIR_INDX And objFolder.Name <> C_DIR_INDX_NOTAS And objFolder.Name <> C_DIR_INDX_ELECTRONICA Then
                For Each objSubFolderAnno As Object In objFolder.SubFolders
                    'verificar que i carpeta no empiece por Ndoc
                    Dim prefAnno As String = objSubFolderAnno.Name.Substring(0, 4)
                    Dim annoTmp As Integer = 0
                    If Not Integer.TryParse(prefAnno, annoTmp) OrElse annoTmp <> anno Then
                        Continue For
                    End If
                    Dim numDocsSubFolderAnno As Integer = 0
                    'puede ser la carpeta electrónica
                    numeroArchivosTifPdfEnCarpeta(objSubFolderAnno.Path, numDocsSubFolderAnno, True)
                    ' Counts of the same year from different category folders are summed.
                    numDocs += numDocsSubFolderAnno
                Next
            End If

        Next

        Return numDocs
    End Function
    ''' <summary>
    ''' Builds a new control document from the files on disk alone. Returns Nothing when rutaBD
    ''' cannot be opened.
    ''' </summary>
    Friend Function numeroDocumentosRegistDigitPorAnnoLite(rutaBD As String) As XmlDocument
        Dim dXmlControlLite As New XmlDocument()
        dXmlControlLite.LoadXml(My.Resources.EsqControlLite)
        Dim nodoXmlAnnoACopiar As XmlNode = dXmlControlLite("CONTROLLITE")("ANNO").Clone
        ' The template ANNO is kept as a clone and removed from the document, so the result
        ' starts with no years and each one is created from that clone.
        dXmlControlLite.DocumentElement.RemoveChild(dXmlControlLite.DocumentElement("ANNO"))

        Dim objFSO As Object = CreateObject("Scripting.FileSystemObject")
        Dim objUnit As Object

        On Error Resume Next
        objUnit = objFSO.GetFolder(rutaBD)
        If Err.Number <> 0 Then Return Nothing

        On Error GoTo 0

        For Each objFolder As Object In objUnit.SubFolders

            If objFolder.Name <> C_DIR_INDX And objFolder.Name <> C_DIR_INDX_NOTAS And objFolder.Name <> C_DIR_INDX_ELECTRONICA Then
                For Each objSubFolderAnno As Object In objFolder.SubFolders

                    'verificar que i carpeta no empiece por Ndoc
                    Dim prefAnno As String = objSubFolderAnno.Name.Substring(0, 4)

                    Dim annoTmp As Integer = 0
                    If Not Integer.TryParse(prefAnno, annoTmp) Then
                        Continue For
                    End If


                    Dim numDocs As Integer = 0
                    numeroArchivosTifPdfEnCarpeta(objSubFolderAnno.Path, numDocs, True)

                    ' Years whose folders contain no TIFF or PDF files get no node.
                    If numDocs > 0 Then
                        Dim nodoAnnoXmlControl As XmlNode = Nothing

                        nodoAnnoXmlControl = dXmlControlLite.DocumentElement.SelectSingleNode("//ANNO[@num='" & prefAnno & "']")
                        If nodoAnnoXmlControl IsNot Nothing Then
                            'ya tiene registros el nuevo controlLite, entonces sumamos al docregistrados el numDocs
                            nodoAnnoXmlControl.Attributes("docregistrados").Value += numDocs
                        Else
                            'no tiene registros antes el anno
                            'importando el nodo
                            Dim nodoXmlAnnoImportado As XmlNode = nodoXmlAnnoACopiar.Clone()
                            ' The year is stored as the four-character folder prefix.
                            nodoXmlAnnoImportado.Attributes("num").Value = prefAnno
                            nodoXmlAnnoImportado.Attributes("docdigitalizados").Value = numDocs
                            nodoXmlAnnoImportado.Attributes("docregistrados").Value = numDocs

                            dXmlControlLite.DocumentElement.AppendChild(nodoXmlAnnoImportado)
                        End If

                    End If

                Next
            End If

        Next
        'comprobar el docregistrados y el docdigitalizados del ultimo año
        Dim nodoUltimoAnno As XmlNode = Nothing
        Dim anno As String = Today.Year.ToString
        nodoUltimoAnno = dXmlControlLite.DocumentElement.SelectSingleNode("//ANNO[@num='" & anno & "']")
        Dim nuevoNumDigitalizados As Long
        Dim hayFichConImags As Boolean = False
        ' Pending TIFFs are only counted when NoProcesadas is configured.
        If DLLCOM.CUserFact.m_Configuracion IsNot Nothing AndAlso Not String.IsNullOrEmpty(DLLCOM.CUserFact.m_Configuracion.NoProcesadas) Then
            hayFichConImags = numeroArchivosTifEnCarpeta(DLLCOM.CUserFact.m_Configuracion.NoProcesadas, nuevoNumDigitalizados, True)
        End If

        If nodoUltimoAnno IsNot Nothing AndAlso hayFichConImags Then
            nodoUltimoAnno.Attributes("docdigitalizados").Value += nuevoNumDigitalizados
        ElseIf nodoUltimoAnno Is Nothing AndAlso hayFichConImags Then
            'importando el nodo
            Dim nodoXmlAnnoImportado As XmlNode = nodoXmlAnnoACopiar.Clone()
            nodoXmlAnnoImportado.Attributes("num").Value = anno
            nodoXmlAnnoImportado.Attributes("docdigitalizados").Value = nuevoNumDigitalizados
            nodoXmlAnnoImportado.Attributes("docregistrados").Value = 0

            dXmlControlLite.DocumentElement.AppendChild(nodoXmlAnnoImportado)
        End If

        Return dXmlControlLite
    End Function
#End Region


End Module
