''' <summary>
''' Holds one VAT band of an invoice (taxable base, VAT amount and their sum) and repairs the three
''' when the values read do not add up. ReCalcularCampos is the entry point: it accepts the band if
''' the sum equals base plus VAT at the cent. Otherwise it rebuilds whichever of sum, base or VAT is
''' zero from the other two and the band percentage, or, when none is zero, lets
''' CorregirImporteIncorrecto decide which reading to distrust. The Calcular routines write straight
''' into the fields and set the matching Calculada flags. They also share the public flags
''' bCorrectoRegImporte and bCorregidoRegImporte, which record whether the reading was already
''' consistent or had to be repaired. TotalFactura is passed to the helper heuristics that pick the
''' value to trust, so it is read during recalculation.
''' </summary>
Friend Class CImportesFactura
    ''' <summary>
    ''' TotalBaseImponible is base plus VAT for this band; every amount is stored unrounded and only
    ''' the getters round, so the Calcular routines work on full precision.
    ''' </summary>
    Private _TotalBaseImponible As Double = 0
    ''' <summary>
    ''' The Calculada flags are set True when a value was derived rather than read; no routine in
    ''' this class sets them back to False.
    ''' </summary>
    Private _TotalBaseImponibleCalculada As Boolean
    Private _BaseImponible As Double = 0
    Private _BaseImponibleCalculada As Boolean
    Private _ImporteIva As Double = 0
    Private _ImporteIvaCalculado As Boolean = False
    ''' <summary>
    ''' Stays 0 with the parameterless constructor until assigned through PorcentajeIVA; the String
    ''' constructor sets it from the band name.
    ''' </summary>
    Private _PorcentajeIVA As Double = 0
    Private _FechaFactura As Date
    Private _TotalFactura As Double = 0
    ''' <summary>
    ''' Read only by the String constructor to pick the percentage.
    ''' </summary>
    Private _TipoIvaBase As String

    ''' <summary>
    ''' True when the amounts already agree or pass an exact or 1-unit tolerance check; repair paths
    ''' that rebuild a distrusted value set it False.
    ''' </summary>
    Public bCorrectoRegImporte As Boolean = False

    ''' <summary>
    ''' Set True when at least one amount was rebuilt; CalcularTotalBaseImponible clears it when
    ''' base and VAT agree exactly.
    ''' </summary>
    Public bCorregidoRegImporte As Boolean = False
    ''' <summary>
    ''' Marks that the band was handed to CImportesFacturaTotales, which only updates and
    ''' recalculates bands with this flag set.
    ''' </summary>
    Public bExisteRegImporte As Boolean = False

    Public Property TotalBaseImponible() As Double
        Get
            ' Math.Round without a mode rounds halves to even, so a stored 0.125 reads back as
            ' 0.12.
            Return Math.Round(_TotalBaseImponible, 2)
        End Get
        Set(ByVal Value As Double)
            _TotalBaseImponible = Value
        End Set
    End Property
    ' Propiedades que nos informan si el importe ha sido calculado
    Public Property TotalBaseImponibleCalculada() As Boolean
        Get
            Return _TotalBaseImponibleCalculada
        End Get
        Set(ByVal value As Boolean)
            _TotalBaseImponibleCalculada = value
        End Set
    End Property

    Public Property BaseImponible() As Double
        Get
            Return Math.Round(_BaseImponible, 2)
        End Get
        Set(ByVal Value As Double)
            _BaseImponible = Value
        End Set
    End Property
    ' Propiedades que nos informan si el importe ha sido calculado
    Public Property BaseImponibleCalculada() As Boolean
        Get
            Return _BaseImponibleCalculada
        End Get
        Set(ByVal value As Boolean)
            _BaseImponibleCalculada = value
        End Set
    End Property

    Public Property ImporteIva() As Double
        Get
            Return Math.Round(_ImporteIva, 2)
        End Get
        Set(ByVal Value As Double)
            _ImporteIva = Value
        End Set
    End Property
    ' Propiedades que nos informan si el importe ha sido calculado
    Public Property ImporteIvaCalculado() As Boolean
        Get
            Return _ImporteIvaCalculado
        End Get
        Set(ByVal value As Boolean)
            _ImporteIvaCalculado = value
        End Set
    End Property

    Public Property PorcentajeIVA() As Double
        Get
            Return Math.Round(_PorcentajeIVA, 2)
        End Get
        Set(ByVal value As Double)
            _PorcentajeIVA = value
        End Set
    End Property

    Public Property FechaFactura() As Date
        Get
            Return _FechaFactura
        End Get
        Set(ByVal Value As Date)
            _FechaFactura = Value
        End Set
    End Property

    Public Property TotalFactura() As Double
        Get
            Return Math.Round(_TotalFactura, 2)
        End Get
        Set(ByVal Value As Double)
            _TotalFactura = Value
        End Set
    End Property

    ''' <summary>
    ''' Leaves PorcentajeIVA at 0, so for example CalcularImporteIVAs then derives a sum equal to
    ''' the base and a VAT of 0.
    ''' </summary>
    Public Sub New()
        bCorrectoRegImporte = False
        bCorregidoRegImporte = False
        bExisteRegImporte = False
    End Sub
    ''' <summary>
    ''' Any other name, Nothing included, falls back to 21, the same as General.
    ''' </summary>
    Friend Sub New(ByVal NombreTipoIva As String)
        _TipoIvaBase = NombreTipoIva
        Select Case _TipoIvaBase
            Case "General"
                _PorcentajeIVA = 21
            Case "Reducido"
                _PorcentajeIVA = 10
            Case "SuperReducido"
                _PorcentajeIVA = 4
            Case Else
                _PorcentajeIVA = 21
        End Select
    End Sub
    '23/04/2009: Devuelve true si ha podido arreglar los importes leidos
    Friend Function ReCalcularCampos() As Boolean
        ' The early True also marks the band correct; the later result depends only on rechecking
        ' after whichever repair is chosen below.
        Dim resultado As Boolean = False
        Dim m_Even As Integer
        If ValidarTotalBaseImponible() Then
            bCorrectoRegImporte = True
            Return True
        Else

            m_Even = 0
            If _TotalBaseImponible = 0 And _ImporteIva = 0 And _BaseImponible = 0 Then
                'HAY QUE LIMPIAR PARA OBTENERLOS EN OTRA PASADA
                bCorrectoRegImporte = False
                Return False
            Else
                ' The first zero amount, in the order sum, base, VAT, is the one rebuilt; e.g.
                ' base 100, VAT 21 and sum 0 at 21% go to ReCalcularTotalBaseImponible.
                If _TotalBaseImponible = 0 Then
                    ReCalcularTotalBaseImponible()
                ElseIf _BaseImponible = 0 Then
                    ReCalcularBaseImponible()
                ElseIf _ImporteIva = 0 Then
                    RecalcularImporteIva()
                Else
                    ' None is zero but they disagree, e.g. sum 125, base 100, VAT 21, so one value
                    ' must be judged wrong.
                    CorregirImporteIncorrecto()
                    bCorregidoRegImporte = True
                End If
            End If
            'comprobamos
            If ValidarTotalBaseImponible() Then
                resultado = True
            End If
        End If
        Return resultado
    End Function
    'HAY UN IMPORTE QUE SE COMPRUEBA QUE NO ES CORRECTO
    Private Sub CorregirImporteIncorrecto()
        ' Tries three pairings with exact Double equality against the helper formulas: base
        ' agreeing with VAT, then VAT agreeing with sum, then base agreeing with sum. It keeps the
        ' first pair that matches and rebuilds the third value. A pair counts as matching only
        ' when the helper returns the stored value exactly.
        If _BaseImponible = CImportesFacturasHelper.CalculoBaseImponibleSoloconIva(_ImporteIva, PorcentajeIVA) Then
            _TotalBaseImponible = _BaseImponible + _ImporteIva
            _TotalBaseImponibleCalculada = True
        ElseIf _ImporteIva = CImportesFacturasHelper.CalculoImporteIvaSoloConTotal(_TotalBaseImponible, PorcentajeIVA) Then
            _BaseImponible = _TotalBaseImponible - _ImporteIva
            _BaseImponibleCalculada = True
        ElseIf _BaseImponible = CImportesFacturasHelper.CalculoBaseImponibleSoloconTotal(_TotalBaseImponible, PorcentajeIVA) Then
            ' Uses the rounded getters, so the rebuilt VAT is the cent difference of sum and base.
            _ImporteIva = TotalBaseImponible - BaseImponible
            _ImporteIvaCalculado = True
        Else
            ' No pairing matched: the base is kept as the trusted reading, sum and VAT are both
            ' rebuilt from it, and the band is marked not correct.
            _TotalBaseImponible = CImportesFacturasHelper.CalculoTotalSoloconBase(_BaseImponible, PorcentajeIVA)
            _TotalBaseImponibleCalculada = True
            _ImporteIva = CImportesFacturasHelper.CalculoImporteIvaSoloconBase(_BaseImponible, PorcentajeIVA)
            _ImporteIvaCalculado = True
            bCorrectoRegImporte = False
        End If
    End Sub

    ''' <summary>
    ''' Only rebuilds when VAT or sum is positive; with both zero or negative it changes nothing and
    ''' returns False.
    ''' </summary>
    Private Function ReCalcularBaseImponible() As Boolean
        Dim resultado As Boolean = False
        If _ImporteIva > 0 OrElse _
            _TotalBaseImponible > 0 Then
            _BaseImponible = CalcularBaseImponible()
            _BaseImponibleCalculada = True
            resultado = True
        End If
        Return resultado
    End Function

    ''' <summary>
    ''' Clears bCorrectoRegImporte first, so only the tolerance branch below can leave the band
    ''' marked correct; when neither sum nor VAT is positive it returns 0 and touches no other
    ''' field.
    ''' </summary>
    Private Function CalcularBaseImponible() As Double
        Dim dCalcularBaseImponible As Double = 0

        ' si tenemos el total y el iva
        bCorrectoRegImporte = False
        If _TotalBaseImponible > 0 AndAlso _ImporteIva > 0 Then
            'comprobamos si tenemos la base y el iva hay decimales
            If Math.Abs(CImportesFacturasHelper.CalculoImporteIvaSoloConTotal(_TotalBaseImponible, PorcentajeIVA) - _ImporteIva) < 1 Then
                dCalcularBaseImponible = _TotalBaseImponible - _ImporteIva
                bCorrectoRegImporte = True
            Else
                ' A VAT above 1 and below the sum is trusted and the sum is rebuilt from it;
                ' otherwise the sum is trusted and the VAT rebuilt. Either way the base is their
                ' difference, so the three add up exactly.
                If _ImporteIva < _TotalBaseImponible AndAlso _ImporteIva > 1 Then

                    _TotalBaseImponible = CImportesFacturasHelper.CalculoTotalSoloconIva(_ImporteIva, PorcentajeIVA)
                    _TotalBaseImponibleCalculada = True
                Else
                    _ImporteIva = CImportesFacturasHelper.CalculoImporteIvaSoloConTotal(_TotalBaseImponible, PorcentajeIVA)
                    _ImporteIvaCalculado = True
                End If
                dCalcularBaseImponible = _TotalBaseImponible - _ImporteIva
            End If
        ElseIf _TotalBaseImponible > 0 Then
            ' si resulta que tenemos solo el total
            _ImporteIva = CImportesFacturasHelper.CalculoImporteIvaSoloConTotal(_TotalBaseImponible, PorcentajeIVA)
            _ImporteIvaCalculado = True
            dCalcularBaseImponible = _TotalBaseImponible - _ImporteIva
        ElseIf _ImporteIva > 0 Then
            ' si resulta que tenemos solo el iva
            dCalcularBaseImponible = CImportesFacturasHelper.CalculoBaseImponibleSoloconIva(_ImporteIva, PorcentajeIVA)
            ' With only the VAT read, the sum is filled in too, so ValidarTotalBaseImponible
            ' afterwards sees base plus VAT.
            _TotalBaseImponible = dCalcularBaseImponible + _ImporteIva
            _TotalBaseImponibleCalculada = True
        End If
        Return dCalcularBaseImponible
    End Function
    'HAY QUE TENER LO SIGUIENTE EN CUENTA:
    'TOTAL DE BASE---->INTROPRODUCE UN TOTAL BASE E INTRODUCIR EL IVA Y LA BASE
    'IVA------------>IDEM BASE
    'BASE----------->IDEM IVA
    'HAY QUE ASEGURAR QUE DEL TOTAL, SALDRAN SIEMPRE EL RESTO DE VARIABLES
    Private Sub RecalcularImporteIva()
        ' Only writes the VAT when base or sum is positive; otherwise the fields are left as they
        ' were.
        Dim dRecalcularImporteIva As Double = 0
        ' si leemos la base y el total podemos calcular el iva
        'comprobamos que viene la base
        If _BaseImponible > 0 OrElse _
            _TotalBaseImponible > 0 Then
            _ImporteIva = CalcularImporteIVAs()
            _ImporteIvaCalculado = True
        End If

    End Sub

    Private Function CalcularImporteIVAs() As Double
        Dim dCalcularImporteIVAs As Double = 0.0
        'si el total y la base tiene su valor calculamoe el iva
        If _TotalBaseImponible > 0 AndAlso _BaseImponible > 0 Then
            ' Same 1-unit tolerance as CalcularBaseImponible, with the percentage applied inline:
            ' sum 121.40 and base 100 at 21% give |121.40 - 21 - 100| = 0.40, so the VAT becomes
            ' 21.40 and the band is marked correct.
            If Math.Abs(_TotalBaseImponible - (_BaseImponible * PorcentajeIVA / 100) - _BaseImponible) < 1 Then
                dCalcularImporteIVAs = _TotalBaseImponible - _BaseImponible
                bCorrectoRegImporte = True
            Else
                ' The helper weighs both readings against the invoice total to pick which one to
                ' rebuild; the VAT is then their difference, so the three agree, but the band is
                ' marked not correct.
                If CImportesFacturasHelper.PareceMejorLeidoBaseImpoQueTotalBase(TotalFactura, _TotalBaseImponible, _BaseImponible, PorcentajeIVA) Then
                    _TotalBaseImponible = CImportesFacturasHelper.CalculoTotalSoloconBase(_BaseImponible, PorcentajeIVA)
                    _TotalBaseImponibleCalculada = True
                Else
                    _BaseImponible = CImportesFacturasHelper.CalculoBaseImponibleSoloconTotal(_TotalBaseImponible, PorcentajeIVA)
                    _BaseImponibleCalculada = True
                End If

                dCalcularImporteIVAs = _TotalBaseImponible - _BaseImponible
                bCorrectoRegImporte = False

            End If
        ElseIf _TotalBaseImponible > 0 Then
            ' si solo tenemos el total suponemos que el total hay decimales
            _BaseImponible = CImportesFacturasHelper.CalculoBaseImponibleSoloconTotal(_TotalBaseImponible, PorcentajeIVA)
            ' The VAT comes from the helper rather than as sum minus base, so the three agree only
            ' if both helper results do; ReCalcularCampos rechecks afterwards.
            dCalcularImporteIVAs = CImportesFacturasHelper.CalculoImporteIvaSoloConTotal(_TotalBaseImponible, PorcentajeIVA)
            _BaseImponibleCalculada = True
        ElseIf _BaseImponible > 0 Then
            ' si solo tenemos la base suponemos que la base hay decimales
            _TotalBaseImponible = _BaseImponible * (PorcentajeIVA / 100 + 1)
            dCalcularImporteIVAs = _TotalBaseImponible - _BaseImponible
            _TotalBaseImponibleCalculada = True
        End If
        Return dCalcularImporteIVAs
    End Function

    Private Function ReCalcularTotalBaseImponible() As Boolean
        Dim resultado As Boolean = False
        ' Called when the sum is zero; needs a positive VAT or base, otherwise it returns False
        ' with nothing changed.
        If _ImporteIva > 0 OrElse _BaseImponible > 0 Then
            CalcularTotalBaseImponible()
            resultado = True
        End If
        Return resultado
    End Function

    ''' <summary>
    ''' Whichever branch runs, the sum ends as VAT plus base, so the band then passes
    ''' ValidarTotalBaseImponible; the branches differ only in which values are rebuilt and which
    ''' flags are set. It tests the fields against zero rather than for sign, unlike its caller.
    ''' </summary>
    Private Sub CalcularTotalBaseImponible()
        ' si tenemos el iva y la base
        If _ImporteIva <> 0 AndAlso _BaseImponible <> 0 Then
            'comprobar si el iva es correcto
            If CImportesFacturasHelper.CalculoTotalSoloconBase(_BaseImponible, PorcentajeIVA) - CImportesFacturasHelper.CalculoTotalSoloconIva(_ImporteIva, PorcentajeIVA) = 0 Then
                ' Both helpers derive the same sum exactly, so the read base and VAT are accepted
                ' and the band is marked correct and not corrected.
                _TotalBaseImponible = _ImporteIva + _BaseImponible
                TotalBaseImponibleCalculada = True
                bCorrectoRegImporte = True
                bCorregidoRegImporte = False
            Else
                ' Base and VAT disagree: the helper decides which reading looks better, one of the
                ' two is rebuilt through the matching ReCalcular routine while the sum is still
                ' zero, and the sum is then set from them.
                If CImportesFacturasHelper.PareceMejorLeidoBaseImpoQueImporteIva(TotalFactura, _ImporteIva, _BaseImponible, PorcentajeIVA) Then
                    ReCalcularBaseImponible()
                    TotalBaseImponibleCalculada = True
                Else
                    RecalcularImporteIva()
                    _ImporteIvaCalculado = True
                End If

                _TotalBaseImponible = _ImporteIva + _BaseImponible
                bCorrectoRegImporte = False
                bCorregidoRegImporte = True
            End If
        ElseIf _ImporteIva <> 0 Then
            'solo tenemos el iva
            ReCalcularBaseImponible()
            ' ReCalcularBaseImponible has derived the base from the VAT alone, so the sum is their
            ' total.
            _TotalBaseImponible = _ImporteIva + _BaseImponible
            TotalBaseImponibleCalculada = True
            bCorregidoRegImporte = True
        Else
            'solo tenemos la base
            bCorregidoRegImporte = True
            ' With only the base read, the VAT routine derives sum and VAT inline; base 100 at 21%
            ' gives VAT 21, then sum 121.
            RecalcularImporteIva()
            _TotalBaseImponible = _ImporteIva + _BaseImponible
            _TotalBaseImponibleCalculada = True
        End If
    End Sub

    ''' <summary>
    ''' Compares total and sum rounded to 2 decimals, so binary rounding noise does not count.
    ''' </summary>
    Friend Function ValidarTotalBaseImponible() As Boolean
        ' E.g. a sum of 121.004 against 100 + 21.001 gives 121.00 on both sides, so it passes.
        Return Math.Round(_TotalBaseImponible, 2) = Math.Round(_BaseImponible + _ImporteIva, 2)
    End Function
End Class
