''' <summary>
''' A dialog for choosing, adding and removing a supplier's bank account codes (CCC), and for
''' setting each account's factoring flag. The constructor copies the supplier's account array so
''' Cancel can restore it. It then tries to match an approximate account string to a stored account
''' and fills the combo box with the stored accounts. Accept, and leaving the combo with typed text,
''' both check a 20-digit code by recomputing its two control digits, then add it if new and select
''' it. bCambiosGuardados records whether the account list changed, and CuentaSeleccionada holds the
''' chosen account for the caller.
''' </summary>
Friend Class FrmCuentas

  ''' <summary>
  ''' Supplier whose Cuentas array this form reads and changes in place.
  ''' </summary>
  Private Proveedor As DLLCOM.CProveedor
  ''' <summary>
  ''' Account chosen in the dialog, read by the caller after it closes; Nothing when no account
  ''' could be matched or selected.
  ''' </summary>
  Public CuentaSeleccionada As DLLCOM.CProveedor.CCodigoCuentaCliente
  ''' <summary>
  ''' Set True whenever an account is added or deleted, and reset to False on Cancel.
  ''' </summary>
  Friend bCambiosGuardados As Boolean = False
  ''' <summary>
  ''' Copy of the supplier's account array taken on entry, put back by btnCancelar_Click.
  ''' </summary>
  Private cuentasAnteriores() As DLLCOM.CProveedor.CCodigoCuentaCliente


  Sub New(prov As DLLCOM.CProveedor, ByVal AproximacionCuenta As String)
    InitializeComponent()
    System.Windows.Forms.Application.EnableVisualStyles()

    Proveedor = prov

    If Proveedor.Cuentas IsNot Nothing Then
      ' Array.Clone copies only the array, so the account objects inside it are still shared with
      ' Proveedor.
      cuentasAnteriores = CType(Proveedor.Cuentas.Clone, DLLCOM.CProveedor.CCodigoCuentaCliente())
    End If

    If Not String.IsNullOrEmpty(AproximacionCuenta) Then

      Dim CuentaAnalizar As String = M_Utilidades.EsNumero(AproximacionCuenta, True)
      ' Analizar si es un CCC erroneo y si lo Corrige a veces el Reconocimiendo Deja el DC en 1 numero anterior 
      ' Y al ponerlo en el combotext lo cambia antes de pasarlo como argumento

      Dim banco, Sucursal, DC, Cuenta As String
      Dim cta As DLLCOM.CProveedor.CCodigoCuentaCliente

      ' Codes that are not 20 digits long are matched on fragments. A 15-digit input
      ' "123456789012345" first looks for an account starting with "1234", then for one ending
      ' with "9012345".
      If Len(CuentaAnalizar) <> 20 Then
        If CuentaAnalizar.Length > 3 AndAlso Proveedor.ObtenCuentaEmpezandoPor(CuentaAnalizar.Substring(0, 4), cta) Then
          CuentaSeleccionada = cta
        ElseIf CuentaAnalizar.Length > 7 AndAlso
               Proveedor.ObtenCuentaAcabandoPor(CuentaAnalizar.Substring(CuentaAnalizar.Length - 7), cta) Then
          CuentaSeleccionada = cta
        Else
          ' With no match, the raw input is left in the combo text so the user can correct it.
          System.Windows.Forms.MessageBox.Show("El Código de Cuenta del Cliente parece no ser correcto ", "DigiFactIn Error en CCC")
          cmbCuentas.Text = AproximacionCuenta
        End If
      Else

        ' Mid is 1-based. "12345678901234567890" splits into bank "1234", branch "5678", control
        ' digits "90" and account "1234567890".
        banco = Mid(CuentaAnalizar, 1, 4)
        Sucursal = Mid(CuentaAnalizar, 5, 4)
        DC = Mid(CuentaAnalizar, 9, 2)
        Cuenta = Mid(CuentaAnalizar, 11, 10)
        Dim Dcalculado As String = M_Global.CalcularDigitosControl(banco, Sucursal, Cuenta)

        '' Si se calcula un Digitro de Control Incorrecto Probar ajustando ambos extremos--
        If DC <> Dcalculado Then
          If banco.Length > 3 AndAlso Proveedor.ObtenCuentaEmpezandoPor(banco, cta) Then
            CuentaSeleccionada = cta
          ElseIf banco.Length > 7 AndAlso
                 Proveedor.ObtenCuentaAcabandoPor(Cuenta.Substring(4), cta) Then
            CuentaSeleccionada = cta
          Else
            System.Windows.Forms.MessageBox.Show("El Código de Cuenta del Cliente parece no ser correcto ", "DigiFactIn Error en CCC")
            cmbCuentas.Text = AproximacionCuenta
          End If
        Else
          ' A valid new code is stored with factoring off before being selected.
          If Not Proveedor.ContieneCuenta(CuentaAnalizar) Then
            Proveedor.AddCuenta(New DLLCOM.CProveedor.CCodigoCuentaCliente(CuentaAnalizar, False))
          End If
          CuentaSeleccionada = Proveedor.ObtenCuenta(CuentaAnalizar)
        End If

      End If
    End If

    If Proveedor.Cuentas IsNot Nothing Then
      For Each CdCta As DLLCOM.CProveedor.CCodigoCuentaCliente In Proveedor.Cuentas
        cmbCuentas.Items.Add(CdCta)
      Next

    End If

    ' Setting SelectedItem or SelectedIndex raises SelectedIndexChanged, which loads that
    ' account's factoring flag into the checkbox.
    If cmbCuentas.Items.Count > 0 Then
      If CuentaSeleccionada IsNot Nothing Then
        cmbCuentas.SelectedItem = CuentaSeleccionada
      Else
        cmbCuentas.SelectedIndex = 0
      End If
    End If

  End Sub

  Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click

    ' Empty text closes without setting DialogResult to OK.
    If Not String.IsNullOrEmpty(cmbCuentas.Text) Then
      Dim NCuentaCliente As String = M_Utilidades.EsNumero(cmbCuentas.Text, True)
      ''                         'Analizar si es un CCC erroneo y si lo Corrige a veces el Reconocimiendo Deja el DC en 1 numero anterior
      ''                         'Y al ponerlo en el combotext lo cambia antes de pasarlo como argumento

      If Not Proveedor.ContieneCuenta(NCuentaCliente) Then

        If Len(NCuentaCliente) <> 20 Then
          System.Windows.Forms.MessageBox.Show("El Código de Cuenta del Cliente parece no ser correcto " + vbCrLf + "Por favor inserte un CCC correcto", "CCC - Erróneo")
          Exit Sub
        End If

        Dim banco, Sucursal, DC, Cuenta, Dcalculado As String
        banco = Mid(NCuentaCliente, 1, 4)
        Sucursal = Mid(NCuentaCliente, 5, 4)
        DC = Mid(NCuentaCliente, 9, 2)
        Cuenta = Mid(NCuentaCliente, 11, 10)
        Dcalculado = M_Global.CalcularDigitosControl(banco, Sucursal, Cuenta)

        ''OJO se Deberia comprobar con las Facturas Si ponen los Digitos de Control Invertidos
        ''de lo Contrario dara problemas este truco
        If DC <> Dcalculado Then
          System.Windows.Forms.MessageBox.Show("El Código de Cuenta del Cliente parece no ser correcto " + vbCrLf + "Por favor inserte un CCC correcto", "CCC - Erróneo")
          Exit Sub
        End If

        ' A new account takes its factoring flag from the checkbox as it stands now.
        Proveedor.AddCuenta(New DLLCOM.CProveedor.CCodigoCuentaCliente(NCuentaCliente, chkFactoring.Checked))
        bCambiosGuardados = True

      End If

      CuentaSeleccionada = Proveedor.ObtenCuenta(NCuentaCliente)
      ' DialogResult OK tells the caller that CuentaSeleccionada now holds the accepted account.
      Me.DialogResult = Windows.Forms.DialogResult.OK
      Me.Close()
    Else
      Me.Close()
    End If

  End Sub

  Private Sub cmbCuentas_LostFocus(sender As Object, e As EventArgs) Handles cmbCuentas.LostFocus
    ' Runs only when the text typed does not correspond to an item in the list, and applies the
    ' same 20-digit and control-digit checks as Accept.
    If cmbCuentas.SelectedItem Is Nothing Then
      If Not String.IsNullOrEmpty(cmbCuentas.Text) Then
        Dim NCuentaCliente As String = M_Utilidades.EsNumero(cmbCuentas.Text, True)
        If Len(NCuentaCliente) <> 20 Then
          System.Windows.Forms.MessageBox.Show("El Código de Cuenta del Cliente parece no ser correcto " + vbCrLf + "Por favor inserte un CCC correcto", "CCC - Erróneo")
          Exit Sub
        End If

        Dim banco, Sucursal, DC, Cuenta, Dcalculado As String
        banco = Mid(NCuentaCliente, 1, 4)
        Sucursal = Mid(NCuentaCliente, 5, 4)
        DC = Mid(NCuentaCliente, 9, 2)
        Cuenta = Mid(NCuentaCliente, 11, 10)
        Dcalculado = M_Global.CalcularDigitosControl(banco, Sucursal, Cuenta)

        ''OJO se Deberia comprobar con las Facturas Si ponen los Digitos de Control Invertidos
        ''de lo Contrario dara problemas este truco
        If DC <> Dcalculado Then
          System.Windows.Forms.MessageBox.Show("El Código de Cuenta del Cliente parece no ser correcto " + vbCrLf + "Por favor inserte un CCC correcto", "CCC - Erróneo")
          Exit Sub
        End If

        If Not Proveedor.ContieneCuenta(NCuentaCliente) Then
          Proveedor.AddCuenta(New DLLCOM.CProveedor.CCodigoCuentaCliente(NCuentaCliente, chkFactoring.Checked))
          bCambiosGuardados = True

        End If

        If Not Proveedor.ContieneCuenta(NCuentaCliente) Then
          Proveedor.AddCuenta(New DLLCOM.CProveedor.CCodigoCuentaCliente(NCuentaCliente, chkFactoring.Checked))
          bCambiosGuardados = True
        End If

        ' The account is selected here without closing the form or changing DialogResult.
        CuentaSeleccionada = Proveedor.ObtenCuenta(NCuentaCliente)

      End If
    End If
  End Sub

  Private Sub cmbCuentas_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCuentas.SelectedIndexChanged
    If cmbCuentas.SelectedItem IsNot Nothing Then
      CuentaSeleccionada = CType(cmbCuentas.SelectedItem, DLLCOM.CProveedor.CCodigoCuentaCliente)
      ' Changing Checked raises chkFactoring_CheckedChanged, which writes the same value back to
      ' this account.
      chkFactoring.Checked = CuentaSeleccionada.factoring
    End If
  End Sub

  Private Sub chkFactoring_CheckedChanged(sender As Object, e As EventArgs) Handles chkFactoring.CheckedChanged
    If CuentaSeleccionada IsNot Nothing Then
      ' This changes the shared account object directly, so the change is kept even without
      ' pressing Accept.
      CuentaSeleccionada.factoring = chkFactoring.Checked
    End If
  End Sub

  Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
    ' Puts back the array saved in the constructor. It holds the same account objects, not copies
    ' of them.
    Proveedor.Cuentas = cuentasAnteriores
    bCambiosGuardados = False
    Me.Close()
  End Sub

  Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
    If cmbCuentas.SelectedItem() IsNot Nothing Then
      If System.Windows.Forms.MessageBox.Show("Se va a eliminar el Codigo de Cuenta" + vbCrLf +
                                              "¿Está seguro que desea eliminar """ +
                                              cmbCuentas.SelectedItem.ToString + """?", "Eliminar Codigo Cuenta",
                                              MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.OK Then
        ' Deletes by combo index, so combo item order must match the order of Proveedor.Cuentas.
        Proveedor.EliminarCuenta(cmbCuentas.SelectedIndex)
        cmbCuentas.Items.Remove(cmbCuentas.SelectedItem())
        cmbCuentas.Text = ""
        ' Clears the selection so the deleted item is no longer shown as chosen.
        cmbCuentas.SelectedIndex = -1
        bCambiosGuardados = True
      End If
    End If

  End Sub

  Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
    'code for pressing the Escape key
    If keyData = Keys.Escape Then
      ' Escape closes the form directly, without the restore of the earlier account list that
      ' btnCancelar_Click performs.
      Me.Close()
      Return True
    End If

    Return MyBase.ProcessDialogKey(keyData)
  End Function

  Private Sub FrmCuentas_Load(sender As Object, e As EventArgs) Handles Me.Load
    Me.Text = DLLCOM.CUserFact.m_Configuracion.NombrePrograma & " Números de Cuenta del Proveedor"

    Dim PathDigiFactIn As String = M_Utilidades.PathDigiFactIn()
    ' The icon and background colour share one Try block. A bad icon path or file also skips the
    ' colour, and the error is only logged while the form keeps its default look.
    Try
      'Icono
      Dim rutaArchivoIcono As String = System.IO.Path.Combine(PathDigiFactIn, DLLCOM.CUserFact.m_Configuracion.Icono)
      Dim ico As New Drawing.Icon(rutaArchivoIcono)
      Me.Icon = ico
      'Color del fondo
      Dim colorConverter As New System.Drawing.ColorConverter
      Me.BackColor = colorConverter.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo)
    Catch ex As Exception
      M_Global.Log(ex)
    End Try


  End Sub
End Class
