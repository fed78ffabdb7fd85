' A dialog for editing a number format string, which it hands back through formatoNumero. The user
' can type the string or use a context menu that appends runs of "!", "?" or "$" placeholders or a
' trailing star marker. Every appending menu action first strips any "!*" or "*", so the star can
' only end up at the end. Accepting checks the text with a regular expression, and only when it
' passes copies it to formatoNumero and closes with OK. Closing the dialog any other way leaves
' formatoNumero as it was given to the constructor.
Option Strict Off
Friend Class FrmFormatoNumero

    Inherits System.Windows.Forms.Form
    Enum ETipoCampo
        Normal = 0
        Base = 1
        Porcentaje = 2
    End Enum
    ''' <summary>
    ''' Holds the result that the caller reads after an OK close; it starts as the constructor's
    ''' argument.
    ''' </summary>
    Friend formatoNumero As String
    Sub New(ByRef formato As String)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue código de inicialización después de la llamada a InitializeComponent().
        formatoNumero = formato
        txtFormato.Text = formato
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Dim formatoValido As Boolean

        ' The pattern accepts any run of characters without "*", optionally ending in exactly "!*"
        ' or "?*". For example, "??!!*" and "" pass, while "A*B", "$*" and "*" fail.
        formatoValido = System.Text.RegularExpressions.Regex.IsMatch(txtFormato.Text, "^[^*]*(!\*|\?\*)?$")

        If Not formatoValido Then

            MsgBox("El carácter * solamente puede aparecer al final de la cadena de formato, además debe estar precedido por el carácter ! o por el carácter ?", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Modifique la cadena de formato")
        Else
            formatoNumero = txtFormato.Text
            Me.DialogResult = Windows.Forms.DialogResult.OK

            Me.Close()
        End If

    End Sub


    Private Sub InsertarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertarToolStripMenuItem.Click

        Dim fmCar As FrmMapaCaracteres

        ' "!*" is removed before any lone "*", so the "!" in front of the star goes too. For
        ' example, "!!*" becomes "!", but "??*" becomes "??" because its "?" stays.
        txtFormato.Text = txtFormato.Text.Replace("!*", "")
        txtFormato.Text = txtFormato.Text.Replace("*", "")

        fmCar = New FrmMapaCaracteres
        fmCar.BackColor = BackColor
        fmCar.StartPosition = FormStartPosition.CenterParent
        fmCar.Font = Me.Font

        If fmCar.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            txtFormato.Text += fmCar.CaracterSeleccionado
        End If

    End Sub

    Private Sub btnFormato_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFormato.Click

        ' Places the menu so its right edge lines up with the button's right edge and its top
        ' overlaps the button's bottom by 2 pixels.
        cnInsercionFormato.Show(Me, btnFormato.Left + btnFormato.Width - cnInsercionFormato.Width, btnFormato.Top + btnFormato.Height - 2)

    End Sub

    Private Sub SoloNúmerosToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SoloNúmerosToolStripMenuItem.Click

        txtFormato.Text = txtFormato.Text.Replace("!*", "")
        txtFormato.Text = txtFormato.Text.Replace("*", "")
        ' Appending after the strip keeps a single "!*" at the very end, which is the form the
        ' accept check allows.
        txtFormato.Text += "!*"

    End Sub

    Private Sub AñadirNumeroToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AñadirNumeroToolStripMenuItem.Click

        Dim fmCantidad As FrmCantidad

        txtFormato.Text = txtFormato.Text.Replace("!*", "")
        txtFormato.Text = txtFormato.Text.Replace("*", "")

        fmCantidad = New FrmCantidad

        If fmCantidad.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' Appends Cantidad copies of "!", for example 3 gives "!!!". If the quantity dialog is
            ' not confirmed, one "!" is added anyway.
            txtFormato.Text += New String("!"c, fmCantidad.Cantidad)
        Else
            txtFormato.Text += "!"
        End If

    End Sub

    Private Sub AñadirLetraToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AñadirLetraToolStripMenuItem.Click

        Dim fmCantidad As FrmCantidad

        txtFormato.Text = txtFormato.Text.Replace("!*", "")
        txtFormato.Text = txtFormato.Text.Replace("*", "")

        fmCantidad = New FrmCantidad

        If fmCantidad.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' Same as the number case but with "?". Cancelling the quantity dialog still adds one
            ' "?".
            txtFormato.Text += New String("?"c, fmCantidad.Cantidad)
        Else
            txtFormato.Text += "?"
        End If

    End Sub

    Private Sub FechadosCifrasToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FechadosCifrasToolStripMenuItem.Click

        txtFormato.Text = txtFormato.Text.Replace("!*", "")
        txtFormato.Text = txtFormato.Text.Replace("*", "")
        txtFormato.Text += "$$"

    End Sub

    Private Sub FechacuatroCifrasToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FechacuatroCifrasToolStripMenuItem.Click

        txtFormato.Text = txtFormato.Text.Replace("!*", "")
        txtFormato.Text = txtFormato.Text.Replace("*", "")
        txtFormato.Text += "$$$$"

    End Sub

    Private Sub LimpiarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LimpiarToolStripMenuItem.Click

        Dim fmCantidad As FrmCantidad

        fmCantidad = New FrmCantidad

        If fmCantidad.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            If txtFormato.Text.Length > 0 Then
                ' Removes the last Cantidad characters, with one exception: a count of 1 on text
                ' ending in "!*" drops both marker characters. For example, "??!*" with 1 gives
                ' "??", "abcd" with 2 gives "ab", and "abc" with 5 gives "".
                If fmCantidad.Cantidad = 1 AndAlso txtFormato.Text.EndsWith("!*") Then
                    txtFormato.Text = txtFormato.Text.Replace("!*", "")
                ElseIf fmCantidad.Cantidad >= txtFormato.Text.Length Then
                    txtFormato.Text = ""
                Else
                    txtFormato.Text = txtFormato.Text.Substring(0, txtFormato.Text.Length - fmCantidad.Cantidad)
                End If
            End If
        End If

    End Sub

    Private Sub LimpiarTodoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LimpiarTodoToolStripMenuItem.Click
        txtFormato.Text = ""
    End Sub

    Private Sub FrmFormato_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = DLLCOM.CUserFact.m_Configuracion.NombrePrograma & " Añadir Campo"
        Try
            Dim colorcnv As New ColorConverter
            ' The title and background come from the shared configuration. If the color string
            ' cannot be converted, the exception is logged and the designer's background stays.
            Me.BackColor = colorcnv.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub pctAyuda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PctAyuda.Click
        'Nuevo 20090203: Visor de ayuda y desactivación de resaltado
        MostrarAyuda("Manuales\2.4.-Annadir numero factura.pdf")
        ' Clears the hover highlight set on MouseEnter, since the pointer may not trigger
        ' MouseLeave while the help viewer is open.
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub pctAyuda_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PctAyuda.MouseEnter
        PctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)
        PctAyuda.BorderStyle = BorderStyle.FixedSingle
        ' Moves focus to the picture box while it is highlighted.
        PctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PctAyuda.MouseLeave
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub
End Class
