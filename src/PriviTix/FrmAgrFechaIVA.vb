''' <summary>
''' Lets the user edit the dated percentage periods held in a CTipoIva's ColAgrFechasIVA collection,
''' and the type's name. cargarFechas rebuilds a panel with one row of controls per period, plus a
''' final row for adding a new period. Each row control carries its period object in Tag. The
''' LostFocus and Click handlers read that object, check the input, shift neighbouring periods so
''' they don't overlap, write the new values through the m_ members, and call cargarFechas again.
''' TipoIva must be set before the first cargarFechas call, and all the handlers share it.
''' </summary>
Friend Class FrmAgrFechaIVA
    Private TipoIva As DLLCOM.CTipoIva
    Private WithEvents btnAddNuevo As Button
    Private dtpNuevoInicio As DateTimePicker, dtpNuevoFin As DateTimePicker, txtNuevoValor As TextBox
    ''' <summary>
    ''' The shapes are first copied to a list so that each one can still be disposed after the
    ''' container's collection has been cleared and disposed. The container itself is disposed last.
    ''' </summary>
    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer)

        If (AShapeContainer IsNot Nothing) Then

            If (AShapeContainer.Shapes IsNot Nothing) Then

                ' With a copy list ' If not there is an exception
                Dim ShapeList As New List(Of Microsoft.VisualBasic.PowerPacks.Shape)
                For Each myShape As Microsoft.VisualBasic.PowerPacks.Shape In AShapeContainer.Shapes
                    ShapeList.Add(myShape)
                Next
                AShapeContainer.Shapes.Clear() ' first Clear
                AShapeContainer.Shapes.Dispose()
                For Each myShape As Microsoft.VisualBasic.PowerPacks.Shape In ShapeList
                    myShape.Dispose()
                Next
            End If
            AShapeContainer.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' The fields must be filled in before cargarFechas runs, because it reads the TipoIva field
    ''' rather than the parameter.
    ''' </summary>
    Public Sub New(ByVal tipoIVA As DLLCOM.CTipoIva)
        InitializeComponent()
        lbTipoImpuesto.Text = tipoIVA.TipoImpuesto.ToString
        txtNombre.Text = tipoIVA.Tipo
        Me.TipoIva = tipoIVA
        Call cargarFechas()
    End Sub
    Friend Sub cargarFechas()
        ' The row arrays hold Count elements. Pct and btnEliminar hold one more, so Pct(Count) can
        ' be reused for the add row's % label. With an empty collection the bounds are -1 and 0,
        ' so no period rows are built and Pct(0) still exists.
        Dim dtpInicio(TipoIva.ColAgrFechasIVA.Count - 1) As DateTimePicker
        Dim dtpFin(TipoIva.ColAgrFechasIVA.Count - 1) As DateTimePicker
        Dim Valor(TipoIva.ColAgrFechasIVA.Count - 1) As TextBox
        Dim Pct(TipoIva.ColAgrFechasIVA.Count) As Label
        Dim btnEliminar(TipoIva.ColAgrFechasIVA.Count) As Button, ipos As Integer = 0
        ' Every edit rebuilds the panel from the collection. The old row controls are removed
        ' and disposed.
        Dim controlesAnteriores As New List(Of Control)
        For Each ctl As Control In pnFechas.Controls
            controlesAnteriores.Add(ctl)
        Next
        pnFechas.Controls.Clear()
        For Each ctl As Control In controlesAnteriores
            ctl.Dispose()
        Next
        ' The collection is sorted before layout, so the row index (and each row's height on
        ' screen) follows the sorted order.
        TipoIva.ColAgrFechasIVA.Ordenar()
        For Each AgrFechaIva As DLLCOM.CAgrFechaIVA In TipoIva.ColAgrFechasIVA
            dtpInicio(ipos) = New DateTimePicker
            dtpInicio(ipos).Value = AgrFechaIva.FechaInicio
            ' Rows are 25 px apart starting at 10, so the third period (ipos 2) sits at Top 60.
            dtpInicio(ipos).Top = 25 * ipos + 10
            dtpInicio(ipos).Left = 5
            dtpInicio(ipos).Width = 140
            dtpInicio(ipos).Format = DateTimePickerFormat.Short
            dtpInicio(ipos).Tag = AgrFechaIva
            ' Edits are applied only when a control loses focus, not on every keystroke or picker
            ' change.
            AddHandler dtpInicio(ipos).LostFocus, AddressOf CambiarFechaInicio
            dtpFin(ipos) = New DateTimePicker
            dtpFin(ipos).Value = AgrFechaIva.FechaFin
            dtpFin(ipos).Top = 25 * ipos + 10
            dtpFin(ipos).Width = 140
            ' Within a row the controls are laid out left to right: start picker at 5, end picker
            ' at 150, value box at 300, % label at 355 and delete button at 377.
            dtpFin(ipos).Left = dtpInicio(ipos).Left + dtpInicio(ipos).Width + 5
            dtpFin(ipos).Format = DateTimePickerFormat.Short
            dtpFin(ipos).Tag = AgrFechaIva
            AddHandler dtpFin(ipos).LostFocus, AddressOf CambiarFechaFin
            Valor(ipos) = New TextBox
            Valor(ipos).Text = AgrFechaIva.valor
            Valor(ipos).Top = 25 * ipos + 10
            Valor(ipos).Width = 55
            Valor(ipos).Left = dtpFin(ipos).Left + dtpFin(ipos).Width + 10
            Valor(ipos).Tag = AgrFechaIva
            AddHandler Valor(ipos).LostFocus, AddressOf CambiarValor
            Pct(ipos) = New Label()
            ' The extra 5 px lines the label text up with the text in the input box.
            Pct(ipos).Top = 25 * ipos + 10 + 5
            Pct(ipos).Left = Valor(ipos).Left + Valor(ipos).Width
            Pct(ipos).Width = 15
            Pct(ipos).Text = "%"
            btnEliminar(ipos) = New Button()
            btnEliminar(ipos).Image = My.Resources.cancelar
            btnEliminar(ipos).Top = 25 * ipos + 10
            btnEliminar(ipos).Left = Pct(ipos).Left + Pct(ipos).Width + 7
            btnEliminar(ipos).Width = 30
            btnEliminar(ipos).Tag = AgrFechaIva
            AddHandler btnEliminar(ipos).Click, AddressOf EliminarAgrFechaIVA
            pnFechas.Controls.AddRange({dtpInicio(ipos), dtpFin(ipos), Valor(ipos), Pct(ipos), btnEliminar(ipos)})
            ipos += 1
        Next
        ' campos para añadir un valor nuevo
        Dim lbTitleNuevo As Label
        lbTitleNuevo = New Label
        ' The add row leaves one empty row slot below the periods. With 3 periods, ipos is 3, so
        ' the title sits at 110 and the input controls at 130.
        lbTitleNuevo.Top = 25 * (ipos + 1) + 10
        lbTitleNuevo.Left = 5
        lbTitleNuevo.Text = "Añadir Nuevo Valor entre Fechas"
        lbTitleNuevo.AutoSize = True
        pnFechas.Controls.Add(lbTitleNuevo)
        dtpNuevoInicio = New DateTimePicker
        dtpNuevoInicio.Value = Date.Today
        dtpNuevoInicio.Top = 25 * (ipos + 1) + 10 + 20
        dtpNuevoInicio.Left = 5
        dtpNuevoInicio.Width = 140
        dtpNuevoInicio.Format = DateTimePickerFormat.Short
        dtpNuevoFin = New DateTimePicker
        dtpNuevoFin.Value = Date.Today
        dtpNuevoFin.Top = 25 * (ipos + 1) + 10 + 20
        dtpNuevoFin.Width = 140
        dtpNuevoFin.Left = dtpNuevoInicio.Left + dtpNuevoInicio.Width + 5
        dtpNuevoFin.Format = DateTimePickerFormat.Short
        txtNuevoValor = New TextBox
        txtNuevoValor.Top = 25 * (ipos + 1) + 10 + 20
        txtNuevoValor.Width = 55
        txtNuevoValor.Left = dtpNuevoFin.Left + dtpNuevoFin.Width + 10
        ' This uses the spare last slot of Pct, index Count.
        Pct(ipos) = New Label()
        Pct(ipos).Top = 25 * (ipos + 1) + 10 + 5 + 20
        Pct(ipos).Left = txtNuevoValor.Left + txtNuevoValor.Width
        Pct(ipos).Width = 15
        Pct(ipos).Text = "%"
        ' btnAddNuevo is declared WithEvents, so assigning a new button moves the Handles
        ' btnAddNuevo.Click wiring to this instance on every rebuild.
        btnAddNuevo = New Button()
        btnAddNuevo.Top = 25 * (ipos + 1) + 10 + 20
        btnAddNuevo.Left = Pct(ipos).Left + Pct(ipos).Width + 7
        btnAddNuevo.Width = 30
        btnAddNuevo.Image = My.Resources.asterisk_blue
        pnFechas.Controls.AddRange({dtpNuevoInicio, dtpNuevoFin, txtNuevoValor, Pct(ipos), btnAddNuevo})
    End Sub
    Private Sub CambiarFechaInicio(sender As Object, e As EventArgs)
        Dim AgrFechaIVA As DLLCOM.CAgrFechaIVA = CType(sender.tag, DLLCOM.CAgrFechaIVA), txtDTP As DateTimePicker = CType(sender, DateTimePicker)
        ' An unchanged value does nothing, which avoids an unneeded rebuild each time focus passes
        ' through the picker.
        If CType(sender, DateTimePicker).Value = AgrFechaIVA.m_FechaInicio Then
        ElseIf txtDTP.Value >= AgrFechaIVA.FechaFin Then
            Advertencia("La Fecha de Inicio no puede ser superior a la Fecha de Fin")
        Else
            'cambiar Fecha de inicio
            For Each otroFechaIva As DLLCOM.CAgrFechaIVA In TipoIva.ColAgrFechasIVA
                ' Any other period that spans the new start date is cut to end the day before it. For
                ' example, a period from 1 Jan to 31 Dec with a new start of 1 Jul ends on 30 Jun.
                If otroFechaIva IsNot AgrFechaIVA AndAlso otroFechaIva.FechaInicio < txtDTP.Value AndAlso otroFechaIva.FechaFin > txtDTP.Value Then
                    otroFechaIva.m_FechaFin = txtDTP.Value.AddDays(-1)
                End If
            Next
            AgrFechaIVA.m_FechaInicio = txtDTP.Value
            ' The panel is rebuilt so the rows are re-sorted and any trimmed neighbours show their
            ' new dates.
            Call cargarFechas()
        End If
    End Sub
    Private Sub CambiarFechaFin(sender As Object, e As EventArgs)
        Dim AgrFechaIVA As DLLCOM.CAgrFechaIVA = CType(sender.tag, DLLCOM.CAgrFechaIVA), txtDTP As DateTimePicker = CType(sender, DateTimePicker)
        If CType(sender, DateTimePicker).Value = AgrFechaIVA.m_FechaFin Then
        ElseIf txtDTP.Value <= AgrFechaIVA.FechaInicio Then
            Advertencia("La Fecha de Fin no puede ser inferior a la Fecha de Inicio")
        ElseIf CubrePeriodoPosterior(AgrFechaIVA, txtDTP.Value) Then
            Advertencia("La Fecha de Fin no puede cubrir por completo un periodo posterior")
        Else
            'cambiar Fecha de fin
            For Each otroFechaIva As DLLCOM.CAgrFechaIVA In TipoIva.ColAgrFechasIVA
                ' Later periods whose start falls before the new end are moved to start the day
                ' after it. For example, if the end moves from 30 Jun to 15 Jul, a period starting
                ' 1 Jul now starts 16 Jul.
                If otroFechaIva.FechaInicio > AgrFechaIVA.FechaInicio AndAlso otroFechaIva.FechaInicio < txtDTP.Value Then
                    otroFechaIva.m_FechaInicio = txtDTP.Value.AddDays(1)
                End If
            Next
            AgrFechaIVA.m_FechaFin = txtDTP.Value
            Call cargarFechas()
        End If
    End Sub
    ''' <summary>
    ''' Returns True when a period starting later than the given one would fall entirely inside it
    ''' up to nuevaFin. Moving that period's start past the new end would otherwise put its start
    ''' after its own end.
    ''' </summary>
    Private Function CubrePeriodoPosterior(ByVal AgrFechaIVA As DLLCOM.CAgrFechaIVA, ByVal nuevaFin As Date) As Boolean
        For Each otroFechaIva As DLLCOM.CAgrFechaIVA In TipoIva.ColAgrFechasIVA
            ' Example: the period starts 1 Jan, another runs 1 Mar to 31 Mar, and the new end is
            ' 30 Apr, so the result is True.
            If otroFechaIva.FechaInicio > AgrFechaIVA.FechaInicio AndAlso otroFechaIva.FechaInicio < nuevaFin AndAlso otroFechaIva.FechaFin <= nuevaFin Then Return True
        Next
        Return False
    End Function
    Private Sub CambiarValor(sender As Object, e As EventArgs)
        Dim AgrFechaIVA As DLLCOM.CAgrFechaIVA = CType(sender.tag, DLLCOM.CAgrFechaIVA), Valor As Double,
            txtTB As TextBox = CType(sender, TextBox)
        ' The text is compared with the stored value's ToString, so text that parses to the same
        ' number but is written differently still counts as a change.
        If txtTB.Text = AgrFechaIVA.valor.ToString Then
        ElseIf String.IsNullOrEmpty(txtTB.Text) OrElse Not Double.TryParse(CambiarPuntoPorComa(txtTB.Text), Valor) Then
            Advertencia("Para cambiar el valor se debe introducir un número decimal en este campo")
        Else
            AgrFechaIVA.m_valor = Valor
            Call cargarFechas()
        End If

    End Sub
    ''' <summary>
    ''' Despite its name, this handles the add button's Click, not a LostFocus.
    ''' </summary>
    Private Sub txtNuevoValor_LostFocus(sender As Object, e As EventArgs) Handles btnAddNuevo.Click
        If dtpNuevoFin.Value <= dtpNuevoInicio.Value Then Advertencia("La Fecha de Inicio ha de ser inferior a la Fecha de Fin") : Exit Sub
        For Each AgrFechaIva As DLLCOM.CAgrFechaIVA In TipoIva.ColAgrFechasIVA
            ' Only an exact match on the start date is rejected. Partial overlaps are resolved by
            ' trimming below.
            If AgrFechaIva.FechaInicio = dtpNuevoInicio.Value Then
                Advertencia("Ya existe un registro de Valor de Impuesto para la fecha indicada")
                Exit Sub
            End If
        Next
        Dim valor As Double
        ' Neighbouring periods are trimmed only after the value parses, so a bad value leaves the
        ' collection unchanged.
        If Not String.IsNullOrEmpty(txtNuevoValor.Text) AndAlso Double.TryParse(CambiarPuntoPorComa(txtNuevoValor.Text), valor) Then
            For Each AgrFechaIva As DLLCOM.CAgrFechaIVA In TipoIva.ColAgrFechasIVA
                ' These are the same rules as in the edit handlers: an earlier period spanning the
                ' new start ends the day before it, and periods starting inside the new range move
                ' to the day after its end.
                If AgrFechaIva.FechaInicio < dtpNuevoInicio.Value AndAlso AgrFechaIva.FechaFin > dtpNuevoInicio.Value Then AgrFechaIva.m_FechaFin = dtpNuevoInicio.Value.AddDays(-1)
                If AgrFechaIva.FechaInicio > dtpNuevoInicio.Value AndAlso AgrFechaIva.FechaInicio < dtpNuevoFin.Value Then AgrFechaIva.m_FechaInicio = dtpNuevoFin.Value.AddDays(1)
            Next
            Dim NuevoAgrFechaIVA As New DLLCOM.CAgrFechaIVA(dtpNuevoInicio.Value, dtpNuevoFin.Value, valor)
            ' The new period is appended, and cargarFechas sorts it into place on redisplay.
            TipoIva.ColAgrFechasIVA.Add(NuevoAgrFechaIVA)
            Call cargarFechas()
        Else
            Advertencia("Debe introducir un valor tipo decimal en el valor del Tipo de Impuesto")
        End If
    End Sub
    Private Sub EliminarAgrFechaIVA(sender As Object, e As EventArgs)
        If TipoIva Is Nothing Then
        Else
            ' The period is removed using the object in the button's Tag. Its neighbours are not
            ' stretched, so a gap can remain.
            TipoIva.ColAgrFechasIVA.Remove(CType(sender.tag, DLLCOM.CAgrFechaIVA))
            Call cargarFechas()
        End If
    End Sub
    Private Sub txtNombre_LostFocus(sender As Object, e As EventArgs) Handles txtNombre.LostFocus
        ' An empty name is refused and the box is restored to the current Tipo value.
        If String.IsNullOrEmpty(txtNombre.Text) Then
            Advertencia("El nombre del Tipo de IVA no puede ser nulo")
            txtNombre.Text = TipoIva.Tipo
        Else
            TipoIva.m_Tipo = txtNombre.Text
        End If
    End Sub
    Private Sub pctAyuda_Click(sender As System.Object, e As System.EventArgs) Handles PctAyuda.Click
        ' Clicking also clears the hover highlight set by MouseEnter.
        MostrarAyuda("Manuales\5.6.1.- Fechas Control de IVA.pdf")
        PctAyuda.BackColor = System.Drawing.Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub pctAyuda_MouseEnter(sender As Object, e As EventArgs) Handles PctAyuda.MouseEnter
        PctAyuda.BackColor = Drawing.Color.FromArgb(255, 229, 229, 229)
        PctAyuda.BorderStyle = BorderStyle.FixedSingle
        ' Select moves focus to the help picture, which fires LostFocus on whichever input held
        ' focus and so applies its pending edit.
        PctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(sender As Object, e As EventArgs) Handles PctAyuda.MouseLeave
        PctAyuda.BackColor = Drawing.Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            Case Keys.Escape
                ' Escape closes the form. Returning True stops further handling of the key.
                Me.Close()
                Return (True)
            Case Keys.F1
                ' F1 opens the same help as a click. Returning False lets the key go on to default
                ' processing.
                pctAyuda_Click(PctAyuda, New System.EventArgs)
                Return (False)
        End Select
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    Private Sub FrmAgrFechaIVA_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The title is set before the Try block, so it stays even if loading the icon or colour
        ' fails.
        Me.Text = DLLCOM.CUserFact.m_Configuracion.NombrePrograma & " Fechas Control de IVA"
        Dim path As String = PathDigiFactIn()
        ' Any failure while loading the configured icon or background colour is logged, and the
        ' form keeps its default look.
        Try
            Dim iconNew As String = IO.Path.Combine(path, DLLCOM.CUserFact.m_Configuracion.Icono)
            Dim nuevoIcon As New System.Drawing.Icon(iconNew)
            Me.Icon = nuevoIcon
            Dim newColor As New ColorConverter
            Me.BackColor = newColor.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo)
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

End Class
