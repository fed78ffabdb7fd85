' Keeps the program's usage-limit state in two encrypted XML control copies: a local file and a
' copy beside the database folder. Each copy has a CONTROLLITE root with a BASEDATOS path
' identifier, ANNO nodes per year holding digitized and registered counts, and a BLOQUEADO valor
' that is 0 when free, 1 when a limit is reached and -1 when the copies are found altered or
' inconsistent. The load routines decrypt with the shared Key and IV, parse the XML and fill typed
' XmlControlLite globals; a failed load of the local copy writes a -1 block. controlBloqueo checks
' BLOQUEADO against the EstadoLicencia limits, incrementarDigitalizacionesLite reconciles and
' raises the current year's counters in both copies, and the save routines encrypt and write them,
' retrying writes to the non-local copy. LiteBloqueada is the flag every blocking and unblocking
' path sets, and the three message routines here call SalirDigifactin after their message.
Option Strict Off
Option Explicit On

Imports System.Security.Principal
Imports System.Threading
Imports DigifactinCrypt
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices.Marshal
Imports System.Xml
Imports System.Data.SqlClient
Imports DigifactinCrypt.M_Encriptar
Imports System.Net.Mail
Imports System.Drawing
Imports Microsoft.Win32
Imports PriviTix.DLLCOM

Imports ntnDocOCR=PriviTix.DLLCOM.ntnDocOCR
Imports Newtonsoft.Json
Imports System.Text.Json
Partial Module M_Global

#Region "Variables generales"


#End Region
#Region "Pasar a M_Global"

    ''' <summary>
    ''' Shared shutdown path for the time-limit block: terminarEsperaPlain runs before the message
    ''' box and SalirDigifactin after it is dismissed, so the user sees the reason before the exit
    ''' runs. The two routines below follow the same three-step order.
    ''' </summary>
    Friend Sub mostrarMensajeBloqueoPorPasarLimiteTiempo()
        terminarEsperaPlain()
        mensajeBox("Ha llegado al límite del tiempo para esta versión de DigiFactIn" & vbNewLine & vbNewLine & _
                       "Póngase en contacto con su distribuidor para ampliar el límite del tiempo", _
                       "DigiFactIn ha sido bloqueado", _
                       MessageBoxIcon.Error)
        SalirDigifactin()
    End Sub
    Friend Sub mostrarMensajeNosePuedeAccederBaseDatos()
        terminarEsperaPlain()
        mensajeBox("No se puede acceder a la Base de Datos de DigiFactIn", _
                  C_NombreProgramaRegistro, _
                  MessageBoxIcon.Error)
        SalirDigifactin()
    End Sub

    Friend Sub mostrarMensajeErrorBaseDatos()
        terminarEsperaPlain()
        mensajeBox("", C_NombreProgramaRegistro, _
         MessageBoxIcon.Error)
        SalirDigifactin()
    End Sub


#End Region
#Region "Bloqueo y control por incremento número de registros archivos de Control Lite en local y BD"

    ''' <summary>
    ''' Returns the security identifier string of the Windows account running the process, a value
    ''' of the form "S-1-5-21-…", rather than the login name.
    ''' </summary>
    Friend Function idUsuarioActual() As String
        Log("ID usuario Actual")
        Dim usuarioActualWindows As WindowsIdentity
        usuarioActualWindows = WindowsIdentity.GetCurrent()
        Return usuarioActualWindows.User.Value
    End Function

    ''' <summary>
    ''' Results come back through the ByRef arguments; if the XPath finds no ANNO node or an
    ''' attribute is missing, the exception is logged and both arguments keep whatever the caller
    ''' passed in.
    ''' </summary>
    Friend Sub numMaxDigitalizacionesRegistrosXmlControl(ByVal xmlControl As System.Xml.XmlDocument, ByRef maxDigitalizaciones As Integer, ByRef maxRegistros As Integer)
        Log("Obtiene el numero Max Digitalizaciones y Registros")
        Try
            Dim nodoMaxDig As System.Xml.XmlNode
            ' The predicate keeps an ANNO whose docdigitalizados is not smaller than any earlier
            ' or later sibling, i.e. the maximum; for values 10, 40 and 25 only the 40 node
            ' qualifies, and on a tie SelectSingleNode returns the first in document order.
            nodoMaxDig = xmlControl.SelectSingleNode("/CONTROLLITE/ANNO[not(@docdigitalizados < preceding-sibling::ANNO/@docdigitalizados) " & _
                                                   "and not(@docdigitalizados < following-sibling::ANNO/@docdigitalizados)]")

            Dim nodoMaxReg As System.Xml.XmlNode
            nodoMaxReg = xmlControl.SelectSingleNode("/CONTROLLITE/ANNO[not(@docregistrados < preceding-sibling::ANNO/@docregistrados) " & _
                                               "and not(@docregistrados < following-sibling::ANNO/@docregistrados)]")

            ' With Option Strict Off the attribute string converts to Integer implicitly, so a
            ' non-numeric value throws here and is caught below.
            maxDigitalizaciones = nodoMaxDig.Attributes.ItemOf("docdigitalizados").Value
            maxRegistros = nodoMaxReg.Attributes.ItemOf("docregistrados").Value
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Creates every missing folder along a backslash-separated path one level at a time; errors
    ''' are logged rather than raised.
    ''' </summary>
    Friend Sub crearSubDirectoriosRuta(ByVal ruta As String)
        Log("crear Subdiretorio Carpeta")
        Try
            ' In Visual Basic a string compared with Nothing also matches "", so an empty path
            ' returns here as well.
            If ruta = Nothing Then Exit Sub

            Dim Jerarquia
            Dim i As Integer
            Dim Carpeta As String

            ' Example: "C:\Datos\Lote" splits into "C:", "Datos" and "Lote"; the loop builds
            ' "C:\", then "C:\Datos\", then "C:\Datos\Lote\", creating each one that is missing.
            Jerarquia = Split(ruta, "\")
            ruta = ""
            For i = LBound(Jerarquia) To UBound(Jerarquia)
                Carpeta = Jerarquia(i)

                ' Empty segments, such as those produced by doubled or trailing backslashes, are
                ' skipped and add nothing to the rebuilt path.
                If Carpeta <> Nothing Then

                    ruta = ruta & Carpeta & "\"
                    ' A segment ending in a colon is a drive root, which cannot be created, so it
                    ' is only appended to the path.
                    If Right(Carpeta, 1) <> ":" Then
                        If Not Directory.Exists(ruta) Then MkDir(ruta)
                    End If
                End If
            Next

        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one XML document to both control copies so they hold identical encrypted text; the
    ''' encrypted string is also returned through textoCodif.
    ''' </summary>
    Friend Sub guardarXmlEnArchivoControlLocalYDeBD(ByRef xmlControl As System.Xml.XmlDocument, _
                                                ByRef textoCodif As String, _
                                                ByVal pathficControlLocal As String, _
                                                ByVal pathficControlBD As String)
        Log("Guardar xml en archivo Control Local y BD")
        Try
            ' Both globals now point to the same XmlDocument object, so a later change made
            ' through either one is seen through the other.
            xmlFicControlLiteLocal = xmlControl
            xmlFicControlLiteBD = xmlControl

            textoCodif = Encriptar(xmlControl.OuterXml, Key, IV)
            ' The local copy is written in a single attempt, overwriting any existing file; only
            ' the database copy gets the retry loop.
            Dim flujoSalida1 As StreamWriter = New StreamWriter(pathficControlLocal)
            flujoSalida1.WriteLine(textoCodif)
            flujoSalida1.Close()

            'BASE DATOS

            Dim bucleAccesoFichero As Boolean = False
            Dim intentos As Integer = 0
            Dim rutaParent As String
            rutaParent = Directory.GetParent(Path.GetDirectoryName(pathficControlBD)).FullName
            ' The database copy's folder is created only when its parent already exists; if the
            ' parent is missing, the write below fails and enters the retry branch.
            If Directory.GetParent(Path.GetDirectoryName(pathficControlBD)).Exists AndAlso Not Directory.Exists(Path.GetDirectoryName(pathficControlBD)) _
            Then
                Directory.CreateDirectory(Path.GetDirectoryName(pathficControlBD))
            End If

            Do
                Try
                    ' FileMode.Create truncates or creates the file, and FileShare.None keeps
                    ' other openers out while writing, so a reader holding the file makes this
                    ' attempt fail and retry.
                    Using stream As System.IO.Stream = IO.Stream.Synchronized(New IO.FileStream(pathficControlBD, System.IO.FileMode.Create, IO.FileAccess.Write, FileShare.None))
                        Dim flujoSalida As StreamWriter = New StreamWriter(stream)
                        flujoSalida.WriteLine(textoCodif)
                        flujoSalida.Close()
                        stream.Close()
                    End Using
                    bucleAccesoFichero = False
                Catch ex As Exception
                    Log(ex)
                    ' Retries happen only while the file exists. Attempts that fail with intentos
                    ' at 0 to 5 each wait 500 ms, giving seven attempts and about three seconds of
                    ' waiting. The access message appears only when the file is missing before the
                    ' retries are spent; after the seventh failure the loop ends with just the log
                    ' entry.
                    If File.Exists(pathficControlBD) AndAlso intentos <= 5 Then
                        Thread.Sleep(500)
                        bucleAccesoFichero = True
                        intentos = intentos + 1

                    Else
                        bucleAccesoFichero = False

                        If intentos <= 5 Then
                            mostrarMensajeNosePuedeAccederBaseDatos()
                        End If
                    End If
                End Try

            Loop While bucleAccesoFichero

        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Single-attempt counterpart for the local copy only; the encrypted text is returned through
    ''' textoCodif, and write errors are only logged.
    ''' </summary>
    Friend Sub guardarXmlEnArchivoControlLocal(ByRef xmlControlLocal As System.Xml.XmlDocument, _
                                               ByRef textoCodif As String, _
                                               ByVal pathficControlLocal As String)
        Log("Guardar XML en archivo Control Local")
        Try
            textoCodif = Encriptar(xmlControlLocal.OuterXml, Key, IV)
            Dim flujoSalida1 As StreamWriter = New StreamWriter(pathficControlLocal)
            flujoSalida1.WriteLine(textoCodif)
            flujoSalida1.Close()
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same write and retry rules as the database half of
    ''' guardarXmlEnArchivoControlLocalYDeBD, without touching the local copy or the shared globals;
    ''' failed attempts inside the loop are not logged.
    ''' </summary>
    Friend Sub guardarXmlEnArchivoControlNoLocal(ByRef xmlControl As System.Xml.XmlDocument, _
                                                    ByRef textoCodif As String, _
                                                    ByVal pathficControl As String)
        Log("Guardar XML en archivo Control no Local")
        Try
            textoCodif = Encriptar(xmlControl.OuterXml, Key, IV)

            Dim bucleAccesoFichero As Boolean = False
            Dim intentos As Integer = 0
            Do
                Try
                    Using stream As System.IO.Stream = IO.Stream.Synchronized(New IO.FileStream(pathficControl, System.IO.FileMode.Create, IO.FileAccess.Write, FileShare.None))
                        Dim flujoSalida1 As StreamWriter = New StreamWriter(stream)
                        flujoSalida1.WriteLine(textoCodif)
                        flujoSalida1.Close()
                        stream.Close()
                    End Using
                    bucleAccesoFichero = False
                Catch ex As Exception
                    If File.Exists(pathficControl) AndAlso intentos <= 5 Then
                        Thread.Sleep(500)
                        bucleAccesoFichero = True
                        intentos = intentos + 1

                    Else
                        bucleAccesoFichero = False

                        If intentos <= 5 Then mostrarMensajeNosePuedeAccederBaseDatos()
                    End If
                End Try

            Loop While bucleAccesoFichero

        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the shared control file (the database one), the counterpart of
    ''' cargaXmlDeArchivoControlLocal. False when it cannot be read or decoded.
    ''' </summary>
    Friend Function cargaXmlDeArchivoControlBD(ByRef xmlControlBD As System.Xml.XmlDocument, ByVal ficControlBD As String, ByRef textoCodifBD As String, _
                                               ByRef textoDecodifBD As String, _
                                               ByRef xmlControlLocal As System.Xml.XmlDocument, ByVal ficControlLocal As String) As Boolean
        ' Opens the file read-only with FileShare.Read, so it fails while a writer holds it with
        ' FileShare.None; there is no retry here, and any read, decrypt or parse failure yields
        ' False.
        Log("cargar XML Archivo Control BD")
        Try
            Using stream As New IO.FileStream(ficControlBD, FileMode.Open, FileAccess.Read, FileShare.Read)
                textoCodifBD = New StreamReader(stream).ReadToEnd()
            End Using
            textoDecodifBD = Decriptar(textoCodifBD, Key, IV)
            xmlControlBD = New System.Xml.XmlDocument
            xmlControlBD.LoadXml(textoDecodifBD)
            ' The global xmlControlLiteBD is filled by converting the XML to JSON with Newtonsoft
            ' and deserializing that into XmlControlLite, so the typed view matches the document
            ' just loaded.
            xmlControlLiteBD = JsonConvert.DeserializeObject(Of PriviTix.DLLCOM.XmlControlLite)(JsonConvert.SerializeXmlNode(xmlControlBD))
            Return True
        Catch ex As Exception
            Log(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads and decrypts the local copy and fills xmlControlLiteLocal; the result is True only
    ''' when that succeeds. Any failure is treated as tampering: the routine falls back to the
    ''' database copy to record a block and returns False.
    ''' </summary>
    Friend Function cargaXmlDeArchivoControlLocal(ByRef xmlControlLocal As System.Xml.XmlDocument, ByVal ficControlLocal As String, ByRef textoCodifLocal As String, _
                                                  ByRef textoDecodifLocal As String, _
                                                  ByRef xmlControlBD As System.Xml.XmlDocument, ByVal ficControlBD As String) As Boolean
        Log("cargar XML Archivo Control Local")
        Try
            ' The local file is read in one attempt with default sharing, unlike the database
            ' copy.
            Dim fCE As New StreamReader(ficControlLocal)
            textoCodifLocal = fCE.ReadToEnd()
            fCE.Close()
            textoDecodifLocal = Decriptar(textoCodifLocal, Key, IV)
            xmlControlLocal = New System.Xml.XmlDocument
            xmlControlLocal.LoadXml(textoDecodifLocal)
            Dim xmlJSON As String
            xmlJSON = Newtonsoft.Json.JsonConvert.SerializeXmlNode(xmlControlLocal)
            xmlControlLiteLocal = JsonConvert.DeserializeObject(Of PriviTix.DLLCOM.XmlControlLite)(xmlJSON)
            Return True
        Catch ex As Exception
            ' Fallback: reads the database copy with the same six-retry rule used for writing,
            ' then marks it blocked with -1 and writes it to both locations.
            Try
                'Hay bloqueo por alteración de archivos de control
                Dim textoCodifBD As String = Nothing
                Dim bucleAccesoFichero As Boolean = False
                Dim intentos As Integer = 0
                Do

                    Try
                        Using stream As System.IO.Stream = IO.Stream.Synchronized(New IO.FileStream(ficControlBD, System.IO.FileMode.Open, IO.FileAccess.Read, FileShare.Read))
                            Dim fCBD As StreamReader = New StreamReader(stream)
                            textoCodifBD = fCBD.ReadToEnd()
                            fCBD.Close()
                            stream.Close()
                        End Using
                        bucleAccesoFichero = False
                    Catch exReadFile As Exception
                        If File.Exists(ficControlBD) AndAlso intentos <= 5 Then
                            Thread.Sleep(500)
                            bucleAccesoFichero = True
                            intentos = intentos + 1

                        Else
                            bucleAccesoFichero = False

                            If intentos <= 5 Then
                                mostrarMensajeNosePuedeAccederBaseDatos()
                            End If
                        End If
                    End Try

                Loop While bucleAccesoFichero

                ' If the read loop never succeeded, textoCodifBD is still Nothing here; a failure
                ' while decrypting or parsing jumps to the inner catch.
                Dim textoDecodifBD As String = Decriptar(textoCodifBD, Key, IV)
                xmlControlBD = New System.Xml.XmlDocument
                xmlControlBD.LoadXml(textoDecodifBD)
                Dim xmlJsonFicControlBD As String
                ' This JSON is built from the global xmlFicControlLiteBD, the document last stored
                ' by guardarXmlEnArchivoControlLocalYDeBD, not from xmlControlBD loaded just
                ' above.
                xmlJsonFicControlBD = Newtonsoft.Json.JsonConvert.SerializeXmlNode(xmlFicControlLiteBD)
                xmlControlLiteBD = JsonConvert.DeserializeObject(Of PriviTix.DLLCOM.XmlControlLite)(xmlJsonFicControlBD)
                ' The database copy's own contents, counters included, are kept; only BLOQUEADO
                ' changes to -1 before both files are overwritten.
                bloqueoPorAlteracionArchivosControl(xmlControlBD, textoCodifBD, ficControlLocal, ficControlBD)
            Catch exc As Exception
                'Hay bloqueo por alterarse el texto codificado en los archivos de control
                bloqueoPorAlteracionTextoCodifArchivosControl(ficControlLocal, ficControlBD)
            End Try
            ' Reached after either block path, so a failed local load reports False even when the
            ' block was written.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Used when there is no database document to fall back on: it only decrypts and parses the
    ''' local file, fills no typed global, and on any failure rebuilds both copies from the blank
    ''' template as blocked.
    ''' </summary>
    Friend Function cargaXmlDeArchivoControlLocalCuandoNoExisteXmlControlBD( _
                                            ByRef xmlControlLocal As System.Xml.XmlDocument, ByVal ficControlLocal As String, _
                                                  ByRef textoCodifLocal As String, _
                                                  ByRef textoDecodifLocal As String, _
                                                  ByVal ficControlBD As String) As Boolean

        Try
            Dim fCE As New StreamReader(ficControlLocal)
            textoCodifLocal = fCE.ReadToEnd()
            fCE.Close()

            textoDecodifLocal = Decriptar(textoCodifLocal, Key, IV)
            xmlControlLocal = New System.Xml.XmlDocument
            xmlControlLocal.LoadXml(textoDecodifLocal)
            Return True
        Catch ex As Exception
            'Hay bloqueo por alterarse el texto codificado en los archivos de control
            bloqueoPorAlteracionTextoCodifArchivosControl(ficControlLocal, ficControlBD)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a control document from the EsqControlLite resource when the encrypted text cannot
    ''' be read, so the counters are whatever the template holds rather than the lost values.
    ''' </summary>
    Private Sub bloqueoPorAlteracionTextoCodifArchivosControl(ByVal pathficControlLocal As String, ByVal pathficControlBD As String)
        Log("Bloqueo por alteracion texto codificado Archivo Control")
        Try
            Dim xmlControl As New System.Xml.XmlDocument
            xmlControl.LoadXml(My.Resources.EsqControlLite)

            Dim nodoBaseDatos As System.Xml.XmlNode
            nodoBaseDatos = xmlControl.DocumentElement.SelectSingleNode("BASEDATOS")
            ' The database path identifier comes from the current Procesadas folder, the same
            ' value incrementarDigitalizacionesLite compares against later.
            nodoBaseDatos.Attributes.ItemOf("ruta").Value = ObtenerIDFicheroOCarpeta(CUserFact.m_Configuracion.Procesadas)

            Dim nodoAnno As System.Xml.XmlNode
            nodoAnno = xmlControl.DocumentElement.SelectSingleNode("ANNO")
            ' The template's ANNO node is stamped with the current year.
            nodoAnno.Attributes.ItemOf("num").Value = DateTime.Today.Year.ToString

            Dim textoCodif As String = Nothing

            bloqueoPorAlteracionArchivosControl(xmlControl, textoCodif, pathficControlLocal, pathficControlBD)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Marks the document with BLOQUEADO valor -1, the inconsistency state that controlBloqueo
    ''' reports without any limit check; both copies are written before LiteBloqueada is set and the
    ''' message is shown.
    ''' </summary>
    Friend Sub bloqueoPorAlteracionArchivosControl(ByRef xmlControl As System.Xml.XmlDocument, ByRef textoCodif As String, _
                                                       ByVal pathficControlLocal As String, ByVal pathficControlBD As String)
        Log("Bloqueo por alteriacion archivo Control")
        Try
            Dim nodoBloqueo As System.Xml.XmlNode = Nothing
            nodoBloqueo = xmlControl.DocumentElement.SelectSingleNode("BLOQUEADO")
            nodoBloqueo.Attributes.ItemOf("valor").Value = "-1"

            ' Writing both copies also makes both shared xmlFicControlLite globals refer to this
            ' document.
            guardarXmlEnArchivoControlLocalYDeBD(xmlControl, textoCodif, pathficControlLocal, pathficControlBD)
            LiteBloqueada = True
            mostrarMensajeBloqueoPorInconsistencia()
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Sets BLOQUEADO valor 1, the limit state that controlBloqueo can later lift once counts and
    ''' days are back under the limits, then writes both copies and shows the limit message.
    ''' </summary>
    Friend Sub bloqueoPorNumeroRegistros(ByRef xmlControl As System.Xml.XmlDocument, ByRef textoCodif As String, _
                                         ByVal pathficControlLocal As String, ByVal pathficControlBD As String)
        Try
            Dim nodoBloqueo As System.Xml.XmlNode = Nothing
            nodoBloqueo = xmlControl.DocumentElement.SelectSingleNode("BLOQUEADO")
            nodoBloqueo.Attributes.ItemOf("valor").Value = "1"

            guardarXmlEnArchivoControlLocalYDeBD(xmlControl, textoCodif, pathficControlLocal, pathficControlBD)
            LiteBloqueada = True
            mostrarMensajeBloqueoPorPasarNumeroRegistros()

        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the block (valor 0) in the local copy only and resets LiteBloqueada; the database
    ''' copy keeps its state unless desbloquearXmlControlNoLocal is also called.
    ''' </summary>
    Friend Sub desbloquearXmlControlLocal(ByRef xmlControlLocal As System.Xml.XmlDocument, ByRef textoCodif As String, ByVal pathficControl As String)
        Log("Desbloquear XML Control Local")
        Try
            Dim nodoBloqueo As System.Xml.XmlNode = Nothing
            nodoBloqueo = xmlControlLocal.DocumentElement.SelectSingleNode("BLOQUEADO")
            nodoBloqueo.Attributes.ItemOf("valor").Value = "0"

            guardarXmlEnArchivoControlLocal(xmlControlLocal, textoCodif, pathficControl)
            LiteBloqueada = False
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Database-side counterpart of desbloquearXmlControlLocal, written with the retry loop of
    ''' guardarXmlEnArchivoControlNoLocal.
    ''' </summary>
    Friend Sub desbloquearXmlControlNoLocal(ByRef xmlControlNoLocal As System.Xml.XmlDocument, ByRef textoCodif As String, ByVal pathficControl As String)
        Log("Desbloquear XML Control no Local")
        Try
            Dim nodoBloqueo As System.Xml.XmlNode = Nothing
            nodoBloqueo = xmlControlNoLocal.DocumentElement.SelectSingleNode("BLOQUEADO")
            nodoBloqueo.Attributes.ItemOf("valor").Value = "0"

            guardarXmlEnArchivoControlNoLocal(xmlControlNoLocal, textoCodif, pathficControl)
            LiteBloqueada = False
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Decides from BLOQUEADO whether the program stays blocked: True means blocked, False means
    ''' usable. For valor 1 with both maxima under EstadoLicencia.MaxDocumentos and fewer days since
    ''' FechaAltaServicio than MaxNumeroDias, it sets desbloquear to True and returns False, leaving
    ''' the actual unblocking to the caller.
    ''' </summary>
    Friend Function controlBloqueo(ByRef xmlControl As System.Xml.XmlDocument, ByVal maxDigitalizaciones As Integer, _
                                   ByVal maxRegistros As Integer, _
                                   ByRef desbloquear As Boolean) As Boolean
        Log("Control de bloqueo")
        Try
            Dim nodoBloqueo As System.Xml.XmlNode = Nothing
            nodoBloqueo = xmlControl.DocumentElement.SelectSingleNode("BLOQUEADO")
            Dim estadoBloqueo As Integer
            ' With Option Strict Off the attribute text converts implicitly to Integer, e.g. "-1"
            ' becomes -1.
            estadoBloqueo = nodoBloqueo.Attributes.ItemOf("valor").Value
            If Not nodoBloqueo Is Nothing Then
                If estadoBloqueo = 1 Then
                    ' Whole days since the service start date; a start 40 days ago gives 40.
                    Dim numerosDias As Double = DateTime.Today.Subtract(EstadoLicencia.FechaAltaServicio).TotalDays
                    ' Example with MaxDocumentos 500 and MaxNumeroDias 30: counts of 480 and 300
                    ' after 10 days unblock; 500 digitized after 40 days shows both messages; 500
                    ' after 10 days shows only the count message; 480 after 40 days shows only the
                    ' time message.
                    If (maxDigitalizaciones < EstadoLicencia.MaxDocumentos AndAlso
                        maxRegistros < EstadoLicencia.MaxDocumentos AndAlso
                        numerosDias < EstadoLicencia.MaxNumeroDias) Then
                        desbloquear = True
                    Else
                        If (maxDigitalizaciones >= EstadoLicencia.MaxDocumentos OrElse maxRegistros >= EstadoLicencia.MaxDocumentos) AndAlso numerosDias >= EstadoLicencia.MaxNumeroDias Then
                            mostrarMensajeBloqueoPorPasarNumeroRegistros()
                            mostrarMensajeBloqueoPorPasarLimiteTiempo()
                        ElseIf maxDigitalizaciones >= EstadoLicencia.MaxDocumentos OrElse maxRegistros >= EstadoLicencia.MaxDocumentos Then
                            mostrarMensajeBloqueoPorPasarNumeroRegistros()
                        Else
                            mostrarMensajeBloqueoPorPasarLimiteTiempo()
                        End If
                        LiteBloqueada = True
                        Return True    'Bloqueado
                    End If
                ElseIf estadoBloqueo = -1 Then
                    LiteBloqueada = True
                    mostrarMensajeBloqueoPorInconsistencia()
                    Return True    'Bloqueado
                End If
            End If
            ' Any other valor, 0 included, counts as not blocked, and so does an exception below.
            Return False
        Catch ex As Exception
            Log(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds incremento digitized documents to the current year's counters in both control copies
    ''' and blocks when the total reaches EstadoLicencia.MaxDocumentos. Returns True when the
    ''' program may continue and False when it is blocked or the copies disagree on the database
    ''' path.
    ''' </summary>
    Friend Function incrementarDigitalizacionesLite(ByVal incremento As Integer, _
                                                    ByRef xmlControlLocal As XmlDocument, ByRef xmlControlBD As XmlDocument, _
                                                    pathficControlLocal As String, pathficControlBD As String) As Boolean
        Log("Incrementar contador Digitalizaciones")
        ' While the ControlLite thread is running, the files are not touched; each such call adds
        ' 1 to a pending counter, whatever incremento is, and returns True.
        If Not CUserFact.hiloControlLite Is Nothing AndAlso CUserFact.hiloControlLite.IsAlive Then
            'Si mientras se está ejecutando el thread de ControlLite se pulsa el botón de Digitalizar en vez de Terminar,
            'no se incrementan en el archivo XML de ControlLite porque aún no se ha borrado
            'En este caso se filtra el incremento de Documentos Digitalizados por Nº documentos digitalizados antes de terminar
            CUserFact.docsDigitalizadosAntesTerminarHiloControlLite = CUserFact.docsDigitalizadosAntesTerminarHiloControlLite + 1
            Return True
        Else
            ' The next call made without the thread running folds the pending count into
            ' incremento and clears it; 3 pending plus incremento 1 gives 4.
            If CUserFact.docsDigitalizadosAntesTerminarHiloControlLite > 0 Then
                incremento = incremento + CUserFact.docsDigitalizadosAntesTerminarHiloControlLite
                CUserFact.docsDigitalizadosAntesTerminarHiloControlLite = 0
            End If
            Dim nodoControlAnnoLocal As System.Xml.XmlNode = Nothing
            Dim nodoControlAnnoBD As System.Xml.XmlNode = Nothing
            Dim docsDigAnnoLocal As Integer = 0
            Dim docsDigAnnoBD As Integer = 0
            Dim bloquear As Boolean = False
            Dim rutaBaseDatosLocal As String = ""
            Dim rutaBaseDatosBD As String = ""
            Dim numAnno As Integer = DateTime.Today.Year
            Dim textoCodif As String = Nothing
            Try
                ' Only the ANNO node for the current calendar year is used; a missing node leaves
                ' its count at 0 and selects one of the three branches below.
                nodoControlAnnoLocal = xmlControlLocal.DocumentElement.SelectSingleNode("//ANNO[@num='" & numAnno & "']")
                If Not nodoControlAnnoLocal Is Nothing Then docsDigAnnoLocal = nodoControlAnnoLocal.Attributes.ItemOf("docdigitalizados").Value
                nodoControlAnnoBD = xmlControlBD.DocumentElement.SelectSingleNode("//ANNO[@num='" & numAnno & "']")
                If Not nodoControlAnnoBD Is Nothing Then docsDigAnnoBD = nodoControlAnnoBD.Attributes.ItemOf("docdigitalizados").Value

                'comprobar ruta

                Dim nodoRutaLocal As System.Xml.XmlNode
                nodoRutaLocal = xmlControlLocal.DocumentElement.SelectSingleNode("BASEDATOS")
                If Not nodoRutaLocal Is Nothing Then rutaBaseDatosLocal = nodoRutaLocal.Attributes.ItemOf("ruta").Value

                Dim nodoRutaNoLocal As System.Xml.XmlNode
                nodoRutaNoLocal = xmlControlBD.DocumentElement.SelectSingleNode("BASEDATOS")
                If Not nodoRutaNoLocal Is Nothing Then rutaBaseDatosBD = nodoRutaNoLocal.Attributes.ItemOf("ruta").Value

                ' Blocks with -1 unless the local path is non-empty, equals the database copy's
                ' path, and equals the identifier of the current Procesadas folder, so copies
                ' pointing at another database or a changed Procesadas folder count as
                ' inconsistent.
                If Not (rutaBaseDatosLocal = rutaBaseDatosBD AndAlso rutaBaseDatosLocal <> "") OrElse rutaBaseDatosLocal <> ObtenerIDFicheroOCarpeta(CUserFact.m_Configuracion.Procesadas) Then
                    'bloqueo por desigualdad de ruta de BD
                    Dim nodoBloqueo As System.Xml.XmlNode
                    nodoBloqueo = xmlControlLocal.DocumentElement.SelectSingleNode("BLOQUEADO")
                    ' With Option Strict Off the Integer -1 is stored as the text "-1".
                    nodoBloqueo.Attributes.ItemOf("valor").Value = -1
                    nodoBloqueo = xmlControlBD.DocumentElement.SelectSingleNode("BLOQUEADO")
                    nodoBloqueo.Attributes.ItemOf("valor").Value = -1
                    bloquear = True
                    LiteBloqueada = True

                    ' Both copies are saved with the -1 mark, and no counter is incremented on
                    ' this path.
                    guardarXmlEnArchivoControlLocal(xmlControlLocal, textoCodif, pathficControlLocal)
                    guardarXmlEnArchivoControlNoLocal(xmlControlBD, textoCodif, pathficControlBD)
                    mostrarMensajeBloqueoPorInconsistencia()
                    Return False
                End If
                ' Neither copy has the year yet, so the total is recounted from disk. Example: 120
                ' registered documents in Procesadas, incremento 3 and 7 TIFF files waiting in
                ' NoProcesadas give 130 digitized and 120 registered.
                If nodoControlAnnoLocal Is Nothing AndAlso nodoControlAnnoBD Is Nothing Then
                    Dim docsRegistrados As Integer = numeroDocumentosRegistradosAnno(CUserFact.m_Configuracion.Procesadas, numAnno)
                    Dim totalDocumentosDigitalizados As Integer = docsRegistrados + incremento
                    Dim totalDocumentosNoRegistrados As Long
                    Dim hayFicherosSinRegistrar As Boolean = numeroArchivosTifEnCarpeta(CUserFact.m_Configuracion.NoProcesadas, totalDocumentosNoRegistrados, True)
                    If hayFicherosSinRegistrar Then
                        totalDocumentosDigitalizados = totalDocumentosDigitalizados + totalDocumentosNoRegistrados
                    End If

                    If totalDocumentosDigitalizados >= EstadoLicencia.MaxDocumentos Then
                        bloquear = True
                    End If

                    comprobarLimiteDocumentos(totalDocumentosDigitalizados, 0)

                    Dim xmlControl As New System.Xml.XmlDocument
                    xmlControl.LoadXml(My.Resources.EsqControlLite)

                    Dim nodoAnnoEsq As System.Xml.XmlNode
                    nodoAnnoEsq = xmlControl.Item("CONTROLLITE").Item("ANNO")
                    nodoAnnoEsq.Attributes.ItemOf("num").Value = numAnno
                    nodoAnnoEsq.Attributes.ItemOf("docdigitalizados").Value = totalDocumentosDigitalizados
                    nodoAnnoEsq.Attributes.ItemOf("docregistrados").Value = docsRegistrados

                    ' ImportNode is needed because the node belongs to the template document; each
                    ' copy receives its own imported clone.
                    Dim nodoAnnoImportLocal As System.Xml.XmlNode = xmlControlLocal.ImportNode(nodoAnnoEsq, True)
                    xmlControlLocal.DocumentElement.AppendChild(nodoAnnoImportLocal)

                    Dim nodoAnnoImportNoLocal As System.Xml.XmlNode = xmlControlBD.ImportNode(nodoAnnoEsq, True)
                    xmlControlBD.DocumentElement.AppendChild(nodoAnnoImportNoLocal)

                Else

                    ' Only the local copy has the year: incremento is added to its count and the
                    ' updated node is cloned into the database copy. With Option Strict Off the
                    ' attribute text is converted to a number for the addition, so "40" plus 3 is
                    ' stored as "43".
                    If nodoControlAnnoBD Is Nothing Then

                        'Si no existe nodo año en BD siempre se inserta el de LOCAL
                        nodoControlAnnoLocal.Attributes.ItemOf("docdigitalizados").Value += incremento 'Siempre se suma el incremento
                        If nodoControlAnnoLocal.Attributes.ItemOf("docdigitalizados").Value >= EstadoLicencia.MaxDocumentos Then
                            bloquear = True
                        End If
                        comprobarLimiteDocumentos(nodoControlAnnoLocal.Attributes.ItemOf("docdigitalizados").Value, 0)
                        Dim nodoAnnoImportNoLocal As System.Xml.XmlNode = xmlControlBD.ImportNode(nodoControlAnnoLocal, True)
                        xmlControlBD.DocumentElement.AppendChild(nodoAnnoImportNoLocal)

                    ElseIf nodoControlAnnoLocal Is Nothing Then
                        'Si no existe nodo año en el de LOCAL siempre se inserta el de BD
                        nodoControlAnnoBD.Attributes.ItemOf("docdigitalizados").Value += incremento 'Añadimos el incremento al número de documentos de BD

                        ' The database copy's node, already raised by incremento on the line
                        ' above, drives the limit check and is then cloned into the local copy.
                        If nodoControlAnnoBD.Attributes.ItemOf("docdigitalizados").Value >= EstadoLicencia.MaxDocumentos Then
                            bloquear = True
                        End If
                        comprobarLimiteDocumentos(nodoControlAnnoBD.Attributes.ItemOf("docdigitalizados").Value, 0)
                        Dim nodoAnnoImportLocal As System.Xml.XmlNode = xmlControlLocal.ImportNode(nodoControlAnnoBD, True)
                        xmlControlLocal.DocumentElement.AppendChild(nodoAnnoImportLocal)
                    Else
                        'Si existe nodo año en BD y de LOCAL se inserta el de BD y LOCAL
                        Dim docsDigAnnoAcumuladoLocal As Integer = nodoControlAnnoLocal.Attributes.ItemOf("docregistrados").Value 'recuperamos los registrados antes de incrementar para LOCAL
                        Dim docsDigAnnoAcumuladoBD As Integer = nodoControlAnnoBD.Attributes.ItemOf("docregistrados").Value 'recuperamos los registrados antes de incrementar para BD

                        ' Both copies have the year: the larger digitized count plus incremento
                        ' and the larger registered count are written to both, so a copy that fell
                        ' behind catches up. Example: local 90 digitized and 80 registered,
                        ' database 95 and 78, incremento 2; both become 97 and 80.
                        Dim docsDigitalizadosMax As Integer = Math.Max(docsDigAnnoLocal, docsDigAnnoBD)
                        Dim docsRegistradosTotalMax As Integer = Math.Max(docsDigAnnoAcumuladoLocal, docsDigAnnoAcumuladoBD)

                        docsDigitalizadosMax = docsDigitalizadosMax + incremento 'Siempre se suma el incremento

                        If docsDigitalizadosMax >= EstadoLicencia.MaxDocumentos Then
                            bloquear = True
                        End If
                        comprobarLimiteDocumentos(docsDigitalizadosMax, 0)
                        nodoControlAnnoLocal.Attributes.ItemOf("docregistrados").Value = docsRegistradosTotalMax
                        nodoControlAnnoBD.Attributes.ItemOf("docregistrados").Value = docsRegistradosTotalMax
                        nodoControlAnnoLocal.Attributes.ItemOf("docdigitalizados").Value = docsDigitalizadosMax
                        nodoControlAnnoBD.Attributes.ItemOf("docdigitalizados").Value = docsDigitalizadosMax

                    End If
                End If
                ' Sets valor 1 in both copies; the counts are saved on the next two lines whether
                ' or not this runs.
                If bloquear Then
                    Dim nodoBloqueo As System.Xml.XmlNode
                    nodoBloqueo = xmlControlLocal.DocumentElement.SelectSingleNode("BLOQUEADO")
                    nodoBloqueo.Attributes.ItemOf("valor").Value = 1
                    nodoBloqueo = xmlControlBD.DocumentElement.SelectSingleNode("BLOQUEADO")
                    nodoBloqueo.Attributes.ItemOf("valor").Value = 1
                    LiteBloqueada = True
                End If

                ' The copies are written separately here, so unlike
                ' guardarXmlEnArchivoControlLocalYDeBD the xmlFicControlLite globals are not
                ' reassigned.
                guardarXmlEnArchivoControlLocal(xmlControlLocal, textoCodif, pathficControlLocal)
                guardarXmlEnArchivoControlNoLocal(xmlControlBD, textoCodif, pathficControlBD)

                'VER SI EXISTE ALGÚN REGISTRO EN BASE DE DATOS MIENTRAS EL LITE ESTABA BLOQUEADO DE UN AÑO EN EL QUE NO HAY
                'DOCUMENTOS EN XML LITE, PARA INFORMAR EN XML LITE DEL NÚMERO DE REGISTROS EN EL AÑO CUANDO ESTABA BLOQUEADO
                If CUserFact.annosConDocsRegistradosAntesTerminarHiloControlLite.Count > 0 Then
                    ' The pending years are copied and the shared list cleared before
                    ' incrementarRegistrosLite runs, so those calls loop over the copy rather than
                    ' the shared list.
                    Dim listYearsanntesCopy As New List(Of Integer)
                    For Each year As Integer In CUserFact.annosConDocsRegistradosAntesTerminarHiloControlLite
                        listYearsanntesCopy.Add(year)
                    Next
                    CUserFact.annosConDocsRegistradosAntesTerminarHiloControlLite.Clear()

                    For Each annoActual As Integer In listYearsanntesCopy
                        incrementarRegistrosLite(annoActual, xmlControlLocal, xmlControlBD, pathficControlLocal, pathficControlBD)
                    Next
                End If
                ' The limit message comes after the saves and the pending-year updates, so the
                ' files already hold valor 1 when it appears.
                If bloquear Then mostrarMensajeBloqueoPorPasarNumeroRegistros()
                Return Not bloquear
            Catch ex As Exception
                Log(ex)
                ' On an exception the result reflects bloquear as far as it had been set, and the
                ' files may not have been saved.
                Return Not bloquear
            End Try
        End If
    End Function
#End Region

End Module
