''' <summary>
''' Turns noisy text, where digits may appear as look-alike letters or symbols, into date or number
''' strings, and checks Spanish tax identifiers. EsFecha and EsNumero both pass input through
''' remplazarLetrasXNumeros and return cleaned text rather than typed values, so callers get a
''' string whether or not repair worked. Verificar_NIF reduces its input to digits with EsNumero,
''' then rebuilds the control letter with CalculaNIF and compares the result with the whole input.
''' Verificar_CIF recomputes the control character of a letter-prefixed code by itself.
''' MesATrimestre maps a month to a zero-based quarter.
''' </summary>
Module M_Utilidades

    Friend ConfProveedores As Boolean

    Friend ConfCuentasExplotacion As Boolean

    Friend ConfTiposDocumentos As Boolean

    Friend MensajeErrorValidarContraEsquema As String

    Public Function remplazarLetrasXNumeros(str As String) As String
        Return str.Replace("O", "0").Replace("o", "0").Replace("A", "4").Replace("S", "5").Replace("l", "1").Replace("Z", "2").Replace("I", "1").Replace("i", "1").Replace(" ", "").Replace("&", "8").Replace("(", "0").Replace("$", "8").Replace("g", "9").Replace("á", "6").Replace("B", "8").Replace("Q", "0").Replace("G", "6")
    End Function

    ''' <summary>
    ''' Tries repairs of increasing strength and returns ToShortDateString of the first result that
    ''' DateTime.TryParse accepts under the current culture. If every attempt fails it returns the
    ''' leftover digits and separators, not a date.
    ''' </summary>
    Public Function EsFecha(dato As String) As String
        Try
            If dato.Contains("de") Then
                ' Replace is case-sensitive and pads every "de", so "5de marzo de2016" gains the
                ' spaces a long-form date needs.
                dato = dato.Replace("de", " de ")
            End If
            Dim dt As Date

            If DateTime.TryParse(dato, dt) = True Then
                Return dt.ToShortDateString()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "M_Utilidades_EsFecha")
        End Try

        ' Drops a single leading punctuation, separator or symbol character, so "-12/03/2016"
        ' becomes "12/03/2016".
        If dato.Length >= 1 AndAlso (Char.IsPunctuation(dato(0)) = True Or Char.IsSeparator(dato(0)) = True Or Char.IsSymbol(dato(0)) = True) Then
            dato = dato.Substring(1)
        End If

        For i As Integer = 0 To dato.Length - 1
            ' Characters with code 63 or 151 become "-" so they can act as date separators. One
            ' character replaces one, so the string length and the loop indexes stay valid.
            If Asc(Mid(dato, i + 1, 1)) = 63 Or Asc(Mid(dato, i + 1, 1)) = 151 Then
                dato = dato.Substring(0, i) & "-" & dato.Substring(i + 1)
            End If
        Next

        ' With spaces removed, the fixed-position check below sees the separators at indexes 2 and
        ' 5 of a dd?mm?yyyy shape.
        dato = dato.Replace(" ", "")

        Try
            Dim dt As Date

            If DateTime.TryParse(dato, dt) = True Then
                Return dt.ToShortDateString()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "M_Utilidades_EsFecha")
        End Try

        'tenemos un formato como dd/mm/aaaa en el que los separadores se han leído como otros caracteres o como un 1
        Dim lng_len As Integer = dato.Length
        ' Positions 2 and 5 count as separators when they are not digits or are "1", because a
        ' slash can be read as a 1. Example: "O5|O3|2016" yields day "5", month "3", year "2016"
        ' and becomes "5/3/2016". Any conversion error is swallowed and dato is left unchanged,
        ' since it is only assigned at the end.
        If lng_len >= 7 AndAlso lng_len <= 11 Then

            Try

                If (Not Char.IsNumber(dato(2)) OrElse CInt(dato.Substring(2, 1)) = 1) AndAlso (Not Char.IsNumber(dato(5)) OrElse dato.Substring(5, 1) = 1) Then

                    Dim dia As String = ""
                    Dim mes As String = ""
                    Dim anio As String = ""
                    Dim strAux As String

                    ' The day comes from indexes 0 and 1 after look-alike mapping. A leading zero
                    ' is skipped, so "05" gives "5" and "00" gives an empty day, which ends this
                    ' repair.
                    For i As Integer = 0 To 1
                        strAux = remplazarLetrasXNumeros(dato(i))
                        If Char.IsNumber(strAux) AndAlso (dia.Length <> 0 OrElse CInt(strAux) <> 0) Then
                            dia = dia & strAux
                        End If
                    Next

                    If dia.Length = 2 Then
                        ' AndAlso binds before OrElse here. A day above 31 keeps only its second
                        ' digit: "45" becomes "5" and "32" becomes "2".
                        If CInt(dia.Substring(0, 1)) > 3 OrElse CInt(dia.Substring(0, 1)) = 3 AndAlso CInt(dia.Substring(1, 1)) > 1 Then
                            dia = dia(1)
                        End If
                    End If

                    If Not String.IsNullOrEmpty(dia) Then

                        For i As Integer = 3 To 4
                            strAux = remplazarLetrasXNumeros(dato(i))
                            If Char.IsNumber(strAux) AndAlso (mes.Length <> 0 OrElse CInt(strAux) <> 0) Then
                                mes = mes & strAux
                            End If
                        Next

                        If mes.Length = 2 Then
                            ' A month above 12 keeps its second digit unless that digit is 0, and
                            ' then keeps its first: "15" becomes "5", "20" becomes "2". A month
                            ' with no digits defaults to "1".
                            If CInt(mes.Substring(0, 1)) > 1 OrElse CInt(mes.Substring(0, 1)) = 1 AndAlso CInt(mes.Substring(1, 1)) > 2 Then
                                If CInt(mes.Substring(1, 1)) > 0 Then
                                    mes = mes(1)
                                Else
                                    mes = mes(0)
                                End If

                            End If
                        ElseIf mes.Length = 0 Then
                            mes = "1"
                        End If

                        If Not String.IsNullOrEmpty(mes) Then

                            ' The year takes every digit from index 6 onward, so stray characters
                            ' between year digits are skipped.
                            For i As Integer = 6 To dato.Length - 1
                                strAux = remplazarLetrasXNumeros(dato(i))
                                If Char.IsNumber(strAux) Then
                                    anio = anio & strAux
                                End If
                            Next

                            ' A 4-digit year not starting with 19 or 20 keeps its last two digits,
                            ' and a 3-digit year keeps its last digit.
                            If anio.Length = 4 AndAlso Not (CInt(anio.Substring(0, 2)) = 19 OrElse CInt(anio.Substring(0, 2)) = 20) OrElse anio.Length = 3 Then
                                anio = anio.Substring(2, anio.Length - 2)
                            End If

                            If Not String.IsNullOrEmpty(anio) Then
                                ' Clamps the day to the month length: day 31, month 2, year 2015
                                ' gives day 28.
                                If CInt(dia) > Date.DaysInMonth(CInt(anio), CInt(mes)) Then
                                    dia = Date.DaysInMonth(CInt(anio), CInt(mes))
                                End If

                                dato = dia & "/" & mes & "/" & anio

                            End If
                        End If
                    End If
                End If
            Catch

            End Try
        End If


        Try
            Dim dt As Date
            If DateTime.TryParse(dato, dt) = True Then
                Return dt.ToShortDateString()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "M_Utilidades_EsFecha")
        End Try

        ' Maps look-alikes across the whole string, trims trailing non-digits, then keeps only
        ' digits, "/", "-", ":" and spaces.
        dato = remplazarLetrasXNumeros(dato)

        While dato.Length > 0 AndAlso Char.IsNumber(dato(dato.Length - 1)) = False
            dato = dato.Substring(0, dato.Length() - 1)
        End While

        Dim strdato As String = ""
        For Each c In dato
            If Char.IsDigit(c) Or c = "/" Or c = "-" Or c = ":" Or c = " " Then
                strdato = strdato & c
            End If
        Next

        Try
            If strdato.Contains("/") Then
                ' A slashed value is parsed only when it has at least three parts, so a two-part
                ' value such as "12/03" is not parsed at this step.
                If strdato.Split("/"c).Length > 2 Then
                    Dim dt As Date
                    If DateTime.TryParse(strdato, dt) = True Then
                        Return dt.ToShortDateString()
                    End If
                End If
            Else
                Dim dt As Date
                If DateTime.TryParse(strdato, dt) = True Then
                    Return dt.ToShortDateString()
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "M_Utilidades_EsFecha")
        End Try

        'tenemos un formato como 22032016
        If strdato.Length > 4 AndAlso strdato.Length < 9 Then

            Dim dia As String = ""
            Dim mes As String = ""
            Dim anio As String = ""

            For i As Integer = 0 To 1
                If Char.IsNumber(strdato(i)) AndAlso (dia.Length <> 0 OrElse CInt(strdato.Substring(i, 1)) <> 0) Then
                    dia = dia & strdato(i)
                End If
            Next

            If dia.Length = 2 Then
                ' Unlike the first pass, only a first digit above 3 is cut here, so "35" stays and
                ' is later clamped to the month length.
                If CInt(dia.Substring(0, 1)) > 3 Then
                    dia = dia(1)
                End If
            End If

            If Not String.IsNullOrEmpty(dia) Then

                For i As Integer = 2 To 3
                    If Char.IsNumber(strdato(i)) AndAlso (mes.Length <> 0 OrElse CInt(strdato.Substring(i, 1)) <> 0) Then
                        mes = mes & strdato(i)
                    End If
                Next

                If mes.Length = 2 Then
                    If CInt(mes.Substring(0, 1)) > 1 OrElse CInt(mes.Substring(0, 1)) = 1 AndAlso CInt(mes.Substring(1, 1)) > 2 Then
                        If CInt(mes.Substring(1, 1)) > 0 Then
                            mes = mes(1)
                        Else
                            mes = mes(0)
                        End If

                    End If
                End If

                If Not String.IsNullOrEmpty(mes) Then

                    For i As Integer = 4 To strdato.Length - 1
                        If Char.IsNumber(strdato(i)) Then
                            anio = anio & strdato(i)
                        End If
                    Next

                    ' Trims the year the same way as the earlier pass.
                    If anio.Length = 4 AndAlso Not (CInt(anio.Substring(0, 2)) = 19 OrElse CInt(anio.Substring(0, 2)) = 20) OrElse anio.Length = 3 Then
                        anio = anio.Substring(2, anio.Length - 2)
                    End If

                    ' An all-zero year becomes 2000: "220300" gives "22/3/2000".
                    If CInt(anio) = 0 Then
                        anio = "2000"
                    End If

                    If Not String.IsNullOrEmpty(anio) Then
                        If CInt(dia) > Date.DaysInMonth(CInt(anio), CInt(mes)) Then
                            dia = Date.DaysInMonth(CInt(anio), CInt(mes))
                        End If

                        strdato = dia & "/" & mes & "/" & anio
                        Try
                            Dim dt As Date

                            If DateTime.TryParse(strdato, dt) = True Then
                                Return dt.ToShortDateString()
                            End If
                        Catch ex As Exception
                            MsgBox(ex.Message, MsgBoxStyle.Information, "M_Utilidades_EsFecha")
                        End Try
                    End If
                End If
            End If
        End If

        ' Last attempt, without spaces. If it fails the cleaned string is returned, which may be
        ' empty.
        strdato = strdato.Replace(" ", "")
        Try
            Dim dt As Date
            If DateTime.TryParse(strdato, dt) = True Then
                Return dt.ToShortDateString()
            End If
        Catch ex As Exception
        End Try

        Return strdato
    End Function

    ''' <summary>
    ''' Returns numeric text with at most one comma as decimal separator, or "0" when nothing usable
    ''' remains. With Entero set, only digits survive the filter.
    ''' </summary>
    Public Function EsNumero(dato As String, Entero As Boolean) As String
        dato = dato.Trim
        Dim bandC As Boolean

        While dato.Length > 0 AndAlso Char.IsPunctuation(dato(dato.Length - 1)) = True
            dato = dato.Substring(0, dato.Length() - 1)
        End While

        ' "1 234 56" becomes "1 234,56": a space or "~" as the third-from-last character before a
        ' final digit is taken as the decimal point. This must run before remplazarLetrasXNumeros
        ' removes spaces.
        If dato.Length > 3 AndAlso ((dato(dato.Length - 3) = " " Or dato(dato.Length - 3) = "~") And Char.IsNumber(dato(dato.Length - 1)) = True) Then
            dato = dato.Substring(0, dato.Length - 3) & "," & dato.Substring(dato.Length - 2)
        End If

        dato = remplazarLetrasXNumeros(dato)

        Dim str As String = ""
        Dim numSimbolos As Integer = 0
        For Each c In dato
            ' In decimal mode the filter keeps digits, ",", ".", symbol characters, and "-" or
            ' code 63 only as the first kept character. numSimbolos counts every kept character,
            ' including digits, so "12-5" loses its dash. Symbols become "." and code 63 becomes
            ' "-".
            If If(Entero, Char.IsDigit(c), Char.IsDigit(c) OrElse If(c = "-" AndAlso numSimbolos = 0, True, If(c = "," OrElse c = "." OrElse Char.IsSymbol(c), True, Asc(c) = 63 AndAlso numSimbolos = 0))) Then
                If Char.IsSymbol(c) = True Then
                    str = str & "."
                    numSimbolos = numSimbolos + 1
                ElseIf Asc(c) = 63 Then
                    str = str & "-"
                    numSimbolos = numSimbolos + 1
                Else
                    str = str & c
                    numSimbolos = numSimbolos + 1
                End If

            End If
        Next

        If Not String.IsNullOrEmpty(str) Then
            ' Strips leading punctuation except a minus sign. The trailing strip below removes a
            ' minus too.
            While str.Length > 0 AndAlso Char.IsPunctuation(str(0)) = True AndAlso str(0) <> "-"
                If str.Length > 1 Then
                    str = str.Substring(1)
                Else
                    str = ""
                End If
            End While
        End If

        'comprobamos la longitud del str tras la limpieza de punctuaciones, ya que puede quedar str vacio
        If Not String.IsNullOrEmpty(str) Then
            While str.Length > 0 AndAlso Char.IsPunctuation(str(str.Length - 1)) = True
                str = str.Substring(0, str.Length() - 1)
            End While
        End If

        str = str.Replace(".", ",")

        ' Walks right to left and keeps only the last comma: "1.234,56" becomes "1,234,56" and
        ' then "1234,56"; "1.234.567" becomes "1234,567".
        For i As Integer = str.Length - 1 To 0 Step -1
            If str(i) = "," Then
                If bandC = True Then
                    str = str.Substring(0, i) & str.Substring(i + 1)
                End If
                bandC = True
            End If
        Next

        If String.IsNullOrEmpty(str) Then
            str = "0"
        End If

        Return str
    End Function

    Public Function EsNumero(dato As String) As String
        Return EsNumero(dato, False)
    End Function

    ''' <summary>
    ''' Keeps only the digits and appends a control letter. Because 24 ≡ 1 (mod 23), the sum of the
    ''' base-24 digits has the same remainder mod 23 as the number. Example: 12345678 mod 23 = 14,
    ''' the 15th letter of the table is "Z", so the result is "12345678Z". A number too large for
    ''' Integer throws, and the catch returns "".
    ''' </summary>
    Private Function CalculaNIF(ByVal strA As String) As String
        Dim SBSalida As New System.Text.StringBuilder
        Try
            strA = Trim(strA)
            If Len(strA) = 0 Then
                CalculaNIF = "" : Exit Function
            End If
            Dim i As Integer
            For i = 0 To strA.Length - 1
                If "0123456789".IndexOf(strA.Chars(i)) > -1 Then
                    SBSalida.Append(strA.Chars(i))
                End If
            Next

            strA = SBSalida.ToString
            Dim ctrl As Integer
            Dim ctrl1 As Integer
            Dim DocNum As Integer
            Dim DocRes As Integer

            ctrl = 0
            DocNum = Val(strA)
            Do
                ctrl1 = Int(DocNum / 24)
                DocRes = DocNum - 24 * ctrl1
                ctrl = ctrl + DocRes
                DocNum = ctrl1
            Loop While ctrl1 <> 0

            ctrl1 = Int(ctrl / 23)
            DocRes = ctrl - 23 * ctrl1
            CalculaNIF = (strA & Mid$("TRWAGMYFPDXBNJZSQVHLCKE", DocRes + 1, 1))
        Catch ex As Exception
            CalculaNIF = ""
        End Try
    End Function

    ''' <summary>
    ''' valor is ByRef and is uppercased even when the check fails. The last character is dropped,
    ''' look-alikes are mapped, and only digits are kept; at least 7 must remain. The rebuilt NIF
    ''' must equal the whole uppercased input, so "12345678Z" passes. "X1234567L" fails because its
    ''' leading X is dropped before the rebuild.
    ''' </summary>
    Function Verificar_NIF(ByRef valor As String) As Boolean
        Try
            Dim nif As String
            valor = valor.ToUpper()
            nif = valor.Substring(0, valor.Length - 1)
            nif = EsNumero(nif, True)

            If (nif.Length >= 7) Then
                Dim nifSinLetra As String = nif.Substring(0, nif.Length - 1)
                Dim valorDouble As Double = Nothing
                If (Double.TryParse(nifSinLetra, valorDouble)) Then
                    nif = CalculaNIF(nif)
                Else
                    Return False
                End If
            Else
                Return False
            End If

            If valor <> nif Then
                Return False
            End If

            valor = nif
            Return True
        Catch ex As Exception
            ' Input shorter than one character throws in Substring and ends here as False.
            Verificar_NIF = False
        End Try
    End Function

    Function Verificar_CIF(ByVal valor As String) As Boolean
        Try
            Dim c, letra, validarLetra As String
            Dim PosI, PosQ, PosD, Suma2, SumaMul As Integer
            Dim letraInicial As Char
            ' c is everything between the first and last character. If c has fewer than 7 digits,
            ' Mid returns "", CInt throws, and the swallowed error leaves the default False as the
            ' result.
            letraInicial = valor.Chars(0) : c = valor.Substring(1, valor.Length - 2)
            letra = Right(valor, 1)
            Suma2 = 0
            ' Adds the digits at odd-numbered indexes 2, 4 and 6 of c. The next loop doubles the
            ' digits at 1, 3, 5 and 7 and adds the digits of each product.
            For PosQ = 2 To 6 Step 2
                Suma2 = Suma2 + CInt(Mid(c, PosQ, 1))
            Next PosQ
            SumaMul = 0
            For PosQ = 1 To 7 Step 2
                PosI = 2 * CInt(Mid(c, PosQ, 1))
                SumaMul = SumaMul + (PosI \ 10) + (PosI Mod 10)
            Next PosQ

            ' Calculamos diferencia para siguiente decena por arriba
            PosQ = Suma2 + SumaMul : PosD = (10 - (PosQ Mod 10)) Mod 10

            ' Cálculo del dígito de control
            If letraInicial = "" Then
                validarLetra = PosD
                Return letra = validarLetra

            ElseIf InStr(1, "PQSKN", letraInicial) > 0 Then
                ' For these initials the control must be a letter: PosD 1 to 10 maps to A to J
                ' through Chr(64 + PosD), with 0 treated as 10, which gives "J".
                If PosD = 0 Then PosD = 10
                validarLetra = Chr(64 + PosD) ' Con letra
                Return letra = validarLetra

            ElseIf letraInicial = "A" Or letraInicial = "B" Or letraInicial = "G" Then
                If PosD = 0 Then PosD = 10
                ' A, B and G accept either form. Example "A58818501": Suma2 = 8+1+5 = 14, SumaMul
                ' = 1+7+7+0 = 15, PosD = 1; letter "A" does not match "1", but the digit 1 does,
                ' so the result is True.
                validarLetra = Chr(64 + PosD) ' Doble
                If letra <> validarLetra Then
                    validarLetra = PosD Mod 10 ' Doble
                    Return letra = validarLetra
                Else
                    Return True
                End If
            End If


            ' Any other initial must end in the digit PosD.
            validarLetra = PosD
            Return letra = validarLetra
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns a zero-based quarter: months 1 to 3 give 0, 4 to 6 give 1, and 12 gives 3. Month 0
    ''' gives -1, because Int(0/3) is 0 and then 1 is subtracted.
    ''' </summary>
    Public Function MesATrimestre(ByVal mes As Integer) As Integer
        Dim output As Integer = 0
        output = Int(mes / 3)
        If mes Mod 3 = 0 Then
            output = output - 1
        End If
        Return output
    End Function

End Module
