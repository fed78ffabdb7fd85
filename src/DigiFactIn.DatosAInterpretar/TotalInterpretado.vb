''' <summary>
''' Reads monetary amounts from text fragments whose separators may be misread, and adds them as
''' Doubles to Numeros when the caller marks the fragment as a total, otherwise to OtrosNumeros.
''' obtenerNumero first repairs space-separated shapes. It then runs ComprobarPrecio twice: once on
''' the space-split pieces and once on the whole fragment with spaces removed. So one amount can be
''' added twice. ComprobarPrecio tries a comma-decimal reading, a drop-last-character reading, an
''' apostrophe reading and a dot-grouped reading in turn. contieneNumero is set only by the first
''' two readings and is never reset here.
''' </summary>
Public Class TotalInterpretado
    Private m_numeros As New ArrayList()
    Private m_otrosNumeros As New ArrayList()
    Friend contieneNumero As Boolean = False

    'Propiedad para devolver, establecer el precio comprobado del valor buscado
    Property Numeros() As ArrayList
        Get
            Return Me.m_numeros
        End Get

        Set(ByVal Value As ArrayList)
            Me.m_numeros = Value
        End Set
    End Property

    Property OtrosNumeros() As ArrayList
        Get
            Return Me.m_otrosNumeros
        End Get

        Set(ByVal Value As ArrayList)
            Me.m_otrosNumeros = Value
        End Set
    End Property

    Friend Sub obtenerNumero(ByVal palabra As String, ByVal palabraTotal As Boolean)
        Dim dividirEuro As String()
        dividirEuro = palabra.Split(" "c)
        Dim cantidadIzquierda As Double
        'Para corregir el fallo al leer de los números debidos al puntos por ejemplo las comas o las comillas, para los cálculos con millones o billones
        'sin problemas de cifra mal leída por ejemplo en el caso de que solo se lean 2 cifras al principio de las millones
        If dividirEuro.Length > 1 AndAlso dividirEuro(1).Length = 2 AndAlso Integer.TryParse(dividirEuro(0), cantidadIzquierda) Then
            dividirEuro(0) = dividirEuro(0) + "," + dividirEuro(1)
            dividirEuro(1) = String.Empty
        ElseIf dividirEuro.Length = 3 AndAlso dividirEuro(1).Length = 3 AndAlso Integer.TryParse(dividirEuro(0), cantidadIzquierda) Then
            dividirEuro(2) = CorregirMoneda(dividirEuro(2))
            Dim cantidadFinal As Double
            If String.IsNullOrEmpty(dividirEuro(2)) = False AndAlso Double.TryParse(dividirEuro(2), cantidadFinal) AndAlso dividirEuro(2).Length <= 4 Then
                Dim palabraModificada = dividirEuro(0) & "." & dividirEuro(1) & "," & dividirEuro(2)
                ReDim dividirEuro(0)
                dividirEuro(0) = palabraModificada
                palabra = palabraModificada
            End If
        End If


        If palabraTotal = True Then
            Numeros.AddRange(ComprobarPrecio(dividirEuro))
            ReDim dividirEuro(0)
            dividirEuro(0) = palabra.Replace(" ", String.Empty)
            Numeros.AddRange(ComprobarPrecio(dividirEuro))
        Else
            OtrosNumeros.AddRange(ComprobarPrecio(dividirEuro))
            ReDim dividirEuro(0)
            dividirEuro(0) = palabra.Replace(" ", String.Empty)
            OtrosNumeros.AddRange(ComprobarPrecio(dividirEuro))
        End If
    End Sub

    ''' <summary>
    ''' Each piece is read independently, but a reading may borrow the next piece, and a piece
    ''' followed by one containing "%" is not taken as an amount.
    ''' </summary>
    Private Function ComprobarPrecio(ByVal dividirEuro() As String) As ArrayList
        Dim devolverPrecios As New ArrayList()
        Dim posicionDinero As Integer = 0

        For Each palabra As String In dividirEuro
            palabra = palabra.Replace(";"c, ","c)
            Dim cantidadDerecha As Double
            Dim cantidadIzquierda As Double
            Dim CadenaSinIniciales As String = ""
            ' Hyphens are removed only when there is no hyphen, or the first one sits at or before
            ' the comma. "-12,50" becomes "12,50", while "12,50-" keeps its hyphen.
            If palabra.IndexOf(",") + 1 > palabra.IndexOf("-") Then
                CadenaSinIniciales = palabra.Replace("-", String.Empty)
            Else
                CadenaSinIniciales = palabra
            End If
            CadenaSinIniciales = CadenaSinIniciales.Replace("_", String.Empty)
            CadenaSinIniciales = CadenaSinIniciales.Replace("—", String.Empty)
            CadenaSinIniciales = CadenaSinIniciales.Replace("/", String.Empty)
            CadenaSinIniciales = CadenaSinIniciales.Replace("€", String.Empty)
            Dim dividirComa() As String
            dividirComa = CadenaSinIniciales.Split(","c)
            Dim cantidadDecimal() As String
            'porque a veces no cogemos el útimo numero  de los decimales y puede ser un punto(caso pruebas2_3286) o un 0 (caso 25_44581)
            If dividirComa.Length > 1 Then
                cantidadDecimal = dividirComa(1).Split("."c)
                ' An empty decimal part is rebuilt from the next piece. For example, "12,"
                ' followed by "50" becomes "12.50".
                If cantidadDecimal(0) = "" And posicionDinero < dividirEuro.Length - 1 Then
                    CadenaSinIniciales = dividirComa(0) & "." & dividirEuro(posicionDinero + 1)
                End If
            ElseIf dividirComa(0).Contains(".") Then
                Dim totalSplit As String()
                totalSplit = dividirComa(0).Split("."c)
                ' A dot followed by exactly three characters, with no comma, is read as a
                ' thousands group. The next piece is then appended directly to it.
                If (totalSplit.Length > 1 AndAlso totalSplit(1).Length = 3) And posicionDinero < dividirEuro.Length - 1 Then
                    CadenaSinIniciales = dividirComa(0) & dividirEuro(posicionDinero + 1)
                End If
            End If
            'Cuando un número no viene con separador decimal por ejemplo 1000.00 pasa a  ser 10.00000 
            'Para corregir este problema en los casos, dónde por ejemplo en un supermercado han vendido 1000 kilos y 
            'el precio de kilo ha sido bajo( 0.00 por ejemplo, aunque también pueden haber céntimos)
            If dividirComa.Length > 1 AndAlso dividirComa(1).Length = 3 AndAlso dividirComa(1)(2) <> "%" AndAlso Double.TryParse(dividirComa(1).Substring(0, 2), cantidadDerecha) Then
                CadenaSinIniciales = CadenaSinIniciales.Replace("'", String.Empty)
                dividirComa = CadenaSinIniciales.Split(","c)
                dividirComa(1) = dividirComa(1).Substring(0, 2)
                CadenaSinIniciales = dividirComa(0) & "," & dividirComa(1)
                'Cuando un número no viene con separador decimal, por ejemplo 1.0050 pasa a  ser 1.005000 
            ElseIf dividirComa.Length > 1 AndAlso Not IsNothing(cantidadDecimal) AndAlso cantidadDecimal.Length > 1 AndAlso cantidadDecimal(1).Length = 2 AndAlso Double.TryParse(dividirComa(1), cantidadDerecha) AndAlso Integer.TryParse(dividirComa(0), cantidadIzquierda) Then
                CadenaSinIniciales = dividirComa(0) + cantidadDecimal(0) & "," & cantidadDecimal(1)
                dividirComa = cantidadDecimal
            End If

            Dim cantidad As Double
            ' Double.TryParse here uses the current culture's separators. Only two or four
            ' decimals are accepted, and the value is dropped when the next piece contains "%".
            If Double.TryParse(CadenaSinIniciales, cantidad) AndAlso dividirComa.Length > 1 AndAlso (dividirComa(1).Length = 2 OrElse dividirComa(1).Length = 4) Then
                If dividirEuro.Length > posicionDinero + 1 AndAlso dividirEuro(posicionDinero + 1).Contains("%") = False Then
                    contieneNumero = True
                    devolverPrecios.Add(cantidad)
                ElseIf dividirEuro.Length > posicionDinero + 1 Then
                Else
                    contieneNumero = True
                    devolverPrecios.Add(cantidad)
                End If
            ElseIf CadenaSinIniciales.Length > 0 Then
                Dim cantidad1 As Double
                ' The last character is dropped and the parse retried, unless that character is
                ' "%". This reading also needs a following piece without "%".
                If Double.TryParse(CadenaSinIniciales.Substring(0, CadenaSinIniciales.Length - 1), cantidad1) AndAlso CadenaSinIniciales(CadenaSinIniciales.Length - 1) <> "%" AndAlso dividirComa.Length > 1 AndAlso _
                    Double.TryParse(dividirComa(1), cantidadDerecha) AndAlso dividirEuro.Length > posicionDinero + 1 AndAlso dividirEuro(posicionDinero + 1).Contains("%") = False Then
                    contieneNumero = True
                    devolverPrecios.Add(cantidad1)
                Else
                    Dim contieneComilla As String() = CadenaSinIniciales.Split("'"c)
                    Dim cantidadIzquierdaComilla As Double
                    'Para corregir el fallo al leer de los números debidos al puntos por ejemplo las comas o las comillas, 
                    'para los cálculos con millones o billones
                    'sin problemas de cifra mal leída por ejemplo en el caso de que solo se lean 2 cifras al principio de las millones"
                    If contieneComilla.Length > 1 AndAlso contieneComilla(1).Length = 2 Then
                        Double.TryParse(contieneComilla(0), cantidadIzquierdaComilla)
                        Double.TryParse(contieneComilla(1), cantidadDerecha)
                        devolverPrecios.Add(cantidadIzquierdaComilla + (cantidadDerecha / 100))
                    Else
                        Dim DividirMillon As String() = CadenaSinIniciales.Split("."c)
                        Dim contador As Integer = 0
                        Dim comprobar As Boolean = True
                        For Each deMillon In DividirMillon
                            If deMillon.Length > 3 Then
                                comprobar = False
                                Exit For
                            End If
                        Next

                        ' This reading needs every dot group to be at most three characters and
                        ' the last group to be exactly two, which is read as cents.
                        If DividirMillon(DividirMillon.Length - 1).Length = 2 And comprobar Then

                            Dim cantidadMillones As Double = 0
                            Dim comprobarMillones As Boolean = True
                            For Each DeMillon1 In DividirMillon
                                If Double.TryParse(DeMillon1, cantidadDerecha) Then
                                    If contador < DividirMillon.Length - 1 Then
                                        ' Each group is weighted by a power of 1000 that falls
                                        ' from left to right. For example, "1.234.56" gives 1×1000
                                        ' + 234×1 + 56/100 = 1234.56. A group that does not parse
                                        ' discards the whole reading.
                                        cantidadMillones = cantidadMillones + (cantidadDerecha * (10 ^ (3 * (DividirMillon.Length - 2 - contador))))
                                    Else
                                        cantidadMillones = cantidadMillones + (cantidadDerecha / 100)
                                    End If
                                    contador = contador + 1
                                Else
                                    comprobarMillones = False
                                    Exit For
                                End If
                            Next
                            If comprobarMillones Then
                                devolverPrecios.Add(cantidadMillones)
                            End If
                        End If

                    End If
                End If
            End If
            posicionDinero = posicionDinero + 1
        Next
        Return devolverPrecios
    End Function

    ''' <summary>
    ''' Longer currency words are removed before their prefixes so that no fragment is left behind.
    ''' For example, "Euros" is removed before "Euro" and "Eur".
    ''' </summary>
    Private Function CorregirMoneda(ByVal dato As String) As String
        dato = dato.Replace("$", "")
        dato = dato.Replace("€", "")
        dato = dato.Replace("Euros", "")
        dato = dato.Replace("Euro", "")
        dato = dato.Replace("Eur", "")

        dato = dato.Replace("euros", "")
        dato = dato.Replace("euro", "")
        dato = dato.Replace("eur", "")

        dato = dato.Replace("EUROS", "")
        dato = dato.Replace("EURO", "")
        dato = dato.Replace("EUR", "")
        If String.IsNullOrEmpty(dato) = False AndAlso dato.Length > 1 Then
            ' A single trailing E or I (either case), or an uppercase G, is dropped from values
            ' longer than one character. For example, "56E" becomes "56".
            If dato.ToUpper.EndsWith("E") OrElse dato.EndsWith("G") OrElse dato.ToUpper.EndsWith("I") Then
                dato = dato.Substring(0, dato.Length - 1)
            End If
        End If
        Return dato
    End Function
End Class
