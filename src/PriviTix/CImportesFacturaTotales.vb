''' <summary>
''' Gathers the three VAT bands of one invoice (general, reduced and super-reduced) together with
''' the exempt base, suplidos and retention, and checks that they add up to the invoice total. Bands
''' handed to the constructor are marked with bExisteRegImporte. Only those bands receive the
''' invoice total and date and are recalculated, while missing bands are replaced by empty ones
''' whose totals read 0. Setting TotalFactura pushes it into the present bands, and their repair
''' heuristics read it, so it matters before RecalcularTotalesFactura runs. ValidarTotalFactura then
''' compares the invoice total with the band totals plus the other amounts.
''' </summary>
Friend Class CImportesFacturaTotales
    Private _TotalFactura As Double = 0
    Private _FechaFactura As Date
    Private _BaseExenta As Double = 0
    Private _Suplidos As Double = 0
    Private _Retencion As Double = 0
    ''' <summary>
    ''' The constructors replace these instances; a band assigned later through its property keeps
    ''' whatever bExisteRegImporte it already has.
    ''' </summary>
    Private _ImportesBaseGeneral As New CImportesFactura
    Private _ImportesBaseReducido As New CImportesFactura
    Private _ImportesBaseSuperReducido As New CImportesFactura
    Private bSinRegBasesSoloExenta As Boolean = False

    Public Property TotalFactura() As Double
        Get
            Return Math.Round(_TotalFactura, 2)
        End Get
        Set(ByVal Value As Double)
            _TotalFactura = Value
            ' Only bands present at this moment get the total; a band assigned later receives it
            ' only if TotalFactura is set again.
            ActualizarTotalFacturaEnBasesImponibles()
        End Set
    End Property

    Public Property FechaFactura() As Date
        Get
            Return _FechaFactura
        End Get
        Set(ByVal Value As Date)
            _FechaFactura = Value
            ' Same propagation rule as TotalFactura: only bands marked present receive the date.
            ActualizarFehaEnBasesImponibles()
        End Set
    End Property

    Public Property BaseExenta() As Double
        Get
            Return Math.Round(_BaseExenta, 2)
        End Get
        Set(ByVal Value As Double)
            _BaseExenta = Value
        End Set
    End Property

    Public Property Suplidos() As Double
        Get
            Return Math.Round(_Suplidos, 2)
        End Get
        Set(ByVal Value As Double)
            _Suplidos = Value
        End Set
    End Property

    Public Property Retencion() As Double
        Get
            Return Math.Round(_Retencion, 2)
        End Get
        Set(ByVal Value As Double)
            _Retencion = Value
        End Set
    End Property

    Public Property ImportesBaseGeneral() As CImportesFactura
        Get
            Return _ImportesBaseGeneral
        End Get
        Set(ByVal Value As CImportesFactura)
            _ImportesBaseGeneral = Value
        End Set
    End Property

    Public Property ImportesBaseReducido() As CImportesFactura
        Get
            Return _ImportesBaseReducido
        End Get
        Set(ByVal Value As CImportesFactura)
            _ImportesBaseReducido = Value
        End Set
    End Property

    Public Property ImportesBaseSuperReducido() As CImportesFactura
        Get
            Return _ImportesBaseSuperReducido
        End Get
        Set(ByVal Value As CImportesFactura)
            _ImportesBaseSuperReducido = Value
        End Set
    End Property

    Private _OtrosSuman() As Double
    Public Property OtrosSuman() As Double()
        Get
            Return _OtrosSuman
        End Get
        Set(ByVal Value As Double())
            _OtrosSuman = Value
        End Set
    End Property

    Private _OtrosRestan() As Double
    Public Property OtrosRestan() As Double()
        Get
            Return _OtrosRestan
        End Get
        Set(ByVal Value As Double())
            _OtrosRestan = Value
        End Set
    End Property


    ''' <summary>
    ''' All three bands are empty and none is marked present, so setting total or date and
    ''' recalculating leave them untouched.
    ''' </summary>
    Friend Sub New()
        _ImportesBaseGeneral = New CImportesFactura()
        _ImportesBaseReducido = New CImportesFactura
        _ImportesBaseSuperReducido = New CImportesFactura
    End Sub
    '16/02/2011: Añadido Tercer parámetro
    Friend Sub New(ByVal BasesGeneral As CImportesFactura)
        ' Chains to the three-band constructor, passing Nothing for the missing bands.
        Me.New(BasesGeneral, Nothing, Nothing)
    End Sub
    '16/02/2011: Me.New(BasesGeneral, Nothing) modificado para tercer parámetro
    Friend Sub New(ByVal BasesGeneral As CImportesFactura, ByVal BasesReducidas As CImportesFactura)
        Me.New(BasesGeneral, BasesReducidas, Nothing)
    End Sub

    Friend Sub New(ByVal BasesGeneral As CImportesFactura, _
                   ByVal BasesReducidas As CImportesFactura, _
                   ByVal BasesSuperReducidas As CImportesFactura)
        If BasesGeneral Is Nothing Then
            _ImportesBaseGeneral = New CImportesFactura
        Else
            ' The caller's object is kept by reference, so the flag set here and every later
            ' update or recalculation also change the caller's band.
            _ImportesBaseGeneral = BasesGeneral
            _ImportesBaseGeneral.bExisteRegImporte = True
        End If

        If BasesReducidas Is Nothing Then
            _ImportesBaseReducido = New CImportesFactura
        Else
            _ImportesBaseReducido = BasesReducidas
            _ImportesBaseReducido.bExisteRegImporte = True
        End If

        If BasesSuperReducidas Is Nothing Then
            _ImportesBaseSuperReducido = New CImportesFactura
        Else
            _ImportesBaseSuperReducido = BasesSuperReducidas
            _ImportesBaseSuperReducido.bExisteRegImporte = True
        End If
        '30/01/2013: Solo BaseExenta y Total Factura
        bSinRegBasesSoloExenta = Not (Not _ImportesBaseGeneral.bExisteRegImporte And Not _ImportesBaseReducido.bExisteRegImporte And Not _ImportesBaseSuperReducido.bExisteRegImporte)
    End Sub



    ''' <summary>
    ''' Called by the FechaFactura setter; calling it directly copies the current date again, e.g.
    ''' after a band was marked present.
    ''' </summary>
    Public Sub ActualizarFehaEnBasesImponibles()
        If _ImportesBaseGeneral.bExisteRegImporte Then
            _ImportesBaseGeneral.FechaFactura = _FechaFactura
        End If
        If _ImportesBaseReducido.bExisteRegImporte Then
            _ImportesBaseReducido.FechaFactura = _FechaFactura
        End If
        If _ImportesBaseSuperReducido.bExisteRegImporte Then
            _ImportesBaseSuperReducido.FechaFactura = _FechaFactura
        End If
    End Sub

    Public Sub ActualizarTotalFacturaEnBasesImponibles()
        If _ImportesBaseGeneral.bExisteRegImporte Then
            _ImportesBaseGeneral.TotalFactura = _TotalFactura
        End If
        If _ImportesBaseReducido.bExisteRegImporte Then
            _ImportesBaseReducido.TotalFactura = _TotalFactura
        End If
        If _ImportesBaseSuperReducido.bExisteRegImporte Then
            _ImportesBaseSuperReducido.TotalFactura = _TotalFactura
        End If
    End Sub

    ''' <summary>
    ''' Runs ReCalcularCampos on each present band in the order general, reduced, super-reduced;
    ''' each band's outcome stays in its own flags, and the invoice-level check is
    ''' ValidarTotalFactura.
    ''' </summary>
    Friend Sub RecalcularTotalesFactura()
        If _ImportesBaseGeneral.bExisteRegImporte Then
            _ImportesBaseGeneral.ReCalcularCampos()
        End If
        If _ImportesBaseReducido.bExisteRegImporte Then
            _ImportesBaseReducido.ReCalcularCampos()
        End If
        If _ImportesBaseSuperReducido.bExisteRegImporte Then
            _ImportesBaseSuperReducido.ReCalcularCampos()
        End If
        If ValidarTotalFactura() Then Exit Sub
    End Sub

    ''' <summary>
    ''' Compares the invoice total with the rounded band totals plus exempt base and suplidos minus
    ''' retention, both rounded to the cent. Absent bands add zero. For example, bands of 121 and 110 with
    ''' suplidos 5 and retention 15 give 221.
    ''' </summary>
    Friend Function ValidarTotalFactura() As Boolean
        ' Uses each band's rounded TotalBaseImponible getter, so band totals are already at cents
        ' before the final rounding.
        Return Math.Round(_TotalFactura, 2) = Math.Round(_ImportesBaseGeneral.TotalBaseImponible + _
            _ImportesBaseReducido.TotalBaseImponible + _
            _ImportesBaseSuperReducido.TotalBaseImponible + _
            _BaseExenta + _
            _Suplidos - _
            _Retencion, 2)
    End Function
End Class
