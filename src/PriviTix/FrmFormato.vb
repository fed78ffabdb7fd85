''' <summary>
''' A dialog for editing the format string of the CDatoFactura passed to the constructor: the text
''' box starts with its current format, and the context-menu items append tokens to it. Before
''' appending, those items strip any "!*" and "*" so that a wildcard can stay only at the end of the
''' string. The Aceptar button checks the result with a regex, writes it back into the item only if
''' it has changed, and closes with OK. On load, the form takes its title and background colour from
''' the shared configuration.
''' </summary>
Friend Class FrmFormato


    Public Enum ETipoCampo
        Normal
        Base
        Porcentaje
    End Enum


    ''' <summary>
    ''' Item being edited, set once in the constructor; Aceptar writes the new text into its
    ''' m_Formato field.
    ''' </summary>
    Dim mDato As DLLCOM.CDatoFactura

    ''' <summary>
    ''' InitializeComponent must run first, because the text boxes it creates are filled on the next
    ''' lines.
    ''' </summary>
    Public Sub New(ByVal dato As DLLCOM.CDatoFactura)
        InitializeComponent()
        Me.mDato = dato
        Me.txtNombreCampo.Text = dato.Tipo.TextoExtendido
        Me.txtFormato.Text = dato.Formato
    End Sub



    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' The pattern accepts any text without "*", optionally ending in exactly "!*" or "?*":
        ' "AB!*" passes, while "A*B" and "A*" fail and leave the dialog open.
        If System.Text.RegularExpressions.Regex.IsMatch(txtFormato.Text, "^[^*]*(!\*|\?\*)?$") = False Then
            MsgBox("El carácter * solamente puede aparecer al final de la cadena de formato, además debe estar precedido por el carácter ! o por el carácter ?", MsgBoxStyle.Information, "Modifique la cadena de formato")
        Else
            ' When the text is unchanged, m_Formato is not assigned at all.
            If txtFormato.Text <> mDato.Formato Then
                mDato.m_Formato = txtFormato.Text
            End If
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub



    Private Sub InsertarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertarToolStripMenuItem.Click
        ' Removing "!*" before "*" means "AB!*" becomes "AB", while "AB?*" keeps its "?" and
        ' becomes "AB?".
        Me.txtFormato.Text = Me.txtFormato.Text.Replace("!*", "")
        Me.txtFormato.Text = Me.txtFormato.Text.Replace("*", "")
        Dim frm As New FrmMapaCaracteres
        frm.BackColor = Me.BackColor
        frm.StartPosition = FormStartPosition.CenterParent
        frm.Font = Me.Font
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtFormato.Text &= frm.CaracterSeleccionado
        End If
    End Sub

    Private Sub btnFormato_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFormato.Click
        ' Places the menu so its right edge lines up with the button's right edge, two pixels
        ' above the button's bottom.
        Me.cnInsercionFormato.Show(Me, Me.btnFormato.Left + Me.btnFormato.Width - Me.cnInsercionFormato.Width, Me.btnFormato.Top + Me.btnFormato.Height - 2)
    End Sub

    Private Sub SoloNúmerosToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SoloNúmerosToolStripMenuItem.Click
        Me.txtFormato.Text = Me.txtFormato.Text.Replace("!*", "")
        Me.txtFormato.Text = Me.txtFormato.Text.Replace("*", "")
        ' Appends the "!*" ending that the Aceptar regex allows as a final token.
        Me.txtFormato.Text &= "!*"
    End Sub

    Private Sub AñadirNumeroToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AñadirNumeroToolStripMenuItem.Click
        Me.txtFormato.Text = Me.txtFormato.Text.Replace("!*", "")
        Me.txtFormato.Text = Me.txtFormato.Text.Replace("*", "")
        Using frm As New FrmCantidad
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Repeats the token Cantidad times, so 3 gives "!!!"; cancelling the count dialog
            ' still appends a single "!".
            Me.txtFormato.Text &= New String("!"c, frm.Cantidad)
        Else
            Me.txtFormato.Text &= "!"
        End If
        End Using
    End Sub

    Private Sub AñadirLetraToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AñadirLetraToolStripMenuItem.Click
        Me.txtFormato.Text = Me.txtFormato.Text.Replace("!*", "")
        Me.txtFormato.Text = Me.txtFormato.Text.Replace("*", "")
        Dim frm As New FrmCantidad
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Same as the number item but with "?", for example 2 gives "??".
            Me.txtFormato.Text &= New String("?"c, frm.Cantidad)
        Else
            Me.txtFormato.Text &= "?"
        End If
    End Sub

    Private Sub FechadosCifrasToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FechadosCifrasToolStripMenuItem.Click
        Me.txtFormato.Text = Me.txtFormato.Text.Replace("!*", "")
        Me.txtFormato.Text = Me.txtFormato.Text.Replace("*", "")
        Me.txtFormato.Text &= "$$"
    End Sub

    Private Sub FechacuatroCifrasToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FechacuatroCifrasToolStripMenuItem.Click
        Me.txtFormato.Text = Me.txtFormato.Text.Replace("!*", "")
        Me.txtFormato.Text = Me.txtFormato.Text.Replace("*", "")
        Me.txtFormato.Text &= "$$$$"
    End Sub


    Private Sub LimpiarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LimpiarToolStripMenuItem.Click
        Dim frm As New FrmCantidad
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If Me.txtFormato.Text.Length > 0 Then
                ' A count of 1 on text ending in "!*" removes that two-character marker as a unit,
                ' using Replace, which drops every "!*" in the text.
                If frm.Cantidad = 1 AndAlso Me.txtFormato.Text.EndsWith("!*") Then
                    Me.txtFormato.Text = Me.txtFormato.Text.Replace("!*", "")
                ElseIf frm.Cantidad >= Me.txtFormato.Text.Length Then
                    Me.txtFormato.Text = ""
                Else
                    ' Cuts characters from the end: "ABCD" with a count of 2 becomes "AB".
                    Me.txtFormato.Text = Me.txtFormato.Text.Substring(0, Me.txtFormato.Text.Length - frm.Cantidad)
                End If
            End If
        End If
    End Sub

    Private Sub LimpiarTodoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LimpiarTodoToolStripMenuItem.Click
        Me.txtFormato.Text = ""
    End Sub

    Private Sub FrmFormato_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = DLLCOM.CUserFact.m_Configuracion.NombrePrograma & " Añadir Campo"
        Try
            Dim ColorCon As New ColorConverter
            ' If the configured colour string cannot be converted, the error is logged and the
            ' form keeps its designer colour.
            Me.BackColor = ColorCon.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
#Region "Efectos Controles"

    Private Sub pctAyuda_Click(sender As Object, e As EventArgs) Handles PctAyuda.Click
        M_Global.MostrarAyuda("Manuales\2.4.-Annadir numero factura.pdf")
        ' Resets the hover highlight applied in MouseEnter.
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub


    Private Sub pctAyuda_MouseEnter(sender As Object, e As EventArgs) Handles PctAyuda.MouseEnter
        PctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)
        PctAyuda.BorderStyle = BorderStyle.FixedSingle
        ' Gives the picture box focus while the pointer is over it.
        PctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(sender As Object, e As EventArgs) Handles PctAyuda.MouseLeave
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub
#End Region

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click

    End Sub
End Class
