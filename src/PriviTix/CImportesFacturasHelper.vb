''' <summary>
''' Rates are percentages, so 21 means 21%. The fraction is used without rounding, so
''' 10.5 gives 0.105. Results are rounded to 2 places with Math.Round's default rounding
''' to even.
''' </summary>
Module CImportesFacturasHelper

    Public Function CalculoImporteIvaSoloConTotal(Total As Double, PorcentajeIva As Double) As Double


        ' Example: total 121 at 21 gives 121 / 1.21 = 100, then 100 × 0.21 = 21.00.
        Return Math.Round(((Total / (1 + (PorcentajeIva / 100))) * (PorcentajeIva / 100)), 2)

    End Function

    Public Function CalculoImporteIvaSoloconBase(BaseImpo As Double, PorcentajeIva As Double) As Double

        ' Example: base 100 at 21 gives 21.00.
        Return Math.Round(BaseImpo * (PorcentajeIva / 100), 2)

    End Function

    Public Function CalculoBaseImponibleSoloconTotal(Total As Double, PorcentajeIva As Double) As Double

        ' Example: total 121 at 21 gives 121 / 1.21 = 100.00.
        Return Math.Round((Total / (1 + (PorcentajeIva / 100))), 2)

    End Function

    Public Function CalculoBaseImponibleSoloconIva(PImporteIVa As Double, PorcentajeIva As Double) As Double

        ' Like the other functions, this one uses the unrounded rate. Example: 21 × 100 /
        ' 21 = 100. A rate of 0 gives Infinity, or NaN when the amount is also 0, not an
        ' exception.
        Return Math.Round((PImporteIVa * 100) / PorcentajeIva, 2)

    End Function

    Public Function CalculoTotalSoloconBase(BaseImpo As Double, PorcentajeIva As Double) As Double

        ' Only the VAT part is rounded; the base is added as given. Example: 100 + 21 = 121.
        Return BaseImpo + Math.Round(BaseImpo * (PorcentajeIva / 100), 2)

    End Function

    Public Function CalculoTotalSoloconIva(ImporteIva As Double, PorcentajeIva As Double) As Double

        Dim BaseImpo As Double = CalculoBaseImponibleSoloconIva(ImporteIva, PorcentajeIva)

        ' The rounded base plus the VAT as given. Example: VAT 21 at 21 gives 100 + 21 = 121.
        Return BaseImpo + ImporteIva

    End Function

    'Determinamos que Base Imponible leida por la ocr parece mejror lecutar que Total Base Imponible
    'Solo se produce si la base imponible es menor que el total
    'Pero si las dos son menores que el total hay que pensar que una es el base imponible y la otra la suman de bases imponible. Por lo que suponemos que el minimo sera mas probable que sea la base imponible
    Public Function PareceMejorLeidoBaseImpoQueTotalBase(TotalFactura As Double, Total As Double, BaseImpo As Double, PorcentajeIva As Double) As Boolean

        'Caso especial en el que TotalibroFactura es igual que el total calculado
        If TotalFactura = Total Then
            ' When both totals are exactly equal as Double values, a base counts only if it is at
            ' least 1 and below the total. Values under 1 are treated as not read.
            If BaseImpo < Total AndAlso BaseImpo >= 1 Then
                Return True
            Else
                Return False
            End If
        Else
            'Caso normal en el que TotalibroFactura NO es igual que el total calculado

            'Si Total es mayor que  la base imponible
            'Pero a su vez la base imponible sea menor que el total TotalFactura
            'Entonces el total es prematura por lo que tenemos que recalcularlo basandonos en la base impsible

            If ((Total > BaseImpo AndAlso BaseImpo < TotalFactura) AndAlso BaseImpo >= 1) OrElse (TotalFactura < Total) Then
                ' This is also reached whenever TotalFactura is below Total, whatever the base.
                Return True
            End If
        End If

        Return False

    End Function

    'Detgerminamos si la leidda por la ocr por la ia parece mejror la leida que la de impote Iva
    'Si esta sale es porque posiblemente iva sea erronea. 
    'Lo lgico es pensar que iva debe ser siempre inferior a la base imponible y al Total de factura.
    'Si llega un iva superior y este iva correcto puesto que es leido. En la mayoria de los casos lo que ocurre es una lectura erronea de la base imponible
    Public Function PareceMejorLeidoBaseImpoQueImporteIva(TotalFactura As Double, ImporteIva As Double, BaseImpo As Double, PorcentajeIva As Double) As Boolean

        ' Returns False when the base exceeds the invoice total or the VAT is below both amounts.
        ' Example: total 121, VAT 21, base 100 gives False, while VAT 150 gives True.
        If BaseImpo > TotalFactura OrElse
           (ImporteIva < BaseImpo AndAlso ImporteIva < TotalFactura) Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Results are assigned but never compared. For base 100 at 21%, every call returns 100, 21 or
    ''' 121.
    ''' </summary>
    Public Sub TestFuncionesCalculo()


        Dim TotDiferencia As Double = 0

        Dim PorcentajeIva As Double = 21
        Dim BaseImpo As Double = 100
        Dim Iva As Double = Math.Round((BaseImpo * (PorcentajeIva / 100)), 2)
        Dim Total As Double = Iva + BaseImpo

        TotDiferencia = CalculoBaseImponibleSoloconIva(Iva, PorcentajeIva)
        TotDiferencia = CalculoBaseImponibleSoloconTotal(Total, PorcentajeIva)
        TotDiferencia = CalculoImporteIvaSoloconBase(BaseImpo, PorcentajeIva)
        TotDiferencia = CalculoImporteIvaSoloConTotal(Total, PorcentajeIva)
        TotDiferencia = CalculoTotalSoloconBase(BaseImpo, PorcentajeIva)
        TotDiferencia = CalculoTotalSoloconIva(Iva, PorcentajeIva)


    End Sub

    Public Sub TestCImportesFactura()

        Dim TotDiferencia As Double = 0

        Dim PorcentajeIva As Double = 21
        Dim BaseImpo As Double = 100
        Dim Iva As Double = Math.Round((BaseImpo * (PorcentajeIva / 100)), 2)
        Dim Total As Double = Iva + BaseImpo

        Dim cImp As New CImportesFactura("General")

        'Empezamos con todos los datos OK
        cImp.BaseImponible = BaseImpo
        cImp.ImporteIva = Iva
        cImp.TotalBaseImponible = Total

        cImp.ReCalcularCampos()

        'BI + Iva -> Tot
        cImp.BaseImponible = BaseImpo
        cImp.ImporteIva = Iva
        cImp.TotalBaseImponible = 0

        cImp.ReCalcularCampos()

        'Tot + Iva -> BI
        cImp.BaseImponible = 0
        cImp.ImporteIva = Iva
        cImp.TotalBaseImponible = Total

        cImp.ReCalcularCampos()

        'BI + Tot -> Iva
        cImp.BaseImponible = BaseImpo
        cImp.ImporteIva = 0
        cImp.TotalBaseImponible = Total

        cImp.ReCalcularCampos()

        'Todos los datos abren Error
        cImp.BaseImponible = 90
        cImp.ImporteIva = Iva
        cImp.TotalBaseImponible = Total

        cImp.ReCalcularCampos()

        'BI correcta
        cImp.BaseImponible = BaseImpo
        cImp.ImporteIva = 5
        cImp.TotalBaseImponible = Total

        cImp.ReCalcularCampos()

        'Tot correcto
        cImp.BaseImponible = BaseImpo
        cImp.ImporteIva = Iva
        cImp.TotalBaseImponible = 125

        cImp.ReCalcularCampos()

        'BI y Tot correctos
        cImp.BaseImponible = 90
        cImp.ImporteIva = 5
        cImp.TotalBaseImponible = Total

        cImp.ReCalcularCampos()

        'Iva y Tot correctos
        cImp.BaseImponible = BaseImpo
        cImp.ImporteIva = 5
        cImp.TotalBaseImponible = 90

        cImp.ReCalcularCampos()

        'BI y Iva correctos
        cImp.BaseImponible = 80
        cImp.ImporteIva = Iva
        cImp.TotalBaseImponible = 125

        cImp.ReCalcularCampos()

        'TodoMal
        cImp.ImporteIva = 4
        cImp.TotalBaseImponible = 125

        cImp.ReCalcularCampos()


        cImp.BaseImponible = 90


    End Sub

End Module
