''' <summary>
''' Shows the filter text and a vertical stack of result controls for the given results, plus help
''' and close actions. The constructor sets the filter and passes the results to CargarResultados.
''' That method walks two levels: each top-level item whose Valor is a non-empty ColItem adds one
''' UCResultado per child, labelled with the parent's Texto. The help button opens an HTML page
''' named after the form. ProcessDialogKey maps Escape to closing the form and F1 to the help
''' handler.
''' </summary>
Public Class FrmResultados

    Private Sub CargarResultados(ByVal Resultados As PririLia.ColItem)
        Try
            Dim Y As Integer = 0
            Dim ucrTmp As UCResultado
            If Not Resultados Is Nothing AndAlso Resultados.Count > 0 Then
                For Each i As PririLia.CItem In Resultados
                    ' Items whose Valor is missing, not a ColItem, or empty add no controls.
                    If Not i.Valor Is Nothing AndAlso TypeOf i.Valor Is PririLia.ColItem AndAlso CType(i.Valor, PririLia.ColItem).Count > 0 Then
                        For Each ii As PririLia.CItem In CType(i.Valor, PririLia.ColItem)
                            ucrTmp = New UCResultado(i.Texto, ii)
                            ucrTmp.Left = 6
                            ' Controls stack from a 6-pixel offset with no gap between them. For
                            ' example, two controls of height 50 get Top 6 and 56.
                            ucrTmp.Top = Y + 6
                            Y += ucrTmp.Height
                            pnResultados.Controls.Add(ucrTmp)
                        Next
                    End If
                Next
            End If
        Catch
        End Try
    End Sub

    Friend Sub New(ByVal Filtro As String, ByVal Resultados As PririLia.ColItem)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        txtFiltro.Text = Filtro
        CargarResultados(Resultados)
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Close()
    End Sub

    Private Sub btnAyuda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAyuda.Click
        Try
            ' The file name comes from the form's Name, so renaming the form changes which help
            ' page is looked for.
            Dim rutaFichero As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "Lorvivex/Bin/Ayuda/" & Me.Name & ".htm")
            If Not IO.File.Exists(rutaFichero) Then
                MessageBox.Show("No se ha podido localizar el archivo de ayuda asociado a este formulario", "Lorvivex Gestión de Plugins", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If
            Process.Start(rutaFichero)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Excepcion " & Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            Me.Close()
        ElseIf keyData = Keys.F1 Then
            ' F1 reuses the click handler. Neither this branch nor the Escape branch sets a return
            ' value, so the function returns False.
            btnAyuda_Click(btnAyuda, New EventArgs)
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function

End Class
