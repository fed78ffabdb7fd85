''' <summary>
''' Settings dialog whose values live under HKEY_CURRENT_USER\Software\LorviVex\WebService and reach
''' the registry only in btnAceptar_Click.
''' </summary>
Public Class FrmConfigSubidaWebApiLorvivex

    ''' <summary>
    ''' Dirty flag that every change handler below sets and the constructor clears at its end. Only
    ''' the Cancel button reads it, to decide whether to ask before closing; Accept saves and closes
    ''' without looking at it.
    ''' </summary>
    Dim hayCambios As Boolean = False
    ''' <summary>
    ''' Constructor de la classe
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        'Configuración del servicio Web
        cbEnvio.Checked = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "SENDSERVICE", False)
        ' The check boxes are saved as the strings "True" or "False", and late binding converts
        ' them back to Boolean here. If the WebService key does not exist, GetValue returns
        ' Nothing, which leaves the box unchecked.
        cbEliminarArchivo.Checked = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "DELETEFILE", False)
        cbFirmarServidor.Checked = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "SIGN", False)
        cbNoMostrarProgreso.Checked = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "MOSTRARPROGRESO", False)
        cbCrearTif.Checked = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "CREARTIF", False)
        txtUrlServicio.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "URLSERVICE", String.Empty)
        txtUsuarioServicio.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "UserSERVICE", String.Empty)
        txtPassServicio.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "PASSSERVICE", String.Empty)

        ' GetValue returns the "2" default only when the key exists but the value does not. When
        ' the whole key is missing it returns Nothing, and the If fallback supplies "2" in that
        ' case.
        tbNumReintentos.Text = If(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "REINTENTOS", "2"), "2")
        tbRetardo.Text = If(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "TEMPORIZADOR", "500"), "500")
        txtPassServicio.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "PASSSERVICE", String.Empty)
        ' The silent login runs only when all three credentials are stored. It fills the
        ' certificate list and selects the saved certificate before the user sees the form.
        If Not String.IsNullOrEmpty(txtUrlServicio.Text) And Not String.IsNullOrEmpty(txtUsuarioServicio.Text) And Not String.IsNullOrEmpty(txtPassServicio.Text) Then
            EsperaPlain.ComenzarEsperaPlain("Comprobando usuario y contraseña")
            LoginWebApi_Click(Nothing, Nothing)
            EsperaPlain.terminarEsperaPlain()
        End If
        ' Filling the controls above fires their TextChanged, CheckedChanged and
        ' SelectedIndexChanged handlers, which set the flag. Resetting it here makes only the
        ' user's own edits count as unsaved changes.
        hayCambios = False

    End Sub

    Private Sub btnAceptar_Click(sender As System.Object, e As System.EventArgs) Handles btnAceptar.Click
        ' A value that fails validation is reset to its default, and nothing is saved. The dialog
        ' stays open, so the user must press Accept again. Setting the text here also marks the
        ' form as changed.
        If Not ValidarIntentos() Then
            tbNumReintentos.Text = "2"
            Exit Sub
        End If

        If Not ValidarRetardo() Then
            tbRetardo.Text = "500"
            Exit Sub
        End If

        'Guardar datos del servicio Web
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService\", "URLSERVICE", txtUrlServicio.Text, Microsoft.Win32.RegistryValueKind.String)
        ' Registry value names are case-insensitive, so this USERSERVICE write updates the same
        ' value the constructor reads as UserSERVICE.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService\", "USERSERVICE", txtUsuarioServicio.Text, Microsoft.Win32.RegistryValueKind.String)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService\", "PASSSERVICE", txtPassServicio.Text, Microsoft.Win32.RegistryValueKind.String)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService\", "DELETEFILE", cbEliminarArchivo.Checked, Microsoft.Win32.RegistryValueKind.String)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService\", "SENDSERVICE", cbEnvio.Checked, Microsoft.Win32.RegistryValueKind.String)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService\", "SIGN", cbFirmarServidor.Checked, Microsoft.Win32.RegistryValueKind.String)

        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService\", "CREARTIF", cbCrearTif.Checked, Microsoft.Win32.RegistryValueKind.String)


        ' With no selection, the CERTIFICATE and CERTIFICATENAME values written earlier stay as
        ' they are. Choosing the default entry writes an empty serial.
        If cbCertificado.SelectedItem IsNot Nothing Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService\", "CERTIFICATE", cbCertificado.SelectedItem.serial, Microsoft.Win32.RegistryValueKind.String)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService\", "CERTIFICATENAME", cbCertificado.SelectedItem.name, Microsoft.Win32.RegistryValueKind.String)
        End If

        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService\", "MOSTRARPROGRESO", cbNoMostrarProgreso.Checked, Microsoft.Win32.RegistryValueKind.String)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService\", "REINTENTOS", tbNumReintentos.Text, Microsoft.Win32.RegistryValueKind.String)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService\", "TEMPORIZADOR", tbRetardo.Text, Microsoft.Win32.RegistryValueKind.String)


        Close()
    End Sub

    Private Sub btnCancelar_Click(sender As System.Object, e As System.EventArgs) Handles btnCancelar.Click
        If hayCambios Then
            ' OK discards the edits and closes. Cancel keeps the dialog open with the edits
            ' intact.
            If MessageBox.Show("Hay cambios sin guardar. " & vbNewLine & "¿Está seguro que desea salir?", "Atención", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.OK Then
                Close()
            End If
        Else
            Close()
        End If
    End Sub

    '*********************************************************************************************************'
    '-------------------------------- MÉTODOS QUE COMPRUEBAN CAMBIOS EN LA CONFIGURACIÓN----------------------'
    '*********************************************************************************************************'

    'MÉTODOS PARA CONFIGURACIÓN DEL SERVICIO WEB
    Private Sub txtUrlServicio_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUrlServicio.TextChanged
        hayCambios = True
    End Sub
    Private Sub txtUsuarioServicio_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUsuarioServicio.TextChanged
        hayCambios = True
    End Sub
    ''' <summary>
    ''' Envio and FirmarServidor exclude each other. Checking one clears the other, and the other's
    ''' handler then sees it unchecked, so the change stops there.
    ''' </summary>
    Private Sub cbEnvio_CheckedChanged(sender As Object, e As System.EventArgs) Handles cbEnvio.CheckedChanged
        hayCambios = True
        If cbEnvio.Checked Then
            cbFirmarServidor.Checked = False
        End If
    End Sub
    Private Sub txtPassServicio_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassServicio.TextChanged
        hayCambios = True
    End Sub

    Private Sub cbFirmarServidor_CheckedChanged(sender As Object, e As System.EventArgs) Handles cbFirmarServidor.CheckedChanged
        hayCambios = True
        If cbFirmarServidor.Checked Then
            cbEnvio.Checked = False
        End If
    End Sub

    Private Sub cbCertificado_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbCertificado.SelectedIndexChanged
        hayCambios = True
    End Sub

    Private Sub tbNumReintentos_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbNumReintentos.TextChanged
        hayCambios = True
    End Sub

    Private Sub tbRetardo_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbRetardo.TextChanged
        hayCambios = True
    End Sub

    ''' <summary>
    ''' An empty box passes validation and is saved as an empty string. For example, "300" fails the
    ''' range check, and "abc" makes CInt throw; both show the message and return False.
    ''' </summary>
    Public Function ValidarRetardo() As Boolean
        ValidarRetardo = True
        Try
            If tbRetardo.Text = "" Then
                Exit Function
            End If
            Dim valor As Integer = CInt(tbRetardo.Text)

            If valor < 500 OrElse valor > 5000 Then
                ValidarRetardo = False
                MsgBox("El valor de Retaro deber ser entre 500 y 5000")
            End If

        Catch ex As Exception
            ValidarRetardo = False
            MsgBox("El valor de Retaro deber ser entre 500 y 5000")
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as ValidarRetardo, with a 1 to 5 range: "0" or "6" fails, and empty text
    ''' passes.
    ''' </summary>
    Public Function ValidarIntentos() As Boolean
        ValidarIntentos = True
        Try
            If tbNumReintentos.Text = "" Then
                Exit Function
            End If
            Dim valor As Integer = CInt(tbNumReintentos.Text)

            If valor < 1 OrElse valor > 5 Then
                ValidarIntentos = False
                MsgBox("El valor de Reintentos deber ser entre 1 y 5")
            End If

        Catch ex As Exception
            ValidarIntentos = False
            MsgBox("El valor de Reintentos deber ser entre 1 y 5")
        End Try
    End Function

    ''' <summary>
    ''' The body contains no Await, so it runs to completion synchronously. This is why the
    ''' constructor can bracket it with the wait indicator.
    ''' </summary>
    Private Async Sub LoginWebApi_Click(ByVal sender As Object, ByVal e As EventArgs) Handles loginWebApi.Click
        Dim login = PriviTix.DLLCOM.CUserFact.LoginWebApi(txtUrlServicio.Text, txtUsuarioServicio.Text, txtPassServicio.Text)
        ' The list is cleared before the result is checked, so a failed login leaves it empty as
        ' well as disabled.
        cbCertificado.Items.Clear()
        cbCertificado.ValueMember = "serial"
        cbCertificado.DisplayMember = "name"
        ' The returned value is kept as login and later passed to CertificatesWebApi. It counts as
        ' success only when it is non-empty and does not read as a number.
        If Not Char.IsNumber(login) And Not String.IsNullOrEmpty(login) Then
            'el login ha sido correcto

            If cbFirmarServidor.Checked Then
                ' The combo is enabled only when server signing is checked. Otherwise it keeps
                ' whatever enabled state it already had.
                cbCertificado.Enabled = True

            End If
            'comprobamos los certificados disponibles
            Dim certificados = PriviTix.DLLCOM.CUserFact.CertificatesWebApi(txtUrlServicio.Text, txtUsuarioServicio.Text, login)

            ' A default entry with an empty serial goes at index 0. If the stored CERTIFICATE is
            ' empty, or the value is missing (so GetValue returns String.Empty), this entry is the
            ' one selected.
            certificados.Insert(0, New PriviTix.DLLCOM.CUserFact.CertificateWebApi() With {.name = "Certificado por defecto", .serial = ""})
            For Each cer In certificados
                cbCertificado.Items.Add(cer)
                ' The registry is read again for each certificate, and the last entry whose serial
                ' matches is the one left selected. If the key is missing, GetValue returns
                ' Nothing, nothing matches, and nothing is selected.
                If cer.serial.Equals(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "CERTIFICATE", String.Empty)) Then
                    cbCertificado.SelectedItem = cer
                End If
            Next
        Else
            'el login No ha sido correcto
            cbCertificado.Enabled = False
            Exit Sub
        End If

    End Sub

End Class
