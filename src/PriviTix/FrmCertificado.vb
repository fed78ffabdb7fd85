''' <summary>
''' Dialog for choosing the digital certificate held in the shared configuration object
''' DLLCOM.CUserFact.m_Configuracion. Each way of choosing (typing, browsing for a .pfx file,
''' exporting through LorroRa.CertificarDoc into the user configuration folder, or its selection
''' call) ends by setting txtCertificado.Text, and its TextChanged handler passes that path to
''' AsignarCertificado. The constructor fills the box before setting bInicializado, so the initial
''' load is not reassigned. GuardarCambios is called only from the Aceptar button.
''' </summary>
Friend Class FrmCertificado

    Public Sub New()


        InitializeComponent()

        System.Windows.Forms.Application.EnableVisualStyles()

        ' Setting Text raises TextChanged here, but bInicializado is still False, so the handler
        ' skips AsignarCertificado.
        txtCertificado.Text = DLLCOM.CUserFact.m_Configuracion.Certificado

        ' The RTF help text is a string resource, turned into UTF-8 bytes so LoadFile can read it
        ' from a stream.
        Dim resourceAsBytes As [Byte]() = System.Text.Encoding.UTF8.GetBytes(My.Resources.Certificado)
        Dim memoryStream As New System.IO.MemoryStream(resourceAsBytes)
        rtBInfo.LoadFile(memoryStream, RichTextBoxStreamType.RichText)
        bInicializado = True

    End Sub

    ''' <summary>
    ''' The field initializer runs before the constructor body, so this stays False for the whole of
    ''' construction.
    ''' </summary>
    Dim bInicializado As Boolean = False
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        DLLCOM.CUserFact.m_Configuracion.GuardarCambios()
    End Sub

    Private Sub btnBuscarCertificado_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBuscarCertificado.Click
        Dim dialog As New System.Windows.Forms.OpenFileDialog()
        dialog.Filter = "Certificados PKCS #12 (*.pfx)|*.pfx|Todos los archivos (*.*)|*.*"
        dialog.Title = "Seleccione un certificado digital"
        If (dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            txtCertificado.Text = dialog.FileName
        End If

    End Sub

    Private Sub btnSelecCert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelecCert.Click
        Dim certificadorDoc As New LorroRa.CertificarDoc
        Dim iRes As Integer


        Dim tuCertificado As String = System.IO.Path.Combine(DirectorioConfiguracionUsuario(), "CertificadoAportado.pfx")

        iRes = certificadorDoc.ExportarCertificado(tuCertificado)

        ' A positive result means failure; code 5 is not shown to the user.
        If iRes > 0 Then
            If Not iRes = 5 Then
                MessageBox.Show(certificadorDoc.UltimoError(), "Seleccionar Certificado")
            End If
        Else
            ' On success the exported file is used only if it exists on disk.
            If System.IO.File.Exists(System.IO.Path.Combine(DirectorioConfiguracionUsuario(), "CertificadoAportado.pfx")) Then
                txtCertificado.Text = System.IO.Path.Combine(DirectorioConfiguracionUsuario(), "CertificadoAportado.pfx")
            End If
        End If

    End Sub

    Private Sub btSelectCert2_Click(sender As System.Object, e As System.EventArgs) Handles btSelectCert2.Click
        Dim certificadorDoc As New LorroRa.CertificarDoc
        Dim miCertificado As String = Nothing

        ' Same convention: a positive result is an error, and otherwise the box takes whatever
        ' miCertificado holds after the call.
        If certificadorDoc.SeleccionarCertificado(miCertificado) > 0 Then
            MessageBox.Show(certificadorDoc.UltimoError())
        Else
            txtCertificado.Text = miCertificado
        End If
    End Sub

    Private Sub txtCertificado_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCertificado.TextChanged
        If bInicializado Then
            Try
                Me.Cursor = Cursors.WaitCursor
                ' The Finally block restores the arrow cursor even if assignment throws; the
                ' exception still propagates.
                DLLCOM.CUserFact.m_Configuracion.AsignarCertificado(txtCertificado.Text)
            Finally
                Me.Cursor = Cursors.Arrow
            End Try
        End If

    End Sub

    Private Sub lnlbManual_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnlbManual.LinkClicked
        ' The quotes keep the path whole, since the file name contains spaces.
        System.Diagnostics.Process.Start(ControlChars.Quote + System.IO.Path.Combine(PathDigiFactIn(), "Manuales/Obtención de certificado.pdf") + ControlChars.Quote)

    End Sub

    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        ' Escape closes the form without calling GuardarCambios.
        If keyData = Keys.Escape Then
            Me.Close()
            Return True
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function

    Private Sub FrmCertificado_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.Text = DLLCOM.CUserFact.m_Configuracion.NombrePrograma & " Certificado Digital"
        Dim pathCarpeta As String = PathDigiFactIn()
        ' The icon and the color share one Try, so if the icon fails to load, the color is not
        ' applied either; the error is only logged.
        Try
            Dim pathFichero As String = System.IO.Path.Combine(pathCarpeta, DLLCOM.CUserFact.m_Configuracion.Icono)
            Dim icono As System.Drawing.Icon = New System.Drawing.Icon(pathFichero)
            MyBase.Icon = icono
            BackColor = CType(New ColorConverter().ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo), Color)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
End Class
