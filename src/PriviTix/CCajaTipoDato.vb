''' <summary>
''' Shows one data type as a clickable label with edit and delete buttons, and passes user actions
''' to its container through events instead of acting on them itself. Setting TipoDato decides the
''' label text and which buttons are enabled. A click or double-click keeps the box highlighted
''' until DeSeleccionar is called, and hovering changes the highlight only while the box is not
''' selected.
''' </summary>
Friend Class CCajaTipoDato
    Public Event TipoDatoSeleccionado(ByVal TipoDato As Object)
    Public Event DobleClickTipoDatoSeleccionado(ByVal TipoDato As Object)
    Public Event EliminadoTipoDato(ByVal TipoDato As Object)
    Public Event ModificadoTipoDato()
    Private bSeleccionado As Boolean
    Private m_TipoDato As Object
    Friend Property TipoDato() As Object
        Get
        Return m_TipoDato
        End Get
        Set(ByVal value As Object)
            ' Edit and delete are enabled only for a CTipoDato whose id is above 36 and whose
            ' Usado flag is not set; an id of 36 or less leaves both disabled.
            If (Not value Is Nothing AndAlso TypeOf value Is DLLCOM.CTipoDato) Then
                btnEliminar.Enabled = value.idTipoDato > 36
                btnModificar.Enabled = value.idTipoDato > 36
                If value.idTipoDato > 36 And CType(value, DLLCOM.CTipoDato).Usado Then
                    btnModificar.Enabled = False
                    btnEliminar.Enabled = False
                End If
                ' When EstadoLicencia.VersionNotasDeDespacho is set, the type whose id equals
                ' ETipoDato.Numero is labelled "Bastidor" instead of its extended text.
                If value.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.Numero Then 'Bastidor 
                    If EstadoLicencia.VersionNotasDeDespacho Then
                        Me.lbTexto.Text = "Bastidor"
                    Else
                        Me.lbTexto.Text = value.TextoExtendido
                    End If
                Else
                    Me.lbTexto.Text = value.TextoExtendido
                End If
                Me.m_TipoDato = value
            Else
                ' Any other value must be Nothing, which empties the label, or an Item, whose
                ' Texto is shown; both buttons stay disabled either way.
                btnModificar.Enabled = False
                btnEliminar.Enabled = False
                lbTexto.Text = If(value Is Nothing, String.Empty, CType(value, Item).Texto)
                Me.m_TipoDato = value
            End If
        End Set
    End Property
    Private Sub lbTexto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbTexto.Click
        lbTexto.ForeColor = Color.Red
        lbTexto.BorderStyle = BorderStyle.FixedSingle
        ' The flag keeps the red highlight in place, because the hover handlers skip their changes
        ' while it is set.
        bSeleccionado = True
        RaiseEvent TipoDatoSeleccionado(TipoDato)
    End Sub

    Private Sub lbTexto_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbTexto.DoubleClick
        lbTexto.ForeColor = Color.Red
        lbTexto.BorderStyle = BorderStyle.FixedSingle
        bSeleccionado = True
        RaiseEvent DobleClickTipoDatoSeleccionado(TipoDato)
    End Sub
    Private Sub CCajaTipoDato_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter, lbTexto.MouseEnter, btnModificar.MouseEnter, btnEliminar.MouseEnter
        If Not bSeleccionado Then
            lbTexto.ForeColor = Color.Red
            lbTexto.BorderStyle = BorderStyle.FixedSingle
        End If
    End Sub
    Private Sub CCajaTipoDato_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave, lbTexto.MouseLeave, btnModificar.MouseLeave, btnEliminar.MouseLeave
        If Not bSeleccionado Then
            lbTexto.ForeColor = Color.Black
            lbTexto.BorderStyle = BorderStyle.None
        End If
    End Sub
    ''' <summary>
    ''' This is the only way to clear the selection and the highlight set by a click.
    ''' </summary>
    Public Sub DeSeleccionar()
        bSeleccionado = False
        lbTexto.ForeColor = Color.Black
        lbTexto.BorderStyle = BorderStyle.None
    End Sub
    Private Sub btnModificar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModificar.Click
        Dim oTipoDato As DLLCOM.CTipoDato

        If TypeOf TipoDato Is DLLCOM.CTipoDato Then
            oTipoDato = TipoDato
        Else
            Exit Sub
        End If

        Using frm As New FrmAddCampo(oTipoDato)

            ' The change event fires only when the edit dialog closes with OK, so a cancelled edit
            ' raises nothing.
            If frm.ShowDialog() = DialogResult.OK Then
                RaiseEvent ModificadoTipoDato()
            End If
        End Using
    End Sub
    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click
        ' The box does not delete anything itself; it only passes its current TipoDato to whoever
        ' handles the event.
        RaiseEvent EliminadoTipoDato(TipoDato)
    End Sub
End Class
