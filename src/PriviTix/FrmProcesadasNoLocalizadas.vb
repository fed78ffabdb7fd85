' Shows a notice, built from a rich-text resource with the given folder path inserted, and asks
' whether to continue with a new folder or close. If continuing, the chosen folder must exist.
' When the licence sets a document limit, the local control data is loaded or created from a file
' under that folder and the per-year counts are saved. Both options end with DialogResult OK; only
' a validation failure or an error keeps the form open.
Imports System.IO

Friend Class FrmProcesadasNoLocalizadas


    Public Sub New(ByVal ruta As String)
        MyBase.New()
        Me.InitializeComponent()
        System.Windows.Forms.Application.EnableVisualStyles()
        ' The resource is loaded as RTF, where a backslash starts a control word, so each
        ' backslash in the path is doubled; C:\Docs becomes C:\\Docs and displays as C:\Docs.
        Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(My.Resources.ProcesadasNoAccesibles.Replace("%ruta%", ruta.Replace("\", "\\")))
        Dim stream As MemoryStream = New MemoryStream(byteArray)
        Me.rtbTextoInfo.LoadFile(stream, RichTextBoxStreamType.RichText)
    End Sub

    ''' <summary>
    ''' Handles both radio buttons, so the path box and browse button are enabled only while the
    ''' continue option is checked.
    ''' </summary>
    Private Sub rbContinuarConDigiFactIn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbContinuarConDigiFactIn.CheckedChanged, rbCerrarDigiFactIn.CheckedChanged

        Me.txtNuevaRuta.Enabled = Me.rbContinuarConDigiFactIn.Checked
        Me.btnSelCarpetaProcesadas.Enabled = Me.rbContinuarConDigiFactIn.Checked
    End Sub

    Private Sub btnSelCarpetaProcesadas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelCarpetaProcesadas.Click
        Dim folderBrowser As FolderBrowserDialog = New FolderBrowserDialog()
        folderBrowser.ShowNewFolderButton = True
        folderBrowser.Description = "Seleccione Carpeta para guardar las Procesadas"
        ' Preselects the typed path only if it names an existing folder; otherwise the dialog
        ' opens at its default location.
        If ((String.IsNullOrEmpty(Me.txtNuevaRuta.Text) = False) AndAlso Directory.Exists(Me.txtNuevaRuta.Text)) Then
            folderBrowser.SelectedPath = Me.txtNuevaRuta.Text
        End If
        If (folderBrowser.ShowDialog() = DialogResult.OK) Then
            Me.txtNuevaRuta.Text = folderBrowser.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' On any exception the error is logged and shown, and the form stays open so the user can
    ''' retry.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        If Me.rbContinuarConDigiFactIn.Checked Then
            Dim maxDocsAlcanzado As Boolean
            Dim maxDocsSuperado As Boolean
            Dim pathFic As String 'Dummy que no usaremos
            Dim nsPrefixFichero As String
            Try

                ' An empty or missing folder stops here and leaves the form open.
                If ((Me.txtNuevaRuta.Text.Length = 0) OrElse (Directory.Exists(Me.txtNuevaRuta.Text) = False)) Then
                    MessageBox.Show("Para continuar debe indicar una nueva ruta para guardar la base de datos DigiFactIn. Ruta no encontrada" + vbCr + Me.txtNuevaRuta.Text, "DigiFactIn", MessageBoxButtons.OK)
                    Return
                End If


                ' A limit of zero or less skips loading the control data and checking the counts
                ' entirely.
                If (EstadoLicencia.MaxDocumentos > 0) Then 'Chequear limite y Licencia
                    maxDocsAlcanzado = False
                    maxDocsSuperado = False
                    Dim pathFicLoteCtrl As String = System.IO.Path.Combine(Me.txtNuevaRuta.Text, "indx\000000000000")
                    Dim CargadoLocal = False
                    ' If the control file exists under the new folder, it is loaded from there;
                    ' otherwise the local control data is created without it.
                    If (File.Exists(pathFicLoteCtrl)) Then
                        CargadoLocal = cargaXmlDeArchivoControlLocal(M_Global.xmlFicControlLiteLocal, pathFicheroControlLiteLocal, pathFic, nsPrefixFichero, M_Global.xmlFicControlLiteBD, pathFicLoteCtrl)
                    Else
                        'Si el fichero de control local no existe, entonces lo creamos hereando los 'registrosPorAnno'
                        'a partir del xmlDocClasif
                        CargadoLocal = cargaXmlDeArchivoControlLocalCuandoNoExisteXmlControlBD(M_Global.xmlFicControlLiteLocal, pathFicheroControlLiteLocal, pathFic, nsPrefixFichero, pathFicLoteCtrl)
                    End If
                    ' Counts are saved only when the control data loaded, under a wait indicator.
                    If (CargadoLocal) Then
                        ComenzarEsperaPlain("Cargando contenido...")
                        M_Global.guardarMaxDocsRegistDigitPorAnnoLite(Me.txtNuevaRuta.Text, M_Global.xmlFicControlLiteLocal, M_Global.xmlFicControlLiteLocal, maxDocsAlcanzado, maxDocsSuperado, pathFic, pathFicheroControlLiteLocal, pathFicLoteCtrl)
                        terminarEsperaPlain()
                    End If

                End If


            Catch ex As Exception
                QuararelLog.LogServidor(ex.ToString)

                MessageBox.Show(ex.ToString, "DigiFactIn", MessageBoxButtons.OK)
                Return
            End Try
        End If
        ' Reached for either option, so callers must read the radio buttons to know which was
        ' chosen.
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub FrmProcesadasNoLocalizadas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim cColor As New ColorConverter
            ' Converts the configured colour string to a Color; if conversion fails, the error is
            ' logged and the default back colour stays.
            Me.BackColor = cColor.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo)

        Catch w As Exception

            Log(w)
        End Try
    End Sub
End Class
