''' <summary>
''' A dialog for picking a supplier from the shared list DLLCOM.CUserFact.m_Proveedores, which the
''' constructor loads only when it is still Nothing. The search button or Enter clears the grid and
''' runs buscar, which matches each name against a '*' pattern and adds the matches through addItem,
''' storing each supplier in its row's Tag. Double-click or Accept copies the selected row's Tag
''' into ProvSelec and closes with OK. addItem and the progress-bar change move to the UI thread
''' through Invoke when called from another thread. When VersionNotasDeDespacho is set, the grid
''' shows only the name column.
''' </summary>
Friend Class FrmBuscarProveedor
    ''' <summary>
    ''' Set only when a row carrying a supplier is confirmed, so callers should read it only after
    ''' an OK result.
    ''' </summary>
    Public ProvSelec As DLLCOM.CProveedor
    Friend Sub btnBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscar.Click
        ' Cleared first so a new search does not add to the previous results.
        dgvProveedores.Rows.Clear()
        buscar()
    End Sub
    Private Delegate Sub _addItem(ByVal prov As DLLCOM.CProveedor)
    Private Sub addItem(ByVal prov As DLLCOM.CProveedor)
        If dgvProveedores.InvokeRequired = True Then
            Dim d As New _addItem(AddressOf addItem)
            dgvProveedores.Invoke(d, New Object() {prov})
        Else
            ' The number of values must match the grid's columns, and the constructor removes the
            ' NIF column under the same flag.
            If EstadoLicencia.VersionNotasDeDespacho = False Then
                dgvProveedores.Rows.Add(prov.NIF, prov.Nombre)
            Else
                dgvProveedores.Rows.Add(prov.Nombre)
            End If
            ' The Tag is what the double-click and Accept handlers read back into ProvSelec.
            dgvProveedores.Rows(dgvProveedores.Rows.Count - 1).Tag = prov
        End If
    End Sub

    Private Delegate Sub _CambiarEstiloBarraProgreso(ByVal bMarquesina As Boolean)
    Private Sub CambiarEstiloBarraProgreso(ByVal bMarquesina As Boolean)
        If bpgrBusqueda.InvokeRequired Then
            Dim d As New _CambiarEstiloBarraProgreso(AddressOf CambiarEstiloBarraProgreso)
            bpgrBusqueda.Invoke(d, New Object() {bMarquesina})
        Else
            If bMarquesina Then
                bpgrBusqueda.Style = ProgressBarStyle.Marquee
            Else
                bpgrBusqueda.Style = ProgressBarStyle.Blocks
            End If
        End If
    End Sub


    Public Sub buscar()
        ' Marquee shows activity while the search runs, and the Finally block puts Blocks back
        ' even if matching throws.
        CambiarEstiloBarraProgreso(True)
        Try
            ' Example: "AB*CD*EF" gives "AB", "CD" and "EF". The first piece must start the name,
            ' the last must end it, and the middle ones must appear in order after the previous
            ' match. All comparisons ignore case through ToUpper. Empty pieces from a leading,
            ' trailing or doubled '*' add no condition. A pattern with no '*' is only a prefix
            ' test.
            Dim arrs() = txtPatternProv.Text.Split("*"c)
            Dim coll As New AutoCompleteStringCollection
            For Each prov As DLLCOM.CProveedor In DLLCOM.CUserFact.m_Proveedores
                Dim nAplica As Boolean = True
                Dim nPos = 0 'marca hasta que posicion de la cadena estoy estudiando
                Dim iCont = 0

                For Each exp As String In arrs
                    If iCont = 0 Then  'si es la primera expresion comprobamos si empieza por lo que hay en ella
                        If Not String.IsNullOrEmpty(exp) AndAlso Not prov.Nombre.ToUpper.StartsWith(exp.ToUpper) Then
                            nAplica = False
                            Exit For
                        End If
                        ' For an empty first piece, IndexOf returns 0, so nPos stays 0 and the
                        ' middle search starts at the beginning of the name.
                        nPos = prov.Nombre.ToUpper.IndexOf(exp.ToUpper) + exp.ToUpper.Length
                    Else
                        'si es una expresion cualquier expresion intermedia ( no la primera o la ultima)
                        ' -> la buscamos a partir de la posicion obtenida antes
                        '-> Actualizamos la posicion que hay que buscar en la siguiente expresion
                        'Si se acaban las expresiones antes de llegar al final del nombre o si no se encuentra la expresion -> no_Cumple
                        If arrs.Length = iCont + 1 Then   'si estamos en la ultima expresion,		-> exige que acabe con la expresion (o si esta vacia)
                            ' The suffix test looks at the whole name, not only the text after
                            ' nPos.
                            If Not String.IsNullOrEmpty(exp) AndAlso Not prov.Nombre.ToUpper.EndsWith(exp.ToUpper) Then
                                nAplica = False : Exit For
                            End If
                        Else
                            If Not String.IsNullOrEmpty(exp) Then
                                Dim arrAux As String = prov.Nombre.Substring(nPos)
                                If Not arrAux.ToUpper.Contains(exp.ToUpper) Then  'la cadena a estudiar ya esta ultimada
                                    nAplica = False : Exit For
                                Else
                                    ' Trace with the name "ABXCDYEF": after "AB", nPos is 2.
                                    ' Substring(2) is "XCDYEF", where "CD" is found at 1, so nPos
                                    ' becomes 2+1+2=5.
                                    nPos += arrAux.ToUpper.IndexOf(exp.ToUpper) + exp.ToUpper.Length
                                End If
                            End If
                        End If
                    End If
                    iCont += 1
                Next
                If nAplica Then addItem(prov)
            Next
        Finally
            CambiarEstiloBarraProgreso(False)
        End Try
    End Sub

    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        Application.EnableVisualStyles()
        ' Inicializaciones adicionales
        If DLLCOM.CUserFact.m_Proveedores Is Nothing Then
            ' Loaded once and kept in the shared field, so later instances reuse the same list.
            DLLCOM.CUserFact.m_Proveedores = ObtenerProveedores()
        End If
        If EstadoLicencia.VersionNotasDeDespacho Then
            dgvProveedores.Columns.Remove("dgtbNIF")
            Me.Text = "Búsqueda de Modelos"
        End If
    End Sub

    Private Sub dgvProveedores_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvProveedores.CellDoubleClick
        ' Uses the row of the first selected cell. A row without a Tag does nothing and leaves the
        ' dialog open.
        If dgvProveedores.SelectedCells IsNot Nothing AndAlso dgvProveedores.SelectedCells.Count > 0 Then
            If dgvProveedores.Rows(dgvProveedores.SelectedCells(0).RowIndex).Tag IsNot Nothing Then
                ProvSelec = CType(dgvProveedores.Rows(dgvProveedores.SelectedCells(0).RowIndex).Tag, DLLCOM.CProveedor)
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Else
            MessageBox.Show("No se ha seleccionado ningun Proveedor para mostrar," & vbCrLf & "Por favor, seleccione un Proveedor",
                                    "No se ha seleccionado ningun Proveedor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
    End Sub

    Private Sub txtPatternProv_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPatternProv.KeyPress
        ' Enter goes through the same clear-and-search path as the button.
        If e.KeyChar = ControlChars.Cr Then
            btnBuscar_Click(btnBuscar, New System.EventArgs)
        End If
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            Case System.Windows.Forms.Keys.Escape
                ' Closing a modal form without setting DialogResult returns Cancel to the caller.
                Me.Close()
                Return True
            Case Else
                Return MyBase.ProcessDialogKey(keyData)
        End Select
    End Function

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAceptar.Click
        If dgvProveedores IsNot Nothing AndAlso dgvProveedores.SelectedCells IsNot Nothing AndAlso dgvProveedores.SelectedCells.Count > 0 Then
            If dgvProveedores.Rows(dgvProveedores.SelectedCells(0).RowIndex).Tag IsNot Nothing Then
                ProvSelec = CType(dgvProveedores.Rows(dgvProveedores.SelectedCells(0).RowIndex).Tag, DLLCOM.CProveedor)
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Else
            ' Accept with nothing selected acts as a cancel rather than an error.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub FrmBuscarProveedor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim rutaDigiFactIn As String = PathDigiFactIn()
        ' The icon file and background colour come from the configuration. A missing file or an
        ' unreadable colour string is logged, and the form keeps its defaults.
        Try
            Dim file As String = IO.Path.Combine(rutaDigiFactIn, DLLCOM.CUserFact.m_Configuracion.Icono)
            Dim icono As New Icon(file)
            ' Set the Icon property of the Form using the Icon object
            Me.Icon = icono
            Dim conversorColor As New ColorConverter
            Me.BackColor = CType(conversorColor.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo), Color)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

End Class
