' Provides shared helpers for a desktop app: wait forms shown on their own STA threads, window
' visibility tweaks, opening help files, the license check, a per-user list of accepted
' certificates, maintenance logging, and sending documents through plugins. Each wait form is
' opened by a Comenzar method. That method starts a background thread, whose Abrir method builds
' the form and runs its message loop. The matching terminar method closes the form, and the label
' texts pass between these methods through module fields. AceptaCertificado appends a signed,
' machine-bound entry to an XML list under an exclusive lock file, and EsCertificadoAceptado later
' checks a path against that list. The EnviarDocumentoPorPlugins overloads log into the plugin
' manager, load one document with its attachments, and log out in a Finally block.
Imports GartaRia
Imports DalteRix
Imports TorneTra
Imports ObneRel
Imports System.IO
Imports System.Xml
Imports System.Reflection
Imports PririLia

Imports System.Security.Cryptography
Imports System.Threading
Imports System.Linq
Imports System.Security.Cryptography.X509Certificates
Imports PriviTix.DLLCOM

Partial Module M_Global


    ''' <summary>
    ''' Builds the marquee wait form and blocks the calling thread in Application.Run until the form
    ''' closes. textoLabel1 replaces Label1's designer text only when it is non-empty, while
    ''' textoLabel2 is always applied. On any error the exception is logged and a close is
    ''' attempted, and a second failure is ignored.
    ''' </summary>
    Private Sub AbrirMarquesina()
        Try
            Marquesina = New FrmEspera
            Marquesina.TopMost = False
            Marquesina.Label2.Text = textoLabel2

            If textoLabel1 <> "" Then
                Marquesina.Label1.Text = textoLabel1
            End If

            System.Windows.Forms.Application.Run(Marquesina)
        Catch ex As Exception
            Log(ex)
            Try
                terminarMarquesina()
            Catch ex2 As Exception
            End Try
        End Try
    End Sub

    Public Sub terminarMarquesina()
        ' Does nothing when the marquee was never created. Marquesina is not reset to Nothing
        ' here, so later checks still see the old form.
        If Marquesina IsNot Nothing Then Marquesina.cerrar()
    End Sub

    ''' <summary>
    ''' Shows the plain wait form with labeltext in Label1 and returns only after the form is on
    ''' screen or has failed. The caller waits on EsperaPlainMostrada, which AbrirEsperaPlain sets
    ''' from the Shown event or from its error handler. Any previous wait form is closed first.
    ''' Label2 gets textoLabel2, which terminarEsperaPlain resets to empty.
    ''' </summary>
    Public Function ComenzarEsperaPlain(Optional ByVal labeltext As String = "Cargando contenido...") As Boolean
        ' Antes de empezar alguna espera nos hacemos esperar 100 mili segundos
        Thread.Sleep(100)

        If EsperaPlain IsNot Nothing Then terminarEsperaPlain()

        textoLabel1 = labeltext
        Dim Espera As New Thread(New ThreadStart(AddressOf AbrirEsperaPlain))
        ' The thread is background so it cannot keep the process alive. It is STA because WinForms
        ' forms need a single-threaded apartment.
        Espera.IsBackground = True
        Espera.SetApartmentState(ApartmentState.STA)
        ' Reset comes before Start so that a Set left over from an earlier wait cannot release
        ' WaitOne before this form appears.
        EsperaPlainMostrada.Reset()
        Espera.Start()
        EsperaPlainMostrada.WaitOne()
        Return True
    End Function

    ''' <summary>
    ''' Same flow as the other overload, but sets both labels: text goes to Label2 and text1 to
    ''' Label1, where an empty text1 leaves Label1's designer text.
    ''' </summary>
    Public Function ComenzarEsperaPlain(ByVal text As String, Optional ByVal text1 As String = "") As Boolean
        ' Antes de empezar alguna espera nos hacemos esperar 100 mili segundos
        Thread.Sleep(100)

        If EsperaPlain IsNot Nothing Then terminarEsperaPlain()

        M_Global.textoLabel2 = text
        M_Global.textoLabel1 = text1
        Dim Espera As New Thread(New ThreadStart(AddressOf AbrirEsperaPlain))
        Espera.IsBackground = True
        Espera.SetApartmentState(ApartmentState.STA)
        EsperaPlainMostrada.Reset()
        Espera.Start()
        EsperaPlainMostrada.WaitOne()
        Return True
    End Function

    ''' <summary>
    ''' Runs on the thread started by ComenzarEsperaPlain. ShowDialog blocks this thread with its
    ''' own message loop until the form closes.
    ''' </summary>
    Public Sub AbrirEsperaPlain()
        Try
            EsperaPlain = New FrmEsperaPlain
            EsperaPlain.TopMost = False
            EsperaPlain.StartPosition = FormStartPosition.CenterParent

            EsperaPlain.Label2.Text = textoLabel2

            If textoLabel1 <> "" Then
                EsperaPlain.Label1.Text = textoLabel1
            End If

            ' The handler is attached before ShowDialog, so the waiting caller is released only
            ' once the form is actually shown, not when it is merely created.
            AddHandler EsperaPlain.Shown, Sub(sender As Object, e As System.EventArgs) EsperaPlainMostrada.Set()
            EsperaPlain.ShowDialog()
        Catch ex As Exception
            ' Set comes first, so a caller blocked in WaitOne is released even when the form could
            ' not be built or shown.
            EsperaPlainMostrada.Set()
            Log(ex)
            Try
                terminarEsperaPlain()
            Catch ex2 As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Forwards new text to the open wait form. Any exception from changeLabel is swallowed.
    ''' </summary>
    Public Sub cambiarTextoEsperaPlain(texto As String)
        If EsperaPlain IsNot Nothing Then
            Try
                EsperaPlain.changeLabel(texto)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Sub terminarEsperaPlain()
        'Esta variable hay que ponerla a string.empty para que tengan 
        'referenciado null en el proximo uso y pongan un valor por defecto
        'CAMBIAR LOS VALORES DEL LABEL1 al cerrar sino se imprimenn entradas en la cola del txt
        If EsperaPlain IsNot Nothing Then
            textoLabel1 = String.Empty
            textoLabel2 = String.Empty
            ' EsperaPlain stays assigned after cerrar, so the next ComenzarEsperaPlain calls this
            ' method again on the old form.
            EsperaPlain.cerrar()
        End If
    End Sub

    ''' <summary>
    ''' Opens the CSV export wait form on its own background STA thread and returns without waiting
    ''' for it to appear, unlike ComenzarEsperaPlain. An earlier instance is closed first.
    ''' </summary>
    Public Function ComenzarMarquesinaExportarCSV() As Boolean
        If MarquesinaExportarCSV IsNot Nothing Then terminarMarquesinaExportarCSV()

        Dim Espera As New Thread(New ThreadStart(AddressOf AbrirMarquesinaExportarCSV))
        Espera.IsBackground = True
        Espera.SetApartmentState(ApartmentState.STA)
        Espera.Start()
    End Function

    Private Sub AbrirMarquesinaExportarCSV()
        MarquesinaExportarCSV = New FrmEsperaExportarCSV()
        MarquesinaExportarCSV.TopMost = False
        ' Application.Run gives this form a message loop on the new thread that lasts until the
        ' form closes.
        System.Windows.Forms.Application.Run(MarquesinaExportarCSV)
    End Sub

    Public Sub terminarMarquesinaExportarCSV()
        If MarquesinaExportarCSV IsNot Nothing Then MarquesinaExportarCSV.cerrar()
    End Sub


    ''' <summary>
    ''' Calls SetWindowPos with HWND_TOPMOST (-1) and the flags NOSIZE, NOMOVE, NOACTIVATE and
    ''' SHOWWINDOW, which combine to &amp;H53. The window is raised above non-topmost windows and
    ''' shown without taking focus or changing its size or position. The zero coordinates are
    ''' ignored because of NOMOVE and NOSIZE, and any exception is discarded.
    ''' </summary>
    Public Sub ShowWindowTopMost(ByVal handle As IntPtr)
        Dim HWND_TOPMOST As New IntPtr(-1)
        Dim SWP_SHOWWINDOW As UInteger = &H40
        Dim SWP_NOACTIVATE As UInteger = &H10
        Dim SWP_NOMOVE As UInteger = &H2
        Dim SWP_NOSIZE As UInteger = &H1
        Try
            SetWindowPos(handle, HWND_TOPMOST, 0, 0, 0, 0,
            SWP_NOSIZE Or SWP_NOMOVE Or SWP_NOACTIVATE Or SWP_SHOWWINDOW)
        Catch ex As Exception
            'le oculto el error
        End Try

    End Sub

    ''' <summary>
    ''' Showing is skipped when the control is already visible. Reading control.Handle creates the
    ''' handle if needed, so the topmost, no-activate placement happens before Show. Hiding just
    ''' clears Visible, and errors are swallowed in both directions.
    ''' </summary>
    Public Sub SetVisibleNoActivate(ByVal control As Control, ByVal visible As Boolean)
        Try
            If visible Then
                If control.Visible Then
                    Return
                End If
                ShowWindowTopMost(control.Handle)
                control.Show()
            Else
                control.Visible = False
            End If
        Catch ex As Exception
            'le oculto el error
        End Try


    End Sub

    Public Sub MostrarAyuda(ByVal Documento As String)
        Try
            Dim RutaDigifact As String
            RutaDigifact = PathDigiFactIn()
            Dim archivo As String
            ' Documento is relative to the PathDigiFactIn folder, and forward slashes become
            ' backslashes, so "docs/manual.pdf" becomes "<folder>\docs\manual.pdf". A missing file
            ' only raises a warning.
            archivo = Path.Combine(RutaDigifact, Documento).Replace("/", "\")
            If File.Exists(archivo) = False Then
                Advertencia("No existe el archivo de Ayuda")
                Exit Sub
            End If

            Dim prsManual As New Process
            With prsManual
                .StartInfo.WindowStyle = ProcessWindowStyle.Normal
                ' The path is wrapped in quotes so that spaces in the folder or file name stay one
                ' file name. The help file itself is given as the process to start.
                .StartInfo.FileName = ("""" + Path.Combine(RutaDigifact, Documento) + """").Replace("/", "\")
                .Start()
            End With
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub


    ''' <summary>
    ''' The first call sets the modality, reads it back through LectorDeModalidad, builds
    ''' ControlLicencia for it and requests permission to run. The answer is whatever
    ''' EstadoLicencia.PermisoEjecutar holds afterwards. Once EstadoLicencia.YaComprobado is true,
    ''' calls return the stored permission without redoing the check.
    ''' </summary>
    Public Function LicenciaCorrecta() As Boolean


        If EstadoLicencia.YaComprobado Then
            Return EstadoLicencia.PermisoEjecutar
        End If

        establecerModalidad()
        Dim modalidad = New LectorDeModalidad().ObtenerModalidad()
        ControlLicencia = New ControlLicencias(CType(modalidad, EnumModalidad))
        ControlLicencia.SolicitudEjecucion()
        Return EstadoLicencia.PermisoEjecutar
    End Function


    ''' <summary>
    ''' Records rutaCertificado as accepted and returns True only when the new signed entry verifies
    ''' and is saved. First it checks that the configured certificate opens and exposes an RSA
    ''' private key. When rutaCertificado exists it loads from a file, asking for a password if
    ''' CntCrr is not valid; otherwise it searches the certificate store by serial number. Every
    ''' failure returns False, some with a message in CUserFact.MensajesError.
    ''' </summary>
    Public Function AceptaCertificado(rutaCertificado As String) As Boolean

        Dim flagFS As FileStream
        Try
            Dim oCertificado As X509Certificate2
            Dim key As System.Security.Cryptography.RSA

            'Esta comprobacion es necesaria puesto que podria darse el caso de que 
            'no existieran certificados

            If File.Exists(rutaCertificado) Then

                ' The stored password CntCrr is reused when valid. Otherwise the user is asked
                ' once, and an invalid answer or a cancel ends with False and a message.
                If Not contraseñaValida(CntCrr) Then
                    Dim FrmPassword As New FrmIntroPassword
                    If FrmPassword.ShowDialog() = DialogResult.OK Then
                        CntCrr = FrmPassword.TextBox1.Text
                        'Si no es valida mensaje de error y return false
                        If Not contraseñaValida(CntCrr) Then
                            DLLCOM.CUserFact.MensajesError = "La contraseña introducida no es válida"
                            Return False
                        End If
                    Else
                        DLLCOM.CUserFact.MensajesError = "Acción cancelada por el usuario"
                        Return False
                    End If
                End If

                Try
                    ' An empty password loads the certificate without one. If the file needs a
                    ' password, the constructor throws and the method returns False.
                    If String.IsNullOrEmpty(CntCrr) Then
                        oCertificado = New X509Certificate2(DLLCOM.CUserFact.m_Configuracion.Certificado)
                    Else
                        oCertificado = New X509Certificate2(DLLCOM.CUserFact.m_Configuracion.Certificado, CntCrr)
                    End If
                Catch ex As Exception
                    Log(ex)
                    Return False
                End Try

            Else
                Dim store As X509Store = Nothing
                Try

                    ' X509Store() with no arguments opens the current user's personal store. The
                    ' Find uses validOnly False, so expired or untrusted certificates still match
                    ' the serial number. No match leaves oCertificado as Nothing, so the
                    ' PrivateKey read below throws and the method returns False.
                    store = New X509Store()
                    store.Open(OpenFlags.ReadOnly)
                    Dim col As X509Certificate2Collection = store.Certificates.Find(X509FindType.FindBySerialNumber, DLLCOM.CUserFact.m_Configuracion.Certificado, False)
                    If col.Count > 0 Then
                        oCertificado = col(0)
                    End If

                Catch ex As Exception
                    Return False
                Finally
                    store.Close()
                End Try
            End If


            ' Only a test: the key is read here to prove it exists, is RSA and can be accessed.
            ' Any failure returns False before the lock is taken.
            key = CType(oCertificado.PrivateKey, RSA)
        Catch ex As Exception
            Return False
        End Try



        '1.1. Chequear que no haya otro proceso bloqueando el sistema de archivos
        Dim bFileError As Boolean
        Do
            Try
                ' This exclusive file acts as a lock between processes. Opening with
                ' FileShare.None makes a second opener get an IOException, and that case is
                ' retried at once with no delay. A missing folder or any other error aborts. The lock is taken before
                ' CertAceptados.xml is read, so two writers cannot each load the list and then
                ' overwrite the other's new entry.
                flagFS = File.Open(Path.Combine(DirectorioConfiguracionUsuario, C_Flag_CertAceptados), FileMode.Create, FileAccess.ReadWrite, FileShare.None)
                bFileError = False

            Catch ex As DirectoryNotFoundException
                DLLCOM.CUserFact.MensajesError = ex.Message
                Return False

            Catch ex As IOException
                bFileError = True

            Catch ex As Exception
                DLLCOM.CUserFact.MensajesError = ex.Message
                Return False
            End Try
        Loop While bFileError

        Try

            'At this point, we can be sure that the file is not being accessed by another process.
            Dim fichero As String = ""
            ' From here on the lock file is held, so the list can be read, extended and saved
            ' without another process interleaving.
            fichero = Path.Combine(DirectorioConfiguracionUsuario, C_CertAceptados)

            Dim sCode As String
            Dim oXDoc As New XmlDocument
            Dim iNumCert As Integer
            Const NUM_CERT_MAX As Double = 45

            If File.Exists(fichero) Then
                'Load current cert list.
                'Add new entry to xml
                oXDoc.Load(fichero)
                ' Each accepted entry adds two children to the root, the CERTIFICADO element and
                ' its signature. When the root holds only such pairs, Count / 2 is the number of
                ' earlier entries, wrapped into 0..44. VB's / is floating-point division, so a
                ' count of 7 gives 3.5, which the Integer assignment rounds to 4.
                iNumCert = ((oXDoc.DocumentElement.ChildNodes.Count / 2) Mod NUM_CERT_MAX) 'elements.
            Else
                ' A new list starts from the modLogs resource text.
                oXDoc.LoadXml(My.Resources.modLogs)
            End If


            ' Builds a CERTIFICADO element with RUTA, USUARIO and FECHA children plus Id and Code
            ' attributes. USUARIO is filled later with the signing certificate's subject.
            Dim oNodo As XmlNode = oXDoc.CreateElement("CERTIFICADO")

            oNodo.AppendChild(oXDoc.CreateElement("RUTA"))
            oNodo.AppendChild(oXDoc.CreateElement("USUARIO"))
            oNodo.AppendChild(oXDoc.CreateElement("FECHA"))
            oNodo.Item("RUTA").InnerText = rutaCertificado
            ' FECHA carries the UTC offset (zzz), and its hour and minute are not zero-padded. Id
            ' is a padded timestamp to the millisecond and is the reference the signature and
            ' VerificarXML use to find this element.
            oNodo.Item("FECHA").InnerText = Format(Now, "yyyy-MM-ddTH:m:ss.fffzzz") ' v2 Zona horaria.
            Dim Id As String = Format(Now, "yyyyMMddTHHmmssfff")

            oNodo.Attributes.Append(oXDoc.CreateAttribute("Id"))
            oNodo.Attributes("Id").Value = Id

            ' Code binds the entry to this computer. The iNumCert-th line of the datafile
            ' resource, followed by the computer name and full OS name, is hashed with SHA1.
            ' EsCertificadoAceptado recomputes this value for the i-th entry, so a list moved to a
            ' computer with another name or OS carries Codes that do not match there.
            sCode = My.Resources.datafile.Split(vbCrLf)(iNumCert)
            sCode = sCode & My.Computer.Name & My.Computer.Info.OSFullName
            sCode = GartaRia.CalcularValoresHash.HashString_Str(sCode, GartaRia.CalcularValoresHash.Algorithm.SHA1)

            oNodo.Attributes.Append(oXDoc.CreateAttribute("Code"))
            oNodo.Attributes("Code").Value = sCode


            oXDoc.DocumentElement.AppendChild(oNodo)

            Dim oCert As X509Certificate2
            Dim key As System.Security.Cryptography.RSA
            Try
                ' The signing certificate comes from a separate lookup through Certificado(), and
                ' Nothing from it ends with False.
                oCert = Certificado() 'YA SALDRÁN LOS CHORIZOS QUE FIRMAN SIN EL.
                If oCert Is Nothing Then Return False
            Catch ex As Exception
                DLLCOM.CUserFact.MensajesError = ex.Message
                Return False
            End Try


            Try
                key = CType(oCert.PrivateKey, RSA)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                Return False
            End Try

            oNodo("USUARIO").InnerText = oCert.Subject
            Try
                ' FirmarXML signs the element whose Id is Id. ImportNode makes the returned
                ' signature belong to oXDoc before it is appended to the root beside the entry.
                ' The list is saved only if VerificarXML accepts the result; otherwise nothing is
                ' written and the method ends with False.
                Dim xNodoFirma As XmlNode = FirmarXML(oXDoc, key, oCert, Id, True)
                oXDoc.DocumentElement.AppendChild(oXDoc.ImportNode(xNodoFirma, True))
                If VerificarXML(oXDoc, Id, key) Then
                    oXDoc.Save(fichero)
                    Return True
                Else
                    Log("------------------------------------------------")
                    Log("No se ha podido verificar la firma ")
                    Log("------------------------------------------------")
                End If
            Catch ex As Exception
                Log(ex)
                DLLCOM.CUserFact.MensajesError = ex.Message
                Return False
            End Try

        Catch ex As Exception
            Log(ex)
            DLLCOM.CUserFact.MensajesError = ex.Message
            Return False
        Finally
            ' Runs on every path after the lock is taken, including the early Returns. It closes
            ' the lock stream and deletes the flag file, and a failed delete is ignored.
            flagFS.Close()
            'Clean tmpfiles again.
            Try
                File.Delete(Path.Combine(DirectorioConfiguracionUsuario, C_Flag_CertAceptados))
            Catch

            End Try
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Returns True when some CERTIFICADO entry in the accepted list passes the checks below. A
    ''' missing list file or any error returns False.
    ''' </summary>
    Public Function EsCertificadoAceptado(rutaCertificado As String) As Boolean
        Try
            Dim fichero As String = ""
            fichero = Path.Combine(DirectorioConfiguracionUsuario, C_CertAceptados)
            If Not File.Exists(fichero) Then
                Return False
            End If
            Dim oXDoc As New XmlDocument
            oXDoc.Load(fichero)

            Try
                ' Only CERTIFICADO children are selected, so signature nodes are skipped. i
                ' therefore counts entries in document order, and i Mod 45 mirrors the
                ' NUM_CERT_MAX wrap used when the entry was written. VerificarXML is given no key
                ' here.
                Dim xNl As XmlNodeList = oXDoc.DocumentElement.SelectNodes("CERTIFICADO")
                Dim i As Integer
                For Each xNodo As XmlNode In xNl
                    ' Paths are trimmed and compared case-insensitively, so "C:\A.pfx " and
                    ' "c:\a.pfx" count as the same accepted certificate. An entry without a RUTA
                    ' child throws, and the method returns False. The entry counts only when its
                    ' Code is the one AceptaCertificado gives the i-th entry on this computer and
                    ' its signature verifies; an entry without Code or signature throws as well.
                    If xNodo("RUTA").InnerText.Trim().ToLower = rutaCertificado.Trim().ToLower AndAlso
                        xNodo.Attributes("Code").Value = GartaRia.CalcularValoresHash.HashString_Str(My.Resources.datafile.Split(vbCrLf)(i Mod 45) & My.Computer.Name & My.Computer.Info.OSFullName, GartaRia.CalcularValoresHash.Algorithm.SHA1) AndAlso
                        VerificarXML(oXDoc, xNodo.Attributes("Id").Value, Nothing) Then
                        Return True
                    End If
                    i += 1
                Next
            Catch ex As Exception
                Log(ex)
                Return False
            End Try

        Catch ex As Exception
            Log(ex)
            DLLCOM.CUserFact.MensajesError = ex.Message
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Writes one maintenance-log entry and returns the function record used for it. The first call
    ''' creates RegMantenimiento from the maintenance configuration file and opens the log with the
    ''' executable's file name; later calls continue that log. Each step is traced through
    ''' QuararelLog.LogServidor, and any error is logged and yields Nothing.
    ''' </summary>
    Public Function Registrar(ByVal NombreClase As String, _
                            ByVal NombreFuncion As String, _
                            ByVal ParametrosFuncion As DalteRix.ColParametros, _
                            ByVal NotasFuncion As String, _
                            ByVal Nivel As Integer, _
                            ByVal Descripcion As String, _
                            ByVal TipoEvento As Integer, _
                            Optional ByVal Linea As Integer = 0) As DalteRix.CRegFuncion

        Dim RegFuncion As DalteRix.CRegFuncion


        Try
            If RegMantenimiento Is Nothing Then

                QuararelLog.LogServidor("Iniciar Log")

                Dim sFichero As String = ObtenerArchivoConfiguraciontMantenimiento()
                QuararelLog.LogServidor($"ConfiguracionMantenimiento => {sFichero}")

                Dim mConfiguracion As New DalteRix.CConfiguracion(sFichero)


                QuararelLog.LogServidor("Crear configuracion")


                RegMantenimiento = New CSystemLog(mConfiguracion)

                QuararelLog.LogServidor(Application.ExecutablePath)

                RegFuncion = RegMantenimiento.IniciarLog(System.IO.Path.GetFileName(Application.ExecutablePath), _
                                                            "PriviTix", _
                                                            NombreClase, _
                                                            NombreFuncion, _
                                                            ParametrosFuncion, _
                                                            NotasFuncion)

            Else
                QuararelLog.LogServidor("Continuar Log")

                RegFuncion = RegMantenimiento.ContinuarLog("PriviTix", _
                                                            NombreClase, _
                                                            NombreFuncion, _
                                                            ParametrosFuncion, _
                                                            NotasFuncion)
            End If

            QuararelLog.LogServidor("Escribir Registro")

            RegFuncion.Escribir(Nivel, Descripcion, TipoEvento, Linea)
            Return RegFuncion

        Catch ex As Exception
            Log(ex)

            QuararelLog.LogServidor(ex.ToString())

        Finally

        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Shorthand for the full Registrar with parameters and notes passed as Nothing. The full
    ''' overload already catches its own errors, so this Catch only guards the call itself.
    ''' </summary>
    Public Function Registrar(ByVal NombreClase As String, _
                            ByVal NombreFuncion As String, _
                            ByVal Nivel As Integer, _
                            ByVal Descripcion As String, _
                            ByVal TipoEvento As Integer, _
                            ByVal Linea As Integer) As DalteRix.CRegFuncion

        Dim RegFuncion As DalteRix.CRegFuncion

        Try
            RegFuncion = Registrar(NombreClase, NombreFuncion, Nothing, Nothing, Nivel, Descripcion, TipoEvento, Linea)
            Return RegFuncion
        Catch ex As Exception
            Log(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies the array into a new ColParametros in the same order. An empty array returns Nothing,
    ''' and a Nothing array throws when Length is read.
    ''' </summary>
    Public Function Parametros(ByVal ArrParametros() As DalteRix.CParametro) _
                        As ColParametros

        If ArrParametros.Length > 0 Then

            Dim lstParam As New ColParametros

            For Each Param As CParametro In ArrParametros
                lstParam.Add(Param)
            Next
            Return lstParam
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Probes for the PDF ActiveX control by creating it late-bound from the ProgID "AcroPDF.PDF.1"
    ''' and calling GetVersions. If either step fails, the error text is set, shown through
    ''' MostrarErrores, and False is returned.
    ''' </summary>
    Public Function TieneAdobePdf() As Boolean
        Dim pdf As AcroPDFLib.AcroPDF

        Try
            pdf = CreateObject("AcroPDF.PDF.1")
            Dim aux As Object = pdf.GetVersions
        Catch ex As Exception
            CUserFact.MensajesError = "No se tiene instalado Adobe Reader" & vbNewLine & vbNewLine &
                "Para poder utilizar esta funcionalidad de DigiFactIn es necesario la instalación de Adobe Reader" & vbNewLine & vbNewLine &
                "Se ruega que se descargue e instale Adobe Reader desde su página oficial http://get.adobe.com/es/reader/"
            MostrarErrores()
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Throttles error-date display: the first call clears bMostrarFechaError and starts a
    ''' background thread that sets it again after 3000 ms. Calls made during those 3 seconds see
    ''' False and start no extra thread.
    ''' </summary>
    Public Sub CambiarPosibilidadMostrar()
        If (bMostrarFechaError) Then
            bMostrarFechaError = False
            Dim t As Thread = New Thread(New ThreadStart(AddressOf CambioAMostrar))
            t.IsBackground = True
            t.Start()
        End If
    End Sub

    Public Sub CambioAMostrar()
        Thread.Sleep(3000)
        bMostrarFechaError = True
    End Sub

    ''' <summary>
    ''' Saves the invoice XML next to the document, logs in with the company NIF (through the given
    ''' connectors when there are any), and loads the document with its attachments. Any exception
    ''' is logged and returns False.
    ''' </summary>
    Public Function EnviarDocumentoPorPlugins(ByVal Factura As CFactura, ByVal Conectores As Object) As Boolean
        Try
            Dim xDoc As New XmlDocument
            xDoc.LoadXml(Factura.FacturaXML)
            ' The copy is named RutaDocumento plus ".xml", so "C:\f\A1" gives "C:\f\A1.xml". That
            ' path becomes the DatosFactura attachment.
            xDoc.Save(Factura.RutaDocumento & ".xml")

            'Username del userfact = nif de la empresa
            If Conectores Is Nothing Then
                DLLCOM.CUserFact.oGestorPlugins.LoginUsuario(Factura.CuentaExplotacion.NIF)
            Else
                DLLCOM.CUserFact.oGestorPlugins.LoginUsuario(Conectores, Factura.CuentaExplotacion.NIF)
            End If

            Dim ColAdj As New ColItem, ItemAdj As New CItem
            ItemAdj.Texto = "DatosFactura"
            ItemAdj.Valor = Factura.RutaDocumento & ".xml"
            ColAdj.Add(ItemAdj)

            ' The FacturaE and CSV attachments are only paths in the configured export folders,
            ' named <company NIF>-<supplier NIF>-<number> after adaptStrANombreFichero. This
            ' method does not create those files.
            If (CUserFact.m_Configuracion.ExportarFacturaE = 1) Then
                Dim strRutaFacturaE As String = Path.Combine(CUserFact.m_Configuracion.RutaExportacionFacturaE,
                                                             M_Arrays.adaptStrANombreFichero(Factura.CuentaExplotacion.NIF & "-" & Factura.Proveedor.NIF & "-" & Factura.NumeroFactura & ".xml"))
                Dim ItemAdj2 As New CItem
                ItemAdj2.Texto = "FacturaE"
                ItemAdj2.Valor = strRutaFacturaE
                ColAdj.Add(ItemAdj2)
            End If

            If (CUserFact.m_Configuracion.ExportarCSV = 1) Then
                Dim strRutaCSV As String = Path.Combine(CUserFact.m_Configuracion.RutaExportacionCSV,
                                                             M_Arrays.adaptStrANombreFichero(Factura.CuentaExplotacion.NIF & "-" & Factura.Proveedor.NIF & "-" & Factura.NumeroFactura & ".csv"))
                Dim ItemAdj3 As New CItem
                ItemAdj3.Texto = "CSV"
                ItemAdj3.Valor = strRutaCSV
                ColAdj.Add(ItemAdj3)
            End If

            Try
                ' The Finally block runs LogOut even when CargarDocumento throws, and that
                ' exception still reaches the outer Catch and returns False.
                DLLCOM.CUserFact.oGestorPlugins.CargarDocumento(Factura.RutaDocumento, ColAdj)
            Finally
                DLLCOM.CUserFact.oGestorPlugins.LogOut()
            End Try

        Catch ex As Exception
            Log(ex.ToString())
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Sends a settlement period: logs in with the period's CuentaExplotacion, builds the period's
    ''' FacturaE through CreacionPeriodoFacturaE, and attaches it as "Periodo-" &amp; Fecha &amp;
    ''' CuentaExplotacion &amp; ".xml" in Periodo.Directorio.
    ''' </summary>
    Public Function EnviarDocumentoPorPlugins(ByVal Periodo As CPeriodoLiquidacion, ByVal Conectores As Object) As Boolean
        Dim auxRutaDoc As String
        Try
            'Username del userfact = nif de la empresa
            If Conectores Is Nothing Then
                DLLCOM.CUserFact.oGestorPlugins.LoginUsuario(Periodo.CuentaExplotacion)
            Else
                DLLCOM.CUserFact.oGestorPlugins.LoginUsuario(Conectores, Periodo.CuentaExplotacion)
            End If

            ' auxRutaDoc is assigned only through this call, and its value after the call is the
            ' document passed to CargarDocumento.
            Periodo.RutaDocumentoFirmado(auxRutaDoc)

            Dim coladjun As New ColItem, AdjunItem As CItem
            CreacionPeriodoFacturaE(Periodo)
            AdjunItem = New CItem
            AdjunItem.Texto = "FacturaE"
            AdjunItem.Valor = Path.Combine(Periodo.Directorio, "Periodo-" & Periodo.Fecha & Periodo.CuentaExplotacion & ".xml")
            coladjun.Add(AdjunItem)


            Try
                DLLCOM.CUserFact.oGestorPlugins.CargarDocumento(auxRutaDoc, coladjun)
            Finally
                DLLCOM.CUserFact.oGestorPlugins.LogOut()
            End Try


        Catch ex As Exception
            Log(ex.ToString())
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Looks through the associated connectors for a plugin assembly with the expected name. Only
    ''' when one is found does it log in and send pathInd_TF with a DeleteDocument item.
    ''' </summary>
    Public Function EnviarDocumentoPorPlugins(ByVal pathInd_TF As String, ByVal CuentaExplotacion As CCuentaExplotacion) As Boolean
        Try

            Dim ColAdj As New ColItem, ItemAdj As New CItem

            'Debemos ver si esta Firdoc asociado
            DLLCOM.CUserFact.oGestorPlugins.ConectoresAsociados(ColAdj)

            Dim blnExisteFirdoc As Boolean = False
            For Each ItemAdj In ColAdj
                Dim PathPlugin As String
                PathPlugin = ItemAdj.Valor.Ruta().ToString()
                ' GetAssemblyName reads the name from the file's metadata. A path that is not a
                ' .NET assembly throws, and the method returns False.
                Dim objAssemblyName As AssemblyName = AssemblyName.GetAssemblyName(PathPlugin)

                If objAssemblyName.Name.ToUpper = "NTNTHEREFOREPLUGIN" Then
                    blnExisteFirdoc = True
                    Exit For
                End If
            Next

            If blnExisteFirdoc Then
                If ColAdj Is Nothing Then
                    'Username del userfact = nif de la empresa
                    DLLCOM.CUserFact.oGestorPlugins.LoginUsuario(CuentaExplotacion.NIF)
                Else
                    DLLCOM.CUserFact.oGestorPlugins.LoginUsuario(ColAdj, CuentaExplotacion.NIF)
                End If

                Dim ColAdj2 As New ColItem
                ItemAdj = New CItem
                ' The only item sent is named DeleteDocument and carries no Valor.
                ItemAdj.Texto = "DeleteDocument"
                ColAdj2.Add(ItemAdj)
                Try
                    Dim pResult = DLLCOM.CUserFact.oGestorPlugins.CargarDocumento(pathInd_TF, ColAdj2)
                Finally
                    '    SI SE PIDE MARCAR COMO PROCESADO COMO PROPIEDADES, SE CREAN EN CItem.Valor del item texto "Mark As Processed" el valor expresado, si no quiere marcar como procesado valor = "0",
                    '                 si quiere marcar como procesado valor = "1". Si no lo necesita que no se meta en la propiedades del item VALOR. Otro item podria ser Delete Document.
                    DLLCOM.CUserFact.oGestorPlugins.LogOut()
                End Try
                ' True only after the request was sent. Without a matching plugin no login occurs,
                ' and the function reaches End Function with its default False.
                Return True
            End If
        Catch ex As Exception
            Log(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' General form: logs in as CodUsuario, passes Doc and the caller's ColAdj to CargarDocumento
    ''' unchanged, and always logs out. Any exception returns False.
    ''' </summary>
    Public Function EnviarDocumentoPorPlugins(ByVal CodUsuario As String, ByVal Doc As String, ByVal ColAdj As Object, ByVal Conectores As Object) As Boolean
        Try
            If Conectores Is Nothing Then
                DLLCOM.CUserFact.oGestorPlugins.LoginUsuario(CodUsuario)
            Else
                DLLCOM.CUserFact.oGestorPlugins.LoginUsuario(Conectores, CodUsuario)
            End If

            Try
                DLLCOM.CUserFact.oGestorPlugins.CargarDocumento(Doc, ColAdj)
                'NO SE LE PASA NINGUN TIPO DE DOCUMENTO A ENVIAR
            Finally
                DLLCOM.CUserFact.oGestorPlugins.LogOut()
            End Try


        Catch ex As Exception
            Log(ex.ToString())
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Counts every CIERRE element at any depth of PeriodoCerrado.xml in the period's folder. A
    ''' missing or malformed file throws to the caller, since nothing here catches it.
    ''' </summary>
    Public Function NumeroCierres(periodo As CPeriodoLiquidacion) As Integer

        Dim oXDoc As New XmlDocument
        oXDoc.Load(Path.Combine(periodo.Directorio, "PeriodoCerrado.xml"))

        Dim oDoc As XmlElement

        oDoc = oXDoc.DocumentElement
        Dim nodeCollection As XmlNodeList = oDoc.SelectNodes("//CIERRE")

        Return nodeCollection.Count

    End Function

End Module
