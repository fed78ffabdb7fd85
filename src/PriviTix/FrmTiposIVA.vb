Imports PriviTix.DLLCOM

Partial Friend Class FrmTiposIVA
    Friend ColeTiposIva As ColTiposIVA

    ''' <summary>
    ''' 29-5-2014: Es para forzar que libera recursos y lo pueda detectar el buscador de fugas de memoria
    ''' </summary>
    ''' <param name="AShapeContainer"></param>
    ''' <remarks></remarks>
    Protected Sub DisposeShapeContainer(ByVal AShapeContainer As PowerPacks.ShapeContainer)

        ' The shapes are copied out first because the container's collection is cleared and
        ' disposed before the shapes themselves are disposed, so it can no longer be enumerated at
        ' that point.
        Dim lstNewShape As List(Of PowerPacks.Shape)

        If AShapeContainer IsNot Nothing AndAlso AShapeContainer.Shapes IsNot Nothing Then
            lstNewShape = New List(Of PowerPacks.Shape)
            For Each shape As PowerPacks.Shape In AShapeContainer.Shapes
                lstNewShape.Add(shape)
            Next
            ' Clearing detaches every shape from the container before each one is disposed below.
            AShapeContainer.Shapes.Clear()
            AShapeContainer.Shapes.Dispose()
            '30-5-2014:Incialmente si se liberan los Shapes (era la suposicion de 29-5)
            For Each dispShape As PowerPacks.Shape In lstNewShape
                dispShape.Dispose()
            Next

        End If

        '29-5-2014:Ahora si se libera (era la suposicion de 29-5):  AShapeContainer.Dispose()
        ' sin ello no son liberados los recursos y no se puede detectar mediante 
        '       buscador de perdidas (es un requisito del referee de la versión de Windows de la
        '       tienda Windows)
        If AShapeContainer Is Nothing = False Then
            ' The container is disposed on its own, after its shapes, and even when its Shapes
            ' collection is Nothing.
            AShapeContainer.Dispose()
        End If


    End Sub

#Region "Constantes"

    ''' <summary>
    ''' inicializa el formulario
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        Dim bCargado As Boolean = False

        'cargar el combo box
        For Each oColeccion As ColTiposIVA In CUserFact.ColTiposIVA
            ' Items are added before any selection, so SelectedItem always refers to an item
            ' already in the list.
            cmbTiposIva.Items.Add(oColeccion)
            If oColeccion.Seleccion = CUserFact.m_Configuracion.TiposIVA.Seleccion Then
                ' Selecting here raises SelectedIndexChanged, which loads the panel during
                ' construction. If several sets match, the last one wins.
                cmbTiposIva.SelectedItem = oColeccion
                bCargado = True
            End If
        Next
        ' If no set matches the configured selection, the first set is shown instead.
        If Not bCargado AndAlso cmbTiposIva.Items.Count > 0 Then
            cmbTiposIva.SelectedIndex = 0
        End If

    End Sub

#End Region

#Region "eventos"
    ''' <summary>
    ''' cambia el tipo de todos los valores y donde haya alguno que se haya modificado se
    ''' considerará que en esa misma fecha se cambiará el valor 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmbTiposIva_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTiposIva.SelectedIndexChanged
        'modificar todos los valores para que correspondan
        If cmbTiposIva.SelectedItem IsNot Nothing AndAlso TypeOf cmbTiposIva.SelectedItem Is ColTiposIVA Then
            ' Edits made in the text boxes are written into the rate objects when focus leaves
            ' them, so switching sets keeps those changes in memory.
            ColeTiposIva = DirectCast(cmbTiposIva.SelectedItem, ColTiposIVA)
            cargarColTiposIVA()
        End If
    End Sub
    ''' <summary>
    ''' carga la colección de tipos de Iva en el formulario 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub cargarColTiposIVA()

        Dim lbIva(ColeTiposIva.Count - 1) As System.Windows.Forms.Label
        Dim TxtValor(ColeTiposIva.Count - 1) As System.Windows.Forms.TextBox
        ' This array has one more slot than the others because index i, after the loop ends, holds
        ' the "%" label of the add row. With an empty set the other arrays are empty and this one
        ' has a single slot.
        Dim lb2Porcentaje(ColeTiposIva.Count) As System.Windows.Forms.Label
        Dim BtnFechas(ColeTiposIva.Count - 1) As System.Windows.Forms.Button
        Dim btnEliminar(ColeTiposIva.Count - 1) As System.Windows.Forms.Button
        'vaciar el panel
        Dim oControles(pnTipoIvas.Controls.Count - 1) As Control
        pnTipoIvas.Controls.CopyTo(oControles, 0)
        pnTipoIvas.Controls.Clear()
        For Each oControl As Control In oControles
            Dim oImagen As Drawing.Image = Nothing
            If TypeOf oControl Is ButtonBase Then oImagen = DirectCast(oControl, ButtonBase).Image
            oControl.Dispose()
            If oImagen IsNot Nothing Then oImagen.Dispose()
        Next
        Dim i As Integer = 0
        For Each oTipoIva As CTipoIva In ColeTiposIva
            'crear el label con la información
            lbIva(i) = New System.Windows.Forms.Label
            lbIva(i).Left = 5
            ' Rows are 25 pixels apart, starting at 10. For example, the third row (i = 2) sits at
            ' 60.
            lbIva(i).Top = (25 * i) + 10
            lbIva(i).AutoSize = False
            lbIva(i).Width = 135
            lbIva(i).Text = oTipoIva.Tipo

            'el txt con el valor
            TxtValor(i) = New System.Windows.Forms.TextBox
            TxtValor(i).Top = (25 * i) + 10
            TxtValor(i).Left = 142
            TxtValor(i).Width = 55
            TxtValor(i).TextAlign = HorizontalAlignment.Right
            TxtValor(i).Text = oTipoIva.ValorActual()
            ' The rate object is kept in Tag so PierdeFoco can find which rate the edited text
            ' belongs to.
            TxtValor(i).Tag = oTipoIva

            'para tratar los cambios de $valor$
            AddHandler TxtValor(i).LostFocus, AddressOf PierdeFoco

            'ahora el simbolo %
            lb2Porcentaje(i) = New System.Windows.Forms.Label
            ' This is 5 pixels lower than the text box so the symbol lines up with the typed
            ' value.
            lb2Porcentaje(i).Top = (25 * i) + 10 + 5
            lb2Porcentaje(i).Left = 197
            lb2Porcentaje(i).Width = 15
            lb2Porcentaje(i).Text = "%"

            'botón para ver las fechas
            BtnFechas(i) = New System.Windows.Forms.Button
            BtnFechas(i).Text = "Fechas"
            BtnFechas(i).Top = (25 * i) + 10
            BtnFechas(i).Left = 220
            BtnFechas(i).Width = 55
            'añadir para el evento click 
            BtnFechas(i).Tag = oTipoIva
            AddHandler BtnFechas(i).Click, AddressOf FechasIva

            btnEliminar(i) = New System.Windows.Forms.Button
            btnEliminar(i).Image = My.Resources.cancelar
            btnEliminar(i).Top = (25 * i) + 10
            btnEliminar(i).Left = 275
            btnEliminar(i).Width = 30
            'añadir para el evento click 
            btnEliminar(i).Tag = oTipoIva
            AddHandler btnEliminar(i).Click, AddressOf EliminarTipoIva

            pnTipoIvas.Controls.AddRange(New Control() {lbIva(i), _
                                        TxtValor(i), lb2Porcentaje(i), _
                                        BtnFechas(i), btnEliminar(i) _
                                        })

            i += 1
        Next
        Dim nuevoLabel As New Label
        ' With 3 rates, this label sits at 105 and the add row below it sits at 130, leaving a 20
        ' pixel gap after the last rate.
        nuevoLabel.Top = (25 * i) + 10 + 20
        nuevoLabel.Left = 5
        nuevoLabel.Text = "Añadir Nuevo"

        pnTipoIvas.Controls.Add(nuevoLabel)

        TxtAddNombre = New TextBox()
        TxtAddNombre.Top = (25 * (i + 1)) + 10 + 20
        TxtAddNombre.Left = 5
        TxtAddNombre.Width = 135

        TxtAddValor = New TextBox()
        TxtAddValor.Top = (25 * (i + 1)) + 10 + 20
        TxtAddValor.TextAlign = HorizontalAlignment.Right
        TxtAddValor.Left = 142
        TxtAddValor.Width = 55

        lb2Porcentaje(i) = New System.Windows.Forms.Label
        lb2Porcentaje(i).Top = (25 * (i + 1)) + 10 + 5 + 20
        lb2Porcentaje(i).Left = 197
        lb2Porcentaje(i).Width = 15
        lb2Porcentaje(i).Text = "%"

        btnAddNuevo = New System.Windows.Forms.Button
        btnAddNuevo.Top = (25 * (i + 1)) + 10 + 20
        btnAddNuevo.Left = 220
        btnAddNuevo.Width = 85
        btnAddNuevo.Image = My.Resources.asterisk_blue
        btnAddNuevo.TextImageRelation = TextImageRelation.ImageBeforeText
        btnAddNuevo.Text = "Añadir"

        pnTipoIvas.Controls.AddRange(New Control() {TxtAddNombre, TxtAddValor, btnAddNuevo})
        pnTipoIvas.Controls.Add(lb2Porcentaje(i))
        'scroll abajo del todo
        'el valor absoluto , es decir el maximo (de otra manera el mínimo)
        pnTipoIvas.AutoScrollPosition = New Drawing.Point(Math.Abs(pnTipoIvas.AutoScrollPosition.X), pnTipoIvas.VerticalScroll.Maximum)

    End Sub

    ''' <summary>
    ''' para cargar el formulario de las fechas de cada lugar de sustitución
    ''' </summary>
    ''' <param name="sender">sólo permite un objeto TiposIva</param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FechasIva(ByVal sender As Object, ByVal e As EventArgs)
        If sender.tag IsNot Nothing Then
            Using oFechaIVa As New FrmAgrFechaIVA(DirectCast(sender.tag, CTipoIva))
                ' The list is redrawn only on OK, since the dates dialog may have changed the current
                ' value shown.
                If oFechaIVa.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    'hay que volver a cargar la colección
                    cargarColTiposIVA()
                End If
            End Using
        End If
    End Sub
    ''' <summary>
    ''' pierde el foco , comprueba los cambios de valor
    ''' </summary>
    ''' <param name="sender">contendrá el objeto del tipo</param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub PierdeFoco(ByVal sender As Object, ByVal e As EventArgs)

        If sender.tag IsNot Nothing AndAlso TypeOf sender.tag Is CTipoIva Then

            Dim sValor As String = M_Utilidades.CambiarPuntoPorComa(CStr(sender.text))
            Dim dValor As Double = Nothing
            ' Nothing happens unless the text parses and differs from the current value, so
            ' leaving a box untouched does not ask the question.
            If Double.TryParse(sValor, dValor) AndAlso DirectCast(sender.tag, CTipoIva).ValorActual <> dValor Then
                'crear un nuevo valor
                If MessageBox.Show("¿Desea añadir desde hoy este valor a este tipo de impuesto?" + vbNewLine + vbNewLine + _
                                "recuerde puede revisar las fechas pulsando ""fechas""", _
                                "DigiFactIn", _
                                MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    'cerrar los periodos abiertos 
                    Dim lstEliminar As New List(Of CAgrFechaIVA)
                    For Each oFechaIVa As CAgrFechaIVA In DirectCast(sender.tag, CTipoIva).ColAgrFechasIVA
                        ' Periods that started before today are closed yesterday. Periods starting
                        ' today or later are dropped so that the new period from today takes their
                        ' place.
                        If oFechaIVa.FechaInicio < Today Then
                            oFechaIVa.m_FechaFin = Today.AddDays(-1) ' el dia anterior
                        Else
                            'eliminar el rango
                            lstEliminar.Add(oFechaIVa)
                        End If
                    Next
                    For Each oFechaIVa As CAgrFechaIVA In lstEliminar
                        DirectCast(sender.tag, CTipoIva).ColAgrFechasIVA.Remove(oFechaIVa)
                    Next
                    ' The new period has no end date set here and takes the value parsed above,
                    ' with a point read as the decimal mark.
                    Dim oNuevaFechaIva As New CAgrFechaIVA(Today, dValor)
                    DirectCast(sender.tag, CTipoIva).ColAgrFechasIVA.Add(oNuevaFechaIva)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' para añadir un nuevo tipo de ivA
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnAddNuevo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddNuevo.Click
        If String.IsNullOrEmpty(TxtAddNombre.Text) Then
            MessageBox.Show("Debe introducir un texto en ""Nombre""", "DigiFactIn")
            Exit Sub
        End If
        If Not String.IsNullOrEmpty(TxtAddValor.Text) Then
            Dim s As String
            ' A point is turned into a comma before parsing, so "21.5" and "21,5" give the same
            ' value.
            s = M_Utilidades.CambiarPuntoPorComa(TxtAddValor.Text)

            Dim value As Double = Nothing
            ' Zero is accepted; only negative values and text that cannot be parsed are rejected.
            If Not Double.TryParse(s, value) OrElse CDbl(M_Utilidades.CambiarPuntoPorComa(TxtAddValor.Text)) < 0 Then
                MessageBox.Show("Debe introducir un valor tipo decimal no negativo en ""valor""", "DigiFactIn")
                Exit Sub
            End If
        Else
            MessageBox.Show("Debe introducir un valor en ""valor""", "DigiFactIn")
            Exit Sub
        End If
        CrearTipoIva()

    End Sub
    ''' <summary>
    ''' crea un nuevo tipo de iva y lo incluye en la colección
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CrearTipoIva()
        ' Nothing here adds oNuevoTipoIva to ColeTiposIva. The reload draws only what the
        ' collection holds, and the collection is passed to the constructor.
        Dim oNuevoTipoIva As New CTipoIva(TxtAddNombre.Text, Double.Parse(M_Utilidades.CambiarPuntoPorComa(TxtAddValor.Text)), ColeTiposIva)
        'redibujar y habrá que asegurarse que quepa y en todo caso pondrá la barra de scroll
        'ahora buscamos el valor que ya estará incluido y lo creamos con su tipo de iva
        'hay que redibujar desde la colección
        cargarColTiposIVA()

    End Sub
    ''' <summary>
    ''' para eliminar el tipo de iva
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EliminarTipoIva(ByVal sender As Object, ByVal e As EventArgs)
        If sender.tag IsNot Nothing AndAlso TypeOf sender.tag Is CTipoIva Then
            If MessageBox.Show("¿Está seguro de eliminar el Tipo de Impuesto: """ & DirectCast(sender.tag, CTipoIva).Tipo & "?", _
                         "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

                ' The set is changed in memory only; it is kept on disk only when Guardar is
                ' pressed.
                ColeTiposIva.Remove(DirectCast(sender.tag, CTipoIva))
                'rehazer el pnTipoIvas
                cargarColTiposIVA()
            End If
        End If
    End Sub
    ''' <summary>
    ''' finalmente guardaremos en el lugar correspondiente donde esté la colección de tipos de iva
    ''' y marcaremos la colección de tipos que se está tratando como la que ha de seleccionarse inicialmente
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnGuardar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGuardar.Click
        If ColeTiposIva IsNot Nothing Then

            Try
                ' The combined list CUserFact.ColTiposIVA is written to file only after the
                ' selected set has been saved.
                If ColeTiposIva.GuardarTiposIVA() Then
                    'realizar en el archivo 
                    M_Utilidades.GuardarTiposIva(CUserFact.ColTiposIVA)

                Else
                    MsgBox("No se han podido guardar los tipos de IVA", MsgBoxStyle.Critical, "Error al guardar la configuración")
                End If
            Catch ex As Exception
                M_Global.Log(ex)
                MsgBox("No se han podido guardar los tipos de IVA", MsgBoxStyle.Critical, "Error al guardar la configuración")
                Exit Sub
            End Try


        End If
        ' The dialog ends with OK on every path that does not throw, including a failed save.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub
    ''' <summary>
    ''' crear una nueva colección de tipos de impuestos y rellenarla con un formulario similar al de 
    ''' tipos
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnAnnadir_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAnnadir.Click
        Using oColTiposIva As New FrmColTipoIVA()
        If oColTiposIva.ShowDialog() = Windows.Forms.DialogResult.OK Then
            'cargar los combos
            'vaciar el comboBox
            cmbTiposIva.Items.Clear()
            'cargar el combo box 
            For Each oColeccion As ColTiposIVA In CUserFact.ColTiposIVA
                cmbTiposIva.Items.Add(oColeccion)
            Next
            If cmbTiposIva.Items.Count > 0 Then
                ' Setting SelectedItem raises SelectedIndexChanged, which redraws the panel for
                ' the newly created set.
                cmbTiposIva.SelectedItem = oColTiposIva.TiposIVACreado
            End If
        End If
        End Using
    End Sub


    ''' <summary>
    ''' para eliminar una agrupación de tipos 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnEliminar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEliminar.Click
        If cmbTiposIva.SelectedItem IsNot Nothing Then
            If MessageBox.Show("Esta seguro de Eliminar la Colección de Impuestos: """ & ColeTiposIva.Seleccion & ControlChars.Quote, "DigiFactIn", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                'primera pasada
                Dim iInd As Integer = Array.IndexOf(CUserFact.ColTiposIVA, ColeTiposIva)

                For index As Integer = iInd To CUserFact.ColTiposIVA.Length - 2
                    CUserFact.ColTiposIVA(index) = CUserFact.ColTiposIVA(index + 1)
                Next
                ReDim Preserve CUserFact.ColTiposIVA(CUserFact.ColTiposIVA.Length - 2)
                'cargar los combos
                'vaciar el comboBox
                cmbTiposIva.Items.Clear()
                'cargar el combo box 
                For Each oColeccion As ColTiposIVA In CUserFact.ColTiposIVA
                    cmbTiposIva.Items.Add(oColeccion)
                Next
                If cmbTiposIva.Items.Count > 0 Then
                    ' The first remaining set is selected, whichever set was deleted.
                    cmbTiposIva.SelectedIndex = 0
                End If

            End If
        End If
    End Sub

    Private Sub pctAyuda_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PctAyuda.Click
        M_Global.MostrarAyuda("Manuales\5.6.- Tipos de IVA.pdf")

        ' The hover look is reset because the pointer may have left while the manual was opening.
        PctAyuda.BackColor = Drawing.Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub pctAyuda_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PctAyuda.MouseEnter
        PctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)
        PctAyuda.BorderStyle = BorderStyle.FixedSingle
        PctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PctAyuda.MouseLeave
        PctAyuda.BackColor = Drawing.Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub
#End Region

    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            ' Closing this way skips Guardar, so changes made in memory are not written to the
            ' file.
            Me.Close()
            Return True
        ElseIf keyData = Keys.F1 Then
            ' F1 opens the same manual as clicking the help icon.
            pctAyuda_Click(PctAyuda, New EventArgs)
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function

    Private Sub FrmTiposIVA_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = CUserFact.m_Configuracion.NombrePrograma + " Tipos de IVA"

        Dim sPath As String = M_Utilidades.PathDigiFactIn()

        ' Any failure here, such as a missing icon file or an unknown colour name, is logged and
        ' the designer's icon and colour are kept.
        Try
            Dim iconPath As String = System.IO.Path.Combine(sPath, CUserFact.m_Configuracion.Icono)
            Dim icono As New Icon(iconPath)
            Me.Icon = icono

            Dim converter As New ColorConverter
            Me.BackColor = converter.ConvertFromString(CUserFact.m_Configuracion.ColorDeFondo)
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub
End Class
