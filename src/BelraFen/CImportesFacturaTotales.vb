''' <summary>
''' Gathers the invoice-level amounts and three VAT-band records (general, reduced and
''' super-reduced), and checks that the band totals plus Suplidos minus Retencion add up to the
''' invoice total. The constructors mark each supplied band with bExisteRegImporte and put an empty,
''' unmarked record in place of each missing one. Only marked bands receive the invoice date and
''' total through the FechaFactura and TotalFactura setters, and only they are recalculated.
''' RecalcularTotalesFactura runs each marked band's own correction first and the total check after
''' it, so the bands' TotalFactura, which those corrections compare against, must be set before that
''' call to have any effect.
''' </summary>
Class CImportesFacturaTotales
	Private _TotalFactura As Double = 0.0#
	Private _FechaFactura As Date

	Private _BaseExenta As Double = 0.0#
	Private _Suplidos As Double = 0.0#
	Private _Retencion As Double = 0.0#
	Private _ImportesBaseGeneral As New CImportesFactura
	Private _ImportesBaseReducido As New CImportesFactura
	Private _ImportesBaseSuperReducido As New CImportesFactura
	Private _OtrosSuman() As Double
	Private _OtrosRestan() As Double

	''' <summary>
	''' True when at least one band was supplied to the three-argument constructor, which the one-
	''' and two-argument constructors also reach; the parameterless constructor leaves it False.
	''' </summary>
	Private bSinRegBasesSoloExenta As Boolean = False

	Public Property TotalFactura() As Double
		Get
			Return Math.Round(_TotalFactura, 2)
		End Get
		Set(ByVal value As Double)
			_TotalFactura = value
			' Copies the total only into bands already marked as existing. The band property
			' setters do not set that mark, so a record assigned through them keeps whatever flag
			' the caller gave it.
			ActualizarTotalFacturaEnBasesImponibles()
		End Set
	End Property
	Public Property FechaFactura() As Date
		Get
			Return _FechaFactura
		End Get
		Set(ByVal value As Date)
			_FechaFactura = value
			ActualizarFehaEnBasesImponibles()
		End Set
	End Property
	Public Property BaseExenta() As Double
		Get
			Return Math.Round(_BaseExenta, 2)
		End Get
		Set(ByVal value As Double)
			_BaseExenta = value
		End Set
	End Property
	Public Property Suplidos() As Double
		Get
			Return Math.Round(_Suplidos, 2)
		End Get
		Set(ByVal value As Double)
			_Suplidos = value
		End Set
	End Property
	Public Property Retencion() As Double
		Get
			Return Math.Round(_Retencion, 2)
		End Get
		Set(ByVal value As Double)
			_Retencion = value
		End Set
	End Property
	Public Property ImportesBaseGeneral() As CImportesFactura
		Get
			Return _ImportesBaseGeneral
		End Get
		Set(ByVal value As CImportesFactura)
			_ImportesBaseGeneral = value
		End Set
	End Property
	Public Property ImportesBaseReducido() As CImportesFactura
		Get
			Return _ImportesBaseReducido
		End Get
		Set(ByVal value As CImportesFactura)
			_ImportesBaseReducido = value
		End Set
	End Property
	Public Property ImportesBaseSuperReducido() As CImportesFactura
		Get
			Return _ImportesBaseSuperReducido
		End Get
		Set(ByVal value As CImportesFactura)
			_ImportesBaseSuperReducido = value
		End Set
	End Property
	Public Property OtrosSuman() As Double()
		Get
			Return _OtrosSuman
		End Get
		Set(ByVal value As Double())

			_OtrosSuman = value
		End Set
	End Property

	Public Property OtrosRestan() As Double()
		Get
			Return _OtrosRestan
		End Get
		Set(ByVal value As Double())

			_OtrosRestan = value
		End Set
	End Property
	''' <summary>
	''' The parameterless CImportesFactura constructor leaves each band's VAT rate at 0 and its
	''' bExisteRegImporte False, so none of these bands is updated or recalculated.
	''' </summary>
	Friend Sub New()
		_ImportesBaseGeneral = New CImportesFactura
		_ImportesBaseReducido = New CImportesFactura
		_ImportesBaseSuperReducido = New CImportesFactura
	End Sub
	Friend Sub New(ByVal BasesGeneral As CImportesFactura)
		Me.New(BasesGeneral, Nothing, Nothing)
	End Sub
	Friend Sub New(ByVal BasesGeneral As CImportesFactura, ByVal BasesReducidas As CImportesFactura)
		Me.New(BasesGeneral, BasesReducidas, Nothing)
	End Sub
	Friend Sub New(ByVal BasesGeneral As CImportesFactura, ByVal BasesReducidas As CImportesFactura,
				   ByVal BasesSuperReducidad As CImportesFactura)
		If BasesGeneral Is Nothing Then
			_ImportesBaseGeneral = New CImportesFactura
		Else
			_ImportesBaseGeneral = BasesGeneral
			' Marks the supplied record as present for propagation and recalculation; its VAT rate
			' stays as its own constructor set it.
			_ImportesBaseGeneral.bExisteRegImporte = True
		End If
		If BasesReducidas Is Nothing Then
			_ImportesBaseReducido = New CImportesFactura
		Else
			_ImportesBaseReducido = BasesReducidas
			_ImportesBaseReducido.bExisteRegImporte = True
		End If
		If BasesSuperReducidad Is Nothing Then
			_ImportesBaseSuperReducido = New CImportesFactura
		Else
			_ImportesBaseSuperReducido = BasesSuperReducidad
			_ImportesBaseSuperReducido.bExisteRegImporte = True
		End If

		' Negation of "all three unmarked": with only the general band supplied this is True.
		bSinRegBasesSoloExenta = Not (_ImportesBaseGeneral.bExisteRegImporte = False And _ImportesBaseReducido.bExisteRegImporte = False And _ImportesBaseSuperReducido.bExisteRegImporte = False)

	End Sub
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
	Friend Sub RecalcularTotalesFactura()
		If _ImportesBaseGeneral.bExisteRegImporte Then
			' Each band corrects itself against its own rate, and the Boolean it returns is not
			' kept.
			_ImportesBaseGeneral.ReCalcularCampos()
		End If
		If _ImportesBaseReducido.bExisteRegImporte Then
			_ImportesBaseReducido.ReCalcularCampos()
		End If
		If _ImportesBaseSuperReducido.bExisteRegImporte Then
			_ImportesBaseSuperReducido.ReCalcularCampos()
		End If
		' Either outcome ends the method with no further action, so whether the totals match is
		' reported only by calling ValidarTotalFactura.
		If ValidarTotalFactura() Then
			Return
		End If

	End Sub
	''' <summary>
	''' Must match to the cent. The check adds the three band totals plus Suplidos and subtracts
	''' Retencion: 121 + 11 + 0 + 5 - 2 = 135. BaseExenta, OtrosSuman and OtrosRestan are not part
	''' of it, and absent bands add 0.
	''' </summary>
	Friend Function ValidarTotalFactura() As Boolean
		Return Math.Round(_TotalFactura, 2) = Math.Round(_ImportesBaseGeneral.TotalBaseImponible + _ImportesBaseReducido.TotalBaseImponible +
			_ImportesBaseSuperReducido.TotalBaseImponible + _Suplidos - _Retencion, 2)
	End Function
End Class
