' Lets the user build a date format from day, month and year parts and two separators. The year is
' edited with 'a' letters but stored with 'y'. The constructor splits an incoming format into its
' parts with one regular expression and fills the text boxes. After that, the preset combo, the
' context menus and the character-map dialog overwrite individual boxes. Accepting checks each
' part against its allowed letter counts and joins the five boxes into formatoFecha, which the
' caller reads after an OK result.
Imports System.Text.RegularExpressions
Friend Class FrmFormatoFecha

    Public Enum ETipoCampo
        Normal = 0
        Base = 1
        Porcentaje = 2
    End Enum

    ''' <summary>
    ''' Result read by the caller. It starts as the incoming format with 'y' year letters, so Cancel
    ''' returns it unchanged, and it is replaced only when Accept passes validation.
    ''' </summary>
    Friend formatoFecha As String
    ''' <summary>
    ''' Parts parsed in the constructor. They stay empty when the input is Nothing or when the regex
    ''' times out before reaching them.
    ''' </summary>
    Private formatoDia As String = ""
    Private formatoMes As String = ""
    Private formatoAnio As String = ""
    Private primerSeparador As String = ""
    Private segundoSeparador As String = ""

    Public Sub New(ByRef formato As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        If Not IsNothing(formato) Then formato = formato.Replace("a", "y")

        If Not IsNothing(formato) Then
            Try
                ' The day must start the string (the ^), followed by 1 to 4 non-M characters, 1 to
                ' 4 M, 1 to 4 characters that are neither M nor y, and exactly yyyy or yy. Each
                ' Replace below swaps the whole match for one group, so 'dd/MM/yyyy' gives 'dd',
                ' '/', 'MM', '/', 'yyyy'. With no match, Replace returns the input unchanged and
                ' that field receives the whole string.
                Dim pattern As String = "\b(?<day>(?=d{1,2})^d{1,2})(?<separador1>[^M]{1,4})(?<month>(?=M{1,4})M{1,4})(?<separador2>[^My]{1,4})(?<year>(?=y{4})y{4}|(?=y{2})y{2})\b"
                formatoDia = Regex.Replace(formato, pattern, "${day}", RegexOptions.None, TimeSpan.FromMilliseconds(150))
                primerSeparador = Regex.Replace(formato, pattern, "${separador1}", RegexOptions.None, TimeSpan.FromMilliseconds(150))
                formatoMes = Regex.Replace(formato, pattern, "${month}", RegexOptions.None, TimeSpan.FromMilliseconds(150))
                segundoSeparador = Regex.Replace(formato, pattern, "${separador2}", RegexOptions.None, TimeSpan.FromMilliseconds(150))
                formatoAnio = Regex.Replace(formato, pattern, "${year}", RegexOptions.None, TimeSpan.FromMilliseconds(150))
                ' Converts the year back to the 'a' letters shown in the boxes, for example 'yyyy'
                ' becomes 'aaaa'.
                formatoAnio = formatoAnio.Replace("y", "a")

            Catch ex As RegexMatchTimeoutException
            End Try
        End If

        formatoFecha = formato


        ' Combo items use 'a' for the year, so the lookup compares with that spelling, for example
        ' 'dd/MM/aaaa'.
        If Not IsNothing(formato) Then formato = formato.Replace("y", "a")

        Dim indice As Integer = 0

        ' Index 0 is the neutral entry and stays selected when no item matches. The combo needs at
        ' least one item for this assignment.
        CBFormatosEstandar.SelectedIndex = 0

        ' Selecting a match raises SelectedIndexChanged, which fills the boxes with dd, MM and a
        ' year. The assignments after the loop then overwrite them with the parsed parts.
        For Each valor As String In CBFormatosEstandar.Items

            If valor = formato Then
                CBFormatosEstandar.SelectedIndex = indice
                Exit For
            End If

            indice += 1

        Next

        txtFormatoDia.Text = formatoDia
        txtFormatoMes.Text = formatoMes
        txtFormatoAnio.Text = formatoAnio
        txtSeparador1.Text = primerSeparador
        txtSeparador2.Text = segundoSeparador
    End Sub


    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Dim sirve As Boolean

        ' The lookahead anchored at $ requires the whole text to be d or dd, so 'ddd' or 'd.'
        ' fails.
        sirve = Regex.IsMatch(txtFormatoDia.Text, "(?=d{1,2}$)^d{1,2}")

        If sirve = False Then
            MsgBox("El formato de dia de la fecha debe incluir unicamente d o dd", vbOKOnly + vbInformation, "Modifique la cadena de formato")
            Exit Sub
        End If

        sirve = Regex.IsMatch(txtFormatoMes.Text, "(?=M{1,4}$)^M{1,4}")

        If sirve = False Then
            MsgBox("El formato mes de la fecha debe incluir unicamente M o MM o MMM o MMMM", vbOKOnly + vbInformation, "Modifique la cadena de formato")
            Exit Sub
        End If

        ' The year typed with 'a' is converted to 'y' before checking, so 'aaaa' becomes 'yyyy'. A
        ' 'y' typed directly also passes.
        Dim formatoTexto = txtFormatoAnio.Text.Replace("a", "y")

        sirve = Regex.IsMatch(formatoTexto, "(?=y{4}$)^y{4}|(?=y{2}$)^y{2}")

        If sirve = False Or txtFormatoAnio.Text.Length > 4 Then
            MsgBox("El formato año de la fecha debe incluir unicamente aa o aaaa", vbOKOnly + vbInformation, "Modifique la cadena de formato")
            Exit Sub
        End If

        ' Separators are copied as typed, so 'dd', ' de ', 'MMMM', ' de ', 'aaaa' yields 'dd de
        ' MMMM de yyyy'.
        formatoFecha = txtFormatoDia.Text & txtSeparador1.Text & txtFormatoMes.Text & txtSeparador2.Text & formatoTexto

        ' An OK result tells the caller that formatoFecha holds the new format.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Strips '!*' before '*' so the pair disappears whole, then appends the character picked in
    ''' the map dialog to the day box.
    ''' </summary>
    Private Sub InsertarToolStripMenuItem_Click(sender As Object, e As EventArgs)
        txtFormatoDia.Text = txtFormatoDia.Text.Replace("!*", "")
        txtFormatoDia.Text = txtFormatoDia.Text.Replace("*", "")

        Dim frmMapaCaracteres As New FrmMapaCaracteres
        frmMapaCaracteres.BackColor = Me.BackColor
        frmMapaCaracteres.StartPosition = FormStartPosition.CenterParent
        frmMapaCaracteres.Font = Me.Font
        Dim result As DialogResult = frmMapaCaracteres.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            txtFormatoDia.Text &= CStr(frmMapaCaracteres.CaracterSeleccionado)
        End If
    End Sub

    Private Sub btnFormato_Click(sender As Object, e As EventArgs) Handles btnFormatoDia.Click
        ' Places the menu with its right edge on the button's right edge and its top 2 pixels
        ' above the button's bottom.
        cnInsercionDia.Show(Me, btnFormatoDia.Left + btnFormatoDia.Width - cnInsercionDia.Width, btnFormatoDia.Top + btnFormatoDia.Height - 2)
    End Sub

    ''' <summary>
    ''' The preset menu items replace the whole box content instead of appending to it.
    ''' </summary>
    Private Sub DToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DToolStripMenuItem.Click
        txtFormatoDia.Text = "d"
    End Sub

    ''' <summary>
    ''' Appends as many '!' as FrmCantidad returns, or a single '!' when that dialog is not
    ''' confirmed, after the same '!*' and '*' cleanup.
    ''' </summary>
    Private Sub AñadirNumeroToolStripMenuItem_Click(sender As Object, e As EventArgs)
        txtFormatoDia.Text = txtFormatoDia.Text.Replace("!*", "")
        txtFormatoDia.Text = txtFormatoDia.Text.Replace("*", "")

        Dim frmCantidad As New FrmCantidad
        If frmCantidad.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtFormatoDia.Text += New String("!"c, frmCantidad.Cantidad)
        Else
            txtFormatoDia.Text += "!"
        End If
    End Sub

    ''' <summary>
    ''' Works like the '!' variant but appends '?' characters.
    ''' </summary>
    Private Sub AñadirLetraToolStripMenuItem_Click(sender As Object, e As EventArgs)
        txtFormatoDia.Text = txtFormatoDia.Text.Replace("!*", "")
        txtFormatoDia.Text = txtFormatoDia.Text.Replace("*", "")

        Dim frmCantidad As New FrmCantidad
        If frmCantidad.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtFormatoDia.Text += New String("?"c, frmCantidad.Cantidad)
        Else
            txtFormatoDia.Text += "?"
        End If
    End Sub

    ''' <summary>
    ''' After the same cleanup, appends two '$'; the next handler appends four.
    ''' </summary>
    Private Sub FechadosCifrasToolStripMenuItem_Click(sender As Object, e As EventArgs)
        txtFormatoDia.Text = txtFormatoDia.Text.Replace("!*", "")
        txtFormatoDia.Text = txtFormatoDia.Text.Replace("*", "")
        txtFormatoDia.Text += "$$"
    End Sub

    Private Sub FechacuatroCifrasToolStripMenuItem_Click(sender As Object, e As EventArgs)
        txtFormatoDia.Text = txtFormatoDia.Text.Replace("!*", "")
        txtFormatoDia.Text = txtFormatoDia.Text.Replace("*", "")
        txtFormatoDia.Text += "$$$$"
    End Sub

    Private Sub FrmFormato_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Title and background both come from the shared configuration. An unreadable color string
        ' is logged and the existing background stays.
        Me.Text = DLLCOM.CUserFact.m_Configuracion.NombrePrograma & " Añadir Campo"
        Try
            Dim rgbConv As New ColorConverter
            Me.BackColor = rgbConv.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    Private Sub pctAyuda_Click(sender As Object, e As EventArgs) Handles PctAyuda.Click
        ' Also resets the hover styling that MouseEnter applied.
        MostrarAyuda("Manuales\2.4.-Annadir numero factura.pdf")
        Me.PctAyuda.BackColor = Color.Transparent
        Me.PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub pctAyuda_MouseEnter(sender As Object, e As EventArgs) Handles PctAyuda.MouseEnter
        Me.PctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)
        Me.PctAyuda.BorderStyle = BorderStyle.FixedSingle
        ' Moves focus to the picture box while the pointer is over it.
        Me.PctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(sender As Object, e As EventArgs) Handles PctAyuda.MouseLeave
        Me.PctAyuda.BackColor = Color.Transparent
        Me.PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub BtnMesFormato_Click(sender As Object, e As EventArgs) Handles btnFormatoMes.Click
        cnInsercionMes.Show(Me, btnFormatoMes.Left + btnFormatoMes.Width - cnInsercionMes.Width, btnFormatoMes.Top + btnFormatoMes.Height - 2)
        ' Returning to index 0 drops any preset selection. The handler returns at 0, so the boxes
        ' keep their content.
        CBFormatosEstandar.SelectedIndex = 0
    End Sub

    Private Sub btnFormatoAnio_Click(sender As Object, e As EventArgs) Handles btnFormatoAnio.Click
        cnInsercionAnio.Show(Me, btnFormatoAnio.Left + btnFormatoAnio.Width - cnInsercionAnio.Width, btnFormatoAnio.Top + btnFormatoAnio.Height - 2)
        CBFormatosEstandar.SelectedIndex = 0
    End Sub

    Private Sub btnPrimerSeparador_Click(sender As Object, e As EventArgs) Handles btnPrimerSeparador.Click

        ' Using disposes the modal map dialog after each use. ShowDialog(Me) gives CenterParent
        ' this form to center on.
        Using frmMapaCaracteres As New FrmMapaCaracteres
        frmMapaCaracteres.BackColor = Me.BackColor
        frmMapaCaracteres.StartPosition = FormStartPosition.CenterParent
        frmMapaCaracteres.Font = Me.Font
        Dim result As DialogResult = frmMapaCaracteres.ShowDialog(Me)
        If result = Windows.Forms.DialogResult.OK Then
            txtSeparador1.Text = CStr(frmMapaCaracteres.CaracterSeleccionado)
        End If
        End Using
        ' The preset is cleared after the dialog closes, even when it was cancelled.
        CBFormatosEstandar.SelectedIndex = 0
    End Sub

    Private Sub btnSegundoSeparador_Click(sender As Object, e As EventArgs) Handles btnSegundoSeparador.Click

        Using frmMapaCaracteres As New FrmMapaCaracteres
        frmMapaCaracteres.BackColor = Me.BackColor
        frmMapaCaracteres.StartPosition = FormStartPosition.CenterParent
        frmMapaCaracteres.Font = Me.Font
        Dim result As DialogResult = frmMapaCaracteres.ShowDialog(Me)
        If result = Windows.Forms.DialogResult.OK Then
            txtSeparador2.Text = CStr(frmMapaCaracteres.CaracterSeleccionado)
        End If
        End Using
        CBFormatosEstandar.SelectedIndex = 0
    End Sub

    Private Sub DdToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DdToolStripMenuItem.Click
        txtFormatoDia.Text = "dd"
    End Sub

    Private Sub MToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MToolStripMenuItem.Click
        txtFormatoMes.Text = "M"
    End Sub

    Private Sub MMToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MMToolStripMenuItem.Click
        txtFormatoMes.Text = "MM"
    End Sub

    Private Sub MMMToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MMMToolStripMenuItem.Click
        txtFormatoMes.Text = "MMM"
    End Sub

    Private Sub MMMMToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MMMMToolStripMenuItem.Click
        txtFormatoMes.Text = "MMMM"
    End Sub

    Private Sub YyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles YyToolStripMenuItem.Click
        txtFormatoAnio.Text = "aa"
    End Sub

    Private Sub YyyyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles YyyyToolStripMenuItem.Click
        txtFormatoAnio.Text = "aaaa"
    End Sub

    Private Sub ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem2.Click
        txtSeparador1.Text = "/"
    End Sub

    Private Sub ToolStripMenuItem3_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem3.Click
        txtSeparador1.Text = "."
    End Sub

    Private Sub ToolStripMenuItem4_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem4.Click
        txtSeparador1.Text = "-"
    End Sub

    Private Sub DeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeToolStripMenuItem.Click
        ' A separator can be longer than one character; ' de ' fits the 1 to 4 limit in the
        ' constructor regex.
        txtSeparador1.Text = " de "
    End Sub

    Private Sub ToolStripMenuItem5_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem5.Click
        txtSeparador2.Text = "/"
    End Sub

    Private Sub ToolStripMenuItem6_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem6.Click
        txtSeparador2.Text = "."
    End Sub

    Private Sub ToolStripMenuItem7_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem7.Click
        txtSeparador2.Text = "-"
    End Sub
    Private Sub DeToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles DeToolStripMenuItem1.Click
        txtSeparador2.Text = " de "
    End Sub

    Private Sub CBFormatosEstandar_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBFormatosEstandar.SelectedIndexChanged

        ' At index 0 the boxes are left exactly as they are.
        If CBFormatosEstandar.SelectedIndex = 0 Then
            Return
        End If
        ' Item text is read as two day letters followed by the separator, so 'dd.MM.aaaa' gives
        ' '.'. The same separator goes to both boxes.
        Dim separador As String = CBFormatosEstandar.SelectedItem.ToString.Substring(2, 1)
        txtFormatoDia.Text = "dd"
        txtSeparador1.Text = separador
        txtFormatoMes.Text = "MM"
        txtSeparador2.Text = separador
        ' A length of 8 means a two-letter year, as in 'dd-MM-aa'; any other length gives 'aaaa'.
        If CBFormatosEstandar.SelectedItem.ToString.Length = 8 Then
            txtFormatoAnio.Text = "aa"
        Else
            txtFormatoAnio.Text = "aaaa"
        End If

    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' formatoFecha keeps the value assigned in the constructor.
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
