' Lets the user add, rename and delete document types in a list box, then writes the result back
' to the shared collections on CUserFact and to the configuration file. The constructor fills the
' list from the session list if there is one, or else from the global list, loading that list
' first if it is empty. The button handlers change only the list box and record removed or renamed
' types in tiposDocEliminados. btnGuardar_Click then pushes the list into CUserFact, merges back
' stored types that were not removed, and saves. The second constructor turns the dialog into a
' picker that requires a selection before it closes.
Imports PriviTix.DLLCOM

Class FrmEdTiposDocumentos


    Public Sub New()

        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Application.EnableVisualStyles()

        ' The global list is loaded once and shared. Later openings of the form reuse whatever
        ' earlier saves left in it.
        If (PriviTix.DLLCOM.CUserFact.m_TiposDocumentos Is Nothing) Then
            PriviTix.DLLCOM.CUserFact.m_TiposDocumentos = M_Utilidades.ObtenerTiposDocumentos(False)
        End If

        ' A session list, when present, takes priority over the global list. The save logic
        ' branches on the same test, so both places must agree.
        If CUserFact.TiposDocumentosSesion IsNot Nothing Then
            For Each docs As DLLCOM.CTipoDocumento In PriviTix.DLLCOM.CUserFact.TiposDocumentosSesion
                Me.lstBTiposDocumentos.Items.Add(docs)
            Next
        Else
            For Each docs As DLLCOM.CTipoDocumento In PriviTix.DLLCOM.CUserFact.m_TiposDocumentos
                Me.lstBTiposDocumentos.Items.Add(docs)
            Next
        End If

    End Sub

    Public Sub New(Seleccionar As Boolean)
        Me.New()
        ' ForzarSeleccion has no declared type and stays Nothing, so it reads as False, unless
        ' this constructor sets it.
        ForzarSeleccion = Seleccionar
        If Me.lstBTiposDocumentos.Items.Count > 0 Then
            Me.lstBTiposDocumentos.SelectedIndex = 0
        Else
            ' With nothing to pick, the add dialog opens at once so the user can create a type
            ' before choosing one.
            btnAnnadir_Click(Me, New EventArgs)
        End If
        btnGuardar.Image = My.Resources.Resources.Colocar
        btnGuardar.TextImageRelation = TextImageRelation.TextBeforeImage
        btnGuardar.Text = My.Resources.Cadenas.CambiaGuardaAColocar
    End Sub

#Region "EventosBotones"
    Private ForzarSeleccion
    ''' <summary>
    ''' Holds types the user removed or renamed away. At save time it stops those types from being
    ''' merged back in from the stored configuration.
    ''' </summary>
    Private tiposDocEliminados As New ColTiposDocumentos
    Private Sub btnAnnadir_Click(sender As System.Object, e As System.EventArgs) Handles btnAnnadir.Click
        Dim formEntrada As New FrmInputBox("Introduzca el tipo de documento que desea añadir", "Añadir Tipos de Documentos")
        If formEntrada.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim duplicado As Boolean
            ' Every item is compared against the typed text. The loop does not stop at the first
            ' match, but the outcome is the same.
            For Each tDoc As CTipoDocumento In lstBTiposDocumentos.Items
                If tDoc = formEntrada.txtEntrada.Text Then
                    duplicado = True
                End If
            Next
            If duplicado Then
                MessageBox.Show("El Tipo de Documento que intenta añadir ya está en la lista", "Intento de Duplicidad de Tipo de Documento", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Else
                ' These reserved names cannot be added by hand. The rename and delete handlers
                ' also protect them, plus "Copia Auténtica (ENI)".
                If formEntrada.txtEntrada.Text = "Factura Certificada" Then
                    MessageBox.Show("Tipo de Documento no insertable", "Factura Certificada", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                ElseIf formEntrada.txtEntrada.Text = "Nota de Gasto Certificada" Then
                    MessageBox.Show("Tipo de Documento no insertable", "Nota de Gasto Certificada", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                ElseIf formEntrada.txtEntrada.Text = "Factura Electrónica" Then
                    MessageBox.Show("Tipo de Documento no insertable", "Factura Electrónica", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                lstBTiposDocumentos.Items.Add(New DLLCOM.CTipoDocumento(formEntrada.txtEntrada.Text))
            End If
        End If
    End Sub

    Private Sub btnCambiar_Click(sender As System.Object, e As System.EventArgs) Handles btnCambiar.Click
        If lstBTiposDocumentos.SelectedItem IsNot Nothing Then
            ' Protected types cannot be renamed.
            If lstBTiposDocumentos.SelectedItem = "Factura Certificada" Then
                MessageBox.Show("Tipo de Documento no modificable", "Factura Certificada", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf lstBTiposDocumentos.SelectedItem = "Nota de Gasto Certificada" Then
                MessageBox.Show("Tipo de Documento no modificable", "Nota de Gasto Certificada", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf lstBTiposDocumentos.SelectedItem = "Factura Electrónica" Then
                MessageBox.Show("Tipo de Documento no modificable", "Factura Electrónica", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf lstBTiposDocumentos.SelectedItem = "Copia Auténtica (ENI)" Then
                MessageBox.Show("Tipo de Documento no modificable", "Copia Auténtica (ENI)", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If


            Dim formEntrada = New FrmInputBox("Modifique el tipo de Doumento", "Modificar Tipos de Documentos")
            ' The input box is prefilled with the current text.
            formEntrada.txtEntrada.Text = CType(lstBTiposDocumentos.SelectedItem, CTipoDocumento).Tipo
            If formEntrada.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim duplicado As Boolean
                ' The selected item is scanned too. If the text is confirmed unchanged, it counts
                ' as a duplicate and the message is shown.
                For Each tDoc As CTipoDocumento In lstBTiposDocumentos.Items
                    If tDoc = formEntrada.txtEntrada.Text Then
                        duplicado = True
                    End If
                Next

                If Not duplicado Then
                    ' The old object is recorded as removed, because the list slot now holds a new
                    ' object. Without this, the save merge would restore the old name from the
                    ' configuration file.
                    tiposDocEliminados.Add(lstBTiposDocumentos.SelectedItem)
                    lstBTiposDocumentos.Items(lstBTiposDocumentos.SelectedIndex) = New DLLCOM.CTipoDocumento(formEntrada.txtEntrada.Text)
                Else
                    MessageBox.Show("El Tipo de Documento que intenta añadir ya está en la lista", "Intento de Duplicidad de Tipo de Documento", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        End If
    End Sub

    Private Sub btnGuardar_Click(sender As System.Object, e As System.EventArgs) Handles btnGuardar.Click
        ' In picker mode the dialog cannot close through this button without a selection.
        If ForzarSeleccion Then
            If lstBTiposDocumentos.SelectedItem Is Nothing Then
                MessageBox.Show("Debe seleccionar un Tipo de Documento", "Selección de Tipo de Documento")
                Exit Sub
            End If
        End If
        Dim ConvertidoAlm As DLLCOM.CTipoDocumento


        ' With no session list, the global list is rebuilt from the list box in its on-screen
        ' order.
        If CUserFact.TiposDocumentosSesion Is Nothing Then
            CUserFact.m_TiposDocumentos.Clear()
            For Each ConvertidoAlm In lstBTiposDocumentos.Items
                CUserFact.m_TiposDocumentos.Add(ConvertidoAlm)
            Next
        Else
            For Each docs As DLLCOM.CTipoDocumento In Me.lstBTiposDocumentos.Items
                ' New items go into the session list. In the global list, an entry that compares
                ' equal is overwritten in its position; if none matches, the item is appended.
                If Not CUserFact.TiposDocumentosSesion.Contains(docs) Then
                    CUserFact.TiposDocumentosSesion.Add(docs)
                    Dim encontrado As Boolean = False
                    Dim pos As Integer = 0
                    For Each TipoAlmac In CUserFact.m_TiposDocumentos
                        If docs = TipoAlmac Then
                            CUserFact.m_TiposDocumentos.Replace(pos, docs)
                            encontrado = True
                            Exit For
                        End If
                        pos = pos + 1
                    Next
                    If Not encontrado Then
                        CUserFact.m_TiposDocumentos.Add(docs)
                    End If
                End If
            Next
            ' The loop runs over a copy, so removing items from the session collection does not
            ' disturb it. Session types no longer in the list box are dropped from both lists and
            ' recorded as removed.
            For Each docs1 As DLLCOM.CTipoDocumento In New List(Of DLLCOM.CTipoDocumento)(CUserFact.TiposDocumentosSesion)
                If Not Me.lstBTiposDocumentos.Items.Contains(docs1) Then
                    CUserFact.TiposDocumentosSesion.Remove(docs1)
                    CUserFact.m_TiposDocumentos.Remove(docs1)
                    Me.tiposDocEliminados.Add(docs1)
                End If
            Next
        End If
        ' Types already stored in the file are merged back unless they were removed here or are
        ' already present, compared by their Tipo text. For example, stored A, B, C, with B
        ' deleted and the list now A, C, D: A and C are skipped as present, B as removed, so A, C,
        ' D is saved.
        If M_Utilidades.ConfTiposDocumentos Then
            Dim ColTiposAlmacenados As ColTiposDocumentos = M_Utilidades.ObtenerTiposDocumentos(False)
            For Each ConvertidoAlm In ColTiposAlmacenados
                If Not tiposDocEliminados.Contains(ConvertidoAlm.Tipo) Then
                    If Not CUserFact.m_TiposDocumentos.Contains(ConvertidoAlm.Tipo) Then
                        CUserFact.m_TiposDocumentos.Add(ConvertidoAlm)
                    End If
                End If
            Next
            M_Utilidades.GuardarTiposDocumentos(CUserFact.m_TiposDocumentos)
        Else
            ' If the configuration could not be loaded earlier, the file is not written. The
            ' in-memory changes above still stand, and the dialog still returns OK.
            MsgBox("No se guardarán los nuevos tipos de documentos creados porque anteriormente no se han podido cargar los tipos de documentos del archivo de configuración", MsgBoxStyle.Critical, "Error al guardar la configuración")
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnEliminar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEliminar.Click
        If lstBTiposDocumentos.SelectedItem IsNot Nothing Then
            If lstBTiposDocumentos.SelectedItem = "Factura Certificada" Then
                MessageBox.Show("Tipo de Documento no eliminable", "Factura Certificada", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf lstBTiposDocumentos.SelectedItem = "Nota de Gasto Certificada" Then
                MessageBox.Show("Tipo de Documento no eliminable", "Nota de Gasto Certificada", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf lstBTiposDocumentos.SelectedItem = "Factura Electrónica" Then
                MessageBox.Show("Tipo de Documento no eliminable", "Factura Electrónica", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf lstBTiposDocumentos.SelectedItem = "Copia Auténtica (ENI)" Then
                MessageBox.Show("Tipo de Documento no eliminable", "Copia Auténtica (ENI)", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf MessageBox.Show("Se va a eliminar un tipo de documento" & vbNewLine & "¿Está seguro que desea eliminar """ & lstBTiposDocumentos.SelectedItem.ToString & """?", "Eliminar Tipo de Documento", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.OK Then
                tiposDocEliminados.Add(CType(lstBTiposDocumentos.SelectedItem, CTipoDocumento))
                lstBTiposDocumentos.Items.Remove(lstBTiposDocumentos.SelectedItem)
            End If
        End If
    End Sub

    Private Sub pctAyuda_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PctAyuda.Click
        M_Global.MostrarAyuda("Manuales\5.3.- Tipo Documentos.pdf")
        ' The hover highlight from MouseEnter is cleared here, because the help viewer may take
        ' focus before MouseLeave fires.
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub pctAyuda_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PctAyuda.MouseEnter
        Me.PctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)
        Me.PctAyuda.BorderStyle = BorderStyle.FixedSingle
        ' Selecting the picture box moves focus to it while the pointer is over it.
        Me.PctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PctAyuda.MouseLeave
        Me.PctAyuda.BackColor = Color.Transparent
        Me.PctAyuda.BorderStyle = BorderStyle.None
    End Sub
    Protected Overrides Function ProcessDialogKey(keyData As System.Windows.Forms.Keys) As Boolean

        If keyData = Keys.Escape Then
            ' Escape closes the form without going through btnGuardar_Click, so the edits made in
            ' the list are not saved.
            Me.Close()
            Return True
        ElseIf keyData = Keys.F1 Then
            ' After F1 shows help, control falls through to Return False. The base class is not
            ' called, so F1 gets no further dialog-key handling here.
            pctAyuda_Click(PctAyuda, New EventArgs)
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If

        Return False
    End Function

#End Region

    Private Sub FrmEdTiposDocumentos_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' A non-empty m_cuentas_real is treated as working on a backup copy. The user is warned
        ' that changes will have no effect, but the form stays fully usable.
        If Not String.IsNullOrEmpty(CUserFact.m_Configuracion.m_cuentas_real) Then
            M_Global.Advertencia("Se está trabajando usando una copia de seguridad de ""Tipos de Documentos""" & vbNewLine & " Las modificaciones que se registren, ahora no tendrán ningún efecto")
        End If
    End Sub

    Private Sub FrmEdTiposDocumentos_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim PathTem = M_Utilidades.PathDigiFactIn()

        Try

            ' The icon path is relative to the folder returned by PathDigiFactIn, and the
            ' background colour is parsed from its text form by ColorConverter.
            Dim iconoErp As String = System.IO.Path.Combine(PathTem, PriviTix.DLLCOM.CUserFact.m_Configuracion.Icono)
            Dim IconoCargado As New Icon(iconoErp)
            Me.Icon = IconoCargado
            Dim colConverter As New ColorConverter
            Me.BackColor = CType(colConverter.ConvertFromString(PriviTix.DLLCOM.CUserFact.m_Configuracion.ColorDeFondo), Color)
        Catch ex As Exception
            ' A missing icon file or an unparsable colour is only logged. Whatever setting had not
            ' yet been applied keeps the designer's default.
            M_Global.Log(ex)
        End Try
    End Sub
End Class
