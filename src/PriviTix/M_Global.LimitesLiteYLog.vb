' Keeps the per-year document counts of a limited licence and decides whether the program must be
' blocked. The save routines count documents in the database, then merge those counts with one or
' two stored control documents, keeping the larger figure for each year. They write the result to
' the local and database control files and set LiteBloqueada, inconsistency first. The merge also
' raises warning dialogs when a year nears MaxDocumentos, and a separate check warns as the
' licence period runs out. The module also holds the licence mode read from the registry, id
' counters, a unique XML-name builder for data types, and a size-rotated log file.
Imports PriviTix.DLLCOM

Partial Module M_Global



    ''' <summary>
    ''' Builds a new control document from the EsqControlLite template out of xmlControl (stored
    ''' figures) and xmlCuenta (freshly counted figures). For a year present in both, each counter
    ''' takes the larger value, so a stored figure never goes down. A year in only one input is
    ''' copied unchanged. bloquearPorNumRegistros is only ever set to True here, never reset. On any
    ''' exception the error is logged and the partly built document is returned.
    ''' </summary>
    Friend Function maxDocsRegistDigitPorAnnoControlCuentaLite(ByVal xmlControl As Xml.XmlDocument,
                                                               ByVal xmlCuenta As Xml.XmlDocument,
                                                               ByRef bloquearPorNumRegistros As Boolean,
                                                               ByRef bloquearPorInconsistencia As Boolean,
                                                               ByVal rutaBD As String) As Xml.XmlDocument
        Log("Max Documentos Registrados y Digitalizados por año")
        Dim xmlFicControlLite As New Xml.XmlDocument
        Try
            ' The template must hold BLOQUEADO, ANNO, BASEDATOS and USUARIO under its root, since
            ' each is looked up below without a null check.
            xmlFicControlLite.LoadXml(My.Resources.EsqControlLite)

            Dim controlAux As Xml.XmlNode = xmlControl.DocumentElement.SelectSingleNode("BLOQUEADO")
            Dim BloQueActivado As Xml.XmlNode = xmlFicControlLite.DocumentElement.SelectSingleNode("BLOQUEADO")
            ' Carries the previous block state forward; the final step below can only overwrite
            ' it, not reset it to 0.
            BloQueActivado.Attributes("valor").Value = controlAux.Attributes("valor").Value


            ' The template's ANNO node is cloned as a prototype and then removed, so the output
            ' holds only ANNO entries built from the two inputs.
            Dim nodoAnno As Xml.XmlNode = xmlFicControlLite("CONTROLLITE")("ANNO").Clone()
            xmlFicControlLite.DocumentElement.RemoveChild(xmlFicControlLite.DocumentElement("ANNO"))

            Dim anno, regNodoAnno As String
            Dim numDigitalizados, numRegistrados, numRegAux, numDigitAux As Integer

            Dim listaAnnos As Xml.XmlNodeList
            Dim annoEncontrado As Xml.XmlNode
            Dim nodoAnnoAux As Xml.XmlNode


            listaAnnos = xmlControl.DocumentElement.SelectNodes("ANNO")
            For Each hijo As Xml.XmlNode In listaAnnos
                anno = hijo.Attributes("num").Value
                ' The attribute strings are converted implicitly to Integer; a non-numeric value
                ' throws and ends in the Catch, which returns the partial document.
                numDigitalizados = hijo.Attributes("docdigitalizados").Value
                numRegistrados = hijo.Attributes("docregistrados").Value

                annoEncontrado = Nothing
                ' The '//' path searches the whole xmlCuenta document for the year, not only the
                ' root's direct children.
                annoEncontrado = xmlCuenta.DocumentElement.SelectSingleNode("//ANNO[@num='" & anno & "']")

                If Not annoEncontrado Is Nothing Then
                    numRegAux = annoEncontrado.Attributes("docregistrados").Value
                    numDigitAux = annoEncontrado.Attributes("docdigitalizados").Value


                    nodoAnnoAux = nodoAnno.Clone
                    nodoAnnoAux.Attributes("num").Value = anno

                    ' Example: stored docdigitalizados 80 and counted 95 give 95; stored
                    ' docregistrados 200 and counted 150 keep 200.
                    nodoAnnoAux.Attributes("docdigitalizados").Value = Math.Max(numDigitalizados, numDigitAux)
                    nodoAnnoAux.Attributes("docregistrados").Value = Math.Max(numRegistrados, numRegAux)

                    xmlFicControlLite.DocumentElement.AppendChild(nodoAnnoAux)
                    ' Uses >=, so reaching MaxDocumentos exactly already blocks. Example: with a
                    ' limit of 500, docregistrados 500 sets the flag.
                    If nodoAnnoAux.Attributes("docdigitalizados").Value >= EstadoLicencia.MaxDocumentos OrElse
                        nodoAnnoAux.Attributes("docregistrados").Value >= EstadoLicencia.MaxDocumentos Then
                        bloquearPorNumRegistros = True
                    End If

                    ' Only merged years reach the warning dialog; years copied from xmlControl
                    ' alone get just the blocking check.
                    comprobarLimiteDocumentos(nodoAnnoAux.Attributes("docdigitalizados").Value, nodoAnnoAux.Attributes("docregistrados").Value)
                Else
                    Dim nodoAnnob As Xml.XmlNode = xmlFicControlLite.ImportNode(hijo, True) 'Añade al nuevo fichero xml) 
                    xmlFicControlLite.DocumentElement.AppendChild(nodoAnnob)
                    If nodoAnnob.Attributes("docdigitalizados").Value >= EstadoLicencia.MaxDocumentos OrElse
                        nodoAnnob.Attributes("docregistrados").Value >= EstadoLicencia.MaxDocumentos Then
                        bloquearPorNumRegistros = True
                    End If
                End If
            Next

            ' Second pass adds the years that exist only in the counted document; every control
            ' year is already in the output, so those are skipped.
            listaAnnos = xmlCuenta.DocumentElement.SelectNodes("ANNO")
            For Each hijo As Xml.XmlNode In listaAnnos
                anno = hijo.Attributes("num").Value


                Dim annoEncontrada As Xml.XmlNode = Nothing
                annoEncontrada = xmlFicControlLite.DocumentElement.SelectSingleNode("//ANNO[@num='" & anno & "']")

                If annoEncontrada Is Nothing Then
                    Dim nodoAnnoAux2 As Xml.XmlNode = xmlFicControlLite.ImportNode(hijo, True) 'Añade al nuevo fichero xml) 
                    xmlFicControlLite.DocumentElement.AppendChild(nodoAnnoAux2)

                    If nodoAnnoAux2.Attributes("docdigitalizados").Value >= EstadoLicencia.MaxDocumentos OrElse
                        nodoAnnoAux2.Attributes("docregistrados").Value >= EstadoLicencia.MaxDocumentos Then
                        bloquearPorNumRegistros = True
                    End If

                    comprobarLimiteDocumentos(nodoAnnoAux2.Attributes("docdigitalizados").Value, nodoAnnoAux2.Attributes("docregistrados").Value)
                End If
            Next


            Dim nodoBaseDatos As Xml.XmlNode = xmlFicControlLite.DocumentElement.SelectSingleNode("BASEDATOS")
            ' Stores the identifier obtained for the database path, and then the current user id,
            ' in the output.
            nodoBaseDatos.Attributes("ruta").Value = ObtenerIDFicheroOCarpeta(rutaBD)

            Dim nodoUsuario As Xml.XmlNode = xmlFicControlLite.DocumentElement.SelectSingleNode("USUARIO")
            nodoUsuario.Attributes("id").Value = idUsuarioActual()

            ' Precedence: an inconsistency sets -1 over any earlier value. Reaching the document
            ' limit raises only a 0 to 1. Otherwise an expired time limit sets 1. If the limit is
            ' reached but the state is already non-zero, control falls through to the time check.
            If bloquearPorInconsistencia Then
                BloQueActivado.Attributes("valor").Value = -1
            ElseIf bloquearPorNumRegistros AndAlso BloQueActivado.Attributes("valor").Value = 0 Then
                BloQueActivado.Attributes("valor").Value = 1
            ElseIf comprobarLimiteTiempo() Then
                BloQueActivado.Attributes("valor").Value = 1
            End If

            Return xmlFicControlLite
        Catch ex As Exception
            Log(ex)
            Return xmlFicControlLite
        End Try
    End Function
    ''' <summary>
    ''' Works out how much of MaxDocumentos each counter has used and takes the larger share. A
    ''' FrmLimiteDocumento warning is shown from MinPorcentajeAvisoDocumentosConsumidos upward,
    ''' unless the user turned off the 90 or 95 band. The configuration is saved on every call,
    ''' shown or not.
    ''' </summary>
    Public Sub comprobarLimiteDocumentos(ByVal docDigitalizados As Integer, ByVal docRegistrados As Integer)

        Dim frm As New FrmLimiteDocumento
        Dim mostrar As Boolean = False
        Dim msgActualizacion As String = ""

        ' An empty date means no warning has been recorded yet; it is set to today and both band
        ' suppressions are cleared.
        If CUserFact.m_Configuracion.MostrarAvisoCadaDia = "" Then
            CUserFact.m_Configuracion.MostrarAvisoCadaDia = DateTime.Today.ToShortDateString
            CUserFact.m_Configuracion.NoMostrarAviso95 = 0
            CUserFact.m_Configuracion.NoMostrarAviso90 = 0
        End If
        Dim p1 As Integer
        Dim p2 As Integer
        Dim p3 As Integer

        ' Assigning the Double quotient to Integer rounds it. Example: 450 of 500 gives 90, and
        ' 474 of 500 gives 94.8, rounded to 95. With MaxDocumentos at zero the quotient is
        ' infinite or NaN, and the conversion throws an OverflowException.
        p1 = 100 * docDigitalizados / EstadoLicencia.MaxDocumentos
        p2 = 100 * docRegistrados / EstadoLicencia.MaxDocumentos
        p3 = Math.Max(p2, p1)


        If p3 >= MinPorcentajeAvisoDocumentosConsumidos Then
            mostrar = True
            ' When comprobarActualizacionCondiciones returns True, its msgActualizacion is shown
            ' instead of the percentage text, with the checkbox hidden.
            If ControlLicencia.comprobarActualizacionCondiciones(msgActualizacion) = False Then
                ' The remaining count uses the larger counter. Example: limit 500, 450 digitised
                ' and 470 registered gives 'Quedan 30'.
                frm.Label1.Text = "Se ha sobrepasado el " & p3 & "% del límite de documentos digitalizados." & vbCrLf &
                                  "Quedan " & EstadoLicencia.MaxDocumentos - Math.Max(docDigitalizados, docRegistrados) & " documentos para alcanzar el límite de documentos para esta licencia."
                CUserFact.m_Configuracion.MostrarAvisoCadaDia = DateTime.Today.ToShortDateString
                ' The bands are 90–94 and 95–98, each with its own suppression flag. From 99 the
                ' checkbox is hidden and nothing can suppress the warning. Between the minimum and
                ' 90 no Tag is set and the warning always shows.
                If p3 >= 90 And p3 < 95 Then
                    If CUserFact.m_Configuracion.NoMostrarAviso90 > 0 Then
                        mostrar = False
                    End If
                    ' The Tag records which band the warning belongs to, for the form to use.
                    frm.Label1.Tag = 90
                End If
                If p3 >= 95 And p3 < 99 Then
                    If CUserFact.m_Configuracion.NoMostrarAviso95 > 0 Then
                        mostrar = False
                    End If
                    frm.Label1.Tag = 95
                End If

                If p3 >= 99 Then
                    frm.Label1.Tag = 99
                    frm.CheckBox1.Visible = False
                End If
            Else
                frm.Label1.Text = msgActualizacion
                frm.CheckBox1.Visible = False
            End If
        End If

        If mostrar = True Then
            frm.StartPosition = FormStartPosition.CenterScreen
            frm.TopMost = True
            frm.ShowDialog()
        End If
        ' Saves even when no dialog was shown, which persists the date and cleared flags set
        ' above.
        CUserFact.m_Configuracion.GuardarCambios()
    End Sub


    ''' <summary>
    ''' Logs the text, then shows the message box owned by an invisible topmost form so it appears
    ''' above other windows. The owner is closed and disposed once the box is dismissed.
    ''' </summary>
    Public Sub mensajeBox(ByVal mensaje As String, ByVal titulo As String, ByVal tipo As MessageBoxIcon)
        Log(mensaje)
        Dim frm As New Form
        frm.TopMost = True
        MessageBox.Show(frm, mensaje, titulo, MessageBoxButtons.OK, tipo)
        frm.Close()
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Counts whole days from FechaAltaServicio to today. Example: registered 100 days ago with
    ''' MaxNumeroDias 90 returns True; at exactly 90 days it is already True.
    ''' </summary>
    Public Function comprobarLimiteTiempo() As Boolean
        Dim dias As Double
        dias = DateTime.Today.Subtract(EstadoLicencia.FechaAltaServicio).TotalDays
        If dias >= EstadoLicencia.MaxNumeroDias Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Shows an expiry countdown at most once per calendar day, and only when 7 or fewer days
    ''' remain.
    ''' </summary>
    Public Sub comprobarAvisoLimiteTiempo(Optional ByVal msg As String = "")


        Dim frm As New FrmLimiteDocumento
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.TopMost = True

        If CUserFact.m_Configuracion.MostrarAvisoCadaDia = "" Then
            CUserFact.m_Configuracion.MostrarAvisoCadaDia = DateTime.Today.ToShortDateString
        End If
        ' CompareTo returns an Integer, and any non-zero result counts as True, so the body runs
        ' whenever today differs from the stored date. On the call that first fills an empty date
        ' the result is zero and nothing is shown. DateTime.Parse reads the value with the same
        ' current culture that ToShortDateString wrote it in.
        If DateTime.Today.CompareTo(DateTime.Parse(CUserFact.m_Configuracion.MostrarAvisoCadaDia)) Then
            Dim diasActualizacion As Integer
            ' Assigning TotalDays to Integer rounds it.
            diasActualizacion = DateTime.Today.Subtract(EstadoLicencia.FechaAltaServicio).TotalDays
            ' The check also holds at zero or negative days left. Example: MaxNumeroDias 365 and
            ' 360 days elapsed shows 'Faltan 5'.
            If EstadoLicencia.MaxNumeroDias - diasActualizacion <= 7 Then
                frm.Label1.Text = String.Format("Faltan {0} día(s) para que expire su licencia.", EstadoLicencia.MaxNumeroDias - diasActualizacion)

                frm.CheckBox1.Visible = False
                frm.ShowDialog()
            End If
            ' The date is stamped whether or not the dialog appeared, so the next check happens on
            ' a later day.
            CUserFact.m_Configuracion.MostrarAvisoCadaDia = DateTime.Today.ToShortDateString
            CUserFact.m_Configuracion.GuardarCambios()
        End If
        frm.TopMost = False
    End Sub
    ''' <summary>
    ''' Recounts every year from the database and merges the result with xml1, then with xml2
    ''' through maxDocsRegistDigitPorAnnoLite. Both ByRef documents are then replaced by the merged
    ''' one, which is saved to the local and database control paths. Last, the lock is applied and
    ''' one message is shown.
    ''' </summary>
    Friend Sub guardarMaxDocsRegistDigitPorAnnoLite(ByVal rutaBD As String,
                                                        ByRef xml1 As Xml.XmlDocument,
                                                        ByRef xml2 As Xml.XmlDocument,
                                                        ByRef bloquearPorNumRegistros As Boolean,
                                                        ByRef bloquearPorInconsistencia As Boolean,
                                                        ByRef textoCodif As String,
                                                        ByVal pathficControlLocal As String,
                                                        ByVal pathficControlBD As String)
        Try

            'Se calcula la primera vez, luego se actualiza y se guarna en la luzia cada vez que se escanea.
            Dim xmlCuenta As Xml.XmlDocument = numeroDocumentosRegistDigitPorAnnoLite(rutaBD)
            Dim xmlControlLiteLocal As Xml.XmlDocument
            xmlControlLiteLocal = maxDocsRegistDigitPorAnnoControlCuentaLite(xml1, xmlCuenta, bloquearPorNumRegistros, bloquearPorInconsistencia, rutaBD)
            xmlControlLiteLocal = maxDocsRegistDigitPorAnnoLite(xmlControlLiteLocal, xml2, bloquearPorNumRegistros, bloquearPorInconsistencia, True, True, rutaBD)
            ' From here xml1 and xml2 point to the same document object, so a change made through
            ' one is seen through the other.
            xml1 = xmlControlLiteLocal
            xml2 = xmlControlLiteLocal

            guardarXmlEnArchivoControlLocalYDeBD(xmlControlLiteLocal, textoCodif, pathficControlLocal, pathficControlBD)
            ' An inconsistency takes precedence, so only one lock message is ever shown.
            If bloquearPorInconsistencia Then
                LiteBloqueada = True
                mostrarMensajeBloqueoPorInconsistencia()
            ElseIf bloquearPorNumRegistros Then
                LiteBloqueada = True
                mostrarMensajeBloqueoPorPasarNumeroRegistros()
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same pipeline as the all-years version, except the database count starts at the latest past
    ''' year with registered documents found in either stored document. annoAcontar is passed
    ''' through when the caller supplies it.
    ''' </summary>
    Friend Sub guardarMaxDocsRegistDigitUltAnnoLite(ByVal rutaBD As String,
                                                        ByRef xml1 As Xml.XmlDocument,
                                                        ByRef xml2 As Xml.XmlDocument,
                                                        ByRef bloquearPorNumRegistros As Boolean,
                                                        ByRef bloquearPorInconsistencia As Boolean,
                                                        ByRef textoCodif As String,
                                                        ByVal pathficControlLocal As String,
                                                        ByVal pathficControlBD As String,
                                                        Optional ByVal annoAcontar As Integer = -1)
        Log("Guardar Max Documentos Registrados y Digitalizados el ultimo año")
        Try
            Dim listaAnnos1, listaAnnos2 As Xml.XmlNodeList

            ' XPath compares @num numerically here, selecting years before the current one with
            ' docregistrados above 0; the current year is excluded.
            listaAnnos1 = xml1.SelectNodes("/CONTROLLITE/ANNO[(@num < " & Today.Year.ToString & ") and (@docregistrados > 0)]")
            listaAnnos2 = xml2.SelectNodes("/CONTROLLITE/ANNO[(@num < " & Today.Year.ToString & ") and (@docregistrados > 0)]")

            'Busqueda del año más reciente
            Dim annoMostRecent1 As Integer = -1
            Dim annoMostRecent2 As Integer = -1

            If listaAnnos1 IsNot Nothing AndAlso listaAnnos1.Count > 0 Then
                For Each annoNodo As Xml.XmlNode In listaAnnos1
                    ' The attribute string is converted to a number for the comparison. Example:
                    ' nodes 2021 and 2023 leave 2023.
                    If annoNodo.Attributes("num").Value > annoMostRecent1 Then
                        annoMostRecent1 = annoNodo.Attributes("num").Value
                    End If
                Next
            End If
            If listaAnnos2 IsNot Nothing AndAlso listaAnnos2.Count > 0 Then
                For Each annoNodo As Xml.XmlNode In listaAnnos2
                    If annoNodo.Attributes("num").Value > annoMostRecent2 Then
                        annoMostRecent2 = annoNodo.Attributes("num").Value
                    End If
                Next
            End If

            ' Example: xml1's latest qualifying year is 2022 and xml2's is 2023, giving 2023. If
            ' neither has one, both stay -1 and the current year is used.
            Dim annoMostRecent As Integer = Math.Max(annoMostRecent1, annoMostRecent2)

            If annoMostRecent = -1 Then
                annoMostRecent = Today.Year
            End If

            Dim xmlCuenta As Xml.XmlDocument

            ' -1 is the marker for 'no year given', so the count overload without annoAcontar is
            ' called.
            If annoAcontar <> -1 Then
                xmlCuenta = numeroDocumentosRegistDigitUltAnnoLite(rutaBD, annoMostRecent, annoAcontar)
            Else
                xmlCuenta = numeroDocumentosRegistDigitUltAnnoLite(rutaBD, annoMostRecent)
            End If


            Dim xmlControlLiteLocal As Xml.XmlDocument
            xmlControlLiteLocal = maxDocsRegistDigitPorAnnoControlCuentaLite(xml1, xmlCuenta, bloquearPorNumRegistros, bloquearPorInconsistencia, rutaBD)
            xmlControlLiteLocal = maxDocsRegistDigitPorAnnoLite(xmlControlLiteLocal, xml2, bloquearPorNumRegistros, bloquearPorInconsistencia, True, True, rutaBD)
            xml1 = xmlControlLiteLocal
            xml2 = xmlControlLiteLocal
            guardarXmlEnArchivoControlLocalYDeBD(xmlControlLiteLocal, textoCodif, pathficControlLocal, pathficControlBD)
            If bloquearPorInconsistencia Then
                LiteBloqueada = True
                mostrarMensajeBloqueoPorInconsistencia()
            ElseIf bloquearPorNumRegistros Then
                LiteBloqueada = True
                mostrarMensajeBloqueoPorPasarNumeroRegistros()
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Single-document variant. It merges the full database count with xmlControl only, with no
    ''' second merge. The result goes to the module fields xmlFicControlLiteLocal and
    ''' xmlFicControlLiteBD instead of ByRef parameters.
    ''' </summary>
    Friend Sub guardarMaxDocsRegistDigitPorAnnoControlCuentaLite(ByVal rutaBD As String,
                                                        ByVal xmlControl As Xml.XmlDocument,
                                                        ByRef bloquearPorNumRegistros As Boolean,
                                                        ByRef bloquearPorInconsistencia As Boolean,
                                                        ByRef textoCodif As String,
                                                        ByVal pathficControlLocal As String,
                                                        ByVal pathficControlBD As String)
        Log("Guardar Max Documentos Registrados Digitalizados por año")
        Try

            'Se calcula la primera vez, luego se actualiza y se guarna en la luzia cada vez que se escanea.
            Dim xmlCuenta As Xml.XmlDocument = numeroDocumentosRegistDigitPorAnnoLite(rutaBD)
            Dim xmlControlLiteLocal As Xml.XmlDocument
            xmlControlLiteLocal = maxDocsRegistDigitPorAnnoControlCuentaLite(xmlControl, xmlCuenta, bloquearPorNumRegistros, bloquearPorInconsistencia, rutaBD)
            xmlFicControlLiteLocal = xmlControlLiteLocal
            xmlFicControlLiteBD = xmlControlLiteLocal
            guardarXmlEnArchivoControlLocalYDeBD(xmlControlLiteLocal, textoCodif, pathficControlLocal, pathficControlBD)
            If bloquearPorInconsistencia Then
                LiteBloqueada = True
                mostrarMensajeBloqueoPorInconsistencia()
            ElseIf bloquearPorNumRegistros Then
                LiteBloqueada = True
                mostrarMensajeBloqueoPorPasarNumeroRegistros()
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Like the variant above, but counts from the latest past year with registered documents,
    ''' taken from xmlControl alone (current year if none).
    ''' </summary>
    Friend Sub guardarMaxDocsRegistDigitUltAnnoControlCuentaLite(ByVal rutaBD As String,
                                                        ByVal xmlControl As Xml.XmlDocument,
                                                        ByRef bloquearPorNumRegistros As Boolean,
                                                        ByRef bloquearPorInconsistencia As Boolean,
                                                        ByRef textoCodif As String,
                                                        ByVal pathficControlLocal As String,
                                                        ByVal pathficControlBD As String)
        Try

            Dim listaAnnos As Xml.XmlNodeList
            listaAnnos = xmlControl.SelectNodes("/CONTROLLITE/ANNO[(@num < " & Today.Year.ToString & ") and (@docregistrados > 0)]")
            Dim annoMostRecent As Integer = -1

            If listaAnnos IsNot Nothing AndAlso listaAnnos.Count > 0 Then
                For Each annoNodo As Xml.XmlNode In listaAnnos
                    If annoNodo.Attributes("num").Value > annoMostRecent Then
                        annoMostRecent = annoNodo.Attributes("num").Value
                    End If
                Next
            End If

            If annoMostRecent = -1 Then
                annoMostRecent = Today.Year
            End If

            'Se calcula la primera vez, luego se actualiza y se guarna en la luzia cada vez que se escanea.

            Dim xmlCuenta As Xml.XmlDocument = numeroDocumentosRegistDigitUltAnnoLite(rutaBD, annoMostRecent)
            Dim xmlControlLiteLocal As Xml.XmlDocument
            xmlControlLiteLocal = maxDocsRegistDigitPorAnnoControlCuentaLite(xmlControl, xmlCuenta, bloquearPorNumRegistros, bloquearPorInconsistencia, rutaBD)
            xmlFicControlLiteLocal = xmlControlLiteLocal
            xmlFicControlLiteBD = xmlControlLiteLocal
            guardarXmlEnArchivoControlLocalYDeBD(xmlControlLiteLocal, textoCodif, pathficControlLocal, pathficControlBD)
            If bloquearPorInconsistencia Then
                LiteBloqueada = True
                mostrarMensajeBloqueoPorInconsistencia()
            ElseIf bloquearPorNumRegistros Then
                LiteBloqueada = True
                mostrarMensajeBloqueoPorPasarNumeroRegistros()
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns how many child nodes the root of the accounts configuration file has. It returns -1
    ''' when there is no configuration object, the file is absent, loading fails, there is no root,
    ''' or an exception occurs. ChildNodes also counts comment nodes.
    ''' </summary>
    Friend Function numeroCuentasExplotacionEnXML() As Integer
        Try
            Dim config As String
            If Not CUserFact.m_Configuracion Is Nothing Then
                config = CUserFact.m_Configuracion.XMLConfigCuentasExplotacion
            Else : Return -1
            End If


            If IO.File.Exists(config) Then
                Dim FicheroCuentas As New Xml.XmlDocument
                If Not CargarXML(FicheroCuentas, config, "archivo de configuración de cuentas de explotación") Then
                    Return -1
                End If

                If Not FicheroCuentas.DocumentElement Is Nothing Then
                    Return FicheroCuentas.DocumentElement.ChildNodes.Count
                End If
            End If
        Catch ex As Exception
            Log(ex)
        End Try
        Return -1
    End Function
#Region "Versioncion"

    Private Sub AbrirHKLMSegunArquitectura()
        'En una arquitectura de 64 bits y tenemos que acceder a KEY_WOW64_32KEY desde una
        'aplicación de 32 bits, el acceso siempre se redirige a KEY_WOW64_64KEY, incluso
        'si se especifica explícitamente, a menos que utilice RegistryView.Registry32 (o
        'Registry64)
        Dim key As Microsoft.Win32.RegistryKey

        If Environment.Is64BitOperatingSystem Then
            key = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
        Else
            key = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
        End If

    End Sub

    ''' <summary>
    ''' Reads the 'Modalidad' value under the application's key and sets NivelLicencia to its
    ''' length; for example, a three-character value gives level 3. If the value is absent or empty,
    ''' Modalidad keeps its current content, which must then already be a string because its Length
    ''' is read unconditionally.
    ''' </summary>
    Friend Sub establecerModalidad()
        Dim KeyHKLM As Microsoft.Win32.RegistryKey
        ' Always opens the 32-bit registry view, whatever the bitness of the operating system.
        KeyHKLM = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)

        Dim KeyVersionCliente As Microsoft.Win32.RegistryKey

        KeyVersionCliente = KeyHKLM.OpenSubKey("SOFTWARE\LORVIVEX\" & My.Resources.ResourceManager.GetString("C_APPLICATION_NAME_CONFIG"))
        If IsNothing(KeyVersionCliente) Then
            ' A missing application key stops here with an exception, before Modalidad is touched.
            Throw New Exception("No puedo obtener la modalidad del programa de la clave del registro.")
        End If

        If KeyVersionCliente.GetValue("Modalidad") IsNot Nothing AndAlso KeyVersionCliente.GetValue("Modalidad") <> String.Empty Then
            Modalidad = KeyVersionCliente.GetValue("Modalidad")
        End If

        NivelLicencia = Modalidad.Length

    End Sub

#End Region

#Region "Métodos que necesitan el GLOBAL"

    ''' <summary>
    ''' Each counter is incremented before it is returned. Example: with maxIdTipoDato at 7, the
    ''' call stores and returns 8.
    ''' </summary>
    Function SiguienteTipoDato() As Integer
        maxIdTipoDato += 1
        Return maxIdTipoDato
    End Function
    Function SiguienteIdTipoIVA() As Integer
        maxIdTipoIVA += 1
        Return maxIdTipoIVA
    End Function
    Function SiguienteIdAgrFechaIVA() As Integer
        maxIdAgrFechaIVA += 1
        Return maxIdAgrFechaIVA
    End Function

    ''' <summary>
    ''' Turns display text into an XML name for a data type. It uppercases the text, removes spaces,
    ''' keeps only letters, and replaces accented vowels, º and ª. Underscores are then appended
    ''' while another type already uses that name.
    ''' </summary>
    Public Function cambiarXml(ByVal TipoDato As DLLCOM.CTipoDato, ByVal enXML As String) As String
        Dim cadenaNormal As String = ""
        Dim cadenaMAY As String = enXML.ToUpper
        cadenaMAY = cadenaMAY.Replace(" ", "")
        'quito la cadena normal, solo los caractés en mayúscula que son letras
        'y las letras acentuadas las pongo sin acenturar

        Dim caracter As Char
        For Each caracter In cadenaMAY
            ' Digits and punctuation are dropped here. º and ª count as letters and survive to the
            ' replacement step; Ñ and Ü are kept as they are.
            If Char.IsLetter(caracter) Then
                cadenaNormal = cadenaNormal & caracter
            End If
        Next
        ' Example: 'Nº Factura' becomes 'NºFACTURA' and then 'N_FACTURA'.
        cadenaNormal = cadenaNormal.Replace("Á", "A").Replace("É", "E").Replace("Í", "I").Replace("Ó", "O").Replace("Ú", "U").Replace("º", "_").Replace("ª", "_").Replace("@", "_")

        Dim contador As Integer
        contador = 0

        Do
            For Each tipo_dato As DLLCOM.CTipoDato In CUserFact.m_TiposDatos
                ' The type being renamed is skipped by reference, so its own current enXML never
                ' counts as a clash.
                If tipo_dato Is TipoDato Then Continue For
                ' Each clash appends one underscore and resets the counter. Example: if another
                ' type already uses FECHA, the result becomes FECHA_.
                If tipo_dato.enXML = cadenaNormal Then
                    cadenaNormal = cadenaNormal & "_"
                    contador = 0
                End If
                contador += 1
            Next tipo_dato

        Loop While contador = CUserFact.m_TiposDatos.Count - 1
        Return cadenaNormal
    End Function
    ''' <summary>Registra eventos de depuración en un fichero de log. </summary>
    ''' <param name="ex">Parámetro con información del error</param>
    Public Sub Log(ByVal ex As Exception)
        ' ToString on an exception includes its type, message and stack trace.
        Log(ex.ToString)
    End Sub
    ''' <summary>Registra eventos de depuración en un fichero de log. </summary>
    Public Sub Log(ByVal Cadena As String)
        Try
            Dim esc As IO.StreamWriter
            Try
                ' A log over 2 MiB (2,097,152 bytes) is renamed with a timestamp, so later entries
                ' start a fresh file. Errors here are ignored; when there is no log yet, Length
                ' throws and the writer below creates the file.
                Dim InfoRegistro As New IO.FileInfo(LogSistema)

                Dim descartarDatosRegistro As Boolean = True

                If InfoRegistro.Length > 2 * 1024 ^ 2 Then

                    IO.File.Move(LogSistema, IO.Path.Combine(IO.Path.GetDirectoryName(LogSistema), "LogSistema - " & Format(Now, "yyyyMMddHHmmss") & ".log"))
                End If
            Catch
            End Try
            ' Appends each entry framed by a timestamp line and a line of 50 slashes. If the write
            ' fails, the text goes to the console instead.
            esc = New IO.StreamWriter(LogSistema, True)
            esc.WriteLine(New String("/"c, 15) & Now & New String("/"c, 15))
            esc.WriteLine(Cadena)
            esc.WriteLine(New String("/"c, 50))
            esc.Close()
        Catch ex As Exception
            Console.WriteLine(Cadena & vbCrLf)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the accumulated CUserFact.MensajesError text, if any, in a modal FrmMensajesError.
    ''' </summary>
    Public Sub MostrarErrores()
        'Leemos el acumulado de errores de DigifactIn y los mostramos.
        If CUserFact.MensajesError IsNot Nothing AndAlso Not String.IsNullOrEmpty(CUserFact.MensajesError) Then
            Dim fmo As New FrmMensajesError(False, False)
            ' The text box is 90 pixels shorter than the form, leaving room for the form's other
            ' controls.
            fmo.Height = 452
            fmo.TextBox1.Height = 362
            Try
                fmo.ShowDialog()
            Catch ex As InvalidOperationException
                Try
                    ' If ShowDialog throws InvalidOperationException, the same form is started
                    ' with its own message loop through Application.Run.
                    System.Windows.Forms.Application.Run(fmo)
                Catch exx As Exception
                    Log(exx)
                End Try
            Catch ex As Exception
                Log(ex)
            End Try
        End If
    End Sub
#End Region

End Module
