''' <summary>
''' Shows a 20-column grid of buttons for character codes 32 to 255. Clicking one stores its
''' character, sets the result to OK and closes the dialog.
''' </summary>
Public Class FrmMapaCaracteres
    Public CaracterSeleccionado As Char

    Public Sub New()
        Me.InitializeComponent()

        Dim i As Integer = 32
        While i <= 255
            Dim boton As New Button
            boton.Size = New Size(26, 26)
            ' Code 53 has index 21, giving row 1 (Top 51) and column 1 (Left 43).
            boton.Top = Int((i - 32) / 20) * 26 + 25
            boton.Left = ((i - 32) Mod 20) * 26 + 17
            boton.Text = Chr(i)
            AddHandler boton.Click, AddressOf SeleccionCaracter
            grpSeleccionCaracter.Controls.Add(boton)
            i += 1
        End While
    End Sub
    Public Sub SeleccionCaracter(ByVal o As Object, ByVal e As System.EventArgs)
        Me.CaracterSeleccionado = CType(o, Button).Text.Chars(0)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub FrmMapaCaracteres_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Dim cc As New ColorConverter
            Me.BackColor = cc.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo)

        Catch ex As Exception
            ' If the color can't be converted, the error is logged and the form keeps its default
            ' background.
            M_Global.Log(ex)
        End Try
    End Sub
End Class
