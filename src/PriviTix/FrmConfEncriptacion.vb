' Collects the PDF owner and user passwords, refuses to save until both are filled in and each
' matches its confirmation box, then encrypts them with the shared key and IV into the
' configuration object passed to the constructor and saves it.
Imports PriviTix.DLLCOM

Public Class FrmConfEncriptacion

    ''' <summary>
    ''' Set only by the constructor; the save handler writes both encrypted passwords into it.
    ''' </summary>
    Private _currentConfigurationClass As CConfiguracion

    Public Sub New(currentConfigurationClass As CConfiguracion)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        _currentConfigurationClass = currentConfigurationClass

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' The checks run in order, and the first one that fails shows its message and exits
        ' without changing the configuration.
        If String.IsNullOrEmpty(txtPasswordPropietario.Text) OrElse String.IsNullOrEmpty(txtPasswordUsuario.Text) Then
            MsgBox("Debe especificar tanto la contraseña de Propietario como la de Usuario", MsgBoxStyle.Exclamation, "Especifique las dos contraseñas")
            Exit Sub
        ElseIf String.IsNullOrEmpty(txtConfirmacionPasswordPropietario.Text) OrElse Not String.Equals(txtPasswordPropietario.Text, txtConfirmacionPasswordPropietario.Text) Then
            MsgBox("No ha confirmado bien la contraseña de Propietario" & vbCrLf & "Vuelva a escribir la confirmación de la contraseña de Propietario", MsgBoxStyle.Exclamation, "Confirme la contraseña de Propietario")
            Exit Sub
        ElseIf String.IsNullOrEmpty(txtConfirmacionPasswordUsuario.Text) OrElse Not String.Equals(txtPasswordUsuario.Text, txtConfirmacionPasswordUsuario.Text) Then
            MsgBox("No ha confirmado bien la contraseña de Usuario" & vbCrLf & "Vuelva a escribir la confirmación de la contraseña de Usuario", MsgBoxStyle.Exclamation, "Confirme la contraseña de Usuario")
            Exit Sub
        Else
            ' Only the encrypted text is stored; both passwords use the same Key and IV.
            _currentConfigurationClass.PdfEncriptarContrasenaPropetario = M_Encriptar.Encriptar(txtPasswordPropietario.Text, M_Global.Key, M_Global.IV)
            _currentConfigurationClass.PdfEncriptarContrasenaUsuario = M_Encriptar.Encriptar(txtPasswordUsuario.Text, M_Global.Key, M_Global.IV)
            ' Changes are saved before the form closes.
            _currentConfigurationClass.GuardarCambios()
            Me.Close()
        End If
    End Sub

End Class
