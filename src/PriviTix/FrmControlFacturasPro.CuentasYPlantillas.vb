' Keeps the operating-account and template pickers of the invoice form in step with the form's
' state. The account name combo holds ItemEmpresa wrappers and the NIF combo holds
' CCuentaExplotacion objects; their handlers copy the chosen account into CuentaExplotacion and
' Factura.m_CuentaExplotacion, and each mirrors its choice into the other combo. When typed text
' matches no entry, the user is offered EditarCuentas to register the account. The template combo
' is rebuilt from .pla4 files under folders named after Proveedor.NIF and TipoDoc.Tipo, so both
' must be set before any template appears. The edit buttons open modal dialogs and then reload the
' affected list.
Partial Friend Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When the user leaves the name combo, free text that matches no item starts the offer to
    ''' register it, and an emptied box clears the current account.
    ''' </summary>
    Private Sub cmbCuentasExplotacion_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCuentasExplotacion.LostFocus
        Try
            ' A non-empty text with no selected item means the user typed a name instead of
            ' picking one from the list.
            If (cmbCuentasExplotacion.SelectedItem Is Nothing AndAlso Not String.IsNullOrEmpty(cmbCuentasExplotacion.Text)) Then
                If (Not CuentaExplotacion Is Nothing AndAlso Not cmbCuentasExplotacion.SelectedItem Is Nothing _
                    AndAlso cmbCuentasExplotacion.SelectedItem.Empresa Is CuentaExplotacion) Then
                    For Each it As ItemEmpresa In cmbCuentasExplotacion.Items
                        If it.Empresa Is CuentaExplotacion Then
                            cmbCuentasExplotacion.SelectedItem = it
                            Return
                        End If
                    Next
                Else
                    ' Button2 makes No the default, so pressing Enter does not register anything;
                    ' answering No empties the box and opens no editor.
                    If MessageBox.Show("No se ha registrado ningúna Cuenta de Explotación con ese nombre" & vbNewLine & "¿Desea darla de alta en la base de datos?", "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        cmbCuentasExplotacion.Text = ""
                        Return
                    End If
                    ' A plain string goes to EditarCuentas here; the NIF handler and the edit
                    ' button pass object arrays instead.
                    EditarCuentas(cmbCuentasExplotacion.Text)
                End If
            ElseIf String.IsNullOrEmpty(cmbCuentasExplotacion.Text) Then
                ' The account is cleared both on the form and on the invoice; only the NIF combo
                ' needs resetting because this box is already empty.
                CuentaExplotacion = Nothing
                If Not Factura Is Nothing Then Factura.m_CuentaExplotacion = Nothing
                cmbCuentasExplotacionNIF.SelectedIndex = -1
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Copies a name-combo choice into the form's account, the invoice and the NIF combo.
    ''' </summary>
    Private Sub cmbCuentasExplotacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCuentasExplotacion.SelectedIndexChanged

        Try
            ' While an account is being edited, list changes are ignored so they do not overwrite
            ' the current account.
            If bEditandoCuenta Then Return
            If cmbCuentasExplotacion.SelectedItem IsNot Nothing AndAlso TypeOf cmbCuentasExplotacion.SelectedItem Is ItemEmpresa Then
                ' SelectedItem is typed Object, so Empresa is resolved late-bound; the TypeOf test
                ' above ensures it is an ItemEmpresa.
                CuentaExplotacion = cmbCuentasExplotacion.SelectedItem.Empresa
                If Not Factura Is Nothing Then Factura.m_CuentaExplotacion = CuentaExplotacion
                ' Setting the NIF selection can fire the NIF handler, which selects the name item
                ' wrapping this same account, so both boxes settle on one account.
                cmbCuentasExplotacionNIF.SelectedItem = CuentaExplotacion
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Works like the name combo handler, but for the NIF box; an emptied NIF box resets both
    ''' combos.
    ''' </summary>
    Private Sub cmbCuentasExplotacionNIF_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCuentasExplotacionNIF.LostFocus
        Try
            If (cmbCuentasExplotacionNIF.SelectedItem Is Nothing AndAlso Not String.IsNullOrEmpty(cmbCuentasExplotacionNIF.Text)) Then
                If (Not CuentaExplotacion Is Nothing AndAlso Not cmbCuentasExplotacionNIF.SelectedItem Is Nothing _
                    AndAlso cmbCuentasExplotacionNIF.SelectedItem Is CuentaExplotacion) Then
                    For Each it As DLLCOM.CCuentaExplotacion In cmbCuentasExplotacionNIF.Items
                        If it Is CuentaExplotacion Then
                            cmbCuentasExplotacionNIF.SelectedItem = it
                            Return
                        End If
                    Next
                Else
                    If MessageBox.Show("No se ha registrado ningúna Cuenta de Explotación con ese nombre" & vbNewLine & "¿Desea darla de alta en la base de datos?", "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        cmbCuentasExplotacionNIF.Text = ""
                        Return
                    End If
                    ' The typed NIF goes to the editor inside an array with two True flags rather
                    ' than as a plain string.
                    EditarCuentas(New Object() {cmbCuentasExplotacionNIF.Text, True, True})
                End If
            ElseIf String.IsNullOrEmpty(cmbCuentasExplotacionNIF.Text) Then
                CuentaExplotacion = Nothing
                If Not Factura Is Nothing Then Factura.m_CuentaExplotacion = Nothing
                cmbCuentasExplotacionNIF.SelectedIndex = -1
                ' The name combo is reset as well, since it may still be showing the account that
                ' was just cleared.
                cmbCuentasExplotacion.SelectedIndex = -1
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Copies a NIF-combo choice into the form's account and the invoice, then selects the name
    ''' item that wraps it.
    ''' </summary>
    Private Sub cmbCuentasExplotacionNIF_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCuentasExplotacionNIF.SelectedIndexChanged
        Try
            If bEditandoCuenta Then Return
            If cmbCuentasExplotacionNIF.SelectedItem IsNot Nothing AndAlso TypeOf cmbCuentasExplotacionNIF.SelectedItem Is DLLCOM.CCuentaExplotacion Then
                CuentaExplotacion = cmbCuentasExplotacionNIF.SelectedItem
                If Not Factura Is Nothing Then Factura.m_CuentaExplotacion = CuentaExplotacion
                ' Items are matched by reference, and the loop does not stop at the first match;
                ' if two items wrap the same account, the last one stays selected.
                For Each it As ItemEmpresa In cmbCuentasExplotacion.Items
                    If it.Empresa Is CuentaExplotacion Then
                        cmbCuentasExplotacion.SelectedItem = it
                    End If
                Next
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Used by the other methods to rebuild the template list, and shows any failure to the user.
    ''' </summary>
    Private Sub cargarComboPlantillas()
        Try
            cmbPlantillas.Items.Clear()
            cargarPlantillas()
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Lists three fixed text entries, then inserts ahead of them each .pla4 template found under
    ''' root\NIF\Tipo for every template root.
    ''' </summary>
    Private Sub cargarPlantillas()
        Try
            cmbPlantillas.Items.Clear()
            cmbPlantillas.Items.Add("Sin Plantilla")
            cmbPlantillas.Items.Add("Añadir Nueva Plantilla")
            cmbPlantillas.Items.Add("Cargar Plantilla existente")
            ' Without a supplier or document type, only the three fixed entries remain in the
            ' list.
            If Proveedor Is Nothing Then Return
            If TipoDoc Is Nothing Then Return
            Dim Dirs() As String
            ' RutasPlantillas is a semicolon-separated list, so "C:\A;D:\B" gives two roots; a
            ' path with no semicolon becomes a one-element array.
            If DLLCOM.CUserFact.m_Configuracion.RutasPlantillas.Contains(";") Then
                Dirs = DLLCOM.CUserFact.m_Configuracion.RutasPlantillas.Split(";")
            Else
                ReDim Dirs(0)
                Dirs(0) = DLLCOM.CUserFact.m_Configuracion.RutasPlantillas
            End If
            Try
                ' The save folder is added as an extra root only when no configured root is that
                ' folder (case-insensitive).
                If Not Array.Exists(Dirs, Function(r As String) String.Equals(r, DLLCOM.CUserFact.m_Configuracion.RutaGuardarPlantillas, StringComparison.OrdinalIgnoreCase)) Then
                    ' With two roots, S is 2 and ReDim Preserve widens the array to indices 0 to
                    ' 2, putting the save folder last.
                    Dim S As Integer = Dirs.Length
                    ReDim Preserve Dirs(S)
                    Dirs(S) = DLLCOM.CUserFact.m_Configuracion.RutaGuardarPlantillas
                End If
            Catch EX As Exception
                M_Global.Log(EX)
            End Try
            ' Each root is scanned in its own Try, so a missing or unreadable root, including an
            ' empty entry from a trailing semicolon, is logged and the other roots are still
            ' scanned.
            For Each Dir As String In Dirs
                Try
                    ' Num restarts at 0 for each root, so each root's templates go to the top. If
                    ' root A holds a1 and a2 and root B holds b1, the list becomes b1, a1, a2,
                    ' then the fixed entries.
                    Dim Num As Integer = 0
                    Dim Ndr As Integer = 0

                    ' The supplier's NIF is used as a search pattern; only the first matching
                    ' folder is used, and a root without one is skipped.
                    Dim Dr() As String = IO.Directory.GetDirectories(Dir, Proveedor.NIF)
                    Dim Drt As String
                    If Not Dr Is Nothing AndAlso Dr.Length > 0 Then Drt = Dr(0) Else Continue For
                    Dim Dr2() As String = IO.Directory.GetDirectories(Drt, TipoDoc.Tipo)
                    Dim Drt2 As String
                    If Not Dr2 Is Nothing AndAlso Dr2.Length > 0 Then Drt2 = Dr2(0) Else Continue For
                    Dim Fich() As String = IO.Directory.GetFiles(Drt2, "*.pla4")
                    For Each Archivopla As String In Fich
                        Dim Pla As New DLLCOM.CPlantillaOCR(cntrlEdImg, Archivopla, TipoDoc, Proveedor)
                        ' When a listed template already has the same Nombre, AgnadirNumeroPla
                        ' gets Ndr, which counts the duplicates found so far in this root starting
                        ' from 0.
                        For Each _pla As Object In cmbPlantillas.Items
                            If TypeOf _pla Is DLLCOM.CPlantillaOCR Then
                                If _pla.Nombre = Pla.Nombre Then
                                    Pla.AgnadirNumeroPla(Ndr)
                                    Ndr += 1
                                    Exit For
                                End If
                            End If
                        Next
                        cmbPlantillas.Items.Insert(Num, Pla)
                        Num += 1
                    Next
                Catch ex As Exception
                    M_Global.Log(ex)
                End Try
            Next

        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Runs only when IntegracionSap is 0. It can drop the current template, reloads the list,
    ''' selects its first entry and may start the automatic OCR pass.
    ''' </summary>
    Private Sub rellenarlistaplantillas(ByVal EliminarPlantilla As Boolean)
        Try
            If DLLCOM.CUserFact.m_Configuracion.IntegracionSap = 0 Then
                If EliminarPlantilla Then
                    Dim _Plantilla As DLLCOM.CPlantillaOCR = Nothing
                    AsignarPlantilla(_Plantilla)
                End If
                cargarComboPlantillas()
                ' Once loaded, index 0 is the first template file found, or "Sin Plantilla" when
                ' no files were found.
                If cmbPlantillas.Items.Count > 2 Then
                    RecargarPlantillaCambioProvedor = False
                    cmbPlantillas.SelectedIndex = 0
                    ' Automatic OCR starts only when a template that needs OCR is selected and the
                    ' supplier auto-detection has not begun; clearing bContinuaAutoOCR afterwards
                    ' keeps it from running again.
                    If bContinuaAutoOCR Then
                        If (cmbPlantillas.Items.Count > 2 AndAlso (Not Plantilla Is Nothing AndAlso Not Plantilla.SinOCR)) And Not bIniciadoAutoProvOCR Then
                            bRealizandoDetectProveedores = True
                            LecturaOCREInterpretacion()
                            bContinuaAutoOCR = False
                        End If
                    End If
                Else
                    cmbPlantillas.SelectedItem = Nothing
                    cmbPlantillas.Text = ""
                End If
                ' With no template chosen, the current template object still receives the current
                ' document type and supplier.
                If cmbPlantillas.Text = "Sin Plantilla" Then
                    Plantilla.TipoDocumento = TipoDoc
                    Plantilla.Proveedor = Proveedor
                End If
            End If
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' The overload without arguments always clears the current template before reloading.
    ''' </summary>
    Private Sub rellenarlistaplantillas()
        rellenarlistaplantillas(True)
    End Sub

    ''' <summary>
    ''' Sends the current account and a False flag to the account editor, unless an edit is already
    ''' in progress.
    ''' </summary>
    Private Sub btnEdCuentas_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEdCuentas.Click
        Try
            Dim objValue As Object = New Object() {CuentaExplotacion, False}
            If bEditandoCuenta Then Return
            EditarCuentas(objValue)
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as the account button, but for the supplier editor.
    ''' </summary>
    Private Sub btnEdProveedor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEdProveedor.Click
        Try
            Dim objValue As Object = New Object() {Proveedor, False}
            If bEditandoProveedor Then Return
            EditarProveedores(objValue)
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    Private Sub btnMasProv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMasProv.Click
        Try
            ' The menu opens just below the clicked button, lined up with btnAdquirir; the
            ' coordinates are relative to pnDerecha.
            cnMenuProveedor.Show(pnDerecha, btnAdquirir.Location.X, CType(sender, Button).Location.Y + CType(sender, Button).Size.Height)
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub


    ''' <summary>
    ''' The type list is reloaded after the modal dialog closes and before the selection is copied,
    ''' so newly created types can be selected; the dialog is disposed only after its list has been
    ''' read.
    ''' </summary>
    Private Sub btnEdTipoDoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEdTipoDoc.Click
        Try
            Dim Frm As New FrmEdTiposDocumentos(True)
            Frm.ShowDialog()
            cargarTiposDocumentos()
            If Not Frm.lstBTiposDocumentos.SelectedItem Is Nothing Then
                cmbTipoDocumento.SelectedItem = Frm.lstBTiposDocumentos.SelectedItem
            End If
            Frm.Dispose()

        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' After the template editor closes, the list is rebuilt and the template whose Nombre matches
    ''' the dialog's list text is selected; with nothing selected in the dialog, index 0 is chosen.
    ''' </summary>
    Private Sub btnEdPlantillas_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEdPlantillas.Click
        Try
            If Proveedor Is Nothing OrElse TipoDoc Is Nothing Then
                MessageBox.Show("Para editar Plantillas, debe haber seleccionado un Proveedor y un Tipo de Documento con anterioridad")
                Return
            End If
            Dim Frm As New FrmEdPlantillas(cntrlEdImg, Proveedor, TipoDoc)
            Frm.ShowDialog()
            cargarComboPlantillas()
            If Not Frm.lstBPlantillas.SelectedItem Is Nothing Then
                Try
                    ' Templates sit ahead of the three text entries, so a match exits first.
                    ' Reaching a text entry makes the typed loop variable fail, and the empty
                    ' Catch ends the search with the selection unchanged.
                    For Each Pla As DLLCOM.CPlantillaOCR In cmbPlantillas.Items
                        If Pla.Nombre = Frm.lstBPlantillas.Text Then
                            cmbPlantillas.SelectedItem = Pla
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                End Try
            Else
                cmbPlantillas.SelectedIndex = 0
            End If
            Frm.Dispose()
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    Private Sub _Re_OCR_()
        Try
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

End Class
