' Builds one labelled editor row for an invoice value, bound either to a template zone (CZona) or
' directly to an invoice datum (CDatoFactura). The constructor picks the editor from the data
' type: a combo for CCC or administrative centre, a month or quarter combo with a year spinner for
' the settlement period, a date picker for date values, and a text box otherwise. Edits flow out
' through the control event handlers into ZonaRef.CambiarValor or DatoRef.cambiarValor. Values
' flow back in through cambiarTexto, which DatoRef.HaCambiadoValor also triggers. The shared
' NoCambiar flag is set around programmatic writes to the controls so those handlers do not echo
' them back, and the edZona button opens a context menu for recalculating, deleting, re-reading,
' retyping, formatting or opening an enlarged editor.
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.Compatibility
Imports PriviTix.DLLCOM

Friend Class CCajaControlesDato

    ''' <summary>
    ''' Set only by the zone constructor and Nothing in CajaDato mode; the methods branch on
    ''' m_TipoCaja to choose between ZonaRef.Dato and DatoRef.
    ''' </summary>
    Private ZonaRef As CZona
    ''' <summary>
    ''' Set only by the datum constructor. It is WithEvents so that HaCambiadoValor and
    ''' HaCambiadoFecha refresh the row; in zone mode it stays Nothing and those handlers never
    ''' fire.
    ''' </summary>
    Friend WithEvents DatoRef As CDatoFactura
    ''' <summary>
    ''' Each constructor creates only the editors that match the data type, so the others stay
    ''' Nothing and code that touches them must check first, as cambiarTexto does for
    ''' cmbMesesPeriodo.
    ''' </summary>
    Private WithEvents CajaTexto As System.Windows.Forms.TextBox
    Private WithEvents CajaCombinada As System.Windows.Forms.ComboBox
    Private WithEvents dtpCajaFecha As System.Windows.Forms.DateTimePicker
    Private WithEvents cmbMesesPeriodo As System.Windows.Forms.ComboBox
    Private WithEvents ndAgnoPeriodo As System.Windows.Forms.NumericUpDown
    ''' <summary>
    ''' The control actually placed on the row: the created editor itself, or a plain container
    ''' holding the period combo and year spinner. WithEvents attaches GotFocus and MouseDoubleClick
    ''' to whichever control is assigned here.
    ''' </summary>
    Private WithEvents cntrl As System.Windows.Forms.Control
    ''' <summary>
    ''' Guard against writing back: while True, the change handlers and DatoRef events ignore
    ''' control changes, so code that fills controls from the datum does not store them again.
    ''' </summary>
    Friend NoCambiar As Boolean
    ''' <summary>
    ''' Set after a CCC selection has already stored the account; the next CajaCombinada_LostFocus
    ''' sees it, skips storing the combo text once and clears it.
    ''' </summary>
    Private bYaCambiado As Boolean
    ''' <summary>
    ''' Both constructors overwrite this default before any other member reads it.
    ''' </summary>
    Private m_TipoCaja As ETipoCaja = ETipoCaja.CajaZona

    Public Enum ETipoCaja
        CajaZona = 0
        CajaDato = 1
    End Enum

    ''' <summary>
    ''' Cache of detail lines for the enlarged lines editor. It is cleared by the zone constructor
    ''' for LineasDetalle and by Iniciar, filled from a clone of the recognition result on first
    ''' use, and replaced when that dialog returns OK.
    ''' </summary>
    Public Property LineasDetalleCajaControles As List(Of ObmezaFormRecognizerModel.LineItem)

    Public Property TipoCaja As ETipoCaja
        Get
            Return m_TipoCaja
        End Get
        Set(value As ETipoCaja)
            m_TipoCaja = value
        End Set
    End Property

    ''' <summary>
    ''' Lets ponerDato re-invoke itself on the UI thread when it is called from the editor thread.
    ''' </summary>
    Private Delegate Sub _generico(ByVal texto As String)

    ''' <summary>
    ''' Row bound straight to an invoice datum. Unlike the zone constructor, it disables or locks
    ''' the editor when the invoice is signed.
    ''' </summary>
    Public Sub New(ByRef dat As CDatoFactura)
        MyBase.New()
        InitializeComponent()
        ' Must be set before the recargar calls below, because they pick their data source from
        ' m_TipoCaja.
        m_TipoCaja = ETipoCaja.CajaDato
        Me.DatoRef = dat
        ' The label is the type text, plus the VAT rate at the invoice date when the datum has a
        ' VAT type; if TipoIva.Valor returns 21, the label reads "<Texto> (21%)".
        Me.lbZona.Text = Me.DatoRef.Tipo.Texto
        If Not Me.DatoRef.TipoIva Is Nothing Then
            Me.lbZona.Text &= " (" & Me.DatoRef.TipoIva.Valor(Me.DatoRef.ColDatos.FechaFactura) & "%)"
        End If
        ' One-line row. The Conceptos case further down grows it to 135.
        Me.Height = 25
        Me.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        ' The data type id picks the editor; types not listed fall to Case Else, where the value
        ' type chooses between a date picker and a text box.
        Select Case Me.DatoRef.Tipo.idTipoDato
            Case CDatoFactura.ETipoDato.CCC, CDatoFactura.ETipoDato.Centro_Administrativo
                Me.CajaCombinada = New ComboBox()
                Me.CajaCombinada.Size = New System.Drawing.Size(141, 22)
                Me.cntrl = CajaCombinada
                If DatoRef.Tipo.idTipoDato = CDatoFactura.ETipoDato.Centro_Administrativo Then
                    recargarCentrosAdm()
                ElseIf DatoRef.Tipo.idTipoDato = CDatoFactura.ETipoDato.CCC Then
                    recargarCCC()
                End If
                ' A signed invoice disables the combo, so its value can no longer be changed here.
                If Not DatoRef.ColDatos.Factura Is Nothing Then
                    If DatoRef.ColDatos.Factura.bFacturaFirmada Then
                        Me.CajaCombinada.Enabled = False
                    End If
                End If
            ' The period editor is a 141-wide container holding an 85-wide month or quarter combo
            ' with the year spinner placed to its right.
            Case CDatoFactura.ETipoDato.PeriodoLiquidacion
                Me.cmbMesesPeriodo = New System.Windows.Forms.ComboBox()
                Me.cmbMesesPeriodo.Size = New System.Drawing.Size(85, 22)
                Me.cmbMesesPeriodo.AutoCompleteMode = Windows.Forms.AutoCompleteMode.SuggestAppend
                Me.cmbMesesPeriodo.AutoCompleteSource = Windows.Forms.AutoCompleteSource.ListItems
                Me.cmbMesesPeriodo.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
                Me.ndAgnoPeriodo = New System.Windows.Forms.NumericUpDown()
                Me.ndAgnoPeriodo.Size = New System.Drawing.Size(60, 22)
                ' The combo is not yet in any container, so its Left is 0 and the spinner starts
                ' at x = 85.
                Me.ndAgnoPeriodo.Left = Me.cmbMesesPeriodo.Left + Me.cmbMesesPeriodo.Width
                ' ValueChanged on ndAgnoPeriodo is handled by
                ' cmbMesesPeriodo_SelectedIndexChanged, which would store a period and touch cntrl
                ' before cntrl exists. The flag keeps that handler idle while the range and start
                ' value are set.
                NoCambiar = True
                ' The spinner accepts years from fifty years back to ten years ahead; in year Y
                ' the range is Y-50 to Y+10, starting at Y.
                Me.ndAgnoPeriodo.Minimum = Now.Year - 50
                Me.ndAgnoPeriodo.Maximum = Now.Year + 10
                Me.ndAgnoPeriodo.Value = Now.Year
                NoCambiar = False
                Me.ndAgnoPeriodo.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
                ' The container must exist before recargarMesesPeriodo, because
                ' ReescribirMesesPeriodo reads cntrl.Text; that text is still empty here, so it
                ' returns without selecting anything.
                Me.cntrl = New Control()
                recargarMesesPeriodo()
                Me.cntrl.Size = New System.Drawing.Size(141, 22)
                Me.cntrl.Controls.AddRange(New Control() {Me.cmbMesesPeriodo, Me.ndAgnoPeriodo})
                If Not DatoRef.ColDatos.Factura Is Nothing Then
                    If DatoRef.ColDatos.Factura.bFacturaFirmada Then
                        Me.cntrl.Enabled = False
                    End If
                End If
            Case Else
                If Me.DatoRef.Tipo.tipoValor = CTipoDato.ETipoValor.Fecha Then
                    Me.dtpCajaFecha = New DateTimePicker()
                    ' Default date from the configured working month and year: both positive gives
                    ' day 1 of that month, for example MesCurso 3 with year A gives 1 March of A.
                    ' Month -1 gives 1 January of the configured year, year -1 gives the month in
                    ' the current year, and anything else gives now.
                    If CUserFact.m_Configuracion.MesCurso > 0 And CUserFact.m_Configuracion.AnyoCurso > 0 Then
                        Me.dtpCajaFecha.Value = New Date(CUserFact.m_Configuracion.AnyoCurso, CUserFact.m_Configuracion.MesCurso, 1)
                    ElseIf CUserFact.m_Configuracion.MesCurso = -1 And CUserFact.m_Configuracion.AnyoCurso > 0 Then
                        Me.dtpCajaFecha.Value = New Date(CUserFact.m_Configuracion.AnyoCurso, 1, 1)
                    ElseIf CUserFact.m_Configuracion.MesCurso > 0 And CUserFact.m_Configuracion.AnyoCurso = -1 Then
                        Me.dtpCajaFecha.Value = New Date(Now.Year, CUserFact.m_Configuracion.MesCurso, 1)
                    Else
                        Me.dtpCajaFecha.Value = Now
                    End If
                    Me.dtpCajaFecha.Size = New System.Drawing.Size(141, 22)
                    Me.dtpCajaFecha.Format = Windows.Forms.DateTimePickerFormat.[Short]
                    ' A stored value replaces the configured default; the assignment converts
                    ' Valor to Date at run time.
                    If Not Me.DatoRef.Valor Is Nothing Then
                        Me.dtpCajaFecha.Value = Me.DatoRef.Valor
                    End If
                    Me.cntrl = dtpCajaFecha
                    If Not Me.DatoRef.ColDatos.Factura Is Nothing Then
                        If Me.DatoRef.ColDatos.Factura.bFacturaFirmada Then
                            Me.dtpCajaFecha.Enabled = False
                        End If
                    End If
                Else
                    ' Any other value type gets a text box.
                    CajaTexto = New TextBox()
                    CajaTexto.Size = New System.Drawing.Size(141, 22)
                    ' Currency and percentage values are right-aligned to suit the numeric text
                    ' that cambiarTexto writes.
                    If DatoRef.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda OrElse DatoRef.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda OrElse
                    DatoRef.Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje Then
                        CajaTexto.TextAlign = HorizontalAlignment.Right
                    End If
                    cntrl = CajaTexto
                    ' For text the signed state makes the box ReadOnly rather than disabled, so it
                    ' can still take focus and its text can be selected.
                    If Not Me.DatoRef.ColDatos.Factura Is Nothing Then
                        If Me.DatoRef.ColDatos.Factura.bFacturaFirmada Then
                            CajaTexto.ReadOnly = True
                        End If
                    End If
                End If
        End Select
        ' Shows an existing value. cambiarTexto raises NoCambiar itself, so filling the control
        ' does not write back to the datum.
        If Not Me.DatoRef.Valor Is Nothing Then
            cambiarTexto()
        End If
        ' Conceptos is laid out as a multiline box under the label, with the edit button moved to
        ' the label's right and the row made 135 high. The casts assume this type reached the
        ' text-box branch above.
        If Me.DatoRef.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
            Me.cntrl.Size = New System.Drawing.Size(235, 100)
            CType(Me.cntrl, TextBox).Multiline = True
            CType(Me.cntrl, TextBox).ScrollBars = ScrollBars.Vertical
            cntrl.Location = New Point(Me.lbZona.Left + 10, Me.lbZona.Top + Me.lbZona.Height + 1)
            Me.edZona.Left = Me.lbZona.Left + Me.lbZona.Width
            Me.edZona.BringToFront()
            Me.Height = 135
        Else
            ' Other types sit beside the label with a 2 pixel gap, 1 pixel from the top.
            Me.cntrl.Location = New Point(Me.lbZona.Left + Me.lbZona.Width + 2, 1)
        End If
        Me.cntrl.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        ' Added only after size, location and anchor are final.
        Me.Controls.Add(Me.cntrl)
    End Sub

    ''' <summary>
    ''' Row bound to a template zone. It colours the row by zone type, decides which menu items
    ''' exist, and does not check for a signed invoice.
    ''' </summary>
    Friend Sub New(ByRef zon As CZona)
        MyBase.New()
        InitializeComponent()
        m_TipoCaja = ETipoCaja.CajaZona
        ZonaRef = zon
        Me.lbZona.Text = ZonaRef.Dato.Tipo.Texto
        If Not Me.ZonaRef.Dato.TipoIva Is Nothing Then
            Me.lbZona.Text &= " (" & Me.ZonaRef.Dato.TipoIva.Valor(Me.ZonaRef.Dato.ColDatos.FechaFactura) & "%)"
        End If
        ' OCR zones get a translucent green background, calculated zones an opaque light blue and
        ' automatic zones a faint red; manual zones keep the default.
        If Me.ZonaRef.Tipo = CZona.ETipoZona.ZonaOCR Then
            Me.BackColor = Color.FromArgb(50, 0, 100, 0)
        ElseIf Me.ZonaRef.Tipo = CZona.ETipoZona.ZonaCalculada Then
            Me.BackColor = Color.FromArgb(255, 178, 187, 251)
        ElseIf Me.ZonaRef.Tipo = CZona.ETipoZona.ZonaAutomatica Then
            Me.BackColor = Color.FromArgb(15, 255, 0, 0)
        End If
        Me.Height = 25
        Me.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        ' The format item appears for Fecha, and for Numero only when VersionNotasDeDespacho is
        ' False. Because the outer operator is Or, Fecha gets it whatever the licence flag.
        If (Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Numero AndAlso EstadoLicencia.VersionNotasDeDespacho = False) Or Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Fecha Then
            Me.tsmnFormato.Visible = True
        End If
        ' LineasDetalle can never be retyped and starts with no cached lines. Other types with an
        ' id above 36 that are not yet Usado get the modify-type item.
        If Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.LineasDetalle Then
            Me.tsmnModificarTipo.Visible = False
            Me.LineasDetalleCajaControles = Nothing
        ElseIf Me.ZonaRef.Dato.Tipo.idTipoDato > 36 And Not Me.ZonaRef.Dato.Tipo.Usado Then
            Me.tsmnModificarTipo.Visible = True
        End If

        ' Same editor choice as the datum constructor, reading the type through ZonaRef.Dato.
        Select Case Me.ZonaRef.Dato.Tipo.idTipoDato
            Case CDatoFactura.ETipoDato.CCC, CDatoFactura.ETipoDato.Centro_Administrativo
                Me.CajaCombinada = New ComboBox()
                Me.CajaCombinada.Size = New System.Drawing.Size(141, 22)
                Me.cntrl = CajaCombinada
                If ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Centro_Administrativo Then
                    recargarCentrosAdm()
                ElseIf ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.CCC Then
                    recargarCCC()
                End If
            Case CDatoFactura.ETipoDato.PeriodoLiquidacion
                Me.cmbMesesPeriodo = New System.Windows.Forms.ComboBox()
                Me.cmbMesesPeriodo.Size = New System.Drawing.Size(85, 22)
                Me.cmbMesesPeriodo.AutoCompleteMode = Windows.Forms.AutoCompleteMode.SuggestAppend
                Me.cmbMesesPeriodo.AutoCompleteSource = Windows.Forms.AutoCompleteSource.ListItems
                Me.cmbMesesPeriodo.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
                Me.ndAgnoPeriodo = New System.Windows.Forms.NumericUpDown()
                Me.ndAgnoPeriodo.Size = New System.Drawing.Size(60, 22)
                Me.ndAgnoPeriodo.Left = Me.cmbMesesPeriodo.Left + Me.cmbMesesPeriodo.Width
                NoCambiar = True
                Me.ndAgnoPeriodo.Minimum = Now.Year - 50
                Me.ndAgnoPeriodo.Maximum = Now.Year + 10
                Me.ndAgnoPeriodo.Value = Now.Year
                NoCambiar = False
                Me.ndAgnoPeriodo.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
                Me.cntrl = New Control()
                ' As in the datum constructor, the container must exist before the reload, whose
                ' rewrite step returns early while its text is empty.
                recargarMesesPeriodo()
                Me.cntrl.Size = New System.Drawing.Size(141, 22)
                Me.cntrl.Controls.AddRange(New Control() {Me.cmbMesesPeriodo, Me.ndAgnoPeriodo})
            Case Else
                If Me.ZonaRef.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Fecha Then
                    Me.dtpCajaFecha = New DateTimePicker()
                    If CUserFact.m_Configuracion.MesCurso > 0 And CUserFact.m_Configuracion.AnyoCurso > 0 Then
                        Me.dtpCajaFecha.Value = New Date(CUserFact.m_Configuracion.AnyoCurso, CUserFact.m_Configuracion.MesCurso, 1)
                    ElseIf CUserFact.m_Configuracion.MesCurso = -1 And CUserFact.m_Configuracion.AnyoCurso > 0 Then
                        Me.dtpCajaFecha.Value = New Date(CUserFact.m_Configuracion.AnyoCurso, 1, 1)
                    ElseIf CUserFact.m_Configuracion.MesCurso > 0 And CUserFact.m_Configuracion.AnyoCurso = -1 Then
                        Me.dtpCajaFecha.Value = New Date(Now.Year, CUserFact.m_Configuracion.MesCurso, 1)
                    Else
                        Me.dtpCajaFecha.Value = Now
                    End If
                    Me.dtpCajaFecha.Size = New System.Drawing.Size(141, 22)
                    Me.dtpCajaFecha.Format = Windows.Forms.DateTimePickerFormat.[Short]
                    ' A stored value replaces the configured default, as in the datum constructor.
                    If Not Me.ZonaRef.Dato.Valor Is Nothing Then
                        Me.dtpCajaFecha.Value = Me.ZonaRef.Dato.Valor
                    End If
                    Me.cntrl = dtpCajaFecha
                Else
                    CajaTexto = New TextBox()
                    CajaTexto.Size = New System.Drawing.Size(141, 22)
                    If Me.ZonaRef.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda OrElse Me.ZonaRef.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda OrElse
                        Me.ZonaRef.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje Then
                        CajaTexto.TextAlign = HorizontalAlignment.Right
                    End If
                    cntrl = CajaTexto
                End If
        End Select
        ' Fills the chosen editor from the zone's datum while NoCambiar keeps the handlers from
        ' writing it back.
        If Not Me.ZonaRef.Dato.Valor Is Nothing Then
            cambiarTexto()
        End If
        ' Same Conceptos layout as in the datum constructor.
        If Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
            Me.cntrl.Size = New System.Drawing.Size(235, 100)
            CType(Me.cntrl, TextBox).Multiline = True
            CType(Me.cntrl, TextBox).ScrollBars = ScrollBars.Vertical
            cntrl.Location = New Point(Me.lbZona.Left + 10, Me.lbZona.Top + Me.lbZona.Height + 1)
            Me.edZona.Left = Me.lbZona.Left + Me.lbZona.Width
            Me.edZona.BringToFront()
            Me.Height = 135
        Else
            Me.cntrl.Location = New Point(Me.lbZona.Left + Me.lbZona.Width + 2, 1)
        End If
        Me.cntrl.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.Controls.Add(Me.cntrl)
    End Sub

    ''' <summary>
    ''' Writes the datum's current value into the editor and styles it by how the value was entered.
    ''' It then reselects the period, and for administrative centres it resolves text to a centre of
    ''' the account, which may store that centre back.
    ''' </summary>
    Friend Sub cambiarTexto()
        Try
            Dim ncontrol As CDatoFactura
            Dim texto As String
            ' Held for the whole method and cleared in Finally, so the Text and SelectedItem
            ' writes below do not fire TextChanged or SelectedIndexChanged into another store.
            Me.NoCambiar = True
            If m_TipoCaja = ETipoCaja.CajaZona Then
                ncontrol = Me.ZonaRef.Dato
            Else
                ncontrol = Me.DatoRef
            End If
            If (ncontrol.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda OrElse ncontrol.Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje) AndAlso
                TypeOf (ncontrol.Valor) Is Double Then
                ' Doubles are rounded to two places with at least one integer digit, so 1234.567
                ' shows as "1234.57" and 0.5 as "0.50".
                texto = VB6.Format(Math.Round(ncontrol.Valor, 2), "######0.00")
            ElseIf TypeOf ncontrol.Valor Is CProveedor.CCodigoCuentaCliente Then
                ' The account string is parsed as a number and grouped 4-4-2-10 with leading
                ' zeros, so "12345678901234567890" becomes "1234-5678-90-1234567890" and "123"
                ' becomes "0000-0000-00-0000000123".
                texto = VB6.Format(Decimal.Parse(ncontrol.Valor.cuenta), "0000-0000-00-0000000000")
            ElseIf TypeOf ncontrol.Valor Is CCuentaExplotacion.CCentro Then
                texto = CType(ncontrol.Valor, CCuentaExplotacion.CCentro).NombreCentro
            Else
                ' For LineasDetalle texto is left unset; the raw value is written directly further
                ' down.
                If ncontrol.Tipo.TextoExtendido <> "LineasDetalle" Then
                    texto = ncontrol.Valor
                End If
            End If
            ' The suffix is added whatever the value's runtime type, so the string "12,5" of a
            ' currency datum shows as "12,5€".
            If ncontrol.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda Then
                texto &= "€"
            ElseIf ncontrol.Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje Then
                texto &= "%"
            End If
            ' LineasDetalle rows show the stored value as it is, without the formatting above.
            If ncontrol.Tipo.TextoExtendido <> "LineasDetalle" Then
                Me.cntrl.Text = texto
            Else
                Me.cntrl.Text = ncontrol.Valor
            End If
            If ncontrol.Tipo.TextoExtendido = "LineasDetalle" Then
                Me.cntrl.Font = New Font("Verdana", 9, FontStyle.Regular)
                Me.cntrl.ForeColor = Color.Black
            Else
                ' Entry style: Manual is bold black, Calculo bold blue, OCR bold dark green and
                ' Automatico bold dark grey; any other value leaves the font and colour as they
                ' were.
                Select Case ncontrol.TipoIntroduccion
                    Case CDatoFactura.ETipoIntroduccion.Manual
                        Me.cntrl.Font = New Font("Verdana", 9, FontStyle.Bold)
                        Me.cntrl.ForeColor = Color.Black
                    Case CDatoFactura.ETipoIntroduccion.Calculo
                        Me.cntrl.Font = New Font("Verdana", 9, FontStyle.Bold)
                        Me.cntrl.ForeColor = Color.Blue
                    Case CDatoFactura.ETipoIntroduccion.OCR
                        Me.cntrl.Font = New Font("Verdana", 9, FontStyle.Bold)
                        Me.cntrl.ForeColor = Color.DarkGreen
                    Case CDatoFactura.ETipoIntroduccion.Automatico
                        Me.cntrl.Font = New Font("Verdana", 9, FontStyle.Bold)
                        Me.cntrl.ForeColor = Color.DarkGray
                End Select
            End If
            ' Only period rows have this combo. They reselect month and year from the "mes,anyo"
            ' text just written, while NoCambiar is still set.
            If Not Me.cmbMesesPeriodo Is Nothing Then
                ReescribirMesesPeriodo()
            End If
            ' Exceptions from the centre matching below are discarded, and the outer Finally still
            ' clears NoCambiar.
            Try
                ' A CCentro value is selected directly. Text other than the "No Asignado"
                ' placeholder is matched against the account's centres: the template's account in
                ' zone mode, the invoice's account in datum mode.
                If ncontrol.Tipo.idTipoDato = CDatoFactura.ETipoDato.Centro_Administrativo Then
                    If (TypeOf (ncontrol.Valor) Is CCuentaExplotacion.CCentro) Then
                        Me.CajaCombinada.SelectedIndex = -1
                        Me.CajaCombinada.SelectedItem = ncontrol.Valor
                    ElseIf TypeOf (ncontrol.Valor) Is String Then
                        If Not ncontrol.Valor = "No Asignado" Then
                            Dim cc As CCuentaExplotacion

                            If m_TipoCaja = ETipoCaja.CajaZona Then
                                cc = Me.ZonaRef.Plantilla.CuentaExplotacion
                            Else
                                cc = Me.DatoRef.ColDatos.Factura.CuentaExplotacion
                            End If
                            If Not cc Is Nothing Then
                                If Not cc.Centros Is Nothing Then
                                    Dim c_err As Integer = 0
                                    For Each c As CCuentaExplotacion.CCentro In cc.Centros
                                        ' A centre matches when the trimmed upper-case text equals
                                        ' its code, or when the text with spaces removed contains
                                        ' the name with spaces removed; for example "Centro Norte
                                        ' S.L." contains the name "centro norte" as "CENTRONORTE".
                                        If texto.Trim.ToUpper = c.Codigo.Trim.ToUpper OrElse texto.Trim.ToUpper.Replace(" ", "").Contains(c.NombreCentro.Trim.ToUpper.Replace(" ", "")) Then
                                            Me.CajaCombinada.SelectedItem = c
                                            Me.CajaCombinada.Text = c.NombreCentro
                                            ' The first match is stored back: the centre itself
                                            ' for a datum, or an Item pairing the read text with
                                            ' the centre for a zone. The store runs while
                                            ' NoCambiar is set, so DatoRef's change event does not
                                            ' call this method again.
                                            If Me.TipoCaja = ETipoCaja.CajaDato Then
                                                Me.DatoRef.cambiarValor(c)
                                            Else
                                                Me.ZonaRef.CambiarValor(New Item(texto.ToString, c))
                                            End If
                                            Exit For
                                        Else
                                            ' When neither code nor name matches, a known synonym
                                            ' of the centre also selects it.
                                            If c.ContieneSinonimo(texto.Trim.ToUpper.Replace(" ", "")) Then
                                                Me.CajaCombinada.SelectedIndex = -1
                                                Me.CajaCombinada.SelectedItem = c
                                                If Me.TipoCaja = ETipoCaja.CajaDato Then
                                                    Me.DatoRef.cambiarValor(c)
                                                Else
                                                    Me.ZonaRef.CambiarValor(New Item(texto.ToString, c))
                                                End If
                                                Exit For
                                            Else
                                                c_err += 1
                                            End If
                                        End If
                                    Next
                                    ' c_err counts the centres that neither matched nor held the
                                    ' text as a synonym. It reaches the array length only when the
                                    ' loop ends without a match, for example 3 of 3, and then the
                                    ' text is shown as typed with nothing selected.
                                    If c_err = cc.Centros.Length Then
                                        'si no es un sinónimo conocido parece ser uno nuevo, las nuevas versiones excluyen esta opcion
                                        Me.CajaCombinada.SelectedIndex = -1
                                        Me.CajaCombinada.Text = texto
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Catch
            End Try
        Finally
            Me.NoCambiar = False
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the label with the VAT rate valid on the given date. DatoRef_HaCambiadoFecha calls
    ''' it, and it leaves the label unchanged when the datum has no VAT type.
    ''' </summary>
    Friend Sub CambiarLabelIVA(ByVal Fecha As DateTime)
        Dim valor As CDatoFactura
        If Me.m_TipoCaja = ETipoCaja.CajaZona Then
            valor = Me.ZonaRef.Dato
        Else
            valor = Me.DatoRef
        End If
        If Not valor.TipoIva Is Nothing Then
            Me.lbZona.Text = valor.Tipo.Texto & " (" & valor.TipoIva.Valor(Fecha) & "%)"
        End If
    End Sub

    ''' <summary>
    ''' Leaving the text box ends any zoom marquee, then rewrites the box from the stored value
    ''' rather than from the typed text, so the display always shows the datum's normalised form.
    ''' </summary>
    Private Sub CajaTexto_LostFocus(sender As Object, e As System.EventArgs) Handles CajaTexto.LostFocus
        Try
            If MarquesinaZoom = True Then
                MarquesinaZoom = False
                terminarMarquesinazoom()
            End If
            Me.NoCambiar = True
            Dim valor As CDatoFactura
            Dim texto As String
            If m_TipoCaja = ETipoCaja.CajaZona Then
                valor = Me.ZonaRef.Dato
            Else
                valor = Me.DatoRef
            End If
            If (valor.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda OrElse valor.Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje) AndAlso
                TypeOf (valor.Valor) Is Double Then
                texto = VB6.Format(Math.Round(valor.Valor, 2), "######0.00")
            ElseIf (valor.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda OrElse valor.Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje) AndAlso
                valor.Valor Is Nothing Then
                ' An empty currency or percentage datum is given 0.0, so the box then shows
                ' "0.00€" or "0.00%".
                valor.cambiarValor(0.0)
                texto = VB6.Format(Math.Round(valor.Valor, 2), "######0.00")
            ElseIf TypeOf valor.Valor Is CProveedor.CCodigoCuentaCliente Then
                texto = VB6.Format(Decimal.Parse(valor.Valor.cuenta), "0000-0000-00-0000000000")
            Else
                texto = valor.Valor
            End If
            ' The Total type gets the euro sign even when its value type is not Moneda.
            If valor.Tipo.idTipoDato = CDatoFactura.ETipoDato.Total OrElse valor.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda Then
                texto &= "€"
            ElseIf valor.Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje Then
                texto &= "%"
            End If
            ' Rewritten only when it differs. NoCambiar is set at this point, so TextChanged does
            ' not store the text again.
            If Not Me.CajaTexto.Text = texto Then
                Me.CajaTexto.Text = texto
            End If
        Finally
            NoCambiar = False
        End Try
    End Sub

    ''' <summary>
    ''' Leaving the date picker only ends the zoom marquee; its value was already stored by
    ''' dtpCajaFecha_ValueChanged.
    ''' </summary>
    Private Sub dtpCajaFecha_LostFocus(sender As Object, e As EventArgs) Handles dtpCajaFecha.LostFocus
        Try
            If MarquesinaZoom = True Then
                terminarMarquesinazoom()
            End If
        Finally
            NoCambiar = False
        End Try
    End Sub

    ''' <summary>
    ''' Any user edit is shown bold black, the same style cambiarTexto uses for Manual entries.
    ''' </summary>
    Private Sub CajaTexto_TextChanged(sender As Object, e As EventArgs) Handles CajaTexto.TextChanged
        ' In zone mode the raw text goes to CambiarValor. In datum mode it is stored as Manual
        ' with NoCambiar raised, so HaCambiadoValor does not run cambiarTexto and reformat the box
        ' while the user is still typing.
        If Not Me.NoCambiar Then
            Me.cntrl.Font = New Font("Verdana", 9, FontStyle.Bold)
            Me.cntrl.ForeColor = Color.Black
            If Me.TipoCaja = ETipoCaja.CajaZona Then
                Me.ZonaRef.CambiarValor(Me.cntrl.Text)
            Else
                Me.NoCambiar = True
                Try
                    Me.DatoRef.cambiarValor(Me.cntrl.Text, CDatoFactura.ETipoIntroduccion.Manual)
                Finally
                    Me.NoCambiar = False
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles both the month combo and the year spinner. A list with fewer than 12 items holds
    ''' quarters, so index i maps to first month i*3+1; for example "Jul-Sep" at index 2 gives 7,
    ''' and with no selection the index -1 gives -2 for quarters or 0 for months.
    ''' </summary>
    Private Sub cmbMesesPeriodo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbMesesPeriodo.SelectedIndexChanged, ndAgnoPeriodo.ValueChanged
        If Not Me.NoCambiar Then
            Me.cntrl.Font = New Font("Verdana", 9, FontStyle.Bold)
            Me.cntrl.ForeColor = Color.Black
            Me.cmbMesesPeriodo.Font = New Font("Verdana", 9, FontStyle.Bold)
            Me.cmbMesesPeriodo.ForeColor = Color.Black
            Me.ndAgnoPeriodo.Font = New Font("Verdana", 9, FontStyle.Bold)
            Me.ndAgnoPeriodo.ForeColor = Color.Black
            Dim mes As Integer
            Dim anyo As Integer = Me.ndAgnoPeriodo.Value
            If (Me.cmbMesesPeriodo.Items.Count < 12) Then
                mes = (Me.cmbMesesPeriodo.SelectedIndex * 3) + 1
            Else
                mes = (Me.cmbMesesPeriodo.SelectedIndex) + 1
            End If
            ' The period is stored as "mes,anyo", the same form ReescribirMesesPeriodo parses
            ' back.
            If Me.TipoCaja = ETipoCaja.CajaZona Then
                Me.ZonaRef.CambiarValor(mes & "," & anyo)
            Else
                Me.DatoRef.cambiarValor(mes & "," & anyo)
            End If
        End If
    End Sub

    ''' <summary>
    ''' When focus leaves, a CCC combo stores its text unless a selection has just stored the
    ''' account object's Cuenta, which is what bYaCambiado records. A centre combo always stores its
    ''' text; errors are logged.
    ''' </summary>
    Private Sub CajaCombinada_LostFocus(sender As Object, e As EventArgs) Handles CajaCombinada.LostFocus
        If Not Me.NoCambiar Then
            Try
                Dim ncontrol As CDatoFactura
                If Me.m_TipoCaja = ETipoCaja.CajaZona Then
                    ncontrol = Me.ZonaRef.Dato
                Else
                    ncontrol = Me.DatoRef
                End If
                If ncontrol.Tipo.idTipoDato = CDatoFactura.ETipoDato.CCC Then
                    If Not Me.bYaCambiado Then
                        Try
                            Me.NoCambiar = True
                            If Me.m_TipoCaja = ETipoCaja.CajaZona Then
                                Me.ZonaRef.CambiarValor(Me.CajaCombinada.Text)
                            Else
                                Me.DatoRef.cambiarValor(Me.CajaCombinada.Text)
                            End If
                        Finally
                            Me.NoCambiar = False
                        End Try
                    Else
                        Me.bYaCambiado = False
                    End If
                End If
                If ncontrol.Tipo.idTipoDato = CDatoFactura.ETipoDato.Centro_Administrativo Then
                    Try
                        Me.NoCambiar = True
                        If m_TipoCaja = ETipoCaja.CajaZona Then
                            Me.ZonaRef.CambiarValor(Me.CajaCombinada.Text)
                        Else
                            Me.DatoRef.cambiarValor(Me.CajaCombinada.Text)
                        End If
                    Finally
                        Me.NoCambiar = False
                    End Try
                End If
            Catch err As Exception
                Log(err)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Responds to a combo selection. For a centre whose current value is text, it offers to add
    ''' that text as a synonym of the chosen centre; choosing nothing or "No Asignado" stores the
    ''' selection as a manual edit. For a CCC it stores the chosen account's Cuenta.
    ''' </summary>
    Private Sub CajaCombinada_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CajaCombinada.SelectedIndexChanged
        If Not Me.NoCambiar Then
            Dim ncontrol As CDatoFactura
            Dim Cuenta As CCuentaExplotacion
            If Me.m_TipoCaja = ETipoCaja.CajaZona Then
                ncontrol = Me.ZonaRef.Dato
                Cuenta = Me.ZonaRef.Plantilla.CuentaExplotacion
            Else
                ncontrol = Me.DatoRef
                ' When the datum has no invoice, Cuenta stays Nothing and the synonym step is
                ' skipped.
                If Not Me.DatoRef.ColDatos.Factura Is Nothing Then Cuenta = Me.DatoRef.ColDatos.Factura.CuentaExplotacion
            End If
            Try
                ' Runs only when the current value is a real text; an empty value or the
                ' placeholder does nothing here.
                If ncontrol.Tipo.idTipoDato = CDatoFactura.ETipoDato.Centro_Administrativo AndAlso Not ncontrol.Valor Is Nothing AndAlso Not String.IsNullOrEmpty(ncontrol.Valor.ToString.Trim()) AndAlso
                    Not ncontrol.Valor.ToString = "No Asignado" Then
                    If Not Me.CajaCombinada.SelectedItem Is Nothing AndAlso Not Me.CajaCombinada.SelectedItem.ToString = "No Asignado" Then
                        If Not Cuenta Is Nothing Then
                            If Not Cuenta.Centros Is Nothing Then
                                Dim texto As String
                                ' An Item value carries the originally read text in Texto, and
                                ' that text is the synonym candidate.
                                If TypeOf ncontrol.Valor Is Item Then
                                    texto = DirectCast(ncontrol.Valor, Item).Texto
                                Else
                                    texto = ncontrol.Valor
                                End If
                                Dim bExisteCentro As Boolean = False
                                ' A text equal to an existing centre name needs no synonym.
                                For Each centro As CCuentaExplotacion.CCentro In Cuenta.Centros
                                    If centro.NombreCentro = texto Then
                                        bExisteCentro = True
                                        Exit For
                                    End If
                                Next
                                If bExisteCentro = False Then
                                    ' The question defaults to No (Button2), so pressing Enter
                                    ' adds nothing.
                                    Dim resp As DialogResult = MessageBox.Show("Desea añadir: " & texto & vbCrLf & vbCrLf &
                                                                            "como sinónimo del centro: " & Me.CajaCombinada.Text, "DigiFactIn Centros Administrativos",
                                                                            MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                                    If resp = Windows.Forms.DialogResult.Yes Then
                                        For Each centro As CCuentaExplotacion.CCentro In Cuenta.Centros
                                            ' A synonym may belong to only one centre of an
                                            ' account. If another centre already holds it, the
                                            ' user is told, the combo text reverts to that
                                            ' centre's name and the method returns without
                                            ' changing the value.
                                            If centro.ContieneSinonimo(texto) Then
                                                If Not centro.NombreCentro = Me.CajaCombinada.Text Then
                                                    MessageBox.Show("La lectura por OCR da un sinónimo del Centro: " & centro.NombreCentro & vbCrLf & vbCrLf &
                                                                    "En una misma Cuenta de Explotación no puede" & vbCrLf &
                                                                    "haber dos Centros Administrativos" & vbCrLf &
                                                                    "con el mismo sínonimo de centro." & vbCrLf & vbCrLf &
                                                                    "Si desea realmente modificar este sínonimo, " & vbCrLf &
                                                                    "puede eliminar el sinónimo del centro desde" & vbCrLf &
                                                                    """Editar Datos Empresa"" en configuración", "DigiFactIn Sinónimos de Centros Administrativo", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                                                    Me.CajaCombinada.Text = centro.NombreCentro
                                                End If
                                                Return
                                            End If
                                        Next
                                        ' Only a real centre can take the synonym; the placeholder
                                        ' string fails this test.
                                        If TypeOf Me.CajaCombinada.SelectedItem Is CCuentaExplotacion.CCentro Then
                                            CType(Me.CajaCombinada.SelectedItem, CCuentaExplotacion.CCentro).AddSinonimo(texto)
                                            If Me.TipoCaja = ETipoCaja.CajaZona Then
                                                Me.ZonaRef.CambiarValor(New Item(texto, CType(Me.CajaCombinada.SelectedItem, CCuentaExplotacion.CCentro)))
                                            Else
                                                Me.DatoRef.cambiarValor(New Item(texto, CType(Me.CajaCombinada.SelectedItem, CCuentaExplotacion.CCentro)))
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' Reached when the selection is empty or "No Asignado" while the value is
                        ' real text: the row is styled as manual and the selection is stored as it
                        ' is.
                        Me.cntrl.Font = New Font("Verdana", 9, FontStyle.Bold)
                        Me.cntrl.ForeColor = Color.Black
                        If m_TipoCaja = ETipoCaja.CajaZona Then
                            Me.ZonaRef.CambiarValor(Me.CajaCombinada.SelectedItem)
                        Else
                            Me.DatoRef.cambiarValor(Me.CajaCombinada.SelectedItem)
                        End If
                    End If
                End If
            Catch
            End Try
            ' Exceptions in this CCC step are discarded, as are those in the centre step above.
            Try
                If ncontrol.Tipo.idTipoDato = CDatoFactura.ETipoDato.CCC Then
                    If TypeOf (Me.CajaCombinada.SelectedItem) Is CProveedor.CCodigoCuentaCliente Then
                        Try
                            Me.NoCambiar = True
                            If Me.m_TipoCaja = ETipoCaja.CajaZona Then
                                Me.ZonaRef.CambiarValor(CType(Me.CajaCombinada.SelectedItem, CProveedor.CCodigoCuentaCliente).Cuenta)
                            Else
                                Me.DatoRef.cambiarValor(CType(Me.CajaCombinada.SelectedItem, CProveedor.CCodigoCuentaCliente).Cuenta)
                            End If
                        Finally
                            ' Set in Finally so the following LostFocus does not overwrite the
                            ' stored account with the combo's display text.
                            Me.bYaCambiado = True
                            Me.NoCambiar = False
                        End Try
                    End If
                End If
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Lets the user give this zone a different data type. The dialog returns either an Item with
    ''' the CTipoDato at Valor(0) and the CTipoIva at Valor(1), or a bare CTipoDato with no VAT
    ''' type.
    ''' </summary>
    Private Sub tsmnCambiarZona_Click(sender As Object, e As EventArgs) Handles tsmnCambiarZona.Click
        Dim f As New FrmSelecZonas
        If f.ShowDialog() <> Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If
        Dim zona As CDatoFactura
        Dim iva As CTipoIva
        Dim tipo As CTipoDato
        If TypeOf (f.TipoDatoSeleccionado) Is Item Then
            iva = DirectCast(DirectCast(f.TipoDatoSeleccionado, Item).Valor(1), CTipoIva)
            tipo = DirectCast(DirectCast(f.TipoDatoSeleccionado, Item).Valor(0), CTipoDato)
        Else
            tipo = f.TipoDatoSeleccionado
        End If

        ' Looks for a datum of the target type and VAT type already in the template.
        zona = Me.ZonaRef.Plantilla.ColDatos.Item(tipo, iva)
        Dim bCalculadasEliminadas As Boolean
        ' For Numero, Fecha, NumeroRegistroIVA, PeriodoLiquidacion and LineasDetalle with no
        ' existing target, the zone is not retyped. It becomes manual, a new OCR zone of the
        ' chosen type is added at the same OCR order and page, and the old zone is detached by
        ' setting its order and page to -1.
        If zona Is Nothing AndAlso (Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Numero OrElse Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Fecha OrElse
                                    Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.NumeroRegistroIVA OrElse Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion OrElse
                                    Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.LineasDetalle) Then
            Me.ZonaRef.CambiarTipo(CZona.ETipoZona.ZonaManual)
            ' Adding a Conceptos zone marks the template as not finished.
            If tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
                Me.ZonaRef.Plantilla.Terminada = False
            End If
            Me.ZonaRef.Plantilla.AddZona(CZona.ETipoZona.ZonaOCR, tipo, iva, Me.ZonaRef.OrdOCR, Me.ZonaRef.Pagina)
            Me.ZonaRef.m_ordOcr = -1
            Me.ZonaRef.m_Pagina = -1
        Else
            Try
                ' When either side is a calculated zone, all calculated zones are removed before
                ' the change and rebuilt afterwards, but only if the removal reported success.
                If (Not Me.ZonaRef.Dato.DatoReferencia Is Nothing AndAlso Me.ZonaRef.Dato.DatoReferencia.ZonaRef.Tipo = CZona.ETipoZona.ZonaCalculada) OrElse
                    (Not zona Is Nothing AndAlso zona.ZonaRef.Tipo = CZona.ETipoZona.ZonaCalculada) Then
                    bCalculadasEliminadas = ZonaRef.Plantilla.EliminarZonasXTipo(CZona.ETipoZona.ZonaCalculada)
                End If

                ZonaRef.cambiarDatoZona(f.TipoDatoSeleccionado)
                If bCalculadasEliminadas Then
                    ZonaRef.Plantilla.AddTodasZonasCalculadas()
                End If
            Catch oE As Exception
                Log(oE.ToString)
                Advertencia("No se ha podido llevar a cabo esta operación")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sets which menu items are visible, then opens the menu so that its right edge lines up with
    ''' the button's right edge and its top sits 2 pixels above the button's bottom.
    ''' </summary>
    Private Sub edZona_Click(sender As Object, e As EventArgs) Handles edZona.Click
        If Me.m_TipoCaja = ETipoCaja.CajaZona Then
            ' Zone rows: calculated zones can only be recalculated, manual zones can be deleted or
            ' retyped, OCR zones can also be re-read, and automatic zones can only be deleted.
            Select Case Me.ZonaRef.Tipo
                Case CZona.ETipoZona.ZonaCalculada
                    Me.tsmnBorrar.Visible = False
                    Me.tsmnCambiarZona.Visible = False
                    Me.tsmnReLeerCampo.Visible = False
                    Me.tsmnCalcular.Visible = True
                Case CZona.ETipoZona.ZonaManual
                    Me.tsmnBorrar.Visible = True
                    Me.tsmnCambiarZona.Visible = True
                    Me.tsmnReLeerCampo.Visible = False
                    ' Period, VAT register number and detail lines keep a fixed manual zone, so
                    ' delete and retype are hidden for them.
                    If Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.NumeroRegistroIVA OrElse Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion OrElse
                        Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.LineasDetalle Then
                        Me.tsmnBorrar.Visible = False
                        Me.tsmnCambiarZona.Visible = False
                    ElseIf Me.ZonaRef.Dato.Tipo.tipoComprobacion <> CTipoDato.ETipoComprobacion.NoInterfiere OrElse Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Total Then
                        Me.tsmnCalcular.Visible = True
                    End If
                Case CZona.ETipoZona.ZonaOCR
                    Me.tsmnBorrar.Visible = True
                    Me.tsmnCambiarZona.Visible = True
                    Me.tsmnReLeerCampo.Visible = True
                Case CZona.ETipoZona.ZonaAutomatica
                    Me.tsmnBorrar.Visible = True
            End Select
            ' Types that take part in checks, and Total, get recalculation in any zone type except
            ' automatic.
            If (Me.ZonaRef.Dato.Tipo.tipoComprobacion <> CTipoDato.ETipoComprobacion.NoInterfiere AndAlso Not Me.ZonaRef.Tipo = CZona.ETipoZona.ZonaAutomatica) OrElse Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Total Then
                Me.tsmnCalcular.Visible = True
            End If
            ' String types other than the period can open the enlarged editor.
            If Me.ZonaRef.Dato.Tipo.tipoValor = CTipoDato.ETipoValor.Cadena AndAlso Not Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion Then
                Me.tsmnAmpliarZona.Visible = True
            End If
        Else

            ' Datum rows: an unsigned invoice, or none, allows deletion; a signed one only offers
            ' the enlarged editor, which EditarDato then opens read-only.
            If Me.DatoRef.ColDatos.Factura Is Nothing OrElse Not Me.DatoRef.ColDatos.Factura.bFacturaFirmada Then
                Me.tsmnBorrar.Visible = True
            Else
                Me.tsmnAmpliarZona.Visible = True
            End If
            If Me.DatoRef.Tipo.idTipoDato = CDatoFactura.ETipoDato.NumeroRegistroIVA OrElse Me.DatoRef.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion OrElse
                Me.DatoRef.Tipo.idTipoDato = CDatoFactura.ETipoDato.LineasDetalle Then
                Me.tsmnBorrar.Visible = False
                Me.tsmnCambiarZona.Visible = False
            ElseIf Me.DatoRef.Tipo.tipoComprobacion <> CTipoDato.ETipoComprobacion.NoInterfiere OrElse Me.DatoRef.Tipo.idTipoDato = CDatoFactura.ETipoDato.Total Then
                ' Recalculation is offered only while the invoice is unsigned.
                If Me.DatoRef.ColDatos.Factura Is Nothing OrElse Not Me.DatoRef.ColDatos.Factura.bFacturaFirmada Then
                    Me.tsmnCalcular.Visible = True
                End If
            End If
            If Me.DatoRef.Tipo.tipoValor = CTipoDato.ETipoValor.Cadena AndAlso Not Me.DatoRef.Tipo.idTipoDato = CDatoFactura.ETipoDato.PeriodoLiquidacion Then
                Me.tsmnAmpliarZona.Visible = True
            End If
        End If
        Me.cnMenuZona.Show(Me, Me.edZona.Left + Me.edZona.Width - Me.cnMenuZona.Width, Me.edZona.Top + Me.edZona.Height - 2)
    End Sub

    ''' <summary>
    ''' Re-reads this OCR zone. It moves the viewer to the zone's page and records the zone in
    ''' ZonaReleerCampo, then either rereads all concepts or obtains a new text for the zone; it
    ''' then simulates a completed OCR and raises the completion event so the usual OCR-completed
    ''' path picks up the result.
    ''' </summary>
    Private Sub tsmnReLeerCampo_Click(sender As Object, e As EventArgs) Handles tsmnReLeerCampo.Click
        Try
            Me.ZonaRef.Plantilla.CtrlEdImg.IrA(Me.ZonaRef.Pagina, True)
            Me.ZonaRef.Plantilla.ZonaReleerCampo = Me.ZonaRef
            If Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos Then
                Try
                    Me.ZonaRef.Plantilla.ReleerConceptos()
                    Me.ZonaRef.Plantilla.SimularOCRCompleto(0)
                    Me.ZonaRef.Plantilla.CtrlEdImg.LanzarEventoOCRCompletado()
                Catch oE As Exception
                    Log(oE)
                End Try
            Else
                ' Selects this zone's OCR mark; the bitmaps and zone index used below are taken
                ' from the selected zone at index 0.
                Me.ZonaRef.Plantilla.CtrlEdImg.SeleccionarMarcaOCR(Me.ZonaRef.OrdOCR)
                Try
                    Dim oResultado As New TorneTra.ResultadoOcr
                    ' Cognitive OCR tries three sources in turn: the text for this zone in the
                    ' full-page JSON result, then ProcesarOcrBMP of usezalvaLin on the zone
                    ' bitmap, then StarOCRReleerCampo. Each fallback runs when the text is empty,
                    ' or for Fecha when IsDate rejects it.
                    If CUserFact.opcUsarOCRCognitivo Then
                        If Not IsNothing(Me.ZonaRef.Plantilla.CtrlEdImg.ResultJsonOCRCompleto) AndAlso Me.ZonaRef.Plantilla.CtrlEdImg.ResultJsonOCRCompleto.Count > 0 Then
                            oResultado.Texto = Me.ZonaRef.Plantilla.CtrlEdImg.CurrentResultQueryJsonOcrCompleto.LeerTextoZona(Me.ZonaRef.Plantilla.CtrlEdImg.EditImageWpf.GetZonaSelectedIndex(0))
                        End If
                        If String.IsNullOrEmpty(oResultado.Texto) OrElse (Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Fecha AndAlso Not IsDate(oResultado.Texto)) Then
                            Dim ocrCognitivo As New usezalvaLin
                            oResultado.Texto = ocrCognitivo.ProcesarOcrBMP(Me.ZonaRef.Plantilla.CtrlEdImg.EditImageWpf.GetBitmapZonaSelectedIndex(0))
                            If String.IsNullOrEmpty(oResultado.Texto) OrElse (Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Fecha AndAlso Not IsDate(oResultado.Texto)) Then
                                oResultado = Me.ZonaRef.Plantilla.StarOCRReleerCampo(Me.ZonaRef.Plantilla.CtrlEdImg.EditImageWpf.GetBitmapZonaSelectedIndex(0), Me.ZonaRef.OrdOCR)
                            End If
                        End If
                    Else
                        oResultado = Me.ZonaRef.Plantilla.StarOCRReleerCampo(Me.ZonaRef.Plantilla.CtrlEdImg.EditImageWpf.GetBitmapZonaSelectedIndex(0), Me.ZonaRef.OrdOCR)
                    End If
                    ' The template reads the new text from ZonaReleerCampoOCR during the simulated
                    ' completion, so it must be set before SimularOCRCompleto.
                    Me.ZonaRef.Plantilla.ZonaReleerCampoOCR = oResultado
                    Me.ZonaRef.Plantilla.SimularOCRCompleto(0)
                    Me.ZonaRef.Plantilla.CtrlEdImg.LanzarEventoOCRCompletado()
                Catch oE As Exception
                    Log(oE)
                End Try
            End If
        Catch ex As Exception
            Log(ex)
        Finally
            ' Runs whatever happened above: the cursor is released and automatic text copy is
            ' switched back on.
            Me.ZonaRef.Plantilla.CtrlEdImg.LiberarCursor()
            Me.ZonaRef.Plantilla.CtrlEdImg.AutomaticoCopiaTexto = True
        End Try
    End Sub

    ''' <summary>
    ''' It does nothing while the zoom marquee is active.
    ''' </summary>
    Private Sub cntrl_GotFocus(sender As Object, e As EventArgs) Handles CajaCombinada.GotFocus, dtpCajaFecha.GotFocus,
        cmbMesesPeriodo.GotFocus, ndAgnoPeriodo.GotFocus, cntrl.GotFocus
        If MarquesinaZoom = True Then
            Exit Sub
        End If
        ' Only zone rows move the image viewer; datum rows do nothing on focus.
        If Me.TipoCaja = ETipoCaja.CajaZona Then
            If Me.ZonaRef.Tipo = CZona.ETipoZona.ZonaOCR Then
                Try
                    Dim topcontrol As Point
                    topcontrol = New Point
                    ' The hint is placed at the parent's left screen edge, at the mouse's current
                    ' height.
                    topcontrol.X = Me.Parent.AccessibilityObject.Bounds.Left
                    topcontrol.Y = System.Windows.Forms.Control.MousePosition.Y
                    ' A zone whose page is beyond the document's page count shows the not-found
                    ' hint instead of navigating.
                    If Me.ZonaRef.Plantilla.CtrlEdImg.TotalPaginas < Me.ZonaRef.Pagina Then
                        Me.ZonaRef.Plantilla.CtrlEdImg.AcercarImagenAviso(My.Resources.ErrorZonaNoEncontrada, topcontrol)
                    Else
                        Me.ZonaRef.Plantilla.CtrlEdImg.IrA(Me.ZonaRef.Pagina, True)
                        Me.ZonaRef.Plantilla.CtrlEdImg.AcercarMarcaOCR(Me.ZonaRef.OrdOCR, topcontrol)
                        Me.ZonaRef.Plantilla.CtrlEdImg.CursortoSeleccion()
                    End If
                Catch oE As Exception
                    Log(oE)
                End Try
            Else
                If Not Me.ZonaRef.Dato Is Nothing Then
                    ' Zones without an OCR mark go to page 1 of a single-page document. Otherwise
                    ' they use CUserFact.PaginaTotal when it is positive, or the current page.
                    Dim Numpagina As Integer = 1
                    If Me.ZonaRef.Plantilla.CtrlEdImg.TotalPaginas > 1 Then
                        If Not IsNothing(CUserFact.PaginaTotal) AndAlso CUserFact.PaginaTotal > 0 Then
                            Numpagina = CUserFact.PaginaTotal
                        Else
                            Numpagina = Me.ZonaRef.Plantilla.CtrlEdImg.PaginaActual
                        End If
                    End If
                    Me.ZonaRef.Plantilla.CtrlEdImg.IrA(Numpagina, True)
                    If Not Me.ZonaRef.Dato.Tipo Is Nothing Then
                        ' Types that take part in checks, and Total, scroll to the middle of the
                        ' image; other types scroll to the top.
                        If Me.ZonaRef.Dato.Tipo.tipoComprobacion <> CTipoDato.ETipoComprobacion.NoInterfiere OrElse
                            Me.ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Total Then
                            Me.ZonaRef.Plantilla.CtrlEdImg.ScrollMitadImagen()
                        Else
                            Me.ZonaRef.Plantilla.CtrlEdImg.ScrollInicioImagen()
                        End If
                        Me.ZonaRef.Plantilla.CtrlEdImg.CursortoSeleccion()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes after confirmation, with No as the default answer. OrElse means only one question is
    ''' shown: the automatic-zone text, warning that the other automatic zones also go, or the plain
    ''' one.
    ''' </summary>
    Private Sub tsmnBorrar_Click(sender As Object, e As EventArgs) Handles tsmnBorrar.Click
        If Me.TipoCaja = ETipoCaja.CajaZona Then
            If Me.ZonaRef.Tipo = CZona.ETipoZona.ZonaAutomatica AndAlso MessageBox.Show("Esta seguro de eliminar la Zona: """ & Me.ZonaRef.Dato.Tipo.TextoExtendido & """" & vbCrLf & vbCrLf &
                         "También eliminará el resto de zonas generadas automáticamente" & vbCrLf & vbCrLf &
                         "Recuerde que esta acción no se puede deshacer", "DigiFactIn", MessageBoxButtons.YesNo,
                         MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes OrElse
                         (Me.ZonaRef.Tipo <> CZona.ETipoZona.ZonaAutomatica AndAlso
                         MessageBox.Show("Esta seguro de eliminar la Zona: """ & Me.ZonaRef.Dato.Tipo.TextoExtendido & """" & vbCrLf & vbCrLf &
                                         "Recuerde que esta acción no se puede deshacer", "DigiFactIn", MessageBoxButtons.YesNo,
                                         MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes) Then
                Me.ZonaRef.Plantilla.EliminarZona(Me.ZonaRef, True)
            End If
        Else
            If MessageBox.Show("Esta seguro de eliminar el dato: """ & Me.DatoRef.Tipo.TextoExtendido & """" & vbCrLf & vbCrLf &
                         "Recuerde que esta acción no se puede deshacer", "DigiFactIn", MessageBoxButtons.YesNo,
                         MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                ' The datum named by refDato is looked up before the removal and is removed with
                ' it when it exists.
                Dim dato As CDatoFactura = Me.DatoRef.ColDatos.Item(Me.DatoRef.refDato)
                Me.DatoRef.ColDatos.Remove(Me.DatoRef)
                If Not dato Is Nothing Then
                    Me.DatoRef.ColDatos.Remove(dato)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the period combo with four quarters when the account's tax period is quarterly, and
    ''' with twelve months otherwise, including when there is no account. Other methods tell the two
    ''' lists apart by an item count below 12.
    ''' </summary>
    Friend Sub recargarMesesPeriodo()
        Dim cc As CCuentaExplotacion
        Try
            Me.cmbMesesPeriodo.Items.Clear()
            If Me.m_TipoCaja = ETipoCaja.CajaZona Then
                cc = Me.ZonaRef.Plantilla.CuentaExplotacion
            Else
                If Not Me.DatoRef.ColDatos.Factura Is Nothing Then
                    cc = Me.DatoRef.ColDatos.Factura.CuentaExplotacion
                End If
            End If
            If Not cc Is Nothing AndAlso cc.PeriodoTributario = CCuentaExplotacion.EPeriodoTributario.Trismestral Then
                Me.cmbMesesPeriodo.Items.Add("Ene-Mar")
                Me.cmbMesesPeriodo.Items.Add("Abr-Jun")
                Me.cmbMesesPeriodo.Items.Add("Jul-Sep")
                Me.cmbMesesPeriodo.Items.Add("Oct-Dic")
            Else
                Me.cmbMesesPeriodo.Items.Add("Enero")
                Me.cmbMesesPeriodo.Items.Add("Febrero")
                Me.cmbMesesPeriodo.Items.Add("Marzo")
                Me.cmbMesesPeriodo.Items.Add("Abril")
                Me.cmbMesesPeriodo.Items.Add("Mayo")
                Me.cmbMesesPeriodo.Items.Add("Junio")
                Me.cmbMesesPeriodo.Items.Add("Julio")
                Me.cmbMesesPeriodo.Items.Add("Agosto")
                Me.cmbMesesPeriodo.Items.Add("Septiembre")
                Me.cmbMesesPeriodo.Items.Add("Octubre")
                Me.cmbMesesPeriodo.Items.Add("Noviembre")
                Me.cmbMesesPeriodo.Items.Add("Diciembre")
            End If
            ' Reselects month and year from the current text after the list is rebuilt.
            ReescribirMesesPeriodo()
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Parses cntrl.Text as "mes,anyo" and selects the matching combo entry and year, copying the
    ''' row's font and colour onto both parts. Text without a comma is ignored, and parse errors are
    ''' logged.
    ''' </summary>
    Private Sub ReescribirMesesPeriodo()
        Try
            If String.IsNullOrEmpty(cntrl.Text) OrElse Not cntrl.Text.Contains(",") Then Return
            cmbMesesPeriodo.ForeColor = cntrl.ForeColor
            ndAgnoPeriodo.ForeColor = cntrl.ForeColor
            cmbMesesPeriodo.Font = cntrl.Font
            ndAgnoPeriodo.Font = cntrl.Font
            Dim mes As Integer = Integer.Parse(cntrl.Text.Split(","c)(0))
            Dim anyo As Integer = Integer.Parse(cntrl.Text.Split(","c)(1))

            ' Quarters use MesATrimestre to turn the month into an index; months use mes - 1, so
            ' "5,Y" selects Mayo at index 4.
            If (Me.cmbMesesPeriodo.Items.Count < 12) Then
                cmbMesesPeriodo.SelectedIndex = MesATrimestre(mes)
            Else
                cmbMesesPeriodo.SelectedIndex = mes - 1
            End If
            ' A year outside the spinner range leaves the spinner unchanged and appends a warning
            ' to CUserFact.MensajesError. When NoCambiar is False, setting SelectedIndex or Value
            ' here fires cmbMesesPeriodo_SelectedIndexChanged and stores the period again.
            If anyo < ndAgnoPeriodo.Minimum OrElse anyo > ndAgnoPeriodo.Maximum Then
                CUserFact.MensajesError &= "La Fecha de la factura no parece ser correcta, por favor revísela"
            Else
                ndAgnoPeriodo.Value = anyo
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lists "No Asignado" at index 0, followed by the account's centres. The placeholder string is
    ''' what cambiarTexto and CajaCombinada_SelectedIndexChanged compare against.
    ''' </summary>
    Friend Sub recargarCentrosAdm()
        Dim cc As CCuentaExplotacion
        Try
            If Me.m_TipoCaja = ETipoCaja.CajaZona Then
                cc = Me.ZonaRef.Plantilla.CuentaExplotacion
            Else
                If Not Me.DatoRef.ColDatos.Factura Is Nothing Then
                    cc = Me.DatoRef.ColDatos.Factura.CuentaExplotacion
                End If
            End If
            Me.CajaCombinada.Items.Clear()
            Me.CajaCombinada.Items.Add("No Asignado")
            If Not cc Is Nothing AndAlso Not cc.Centros Is Nothing Then
                For Each centro As CCuentaExplotacion.CCentro In cc.Centros
                    Me.CajaCombinada.Items.Add(centro)
                Next
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the provider's account objects, with no placeholder entry; the list is empty when
    ''' there is no provider or it has no accounts.
    ''' </summary>
    Friend Sub recargarCCC()
        Dim prov As CProveedor
        Try
            If Me.m_TipoCaja = ETipoCaja.CajaZona Then
                prov = Me.ZonaRef.Plantilla.Proveedor
            Else
                If Not Me.DatoRef.ColDatos.Factura Is Nothing Then
                    prov = Me.DatoRef.ColDatos.Factura.Proveedor
                End If
            End If
            Me.CajaCombinada.Items.Clear()
            If Not prov Is Nothing AndAlso Not prov.Cuentas Is Nothing Then
                For Each ccc As CProveedor.CCodigoCuentaCliente In prov.Cuentas
                    Me.CajaCombinada.Items.Add(ccc)
                Next
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fits the row to its new parent: width is the parent width less 12, or less 29 when the
    ''' parent shows a vertical scrollbar. For example, a 300-wide parent gives 288 or 271. The cast
    ''' expects the parent to be a UserControl.
    ''' </summary>
    Private Sub CCajaControlesDato_ParentChanged(sender As Object, e As EventArgs) Handles Me.ParentChanged
        If Not Me.Parent Is Nothing Then
            Dim anch As Integer = 12
            If CType(Me.Parent, UserControl).VerticalScroll.Visible Then
                anch += 17
            End If
            Me.Width = Me.Parent.Width - anch
            ' A Conceptos row stretches to the parent's bottom less 20, with the text box 35
            ' shorter than the row; it is left as it is when no room remains.
            If (Not ZonaRef Is Nothing AndAlso ZonaRef.Dato.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos) OrElse (Not DatoRef Is Nothing AndAlso DatoRef.Tipo.idTipoDato = CDatoFactura.ETipoDato.Conceptos) Then
                Dim h = Me.Parent.Height - (Me.Top + 20)
                If h > 0 Then
                    Me.Height = h
                    Me.cntrl.Height = Me.Height - 35
                    Me.edZona.Left = Me.lbZona.Left + Me.lbZona.Width
                End If
            End If
        End If
    End Sub

    Friend Sub cambiarTextoLabel(ByVal valor As String)
        Me.lbZona.Text = valor
    End Sub

    ''' <summary>
    ''' Stores the picker's short-date text, as a Manual entry in datum mode. The cntrl check is
    ''' needed because the constructors set Value before assigning cntrl.
    ''' </summary>
    Private Sub dtpCajaFecha_ValueChanged(sender As Object, e As EventArgs) Handles dtpCajaFecha.ValueChanged
        Try
            If Not Me.cntrl Is Nothing AndAlso Not Me.NoCambiar Then
                Me.cntrl.Font = New Font("Verdana", 9, FontStyle.Bold)
                Me.cntrl.ForeColor = Color.Black
                If Me.TipoCaja = ETipoCaja.CajaZona Then
                    Me.ZonaRef.CambiarValor(Me.cntrl.Text)
                Else
                    Me.DatoRef.cambiarValor(Me.cntrl.Text, CDatoFactura.ETipoIntroduccion.Manual)
                End If
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Recalculates the datum from the invoice Total (0 when there is no Total datum) and the
    ''' collection's sum for the same VAT type. bForzarCambios is on only during the calculation,
    ''' and errors are shown afterwards in every case.
    ''' </summary>
    Private Sub tsmnCalcular_Click(sender As Object, e As EventArgs) Handles tsmnCalcular.Click
        Try
            If TipoCaja = ETipoCaja.CajaZona Then
                Try
                    ZonaRef.Plantilla.ColDatos.bForzarCambios = True
                    Dim Total As Double
                    Dim DatoTotal As CDatoFactura = ZonaRef.Dato.ColDatos.Item(CDatoFactura.ETipoDato.Total)
                    If Not DatoTotal Is Nothing Then Total = DatoTotal.Valor
                    ' Only the zone branch marks the datum as calculated before computing it.
                    ZonaRef.Dato.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Calculo
                    ZonaRef.Dato.Calcular(Total, ZonaRef.Dato.ColDatos.DatoSumatorio(ZonaRef.Dato.TipoIva))
                Finally
                    ZonaRef.Plantilla.ColDatos.bForzarCambios = False
                End Try
            Else
                Try
                    DatoRef.ColDatos.bForzarCambios = True
                    Dim Total As Double
                    Dim DatoTotal As CDatoFactura = DatoRef.ColDatos.Item(CDatoFactura.ETipoDato.Total)
                    If Not DatoTotal Is Nothing Then Total = DatoTotal.Valor
                    DatoRef.Calcular(Total, DatoRef.ColDatos.DatoSumatorio(DatoRef.TipoIva))
                Finally
                    DatoRef.ColDatos.bForzarCambios = False
                End Try
            End If
        Finally
            MostrarErrores()
        End Try
    End Sub

    ''' <summary>
    ''' A date change on the datum refreshes the VAT rate shown in the label, unless the row is
    ''' writing its own value.
    ''' </summary>
    Private Sub DatoRef_HaCambiadoFecha(Fecha As Date) Handles DatoRef.HaCambiadoFecha
        If Not NoCambiar Then
            If Not DatoRef.TipoIva Is Nothing Then
                CambiarLabelIVA(Fecha)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows values that change outside this row; it is suppressed while this row is storing its
    ''' own edit.
    ''' </summary>
    Private Sub DatoRef_HaCambiadoValor(nuevoValor As CDatoFactura) Handles DatoRef.HaCambiadoValor
        If Not NoCambiar Then
            cambiarTexto()
        End If
    End Sub

    ''' <summary>
    ''' The enlarged editor runs on its own STA thread, as Windows Forms requires. IsBackground
    ''' means an open editor does not keep the process alive.
    ''' </summary>
    Private Sub tsmnAmpliarZona_Click(sender As Object, e As EventArgs) Handles tsmnAmpliarZona.Click
        Dim ContFrmAmpl As New Threading.Thread(New Threading.ThreadStart(AddressOf EditarDato))
        ContFrmAmpl.SetApartmentState(Threading.ApartmentState.STA)
        ContFrmAmpl.IsBackground = True
        ContFrmAmpl.Start()
    End Sub

    ''' <summary>
    ''' Runs on the editor thread. It derives a display text from the value, opens the detail-lines
    ''' editor or the text editor, and writes results back through ponerDato, which marshals to the
    ''' UI thread. A signed invoice opens the editor read-only and writes nothing back.
    ''' </summary>
    Private Sub EditarDato()
        Dim valor As CDatoFactura
        If Me.TipoCaja = ETipoCaja.CajaZona Then
            valor = Me.ZonaRef.Dato
        Else
            valor = Me.DatoRef
        End If
        Dim texto As String = ""
        Try
            If TypeOf (valor.Valor) Is CProveedor.CCodigoCuentaCliente Then
                texto = DirectCast(valor.Valor, CProveedor.CCodigoCuentaCliente).ToString
            ElseIf TypeOf (valor.Valor) Is CCuentaExplotacion.CCentro Then
                texto = CType(valor.Valor, CCuentaExplotacion.CCentro).NombreCentro
            Else
                texto = valor.Valor
            End If
        Catch exTexto As Exception
            Log(exTexto.ToString)
        End Try


        'si el dato es LineasDetalle no va a aparecer la caja de texto multilinea
        If valor.Tipo.TextoExtendido = "LineasDetalle" Then
            If CUserFact.ResultadoFormRecognition IsNot Nothing Then
                ' The cache is filled once, from a clone of the recognition lines, so dialog edits
                ' stay in this row's copy.
                If LineasDetalleCajaControles Is Nothing Then LineasDetalleCajaControles = UseQueryFormRecognizer.ClonarLineasDetalle(CUserFact.ResultadoFormRecognition.Lines)
            End If
            Dim frm As New FrmAmpliacionLineasDetalle(LineasDetalleCajaControles)
            If Not valor.ColDatos.Factura Is Nothing Then
                If valor.ColDatos.Factura.bFacturaFirmada = True Then frm.DataGridView1.ReadOnly = True
            End If
            Try
                ' Application.Run starts a message loop on this thread. If that raises
                ' InvalidOperationException, the form is shown modally instead.
                Application.Run(frm)
            Catch exOperacion As InvalidOperationException
                frm.ShowDialog()
            Catch ex As Exception
                Log(ex)
            End Try
            ' Only an OK result replaces the cached lines.
            If frm.DialogResult = Windows.Forms.DialogResult.OK Then
                LineasDetalleCajaControles = frm.ConDataSource
            End If

            If Not valor.ColDatos.Factura Is Nothing Then
                If valor.ColDatos.Factura.bFacturaFirmada = True Then Return
            End If
            ' On an unsigned invoice, "Revisadas" is written whatever the dialog result. cntrl_MouseDoubleClick recognises
            ' this text, and "Leídas", to reopen the lines editor.
            ponerDato("Revisadas")
        Else
            ' Other types edit the display text in a plain text editor.
            Dim frmTexto As New FrmAmpliacion(texto)
            If Not valor.ColDatos.Factura Is Nothing Then
                If valor.ColDatos.Factura.bFacturaFirmada = True Then frmTexto.TextBox1.ReadOnly = True
            End If
            Try
                Application.Run(frmTexto)
            Catch exOperacion As InvalidOperationException
                frmTexto.ShowDialog()
            Catch ex As Exception
                Log(ex)
            End Try
            If Not valor.ColDatos.Factura Is Nothing Then
                If valor.ColDatos.Factura.bFacturaFirmada = True Then Return
            End If
            ' The edited text is written to the box, and TextChanged then stores it as a manual
            ' value.
            If frmTexto.DialogResult = Windows.Forms.DialogResult.OK Then
                ponerDato(frmTexto.Texto)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only text-box rows can receive the result. On the editor thread InvokeRequired is True, so
    ''' the method re-invokes itself on the UI thread before setting Text.
    ''' </summary>
    Private Sub ponerDato(ByVal Texto As String)
        If Not Me.CajaTexto Is Nothing Then
            If Me.CajaTexto.InvokeRequired Then
                Dim d As New _generico(AddressOf ponerDato)
                Me.CajaTexto.Invoke(d, Texto)
            Else
                Me.CajaTexto.Text = Texto
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the row for a new document: empty text, no cached lines, and the period reset to the
    ''' current month or quarter and the current year. NoCambiar is held throughout so nothing is
    ''' stored, and any exception is discarded.
    ''' </summary>
    Friend Sub Iniciar()
        NoCambiar = True
        Try
            Me.cntrl.Text = Nothing

            Me.LineasDetalleCajaControles = Nothing

            If Not Me.cmbMesesPeriodo Is Nothing Then
                If (Me.cmbMesesPeriodo.Items.Count < 12) Then
                    Me.cmbMesesPeriodo.SelectedIndex = MesATrimestre(Now.Month)
                Else
                    Me.cmbMesesPeriodo.SelectedIndex = Now.Month - 1
                End If
                Me.ndAgnoPeriodo.Value = Now.Year
            End If
        Catch e As Exception
        Finally
            Me.NoCambiar = False
        End Try
    End Sub

    ''' <summary>
    ''' True only when the constructor built a date picker.
    ''' </summary>
    Friend Function EsCajaFecha() As Boolean
        Return TypeOf cntrl Is Windows.Forms.DateTimePicker
    End Function

    ''' <summary>
    ''' Double-clicking a zone row opens the lines editor for LineasDetalle or re-reads an OCR zone.
    ''' On a datum row it reopens the lines editor when the text is "Revisadas" or "Leídas"; the
    ''' text is read from sender at run time.
    ''' </summary>
    Private Sub cntrl_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles cntrl.MouseDoubleClick
        Try
            If Not Me.ZonaRef Is Nothing Then
                If Me.ZonaRef.Dato.Tipo.TextoExtendido = "LineasDetalle" Then
                    tsmnAmpliarZona_Click(Me, New EventArgs)
                ElseIf Me.ZonaRef.Tipo = CZona.ETipoZona.ZonaOCR Then
                    Me.tsmnReLeerCampo_Click(Me, New EventArgs)
                End If
            Else
                If sender.text = "Revisadas" OrElse sender.text = "Leídas" Then
                    Me.tsmnAmpliarZona_Click(Me, New EventArgs)
                End If
            End If
        Catch err As Exception
            Log(err.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the add-field dialog modally for this datum's type; errors are logged.
    ''' </summary>
    Private Sub ModificarTipoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles tsmnModificarTipo.Click
        Try
            Dim dato As CDatoFactura
            If Me.m_TipoCaja = ETipoCaja.CajaZona Then
                dato = Me.ZonaRef.Dato
            Else
                dato = Me.DatoRef
            End If
            Dim nFrmAdd As New FrmAddCampo(dato.Tipo)
            nFrmAdd.ShowDialog()
        Catch ex As Exception
            Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the format dialog for this datum. Both branches reach the template and provider
    ''' through dat.ZonaRef, so the datum needs a zone link.
    ''' </summary>
    Private Sub tsmnFormato_Click(sender As Object, e As EventArgs) Handles tsmnFormato.Click
        Try
            Dim dat As CDatoFactura = Nothing
            If Me.m_TipoCaja = ETipoCaja.CajaZona Then
                dat = Me.ZonaRef.Dato
            Else
                dat = Me.DatoRef
            End If
            If dat.Tipo.idTipoDato = CDatoFactura.ETipoDato.Fecha Then
                ' The starting format is the datum's own. When the provider has a date format and
                ' some Fecha zone in the template has no format, the provider's format is offered
                ' instead.
                Dim ftemp As String = dat.Formato
                Dim FrmFormato As FrmFormatoFecha
                If dat.ZonaRef.Plantilla.Proveedor.FactFormatoFecha <> "" Then
                    For Each dato_i As CZona In dat.ZonaRef.Plantilla.Zonas
                        If dato_i.Dato.Tipo.Texto = "Fecha" And (IsNothing(dato_i.Dato.Formato) Or (Not IsNothing(dato_i.Dato.Formato) AndAlso dato_i.Dato.Formato.ToString = "")) Then
                            ftemp = dat.ZonaRef.Plantilla.Proveedor.FactFormatoFecha
                            Exit For
                        End If
                    Next
                End If
                FrmFormato = New FrmFormatoFecha(ftemp)
                FrmFormato.ShowDialog()
                ' The chosen pattern is stored straight into m_Formato after the dialog closes.
                dat.m_Formato = FrmFormato.formatoFecha
            Else
                Dim ftemp As String = dat.Formato
                Dim FrmFormato As FrmFormato
                If dat.ZonaRef.Plantilla.Proveedor.FactFormatoNumero <> "" Then
                    For Each dato_i As CZona In dat.ZonaRef.Plantilla.Zonas
                        If dato_i.Dato.Tipo.Texto = "Nº Doc." And (IsNothing(dato_i.Dato.Valor) Or (Not IsNothing(dato_i.Dato.Valor) AndAlso dato_i.Dato.Valor.ToString = "")) Then
                            ftemp = dat.ZonaRef.Plantilla.Proveedor.FactFormatoNumero
                            Exit For
                        End If
                    Next
                End If
                ' Numbers open the number-format dialog with the datum itself.
                FrmFormato = New FrmFormato(dat)
                FrmFormato.ShowDialog()
            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub

End Class
