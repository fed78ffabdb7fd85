''' <summary>
''' Rate formulas. Results are rounded to 2 decimals; the rate factor is used without rounding, so
''' a percent such as 10.5 gives 0.105.
''' </summary>
Module CImportesFacturasHelper
	Public Function CalculoImporteIvaSoloConTotal(ByVal Total As Double, ByVal PorcentajeIva As Double) As Double
		'1ºRedondeo.
		' At 21%, total 121: 121 / 1.21 = 100, and 100 * 0.21 = 21.
		Return Math.Round((Total / (1 + (PorcentajeIva / 100))) * (PorcentajeIva / 100), 2)
	End Function

	''' <summary>
	''' Applies the rate to the base: 100 at 21% gives 21, and 33.33 at 10% gives 3.333, rounded to
	''' 3.33.
	''' </summary>
	Public Function CalculoImporteIvaSoloconBase(ByVal BaseImpo As Double, ByVal PorcentajeIva As Double) As Double
		Return Math.Round(BaseImpo * (PorcentajeIva / 100), 2)

	End Function

	''' <summary>
	''' Takes the VAT out of a VAT-inclusive amount: 110 at 10% gives 100.
	''' </summary>
	Public Function CalculoBaseImponibleSoloconTotal(ByVal Total As Double, ByVal PorcentajeIva As Double) As Double
		Return Math.Round(Total / (1 + (PorcentajeIva / 100)), 2)
	End Function

	Public Function CalculoBaseImponibleSoloconIva(ByVal PImporteIVa As Double, ByVal PorcentajeIva As Double) As Double
		' A rate of 0 gives Infinity or NaN, not an exception. At
		' 21%, VAT 21 gives 21*100/21 = 100.
		Return Math.Round(PImporteIVa * 100 / PorcentajeIva, 2)
	End Function

	''' <summary>
	''' Only the VAT share is rounded and the base is added unchanged, so a base of 100.004 at 21%
	''' gives 100.004 + 21.00 = 121.004. CImportesFactura compares this result with
	''' CalculoTotalSoloconIva by exact equality.
	''' </summary>
	Public Function CalculoTotalSoloconBase(ByVal BaseImpo As Double, ByVal PorcentajeIva As Double) As Double
		Return BaseImpo + Math.Round(BaseImpo * (PorcentajeIva / 100), 2)
	End Function

	''' <summary>
	''' Rebuilds the base from the VAT and adds the VAT back: 21 at 21% gives 100 + 21 = 121. A rate
	''' of 0 yields Infinity or NaN, as it does for the base.
	''' </summary>
	Public Function CalculoTotalSoloconIva(ByVal ImporteIva As Double, ByVal PorcentajeIva As Double) As Double
		Dim dBaseImponible As Double
		dBaseImponible = CalculoBaseImponibleSoloconIva(ImporteIva, PorcentajeIva)
		Return dBaseImponible + ImporteIva
	End Function

	''' <summary>
	''' With equal invoice and band totals, the result is True only for a base in [1, Total).
	''' Otherwise the result is True for a base of at least 1 that lies below both totals, or
	''' whenever the invoice total is below the band total. Example: invoice 150, band total 121 and
	''' base 130 fail the first test, and 150 &lt; 121 is false, so the result is False.
	''' </summary>
	Public Function PareceMejorLeidoBaseImpoQueTotalBase(ByVal TotalFactura As Double, ByVal Total As Double, ByVal BaseImpo As Double, ByVal PorcentajeIva As Double) As Boolean
		If TotalFactura = Total Then
			If BaseImpo < Total AndAlso BaseImpo >= 1.0# Then
				Return True
			Else
				Return False
			End If
		Else
			If BaseImpo < Total AndAlso BaseImpo < TotalFactura AndAlso BaseImpo >= 1.0# Then
				Return True
			Else
				If TotalFactura < Total Then
					Return True
				Else
					Return False
				End If
			End If
		End If
	End Function
	''' <summary>
	''' False when the base exceeds the invoice total, or when the VAT is below both the base and
	''' the invoice total. Invoice 121, VAT 21 and base 100 meet the second test, giving False.
	''' </summary>
	Public Function PareceMejorLeidoBaseImpoQueImporteIva(ByVal TotalFactura As Double, ByVal ImporteIva As Double, ByVal BaseImpo As Double, ByVal PorcentajeIva As Double) As Boolean
		If BaseImpo > TotalFactura OrElse ((ImporteIva < BaseImpo) AndAlso (ImporteIva < TotalFactura)) Then
			Return False
		Else
			Return True
		End If
	End Function
	''' <summary>
	''' With base 100 at 21% (VAT 21, total 121), the six calls give 100, 100, 21, 21, 121 and 121,
	''' each one overwriting the same local.
	''' </summary>
	Public Sub TestFuncionesCalculo()
		Dim dImporteIVa As Double = 0.0#
		Dim dPorcentajeIva As Double = 21.0#
		Dim dBaseImpo As Double = 100.0#
		Dim dIva As Double = Math.Round(dBaseImpo * (dPorcentajeIva / 100), 2)
		Dim dTotal As Double = dIva + dBaseImpo
		dImporteIVa = CalculoBaseImponibleSoloconIva(dIva, dPorcentajeIva)
		dImporteIVa = CalculoBaseImponibleSoloconTotal(dTotal, dPorcentajeIva)
		dImporteIVa = CalculoImporteIvaSoloconBase(dBaseImpo, dPorcentajeIva)
		dImporteIVa = CalculoImporteIvaSoloConTotal(dTotal, dPorcentajeIva)
		dImporteIVa = CalculoTotalSoloconBase(dBaseImpo, dPorcentajeIva)
		dImporteIVa = CalculoTotalSoloconIva(dIva, dPorcentajeIva)

	End Sub
	''' <summary>
	''' One 21% instance is reused, so the flags set by one ReCalcularCampos call carry into the
	''' next case.
	''' </summary>
	Public Sub TestCImportesFactura()
		Dim dImporteIVa As Double = 0.0#
		Dim dPorcentajeIva As Double = 21.0#
		Dim dBaseImpo As Double = 100.0#
		Dim dIva As Double = Math.Round(dBaseImpo * (dPorcentajeIva / 100), 2)
		Dim dTotal As Double = dIva + dBaseImpo
		Dim CBase As New BelraFen.CImportesFactura("General")

		CBase.BaseImponible = dBaseImpo
		CBase.ImporteIva = dIva
		CBase.TotalBaseImponible = dTotal
		CBase.ReCalcularCampos()

		CBase.BaseImponible = dBaseImpo
		CBase.ImporteIva = dIva
		CBase.TotalBaseImponible = 0.0#
		CBase.ReCalcularCampos()

		CBase.BaseImponible = 0.0#
		CBase.ImporteIva = dIva
		CBase.TotalBaseImponible = dTotal
		CBase.ReCalcularCampos()

		CBase.BaseImponible = dBaseImpo
		CBase.ImporteIva = 0.0#
		CBase.TotalBaseImponible = dTotal
		CBase.ReCalcularCampos()
		CBase.BaseImponible = 90.0#
		CBase.ImporteIva = dIva
		CBase.TotalBaseImponible = dTotal
		CBase.ReCalcularCampos()

		CBase.BaseImponible = dBaseImpo
		CBase.ImporteIva = 5.0#
		CBase.TotalBaseImponible = dTotal
		CBase.ReCalcularCampos()
		CBase.BaseImponible = dBaseImpo
		CBase.ImporteIva = dIva
		CBase.TotalBaseImponible = 125.0#
		CBase.ReCalcularCampos()
		CBase.BaseImponible = 90.0#
		CBase.ImporteIva = 5.0#
		CBase.TotalBaseImponible = dTotal
		CBase.ReCalcularCampos()
		CBase.BaseImponible = dBaseImpo
		CBase.ImporteIva = 5.0#
		CBase.TotalBaseImponible = 90.0#
		CBase.ReCalcularCampos()
		CBase.BaseImponible = 80.0#
		CBase.ImporteIva = dIva
		CBase.TotalBaseImponible = 125.0#
		CBase.ReCalcularCampos()
		CBase.ImporteIva = 4.0#
		CBase.TotalBaseImponible = 125.0#
		CBase.ReCalcularCampos()
		CBase.BaseImponible = 90.0#

	End Sub

End Module
