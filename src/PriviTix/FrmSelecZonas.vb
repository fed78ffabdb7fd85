' Builds a modal picker of invoice data types ("zones") and returns the one the user chooses
' through TipoDatoSeleccionado. Each constructor records a source (nothing, a ColDatosFactura, an
' OCR template or an invoice) and calls Cargar. Cargar filters the shared CUserFact.m_TiposDatos
' against that source, adds one Item per positive VAT rate and kind where allowed, then orders
' everything into CCajaTipoDato boxes through AnnadirTipoDato. Box events feed back into the form:
' a click records the selection, a double click closes with OK, and a delete or modify event
' discards every box and reruns Cargar.
Imports PriviTix.DLLCOM

Friend Class FrmSelecZonas

    ''' <summary>
    ''' Chooses which filter Cargar applies; it is set only by the constructor that was used.
    ''' </summary>
    Private Enum ETipoSeleccion
        TodosTiposDatos
        PorColDatos
        PorPlantilla
        PorFactura
    End Enum

    ''' <summary>
    ''' Holds the object a box reported, or the type created through FrmAddCampo; after Cargar a box
    ''' carries either a CTipoDato or an Item pairing a VAT data type with a CTipoIva.
    ''' </summary>
    Private m_TipoDatoSeleccionado As Object
    ''' <summary>
    ''' Only the source field matching TipoSeleccion is assigned; Cargar reads just that one, so the
    ''' other three stay Nothing.
    ''' </summary>
    Private TipoSeleccion As ETipoSeleccion
    Private Plantilla As CPlantillaOCR
    Private Factura As CFactura
    Private ColDatos As ColDatosFactura
    ''' <summary>
    ''' When True, the template filter also counts manual zones as occupying a data type, not just
    ''' OCR zones.
    ''' </summary>
    Private bZonaManual As Boolean

    Public ReadOnly Property TipoDatoSeleccionado() As Object
        Get
            Return m_TipoDatoSeleccionado
        End Get
    End Property

    ''' <summary>
    ''' Fills ColCombos with candidates for the current TipoSeleccion, then moves them into boxes in
    ''' a fixed order; it runs again on every delete or modify event, after the old boxes are freed.
    ''' Errors are logged and whatever boxes were already added stay on screen.
    ''' </summary>
    Public Sub Cargar()
        Try
            Dim ColCombos As New Collection

            ' Counts the VAT Items added; the ordering loop needs it to size the run of middle
            ' slots that take those Items.
            Dim cont As Integer = 0
            ' The five fixed slots besides the VAT Items (invoice type, lot, seller, payment
            ' method, custom 1 and 2 fill six positions, Li running from 0 to cont inclusive).
            Dim contSeparadores As Integer = 5

            ' Replaces the shared collection with a new instance before each load, so every branch
            ' below enumerates that fresh collection.
            CUserFact.m_TiposDatos = New ColTiposDatos

            Select Case TipoSeleccion

                'SI se carga con todos los tipos de dato
                Case ETipoSeleccion.TodosTiposDatos
                    ' All-types mode: every data type except the VAT kinds, which are offered per
                    ' rate further down, and the per-item XML VAT type.
                    For Each TipoDato As CTipoDato In CUserFact.m_TiposDatos
                        ' Under the delivery-note licence, invoice type and lot always pass, while
                        ' any other type is offered only if DatoCreado is set.
                        If EstadoLicencia.VersionNotasDeDespacho Then
                            Select Case TipoDato.idTipoDato
                                Case CEnum.Dato.TipoFactura, CEnum.Dato.Lote
                                Case Else
                                    If Not TipoDato.DatoCreado Then
                                        Continue For
                                    End If
                            End Select
                        End If
                        ' The two VAT kinds are skipped here because a bare type carries no rate;
                        ' they come back below as rate-specific Items.
                        If TipoDato.idTipoDato = CEnum.Dato.IVA_Identificativo_General OrElse _
                           TipoDato.idTipoDato = CEnum.Dato.IVA_Identificativo_Art_Independiente Then
                            Continue For
                        Else
                            'No agregar los tipos de dato individual para el xml
                            If TipoDato.idTipoDato = CEnum.Dato.IVA_Identificativo_Individual_XML Then
                                Continue For
                            End If
                        End If
                        ColCombos.Add(TipoDato)
                    Next

                    ' For each positive rate two Items are added, one per VAT kind, so cont grows
                    ' by two; for example rates 0, 10 and 21 give four Items and cont 4.
                    If Not EstadoLicencia.VersionNotasDeDespacho Then
                        'Listado de las zonas de iva
                        For Each TipoIva As CTipoIva In CUserFact.m_Configuracion.TiposIVA
                            If TipoIva.ValorActual > 0 Then
                                ' The Item shows the type's extended text plus the rate, e.g. a
                                ' rate of 21 appends " (21%)", and carries the data type and the
                                ' CTipoIva together as its value.
                                ColCombos.Add(New Item(CUserFact.m_TiposDatos(CEnum.Dato.IVA_Identificativo_General).TextoExtendido & " (" & TipoIva.ValorActual & "%)", {CUserFact.m_TiposDatos(CEnum.Dato.IVA_Identificativo_General), TipoIva}))
                                ColCombos.Add(New Item(CUserFact.m_TiposDatos(CEnum.Dato.IVA_Identificativo_Art_Independiente).TextoExtendido & " (" & TipoIva.ValorActual & "%)", {CUserFact.m_TiposDatos(CEnum.Dato.IVA_Identificativo_Art_Independiente), TipoIva}))
                                cont += 2
                            End If
                        Next
                    End If

                ' Offers only types not already used by any entry of ColDatos, matching by enXML.
                Case ETipoSeleccion.PorColDatos

                    'Todos los tipos de dato que esten en el col de datos formara parte del combo
                    Dim Result As Boolean = True
                    For Each Tipo As CTipoDato In CUserFact.m_TiposDatos
                        If EstadoLicencia.VersionNotasDeDespacho Then
                            Select Case Tipo.idTipoDato
                                Case CEnum.Dato.TipoFactura, CEnum.Dato.Lote
                                Case Else
                                    If Not Tipo.DatoCreado Then
                                        Continue For
                                    End If
                            End Select
                        End If

                        If Tipo.idTipoDato = CEnum.Dato.IVA_Identificativo_General OrElse _
                           Tipo.idTipoDato = CEnum.Dato.IVA_Identificativo_Art_Independiente Then
                            Continue For
                        Else
                            '----------------------------------------------------------------------------------
                            'No agregar los tipos de dato individual para el xml
                            If Tipo.idTipoDato = CEnum.Dato.IVA_Identificativo_Individual_XML Then
                                Continue For
                            End If
                            '----------------------------------------------------------------------------------
                        End If

                        ' Any entry sharing the type's enXML marks it as taken; the search stops
                        ' at the first match.
                        For Each Dato As CDatoFactura In ColDatos
                            If Tipo.enXML = Dato.Tipo.enXML Then
                                Result = False
                                Exit For
                            End If
                        Next
                        If Result = True Then
                            ColCombos.Add(Tipo)
                        End If
                        ' Reset so the next type starts out as available.
                        Result = True
                    Next
                    Dim ContIvaDato As Integer = 0
                    Dim ContIvaDato2 As Integer = 0
                    Dim TiposIvaAsociadosADatos() As CTipoIva = Nothing
                    Dim TiposIvaAsociadosADatos2() As CTipoIva = Nothing
                    ' Gathers the VAT rates already used by each VAT kind, in two separate arrays
                    ' grown one slot at a time, so a rate taken for one kind can still be offered
                    ' for the other.
                    If Not EstadoLicencia.VersionNotasDeDespacho Then
                        'No agrega el Combo de Iva si ya ha sido agregado
                        For Each Dato As CDatoFactura In ColDatos
                            If Dato.TipoIva IsNot Nothing Then
                                If Dato.Tipo.idTipoDato = CEnum.Dato.IVA_Identificativo_General Then
                                    ReDim Preserve TiposIvaAsociadosADatos(ContIvaDato)
                                    TiposIvaAsociadosADatos(ContIvaDato) = Dato.TipoIva
                                    ContIvaDato += 1
                                ElseIf Dato.Tipo.idTipoDato = CEnum.Dato.IVA_Identificativo_Art_Independiente Then
                                    ReDim Preserve TiposIvaAsociadosADatos2(ContIvaDato2)
                                    TiposIvaAsociadosADatos2(ContIvaDato2) = Dato.TipoIva
                                    ContIvaDato2 += 1
                                End If
                            End If
                        Next

                        'Listado de las zonas de iva
                        For Each TipoIva As CTipoIva In CUserFact.m_Configuracion.TiposIVA
                            ' Each VAT kind is offered for this rate unless an entry of that kind
                            ' already uses a CTipoIva with the same Tipo; e.g. a general entry at
                            ' this rate hides only the general Item, so cont grows by 1.
                            If TipoIva.ValorActual > 0 Then
                                Result = True
                                Dim Result2 = True
                                If TiposIvaAsociadosADatos IsNot Nothing Then
                                    For Each TipoIvaDato As CTipoIva In TiposIvaAsociadosADatos
                                        If TipoIva.Tipo = TipoIvaDato.Tipo Then
                                            Result = False
                                            Exit For
                                        End If
                                    Next
                                End If
                                If TiposIvaAsociadosADatos2 IsNot Nothing Then
                                    For Each TipoIvaDato As CTipoIva In TiposIvaAsociadosADatos2
                                        If TipoIva.Tipo = TipoIvaDato.Tipo Then
                                            Result2 = False
                                            Exit For
                                        End If
                                    Next
                                End If
                                If Result = True Then
                                    ColCombos.Add(New Item(CUserFact.m_TiposDatos(CEnum.Dato.IVA_Identificativo_General).TextoExtendido & " (" & TipoIva.ValorActual & "%)", {CUserFact.m_TiposDatos(CEnum.Dato.IVA_Identificativo_General), TipoIva}))
                                    cont += 1
                                End If
                                If Result2 = True Then
                                    ColCombos.Add(New Item(CUserFact.m_TiposDatos(CEnum.Dato.IVA_Identificativo_Art_Independiente).TextoExtendido & " (" & TipoIva.ValorActual & "%)", {CUserFact.m_TiposDatos(CEnum.Dato.IVA_Identificativo_Art_Independiente), TipoIva}))
                                    cont += 1
                                End If
                            End If
                        Next
                    End If

                ' Template mode: same filtering as the data-collection mode, but a type counts as
                ' used when a template zone holds it.
                Case ETipoSeleccion.PorPlantilla
                    Try
                        Dim Result As Boolean = True

                        For Each TipoDato As CTipoDato In CUserFact.m_TiposDatos
                            If EstadoLicencia.VersionNotasDeDespacho Then
                                Select Case TipoDato.idTipoDato
                                    Case CEnum.Dato.TipoFactura, CEnum.Dato.Lote
                                    Case Else
                                        If Not TipoDato.DatoCreado Then
                                            Continue For
                                        End If
                                End Select
                            End If
                            If TipoDato.idTipoDato = CEnum.Dato.IVA_Identificativo_General OrElse _
                            TipoDato.idTipoDato = CEnum.Dato.IVA_Identificativo_Art_Independiente Then
                                Continue For
                            Else
                                '----------------------------------------------------------------------------------
                                'No agregar los tipos de dato individual para el xml
                                If TipoDato.idTipoDato = CEnum.Dato.IVA_Identificativo_Individual_XML Then
                                    Continue For
                                End If
                                '----------------------------------------------------------------------------------
                            End If

                            ' Null zones are skipped; an OCR zone always counts, and a manual zone
                            ' counts only when bZonaManual is True.
                            For Each Zona As CZona In Plantilla.Zonas
                                If Zona Is Nothing Then
                                    Continue For
                                End If
                                If Zona.Tipo = CZona.ETipoZona.ZonaOCR OrElse _
                                   (bZonaManual AndAlso Zona.Tipo = CZona.ETipoZona.ZonaManual) Then
                                    If TipoDato.enXML = Zona.Dato.Tipo.enXML Then
                                        Result = False
                                        Exit For
                                    End If
                                End If
                            Next
                            If Result = True Then
                                ColCombos.Add(TipoDato)
                            End If
                            Result = True
                        Next

                        '--------------------------------------------------------------------------------------
                        'No agrega el Combo de Iva si ya ha sido agregado
                        Dim TiposIvaAsociadosADatos() As CTipoIva = Nothing
                        Dim TiposIvaAsociadosADatos2() As CTipoIva = Nothing
                        Dim ContIvaDato As Integer = 0
                        Dim ContIvaDato2 As Integer = 0
                        ' Collects VAT rates already claimed by the qualifying zones, split by VAT
                        ' kind, using the same zone filter as above.
                        For Each Zona As CZona In Plantilla.Zonas
                            If Zona Is Nothing Then
                                Continue For
                            End If
                            If Zona.Tipo = CZona.ETipoZona.ZonaOCR OrElse _
                                (bZonaManual AndAlso Zona.Tipo = CZona.ETipoZona.ZonaManual) Then
                                If Zona.Dato.TipoIva IsNot Nothing Then
                                    If Zona.Dato.Tipo.idTipoDato = CEnum.Dato.IVA_Identificativo_General Then
                                        ReDim Preserve TiposIvaAsociadosADatos(ContIvaDato)
                                        TiposIvaAsociadosADatos(ContIvaDato) = Zona.Dato.TipoIva
                                        ContIvaDato += 1
                                    ElseIf Zona.Dato.Tipo.idTipoDato = CEnum.Dato.IVA_Identificativo_Art_Independiente Then
                                        ReDim Preserve TiposIvaAsociadosADatos2(ContIvaDato2)
                                        TiposIvaAsociadosADatos2(ContIvaDato2) = Zona.Dato.TipoIva
                                        ContIvaDato2 += 1
                                    End If
                                End If
                            End If
                        Next
                        '--------------------------------------------------------------------------------------
                        'Listado de las zonas de iva
                        For Each TipoIva As CTipoIva In CUserFact.m_Configuracion.TiposIVA
                            If TipoIva.ValorActual > 0 Then
                                Result = True
                                Dim Result2 = True
                                If TiposIvaAsociadosADatos IsNot Nothing Then
                                    For Each TipoIvaDato As CTipoIva In TiposIvaAsociadosADatos
                                        If TipoIva.Tipo = TipoIvaDato.Tipo Then
                                            Result = False
                                            Exit For
                                        End If
                                    Next
                                End If
                                If TiposIvaAsociadosADatos2 IsNot Nothing Then
                                    For Each TipoIvaDato As CTipoIva In TiposIvaAsociadosADatos2
                                        If TipoIva.Tipo = TipoIvaDato.Tipo Then
                                            Result2 = False
                                            Exit For
                                        End If
                                    Next
                                End If
                                ' Unlike the other modes, the delivery-note check sits inside the
                                ' rate loop, so the rate comparison still runs but no Item is
                                ' added under that licence.
                                If Not EstadoLicencia.VersionNotasDeDespacho Then
                                    If Result = True Then
                                        ColCombos.Add(New Item(CUserFact.m_TiposDatos(CEnum.Dato.IVA_Identificativo_General).TextoExtendido & " (" & TipoIva.ValorActual & "%)", {CUserFact.m_TiposDatos(CEnum.Dato.IVA_Identificativo_General), TipoIva}))
                                        cont += 1
                                    End If

                                    If Result2 = True Then
                                        ColCombos.Add(New Item(CUserFact.m_TiposDatos(CEnum.Dato.IVA_Identificativo_Art_Independiente).TextoExtendido & " (" & TipoIva.ValorActual & "%)", {CUserFact.m_TiposDatos(CEnum.Dato.IVA_Identificativo_Art_Independiente), TipoIva}))
                                        cont += 1
                                    End If
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ' A failure in template mode is logged here, so Cargar still goes on to
                        ' place whatever candidates were collected before it.
                        Log(ex.ToString)
                    End Try

                ' Invoice mode: offers every type whose enXML no datum of the invoice uses; there
                ' is no VAT or XML exclusion and no VAT Items, so cont stays 0.
                Case ETipoSeleccion.PorFactura
                    'Todos los tipos de dato que esten en el col de datos formara parte del combo
                    Dim Result As Boolean = True
                    For Each Tipo As CTipoDato In CUserFact.m_TiposDatos
                        If EstadoLicencia.VersionNotasDeDespacho Then
                            Select Case Tipo.idTipoDato
                                Case CEnum.Dato.TipoFactura, CEnum.Dato.Lote
                                Case Else
                                    If Not Tipo.DatoCreado Then
                                        Continue For
                                    End If
                            End Select
                        End If

                        ' Result is reset after each type, so one match only excludes the current
                        ' one.
                        For Each Dato As CDatoFactura In Factura.Datos
                            If Dato.Tipo.enXML = Tipo.enXML Then
                                Result = False
                                Exit For
                            End If
                        Next
                        If Result = True Then
                            ColCombos.Add(Tipo)
                        End If
                        Result = True
                    Next
            End Select

            'Se tiene que agregar los tipos de dato para la plantilla
            cont += contSeparadores
            ' Places candidates by slot. With two Items, cont becomes 2+5=7 and Li runs 0..7: 0
            ' invoice type, 1 lot, 2 and 3 the Items, 4 seller, 5 payment method, 6 custom 1, 7
            ' custom 2. With no Items, cont is 5 and the named slots run 0..5.
            For Li As Integer = 0 To cont
                Dim Dato As Object
                Select Case Li
                    Case 0 'Titulo tipo de factura y numero
                        Dim i As Integer = 1
                        ' Collection is 1-based, so i tracks the position of Dato; removing and
                        ' then leaving the loop at once means the enumerator is never advanced
                        ' after the change. A type that is not present simply leaves its slot
                        ' empty.
                        For Each Dato In ColCombos
                            If TypeOf Dato Is CTipoDato Then
                                If DirectCast(Dato, CTipoDato).idTipoDato = CEnum.Dato.TipoFactura Then
                                    ColCombos.Remove(i)
                                    AnnadirTipoDato(Dato)
                                    Exit For
                                End If
                            End If
                            i += 1
                        Next
                    Case 1 'Lote
                        Dim i As Integer = 1
                        For Each Dato In ColCombos
                            If TypeOf Dato Is CTipoDato Then
                                If DirectCast(Dato, CTipoDato).idTipoDato = CEnum.Dato.Lote Then
                                    ColCombos.Remove(i)
                                    AnnadirTipoDato(Dato)
                                    Exit For
                                End If
                            End If
                            i += 1
                        Next

                    ' These cases are computed from cont, so the named types always land after the
                    ' run of VAT Items, whatever its length.
                    Case cont - 3 'Vendedor
                        Dim i As Integer = 1
                        For Each Dato In ColCombos
                            If TypeOf Dato Is CTipoDato Then
                                If DirectCast(Dato, CTipoDato).idTipoDato = CEnum.Dato.Vendedor_Factura Then
                                    ColCombos.Remove(i)
                                    AnnadirTipoDato(Dato)
                                    Exit For
                                End If
                            End If
                            i += 1
                        Next

                    Case cont - 2 'Forma de pago
                        Dim i As Integer = 1
                        For Each Dato In ColCombos
                            If TypeOf Dato Is CTipoDato Then
                                If DirectCast(Dato, CTipoDato).idTipoDato = CEnum.Dato.FormaPago_Factura Then
                                    ColCombos.Remove(i)
                                    AnnadirTipoDato(Dato)
                                    Exit For
                                End If
                            End If
                            i += 1
                        Next

                    Case cont - 1 ' Dato personalizado 1
                        Dim i As Integer = 1
                        For Each Dato In ColCombos
                            If TypeOf Dato Is CTipoDato Then
                                If DirectCast(Dato, CTipoDato).idTipoDato = CEnum.Dato.DatoPersonalizado_1 Then
                                    ColCombos.Remove(i)
                                    AnnadirTipoDato(Dato)
                                    Exit For
                                End If
                            End If
                            i += 1
                        Next
                    Case cont ' Dato personalizado 2
                        Dim i As Integer = 1
                        For Each Dato In ColCombos
                            If TypeOf Dato Is CTipoDato Then
                                If DirectCast(Dato, CTipoDato).idTipoDato = CEnum.Dato.DatoPersonalizado_2 Then
                                    ColCombos.Remove(i)
                                    AnnadirTipoDato(Dato)
                                    Exit For
                                End If
                            End If
                            i += 1
                        Next
                    ' Each middle slot takes the first remaining Item in insertion order, so the
                    ' VAT Items keep the order of the configured rates.
                    Case Else
                        Dim i As Integer = 1
                        For Each Dato In ColCombos
                            If TypeOf Dato Is Item Then
                                ColCombos.Remove(i)
                                AnnadirTipoDato(Dato)
                                Exit For
                            End If
                            i += 1
                        Next
                End Select

            Next
            ' Whatever was not placed by a slot is appended after the ordered part, in collection
            ' order.
            For Each Dato As Object In ColCombos
                AnnadirTipoDato(Dato)
            Next
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' With no arguments every data type is offered; the form opens at a position derived from the
    ''' mouse and its own size.
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Establecer su posición.
        Me.Top = M_PosicionForm.mousePosicionTop(Height)
        Me.Left = M_PosicionForm.mousePosicionLeft(Width)

        ' Ensures the shared collection exists before Cargar, which then replaces it.
        If CUserFact.m_TiposDatos Is Nothing Then
            CUserFact.m_TiposDatos = New ColTiposDatos
        End If

        TipoSeleccion = ETipoSeleccion.TodosTiposDatos
        Cargar()
    End Sub

    ''' <summary>
    ''' Offers only data types absent from the given collection of invoice data.
    ''' </summary>
    Public Sub New(ByVal ColDatos As ColDatosFactura)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Establecer su posición.
        Me.Top = M_PosicionForm.mousePosicionTop(Height)
        Me.Left = M_PosicionForm.mousePosicionLeft(Width)

        If CUserFact.m_TiposDatos Is Nothing Then
            CUserFact.m_TiposDatos = New ColTiposDatos
        End If

        Me.ColDatos = ColDatos
        TipoSeleccion = ETipoSeleccion.PorColDatos
        Cargar()
    End Sub

    ''' <summary>
    ''' Template picker that ignores manual zones when deciding which types are already used.
    ''' </summary>
    Public Sub New(ByVal Plantilla As CPlantillaOCR)
        Me.New(Plantilla, False)
    End Sub

    ''' <summary>
    ''' Template picker; bZonaManual decides whether manual zones also hide their data type.
    ''' </summary>
    Public Sub New(ByVal Plantilla As CPlantillaOCR, ByVal bZonaManual As Boolean)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Establecer su posición.
        Me.Top = M_PosicionForm.mousePosicionTop(Height)
        Me.Left = M_PosicionForm.mousePosicionLeft(Width)

        If CUserFact.m_TiposDatos Is Nothing Then
            CUserFact.m_TiposDatos = New ColTiposDatos
        End If

        Me.Plantilla = Plantilla
        Me.bZonaManual = bZonaManual
        TipoSeleccion = ETipoSeleccion.PorPlantilla
        Cargar()
    End Sub

    ''' <summary>
    ''' Invoice picker; it sets the window buttons itself and skips the null check of the other
    ''' constructors.
    ''' </summary>
    Public Sub New(ByVal factura As CFactura)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Establecer su posición.
        Me.Top = M_PosicionForm.mousePosicionTop(Height)
        Me.Left = M_PosicionForm.mousePosicionLeft(Width)

        ' Shows only the close button in the title bar.
        Me.ControlBox = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False

        Me.Factura = factura
        TipoSeleccion = ETipoSeleccion.PorFactura
        Cargar()
    End Sub

    ''' <summary>
    ''' OK requires a prior selection; otherwise a message is shown and the form stays open.
    ''' </summary>
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        If TipoDatoSeleccionado IsNot Nothing Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("Debe seleccionar una zona", "DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Escape closes the form without setting DialogResult, which for a modal form reads as Cancel.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) _
    As Boolean
        If keyData = Keys.Escape Then
            Me.Close()
            Return True
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    ''' <summary>
    ''' A field created in FrmAddCampo becomes the selection and the picker closes with OK at once;
    ''' if that dialog is cancelled, nothing changes here.
    ''' </summary>
    Private Sub btnAddCampo_Click(sender As Object, e As EventArgs) Handles btnAddCampo.Click
        Dim AddCampo As New FrmAddCampo()
        If AddCampo.ShowDialog() = DialogResult.OK Then
            m_TipoDatoSeleccionado = AddCampo.TipoDatoCreado
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the border control one pixel outside the panel on every side, so it frames the panel
    ''' after any resize.
    ''' </summary>
    Private Sub pnZonas_SizeChanged(sender As Object, e As EventArgs) Handles pnZonas.SizeChanged
        rctPnZonas.Left = pnZonas.Left - 1
        rctPnZonas.Width = pnZonas.Width + 2
        rctPnZonas.Top = pnZonas.Top - 1
        rctPnZonas.Height = pnZonas.Height + 2
    End Sub

    ''' <summary>
    ''' Boxes currently on the panel, in creation order; the index of each also sets its vertical
    ''' position.
    ''' </summary>
    Private CajasTiposDatos() As CCajaTipoDato

    ''' <summary>
    ''' Appends one box for the given candidate and wires its four events back to this form; the box
    ''' is shown as soon as it is added to pnZonas.
    ''' </summary>
    Private Sub AnnadirTipoDato(ByVal tDat As Object)
        Dim contCaja As Integer = 0
        If CajasTiposDatos IsNot Nothing Then
            contCaja = CajasTiposDatos.Length
        End If
        ' Grows the array by one slot; when it is Nothing the first box goes in at index 0.
        ReDim Preserve CajasTiposDatos(contCaja)
        CajasTiposDatos(contCaja) = New CCajaTipoDato
        CajasTiposDatos(contCaja).TipoDato = tDat
        AddHandler CajasTiposDatos(contCaja).TipoDatoSeleccionado, AddressOf DatoSeleccionado
        AddHandler CajasTiposDatos(contCaja).DobleClickTipoDatoSeleccionado, AddressOf DobleClickDatoSeleccionado
        AddHandler CajasTiposDatos(contCaja).EliminadoTipoDato, AddressOf EliminarTipodato

        ''---------------------------------------------------------------------------
        'Cuando se haga alguna modificación a alguna caja de tipo de dato al seleccionar zonas,
        ' se debe actualizar las demás cajas en caso de que sean visible (por ejemplo, una cambio el tooltip).
        AddHandler CajasTiposDatos(contCaja).ModificadoTipoDato, AddressOf ActualizarCajasTipoDato
        ''----------------------------------------------------------------------------
        CajasTiposDatos(contCaja).Top = 5 + (25 * contCaja)

        ' Boxes are stacked 25 pixels apart from a 5-pixel margin, so the box at index 2 sits at
        ' Top 55.
        pnZonas.Controls.Add(CajasTiposDatos(contCaja))

    End Sub

    ''' <summary>
    ''' Records the chosen object, then deselects every other box, comparing by reference with each
    ''' box's TipoDato.
    ''' </summary>
    Private Sub DatoSeleccionado(ByVal Tipodato As Object)
        m_TipoDatoSeleccionado = Tipodato
        Try
            ' The loop variable is typed as CCajaTipoDato, so any other control in pnZonas would
            ' throw; the empty Catch then ends the deselection while the selection above is
            ' already stored.
            For Each Control As CCajaTipoDato In pnZonas.Controls
                If Not Control.TipoDato Is Tipodato Then
                    Control.DeSeleccionar()
                End If
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A double click selects and confirms in one step, closing with OK.
    ''' </summary>
    Private Sub DobleClickDatoSeleccionado(ByVal Tipodato As Object)
        m_TipoDatoSeleccionado = Tipodato
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Deletes a data type from the shared collection, restores default types flagged DatoCreado
    ''' whose enXML key is missing, saves, and reloads the boxes.
    ''' </summary>
    Private Sub EliminarTipodato(ByVal TipoDato As Object)
        CUserFact.m_TiposDatos.Remove(TipoDato)
        Dim colDefault As New ColTiposDatos
        ' The deleted type is skipped by enXML so it is not put straight back; a default is added
        ' only if no type with its key is already present.
        For Each ZonaDefault As CTipoDato In colDefault
            If ZonaDefault.DatoCreado = True AndAlso _
               Not String.Equals(DirectCast(TipoDato, CTipoDato).enXML, ZonaDefault.enXML) AndAlso _
               CUserFact.m_TiposDatos.Item(ZonaDefault.enXML) Is Nothing Then
                CUserFact.m_TiposDatos.Add(ZonaDefault)
            End If
        Next
        ' Saving happens before Cargar, which starts again from a new ColTiposDatos.
        CUserFact.m_TiposDatos.GuardarTiposDatos()

        ' Handlers are removed before the panel is cleared, so disposed boxes no longer call into
        ' this form.
        LiberarCajas()
        CajasTiposDatos = Nothing
        Me.pnZonas.Controls.Clear()

        Cargar()

    End Sub

    ''' <summary>
    ''' Any change made in one box is shown by rebuilding every box from scratch.
    ''' </summary>
    Private Sub ActualizarCajasTipoDato()
        LiberarCajas()
        CajasTiposDatos = Nothing
        Me.pnZonas.Controls.Clear()
        Cargar()
    End Sub

    ''' <summary>
    ''' Detaches and disposes every box; safe to call when no boxes exist or a slot is Nothing.
    ''' </summary>
    Private Sub LiberarCajas()
        If CajasTiposDatos Is Nothing Then Return
        For Each Caja As CCajaTipoDato In CajasTiposDatos
            If Caja Is Nothing Then Continue For
            ' Each RemoveHandler matches the AddHandler in AnnadirTipoDato; without it the form
            ' would stay referenced by boxes it no longer shows.
            RemoveHandler Caja.TipoDatoSeleccionado, AddressOf DatoSeleccionado
            RemoveHandler Caja.DobleClickTipoDatoSeleccionado, AddressOf DobleClickDatoSeleccionado
            RemoveHandler Caja.EliminadoTipoDato, AddressOf EliminarTipodato
            RemoveHandler Caja.ModificadoTipoDato, AddressOf ActualizarCajasTipoDato
            pnZonas.Controls.Remove(Caja)
            ' The caller still sets the array to Nothing, so the next Cargar starts numbering
            ' boxes from 0.
            Caja.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Opens the help PDF for zone selection and clears the hover styling left by MouseEnter.
    ''' </summary>
    Private Sub pctAyuda_Click(sender As Object, e As EventArgs) Handles PctAyuda.Click
        MostrarAyuda("Manuales\2.6.- Seleccionar Zona.pdf")
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    ''' <summary>
    ''' Highlights the help icon on hover with a light grey background and a single border.
    ''' </summary>
    Private Sub pctAyuda_MouseEnter(sender As Object, e As EventArgs) Handles PctAyuda.MouseEnter
        PctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)
        PctAyuda.BorderStyle = BorderStyle.FixedSingle
        PctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(sender As Object, e As EventArgs) Handles PctAyuda.MouseLeave
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    ''' <summary>
    ''' Applies the configured background colour; a string the ColorConverter cannot parse is logged
    ''' and the form keeps its default colour.
    ''' </summary>
    Private Sub FrmSelecZonas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim converter As New ColorConverter
            Me.BackColor = converter.ConvertFromString(CUserFact.m_Configuracion.ColorDeFondo)
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
End Class
