''' <summary>
''' Shows a dialog where the user picks one currency-type invoice datum from the given collection.
''' The constructor fills the combo box with Item wrappers, leaving out the datum passed as
''' datoRecursivo. Changing the selection copies the chosen datum into DatoSeleccionado. Accept
''' closes the form with OK only once that field is set. On load, the form applies the configured
''' icon and background colour.
''' </summary>
Friend Class FrmSelecDatoRef

    ''' <summary>
    ''' Stays Nothing until a combo item is chosen, and goes back to Nothing when the selection
    ''' clears.
    ''' </summary>
    Friend DatoSeleccionado As DLLCOM.CDatoFactura

    Public Sub New(ByVal coldatos As DLLCOM.ColDatosFactura, datoRecursivo As DLLCOM.CDatoFactura)
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent().

        For Each dato As DLLCOM.CDatoFactura In coldatos

            ' The reference comparison skips the exact instance passed in, so a datum cannot refer
            ' to itself.
            If dato IsNot datoRecursivo AndAlso dato.Tipo.tipoValor = DLLCOM.CTipoDato.ETipoValor.Moneda Then
                Dim texto As String

                texto = dato.Tipo.TextoExtendido

                If Not dato.TipoIva Is Nothing Then
                    ' The VAT rate used is the one in force on the invoice date, so a rate of 21
                    ' turns "Base" into "Base (21%)".
                    texto = texto & " (" & dato.TipoIva.Valor(coldatos.FechaFactura) & "%)"
                End If


                cmbTipoRelacion.Items.Add(New Item(texto, dato))
            End If

        Next

    End Sub

    Private Sub cmbTipoRelacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoRelacion.SelectedIndexChanged
        If cmbTipoRelacion.SelectedItem IsNot Nothing Then
            DatoSeleccionado = DirectCast(cmbTipoRelacion.SelectedItem, Item).Valor
        Else
            DatoSeleccionado = Nothing
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        If DatoSeleccionado Is Nothing Then
            M_Global.Advertencia("Debe seleccionar algún dato")
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub FrmSelecDatoRef_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim RutaEjecutable As String = M_Utilidades.PathDigiFactIn
        Try
            ' If the icon fails to load, the colour step is skipped too, because both steps share
            ' one Try block and the error is only logged.
            Dim rutaicono As String = IO.Path.Combine(RutaEjecutable, DLLCOM.CUserFact.m_Configuracion.Icono)
            Dim ic As New Icon(rutaicono)
            Me.Icon = ic

            Dim converter As New ColorConverter
            Me.BackColor = DirectCast(converter.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo), Color)

        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub
End Class
