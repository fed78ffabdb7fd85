''' <summary>
''' Amounts for one VAT band: taxable base, VAT amount, and their sum (TotalBaseImponible). The
''' Calculada flags mark fields that were rebuilt instead of read. Getters round to 2 decimals,
''' while the checks below use the unrounded fields.
''' </summary>
Class CImportesFactura
	Private _TotalBaseImponible As Double = 0.0#
	Private _TotalBaseImponibleCalculada As Boolean
	Private _BaseImponible As Double = 0.0#
	Private _BaseImponibleCalculada As Boolean
	Private _ImporteIva As Double = 0.0#
	Private _ImporteIvaCalculado As Boolean = False
	Private _PorcentajeIVA As Double = 0.0#
	Private _FechaFactura As Date			'Fecha que aparece en la factura en la que se ha tratado la operación.
	Private _TotalFactura As Double = 0.0#	'Importe total de la factura en la que se indica la base imponible
	Private _TipoIvaBase As String

	Public bCorrectoRegImporte As Boolean = False
	Public bCorregidoRegImporte As Boolean = False
	Public bExisteRegImporte As Boolean = False
	Public Property TotalBaseImponible() As Double
		Get
			Return Math.Round(_TotalBaseImponible, 2)
		End Get
		Set(ByVal value As Double)
			_TotalBaseImponible = value
		End Set
	End Property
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
		Set(ByVal value As Double)
			_BaseImponible = value
		End Set
	End Property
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
		Set(ByVal value As Double)
			_ImporteIva = value
		End Set
	End Property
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
		Set(ByVal value As Date)
			_FechaFactura = value
		End Set
	End Property
	Public Property TotalFactura() As Double
		Get
			Return Math.Round(_TotalFactura, 2)
		End Get
		Set(ByVal value As Double)
			_TotalFactura = value
		End Set
	End Property
	''' <summary>
	''' With this constructor PorcentajeIVA stays 0, so any formula that divides by the rate gets no
	''' usable value.
	''' </summary>
	Public Sub New()
		bExisteRegImporte = False
	End Sub
	Friend Sub New(ByVal NombreTipoIva As String)
		'	Depende del nombre del Tipo de Iva pone el porcentaje a utilizar ne caso de que se utilice como base Imponible.

		_TipoIvaBase = NombreTipoIva
		' Names must match exactly. Any other name, including Nothing, gets 21.
		Select Case _TipoIvaBase
			Case "General"
				_PorcentajeIVA = 21.0#
			Case "Reducido"
				_PorcentajeIVA = 10.0#
			Case "SuperReducido"
				_PorcentajeIVA = 4.0#
			Case Else
				_PorcentajeIVA = 21.0#
		End Select

	End Sub
	''' <summary>
	''' The result flags are not reset here, so values left by an earlier call on the same instance
	''' carry over. Only one field is filled: the first zero field in the order total, base, VAT. If
	''' none is zero, CorregirImporteIncorrecto runs.
	''' </summary>
	Friend Function ReCalcularCampos() As Boolean
		Dim bResultado As Boolean = False
		If ValidarTotalBaseImponible() Then
			bCorrectoRegImporte = True
			Return True
		End If
		'Si el registro alguno de los campos viene sin valor (a cero) se recalculan 

		Dim iCont As Integer = 0
		' All three at zero means nothing was read, so there is nothing to rebuild from.
		If _TotalBaseImponible = 0.0# AndAlso _ImporteIva = 0.0# AndAlso _BaseImponible = 0.0# Then
			bCorrectoRegImporte = False
			Return False
		End If

		'***************************************************************************************************************************************************
		'Si está calculado manualmente se indica que sí es correcto.
		'Ya Vendrán Calculados a cero los que no se hayan leido
		If _TotalBaseImponible = 0.0# Then
			ReCalcularTotalBaseImponible()
		Else
			If _BaseImponible = 0.0# Then
				ReCalcularBaseImponible()
			Else
				If _ImporteIva = 0.0# Then
					RecalcularImporteIva()
				Else
					'Corrige aquí los importes que se haya hecho mal la lectura.
					CorregirImporteIncorrecto()
					bCorregidoRegImporte = True
				End If
			End If
		End If

		' The result is the same check again.
		If ValidarTotalBaseImponible() Then
			bResultado = True
		End If
		Return bResultado

	End Function
	''' <summary>
	''' All three fields are present but do not add up. The code tries which pair agrees with the
	''' rate, using exact matches against 2-decimal helper results. At 21%, base 100, VAT 21, total
	''' 125: 21*100/21 = 100 equals the base, so the total becomes 121. If no pair matches, the base
	''' is trusted and VAT and total are rebuilt from it.
	''' </summary>
	Private Sub CorregirImporteIncorrecto()
		'Se han leído mal, los importes, por tanto se va a intentar cuadrar con una combinación.
		'Si se lee la BaseImponible sólo.
		If _BaseImponible = CImportesFacturasHelper.CalculoBaseImponibleSoloconIva(_ImporteIva, PorcentajeIVA) Then
			_TotalBaseImponible = _BaseImponible + _ImporteIva
			_TotalBaseImponibleCalculada = True
		Else
			'SOLO IVA
			If _ImporteIva = CImportesFacturasHelper.CalculoImporteIvaSoloConTotal(_TotalBaseImponible, PorcentajeIVA) Then
				_BaseImponible = _TotalBaseImponible - _ImporteIva
				_BaseImponibleCalculada = True
			Else
				'SOLO TOTAL
				If _BaseImponible = CImportesFacturasHelper.CalculoBaseImponibleSoloconTotal(_TotalBaseImponible, PorcentajeIVA) Then
					' This branch uses the rounded properties, while the other branches use the
					' raw fields.
					_ImporteIva = TotalBaseImponible - BaseImponible
					_ImporteIvaCalculado = True
				Else
					' Entonces todo es un entuerto 
					_TotalBaseImponible = CImportesFacturasHelper.CalculoTotalSoloconBase(_BaseImponible, PorcentajeIVA)
					_TotalBaseImponibleCalculada = True
					_ImporteIva = CImportesFacturasHelper.CalculoImporteIvaSoloconBase(_BaseImponible, PorcentajeIVA)
					_ImporteIvaCalculado = True
					bCorrectoRegImporte = False
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' Needs a positive VAT or total. Returns whether the base was computed.
	''' </summary>
	Private Function ReCalcularBaseImponible() As Boolean
		Dim bResultado As Boolean = False
		If _ImporteIva > 0.0# OrElse _TotalBaseImponible > 0.0# Then
			_BaseImponible = CalcularBaseImponible()
			_BaseImponibleCalculada = True
			bResultado = True
		End If
		Return bResultado
	End Function
	Private Function CalcularBaseImponible() As Double
		Dim dResultado As Double = 0.0#
		' Starts as not correct. It is set True only when VAT and total agree within 1.
		bCorrectoRegImporte = False
		If _TotalBaseImponible > 0.0# AndAlso _ImporteIva > 0.0# Then
			'Existen el total y el importeIva con lo que se comprueba que el total - ivaIva 
			' Si se ha leído mal el Total porlo que va a soproteno IVa.
			'Depende de cómo se este leyendo se va a calcular el campo que parezca estar mal leido.
			If Math.Abs(CImportesFacturasHelper.CalculoImporteIvaSoloConTotal(_TotalBaseImponible, PorcentajeIVA) - _ImporteIva) < 1.0# Then
				dResultado = _TotalBaseImponible - _ImporteIva
				bCorrectoRegImporte = True
			Else
				' A VAT between 1 and the total is trusted and the total is rebuilt from it.
				' Otherwise the VAT is rebuilt from the total.
				If _ImporteIva < _TotalBaseImponible AndAlso _ImporteIva > 1.0# Then
					' El IVa parece que no esta mal leído.
					_TotalBaseImponible = CImportesFacturasHelper.CalculoTotalSoloconIva(_ImporteIva, PorcentajeIVA)
					_TotalBaseImponibleCalculada = True
				Else
					'No sé qué hacer seguramente el IVa este mal leido.
					_ImporteIva = CImportesFacturasHelper.CalculoImporteIvaSoloConTotal(_TotalBaseImponible, PorcentajeIVA)
					_ImporteIvaCalculado = True
				End If
				dResultado = _TotalBaseImponible - _ImporteIva

			End If
		Else
			If _TotalBaseImponible > 0.0# Then
				'  Si existe el total de la Base Imponible Calcular la BAse imponible y Iva desde el total
				_ImporteIva = CImportesFacturasHelper.CalculoImporteIvaSoloConTotal(_TotalBaseImponible, PorcentajeIVA)
				_ImporteIvaCalculado = True
				dResultado = _TotalBaseImponible - _ImporteIva
			Else
				If _ImporteIva > 0.0# Then
					' Calcular Importe Iva y Total de la Base Imponible con el Iva
					dResultado = CImportesFacturasHelper.CalculoBaseImponibleSoloconIva(_ImporteIva, PorcentajeIVA)
					_TotalBaseImponible = dResultado - _ImporteIva
					_TotalBaseImponibleCalculada = True
				End If
			End If
		End If
		Return dResultado
	End Function
	''' <summary>
	''' Needs a positive base or total. Otherwise the VAT is left unchanged.
	''' </summary>
	Private Sub RecalcularImporteIva()
		Dim dResultado As Double = 0.0#
		'****************************************************
		'Si nó existe el IvA 
		If _BaseImponible > 0.0# OrElse _TotalBaseImponible > 0.0# Then
			_ImporteIva = CalcularImporteIVAs()
			_ImporteIvaCalculado = True
		End If
	End Sub
	Private Function CalcularImporteIVAs() As Double
		Dim dResultado As Double = 0.0#
		'Si existe el Total y la BaseImponible , Calcula el ImporteIva de serparamente.
		If _TotalBaseImponible > 0.0# AndAlso _BaseImponible > 0.0# Then
			' Si el IvA no esta mal leido.
			If Math.Abs(_TotalBaseImponible - _BaseImponible * PorcentajeIVA / 100 - _BaseImponible) < 1.0# Then
				dResultado = _TotalBaseImponible - _BaseImponible
				bCorrectoRegImporte = True
			Else
				' Seguramente el IVA está mal leido.
				If CImportesFacturasHelper.PareceMejorLeidoBaseImpoQueTotalBase(TotalFactura, _TotalBaseImponible, _BaseImponible, PorcentajeIVA) Then
					'Calcular el Total ya que la baseImponible parece que no esta mal leida
					_TotalBaseImponible = CImportesFacturasHelper.CalculoTotalSoloconBase(_BaseImponible, PorcentajeIVA)
					_TotalBaseImponibleCalculada = True
				Else
					_BaseImponible = CImportesFacturasHelper.CalculoBaseImponibleSoloconTotal(_TotalBaseImponible, PorcentajeIVA)
					_BaseImponibleCalculada = True
				End If
				dResultado = _TotalBaseImponible - _BaseImponible
				bCorrectoRegImporte = False
			End If
		Else
			If _TotalBaseImponible > 0.0# Then
				_BaseImponible = CImportesFacturasHelper.CalculoBaseImponibleSoloconTotal(_TotalBaseImponible, PorcentajeIVA)
				dResultado = CImportesFacturasHelper.CalculoImporteIvaSoloConTotal(_TotalBaseImponible, PorcentajeIVA)
				_BaseImponibleCalculada = True
			Else
				' Si existe el Total de la Base Imponible solo , calcular el Total con el cálculo de iva en porcentayaje
				If _BaseImponible > 0.0# Then
					' Not rounded here, unlike CalculoTotalSoloconBase.
					_TotalBaseImponible = _BaseImponible * (PorcentajeIVA / 100 + 1)
					dResultado = _TotalBaseImponible - _BaseImponible
					_TotalBaseImponibleCalculada = True
					' Si existe el total , pero no la base imponible . Calcular la base imponible disminuyendo el iva.
				End If
			End If
		End If
		Return dResultado
	End Function
	''' <summary>
	''' Returns True whenever VAT or base is positive, whatever the recalculation produced.
	''' </summary>
	Private Function ReCalcularTotalBaseImponible() As Boolean
		Dim bResultado As Boolean = False
		If _ImporteIva > 0.0# OrElse _BaseImponible > 0.0# Then
			CalcularTotalBaseImponible()
			bResultado = True
		End If
		Return bResultado
	End Function
	''' <summary>
	''' The missing amount is rebuilt first, and only then is the total set as the plain sum. The
	''' same addition makes ValidarTotalBaseImponible hold afterwards.
	''' </summary>
	Private Sub CalcularTotalBaseImponible()
		If _ImporteIva = 0.0# OrElse _BaseImponible = 0.0# Then
			If _ImporteIva <> 0.0# Then
				'Calcular la Base Imponible porque el ImporteIva existe
				'Calcular la Base Imponible con el ImporteIva y el porcentaje de Iva
				ReCalcularBaseImponible()
				' Calcular el Total Aproximado
				_TotalBaseImponible = _ImporteIva + _BaseImponible
				TotalBaseImponibleCalculada = True
				bCorregidoRegImporte = True
			Else
				bCorregidoRegImporte = True
				RecalcularImporteIva()
				_TotalBaseImponible = _ImporteIva + _BaseImponible
				_TotalBaseImponibleCalculada = True
			End If
		Else
			' Si existen las dos cantidades  , comprobar que las suma es correcta.
			If CImportesFacturasHelper.CalculoTotalSoloconBase(_BaseImponible, PorcentajeIVA) - CImportesFacturasHelper.CalculoTotalSoloconIva(_ImporteIva, PorcentajeIVA) = 0 Then
				_TotalBaseImponible = _ImporteIva + _BaseImponible
				TotalBaseImponibleCalculada = True
				bCorrectoRegImporte = True
				bCorregidoRegImporte = False
			Else
				If CImportesFacturasHelper.PareceMejorLeidoBaseImpoQueImporteIva(TotalFactura, _ImporteIva, _BaseImponible, PorcentajeIVA) Then
					' Parece q ue el Iva esta mal leido.
					'Recalcular el Iva
					RecalcularImporteIva()
					TotalBaseImponibleCalculada = True

				Else
					'Parece que la Base Imponible es la que está mal leida.
					'Vamos a calcularla con el Iva
					RecalcularImporteIva()
					_ImporteIvaCalculado = True
				End If
				' Whichever branch ran, the total is rebuilt as the sum and the record is marked
				' as corrected, not correct.
				_TotalBaseImponible = _ImporteIva + _BaseImponible
				bCorrectoRegImporte = False
				bCorregidoRegImporte = True
			End If
		End If
	End Sub
	''' <summary>
	''' Compares total and sum rounded to 2 decimals, so binary rounding noise does not count.
	''' </summary>
	Friend Function ValidarTotalBaseImponible() As Boolean
		'Debe comparar que la suma de la base impooible más el importe del iva = al total.
		Return (Math.Round(_TotalBaseImponible, 2) = Math.Round(_BaseImponible + _ImporteIva, 2))
	End Function
End Class
