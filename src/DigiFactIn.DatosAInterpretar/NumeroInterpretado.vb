' Scans one text line, and sometimes the line after it, for invoice-number candidates and records
' each one in three parallel lists: the number, its line position and a weight. BuscarEnTabla
' first rewrites label variants to the word "Factura". With a pattern in formatoNumero, it checks
' words against that pattern through comprobarNumero and comprobarFormatoNumero. With no pattern,
' it takes the text after the "factura" word on the same line, or in the same column of the next
' line. The private posicion field is set at the start of each BuscarEnTabla call and is stored
' with every candidate. FacturaEncontrada and OtraFactura are both read and written, so their
' values carried between calls change what later calls record.
Imports System.Text.RegularExpressions

Public Class NumeroInterpretado
    Private m_facturaEncontrada As Boolean = False
    Private m_otraFactura As String = ""
    ''' <summary>
    ''' OtrasFacturas, PosicionOtrasFacturas and PesoOtrasFacturas are filled only through
    ''' guardarNumero, so the same index in each refers to one candidate. Replacing one list through
    ''' its setter breaks that alignment.
    ''' </summary>
    Private m_otrasFacturas As New ArrayList()
    Private m_posicionOtrasFacturas As New ArrayList()
    Private m_pesoOtrasFacturas As New ArrayList()
    ''' <summary>
    ''' Pattern used to match words. "!" or "$" accepts a digit, "?" accepts a letter, "*" accepts
    ''' any word as is, and every other character must match literally. Spaces split the pattern
    ''' into consecutive words. An empty value switches BuscarEnTabla to label-following mode.
    ''' </summary>
    Private m_formatoNumero As String = ""

    Property FacturaEncontrada() As Boolean
        Get
            Return Me.m_facturaEncontrada
        End Get

        Set(ByVal Value As Boolean)
            Me.m_facturaEncontrada = Value
        End Set
    End Property

    Property OtraFactura() As String
        Get
            Return Me.m_otraFactura
        End Get

        Set(ByVal Value As String)
            Me.m_otraFactura = Value
        End Set
    End Property

    Property OtrasFacturas() As ArrayList
        Get
            Return Me.m_otrasFacturas
        End Get

        Set(ByVal Value As ArrayList)
            Me.m_otrasFacturas = Value
        End Set
    End Property

    Property PosicionOtrasFacturas() As ArrayList
        Get
            Return Me.m_posicionOtrasFacturas
        End Get

        Set(ByVal Value As ArrayList)
            Me.m_posicionOtrasFacturas = Value
        End Set
    End Property

    Property PesoOtrasFacturas() As ArrayList
        Get
            Return Me.m_pesoOtrasFacturas
        End Get

        Set(ByVal Value As ArrayList)
            Me.m_pesoOtrasFacturas = Value
        End Set
    End Property

    Property formatoNumero() As String
        Get
            Return Me.m_formatoNumero
        End Get

        Set(ByVal Value As String)
            Me.m_formatoNumero = Value
        End Set
    End Property

    ''' <summary>
    ''' The return value is always 0; results are delivered only through the properties. lineaActual
    ''' becomes the position stored with every candidate: same-line finds use it, and next-line
    ''' finds use it plus 1.
    ''' </summary>
    Friend Function BuscarEnTabla(ByVal lineas As String(), ByVal posicionActual As Integer, ByVal siguienteLinea As String, ByVal lineaActual As Integer, _
        Optional ByVal CIFProveedor As String = "", Optional ByVal CIFCuentaExplotacion As String = "", Optional ByVal CodPostalProveedor As String = "", Optional ByVal CodPostalCuentaExplotacion As String = "") As Integer

        posicion = lineaActual
        'Inicializar el contador donde empieza la interpretación de los datos de la fatura del proveedor
        ' Eliminamos la primera parte de la línea con datos de la fatura (por ejemplo Prov.-Nº Factura-) y la reemplazamos por la palabra Factura
        Dim cadena As String


        Dim lineaDividida As String()
        Dim palabraFactura As String

        ' Buscamos el número de la factura a partir de la posición actual
        ' (por ejemplo si la palabra factura está en la posición 5, empezamos a partir de la 6)
        Dim cuentaRelacionamiento As Integer
        Dim posicionConCelda As Integer = -1
        Dim encontradoFactura As Boolean
        Dim encontradoRelacionamiento As Boolean
        ' Lines containing "I.V.A." are skipped entirely, and nothing is recorded for them.
        If lineas(posicionActual).Contains("I.V.A.") = False Then

            ' The replacements run in sequence, so a longer pattern must come before any shorter
            ' pattern it contains; otherwise the shorter removal would cut it first. Some entries
            ' map to "Factura" and the rest are removed.
            cadena = lineas(posicionActual).Replace("FACT. ABONO No", "Factura").Replace("fact. abono", "Factura") _
                .Replace("commercial invoice", "Factura").Replace("AFCTURA Ne", "Factura") _
                .Replace("FACRA", "Factura").Replace("Factura Nñmero", "Factura").Replace("Factura Numero", "Factura") _
                .Replace("Numero factura", "Factura").Replace("Factura 110", "Factura") _
                .Replace("URA NO", "Factura").Replace("Factoi-8", "Factura").Replace("Factra", "Factura").Replace("Factiria", "Factura") _
                .Replace("FzIch1-I-6", "Factura").Replace("F.ac:tura", "Factura").Replace("Eachra.r", "Factura") _
                .Replace("Eacf0rau", "Factura").Replace("Eachrau", "Factura") _
                .Replace("Fafcfura", "Factura").Replace("Fafctfura", "Factura").Replace("Fa7c7tu7r7a", "Factura").Replace("Fa7ctuf7a", "Factura").Replace("F actgra", "Factura") _
                .Replace("FacF-Irla", "Factura").Replace("FaCtu13", "Factura").Replace("F5cidi5", "Factura").Replace("Fabct0", "Factura").Replace("F6chir6f", "Factura").Replace("FF2ch-ir6", "Factura").Replace("Factu1 a", "Factura") _
                .Replace("F56tura", "Factura").Replace("F662Bra", "Factura").Replace("F56201a", "Factura").Replace("F66201a", "Factura").Replace("F5623ra", "Factura").Replace("FaEtEFsz", "Factura").Replace("FaEtfzij", "Factura").Replace("Fbtufra", "Factura").Replace("FaZt5f4fj", "Factura").Replace("Facttir8", "Factura").Replace("Factur3i", "Factura").Replace("Fac-tuir-zi", "Factura").Replace("EACTURA", "Factura").Replace("FacTEra", "Factura").Replace("Fac1ma", "Factura").Replace("Eactura", "Factura") _
                .Replace("Fra TIO", "Factura").Replace("N8 DE ", "").Replace("NI, DE ", "").Replace("NP DE ", "") _
                .Replace("NT DE ", "").Replace("Nu DE ", "").Replace("N DE ", "").Replace("Na DE ", "") _
                .Replace("No .", "").Replace("N. ", "").Replace("i N0 ", "").Replace("TMN0 ", "").Replace("i ij ", "").Replace(": ij ", "").Replace("j N5", "").Replace(", N5", "").Replace("i No ", "").Replace("I No ", "").Replace(";- NO ", "") _
                .Replace(",, Na ", "").Replace(", NO", "").Replace(", N", "") _
                .Replace("I N5", "").Replace("1N5 ", "").Replace("No. ", "").Replace("No ", "").Replace("No", "").Replace("N ", "").Replace("N.- ", "") _
                .Replace(".N0 ", "").Replace(",N0 ", "").Replace("N0 ", "").Replace("NS ", "").Replace("N9 ", "") _
                .Replace("N.0 ", "").Replace("Nu ", "").Replace(" NO ", "") _
                .Replace("NO ", "").Replace("NQ ", "").Replace("of,", "").Replace("ht,", "").Replace("mo", "").Replace("Num ", "").Replace("m ", "").Replace("DO ", "").Replace("HO ", "") _
                .Replace("NB ", "").Replace("Num. ", "").Replace("rio", "").Replace("rIo ", "") _
                .Replace("m0 ", "").Replace("u9 ", "").Replace("mim,", "").Replace("mim.", "").Replace(",. ", "") _
                .Replace("mm. ", "").Replace("r1o ", "") _
                .Replace("NP ", "").Replace("f31j ", "").Replace("N0", "").Replace("m0. ", "").Replace("uo. ", "").Replace("ND ", "").Replace("N5 ", "").Replace("N67", "").Replace("NFL", "") _
                .Replace("Nb ", "").Replace("ENO", "").Replace("NWo ", "").Replace("uo ", "").Replace("ao ", "").Replace("uu ", "").Replace("TNF ", "").Replace("ING ", "").Replace("r19 ", "").Replace("rP ", "").Replace("Ho ", "").Replace("HS ", "").Replace("N2 ", "").Replace("Receptor Factura", "").Replace("Data Factura", "").Trim(" "c)

            ' The looser forms "Fact", "Fra " and "fra." are tried only when no earlier
            ' replacement produced "Factura". If they ran unconditionally, an existing "Factura"
            ' would become "Facturaura".
            If cadena.Contains("Factura") = False Then
                cadena = cadena.Replace("Fact", "Factura").Replace("Fra ", "Factura").Replace("fra.", "Factura").Trim(" "c)

            End If
            'Separamos los diferentes datos que hay en la linea con el numero de factura (por ejemplo Factura habitual 201955)
            lineaDividida = cadena.Split(" "c)
            'Al reemplazar el numero de facutra del proveedor por la palabra factura simplemente nos quedamos con la palabra factura y el numero de factura = NumeroFactura = lineaDividida(1)
            palabraFactura = "factura"

            ' In VB each AndAlso pair binds before OrElse, so a word is skipped when it contains
            ' any of the non-empty supplier or account identifiers or postal codes. Every other
            ' word is checked as a non-invoice candidate, which gives it weight 1.
            If formatoNumero <> "" Then
                For Each palabra In lineaDividida
                    If String.IsNullOrEmpty(CIFProveedor) = False AndAlso palabra.Contains(CIFProveedor) OrElse _
                        String.IsNullOrEmpty(CIFCuentaExplotacion) = False AndAlso palabra.Contains(CIFCuentaExplotacion) OrElse _
                        String.IsNullOrEmpty(CodPostalProveedor) = False AndAlso palabra.Contains(CodPostalProveedor) OrElse _
                        String.IsNullOrEmpty(CodPostalCuentaExplotacion) = False AndAlso palabra.Contains(CodPostalCuentaExplotacion) Then
                    Else
                        comprobarNumero(palabra, False)
                    End If
                Next
            End If

            cuentaRelacionamiento = 0
            posicionConCelda = -1
            encontradoRelacionamiento = False

            ' In this second pass each word is checked again. The flag passed in is True only for
            ' words after the first word containing "factura", so only those get weight 0. The
            ' "factura" word itself is checked before the flag is set.
            For cuentaRelacionamiento = 0 To lineaDividida.Length - 1
                Dim ii As Integer = cuentaRelacionamiento
                If ii <= lineaDividida.Length - 1 Then
                    Dim palabraAnterior As String = lineaDividida(ii).ToLower
                    ' This is reset for every word, so after the loop it reflects only the last
                    ' word of the line.
                    encontradoFactura = False

                    If formatoNumero <> "" Then
                        If String.IsNullOrEmpty(CIFProveedor) = False AndAlso lineaDividida(cuentaRelacionamiento).Contains(CIFProveedor) OrElse _
                        String.IsNullOrEmpty(CIFCuentaExplotacion) = False AndAlso lineaDividida(cuentaRelacionamiento).Contains(CIFCuentaExplotacion) Then
                        Else
                            comprobarNumero(lineaDividida(cuentaRelacionamiento), encontradoRelacionamiento)
                        End If
                    End If


                    If palabraAnterior.Contains(palabraFactura) Then
                        encontradoRelacionamiento = True
                        encontradoFactura = True
                        cuentaRelacionamiento = ii
                    End If
                End If

                ' The Else branch runs only in label mode (no pattern) and only for a word
                ' containing "factura". posicionConCelda keeps the column of the last such word
                ' for the next-line lookup.
                If encontradoFactura = False OrElse formatoNumero <> "" Then
                Else
                    posicionConCelda = cuentaRelacionamiento

                    Dim remplazarFactura As String = ""

                    ' The index is found on the lowercased word but the substring is cut from the
                    ' original word, so case is preserved. For example, "Factura2019" leaves
                    ' "2019".
                    If lineaDividida(posicionConCelda).ToLower.IndexOf(palabraFactura) > -1 Then
                        remplazarFactura = lineaDividida(posicionConCelda).Substring(lineaDividida(posicionConCelda).ToLower.IndexOf(palabraFactura, 0))
                        remplazarFactura = remplazarFactura.Remove(0, palabraFactura.Length)
                    End If

                    ' The glued number is accepted only if it has a digit, no comma, and more than
                    ' two characters, and only while OtraFactura is empty. It is saved with weight
                    ' 2.
                    If remplazarFactura <> "" AndAlso Regex.IsMatch(remplazarFactura, "\d") AndAlso Not remplazarFactura.Contains(",") And remplazarFactura.Length > 2 And OtraFactura = "" And Not remplazarFactura.ToLower.Contains(palabraFactura) Then
                        guardarNumero(posicion, remplazarFactura, 2)
                        FacturaEncontrada = True
                    End If
                    If posicionConCelda < lineaDividida.Length - 1 Then
                        ' A "factura" word directly after a word containing "fecha" is not
                        ' followed, which keeps a date from being taken as the number. Column 0
                        ' has no previous word and is always allowed.
                        If posicionConCelda > 0 AndAlso Not lineaDividida(posicionConCelda - 1).ToLower.Contains("fecha") OrElse posicionConCelda = 0 Then
                            If OtraFactura = "" Then
                                Dim indiceCelda As Integer = posicionConCelda + 1
                                Dim palabraSiguiente As String = ""
                                ' Until something has been collected, any word enters the loop.
                                ' After that, only words with a digit, a lone "/", or
                                ' single-character words continue it.
                                While (indiceCelda < lineaDividida.Length AndAlso (Regex.IsMatch(lineaDividida(indiceCelda), "\d") OrElse (lineaDividida(indiceCelda).Contains("/") AndAlso lineaDividida(indiceCelda).Length = 1) _
                                       OrElse (lineaDividida(indiceCelda).Length = 1 OrElse palabraSiguiente = "")))

                                    ' And binds before OrElse, and the comma test applies to both
                                    ' alternatives. The first non-empty word is taken whatever it
                                    ' contains, and later words are taken only if they have no
                                    ' letters. For "Factura 2019 / 55 Total" this collects "2019 /
                                    ' 55" and stops at "Total".
                                    If (palabraSiguiente <> "" And Regex.IsMatch(lineaDividida(indiceCelda), "[A-Za-z]") = False _
                                        OrElse palabraSiguiente = "" And lineaDividida(indiceCelda) <> "") And lineaDividida(indiceCelda).Contains(",") = False Then
                                        palabraSiguiente = palabraSiguiente & " " & lineaDividida(indiceCelda)
                                    Else
                                        If lineaDividida(indiceCelda) = "" Then

                                        Else
                                            Exit While
                                        End If
                                    End If
                                    indiceCelda = indiceCelda + 1
                                End While
                                If palabraSiguiente <> "" And Regex.IsMatch(palabraSiguiente, "\d") Then
                                    guardarNumero(posicion, palabraSiguiente.Trim(" "c), 2)
                                    FacturaEncontrada = True
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' In VB, comparing a String with Nothing treats Nothing as "", so an empty next line
            ' is skipped as well as a missing one. A next line that has its own "factura" is also
            ' skipped, because it is a separate label.
            If siguienteLinea <> Nothing AndAlso siguienteLinea.ToLower.Contains(palabraFactura) = False Then
                If encontradoRelacionamiento Then
                    If String.IsNullOrEmpty(formatoNumero) = False Then
                        ' This pass splits the next line on tabs, not spaces, and checks only the
                        ' two identifiers, not the postal codes. Its words are checked as invoice
                        ' candidates.
                        For Each palabra In siguienteLinea.Trim.Split(vbTab)
                            If String.IsNullOrEmpty(CIFProveedor) = False AndAlso palabra.Contains(CIFProveedor) = True OrElse _
                            String.IsNullOrEmpty(CIFCuentaExplotacion) = False AndAlso palabra.Contains(CIFCuentaExplotacion) = True Then
                            Else
                                comprobarNumero(palabra, True)
                            End If
                        Next
                    Else
                        Dim candidato As String = siguienteLinea
                        ' The word in the next line's column that matches the label's column is
                        ' preferred. If it has no digit and at least two words follow it, the next
                        ' word is appended. For example, column 1 of "Num A 123 x" gives "A123".
                        ' Without a column, the whole line is the candidate.
                        If posicionConCelda >= 0 Then
                            Dim siguienteLineaPalabras() As String = siguienteLinea.Split(" "c)
                            If siguienteLineaPalabras.Length > posicionConCelda Then
                                candidato = siguienteLineaPalabras(posicionConCelda)
                                If Regex.IsMatch(candidato, "[0-9]") = False And posicionConCelda + 1 < siguienteLineaPalabras.Length - 1 Then
                                    candidato = candidato + siguienteLineaPalabras(posicionConCelda + 1)
                                End If
                            End If
                        End If
                        If Regex.IsMatch(candidato, "\d") And Not candidato.Contains(",") Then
                            ' Saved at posicion + 1 with weight 3, because it came from the
                            ' following line.
                            guardarNumero(posicion + 1, candidato, 3)
                        End If
                    End If
                End If
            End If
            ' This marks the invoice as found when a number was already known from OtraFactura and
            ' the line's last word held the label.
            If FacturaEncontrada = False AndAlso OtraFactura <> "" AndAlso encontradoFactura Then
                FacturaEncontrada = True
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Callers pass FacturaEncontrada by reference. VB copies a property argument back after the
    ''' call, so the property is updated through that copy.
    ''' </summary>
    Private Sub comprobarNumero(ByVal palabra As String, ByVal palabraFactura As Boolean)
        Dim PalabraSinEspacio() As String
        'Comprobamos sin y con espacios firn las palabras según el formato
        If m_formatoNumero.Split(" "c).Length = 1 Then
            ReDim Preserve PalabraSinEspacio(0)
            PalabraSinEspacio(0) = palabra.Replace(" ", String.Empty)
            comprobarFormatoNumero(FacturaEncontrada, PalabraSinEspacio, m_formatoNumero, palabraFactura)

            PalabraSinEspacio = palabra.Split(" "c)
            comprobarFormatoNumero(FacturaEncontrada, PalabraSinEspacio, m_formatoNumero, palabraFactura)

        ElseIf m_formatoNumero.Split(" "c).Length > 1 Then
            ' With a multi-word pattern, the whole input is checked first. After that, every run
            ' of consecutive words as long as the pattern, joined by single spaces, is checked.
            ' For a two-word pattern, "X A 12" gives "X A" and "A 12".
            ReDim Preserve PalabraSinEspacio(0)
            PalabraSinEspacio(0) = palabra
            comprobarFormatoNumero(FacturaEncontrada, PalabraSinEspacio, m_formatoNumero, palabraFactura)

            Dim PalabraDividida() As String
            PalabraDividida = palabra.Split(" "c)
            Dim indicePosicionPalabra As Integer = 0
            Dim PalabraSinEspacioModificada() As String
            Dim cadenaFinal As String

            'para ver si todas las palabras forman una solo 
            'y comprobarla como por ejemplo "Nº: "
            For posicionActual = 0 To PalabraDividida.Length - 1
                cadenaFinal = ""
                If PalabraDividida.Length > posicionActual + m_formatoNumero.Split(" "c).Length - 1 Then
                    For lineaAcumulada = 0 To m_formatoNumero.Split(" "c).Length - 1
                        If lineaAcumulada = 0 Then
                            cadenaFinal = PalabraDividida(posicionActual + lineaAcumulada)
                        Else
                            cadenaFinal = cadenaFinal & " " & PalabraDividida(posicionActual + lineaAcumulada)
                        End If
                    Next
                    ReDim Preserve PalabraSinEspacioModificada(indicePosicionPalabra)
                    PalabraSinEspacioModificada(indicePosicionPalabra) = cadenaFinal
                    indicePosicionPalabra = indicePosicionPalabra + 1
                End If
            Next
            ' This stays Nothing when the input has fewer words than the pattern, and in that case
            ' the window check is skipped.
            If IsNothing(PalabraSinEspacioModificada) = False Then
                comprobarFormatoNumero(FacturaEncontrada, PalabraSinEspacioModificada, m_formatoNumero, palabraFactura)
            End If

        End If
    End Sub

    Private Sub comprobarFormatoNumero(ByRef facturaHallada As Boolean, ByVal PalabraSinEspacio() As String, ByVal formato As String, ByVal palabraFactura As Boolean)
        Dim SoloPalabras() As String
        Dim indiceEntrada As Integer = 0
        ' The incoming state is remembered so that a True flag is never turned back to False by
        ' this call.
        Dim facturaPrevia As Boolean = facturaHallada
        For Each palabra As String In PalabraSinEspacio
            'Esta parte solo buscará dinámicamente si la anterior no ha llegado a la longitud buscada 
            Dim j As Integer = 1
            ' An entry shorter than the pattern gets the following entries glued on until it is
            ' long enough. For a six-character pattern, entries "20", "19", "55" give "201955" for
            ' the first entry and "1955" for the second.
            While palabra.Length < formato.Length And indiceEntrada + j < PalabraSinEspacio.Length
                palabra = palabra & PalabraSinEspacio(indiceEntrada + j)
                j = j + 1
            End While

            Dim haySoloPalabra As Integer = 0
            ' Unless the pattern itself contains ":", each entry is split at colons so that a
            ' label like "Factura:2019" is checked part by part.
            If formato.Split(":"c).Length = 1 Then
                SoloPalabras = palabra.Split(":"c)
            Else
                ReDim Preserve SoloPalabras(0)
                SoloPalabras(0) = palabra
            End If
            Dim contadorForm = 0
            Dim contadorForm2 = 0
            Dim numeroLeido As String = ""
            'En este bucle comprobamos el formato dl número
            For Each sinEspacio In SoloPalabras
                contadorForm = 0
                contadorForm2 = 0
                Dim minuscula As String = sinEspacio.ToLower
                ' This marks the entry as containing a label. The mark affects only the
                ' longer-than-pattern branch, where it gives later matching parts weight 0.
                If minuscula.Contains("factura") Or minuscula.Contains("fra") Then
                    haySoloPalabra = 1
                End If
                ' Each call swaps one commonly confused pair of characters, but only at positions
                ' where the pattern expects the other kind (digit or letter). The pattern
                ' therefore decides which reading of a character is kept.
                recomponerPalabraConFormatoNumero(formato, sinEspacio, "S"c, "8"c)
                recomponerPalabraConFormatoNumero(formato, sinEspacio, "0"c, "O"c)
                recomponerPalabraConFormatoNumero(formato, sinEspacio, "O"c, "0"c)
                recomponerPalabraConFormatoNumero(formato, sinEspacio, "1"c, "l"c)
                recomponerPalabraConFormatoNumero(formato, sinEspacio, "2"c, "Z"c)
                recomponerPalabraConFormatoNumero(formato, sinEspacio, "3"c, "B"c)
                recomponerPalabraConFormatoNumero(formato, sinEspacio, "7"c, "?"c)
                recomponerPalabraConFormatoNumero(formato, sinEspacio, "I"c, "|"c)
                DatosInterpretados.comprobarSignos(formato, sinEspacio, "/", "I")
                DatosInterpretados.comprobarSignos(formato, sinEspacio, "/", "1")
                DatosInterpretados.comprobarSignos(formato, sinEspacio, "/", "!")
                DatosInterpretados.comprobarSignos(formato, sinEspacio, "-", "—")
                'No se permite ' ?
                If formato.Contains("'") = False Then
                    sinEspacio = sinEspacio.Replace("'", String.Empty)
                End If

                ' With "*" in the pattern, every part is recorded unconditionally. The found flag
                ' is set only for the exact pattern "!*" when the part is numeric.
                If formato.Contains("*") Then
                    facturaHallada = False
                    numeroLeido = sinEspacio
                    If formato = "!*" AndAlso IsNumeric(sinEspacio) Then
                        facturaHallada = True
                    End If
                    If palabraFactura Then
                        guardarNumero(posicion, numeroLeido, 0)
                    Else
                        guardarNumero(posicion, numeroLeido, 1)
                    End If

                ElseIf sinEspacio.Length = formato.Length Then
                    'pasamos a cambiar el vaor formateado inicial con los posibles caracteres mal detectados 
                    'y mal traducidos del número ya formateado

                    numeroLeido = sinEspacio

                    ' Position-by-position match: a digit satisfies "!" or "$", a letter satisfies
                    ' "?", and any other character must equal the pattern character. The first
                    ' mismatch zeroes the count, so only a full match reaches the pattern length.
                    ' For example, "A-2019" matches "A-!!!!".
                    For Each caracter As Char In sinEspacio

                        If Char.IsDigit(caracter) Then
                            If formato(contadorForm) = "!" OrElse formato(contadorForm) = "$" Then
                                contadorForm2 = contadorForm2 + 1
                                contadorForm = contadorForm + 1
                                Continue For
                            End If
                        End If
                        If Char.IsLetter(caracter) And formato(contadorForm) = "?" Then
                            contadorForm2 = contadorForm2 + 1
                        ElseIf formato(contadorForm) = caracter Then
                            contadorForm2 = contadorForm2 + 1
                        Else
                            contadorForm2 = 0
                            Exit For
                        End If
                        contadorForm = contadorForm + 1
                    Next
                    ' Only an invoice-context match sets the found flag and gets weight 0;
                    ' otherwise the part gets weight 1. Exit For stops checking the remaining
                    ' parts of this entry.
                    If contadorForm2 = formato.Length And formato.Length > 0 Then
                        If palabraFactura Then
                            facturaHallada = True
                            guardarNumero(posicion, numeroLeido, 0)
                            Exit For
                        Else
                            guardarNumero(posicion, numeroLeido, 1)
                            Exit For
                        End If
                    Else
                        facturaHallada = False
                    End If

                ElseIf sinEspacio.Length > formato.Length Then
                    Dim Inicio As Boolean = False
                    Dim contadorFormIgual As Integer = 0
                    Dim contadorSinEspacio As Integer = 0
                    numeroLeido = ""
                    ' This searches a longer part for a section that matches the pattern.
                    ' Characters are skipped, always compared against the first pattern position,
                    ' until the first match starts the capture. After that, a mismatch aborts. For
                    ' pattern "!!!!", "ref2019x" yields "2019".
                    For Each caracter As Char In sinEspacio
                        ' Before each character is compared, an "O" is turned into "0" if it sits
                        ' where the pattern expects a digit.
                        recomponerPalabraConFormatoNumeroIndice(formato, sinEspacio, "0"c, "O"c, contadorFormIgual, contadorSinEspacio)
                        caracter = sinEspacio(contadorSinEspacio)
                        ' The capture ends once the pattern has been consumed. This compares
                        ' against the formatoNumero property, which holds the same value as
                        ' formato in every call here.
                        If formatoNumero.Length <= contadorFormIgual Then
                            Exit For
                        End If
                        If Char.IsDigit(caracter) AndAlso (formato(contadorFormIgual) = "!" OrElse formato(contadorFormIgual) = "$") Then
                            contadorForm2 = contadorForm2 + 1
                        ElseIf Char.IsLetter(caracter) And formato(contadorFormIgual) = "?" Then
                            contadorForm2 = contadorForm2 + 1
                        ElseIf formato(contadorFormIgual) = caracter Then
                            contadorForm2 = contadorForm2 + 1
                        ElseIf Inicio = True Then
                            contadorForm2 = 0
                            Exit For
                        End If
                        If contadorForm2 = 1 Then
                            Inicio = True
                        End If
                        If Inicio = True Then
                            If numeroLeido = "" Then
                                numeroLeido = caracter
                            Else
                                numeroLeido = numeroLeido & caracter
                            End If
                            contadorFormIgual = contadorFormIgual + 1
                        End If
                        contadorSinEspacio = contadorSinEspacio + 1
                    Next
                    ' A match here records the number but never sets the found flag, unlike an
                    ' exact-length match.
                    If contadorForm2 = formato.Length And formato.Length > 0 Then
                        If palabraFactura Or haySoloPalabra = 1 Then
                            guardarNumero(posicion, numeroLeido, 0)
                            haySoloPalabra = 2
                            Exit For
                        ElseIf palabraFactura Then
                            Exit For
                        Else
                            guardarNumero(posicion, numeroLeido, 1)
                            Exit For
                        End If
                    Else
                        facturaHallada = False
                    End If

                End If
            Next
            ' Once the invoice is found, the remaining entries are not checked.
            If facturaHallada Then
                Exit For
            End If
            indiceEntrada = indiceEntrada + 1
        Next
        If facturaPrevia Then facturaHallada = True
    End Sub

    ''' <summary>
    ''' This is the only writer of the three lists, so they always stay the same length.
    ''' </summary>
    Private Sub guardarNumero(ByVal posicion As Integer, ByVal numero As String, ByVal peso As Integer)
        PosicionOtrasFacturas.Add(posicion)
        OtrasFacturas.Add(numero)
        PesoOtrasFacturas.Add(peso)
    End Sub

    ''' <summary>
    ''' Set at the start of BuscarEnTabla and read by every save made during that call.
    ''' </summary>
    Private posicion As Integer


    ''' <summary>
    ''' This walks every occurrence of caracterError, and posicionMayor tracks the absolute index
    ''' inside palabra. A replaced character keeps its index, and the search restarts just after it.
    ''' For pattern "!!!!", the call with "0" and "O" turns "2O19" into "2019". Positions beyond the
    ''' pattern length are never changed.
    ''' </summary>
    Private Sub recomponerPalabraConFormatoNumero(ByVal formato As String, ByRef palabra As String, ByVal caracter As Char, ByVal caracterError As Char)
        Dim palabraAuxiliar As String
        Dim posicionMayor As Integer = 0
        Dim posicionMenor As Integer
        palabraAuxiliar = palabra
        While palabraAuxiliar.IndexOf(caracterError) > -1
            posicionMenor = palabraAuxiliar.IndexOf(caracterError)
            posicionMayor = posicionMayor + posicionMenor

            If posicionMayor <> -1 AndAlso posicionMayor < formato.Length AndAlso formato(posicionMayor) = "!" And Char.IsDigit(caracter) And Char.IsLetter(palabra(posicionMayor)) Then
                palabra = palabra.Remove(posicionMayor, 1).Insert(posicionMayor, caracter)
            ElseIf posicionMayor <> -1 AndAlso posicionMayor < formato.Length AndAlso formato(posicionMayor) = "?" And Char.IsLetter(caracter) And Char.IsDigit(palabra(posicionMayor)) Then
                palabra = palabra.Remove(posicionMayor, 1).Insert(posicionMayor, caracter)
            Else
                posicionMayor = posicionMayor + 1
            End If
            palabraAuxiliar = palabra.Substring(posicionMayor)
        End While
    End Sub

    ''' <summary>
    ''' This is the single-position form used during the capture scan. The indices are passed by
    ''' value, so only palabra changes.
    ''' </summary>
    Private Sub recomponerPalabraConFormatoNumeroIndice(ByVal formato As String, ByRef palabra As String, ByVal caracter As Char, ByVal caracterError As Char, ByVal indiceFormato As Integer, ByVal indicePalabra As Integer)

        If formato.Length > indiceFormato AndAlso formato(indiceFormato) = "!" And Char.IsDigit(caracter) And palabra.Length > indicePalabra AndAlso palabra(indicePalabra) = caracterError Then
            palabra = palabra.Remove(indicePalabra, 1)
            palabra = palabra.Insert(indicePalabra, caracter)
        ElseIf formato.Length > indiceFormato AndAlso formato(indiceFormato) = "?" And Char.IsLetter(caracter) And palabra.Length > indicePalabra AndAlso palabra(indicePalabra) = caracterError Then
            palabra = palabra.Remove(indicePalabra, 1)
            palabra = palabra.Insert(indicePalabra, caracter)
        End If
    End Sub

End Class
