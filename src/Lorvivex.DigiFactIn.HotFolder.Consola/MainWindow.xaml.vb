''' <summary>
''' Interaction logic for MainWindow.xaml
''' </summary>
Public Class MainWindow
    ''' <summary>
    ''' Factory used only by the two file-based constructors to load a configuration from disk.
    ''' </summary>
    Private Conf As New HotFolder.Config.FactoriaHotFolderConfig
    ''' <summary>
    ''' Configuration being edited; every constructor sets it, and the fill, update and accept steps
    ''' all read or write it.
    ''' </summary>
    Public MeConf As HotFolder.Config.HotFolderConfig

    Public Sub New()
        InitializeComponent()
        ' A blank configuration is not pushed into the form, so the fields keep their XAML
        ' defaults.
        MeConf = New HotFolder.Config.HotFolderConfig
    End Sub

    Public Sub New(rutArchivoConfiguracion As String)
        InitializeComponent()
        MeConf = Conf.ObtenerConfiguracionArchivo(rutArchivoConfiguracion)
        RellenarCampos()
        ' When an existing file is edited, the name field is locked while the other fields stay
        ' editable.
        NombreHotFolder.IsEnabled = False
    End Sub

    Public Sub New(rutArchivoConfiguracion As String, EsCopia As Boolean)
        InitializeComponent()
        MeConf = Conf.ObtenerConfiguracionArchivo(rutArchivoConfiguracion)
        ' A copy keeps the device settings from the file but clears the name and the monitored
        ' folder, so those two fields start empty and the name stays editable.
        If EsCopia Then
            MeConf.NombreHotFolder = String.Empty
            MeConf.RutaCarpetaMonitorizar = String.Empty
        End If
        RellenarCampos()
    End Sub

    Private Sub SelectSinProcesardirectoryBtn_Click(sender As Object, e As RoutedEventArgs)
        SinProcesarTextbox.Text = ObtenerCarpetaSeleccionada(SinProcesarTextbox.Text)
    End Sub

    ''' <summary>
    ''' Returns the chosen folder, or strOrigen unchanged if the dialog is cancelled; a non-empty
    ''' strOrigen preselects that folder in the dialog.
    ''' </summary>
    Private Function ObtenerCarpetaSeleccionada(strOrigen As String) As String
        Dim strSalida As String = strOrigen
        Dim dialog As New System.Windows.Forms.FolderBrowserDialog
        If Not String.IsNullOrEmpty(strSalida) Then
            dialog.SelectedPath = strSalida
        End If
        If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            strSalida = dialog.SelectedPath
        End If

        Return strSalida
    End Function

    Private Sub AceptarBtn_Click(sender As Object, e As RoutedEventArgs)
        ' Form values are copied into MeConf before validation, so validation checks what the user
        ' typed; if validation fails, MeConf still holds the edited values and the window stays
        ' open.
        ActualizarConfiguracion()
        Dim resultado As String = MeConf.ValidarConfiguracion()
        ' Only the exact text Ok counts as valid; any other returned text is shown to the user as
        ' the reason.
        If resultado = "Ok" Then
            MeConf.GuardarConfiguracion()
            Me.Close()
        Else
            MessageBox.Show("Configuración No Valida: " & vbCr & resultado, "Configuración no valida", MessageBoxButton.OK, MessageBoxImage.Information)
        End If

    End Sub

    Private Sub CancelarBtn_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Empty values in MeConf leave the matching control untouched, so XAML defaults survive
    ''' instead of being blanked.
    ''' </summary>
    Private Sub RellenarCampos()

        If Not String.IsNullOrEmpty(MeConf.NombreHotFolder) Then
            NombreHotFolder.Text = MeConf.NombreHotFolder
        End If
        If Not String.IsNullOrEmpty(MeConf.RutaCarpetaMonitorizar) Then
            SinProcesarTextbox.Text = MeConf.RutaCarpetaMonitorizar
        End If
        If Not String.IsNullOrEmpty(MeConf.DispositivoDefecto.MetadatoProductorPdf) Then
            Productor.Text = MeConf.DispositivoDefecto.MetadatoProductorPdf
        End If
        If Not String.IsNullOrEmpty(MeConf.DispositivoDefecto.MetadatoAplicacionPdf) Then
            Aplicacion.Text = MeConf.DispositivoDefecto.MetadatoAplicacionPdf
        End If
        If Not String.IsNullOrEmpty(MeConf.DispositivoDefecto.Certificado) Then
            Certificado.Text = MeConf.DispositivoDefecto.Certificado
        End If
        If Not String.IsNullOrEmpty(MeConf.DispositivoDefecto.UsuarioDispositivo) Then
            UsuarioWindows.Text = MeConf.DispositivoDefecto.UsuarioDispositivo
        End If
        If Not String.IsNullOrEmpty(MeConf.DispositivoDefecto.PassWordEncriptacion) Then
            Contrasenna.Password = MeConf.DispositivoDefecto.PassWordEncriptacion
        End If
    End Sub

    ''' <summary>
    ''' Inverse of RellenarCampos, but unconditional: an empty control writes an empty string over
    ''' the stored value.
    ''' </summary>
    Private Sub ActualizarConfiguracion()
        MeConf.NombreHotFolder = NombreHotFolder.Text
        MeConf.RutaCarpetaMonitorizar = SinProcesarTextbox.Text
        MeConf.DispositivoDefecto.MetadatoProductorPdf = Productor.Text
        MeConf.DispositivoDefecto.MetadatoAplicacionPdf = Aplicacion.Text
        MeConf.DispositivoDefecto.Certificado = Certificado.Text
        MeConf.DispositivoDefecto.UsuarioDispositivo = UsuarioWindows.Text
        MeConf.DispositivoDefecto.PassWordEncriptacion = Contrasenna.Password
    End Sub

    ''' <summary>
    ''' Reads device data from PDFs using the folder and password currently typed in the form, not
    ''' the values in MeConf; MeConf itself changes only when the accept button is pressed.
    ''' </summary>
    Private Sub GetDatosPdf_Click(sender As Object, e As RoutedEventArgs)
        ' The shared UsePdfSing slot gets a fresh instance on every click, before the helper is
        ' created.
        UseLibrerias.UsePdfSing = New ntnUsePdfSing
        Dim objAuxiliarPdfSign As New CargarDatosDesdePDFHelper(SinProcesarTextbox.Text, Contrasenna.Password)
        objAuxiliarPdfSign.ObtenerDatosPDF()
        ' Only non-empty values read from the PDF replace what is in the form, so missing data
        ' keeps the user's entries.
        If Not String.IsNullOrEmpty(objAuxiliarPdfSign.DispositivoPDF.MetadatoProductorPdf) Then
            Productor.Text = objAuxiliarPdfSign.DispositivoPDF.MetadatoProductorPdf
        End If
        If Not String.IsNullOrEmpty(objAuxiliarPdfSign.DispositivoPDF.MetadatoAplicacionPdf) Then
            Aplicacion.Text = objAuxiliarPdfSign.DispositivoPDF.MetadatoAplicacionPdf
        End If
        If Not String.IsNullOrEmpty(objAuxiliarPdfSign.DispositivoPDF.Certificado) Then
            Certificado.Text = objAuxiliarPdfSign.DispositivoPDF.Certificado
        End If
        If Not String.IsNullOrEmpty(objAuxiliarPdfSign.DispositivoPDF.UsuarioDispositivo) Then
            UsuarioWindows.Text = objAuxiliarPdfSign.DispositivoPDF.UsuarioDispositivo
        End If
        If Not String.IsNullOrEmpty(objAuxiliarPdfSign.DispositivoPDF.PassWordEncriptacion) Then
            ' The password typed by the user can be replaced here by the value read from the PDF.
            Contrasenna.Password = objAuxiliarPdfSign.DispositivoPDF.PassWordEncriptacion
        End If
    End Sub
End Class
