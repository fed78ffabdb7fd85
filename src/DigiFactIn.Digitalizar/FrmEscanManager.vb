''' <summary>
''' Main window that starts the scanning of documents through the DigiFactIn component. It loads the
''' document types and the target folder from the component's configuration, then passes the chosen
''' type and folder to DigitalizarFacturas. If the component cannot be created, the constructor sets
''' bCerrar and the Shown handler closes the window. Optional buttons and the mode group appear
''' according to appSettings keys. Per-user state (selected centre, signing and upload flags,
''' certificate name) lives in the current user's registry. Modal dialogs opened here are disposed
''' after use, and dependent controls are refreshed when they close.
''' </summary>
Public Class FrmEscanManager
    ''' <summary>
    ''' Untyped, so it is used late-bound. It holds the working list of document types, which the
    ''' editing dialog may replace.
    ''' </summary>
    Private TiposDocumentos
    Private bCerrar As Boolean
    Private DigiFactin As PriviTix.DLLCOM.CUserFact
    Private tooltip As ToolTip = New ToolTip()

    Public Sub New()
        MyBase.New()

        '  Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

        Try
            Try
                DigiFactin = New PriviTix.DLLCOM.CUserFact("DigiFactIn.Digitalizar")
            Catch ex As Exception
                MessageBox.Show("Imposible localizar DigiFactIn en el sistema, " & vbNewLine & vbNewLine &
                                "Por favor, revise la instalación DigiFactIn" & vbNewLine &
                                "y vuelva a instalarlo si fuera necesario", "DigiFactIn No Localizado",
                                 MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Exit Sub leaves the whole constructor, so verificarSubida and
                ' VerificarDocDigitizer are skipped and DigiFactin stays Nothing. The Shown
                ' handler then closes the form.
                bCerrar = True
                Exit Sub
            End Try

            TiposDocumentos = DigiFactin.TiposDocumentos
            cargarTiposDocumentos()

            ' "Factura Electrónica" is never added to the list, so it keeps index 0. If FindStringExact
            ' finds no match it returns -1, which clears the selection.
            If DigiFactin.Configuracion.TipoDocumento <> "Factura Electrónica" Then
                ComboTipoDocumento.SelectedIndex =
                    ComboTipoDocumento.FindStringExact(DigiFactin.Configuracion.TipoDocumento)
            End If

            ' Set before the appSettings loop so that, when the mode group is enabled,
            ' SetModeTypeVars can replace it with a subfolder for the selected centre.
            txtCarpetaNoProcesadas.Text = DigiFactin.Configuracion.NoProcesadas
            If System.Environment.Is64BitProcess Then
                Me.Text = Me.Text & " x64"
            End If

            For Each key As String In System.Configuration.ConfigurationManager.AppSettings.Keys
                Select Case key
                    Case "ModeTypeEnabled"
                        ' The setting text is converted to Boolean, so values such as "True" or
                        ' "False" work. Any other text throws, which the outer Catch reports, and
                        ' the remaining keys are skipped.
                        Dim show As Boolean = System.Configuration.ConfigurationManager.AppSettings.Item(key)
                        gbModeType.Visible = show

                        If show Then
                            RellenarComboModo()
                            ' verificarSubida may overwrite this label later in the constructor
                            ' when signing or upload is enabled.
                            lCertificado.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "CERTIFICATENAME", String.Empty)
                        End If
                    Case "OpcionesEnabled"
                        bOpciones.Visible = System.Configuration.ConfigurationManager.AppSettings.Item(key)

                    Case "TiposDocumentosEnabled"
                        btnEdTipoDoc.Visible = System.Configuration.ConfigurationManager.AppSettings.Item(key)

                    Case "SubidaWebApiEnabled"
                        btnSubida.Visible = System.Configuration.ConfigurationManager.AppSettings.Item(key)

                    Case "CambiarCarpetaEnabled"
                        CmdSelCarpetaSinProcesar.Visible = System.Configuration.ConfigurationManager.AppSettings.Item(key)
                End Select
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        ' These run even after an error caught by the outer Catch, but not after the early Exit
        ' Sub above.
        verificarSubida()
        VerificarDocDigitizer()
    End Sub

    Private Sub VerificarDocDigitizer()
        btnDocDigitizer.Visible = DigiFactin.Configuracion.DocDigitizer
    End Sub

    Private Sub RellenarComboModo()
        For Each CuentaExplotacion As PriviTix.DLLCOM.CCuentaExplotacion In DigiFactin.CuentasExplotacion
            If Not IsNothing(CuentaExplotacion.Centros) Then
                For Each Centro As PriviTix.DLLCOM.CCuentaExplotacion.CCentro In CuentaExplotacion.Centros
                    cbModeType.Items.Add(Centro)
                    ' Setting SelectedItem below raises SelectedIndexChanged, which writes the
                    ' code back to the registry and recomputes the folder. If several centres
                    ' match, the last one stays selected.
                    If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\Mode", "Type", 0) = Centro.Codigo Then
                        cbModeType.SelectedItem = Centro
                    End If
                Next
            End If
        Next
        ' Covers the case where the selection was not changed in the loop. For example,
        ' NoProcesadas "C:\Scan" and centre "Norte" give "C:\Scan\Norte".
        SetModeTypeVars()
    End Sub

    Public Sub cargarTiposDocumentos()
        Dim TipoDoc
        'Recorrer los tipos de documentos
        ComboTipoDocumento.Items.Clear()
        ' TipoDoc is late-bound, so each item must expose a tipo member at run time.
        For Each TipoDoc In TiposDocumentos
            If (TipoDoc.tipo <> "Factura Electrónica") Then ComboTipoDocumento.Items.Add(TipoDoc)
        Next
        ' When the list is empty nothing is selected.
        If ComboTipoDocumento.Items.Count > 0 Then
            ComboTipoDocumento.SelectedIndex = 0
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object,
                              ByVal e As System.EventArgs) Handles Button1.Click
        Dim resultado As Integer
        ' SelectedItem is Nothing when the list is empty. The exception text is shown only for a
        ' positive result with a non-empty UltimaExcepcion.
        resultado = DigiFactin.DigitalizarFacturas(ComboTipoDocumento.SelectedItem, txtCarpetaNoProcesadas.Text)
        If resultado > 0 AndAlso Not String.IsNullOrEmpty(DigiFactin.UltimaExcepcion) Then
            MessageBox.Show("Excepción: " & DigiFactin.UltimaExcepcion, "Excepciones en DigiFactIn")
        End If
    End Sub

    Private Sub CmdSelCarpetaSinProcesar_Click(sender As System.Object, e As System.EventArgs) Handles CmdSelCarpetaSinProcesar.Click
        Dim FBDialog As FolderBrowserDialog = New FolderBrowserDialog()

        ' The dialog always starts at My Documents, not at the folder currently shown.
        FBDialog.SelectedPath = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        FBDialog.ShowNewFolderButton = True
        FBDialog.Description = "Seleccione Carpeta para guardar las imagenes digitalizadas"

        If FBDialog.ShowDialog() = DialogResult.OK Then
            txtCarpetaNoProcesadas.Text = FBDialog.SelectedPath
        End If

    End Sub

    Private Sub btnEdTipoDoc_Click(sender As System.Object, e As System.EventArgs) Handles btnEdTipoDoc.Click
        ' The list is replaced only on OK. Any other result keeps the current list and selection
        ' untouched.
        Dim frmtipoDoc As New FrmEdTiposDocumentos(TiposDocumentos)
        If frmtipoDoc.ShowDialog = DialogResult.OK Then

            TiposDocumentos = frmtipoDoc.TiposDocumentos
            cargarTiposDocumentos()
        End If
        ' Forms shown with ShowDialog are not disposed on close, so they are disposed here.
        frmtipoDoc.Dispose()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub bOpciones_Click(sender As Object, e As EventArgs) Handles bOpciones.Click
        DigiFactin.MostrarFormOpciones()
    End Sub

    Private Sub FrmEscanManager_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The flag set in the constructor takes effect only once the window has been shown.
        If bCerrar Then
            Me.Close()
        End If
    End Sub

    Private Sub btnSubida_Click(sender As Object, e As EventArgs) Handles btnSubida.Click
        Dim frm As FrmConfigSubidaWebApiLorvivex = New FrmConfigSubidaWebApiLorvivex()
        frm.ShowDialog()
        frm.Dispose()

        ' The configuration dialog may have changed the registry flags, so the icon and
        ' certificate label are re-read.
        verificarSubida()
    End Sub

    Private Sub verificarSubida()
        Dim firmar As Boolean = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "SIGN", False)
        Dim subirWs As Boolean = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "SENDSERVICE", False)

        ' If neither flag is set, only the icon changes, and the certificate label keeps its
        ' previous text.
        If firmar Or subirWs Then
            btnSubida.Image = My.Resources.Subir
            lCertificado.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "CERTIFICATENAME", String.Empty)
            ' Clearing first keeps repeated calls from leaving stale tooltips.
            tooltip.RemoveAll()
            tooltip.SetToolTip(lCertificado, lCertificado.Text)
        Else
            btnSubida.Image = My.Resources.Nosubir
        End If
    End Sub

    Private Sub SetModeTypeVars()
        ' Without a selected centre the folder text is left as it is.
        If cbModeType.SelectedItem Is Nothing Then Exit Sub
        txtCarpetaNoProcesadas.Text = IO.Path.Combine(DigiFactin.Configuracion.NoProcesadas, CType(cbModeType.SelectedItem, PriviTix.DLLCOM.CCuentaExplotacion.CCentro).NombreCentro)
    End Sub

    Private Sub cbModeType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbModeType.SelectedIndexChanged
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\Mode", "Type", CType(cbModeType.SelectedItem, PriviTix.DLLCOM.CCuentaExplotacion.CCentro).Codigo)
        SetModeTypeVars()
    End Sub

    Private Sub btnDocDigitizer_Click(sender As Object, e As EventArgs) Handles btnDocDigitizer.Click
        Dim frm As PriviTix.FrmDocDigitizer = New PriviTix.FrmDocDigitizer()
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Sub FrmEscanManager_Enter(sender As Object, e As EventArgs) Handles Me.Enter

    End Sub

    Private Sub FrmEscanManager_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' The guard covers a failed construction, when this event can still fire before the form
        ' closes. Visibility is re-read each time the window is activated, so changes made in
        ' other windows show up.
        If DigiFactin Is Nothing Then Exit Sub
        VerificarDocDigitizer()
    End Sub

End Class
