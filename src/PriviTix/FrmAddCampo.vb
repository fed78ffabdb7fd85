' Dialog for defining a custom data field: it either edits a CTipoDato passed to the constructor
' or builds a new one and adds it to the shared CUserFact.m_TiposDatos collection. The
' parameterless constructor fills both combos, and the other constructor then selects entries by
' position, so item order and index mappings must stay aligned. On accept the name and
' abbreviation are validated, the shared collection is saved and the dialog closes with OK;
' callers read TipoDatoCreado afterwards.
Imports PriviTix.DLLCOM

Class FrmAddCampo

    Enum ETipoCampo
        Normal
        Base
        Porcentaje
    End Enum

    ''' <summary>
    ''' Base selects index 2 (Número) and Porcentaje index 1, then locks the combo; Normal leaves
    ''' the combo untouched. Set it only after construction, once the items exist.
    ''' </summary>
    Property TipoCampo As ETipoCampo
        Get
            Return m_TipoCampo
        End Get
        Set(value As ETipoCampo)
            If value = ETipoCampo.Base Then
                cmbTipoCampo.SelectedIndex = 2
                cmbTipoCampo.Enabled = False
            ElseIf value = ETipoCampo.Porcentaje Then
                cmbTipoCampo.SelectedIndex = 1
                cmbTipoCampo.Enabled = False
            End If
            m_TipoCampo = value
        End Set
    End Property

    Dim m_TipoDato As DLLCOM.CTipoDato
    Dim m_TipoCampo As ETipoCampo = ETipoCampo.Normal
    ''' <summary>
    ''' Stays Nothing when an existing type is being edited, so callers only get a value back after
    ''' a new field is created.
    ''' </summary>
    Dim m_TipoDatoCreado As DLLCOM.CTipoDato

    ReadOnly Property TipoDatoCreado As DLLCOM.CTipoDato
        Get
            Return m_TipoDatoCreado
        End Get
    End Property

    Public Sub New(tipoDato As DLLCOM.CTipoDato)
        ' Must run first so the combos hold their items; a SelectedIndex beyond the item count
        ' would throw. Setting txtNombreCampo.Text also fires its TextChanged handler, which is
        ' why the abbreviation is assigned after it.
        Me.New()
        m_TipoDato = tipoDato
        txtNombreCampo.Text = tipoDato.TextoExtendido
        txtAbreviatura.Text = tipoDato.Texto
        ' Indexes mirror the order items are added in New; a tipoValor not listed keeps index 0
        ' (Cadena).
        Select Case tipoDato.tipoValor
            Case DLLCOM.CTipoDato.ETipoValor.Cadena : cmbTipoCampo.SelectedIndex = 0
            Case DLLCOM.CTipoDato.ETipoValor.Porcentaje : cmbTipoCampo.SelectedIndex = 1
            Case DLLCOM.CTipoDato.ETipoValor.Numero : cmbTipoCampo.SelectedIndex = 2
            Case DLLCOM.CTipoDato.ETipoValor.Moneda : cmbTipoCampo.SelectedIndex = 3
            Case DLLCOM.CTipoDato.ETipoValor.Fecha : cmbTipoCampo.SelectedIndex = 4
            Case DLLCOM.CTipoDato.ETipoValor.NumeroEntero : cmbTipoCampo.SelectedIndex = 5
        End Select
        Select Case tipoDato.tipoComprobacion
            Case DLLCOM.CTipoDato.ETipoComprobacion.NoInterfiere : cmbInterfiereTotal.SelectedIndex = 0
            Case DLLCOM.CTipoDato.ETipoComprobacion.Suma : cmbInterfiereTotal.SelectedIndex = 1
            Case DLLCOM.CTipoDato.ETipoComprobacion.Resta : cmbInterfiereTotal.SelectedIndex = 2
        End Select
    End Sub

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' The combo is hidden but still filled and left on No Interfiere, so accepting still
        ' passes a comprobación value.
        If Not EstadoLicencia.VersionNotasDeDespacho Then
            lbInterfiereTotal.Visible = False
            cmbInterfiereTotal.Visible = False
        End If
        ' Add any initialization after the InitializeComponent() call.
        cmbTipoCampo.Items.Add(New Item("Cadena", DLLCOM.CTipoDato.ETipoValor.Cadena))
        cmbTipoCampo.Items.Add(New Item("Porcentaje", DLLCOM.CTipoDato.ETipoValor.Porcentaje))
        cmbTipoCampo.Items.Add(New Item("Número", DLLCOM.CTipoDato.ETipoValor.Numero))
        cmbTipoCampo.Items.Add(New Item("Moneda", DLLCOM.CTipoDato.ETipoValor.Moneda))
        cmbTipoCampo.Items.Add(New Item("Fecha", DLLCOM.CTipoDato.ETipoValor.Fecha))
        cmbTipoCampo.Items.Add(New Item("Número Entero", DLLCOM.CTipoDato.ETipoValor.NumeroEntero))
        ' Raises SelectedIndexChanged, which disables cmbInterfiereTotal because Cadena is not
        ' Moneda.
        cmbTipoCampo.SelectedIndex = 0
        cmbInterfiereTotal.Items.Add(New Item("No Interfiere", DLLCOM.CTipoDato.ETipoComprobacion.NoInterfiere))
        cmbInterfiereTotal.Items.Add(New Item("Suma", DLLCOM.CTipoDato.ETipoComprobacion.Suma))
        cmbInterfiereTotal.Items.Add(New Item("Resta", DLLCOM.CTipoDato.ETipoComprobacion.Resta))
        cmbInterfiereTotal.SelectedIndex = 0
        ' btnAceptar enumerates and adds to this collection, so it must exist before accept.
        If DLLCOM.CUserFact.m_TiposDatos Is Nothing Then
            DLLCOM.CUserFact.m_TiposDatos = New DLLCOM.ColTiposDatos()
        End If

    End Sub

    Private Sub cmbTipoCampo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipoCampo.SelectedIndexChanged
        ' The selection is kept when disabled: choosing Moneda, picking Suma, then switching to
        ' Fecha still passes Suma on accept.
        cmbInterfiereTotal.Enabled = (CType(cmbTipoCampo.SelectedItem, Item).Valor = DLLCOM.CTipoDato.ETipoValor.Moneda)

    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        If String.IsNullOrEmpty(txtNombreCampo.Text) Then
            Advertencia("No ha introducido nombre del Campo")
            Exit Sub
        End If
        If String.IsNullOrEmpty(txtAbreviatura.Text) Then
            Advertencia("No ha introducido una Abreviatura para el nombre del Campo")
            Exit Sub
        End If
        ' Editing skips the duplicate check, so a renamed field may match another field's name or
        ' abbreviation.
        If Not m_TipoDato Is Nothing Then
            m_TipoDato.Modificar(txtNombreCampo.Text, txtAbreviatura.Text, cmbTipoCampo.SelectedItem.valor, cmbInterfiereTotal.SelectedItem.valor)
        Else
            'comprobar que no existe el tipo de dato
            For Each da As DLLCOM.CTipoDato In DLLCOM.CUserFact.m_TiposDatos
                ' Within each existing field the name is checked before the abbreviation; the
                ' first conflict found stops the accept without changes.
                If da.TextoExtendido = txtNombreCampo.Text Then
                    Advertencia("Ya existe un campo con este nombre, renombre este campo.")
                    Exit Sub
                End If
                If da.Texto = txtAbreviatura.Text Then
                    Advertencia("Ya existe un campo con esta abreviatura, renombre la abreviatura.")
                    Exit Sub
                End If
            Next

            m_TipoDatoCreado = New DLLCOM.CTipoDato(txtNombreCampo.Text, txtAbreviatura.Text, cmbTipoCampo.SelectedItem.valor, cmbInterfiereTotal.SelectedItem.valor)
            DLLCOM.CUserFact.m_TiposDatos.Add(m_TipoDatoCreado)

        End If
        ' ahora almacenar los tiposDatos que se han creado
        Dim tiposDesdeRepositorio As New ColTiposDatos
        ' Entries of a freshly built ColTiposDatos marked DatoCreado are merged when no entry with
        ' the same enXML key exists, so they are included in the save below.
        For Each da As DLLCOM.CTipoDato In tiposDesdeRepositorio
            If da.DatoCreado Then
                If DLLCOM.CUserFact.m_TiposDatos.Item(da.enXML) Is Nothing Then
                    DLLCOM.CUserFact.m_TiposDatos.Add(da)
                End If
            End If
        Next
        ' Saving runs on both the edit and the create path.
        DLLCOM.CUserFact.m_TiposDatos.GuardarTiposDatos()
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub txtNombreCampo_TextChanged(sender As Object, e As EventArgs) Handles txtNombreCampo.TextChanged
        Dim nombreCampo As String = txtNombreCampo.Text

        ' The abbreviation mirrors the name while it is shorter than MaxLength, overwriting manual
        ' edits: with MaxLength 5, "Peso" is copied but at "Pesos" the abbreviation stays "Peso".
        If nombreCampo.Length < txtAbreviatura.MaxLength Then
            txtAbreviatura.Text = txtNombreCampo.Text
        End If
    End Sub

    Private Sub FrmAddCampo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = DLLCOM.CUserFact.m_Configuracion.NombrePrograma + " Añadir Campo"
        Try
            Dim cc As New ColorConverter()
            ' An unparseable color string is logged and the default background is kept.
            Me.BackColor = cc.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo)
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    Private Sub pctAyuda_Click(sender As Object, e As EventArgs) Handles PctAyuda.Click
        MostrarAyuda($"Manuales\2.5.- Annadir Campo.pdf")
        ' Clears the hover styling from MouseEnter after the help document is requested.
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub pctAyuda_MouseEnter(sender As Object, e As EventArgs) Handles PctAyuda.MouseEnter
        ' Light gray fill plus border mark the hover state; MouseLeave and Click undo both.
        PctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)
        PctAyuda.BorderStyle = BorderStyle.FixedSingle
        PctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(sender As Object, e As EventArgs) Handles PctAyuda.MouseLeave
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub
End Class
