' Builds a docked panel that lists either the OCR zones of a template or the fields of an
' invoice's data collection, and lets the user add fields and save the template. Each constructor
' stores one source, sets the panel type and calls RellenarCampos. RellenarCampos stacks each
' item's control in one column and assigns tab order, putting date, accounting-number, Bastidor
' and detail-line items last. The menu handlers change flags on the stored template and mark it
' unsaved, or save it by name, by the user's name, or to a file. While laying out fields, the
' panel notes whether any item is of type CCC, and AgrandarSiCCC and AgrandarSiNotasDeDespacho use
' that to widen the right-hand panel of the parent form.
Imports System.Windows.Forms

Partial Friend Class CPanelDatos
    Inherits UserControl
    ''' <summary>
    ''' Invoice data collection shown when the panel is built for data entry; it stays Nothing for a
    ''' template panel.
    ''' </summary>
    Private ColDatosRef As DLLCOM.ColDatosFactura

    ''' <summary>
    ''' Y of the first field row; each later row sits 27 pixels lower.
    ''' </summary>
    Const C_TOP_PNZONAS As Integer = 31           'Inicio del panel de zonas

    ''' <summary>
    ''' Raised by the add-field button when the template is minimal, so that the owner creates a
    ''' real template rather than adding a zone to the minimal one.
    ''' </summary>
    Friend Event AccionCreaPlantilla()

    ''' <summary>
    ''' Template shown when the panel is built for template editing. Only the template constructor
    ''' assigns it, so it is Nothing on a data panel.
    ''' </summary>
    Private ReadOnly PlantillaRef As DLLCOM.CPlantillaOCR          'Referencia a la plantilla asociada

    ''' <summary>
    ''' Tells RellenarCampos and btnAnnadirCampo_Click whether to read PlantillaRef zones or
    ''' ColDatosRef items.
    ''' </summary>
    Public Enum ETipoPanel
        PanelPlantilla
        PanelDatos
    End Enum

    Private m_TipoPanel As ETipoPanel
    Public Property TipoPanel() As ETipoPanel
        Get
            Return m_TipoPanel
        End Get
        Set(value As ETipoPanel)
            m_TipoPanel = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a data-entry panel. The options button is hidden because template menus do not apply
    ''' here. With no invoice, or an invoice that is not signed, the add-field button moves into the
    ''' options button's place at width 246 so it fills the freed space. A signed invoice hides the
    ''' add-field button, so no fields can be added. Controls are only laid out when the collection
    ''' has at least one item.
    ''' </summary>
    Public Sub New(ByRef ColDatos As DLLCOM.ColDatosFactura)

        'Crea un nuevo Panel de Datos con la colección ColDatos, de los datos que hay que rellenar
        MyBase.New()
        ' Overwritten by PanelDatos below, before RellenarCampos reads it.
        m_TipoPanel = ETipoPanel.PanelPlantilla
        'Llamada necesaria para el diseñador.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Application.EnableVisualStyles()

        Me.Dock = DockStyle.Fill

        'Guardamos la referencia de los datos a rellenar
        m_TipoPanel = ETipoPanel.PanelDatos
        ' The reference is stored before RellenarCampos runs, because that method reads
        ' ColDatosRef.
        ColDatosRef = ColDatos
        Me.btnOpcionesPlantilla.Visible = False
        If ColDatos.Factura Is Nothing OrElse Not ColDatos.Factura.bFacturaFirmada Then
            Me.btnAnnadirCampo.Left = Me.btnOpcionesPlantilla.Left
            Me.btnAnnadirCampo.Width = 246
        Else
            Me.btnAnnadirCampo.Visible = False
        End If

        'y rellenamos el panel con los controles necesarios
        If ColDatosRef.Count > 0 Then
            RellenarCampos()
        End If

    End Sub

    ''' <summary>
    ''' Builds a template-editing panel. A minimal template hides both save items, since there is no
    ''' named template to save. The three OCR menu checks are loaded from the template so the menu
    ''' matches its stored flags. Zones are laid out only when the template has a zone list.
    ''' </summary>
    Public Sub New(ByRef plantilla As DLLCOM.CPlantillaOCR)

        'Crea un nuevo panel de Datos asociado a una referencia de plantilla
        MyBase.New()
        m_TipoPanel = ETipoPanel.PanelPlantilla
        'Llamada necesaria para el diseñador.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Application.EnableVisualStyles()

        Me.Dock = DockStyle.Fill

        'Guardamos la referencia de la plantilla que se va a manipular
        m_TipoPanel = ETipoPanel.PanelPlantilla
        PlantillaRef = plantilla
        If PlantillaRef.PlantillaMinima Then
            Me.tsmnGuardarComoPla.Visible = False
            Me.tsmnGuardarPla.Visible = False
        End If
        ' Only the Checked state is set here, so the menus show the template's current values.
        Me.tsmnOCRMatricial.Checked = PlantillaRef.OCRMatricial
        Me.tsmnSinOCR.Checked = PlantillaRef.SinOCR
        Me.tsmnOCRFino.Checked = PlantillaRef.OCRXPortapapeles

        'y rellenamos el panel con los controles necesarios
        If PlantillaRef.m_Zonas IsNot Nothing Then
            RellenarCampos()
        End If

    End Sub

    ''' <summary>
    ''' Places one control per field in a single column at X 6, starting at Y 31 and moving down 27
    ''' each row, with TabIndex counting up from 3. With SQLite integration, items keep their
    ''' collection order. In other modes, ordinary items go first and the Fecha, FechaClave,
    ''' NFactura, Bastidor and LineaDetalle items follow in that fixed order with extra gaps.
    ''' Example with two non-accounting zones and one accounting zone: rows at 31, 58 and 85, Fecha
    ''' at 112, FechaClave at 159 (after the 20 gap), NFactura at 186, Bastidor at 213 and
    ''' LineaDetalle at 245.
    ''' </summary>
    Public Sub RellenarCampos()

        Dim Y As Integer = 0       'Variable posición Y
        ' Starts at 3, so the field controls come after the TabIndex values below 3.
        Dim TabCntr As Integer = 3 'Variable TabIndex

        If m_TipoPanel = ETipoPanel.PanelPlantilla Then
            ' Counts that double as the next free index in the arrays, which grow one element at a
            ' time with ReDim Preserve.
            Dim NContables As Integer = 0
            Dim NNoContables As Integer = 0

            Dim aZonasNoContables() As CZona = Nothing
            Dim aContables() As CZona = Nothing

            ' Holds the last zone of each special type, so if there are duplicates only the last
            ' one is placed.
            Dim oFechaFactura As CZona = Nothing
            Dim oFechaFacturaContable As CZona = Nothing
            Dim oNumFacturaContable As CZona = Nothing
            Dim oBastidor As CZona = Nothing
            Dim oLineaDetalle As CZona = Nothing

            ' SQLite mode does no grouping and no CCC detection, so the sizing calls at the end of
            ' the other branch never run for it.
            If DLLCOM.CUserFact.m_Configuracion.IntegracionSap = DLLCOM.CConfiguracion.BbddActiva.SQLite Then
                Y = C_TOP_PNZONAS
                For Each ZonaAControlar In PlantillaRef.m_Zonas
                    ZonaAControlar.CntrlZona.Location = New Point(6, Y)
                    ZonaAControlar.CntrlZona.TabIndex = TabCntr
                    Me.Controls.Add(ZonaAControlar.CntrlZona)
                    TabCntr += 1
                    Y += 27
                Next
            Else
                ' First pass: sort zones into non-accounting, accounting and the special types,
                ' and note any CCC zone. A zone that throws is logged and dropped from all groups,
                ' so it is not placed.
                For Each oZona In PlantillaRef.m_Zonas
                    Try
                        If oZona Is Nothing Then
                            Continue For
                        End If
                        ' bTieneCCC is only ever set to True here and in the data branch, so once
                        ' any CCC item is found it stays True for the panel's lifetime.
                        If oZona.Dato.Tipo.idTipoDato = DLLCOM.CTipoDato.Tipos.CCC Then
                            bTieneCCC = True
                        End If
                        ' In orNotasDespiezadas mode nothing goes into the arrays, because the
                        ' later loop walks the zone list directly. Special types are always held
                        ' back for the end.
                        If DLLCOM.CUserFact.m_Configuracion.OrdenZonasNoContablesContables <> DLLCOM.CConfiguracion.EOrdenZonasNoContablesContables.orNotasDespiezadas _
                           AndAlso oZona.Dato.Tipo.idTipoDato <> DLLCOM.CTipoDato.Tipos.NFactura _
                           AndAlso oZona.Dato.Tipo.idTipoDato <> DLLCOM.CTipoDato.Tipos.FechaClave _
                           AndAlso oZona.Dato.Tipo.idTipoDato <> DLLCOM.CTipoDato.Tipos.Fecha _
                           AndAlso oZona.Dato.Tipo.idTipoDato <> DLLCOM.CTipoDato.Tipos.LineaDetalle _
                           AndAlso oZona.Dato.Tipo.idTipoDato <> DLLCOM.CTipoDato.Tipos.Bastidor Then
                            ' Anything that is not ZonaNoContable counts as accounting, so unknown
                            ' check types go into the second group.
                            Select Case oZona.Dato.Tipo.tipoComprobacion
                                Case DLLCOM.CTipoDato.ETipoComprobacion.ZonaNoContable
                                    ReDim Preserve aZonasNoContables(NNoContables)
                                    aZonasNoContables(NNoContables) = oZona
                                    NNoContables = NNoContables + 1
                                Case Else
                                    ReDim Preserve aContables(NContables)
                                    aContables(NContables) = oZona
                                    NContables = NContables + 1
                            End Select
                        Else
                            If oZona.Dato.Tipo.idTipoDato = DLLCOM.CTipoDato.Tipos.Fecha Then
                                oFechaFactura = oZona
                            ElseIf oZona.Dato.Tipo.idTipoDato = DLLCOM.CTipoDato.Tipos.FechaClave Then
                                oFechaFacturaContable = oZona
                            ElseIf oZona.Dato.Tipo.idTipoDato = DLLCOM.CTipoDato.Tipos.NFactura Then
                                oNumFacturaContable = oZona
                            ElseIf oZona.Dato.Tipo.idTipoDato = DLLCOM.CTipoDato.Tipos.Bastidor Then
                                oBastidor = oZona
                            ElseIf oZona.Dato.Tipo.idTipoDato = DLLCOM.CTipoDato.Tipos.LineaDetalle Then
                                oLineaDetalle = oZona
                            End If
                        End If
                    Catch ex As Exception
                        Log(ex)
                    End Try
                Next

                'Antes estos Y eran globales y Y ya estaba con C_TOP_PNZONAS
                Y = C_TOP_PNZONAS
                ' Non-accounting zones come first, then accounting ones, each group in scan order.
                If DLLCOM.CUserFact.m_Configuracion.OrdenZonasNoContablesContables <> DLLCOM.CConfiguracion.EOrdenZonasNoContablesContables.orNotasDespiezadas Then
                    If NNoContables > 0 Then
                        For Each ZonaAControlar In aZonasNoContables
                            ' A zone with a control is placed directly. Otherwise it is flagged
                            ' with bLimpiarZona, and Vencimiento zones get the current time
                            ' through CambiarValor, before the control is placed. If placement
                            ' throws, Y and TabCntr do not move, so no empty row is left.
                            If ZonaAControlar.CntrlZona IsNot Nothing Then
                                Try
                                    ZonaAControlar.CntrlZona.Location = New Point(6, Y)
                                    ZonaAControlar.CntrlZona.TabIndex = TabCntr
                                    Me.Controls.Add(ZonaAControlar.CntrlZona)
                                    TabCntr += 1
                                    Y += 27
                                Catch ex As Exception
                                    Log(ex)
                                End Try
                            Else
                                Try
                                    ZonaAControlar.bLimpiarZona = True
                                    If ZonaAControlar.Dato.Tipo.idTipoDato = DLLCOM.CTipoDato.Tipos.Vencimiento Then
                                        ZonaAControlar.CambiarValor(Now)
                                    End If
                                    ZonaAControlar.CntrlZona.Location = New Point(6, Y)
                                    ZonaAControlar.CntrlZona.TabIndex = TabCntr
                                    Me.Controls.Add(ZonaAControlar.CntrlZona)
                                    TabCntr += 1
                                    Y += 27
                                Catch ex As Exception
                                    Log(ex)
                                End Try
                            End If
                            ' The notas de despacho license relabels the Nombre field as
                            ' "Bastidor".
                            If EstadoLicencia.VersionNotasDeDespacho Then
                                If ZonaAControlar.Dato.Tipo.idTipoDato = DLLCOM.CTipoDato.Tipos.Nombre Then
                                    ZonaAControlar.CntrlZona.cambiarTextoLabel("Bastidor")
                                End If
                            End If
                        Next
                    End If
                    If NContables > 0 Then
                        ' Unlike the loop above, this one has no Try, so an exception here leaves
                        ' RellenarCampos and skips the special zones below.
                        For Each ZonaAControlar In aContables
                            ZonaAControlar.CntrlZona.Location = New Point(6, Y)
                            ZonaAControlar.CntrlZona.TabIndex = TabCntr
                            Me.Controls.Add(ZonaAControlar.CntrlZona)
                            TabCntr += 1
                            Y += 27
                        Next
                    End If
                Else
                    ' orNotasDespiezadas: every zone that is not of a special type is placed in
                    ' list order, with no accounting split.
                    For Each oZona In PlantillaRef.m_Zonas
                        Try
                            Select Case oZona.Dato.Tipo.idTipoDato
                                ' The special types are left empty here because they are placed
                                ' after this block.
                                Case DLLCOM.CTipoDato.Tipos.Fecha, DLLCOM.CTipoDato.Tipos.FechaClave, DLLCOM.CTipoDato.Tipos.NFactura, DLLCOM.CTipoDato.Tipos.Bastidor, DLLCOM.CTipoDato.Tipos.LineaDetalle
                                Case Else
                                    oZona.CntrlZona.Location = New Point(6, Y)
                                    oZona.CntrlZona.TabIndex = TabCntr
                                    Me.Controls.Add(oZona.CntrlZona)
                                    TabCntr += 1
                                    Y += 27
                            End Select
                        Catch ex As Exception
                            Log(ex)
                        End Try
                    Next
                End If

                ' The invoice date comes right after the ordinary rows, with no extra gap.
                If oFechaFactura IsNot Nothing Then
                    oFechaFactura.CntrlZona.Location = New Point(6, Y)
                    oFechaFactura.CntrlZona.TabIndex = TabCntr
                    Y += 27

                    Me.Controls.Add(oFechaFactura.CntrlZona)
                    TabCntr += 1
                End If
                ' FechaClave and NFactura are placed as a pair: 20 pixels of extra space, then the
                ' FechaClave row, then NFactura one row below. The NFactura control is positioned
                ' but Y is not moved past it.
                If oFechaFacturaContable IsNot Nothing Then
                    Y += 20
                    oFechaFacturaContable.CntrlZona.Location = New Point(6, Y)
                    oFechaFacturaContable.CntrlZona.TabIndex = TabCntr
                    TabCntr += 1
                    Y += 27
                    ' The NFactura zone is used only inside this block, so without a FechaClave
                    ' zone it is never placed.
                    oNumFacturaContable.CntrlZona.TabIndex = TabCntr
                    oNumFacturaContable.CntrlZona.Location = New Point(6, Y)
                    TabCntr += 1
                    Me.Controls.AddRange(New Control() {oFechaFacturaContable.CntrlZona, oNumFacturaContable.CntrlZona})
                End If
                If oBastidor IsNot Nothing Then
                    ' The 27 added here skips past whatever row was last placed, such as the
                    ' NFactura row that did not move Y. The 5 added afterward is extra space
                    ' before the detail line.
                    Y += 27
                    oBastidor.CntrlZona.Location = New Point(6, Y)
                    oBastidor.CntrlZona.TabIndex = TabCntr
                    Me.Controls.Add(oBastidor.CntrlZona)
                    TabCntr += 1
                    Y += 5
                End If
                ' The detail line is placed last, and TabCntr is not advanced because nothing
                ' follows it.
                If oLineaDetalle IsNot Nothing Then
                    Y += 27
                    oLineaDetalle.CntrlZona.Location = New Point(6, Y)
                    oLineaDetalle.CntrlZona.TabIndex = TabCntr
                    Me.Controls.Add(oLineaDetalle.CntrlZona)
                End If

                ' The notas de despacho width is applied only without CCC. AgrandarSiCCC runs next
                ' and, when CCC is present, sets its own wider layout.
                If Not bTieneCCC Then
                    AgrandarSiNotasDeDespacho()
                End If
                AgrandarSiCCC()
            End If

        Else
            'Es un panel de Datos:
            Dim NContables As Integer = 0
            ' Data-panel branch: the same layout rules as the template branch, applied to
            ' CDatoFactura items and their CntrlDato controls.
            Dim NNoContables As Integer = 0

            Dim aZonasNoContables() As DLLCOM.CDatoFactura = Nothing
            Dim aContables() As DLLCOM.CDatoFactura = Nothing

            Dim oFechaFactura As DLLCOM.CDatoFactura = Nothing
            Dim oFechaFacturaContable As DLLCOM.CDatoFactura = Nothing
            Dim oNumFacturaContable As DLLCOM.CDatoFactura = Nothing
            Dim oBastidor As DLLCOM.CDatoFactura = Nothing
            Dim oLineaDetalle As DLLCOM.CDatoFactura = Nothing

            ' Unlike the template branch, Y is set before the SQLite check, so the SQLite loop
            ' starts at 31 too.
            Y = C_TOP_PNZONAS
            If DLLCOM.CUserFact.m_Configuracion.IntegracionSap = DLLCOM.CConfiguracion.BbddActiva.SQLite Then
                ' In SQLite mode each item is placed in collection order. A failing item is logged
                ' and takes no row.
                For Each DatoAControlar In ColDatosRef
                    Try
                        DatoAControlar.CntrlDato.Location = New Point(6, Y)
                        DatoAControlar.CntrlDato.TabIndex = TabCntr
                        Me.Controls.Add(DatoAControlar.CntrlDato)
                        TabCntr += 1
                        Y += 27
                    Catch ex As Exception
                        Log(ex)
                    End Try
                Next
            Else
                ' First pass sorts items into groups and records whether any CCC item exists. The
                ' panel is resized later by CPanelDatos_ParentChanged, not here.
                For Each oDato In ColDatosRef
                    Try
                        If oDato.Tipo.idTipoDato = DLLCOM.CTipoDato.Tipos.CCC Then
                            bTieneCCC = True
                        End If
                        ' Same grouping as the template branch. Special types are always held
                        ' back, and orNotasDespiezadas skips the arrays.
                        If DLLCOM.CUserFact.m_Configuracion.OrdenZonasNoContablesContables <> DLLCOM.CConfiguracion.EOrdenZonasNoContablesContables.orNotasDespiezadas _
                           AndAlso oDato.Tipo.idTipoDato <> DLLCOM.CTipoDato.Tipos.NFactura _
                           AndAlso oDato.Tipo.idTipoDato <> DLLCOM.CTipoDato.Tipos.FechaClave _
                           AndAlso oDato.Tipo.idTipoDato <> DLLCOM.CTipoDato.Tipos.Fecha _
                           AndAlso oDato.Tipo.idTipoDato <> DLLCOM.CTipoDato.Tipos.LineaDetalle _
                           AndAlso oDato.Tipo.idTipoDato <> DLLCOM.CTipoDato.Tipos.Bastidor Then
                            Select Case oDato.Tipo.tipoComprobacion
                                Case DLLCOM.CTipoDato.ETipoComprobacion.ZonaNoContable
                                    ReDim Preserve aZonasNoContables(NNoContables)
                                    aZonasNoContables(NNoContables) = oDato
                                    NNoContables = NNoContables + 1
                                Case Else
                                    ReDim Preserve aContables(NContables)
                                    aContables(NContables) = oDato
                                    NContables = NContables + 1
                            End Select
                        Else
                            If oDato.Tipo.idTipoDato = DLLCOM.CTipoDato.Tipos.Fecha Then
                                oFechaFactura = oDato
                            ElseIf oDato.Tipo.idTipoDato = DLLCOM.CTipoDato.Tipos.FechaClave Then
                                oFechaFacturaContable = oDato
                            ElseIf oDato.Tipo.idTipoDato = DLLCOM.CTipoDato.Tipos.NFactura Then
                                oNumFacturaContable = oDato
                            ElseIf oDato.Tipo.idTipoDato = DLLCOM.CTipoDato.Tipos.Bastidor Then
                                oBastidor = oDato
                            ElseIf oDato.Tipo.idTipoDato = DLLCOM.CTipoDato.Tipos.LineaDetalle Then
                                oLineaDetalle = oDato
                            End If
                        End If
                    Catch ex As Exception
                        Log(ex)
                    End Try
                Next

                'Antes estos Ys eran globales y Y ya estaba con C_TOP_PNZONAS
                Y = C_TOP_PNZONAS
                If DLLCOM.CUserFact.m_Configuracion.OrdenZonasNoContablesContables <> DLLCOM.CConfiguracion.EOrdenZonasNoContablesContables.orNotasDespiezadas Then
                    If NNoContables > 0 Then
                        ' These two loops have no Try, so an item that throws ends the whole
                        ' layout.
                        For Each DatoAControlar In aZonasNoContables
                            DatoAControlar.CntrlDato.Location = New Point(6, Y)
                            DatoAControlar.CntrlDato.TabIndex = TabCntr
                            Me.Controls.Add(DatoAControlar.CntrlDato)
                            TabCntr += 1
                            Y += 27
                        Next
                    End If
                    If NContables > 0 Then
                        For Each DatoAControlar In aContables
                            DatoAControlar.CntrlDato.Location = New Point(6, Y)
                            DatoAControlar.CntrlDato.TabIndex = TabCntr
                            Me.Controls.Add(DatoAControlar.CntrlDato)
                            TabCntr += 1
                            Y += 27
                        Next
                    End If
                Else
                    ' orNotasDespiezadas: all non-special items in collection order.
                    For Each oDato In ColDatosRef
                        Try
                            Select Case oDato.Tipo.idTipoDato
                                Case DLLCOM.CTipoDato.Tipos.Fecha, DLLCOM.CTipoDato.Tipos.FechaClave, DLLCOM.CTipoDato.Tipos.NFactura, DLLCOM.CTipoDato.Tipos.Bastidor, DLLCOM.CTipoDato.Tipos.LineaDetalle
                                Case Else
                                    oDato.CntrlDato.Location = New Point(6, Y)
                                    oDato.CntrlDato.TabIndex = TabCntr
                                    Me.Controls.Add(oDato.CntrlDato)
                                    TabCntr += 1
                                    Y += 27

                            End Select
                        Catch ex As Exception
                            Log(ex)
                        End Try
                    Next
                End If

                ' Special items go in the same order and with the same gaps as in the template
                ' branch.
                If oFechaFactura IsNot Nothing Then
                    oFechaFactura.CntrlDato.Location = New Point(6, Y)
                    oFechaFactura.CntrlDato.TabIndex = TabCntr
                    Y += 27

                    Me.Controls.Add(oFechaFactura.CntrlDato)
                    TabCntr += 1
                End If
                ' NFactura is placed only together with FechaClave, 27 pixels below it.
                If oFechaFacturaContable IsNot Nothing Then
                    Y += 20
                    oFechaFacturaContable.CntrlDato.Location = New Point(6, Y)
                    oFechaFacturaContable.CntrlDato.TabIndex = TabCntr
                    TabCntr += 1
                    Y += 27
                    oNumFacturaContable.CntrlDato.TabIndex = TabCntr
                    oNumFacturaContable.CntrlDato.Location = New Point(6, Y)
                    TabCntr += 1
                    Me.Controls.AddRange(New Control() {oFechaFacturaContable.CntrlDato, oNumFacturaContable.CntrlDato})
                End If
                ' Here Y grows by 5 before TabCntr moves, but the result matches the template
                ' branch.
                If oBastidor IsNot Nothing Then
                    Y += 27
                    oBastidor.CntrlDato.Location = New Point(6, Y)
                    oBastidor.CntrlDato.TabIndex = TabCntr
                    Me.Controls.Add(oBastidor.CntrlDato)
                    Y += 5
                    TabCntr += 1
                End If
                If oLineaDetalle IsNot Nothing Then
                    Y += 27
                    oLineaDetalle.CntrlDato.Location = New Point(6, Y)
                    oLineaDetalle.CntrlDato.TabIndex = TabCntr
                    Me.Controls.Add(oLineaDetalle.CntrlDato)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens the save menu just below the clicked button by adding the button's position and height
    ''' to the panel's location. The sender is assumed to be a Button, since DirectCast throws for
    ''' any other type and the error is then reported in a message box.
    ''' </summary>
    Private Sub btnGuardarPlantilla_Click(ByVal mensajero As Object, ByVal e As System.EventArgs) _
                                          Handles btnOpcionesPlantilla.Click

        Try
            Me.cnMenuGuardarPla.Show(Me, Me.Location.X + DirectCast(mensajero, Button).Location.X, _
                                     Me.Location.Y + DirectCast(mensajero, Button).Location.Y + DirectCast(mensajero, Button).Size.Height)
            ' "Save as" is hidden after the menu opens, in every integration mode other than
            ' AccessAS400. Once hidden, nothing shown here makes it visible again.
            If DLLCOM.CUserFact.m_Configuracion.IntegracionSap <> DLLCOM.CConfiguracion.BbddActiva.AccessAS400 Then
                Me.tsmnGuardarComoPla.Visible = False
            End If

        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Datos DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try


    End Sub

    ''' <summary>
    ''' Saves a template that is not minimal. Before saving, an empty supplier date or number format
    ''' is filled from the first zone whose type text is "Fecha" or "Nº Doc." respectively. An
    ''' existing format is left as is. If no zone matches, the format stays empty. A minimal
    ''' template is not saved at all.
    ''' </summary>
    Private Sub tsmnGuardarPla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmnGuardarPla.Click
        'Primero comprobamos si la plantilla tiene definidos los formatos de fecha y número, si no los 
        'cogemos del que ha definido el usuario:
        If Not PlantillaRef.PlantillaMinima Then
            If PlantillaRef.Proveedor.FactFormatoFecha = "" Then
                For Each oZona As CZona In PlantillaRef.Zonas
                    If oZona.Dato.Tipo.Texto = "Fecha" Then
                        PlantillaRef.Proveedor.FactFormatoFecha = oZona.Dato.Formato
                        Exit For
                    End If
                Next
            End If
            If PlantillaRef.Proveedor.FactFormatoNumero = "" Then
                For Each oZona As CZona In PlantillaRef.Zonas
                    If oZona.Dato.Tipo.Texto = "Nº Doc." Then
                        PlantillaRef.Proveedor.FactFormatoNumero = oZona.Dato.Formato
                        Exit For
                    End If
                Next
            End If
            PlantillaRef.GuardarPlantilla()
        End If
    End Sub

    ''' <summary>
    ''' Saves the template under a name the user confirms. A minimal template must have OCR marks
    ''' drawn on its image, or the user is told so and nothing happens. The suggested name is the
    ''' document type text, an underscore and the current year, passed through
    ''' ComprobarNombrePlantilla. Cancel at any prompt sets a cancel message, shows it through
    ''' MostrarErrores, disposes the dialog and stops.
    ''' </summary>
    Private Sub tsmnGuardarComoPla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmnGuardarComoPla.Click

        Dim Nombre As String
        Try

            If PlantillaRef.PlantillaMinima Then
                If Not PlantillaRef.CtrlEdImg.ContieneMarcasOCR Then
                    MessageBox.Show("No tiene Dibujadas Zonas OCR para ser guardadas.", "No se puede guardar", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            End If

            Nombre = PlantillaRef.TipoDocumento.Tipo & "_" & Now.Year
            Nombre = M_Utilidades.ComprobarNombrePlantilla(PlantillaRef, Nombre)

            Dim tx As New FrmInputBox(My.Resources.Cadenas.TextoPlantillas, My.Resources.Cadenas.TituloPlantilas)
            tx.txtEntrada.Text = Nombre

            'Si tiene excepciones esta pantalla, y por ejemplo sale cancelando desde varias pantallas, que no 
            'muestre los mensajes porque no son correctos...
            If DialogResult.OK <> tx.ShowDialog() Then
                DLLCOM.CUserFact.MensajesError = "Cancelado por el usuario"
                MostrarErrores()
                tx.Dispose()
                Exit Sub
            End If

            'Comprobamos si el nombre de plantilla es igual al nombre de una unidad de sistema
            'Si lo es, le volvemos a pedir un nuevo nombre
            Nombre = tx.txtEntrada.Text
            ' Keeps asking while comprobarNombreArchivo rejects the name, which per the message is
            ' a Windows device name. Each retry shows a fresh input box with the rejected name
            ' filled in, and disposes the old box first.
            Do While Not M_Utilidades.comprobarNombreArchivo(Nombre)
                MsgBox("El nombre de la plantilla no es válido, porque es igual al nombre de un dispositivo de " & _
                       "Windows " & ControlChars.Cr & ControlChars.Lf & ControlChars.Cr & ControlChars.Lf & "Introduzca otro nombre para la " & _
                       "plantilla", MsgBoxStyle.Exclamation, "Nombre de plantilla no válido")
                tx.Dispose()
                tx = New FrmInputBox(My.Resources.Cadenas.TextoPlantillas, My.Resources.Cadenas.TituloPlantilas)
                tx.txtEntrada.Text = Nombre

                'Si tiene excepciones esta pantalla, y por ejemplo sale cancelando desde varias pantallas, que no 
                'muestre los mensajes porque no son correctos...
                If DialogResult.OK <> tx.ShowDialog() Then
                    DLLCOM.CUserFact.MensajesError = "Cancelado por el usuario"
                    MostrarErrores()
                    tx.Dispose()
                    Exit Sub
                End If
                Nombre = tx.txtEntrada.Text
            Loop
            tx.Dispose()

            ' Runs only once the name has passed the check, so the template is never saved under a
            ' rejected name.
            PlantillaRef.GuardarPlantillaComo(Nombre)

        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Datos DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the template to a .pla4 file chosen by the user. Minimal templates are refused
    ''' because nothing is loaded. Closing the file dialog without OK shows an error and writes
    ''' nothing.
    ''' </summary>
    Private Sub tsmnGuardarEnArchivo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                           Handles tsmnGuardarEnArchivo.Click
        Try

            If PlantillaRef.PlantillaMinima Then
                MessageBox.Show("No tiene cargada ninguna plantilla, para ser guardada a archivo", _
                                "Sin plantilla", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim sf As New SaveFileDialog
            sf.Filter = "Plantilla DigiFactIn (*.pla4)|*.pla4"
            sf.Title = "Seleccionar Nombre de Plantilla para guardar como..."
            If DialogResult.OK <> sf.ShowDialog Then
                DLLCOM.CUserFact.MensajesError = "Debe indicar un nombre de plantilla para guardar"
                MostrarErrores()
                Exit Sub
            End If

            PlantillaRef.GuardarAArchivo(sf.FileName)
        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Datos DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Prompts with the current decimal count and stores the entry only when it parses as an Int32;
    ''' only that parse is checked. Text that does not parse shows an error and leaves NumDecimales
    ''' unchanged. Cancel changes nothing.
    ''' </summary>
    Private Sub tsmnNumeroDecimales_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                          Handles tsmnNumeroDecimales.Click
        Dim NDecimales As Integer

        Try

            Dim tx As New FrmInputBox("Indique el Numero de decimales que se contempla en este diseño de factura", _
                                      "Numero Decimales de la Factura")
            tx.txtEntrada.Text = CStr(PlantillaRef.NumDecimales)

            'Si tiene excepciones esta pantalla, y por ejemplo sale cancelando desde varias pantallas, que no 
            'muestre los mensajes porque no son correctos...
            If tx.ShowDialog() = DialogResult.OK Then
                If Not Int32.TryParse(tx.txtEntrada.Text, NDecimales) Then
                    DLLCOM.CUserFact.MensajesError = "Debe introducir un número entero"
                    MostrarErrores()
                    Exit Sub
                End If

                PlantillaRef.NumDecimales = NDecimales
            End If

        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Datos DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Checked is read after the click has toggled it, so True means the user is turning the option
    ''' on. Turning it on needs a Yes to a prompt whose default button is No, and the prompt text
    ''' differs for minimal templates. Yes sets OCRXPortapapeles and marks the template unsaved. No
    ''' reverts the check. Turning it off always clears the flag and marks the template unsaved.
    ''' </summary>
    Private Sub tsmnOCRFino_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmnOCRFino.Click
        If tsmnOCRFino.Checked Then
            Dim mres As DialogResult = System.Windows.Forms.DialogResult.No

            If PlantillaRef.PlantillaMinima Then
                mres = MessageBox.Show("El OCR minucioso, realiza varios OCR con distintos filtros y se intenta " & _
                                       "quedar con el mejor. Guarda en el filtro seleccionado en el proveedor,  " & _
                                       "para aplicarlo a las siguientes factruras. Es lo mismo que definir en el " & _
                                       "proveedor el perfil Indeterminado." & vbCrLf & _
                                       "Realiza varios OCR completo de la página y se tienen que tener dados de " & _
                                       "alta los formatos en el proveedor, página de totales, etc. Esto puede " & _
                                       "tardar cierto tiempo." & vbCrLf & vbCrLf & _
                                       "¿Desea que cuando inicie el OCR se realice un proceso de OCR minucioso?", _
                                       "DigiFactIn OCR Minucioso", MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                                       MessageBoxDefaultButton.Button2)
            Else
                mres = MessageBox.Show("El OCR minucioso, realiza por cada campo definido, varios OCR con distintos " & _
                                       "filtros y se intenta quedar con el mejor para cada uno de ellos." & ControlChars.Cr & _
                                       "Si se tiene activada la opción 'Leer importes' realiza un OCR de la " & _
                                       "página completa para intentar leer la fecha y número de Factura, en caso " & _
                                       "de que no se hayan podido leer los datos de la zona. " & vbCrLf & _
                                       "Además se tienen que tener dados de alta los formatos de número y fecha en " & _
                                       "el proveedor, página de totales, etc" & vbCrLf & vbCrLf & _
                                       "¿Desea que cuando inicie el OCR se realice un proceso de OCR minucioso?", _
                                       "DigiFactIn OCR Minucioso", MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                                       MessageBoxDefaultButton.Button2)
            End If
            ' Guardada = False marks the template as changed so it is known to need saving.
            If mres = DialogResult.Yes Then
                PlantillaRef.OCRXPortapapeles = True
                PlantillaRef.Guardada = False
            Else
                tsmnOCRFino.Checked = False
            End If
        Else
            PlantillaRef.OCRXPortapapeles = False
            tsmnOCRFino.Checked = False
            PlantillaRef.Guardada = False
        End If

    End Sub

    ''' <summary>
    ''' Copies the new check state to OCRMatricial and marks the template unsaved. Unlike OCR fino,
    ''' there is no confirmation prompt.
    ''' </summary>
    Private Sub tsmnOCRMatricial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                       Handles tsmnOCRMatricial.Click
        Try

            If tsmnOCRMatricial.Checked Then
                PlantillaRef.OCRMatricial = True
            Else
                PlantillaRef.OCRMatricial = False
            End If
            PlantillaRef.Guardada = False

        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Datos DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the new check state to SinOCR and marks the template unsaved.
    ''' </summary>
    Private Sub tsmnSinOCR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                       Handles tsmnSinOCR.Click
        Try

            If tsmnSinOCR.Checked Then
                PlantillaRef.SinOCR = True
            Else
                PlantillaRef.SinOCR = False
            End If
            PlantillaRef.Guardada = False

        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Datos DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a field chosen in FrmSelecZonas. On a minimal template it only raises
    ''' AccionCreaPlantilla. The selection is either an Item whose Valor(0) is the data type and
    ''' Valor(1) is the VAT type, or a bare CTipoDato. A template gets a manual zone, with -1, -1
    ''' passed as the last two arguments. A data collection gets an automatic item, and its own
    ''' panel is then laid out again so the new control shows.
    ''' </summary>
    Private Sub btnAnnadirCampo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                      Handles btnAnnadirCampo.Click
        Try
            Dim fs As FrmSelecZonas

            If m_TipoPanel = ETipoPanel.PanelPlantilla Then
                If PlantillaRef.PlantillaMinima Then
                    RaiseEvent AccionCreaPlantilla()
                    Exit Sub
                End If
                fs = New FrmSelecZonas(PlantillaRef, True)
            Else
                fs = New FrmSelecZonas(ColDatosRef)
            End If

            If fs.ShowDialog <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
            If TypeOf fs.TipoDatoSeleccionado Is Item Then
                ' Index 1 holds the VAT type and index 0 the data type. A swapped pair would fail
                ' the DirectCast and end in the error message below.
                Dim _oTipoIva As DLLCOM.CTipoIva = DirectCast(DirectCast(fs.TipoDatoSeleccionado, Item).Valor(1), DLLCOM.CTipoIva)
                Dim oTipodato As DLLCOM.CTipoDato = DirectCast(DirectCast(fs.TipoDatoSeleccionado, Item).Valor(0), DLLCOM.CTipoDato)

                If m_TipoPanel = ETipoPanel.PanelPlantilla Then
                    PlantillaRef.AddZona(CZona.ETipoZona.ZonaManual, oTipodato, _oTipoIva, -1, -1)
                Else
                    ColDatosRef.Add(oTipodato, DLLCOM.CDatoFactura.ETipoIntroduccion.Automatico, _oTipoIva)
                    ' The collection's PanelDatos is laid out again rather than Me, and only when
                    ' it is set.
                    If ColDatosRef.PanelDatos IsNot Nothing Then
                        ColDatosRef.PanelDatos.RellenarCampos()
                    End If
                End If
            Else
                If m_TipoPanel = ETipoPanel.PanelPlantilla Then
                    PlantillaRef.AddZona(CZona.ETipoZona.ZonaManual, DirectCast(fs.TipoDatoSeleccionado, DLLCOM.CTipoDato), -1, -1)
                Else
                    ColDatosRef.Add(DirectCast(fs.TipoDatoSeleccionado, DLLCOM.CTipoDato), DLLCOM.CDatoFactura.ETipoIntroduccion.Automatico, Nothing)
                    If ColDatosRef.PanelDatos IsNot Nothing Then
                        ColDatosRef.PanelDatos.RellenarCampos()
                    End If
                End If
            End If

        Catch ex As Exception
            Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Datos DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Parent form sizing can only happen once the panel has a parent, so it is done again whenever
    ''' the parent changes. The order matches the end of RellenarCampos: notas de despacho sizing
    ''' applies only without CCC, then CCC sizing applies when CCC is present.
    ''' </summary>
    Private Sub CPanelDatos_ParentChanged(sender As Object, e As System.EventArgs) Handles Me.ParentChanged
        If Not bTieneCCC Then
            AgrandarSiNotasDeDespacho()
        End If
        AgrandarSiCCC()
    End Sub

    Private bTieneCCC As Boolean

    ''' <summary>
    ''' When a CCC field exists, widens the parent's right panel to 371 and keeps a 10-pixel margin
    ''' from the form's right edge. The scroll button then sits flush against the panel's left edge,
    ''' and pnDisplay stretches up to the button. Example: form width 1200 gives pnDerecha Left 819;
    ''' a 20-wide button gets Left 799; pnDisplay at Left 5 gets width 794. Each step reads the
    ''' value set by the step before it, so the order must stay.
    ''' </summary>
    Private Sub AgrandarSiCCC()

        Try

            If bTieneCCC Then
                ' Only pnDerecha is checked for presence. The other named controls are read
                ' directly.
                If Me.ParentForm IsNot Nothing AndAlso Me.ParentForm.Controls("pnDerecha") IsNot Nothing Then
                    Me.ParentForm.Controls("pnDerecha").Left = Me.ParentForm.Width - 381
                    Me.ParentForm.Controls("pnDerecha").Width = 371
                    Me.ParentForm.Controls("btnDesplazamiento1").Left = Me.ParentForm.Controls("pnDerecha").Left - Me.ParentForm.Controls("btnDesplazamiento1").Width
                    Me.ParentForm.Controls("pnDisplay").Width = Me.ParentForm.Controls("btnDesplazamiento1").Left - Me.ParentForm.Controls("pnDisplay").Left
                    M_Utilidades.DeseleccionarCombos(Me.ParentForm)
                End If
            End If

        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Same layout chain as AgrandarSiCCC, but with a 440-wide right panel and the same 10-pixel
    ''' right margin: Left is the form width minus 450.
    ''' </summary>
    Private Sub AgrandarSiLineaDetalle()

        Try
            If Me.ParentForm IsNot Nothing AndAlso Me.ParentForm.Controls("pnDerecha") IsNot Nothing Then
                Me.ParentForm.Controls("pnDerecha").Left = Me.ParentForm.Width - 450
                Me.ParentForm.Controls("pnDerecha").Width = 440
                Me.ParentForm.Controls("btnDesplazamiento1").Left = Me.ParentForm.Controls("pnDerecha").Left - Me.ParentForm.Controls("btnDesplazamiento1").Width
                Me.ParentForm.Controls("pnDisplay").Width = Me.ParentForm.Controls("btnDesplazamiento1").Left - Me.ParentForm.Controls("pnDisplay").Left
                M_Utilidades.DeseleccionarCombos(Me.ParentForm)
            End If
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Under the notas de despacho license, applies the same layout chain with a 331-wide right
    ''' panel (Left is the form width minus 341). Without that license it changes nothing.
    ''' </summary>
    Private Sub AgrandarSiNotasDeDespacho()

        Try
            If EstadoLicencia.VersionNotasDeDespacho Then
                If Me.ParentForm IsNot Nothing AndAlso Me.ParentForm.Controls("pnDerecha") IsNot Nothing Then
                    Me.ParentForm.Controls("pnDerecha").Left = Me.ParentForm.Width - 341
                    Me.ParentForm.Controls("pnDerecha").Width = 331
                    Me.ParentForm.Controls("btnDesplazamiento1").Left = Me.ParentForm.Controls("pnDerecha").Left - Me.ParentForm.Controls("btnDesplazamiento1").Width
                    Me.ParentForm.Controls("pnDisplay").Width = Me.ParentForm.Controls("btnDesplazamiento1").Left - Me.ParentForm.Controls("pnDisplay").Left
                    M_Utilidades.DeseleccionarCombos(Me.ParentForm)
                End If
            End If
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub
End Class
