' Cleans up text in which digits may appear as look-alike letters, and turns it into either a date
' string or a number string; it also holds a plain record of identity, address and tax-period
' fields. EsFecha drives the date path. It tries DateTime.TryParse on cleaner and cleaner versions
' of its input, using EsNumero one character at a time and remplazarLetrasXNumeros on the whole
' string, and falls back to rebuilding day, month and year from fixed positions. The EsNumero
' overloads and EsNumeroEnteroConSigno share one cleaning sequence: trim trailing punctuation, map
' letters to digits, keep only number characters, then collapse separators into a single decimal
' comma. The module keeps no state, so its functions can be called in any order.
Imports GemBox.Pdf
''' <summary>
''' Holds identity, address and tax-year values as public fields with no validation; the strings
''' stay Nothing and periodoTributario stays 0 until a caller assigns them.
''' </summary>
Public Class CCuentaExplotacionSignPDF

    Public Tipo As String
    Public NIF As String
    Public Nombre As String
    Public Direccion As String
    Public CodPostal As String
    Public Ciudad As String
    Public Provincia As String
    Public periodoTributario As Int32  'año del tributo al que hace referencia

End Class

''' <summary>
''' Every function takes its string ByVal and returns a new string, so reassigning the parameter
''' inside never changes the caller's variable.
''' </summary>
Module Funciones

#Region "Funciones"

    ''' <summary>
    ''' Returns DateTime.ToShortDateString in the current culture as soon as any stage parses.
    ''' Otherwise it returns the cleaned leftover from the last stage, which may be empty or not a
    ''' date at all. Each parse sits in a Try with an empty Catch, so a failing stage simply hands
    ''' over to the next one.
    ''' </summary>
    Public Function EsFecha(ByVal dato As String) As String

        Try
            ' Puts spaces around every "de" so that text such as "5de marzo de2023" gets word
            ' breaks the culture-aware parser can use; spaces are removed again just below.
            If dato.Contains("de") Then
                dato = dato.Replace("de", " de ")
            End If
            Dim fechaVal As DateTime
            If DateTime.TryParse(dato, fechaVal) Then
                Return fechaVal.ToShortDateString
            End If
        Catch ex As Exception
        End Try

        ' A single leading punctuation, separator or symbol character is dropped, except ! and ¡,
        ' which the letter mapping later reads as 1.
        Dim AdmitidosPrincipio1 As String = "!¡"
        If dato.Length >= 1 Then
            If Char.IsPunctuation(dato.Chars(0)) Or Char.IsSeparator(dato.Chars(0)) Or Char.IsSymbol(dato.Chars(0)) Then
                If Not AdmitidosPrincipio1.Contains(Char.ToLower(dato.Chars(0))) Then
                    dato = dato.Substring(1)
                End If
            End If
        End If
        dato = dato.Replace(" ", "")

        Dim digitosFecha As String = "-/\0123456789_|."
        Dim ResultadoNumeros As String = String.Empty
        Dim ResultadoConversion As String = String.Empty

        ' Builds two strings. ResultadoNumeros keeps only date separators, digits and characters
        ' that EsNumero maps to a digit. ResultadoConversion also keeps every other character, so
        ' word parts survive for the next parse attempt.
        For Each ch As Char In dato

            If digitosFecha.Contains(Char.ToLower(ch)) Then
                ResultadoNumeros &= ch
                ResultadoConversion &= ch
            Else
                ' With Entero and DevuelveNull both True, EsNumero returns the digit a single
                ' look-alike character maps to (for example "O" gives "0") or an empty string,
                ' never the "0" default.
                Dim numero As String = EsNumero(ch, True, True)
                If Not String.IsNullOrEmpty(numero) Then
                    ResultadoNumeros &= numero
                    ResultadoConversion &= numero
                Else
                    ResultadoConversion &= ch
                End If
            End If
        Next

        Try
            Dim fechaVal As DateTime
            If DateTime.TryParse(ResultadoConversion, fechaVal) Then
                Return fechaVal.ToShortDateString
            End If
        Catch ex As Exception
        End Try

        ' From here the work continues only on the digits-and-separators version.
        dato = ResultadoNumeros

        For i As Int32 = 0 To dato.Length - 1
            If Asc(Mid(dato, i + 1, 1)) = 63 Or Asc(Mid(dato, i + 1, 1)) = 151 Then
                dato = dato.Substring(0, i) & "-" & dato.Substring(i + 1)
            End If
        Next

        Dim fechaResult As DateTime
        Try
            If DateTime.TryParse(dato, fechaResult) Then
                Return fechaResult.ToShortDateString
            End If
        Catch ex As Exception
        End Try

        ' For 7 to 11 characters, the day/month/year is rebuilt by assuming a two-digit day at
        ' positions 0-1, a separator at 2, a two-digit month at 3-4, a separator at 5 and the year
        ' from position 6. Position 2, and position 4 or 5, must hold a non-digit or a 1 or 4. Any
        ' exception, such as an index past the end, abandons the rebuild.
        Select Case dato.Length
            Case 7 To 11
                Try
                    If Not Char.IsNumber(dato.Chars(2)) OrElse CInt(dato.Substring(2, 1)) = 1 OrElse CInt(dato.Substring(2, 1)) = 4 Then

                        If Not Char.IsNumber(dato.Chars(5)) OrElse dato.Substring(5, 1) = 1 OrElse CInt(dato.Substring(5, 1)) = 4 OrElse
                           Not Char.IsNumber(dato.Chars(4)) OrElse dato.Substring(4, 1) = 1 OrElse CInt(dato.Substring(4, 1)) = 4 Then


                            Dim dia As String = ""
                            Dim mes As String = ""
                            Dim anyo As String = ""

                            Dim caracteresDia As Int32 = 0
                            Dim i As Int32 = 0
                            ' Reads the day from positions 0 and 1, skipping a leading zero;
                            ' caracteresDia always ends at 2, so the month search starts at
                            ' position 3.
                            While i < 2

                                Dim correc As String = remplazarLetrasXNumeros(CStr(dato.Chars(i)))
                                If Char.IsNumber(correc) Then
                                    If dia.Length <> 0 OrElse CInt(correc) <> 0 Then
                                        dia &= correc
                                    End If
                                End If
                                caracteresDia = caracteresDia + 1
                                i += 1
                            End While
                            ' A two-digit day above 31 keeps only its second digit, so "41"
                            ' becomes "1" while "31" stays.
                            If dia.Length = 2 Then 'Comprobamos día
                                If CInt(dia.Substring(0, 1)) > 3 OrElse (CInt(dia.Substring(0, 1)) = 3 AndAlso CInt(dia.Substring(1, 1)) > 1) Then
                                    dia = CStr(dia.Chars(1))
                                End If
                            End If
                            If Not String.IsNullOrEmpty(dia) Then

                                ' Buscamos el mes
                                Dim caracteresMes As Int32 = 0
                                ' The month comes from positions 3 and 4, again without a leading
                                ' zero, so "02" gives "2".
                                i = caracteresDia + 1
                                While i <= caracteresDia + 2

                                    Dim correc As String = remplazarLetrasXNumeros(CStr(dato.Chars(i)))
                                    If Char.IsNumber(correc) Then
                                        If mes.Length <> 0 OrElse CInt(correc) <> 0 Then
                                            mes &= correc
                                        End If
                                    End If
                                    caracteresMes = caracteresMes + 1
                                    i += 1
                                End While
                                ' A two-digit month above 12 is cut to one digit. The second digit
                                ' is kept unless it is 0, 1 or 4 or the first digit is 4, in which
                                ' case the first is kept: "15" gives "5", "20" gives "2", "41"
                                ' gives "4".
                                If mes.Length = 2 Then 'Comprobamos mes
                                    If (CInt(mes.Substring(0, 1)) > 1) OrElse (CInt(mes.Substring(0, 1)) = 1 AndAlso CInt(mes.Substring(1, 1)) > 2) Then
                                        If CInt(mes.Substring(1, 1)) > 0 AndAlso
                                            CInt(mes.Substring(1, 1)) <> 1 AndAlso
                                            CInt(mes.Substring(1, 1)) <> 4 AndAlso
                                            CInt(mes.Substring(0, 1)) <> 4 Then
                                            mes = CStr(mes.Chars(1))
                                        Else
                                            mes = CStr(mes.Chars(0))
                                        End If
                                    End If
                                End If
                                ' A month with no usable digits, including "00", defaults to 1.
                                If mes.Length = 0 Then
                                    mes = "1"
                                End If
                                If Not String.IsNullOrEmpty(mes) Then
                                    ' Because caracteresMes is always 2, the year is read from
                                    ' position 6 to the end, digits only.
                                    For i = caracteresDia + caracteresMes + 2 To dato.Length - 1
                                        Dim correc As String = remplazarLetrasXNumeros(CStr(dato.Chars(i)))

                                        If Char.IsNumber(correc) Then
                                            anyo &= correc
                                        End If
                                    Next

                                    ' A three-character year, or a four-character one not starting
                                    ' with 19 or 20, loses its first two characters: "2023" is
                                    ' kept and "023" becomes "3".
                                    If (anyo.Length = 4) AndAlso (CInt(anyo.Substring(0, 2)) <> 19 AndAlso CInt(anyo.Substring(0, 2)) <> 20) OrElse (anyo.Length = 3) Then
                                        anyo = anyo.Substring(2, anyo.Length - 2)
                                    End If

                                    ' Worked example: "31/02/2023" fails every earlier parse and
                                    ' gives day "31", month "2" and year "2023". Since 31 exceeds
                                    ' the 28 days of February 2023, the day becomes 28 and dato
                                    ' becomes "28/2/2023". An empty year leaves dato unchanged.
                                    If Not String.IsNullOrEmpty(anyo) Then
                                        'corrección último día por si está erroenamente puesto en el documento
                                        If (CInt(dia) > DateTime.DaysInMonth(CInt(anyo), CInt(mes))) Then
                                            dia = System.DateTime.DaysInMonth(CInt(anyo), CInt(mes))
                                        End If
                                        dato = dia & "/" & mes & "/" & anyo
                                    End If
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try

        End Select

        ' Parses the rebuilt string, or the unchanged digits version when the rebuild did not
        ' apply.
        Try
            If DateTime.TryParse(dato, fechaResult) Then
                Return fechaResult.ToShortDateString
            End If
        Catch ex As Exception
        End Try

        ' Second fallback: letters are mapped to digits on the current text, trailing non-digits
        ' are trimmed, and only digits, '/', '-', ':' and spaces are kept in res1.
        dato = remplazarLetrasXNumeros(dato)

        While Not (dato.Length = 0) AndAlso Not Char.IsNumber(dato.Chars(dato.Length - 1))
            dato = dato.Substring(0, dato.Length - 1)
        End While

        Dim res1 As String = ""
        For Each ch As Char In dato
            If Char.IsDigit(ch) Or ch = "/" Or ch = "-" Or ch = ":" Or ch = " " Then
                res1 &= ch
            End If
        Next

        Try
            ' A string with slashes is parsed only when it has at least two of them, so a pair
            ' such as "12/05" is not turned into a date with a year filled in by the parser.
            If res1.Contains("/") Then
                If res1.Split(New Char() {"/"}).Length > 2 Then
                    If DateTime.TryParse(res1, fechaResult) Then
                        Return fechaResult.ToShortDateString
                    End If
                End If
            Else
                If DateTime.TryParse(res1, fechaResult) Then
                    Return fechaResult.ToShortDateString
                End If
            End If
        Catch ex As Exception
        End Try

        ' For 5 to 8 characters, res1 is read as a digit run with no separators: day at positions
        ' 0-1, month at 2-3, year from 4. Example: "310223" gives day "31", month "2" and year
        ' "23"; February of year 23 has 28 days, so res1 becomes "28/2/23" and is parsed.
        Select Case res1.Length
            Case 5 To 8

                Dim dia As String = ""
                Dim mes As String = ""
                Dim anyo As String = ""

                For i As Int32 = 0 To 1
                    If Char.IsNumber(res1.Chars(i)) Then
                        If dia.Length <> 0 OrElse CInt(res1.Substring(i, 1)) <> 0 Then
                            dia &= res1.Chars(i)
                        End If
                    End If

                Next
                If dia.Length = 2 Then 'Comprobamos día
                    ' Only a first digit above 3 is cut here, so "35" stays a two-digit day and is
                    ' later clamped to the length of the month, for example to 30 in April.
                    If CInt(dia.Substring(0, 1)) > 3 Then
                        dia = CStr(dia.Chars(1))
                    End If
                End If

                If Not String.IsNullOrEmpty(dia) Then

                    ' Buscamos el mes
                    For i As Int32 = 2 To 3
                        If Char.IsNumber(res1.Chars(i)) Then
                            If mes.Length <> 0 OrElse CInt(res1.Substring(i, 1)) <> 0 Then
                                mes &= res1.Chars(i)
                            End If
                        End If
                    Next
                    If mes.Length = 2 Then 'Comprobamos mes
                        ' A month above 12 keeps its second digit unless that digit is 0, so "15"
                        ' gives "5" and "20" gives "2".
                        If (CInt(mes.Substring(0, 1)) > 1) OrElse (CInt(mes.Substring(0, 1)) = 1 AndAlso CInt(mes.Substring(1, 1)) > 2) Then
                            If CInt(mes.Substring(1, 1)) > 0 Then
                                mes = CStr(mes.Chars(1))
                            Else
                                mes = CStr(mes.Chars(0))
                            End If
                        End If
                    End If
                    If Not String.IsNullOrEmpty(mes) Then
                        For i As Int32 = 4 To res1.Length - 1
                            If Char.IsNumber(res1.Chars(i)) Then
                                anyo &= CStr(res1.Chars(i))
                            End If
                        Next

                        ' Same year trimming as in the first rebuild; a year made only of zeros
                        ' then becomes "2000".
                        If (anyo.Length = 4) AndAlso (CInt(anyo.Substring(0, 2)) <> 19 AndAlso CInt(anyo.Substring(0, 2)) <> 20) OrElse (anyo.Length = 3) Then
                            anyo = anyo.Substring(2, anyo.Length - 2)
                        End If

                        If CInt(anyo) = 0 Then
                            anyo = "2000"
                        End If

                        If Not String.IsNullOrEmpty(anyo) Then
                            'corrección último día por si está erroenamente puesto en el documento
                            If (CInt(dia) > DateTime.DaysInMonth(CInt(anyo), CInt(mes))) Then
                                dia = System.DateTime.DaysInMonth(CInt(anyo), CInt(mes))
                            End If
                            res1 = dia & "/" & mes & "/" & anyo

                            Try
                                If DateTime.TryParse(res1, fechaResult) Then
                                    Return fechaResult.ToShortDateString
                                End If
                            Catch ex As Exception
                            End Try

                        End If
                    End If
                End If

        End Select


        ' This is the last attempt, made without spaces; if it fails, the cleaned string itself is
        ' returned instead of a date.
        res1 = res1.Replace(" ", "")

        Try
            If DateTime.TryParse(res1, fechaResult) Then
                Return fechaResult.ToShortDateString
            End If
        Catch ex As Exception
        End Try

        Return res1

    End Function


    ''' <summary>
    ''' Devuelve si el parámetro dato puede ser convertido a número y en ese caso los carácteres que lo componen
    ''' </summary>
    ''' <param name="dato">String con datos a tratar puede ser Numero con o sin letras juntas/separadas con o sin espacios etc...</param>
    ''' <param name="Entero">Si los datos a devolver son enteros o no</param>
    ''' <returns>String vacio si no se puede convertir a número en caso de que se pueda los carácteres que componen el número</returns>
    Public Function EsNumero(ByVal dato As String, ByVal Entero As Boolean, ByVal DevuelveNull As Boolean) As String
        ' DevuelveNull decides the empty case: True returns an empty string, False returns "0".
        Dim res As String

        dato = dato.Trim
        Dim AdmitidosFinal As String = "!¡"
        ' Trailing punctuation other than ! and ¡ is dropped before mapping, since those two map
        ' to 1 and may be the last digit.
        While dato.Length > 0 AndAlso (Char.IsPunctuation(dato.Chars(dato.Length - 1))) AndAlso Not AdmitidosFinal.Contains(Char.ToLower(dato.Chars(dato.Length - 1)))
            dato = dato.Substring(0, dato.Length - 1)
        End While

        ' A space or '~' three characters from the end, with a digit at the end, becomes a decimal
        ' comma, so "12 50" becomes "12,50". This must run before remplazarLetrasXNumeros, which
        ' deletes spaces.
        If dato.Length > 3 AndAlso (dato.Chars(dato.Length - 3) = " " OrElse dato.Chars(dato.Length - 3) = "~") AndAlso Char.IsNumber(dato.Chars(dato.Length - 1)) Then
            dato = dato.Substring(0, dato.Length - 3) + "," + dato.Substring(dato.Length - 2)
        End If

        dato = remplazarLetrasXNumeros(dato)

        Dim primerPunt As Boolean = False
        res = ""

        ' cantP counts every character already kept, not only signs, so a minus, an em dash or a
        ' character whose Asc is 63 is accepted only as the very first kept character; "12-3"
        ' becomes "123". In Entero mode only digits are kept.
        Dim cantP As Int32 = 0
        For Each ch As Char In dato
            Dim EsCar As Boolean
            If Entero Then
                EsCar = Char.IsDigit(ch)
            Else
                ' AndAlso binds tighter than OrElse, so each cantP = 0 test applies only to the
                ' sign just before it. Any Unicode symbol, such as a currency sign, is accepted
                ' and written as '.'.
                EsCar = Char.IsDigit(ch) OrElse ch = "-" AndAlso cantP = 0 OrElse ch = "—" AndAlso cantP = 0 OrElse ch = "," OrElse ch = "." OrElse Char.IsSymbol(ch) OrElse Asc(ch) = 63 AndAlso cantP = 0
            End If
            If EsCar Then
                If Char.IsSymbol(ch) Then
                    res &= "."
                    cantP = cantP + 1
                ElseIf Asc(ch) = 63 Then
                    res &= "-"
                    cantP = cantP + 1
                ElseIf ch = "—" Then
                    res &= "-"
                    cantP = cantP + 1
                Else
                    res &= ch
                    cantP = cantP + 1
                End If
            End If
        Next
        ' Leading punctuation other than '-' is stripped, and then all trailing punctuation is
        ' stripped, including '-', so a lone "-" ends up empty.
        If Not String.IsNullOrEmpty(res) Then
            While res.Length > 0 AndAlso (Char.IsPunctuation(res.Chars(0)) AndAlso (Not res.Chars(0) = "-"))
                If res.Length > 1 Then
                    res = res.Substring(1)
                Else
                    res = ""
                End If
            End While
        End If
        If Not String.IsNullOrEmpty(res) Then
            While res.Length > 0 AndAlso (Char.IsPunctuation(res.Chars(res.Length - 1)))
                res = res.Substring(0, res.Length - 1)
            End While
        End If

        ' Dots become commas, and the right-to-left scan keeps only the last comma. Example:
        ' "1.234,56 €" is collected as "1.234,56.", trimmed to "1.234,56", turned into "1,234,56"
        ' and ends as "1234,56".
        res = res.Replace(".", ",")

        For i As Int32 = res.Length - 1 To 0 Step -1
            If res.Chars(i) = "," Then
                If primerPunt Then
                    res = res.Substring(0, i) & res.Substring(i + 1)
                End If
                primerPunt = True
            End If
        Next

        If Not DevuelveNull Then
            If String.IsNullOrEmpty(res) Then
                Return "0"
            End If
        End If

        Return res

    End Function

    ''' <summary>
    ''' Passes DevuelveNull False, so input with no number characters gives "0".
    ''' </summary>
    Public Function EsNumero(ByVal dato As String, ByVal Entero As Boolean) As String
        Return EsNumero(dato, Entero, False)
    End Function

    ''' <summary>
    ''' Decimal mode (Entero False) with the "0" default.
    ''' </summary>
    Public Function EsNumero(ByVal dato As String) As String
        Return EsNumero(dato, False)
    End Function

    ''' <summary>
    ''' Same cleaning as EsNumero, but only digits and one leading '-' or em dash are kept, so "-
    ''' 1.250" gives "-1250". The result is never empty and falls back to "0".
    ''' </summary>
    Public Function EsNumeroEnteroConSigno(ByVal dato As String) As String
        Dim res As String

        dato = dato.Trim
        Dim AdmitidosFinal As String = "!¡"
        While dato.Length > 0 AndAlso (Char.IsPunctuation(dato.Chars(dato.Length - 1))) AndAlso Not AdmitidosFinal.Contains(Char.ToLower(dato.Chars(dato.Length - 1)))
            dato = dato.Substring(0, dato.Length - 1)
        End While


        If dato.Length > 3 AndAlso (dato.Chars(dato.Length - 3) = " " OrElse dato.Chars(dato.Length - 3) = "~") AndAlso Char.IsNumber(dato.Chars(dato.Length - 1)) Then
            dato = dato.Substring(0, dato.Length - 3) + "," + dato.Substring(dato.Length - 2)
        End If

        dato = remplazarLetrasXNumeros(dato)

        Dim primerPunt As Boolean = False
        res = ""

        Dim cantP As Int32 = 0
        For Each ch As Char In dato
            Dim EsCar As Boolean
            EsCar = Char.IsDigit(ch) OrElse ch = "-" AndAlso cantP = 0 OrElse ch = "—" AndAlso cantP = 0
            If EsCar Then
                If Char.IsSymbol(ch) Then
                    res &= "."
                    cantP = cantP + 1
                ElseIf Asc(ch) = 63 Then
                    res &= "-"
                    cantP = cantP + 1
                ElseIf ch = "—" Then
                    res &= "-"
                    cantP = cantP + 1
                Else
                    res &= ch
                    cantP = cantP + 1
                End If
            End If
        Next
        If Not String.IsNullOrEmpty(res) Then
            While res.Length > 0 AndAlso (Char.IsPunctuation(res.Chars(0)) AndAlso (Not res.Chars(0) = "-"))
                If res.Length > 1 Then
                    res = res.Substring(1)
                Else
                    res = ""
                End If
            End While
        End If
        If Not String.IsNullOrEmpty(res) Then
            While res.Length > 0 AndAlso (Char.IsPunctuation(res.Chars(res.Length - 1)))
                res = res.Substring(0, res.Length - 1)
            End While
        End If

        res = res.Replace(".", ",")

        For i As Int32 = res.Length - 1 To 0 Step -1
            If res.Chars(i) = "," Then
                If primerPunt Then
                    res = res.Substring(0, i) & res.Substring(i + 1)
                End If
                primerPunt = True
            End If
        Next

        If String.IsNullOrEmpty(res) Then
            Return "0"
        End If

        Return res

    End Function

    ''' <summary>
    ''' Maps characters that look like digits to those digits and deletes all spaces. The
    ''' replacements are case-sensitive (lowercase "s" is not mapped), and no output is the source
    ''' of a later replacement, so their order does not change the result. Words are altered as
    ''' well, so EsFecha tries its text-based parses before applying this to the whole string.
    ''' </summary>
    Public Function remplazarLetrasXNumeros(ByVal str As String) As String
        str = str.Replace("O", "0")

        str = str.Replace("o", "0")
        str = str.Replace("A", "4")
        str = str.Replace("S", "5")
        str = str.Replace("l", "1")

        str = str.Replace("Z", "2")
        str = str.Replace("I", "1")
        str = str.Replace("i", "1")
        str = str.Replace(" ", "")

        str = str.Replace("&", "8")

        str = str.Replace("(", "0")
        str = str.Replace("$", "8")
        str = str.Replace("g", "9")
        str = str.Replace("á", "6")

        str = str.Replace("B", "8")
        str = str.Replace("Q", "0")
        str = str.Replace("G", "6")
        str = str.Replace("¡", "1")
        str = str.Replace("!", "1")
        str = str.Replace("L", "1")
        Return str
    End Function

    ''' <summary>
    ''' Maps the other way, turning digits into look-alike letters; 3 and 8 both become "B" and 7 is
    ''' left as is, so a round trip through remplazarLetrasXNumeros turns 3 into 8.
    ''' </summary>
    Public Function remplazarNumeroXLetras(ByVal str As String) As String
        str = str.Replace("0", "O")
        str = str.Replace("4", "A")
        str = str.Replace("5", "S")
        str = str.Replace("1", "l")

        str = str.Replace("2", "Z")

        str = str.Replace("8", "B")
        str = str.Replace("3", "B")

        str = str.Replace("9", "g")
        str = str.Replace("6", "G")

        Return str
    End Function

    ''' <summary>
    ''' Same table as remplazarLetrasXNumeros except that spaces are kept, so separate words and
    ''' values in the text stay apart.
    ''' </summary>
    Public Function remplazarLetrasXNumerosConservandoEspacios(ByVal str As String) As String
        str = str.Replace("O", "0")

        str = str.Replace("o", "0")
        str = str.Replace("A", "4")
        str = str.Replace("S", "5")
        str = str.Replace("l", "1")

        str = str.Replace("Z", "2")
        str = str.Replace("I", "1")
        str = str.Replace("i", "1")

        str = str.Replace("&", "8")

        str = str.Replace("(", "0")
        str = str.Replace("$", "8")
        str = str.Replace("g", "9")
        str = str.Replace("á", "6")

        str = str.Replace("B", "8")
        str = str.Replace("Q", "0")
        str = str.Replace("G", "6")
        str = str.Replace("¡", "1")
        str = str.Replace("!", "1")
        str = str.Replace("L", "1")
        Return str
    End Function

#End Region
End Module
