' Tests for DatosInterpretados.InterpretarLinea, run line by line through a helper. They check how
' invoice numbers go to OtrasFacturas and dates go to OtrasFechas with a weight and line position.
' Totals go to Numeros, and the other amounts go to OtrosNumeros. Several cases cover OCR
' misreads: split amounts, letters in place of digits or separators, and numbers glued to labels
' or currency words. The formatoFecha, formatoNumero and CIFProveedor options are set on the
' object before the lines are read.
Imports System.Globalization
Imports System.Threading
Imports DigiFactIn.DatosAInterpretar
Imports Xunit

Public Class DigiFactInDatosAInterpretarTests
    Public Sub New()
        ' Amounts and dates are read with the current culture: Spanish on the desks the program serves.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("es-ES")
    End Sub

    ''' <summary>
    ''' Lines are interpreted in order with a second argument of 1. The same object is returned, so
    ''' options set in a With initializer apply to every line.
    ''' </summary>
    Private Shared Function Interpretar(datos As DatosInterpretados, ParamArray lineas() As String) As DatosInterpretados
        datos.Lineas = lineas
        For i As Integer = 0 To lineas.Length - 1
            datos.InterpretarLinea(i, 1)
        Next
        Return datos
    End Function

    <Fact>
    Public Sub InterpretarLinea_FindsNumberDateAndAmounts()
        Dim d = Interpretar(New DatosInterpretados, "Factura A-2024-153", "Fecha 15/03/2024", "Base imponible 1.000,00", "IVA 21% 210,00", "TOTAL 1.210,00 €")
        Assert.Contains("A-2024-153", d.OtrasFacturas.Cast(Of String))
        Assert.Equal(New Object() {"15/03/2024"}, d.OtrasFechas.ToArray())
        ' The date follows "Fecha" and gets weight 0. Its position is 1 because it is on the
        ' second line, index 1.
        Assert.Equal(0, d.PesoOtrasFechas(0))
        Assert.Equal(1, d.PosicionOtrasFechas(0))
        ' The TOTAL line adds 1210 twice and the base line adds 1000 twice. These duplicates are
        ' part of the expected result.
        Assert.Equal(New Object() {1210.0R, 1210.0R}, d.Numeros.ToArray())
        Assert.Equal(New Object() {1000.0R, 1000.0R, 210.0R}, d.OtrosNumeros.ToArray())
    End Sub

    <Fact>
    Public Sub Amounts_SplitNumberIsRepaired_RateIsNotAnAmount()
        ' "1 234 56€" is rebuilt as 1234.56. The 21 of "21%" is a rate and is not kept, while 4,00
        ' is kept.
        Dim d = Interpretar(New DatosInterpretados, "TOTAL 1 234 56€", "IVA 21% 4,00")
        Assert.Contains(1234.56R, d.Numeros.Cast(Of Double))
        Assert.DoesNotContain(21.0R, d.OtrosNumeros.Cast(Of Double))
        Assert.Contains(4.0R, d.OtrosNumeros.Cast(Of Double))
    End Sub

    <Fact>
    Public Sub Amounts_DecimalsSplitOffAreNotReadAgainAsCents()
        Dim d = Interpretar(New DatosInterpretados, "TOTAL 1234 56")
        ' Exactly one value is expected, so the 56 is not also stored as a separate amount.
        Assert.Equal(New Object() {1234.56R}, d.Numeros.ToArray())
    End Sub

    <Fact>
    Public Sub FormatoFecha_RestoresMisreadSeparators_AndWeighsUnlabelledDates()
        ' The misread "I" separators become "/". "3/4/2024", with a one-digit day and month, is
        ' not listed, and the one date found after "Vencimiento" weighs 1.
        Dim d = Interpretar(New DatosInterpretados With {.formatoFecha = "dd/MM/yyyy"}, "Vencimiento 15I04I2024 y 3/4/2024")
        Assert.Equal(New Object() {"15/04/2024"}, d.OtrasFechas.ToArray())
        Assert.Equal(1, d.PesoOtrasFechas(0))
    End Sub

    <Fact>
    Public Sub FormatoNumero_RepairsMisreadDigits_AndSkipsTheSupplierNif()
        ' "2O24-153" fits the pattern once its O is read as 0. "1111-222" also fits, but it equals
        ' CIFProveedor and is left out.
        Dim d = Interpretar(New DatosInterpretados With {.formatoNumero = "!!!!-!!!", .CIFProveedor = "1111-222"}, "Ref 2O24-153 1111-222")
        Assert.Contains("2024-153", d.OtrasFacturas.Cast(Of String))
        Assert.DoesNotContain("1111-222", d.OtrasFacturas.Cast(Of String))
    End Sub

    <Fact>
    Public Sub ShortLabel_NumberGluedToTheLabelIsRecordedAlone()
        Dim d = Interpretar(New DatosInterpretados, "Fra 2024153")
        ' The label "Fra" is a short one, and the digits after it are recorded with nothing else.
        Assert.Equal(New Object() {"2024153"}, d.OtrasFacturas.ToArray())
    End Sub

    <Fact>
    Public Sub FormatoNumero_PiecesAfterAColonAndMisreadOInALongerWord()
        ' In "12AX:1234" only the part after the colon fits "!!!!". In "Ref2O24x" the four
        ' characters with an O inside a longer word give 2024.
        Dim d = Interpretar(New DatosInterpretados With {.formatoNumero = "!!!!"}, "Ref 12AX:1234", "Pedido Ref2O24x")
        Assert.Contains("1234", d.OtrasFacturas.Cast(Of String))
        Assert.Contains("2024", d.OtrasFacturas.Cast(Of String))
    End Sub

    <Fact>
    Public Sub Amounts_SplitNumberEndingInTheCurrencyWordIsRepaired()
        Dim d = Interpretar(New DatosInterpretados, "TOTAL 1 234 56Euros")
        Assert.Contains(1234.56R, d.Numeros.Cast(Of Double))
    End Sub
End Class
