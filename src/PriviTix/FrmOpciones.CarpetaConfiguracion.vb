' Repoints the form's configuration file paths at a chosen folder, and copies option controls into
' the shared CUserFact.m_Configuracion object. changeRutasConfiguracion works in two passes over
' the folder's .xml files. The first pass sorts the files by root element. The second merges the
' sections of CONFIGURACION map files into those copies and saves the results. It then falls back
' to the files it found, or copies the currently configured files into the folder. Every handler
' writes only when bInicializado is set, so filling the controls during setup does not write
' values back.
Imports PriviTix.DLLCOM
Imports System.Xml
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports zalvaLin
Imports zxing

Partial Friend Class FrmOpciones
    Inherits System.Windows.Forms.Form

    Private Structure EnviarLog

        Public tipo As String
        Public usuario As String
        Public selladoTiempo As String
        Public General As String
    End Structure


    ''' <summary>
    ''' Función para cambiar las rutas de los archivos de configuración referenciada en el la ruta especificada
    ''' </summary>
    ''' <param name="selecFolder">Ruta de búsqueda</param>
    Private Sub changeRutasConfiguracion(ByVal selecFolder As String)

        ' When the folder does not exist, nothing happens and every text box keeps its previous
        ' path.
        If Directory.Exists(selecFolder) Then

            ' The bFich flags mean a file of that root kind was found in the first pass. The
            ' Asignado flags mean the matching text box already points into the chosen folder.
            ' Only the first file of each kind is kept.
            Dim bFichCuenta As Boolean, bFichProveedores As Boolean, bFichTipos As Boolean, bFichImpuestos As Boolean
            'Variables para controlar que rutas han quedado asignadas
            Dim bCuentaAsignada As Boolean, bProveedoresAsignado As Boolean, bTiposAsignado As Boolean, bImpuestosAsignado As Boolean, bTiposDatosAsignado As Boolean
            'Creamos variables para controlar que se encuentran todos los ficheros
            Dim rutaCuenta As String, rutaProveedores As String, rutaTipos As String
            Dim rutaImpuestos As String

            Dim xmlFicheroLeido As New XmlDocument
            'Hacemos copia para no modificar los ficheros iniciales
            Dim xmlCuentaExplotacionCopia As New XmlDocument, xmlProveedoresCopia As New XmlDocument, xmlTiposDocumentoCopia As New XmlDocument, xmlImpuestosCopia As New XmlDocument
            'Variable para controlar si existe alguna coincidencia en los archivos de configuración con tipos de datos
            Dim bFichTiposDatos As Boolean, rutaTiposDatos As String, xmlTiposDatosCopia As New XmlDocument
            ' Set when the current data-types file cannot be loaded or the switch is refused. It
            ' stops the final copy step from replacing that path.
            Dim bTipoDatosNoCambiada As Boolean = False

            ' This outer Catch logs the failure and abandons all later steps, leaving the
            ' remaining text boxes and txtCarpetaConfiguracion unchanged. It is reached by a file
            ' in the first pass that fails to load, or by a failing File.Copy.
            Try
                Dim FicherosXML As String() = System.IO.Directory.GetFiles(selecFolder, "*.xml")
                Dim strFichero As String, strRaizFichero As String
                ' Files whose root is not one of the five kinds, including CONFIGURACION map
                ' files, are ignored in this pass. When two files share a root, the one GetFiles
                ' returns first wins.
                For Each strFichero In FicherosXML
                    'Recorremos los ficheros para verificar el tipo de cada uno

                    xmlFicheroLeido.Load(strFichero)
                    strRaizFichero = xmlFicheroLeido.DocumentElement.Name
                    Select Case strRaizFichero
                        Case "CUENTASEXPLOTACION"
                            If Not bFichCuenta Then
                                rutaCuenta = strFichero
                                ' Clone is needed because xmlFicheroLeido is reloaded for
                                ' every file. Without it, the kept copy would change with each
                                ' later Load.
                                xmlCuentaExplotacionCopia = xmlFicheroLeido.Clone
                                bFichCuenta = True
                            End If
                        Case "PROVEEDORES"
                            If Not bFichProveedores Then
                                rutaProveedores = strFichero
                                xmlProveedoresCopia = xmlFicheroLeido.Clone
                                bFichProveedores = True
                            End If
                        Case "TIPOSDOCUMENTOS"
                            If Not bFichTipos Then
                                rutaTipos = strFichero
                                xmlTiposDocumentoCopia = xmlFicheroLeido.Clone
                                bFichTipos = True
                            End If

                        Case "IMPUESTOS"
                            If Not bFichImpuestos Then
                                rutaImpuestos = strFichero
                                xmlImpuestosCopia = xmlFicheroLeido.Clone
                                bFichImpuestos = True
                            End If
                        Case "TIPOSTIPODATOS"
                            If Not bFichTiposDatos Then
                                rutaTiposDatos = strFichero
                                xmlTiposDatosCopia = xmlFicheroLeido.Clone
                                bFichTiposDatos = True
                            End If
                    End Select

                Next

                'Recorremos todos los archivos xml para sacar los datos de conceptos Dcho
                Dim FichConfiguracion As String() = System.IO.Directory.GetFiles(selecFolder, "*.xml")
                ' Only files whose root is CONFIGURACION are used here. Each may carry a
                ' PROVEEDORES, CUENTASEXPLOTACION and TIPOSDOCUMENTOS section. A failure in one
                ' file is logged by the Catch below, and the loop moves on to the next file.
                For Each FichConfig As String In FichConfiguracion
                    Try
                        xmlFicheroLeido.Load(FichConfig)
                        If xmlFicheroLeido.DocumentElement.Name = "CONFIGURACION" Then
                            'Si tiene Configuracion es un archivo Mapa de configuracion
                            If xmlFicheroLeido.DocumentElement("PROVEEDORES") IsNot Nothing Then
                                'Metemos los proveedores en el fichero
                                Dim nodoProveedores As New XmlDocument
                                ' The section is loaded as a document of its own, so it can be
                                ' saved alone as proveedores.xml when no suppliers file was found
                                ' in the first pass.
                                nodoProveedores.LoadXml(xmlFicheroLeido.DocumentElement("PROVEEDORES").OuterXml)
                                Try
                                    If bFichProveedores Then
                                        For Each Proveedor As XmlNode In nodoProveedores.DocumentElement.ChildNodes
                                            ' Suppliers are merged by nif, and entries already in
                                            ' the kept copy win. Example: the copy holds nifs A
                                            ' and B and the map holds B and C, so the saved file
                                            ' holds A, B, C. A child without a nif attribute
                                            ' throws; the inner Catch logs it, skips the remaining
                                            ' children, and the save below still runs.
                                            If xmlProveedoresCopia.DocumentElement.SelectSingleNode("PROVEEDOR[@nif=""" & Proveedor.Attributes("nif").Value & """]") Is Nothing Then
                                                'Entonces no existe el proveedor y lo insertamos
                                                xmlProveedoresCopia.DocumentElement.AppendChild(xmlProveedoresCopia.ImportNode(Proveedor, True))
                                            End If
                                        Next
                                    End If
                                Catch ex As Exception
                                    Log(ex)
                                End Try
                                If bFichProveedores Then
                                    ' Written beside the map file under a fixed name, replacing
                                    ' any file already called proveedores.xml there. The file
                                    ' found in the first pass keeps its own contents unless it has
                                    ' that very name.
                                    xmlProveedoresCopia.Save(Path.Combine(Path.GetDirectoryName(FichConfig), "proveedores.xml"))
                                Else
                                    nodoProveedores.Save(Path.Combine(Path.GetDirectoryName(FichConfig), "proveedores.xml"))
                                End If
                                ' Marking the kind as assigned keeps the fallback and copy steps
                                ' below from overriding the path just set.
                                bProveedoresAsignado = True
                                Me.txtProveedores.Text = Path.Combine(Path.GetDirectoryName(FichConfig), "proveedores.xml")
                            End If
                            If xmlFicheroLeido.DocumentElement("CUENTASEXPLOTACION") IsNot Nothing Then
                                'Metemos los conceptos Dcho en el fichero
                                Dim nodoCuentasExplotacion As New XmlDocument
                                nodoCuentasExplotacion.LoadXml(xmlFicheroLeido.DocumentElement("CUENTASEXPLOTACION").OuterXml)
                                Try
                                    If bFichCuenta Then
                                        For Each Concepto As XmlNode In nodoCuentasExplotacion.DocumentElement.ChildNodes
                                            ' Same merge rule as suppliers, keyed on the nif
                                            ' attribute of CUENTAEXPLOTACION entries.
                                            If xmlCuentaExplotacionCopia.DocumentElement.SelectSingleNode("CUENTAEXPLOTACION[@nif=""" & Concepto.Attributes("nif").Value & """]") Is Nothing Then
                                                'Entonces no existe el concepto y lo insertamos
                                                xmlCuentaExplotacionCopia.DocumentElement.AppendChild(xmlCuentaExplotacionCopia.ImportNode(Concepto, True))
                                            End If
                                        Next
                                    End If
                                Catch ex As Exception
                                    Log(ex)
                                End Try

                                If bFichCuenta Then
                                    xmlCuentaExplotacionCopia.Save(Path.Combine(Path.GetDirectoryName(FichConfig), "cuentasexplotacion.xml"))
                                Else
                                    nodoCuentasExplotacion.Save(Path.Combine(Path.GetDirectoryName(FichConfig), "cuentasexplotacion.xml"))
                                End If
                                bCuentaAsignada = True
                                Me.txtCuentaExplotacion.Text = Path.Combine(Path.GetDirectoryName(FichConfig), "cuentasexplotacion.xml")
                            End If
                            If xmlFicheroLeido.DocumentElement("TIPOSDOCUMENTOS") IsNot Nothing Then
                                'Metemos los tipos de documentos en el fichero
                                Dim nodoTiposDocumentos As New XmlDocument
                                nodoTiposDocumentos.LoadXml(xmlFicheroLeido.DocumentElement("TIPOSDOCUMENTOS").OuterXml)
                                Try
                                    If bFichTipos Then
                                        For Each TipoDoc As XmlNode In nodoTiposDocumentos.DocumentElement.ChildNodes
                                            ' Document types are matched on their id attribute
                                            ' rather than a nif.
                                            If xmlTiposDocumentoCopia.DocumentElement.SelectSingleNode("TIPODOCUMENTO[@id=""" & TipoDoc.Attributes("id").Value & """]") Is Nothing Then
                                                'Entonces no existe el tipo de documento y lo insertamos
                                                xmlTiposDocumentoCopia.DocumentElement.AppendChild(xmlTiposDocumentoCopia.ImportNode(TipoDoc, True))
                                            End If
                                        Next
                                    End If
                                Catch ex As Exception
                                    Log(ex)
                                End Try
                                If bFichTipos Then
                                    xmlTiposDocumentoCopia.Save(Path.Combine(Path.GetDirectoryName(FichConfig), "tiposdocumentos.xml"))
                                Else
                                    nodoTiposDocumentos.Save(Path.Combine(Path.GetDirectoryName(FichConfig), "tiposdocumentos.xml"))
                                End If
                                bTiposAsignado = True
                                Me.txtTipoDocumentos.Text = Path.Combine(Path.GetDirectoryName(FichConfig), "tiposdocumentos.xml")
                            End If
                        End If

                        ' Once suppliers, accounts and document types are all assigned, later map
                        ' files are not read or merged. Taxes play no part in this check because
                        ' map sections never assign them.
                        If bProveedoresAsignado AndAlso bCuentaAsignada Then
                            If bTiposAsignado Then
                                Exit For
                            End If
                        End If
                    Catch ex As Exception
                        Log(ex)
                    End Try
                Next

                ' A kind found in the first pass but not written from a map points to the found
                ' file as it is. Taxes can only be assigned here or by the copy step further down.
                If bFichCuenta AndAlso Not bCuentaAsignada Then
                    'Poner los anteriores
                    Me.txtCuentaExplotacion.Text = rutaCuenta
                    bCuentaAsignada = True
                End If
                If bFichProveedores AndAlso Not bProveedoresAsignado Then
                    'Poner los anteriores
                    Me.txtProveedores.Text = rutaProveedores
                    bProveedoresAsignado = True
                End If
                If bFichTipos AndAlso Not bTiposAsignado Then
                    'Poner los anteriores
                    Me.txtTipoDocumentos.Text = rutaTipos
                    bTiposAsignado = True
                End If
                If bFichImpuestos AndAlso Not bImpuestosAsignado Then
                    'Poner los anteriores
                    Me.txtImpuestos.Text = rutaImpuestos
                    bImpuestosAsignado = True
                End If
                ' The data-types path is switched only after comparing the found file with the one
                ' currently configured. Templates may depend on the types already in use.
                If bFichTiposDatos AndAlso Not bTiposDatosAsignado Then
                    'Poner los anteriores
                    Dim xmlTiposDatosSel = New XmlDocument
                    Dim bErrorArchivoTiposDatos = False
                    ' When the configured file cannot be loaded, the switch is refused.
                    ' bTipoDatosNoCambiada also keeps the copy step from touching this path.
                    If Not CargarXML(xmlTiposDatosSel, CUserFact.m_Configuracion.XMLConfigTiposDatos, "archivo de configuración de tipos de datos") Then
                        'Error No se puede cargar el archivo de tipos de datos
                        bTipoDatosNoCambiada = True
                        bErrorArchivoTiposDatos = True
                    End If
                    If Not bErrorArchivoTiposDatos Then
                        ' The "//" searches scan the whole document. Only TIPODATO elements
                        ' directly under a TIPOSTIPODATOS element are counted.
                        Dim numTotalTiposDatos = xmlTiposDatosSel.DocumentElement.SelectNodes("//TIPOSTIPODATOS/TIPODATO").Count
                        Dim numTotalTiposDatosAModificar = xmlTiposDatosCopia.DocumentElement.SelectNodes("//TIPOSTIPODATOS/TIPODATO").Count
                        Dim numTotalUsadosSel = xmlTiposDatosSel.DocumentElement.SelectNodes("//TIPOSTIPODATOS/TIPODATO[@usado='True']").Count
                        Dim numUsadosCopia = xmlTiposDatosCopia.DocumentElement.SelectNodes("//TIPOSTIPODATOS/TIPODATO[@usado='True']").Count
                        ' The switch is accepted when the current file has no types, has none
                        ' marked usado='True', or has exactly the same inner XML as the found
                        ' file. Example: 5 current types with 2 used, against a differing found
                        ' file that has 0 used types. Neither branch applies, no message is shown,
                        ' and the copy step later overwrites with the current file.
                        If (numTotalTiposDatos = 0 OrElse numTotalUsadosSel = 0) OrElse xmlTiposDatosSel.InnerXml = xmlTiposDatosCopia.InnerXml Then
                            TxtTiposDatos.Text = rutaTiposDatos
                            bTiposDatosAsignado = True
                        Else
                            ' The switch is refused with a warning only when both files define
                            ' types and both mark some as used.
                            If numTotalTiposDatosAModificar > 0 AndAlso numUsadosCopia > 0 Then
                                bTipoDatosNoCambiada = True
                                MessageBox.Show("No se puede cambiar la ruta de tipos de datos porque ya se han definido y usado en plantillas tipos de datos personalizados", "Ruta de Tipos de Datos No Cambiada", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        End If
                    End If

                End If

                ' Each kind still unassigned gets the file named in its text box copied into the
                ' folder, and the box is repointed to the copy. This copy does not overwrite. If a
                ' file of that name already exists there, the outer Catch stops all remaining
                ' steps.
                If Not bCuentaAsignada Then
                    System.IO.File.Copy(Me.txtCuentaExplotacion.Text, System.IO.Path.Combine(selecFolder, System.IO.Path.GetFileName(Me.txtCuentaExplotacion.Text)))
                    Me.txtCuentaExplotacion.Text = System.IO.Path.Combine(selecFolder, System.IO.Path.GetFileName(Me.txtCuentaExplotacion.Text))
                    bCuentaAsignada = True
                End If
                If Not bProveedoresAsignado Then
                    System.IO.File.Copy(Me.txtProveedores.Text, System.IO.Path.Combine(selecFolder, System.IO.Path.GetFileName(Me.txtProveedores.Text)))
                    Me.txtProveedores.Text = System.IO.Path.Combine(selecFolder, System.IO.Path.GetFileName(Me.txtProveedores.Text))
                    bProveedoresAsignado = True
                End If
                If Not bTiposAsignado Then
                    System.IO.File.Copy(Me.txtTipoDocumentos.Text, System.IO.Path.Combine(selecFolder, System.IO.Path.GetFileName(Me.txtTipoDocumentos.Text)))
                    Me.txtTipoDocumentos.Text = System.IO.Path.Combine(selecFolder, System.IO.Path.GetFileName(Me.txtTipoDocumentos.Text))
                    bTiposAsignado = True
                End If
                If Not bImpuestosAsignado Then
                    System.IO.File.Copy(Me.txtImpuestos.Text, System.IO.Path.Combine(selecFolder, System.IO.Path.GetFileName(Me.txtImpuestos.Text)))
                    Me.txtImpuestos.Text = System.IO.Path.Combine(selecFolder, System.IO.Path.GetFileName(Me.txtImpuestos.Text))
                    bImpuestosAsignado = True
                End If
                If Not bTiposDatosAsignado AndAlso Not bTipoDatosNoCambiada Then
                    ' Unlike the other copies, this one overwrites a file of the same name. The
                    ' found data-types file can therefore be replaced by the current one.
                    System.IO.File.Copy(Me.TxtTiposDatos.Text, System.IO.Path.Combine(selecFolder, System.IO.Path.GetFileName(Me.TxtTiposDatos.Text)), True)
                    Me.TxtTiposDatos.Text = System.IO.Path.Combine(selecFolder, System.IO.Path.GetFileName(Me.TxtTiposDatos.Text))
                    bTiposDatosAsignado = True
                End If

                ' Sólo se establece la carpeta de configuración si ya están todos los archivos
                If bCuentaAsignada AndAlso bProveedoresAsignado AndAlso bTiposAsignado AndAlso bImpuestosAsignado AndAlso bTiposDatosAsignado Then
                    Me.txtCarpetaConfiguracion.Text = selecFolder
                Else
                    ' Reached only when the data-types path was left unchanged. Every other flag
                    ' is set by the steps above, or an exception has already left the block.
                    Me.txtCarpetaConfiguracion.Text = "Varias carpetas asignadas"
                End If

            Catch ex As Exception
                Log(ex)
            End Try

        End If

    End Sub


    ''' <summary>
    ''' The message box appears only when ObtenerLicencia returns True. The wait display is closed
    ''' before the message box is shown, and the later call to terminarEsperaPlain covers the False
    ''' path.
    ''' </summary>
    Private Sub btnObtenerLicencia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnObtenerLicencia.Click

        Dim MensajeLicencia As String = ""

        ComenzarEsperaPlain("Obteniendo licencia", "Espere un momento...")

        If CUserFact.ObtenerLicencia(MensajeLicencia) Then
            terminarEsperaPlain()
            MsgBox(MensajeLicencia, MsgBoxStyle.Exclamation, "AVISO")
        End If

        terminarEsperaPlain()

    End Sub


    ''' <summary>
    ''' Besides storing the flag, this shows the pKeyCV panel with the key settings only while the
    ''' option is on.
    ''' </summary>
    Private Sub ocrCognitivoCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ocrCognitivoCheckBox.CheckedChanged

        If bInicializado Then
            CUserFact.m_Configuracion.UtilizarOCRcognitivo = ocrCognitivoCheckBox.Checked
            pKeyCV.Visible = ocrCognitivoCheckBox.Checked
        End If

    End Sub

    ''' <summary>
    ''' The checked state is stored as it is into MostrarCuadroZoomDatos, without inverting it.
    ''' </summary>
    Private Sub DeshabilitarZoomCheckBox_CheckedChanged(sender As Object, e As EventArgs)

        If bInicializado Then
            CUserFact.m_Configuracion.MostrarCuadroZoomDatos = DeshabilitarZoomCheckBox.Checked
        End If

    End Sub

    ''' <summary>
    ''' The dialog edits the shared configuration object passed to its constructor. It is disposed
    ''' explicitly because a form shown with ShowDialog is not disposed when it closes.
    ''' </summary>
    Private Sub bMetadatosENI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bMetadatosENI.Click
        Dim FormOpcDatosMetadatosENI As New OpcionesFirmaEniForm(CUserFact.m_Configuracion, True)
        FormOpcDatosMetadatosENI.ShowDialog()
        FormOpcDatosMetadatosENI.Dispose()
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, so it runs for the button being unchecked as well as
    ''' the one being checked. Only rbLZW decides the value: 0 when LZW is checked, 1 otherwise, so
    ''' both calls store the same final value.
    ''' </summary>
    Private Sub Compresiontif_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCITT.CheckedChanged, rbLZW.CheckedChanged
        If bInicializado Then
            If rbLZW.Checked Then
                CUserFact.m_Configuracion.TipoCompresionTif = 0
            Else
                CUserFact.m_Configuracion.TipoCompresionTif = 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clearing the key and enabling both boxes first means that unchecking demo leaves an empty,
    ''' editable key. The endpoint box keeps whatever text it had. Checking fills both boxes from
    ''' zalvaLin.Demo and locks them. Nothing is written to the configuration here.
    ''' </summary>
    Private Sub cbCVDemo_CheckedChanged(sender As Object, e As EventArgs) Handles cbCVDemo.CheckedChanged

        If bInicializado Then
            textBox_OcrKey.Text = ""
            textBox_OcrKey.Enabled = True
            textBox_OcrExtremo.Enabled = True
            If cbCVDemo.Checked Then
                textBox_OcrKey.Text = zalvaLin.Demo.Key
                textBox_OcrExtremo.Text = zalvaLin.Demo.Extremo
                textBox_OcrKey.Enabled = False
                textBox_OcrExtremo.Enabled = False
                MessageBox.Show("Está usando una clave de Demo. Recuerde que no puede usarla en producción y está limitada a 500 transacciones al mes.")
            End If
        End If

    End Sub

    Private Sub chkContadorSeparador_CheckedChanged(sender As Object, e As EventArgs) Handles chkContadorSeparador.CheckedChanged
        If bInicializado Then
            ' IIf returns an Object, so 1 or 0 is stored through a late-bound conversion. Both
            ' branches are evaluated, which is harmless here because they are constants.
            CUserFact.m_Configuracion.ContadorSeparador = IIf(chkContadorSeparador.Checked, 1, 0)
        End If
    End Sub

    ''' <summary>
    ''' Same 1/0 mapping as ContadorSeparador, taken from the checkbox state.
    ''' </summary>
    Private Sub chkUSarTwain32_CheckedChanged(sender As Object, e As EventArgs) Handles chkUSarTwain32.CheckedChanged
        If bInicializado Then
            CUserFact.m_Configuracion.USarTwain32 = IIf(chkUSarTwain32.Checked, 1, 0)
        End If
    End Sub

    ''' <summary>
    ''' The panel with this service's settings is visible only while the option is on.
    ''' </summary>
    Private Sub OCRFormRecognizerCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles OCRFormRecognizerCheckBox.CheckedChanged
        If bInicializado Then
            CUserFact.m_Configuracion.UtilizarOCRFormRecognizer = OCRFormRecognizerCheckBox.Checked
            PanelFormRecognizer.Visible = OCRFormRecognizerCheckBox.Checked
        End If
    End Sub

    ''' <summary>
    ''' The endpoint, password and concepts flag are copied from their controls only when the option
    ''' is turned on. Turning it off hides the panel but leaves those stored values as they were.
    ''' </summary>
    Private Sub cbDocDigitizer_CheckedChanged(sender As Object, e As EventArgs) Handles cbDocDigitizer.CheckedChanged
        If bInicializado Then
            CUserFact.m_Configuracion.DocDigitizer = IIf(cbDocDigitizer.Checked, 1, 0)
            pDocDigitizer.Visible = cbDocDigitizer.Checked

            If cbDocDigitizer.Checked Then
                CUserFact.m_Configuracion.DocDigitizerUrl = Me.txtExtremoDocDigitizer.Text
                CUserFact.m_Configuracion.DocDigitizerPass = Me.txtKeyDocDigitizer.Text
                CUserFact.m_Configuracion.DocDigitizerConceptos = IIf(cbDocDigitizerConceptos.Checked, 1, 0)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Stores the checkbox state directly. Nothing else changes, and no panel is shown or hidden.
    ''' </summary>
    Private Sub GetConceptosFormRecognitionCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles GetConceptosFormRecognitionCheckBox.CheckedChanged
        If bInicializado Then
            CUserFact.m_Configuracion.GetConceptosOCRFormRecognizer = GetConceptosFormRecognitionCheckBox.Checked
        End If
    End Sub

End Class
