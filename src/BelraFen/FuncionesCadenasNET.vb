' Cleans and converts text such as names, ID numbers, amounts and digit tokens. It does this
' through ASCII code-range filters, fixed letter swaps for names and IDs, an amount parser that
' copes with mixed thousands and decimal marks, tokenizers that split a line and glue digit
' groups, and joins between arrays, collections and strings. The module keeps no state, but
' functions build on each other: QuitarSignosSeparacionNumeros runs QUITARCARACTERESNOIMPRIMIBLES
' first, ObtenerColeccionItem leans on both plus EsNumeroObmeza, CorregirNombresOCR ends with
' CorregirPreposiciones, and QuitarAcentos replaces through ReplaceStr. Most functions trap errors
' with On Error and jump to an exit label, so a failure returns whatever result had been set by
' then, often Nothing; QuitarAcentos and CNulocadenaVacia also show the error in a message box.
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Module FuncionesCadenasNET

    Function QUITARCARACTERESNOIMPRIMIBLES(cNombre As String) As String
        On Error GoTo L1
        Dim i As Int16
        Dim pos As Int16
        Dim respuesta As String = ""
        Dim Letra As String
        Dim MyLong As Int16
        ' Lengths are held in Int16, so text over 32767 characters overflows; the handler then
        ' exits with the result never assigned, which returns Nothing.
        MyLong = Len(cNombre)
        For i = 1 To MyLong
            Letra = Mid(cNombre, i, 1)
            ' Whitelisted characters are kept before the code test, so @ ? - º % , . / \ and space
            ' survive even though their codes fall in rejected ranges, as do uppercase Ñ and
            ' accented vowels.
            If Letra = "@" Or Letra = "?" Or Letra = "-" Or Letra = "º" Or Letra = "%" Or Letra = "," Or Letra = "." Or Letra = " " Or Letra = "/" Or Letra = "\" Or Letra = "Ñ" Or Letra = "Á" Or Letra = "É" Or Letra = "Í" Or Letra = "Ó" Or Letra = "Ú" Then
                respuesta = respuesta & Letra
            Else
                pos = Asc(Letra)
                ' Asc codes 48–57 (digits), 65–90 (A–Z) and 97–122 (a–z) pass and every other code
                ' is dropped. Example: "N.º 12-B!" gives "N.º 12-B", since only "!" (33) is
                ' neither whitelisted nor in a passing range.
                If Not (pos < 48 Or (pos >= 58 And pos <= 64) Or (pos >= 91 And pos <= 96) Or pos >= 123) Then
                    respuesta = respuesta & Letra
                End If
            End If

        Next
        QUITARCARACTERESNOIMPRIMIBLES = respuesta
L0:
        On Error Resume Next
        Exit Function
L1:
        Resume L0
        Resume
    End Function
    Function cNombreSinRuta(cNombre As String, Optional ByRef CRUTA As String = "") As String
        'DEVUELVE UN NOMBRE FICHERO A PARTIR DE UNA RUTA DE UN NOMBRE DE FICHERO
        Dim i As Int16, Letra As String
        Dim pos As Int16
        cNombreSinRuta = cNombre
        ' Mid without a length returns the tail from i, and InStr finds a backslash in it while
        ' one remains at or after i, so pos ends as the position of the last backslash. Example:
        ' "C:\docs\a.pdf" gives pos 8, result "a.pdf" and CRUTA "C:\docs\".
        For i = 1 To Len(cNombre)
            Letra = Mid(cNombre, i)
            If InStr(1, Letra, "\", CompareMethod.Binary) > 0 Then
                pos = i
            End If
        Next
        ' With no backslash pos stays 0, the whole input is returned and CRUTA becomes empty; a
        ' path ending in a backslash also returns the whole input as the name, with CRUTA equal to
        ' it.
        If pos > 0 Then
            If Not Len(cNombre) < pos + 1 Then
                cNombreSinRuta = Mid(cNombre, pos + 1)
            End If
        End If
        CRUTA = Left(cNombre, pos)

    End Function
    Function cNombreSinExten(cNombre As String) As String 'Adaptada a 4 letras
        'CADENA SIN EXTENSION (.PDF)
        On Error GoTo L1
        cNombreSinExten = cNombre
        ' Only a dot fourth from the end counts as an extension, so just three-letter extensions
        ' are cut: "factura.pdf" (length 11, pos 8) gives "factura", while "nota.docx" and "a.js"
        ' come back unchanged, as does any text shorter than 4.
        If Not Len(cNombre) < 4 Then
            Dim pos As Int16 = Len(cNombre) - 3
            If Mid(cNombre, pos, 1) = "." Then
                cNombreSinExten = Mid(cNombre, 1, pos - 1)
            End If
        End If
L0:
        On Error Resume Next
        Exit Function
L1:
        Resume L0
        Resume
    End Function

    Function PrimeraMayuscula(ByRef cadena As String) As String
        On Error GoTo L1
        'PONER EN MAYUSCULA LA PRIMER LETRA DE CADA PALABRA
        'DE UNA CADENA.
        Dim prep As String, arrcad As String, i As Integer, largo As Integer
        Dim palabra As String, one_word As Boolean, list_words As String
        Dim j As Integer, letra As String

        ' Words after the first are lowercased when InStr finds them anywhere in prep, so parts
        ' such as "E" or "OS" count as well as whole entries. Example: "QUARAREL DE LA CRUZ" gives
        ' "Quararel de la Cruz".
        prep = "DE,DEL,EL,LA,LOS,LAS,Y"
        ' Outer spaces are trimmed first; a one-character result is uppercased, and text with no
        ' space or hyphen only gets its first letter capitalised and the rest lowercased.
        arrcad = LTrim(RTrim(cadena))
        If arrcad <> "" Then
            largo = Len(arrcad)
            If largo > 1 Then
                If InStr(1, arrcad, " ", CompareMethod.Binary) > 0 Or InStr(1, arrcad, "-", CompareMethod.Binary) > 0 Then
                    palabra = ""
                    one_word = True
                    list_words = ""
                    Dim z = largo
                    For j = 1 To z
                        letra = Mid(arrcad, j, 1)
                        ' A word ends at a space, a hyphen or the last character, and that
                        ' character is appended to the word before it is emitted, so separators
                        ' stay in place in the output.
                        If letra = " " Or letra = "-" Or j = largo Then
                            ' The first word is capitalised even when it appears in prep.
                            If one_word Then
                                palabra = palabra & letra
                                list_words = list_words & UCase(Left(palabra, 1)) & (LCase(Mid(palabra, 2, Len(palabra) - 1)))
                                one_word = False
                            Else
                                ' The test runs before the ending character is appended, so for
                                ' the last word it sees the word without its final letter: in
                                ' "PEDRO LOS" it checks "LO", finds it in prep and gives "Pedro
                                ' los".
                                If InStr(1, prep, UCase(LTrim(palabra)), CompareMethod.Binary) > 0 Or InStr(1, prep, UCase(LTrim(palabra)), CompareMethod.Binary) > 0 Then
                                    palabra = palabra & letra
                                    list_words = list_words & (LCase(palabra))
                                Else
                                    palabra = palabra & letra
                                    list_words = list_words & UCase(Left(palabra, 1)) & (LCase(Mid(palabra, 2, Len(palabra) - 1)))
                                End If
                            End If
                            palabra = ""
                        Else
                            palabra = palabra & letra
                        End If
                    Next j
                    PrimeraMayuscula = list_words
                Else
                    PrimeraMayuscula = UCase(Left(arrcad, 1)) & LCase(Mid(arrcad, 2, Len(arrcad) - 1))
                End If
            Else
                PrimeraMayuscula = UCase(arrcad)
            End If
        Else
            PrimeraMayuscula = ""
        End If
L0:
        Exit Function
L1:
        Resume L0
        Resume
    End Function

    Public Function ConvertirArrayenCadena(ByRef ListaA As String(), ByRef aLimite As Int16) As String
        'Convertir Array a Cadena dando formato de lista
        On Error GoTo L1
        Dim b As Int16
        Dim MiConversion As String
        ' aLimite is the last index to use, so -1 means an empty list and 0 a single item.
        ' Example: {"uno","dos","tres"} with 2 gives "uno, dos y tres".
        If aLimite = -1 Then
            'Array vacio
            MiConversion = ""
        ElseIf aLimite = 0 Then
            'El array tiene un solo Elemento
            MiConversion = ListaA(0)
        ElseIf aLimite = 1 Then
            'El array tiene solo 2 elementos
            MiConversion = ListaA(0) & " y " & ListaA(1)
        Else
            'El Array tiene mas de dos elementos
            MiConversion = ListaA(0)
            ' An aLimite beyond the array's end raises an index error, and the handler then
            ' returns Nothing because the result was never assigned.
            For b = 1 To aLimite
                If (b = aLimite) Then
                    MiConversion = MiConversion & " y " & ListaA(b)
                Else
                    MiConversion = MiConversion & ", " & ListaA(b)
                End If
            Next b
        End If
        ConvertirArrayenCadena = MiConversion
L0:
        Exit Function
L1:
        Resume L0
        Resume
    End Function

    Public Function quitar_caracter(ByRef cad As Object, ByRef caracter As String) As String
        'eliminar letra por letra de una cadena, una cadena
        If cad Is Nothing Then Return ""
        ' Each call handles one character and recurses on the rest, so the recursion depth equals
        ' the text length. Example: ("a-b-c", "-") gives "abc".
        If cad = "" Then Return ""
        Dim resto As Object

        ' Left returns a single character, so a caracter longer than one never matches and the
        ' text comes back whole.
        If Left(cad, 1) = caracter Then
            resto = Mid(cad, 2, Len(cad) - 1)
            Return quitar_caracter(resto, caracter)
        Else
            Dim a As String = Left(cad, 1)
            resto = Mid(cad, 2, Len(cad) - 1)
            Return a & quitar_caracter(resto, caracter)
        End If
    End Function

    Function QuitarAcentos(ByVal varEntrada As Object) As Object
        On Error GoTo L1
        'Para que no se caige al pasar nulos
        If varEntrada Is Nothing Then
            QuitarAcentos = Nothing
            Exit Function
        End If
        Dim i As Int16
        Dim varFormarCadena As Object
        Dim varbuscarletra As New VB6.FixedLengthString(1)
        Dim varbuscarletraacentuada As New VB6.FixedLengthString(1)
        Dim int_pos As Int16
        varFormarCadena = varEntrada
        ' Empty text skips the loop and is returned as it came.
        For i = 1 To Len(varEntrada)
            varbuscarletra.Value = Mid(CType(varFormarCadena, String), i, 1)
            ' The two literal lists are parallel: the n-th accented vowel maps to the n-th plain
            ' vowel, so "é" at position 7 maps to "e". Ñ, ñ and any letter not in the list stay as
            ' they are.
            int_pos = InStr(1, "ÁÉÍÓÚáéíóúÀÈÌÒÙàèìòùÄËÏÖÜäëïöü", varbuscarletra.Value, CompareMethod.Binary)
            If Not int_pos = 0 Then
                varbuscarletraacentuada.Value = Mid("AEIOUaeiouAEIOUaeiouAEIOUaeiou", int_pos, 1)
                ' ReplaceStr swaps every occurrence of that vowel in the whole working string, not
                ' only position i; each swap keeps the length, so later positions still line up
                ' with the input. Example: "Ánálísis" gives "Analisis".
                varFormarCadena = ReplaceStr(varFormarCadena, varbuscarletra.Value, varbuscarletraacentuada.Value, CompareMethod.Binary)
            End If
        Next i
        'Entregar resultado
        QuitarAcentos = varFormarCadena
L0:
        Exit Function
L1:
        MsgBox(ErrorToString())
        'Posible entrega de error
        QuitarAcentos = Nothing
        Resume L0
    End Function

    Function ReplaceStr(ByRef TextIn As Object, ByRef SearchStr As Object, ByRef Replacement As Object, ByRef CompMode As Int16)
        'Para que no se caige al pasar nulos
        If TextIn Is Nothing Then ReplaceStr = Nothing : Exit Function
        Dim CompStr As String = CType(TextIn, String)
        ' CompMode is cast to CompareMethod, so 0 compares exactly and 1 compares as text.
        ' Positions are Int16 with no error handler here, so a match past position 32767 raises an
        ' overflow to the caller.
        Dim Iplace As Int16 = InStr(1, CompStr, CType(SearchStr, String), CType(CompMode, CompareMethod))
        Do While Iplace > 0
            CompStr = Left(CompStr, Iplace - 1) & Replacement & Mid(CompStr, Iplace + Len(SearchStr))
            ' The next search starts after the inserted text, so a replacement that contains the
            ' search string is not replaced again. Example: ("aa", "a", "ba") first gives "baa",
            ' then searches from 3 and ends as "baba".
            Iplace = InStr(Iplace + Len(Replacement), CompStr, CType(SearchStr, String), CType(CompMode, CompareMethod))
        Loop
        ReplaceStr = CompStr
    End Function

    Function CNulocadenaVacia(ByRef Valor As Object) As Object
        'Convertir Nulo en Cadena vacia
        On Error GoTo L1
        ' Nothing and "" both give ""; any other value is returned as it came. The comparison with
        ' "" is late-bound, so a value that cannot be compared with text raises an error, which
        ' the handler shows and which leaves the result Nothing.
        If Valor Is Nothing Then
            CNulocadenaVacia = "" : Exit Function
        ElseIf Valor = "" Then
            CNulocadenaVacia = "" : Exit Function
        End If
        CNulocadenaVacia = Valor
L0:
        Exit Function
L1:
        MsgBox(ErrorToString() & vbCr & vbCr & "Codigo Mensaje: " & Err.Number)
        Resume L0
    End Function
    Function Comprobar(ByRef dato As Object) As Object
        'Comprobante para uso en Falta Documento por escanear
        On Error GoTo L1
        ' Nothing, "" and "-" all count as missing and give " *"; anything else comes back with
        ' one leading space, so "12" gives " 12".
        If dato Is Nothing Then
            Comprobar = " *" : Exit Function
        ElseIf dato = "" Then
            Comprobar = " *" : Exit Function
        ElseIf dato = "-" Then
            Comprobar = " *" : Exit Function
        Else
            Return (" " & dato)
        End If
L0:
        Exit Function
L1:
        Resume L0
    End Function

    Function ncc(ByRef Valor As Object)
        'NULO CERO
        On Error GoTo L1
        If Valor Is Nothing Then
            ncc = "0" : Exit Function
        ElseIf Not IsNumeric(Valor) AndAlso Valor = "" Then
            ncc = "0" : Exit Function
        End If
        ' Str keeps a leading space for non-negative numbers: 5 gives " 5" and -5 gives "-5". Text
        ' that is not numeric fails in Str, and the handler leaves the result Nothing.
        ncc = Str(Valor)
L0:
        Exit Function
L1:
        Resume L0
    End Function

    Function nnc(ByRef Valor As Object)
        'NULO NUMERO NEGATIVO
        On Error GoTo L1
        ' Nothing, "" and any text with a character outside 0–9 give -1, so "-3" and "1.5" also
        ' give -1. Otherwise Valor itself is returned unconverted, so "042" comes back as the text
        ' "042".
        If Valor Is Nothing Then
            nnc = -1 : Exit Function
        ElseIf Valor = "" Then
            nnc = -1 : Exit Function
        ElseIf Not EsNumeroObmeza(Valor) Then
            nnc = -1 : Exit Function
        End If
        nnc = Valor
L0:
        Exit Function
L1:
        Resume L0
    End Function

    Function PuntoToComa(ByRef unValor As String) As String
        'Convertir punto en coma
        If unValor = "0" Then Return unValor
        Dim unCarac As String
        PuntoToComa = ""
        Dim MyLong As Int16
        Dim f As Int16
        MyLong = Len(unValor)
        ' Each "." becomes "," and everything else is copied, so "1.234.5" gives "1,234,5"; text
        ' with no dot, including the "0" shortcut above, comes back unchanged.
        For f = 1 To MyLong
            unCarac = Mid(unValor, f, 1)
            If unCarac = "." Then
                PuntoToComa = PuntoToComa & ","
            Else
                PuntoToComa = PuntoToComa & unCarac
            End If
        Next
    End Function
    Function CorregirNombresOCR(cNombre As String) As String
        On Error GoTo L1
        Dim i As Int16
        Dim pos As Int16
        Dim respuesta As String = ""
        Dim Letra As String
        Dim MyLong As Int16
        ' Underscores are removed and the text is uppercased before anything else, so lowercase
        ' accented vowels become the uppercase forms the loop keeps. cNombre is passed by value,
        ' so the caller's string is not changed.
        cNombre = UCase(Replace(cNombre, "_", ""))
        cNombre = Replace(cNombre, "!", "E")
        cNombre = Replace(cNombre, "$", "S")
        cNombre = Replace(cNombre, "~", "L")
        cNombre = Replace(cNombre, ".", "")
        MyLong = Len(cNombre)
        For i = 1 To MyLong
            Letra = Mid(cNombre, i, 1)
            ' Spaces, hyphens, Ç, Ñ and uppercase accented vowels pass as they are. Each digit is
            ' replaced by a fixed letter (0→O, 1→I, 2→Z, 3 and 8→B, 4→K, 5→S, 6→G, 7→T, 9→Q) and Ü
            ' by O. Anything else is kept only if its code is an ASCII letter or digit.
            If Letra = " " Or Letra = "-" Or Letra = "Ç" Or Letra = "Ñ" Or Letra = "Á" Or Letra = "É" Or Letra = "Í" Or Letra = "Ó" Or Letra = "Ú" Then
                respuesta = respuesta & Letra
            Else
                If (Letra = "0") Then
                    respuesta = respuesta + "O"
                    Continue For
                End If

                If (Letra = "1") Then
                    respuesta = respuesta + "I"
                    Continue For
                End If

                If (Letra = "2") Then
                    respuesta = respuesta + "Z"
                    Continue For
                End If

                If (Letra = "3") Then
                    respuesta = respuesta + "B"
                    Continue For
                End If

                If (Letra = "4") Then
                    respuesta = respuesta + "K"
                    Continue For
                End If

                If (Letra = "5") Then
                    respuesta = respuesta + "S"
                    Continue For
                End If

                If (Letra = "6") Then
                    respuesta = respuesta + "G"
                    Continue For
                End If

                If (Letra = "7") Then
                    respuesta = respuesta + "T"
                    Continue For
                End If

                If (Letra = "8") Then
                    respuesta = respuesta + "B"
                    Continue For
                End If

                If (Letra = "9") Then
                    respuesta = respuesta + "Q"
                    Continue For
                End If

                'Este caso es excepcional solo en certificado digital y DNI
                If (Letra = "Ü") Then
                    respuesta = respuesta + "O"
                    Continue For
                End If

                ' Every digit has already been replaced above, so only ASCII letters pass this
                ' test and other symbols are dropped.
                pos = Asc(Letra)
                If Not (pos < 48 Or (pos >= 58 And pos <= 64) Or (pos >= 91 And pos <= 96) Or pos >= 123) Then
                    respuesta = respuesta & Letra
                End If
            End If
        Next


        ' Example: "j0se_ p!rez dl r1o" becomes "JOSE PEREZ DL RIO" after the loop and "JOSE PEREZ
        ' DE RIO" after CorregirPreposiciones.
        respuesta = Trim(CorregirPreposiciones(respuesta))

        ' Only one hyphen is cut at each end, so "--PINO-" gives "-PINO"; the final Trim removes
        ' any space this exposes.
        If Left(respuesta, 1) = "-" Then respuesta = Right(respuesta, Len(respuesta) - 1)
        If Right(respuesta, 1) = "-" Then respuesta = Left(respuesta, Len(respuesta) - 1)
        CorregirNombresOCR = Trim(respuesta)
L0:
        On Error Resume Next
        Exit Function
L1:
        Resume L0
        Resume
    End Function
    Function QUITARCARACTERESNOVALIDOSNOMBREFILES(cNombre As String) As String
        On Error GoTo L1
        Dim i As Int16
        Dim pos As Int16
        Dim respuesta As String = ""
        Dim Letra As String
        Dim MyLong As Int16
        MyLong = Len(cNombre)
        For i = 1 To MyLong
            Letra = Mid(cNombre, i, 1)
            ' Unlike QUITARCARACTERESNOIMPRIMIBLES, only space, Ñ and uppercase accented vowels
            ' are whitelisted, so dots, hyphens and slashes are dropped: "Acta 1/2.pdf" gives
            ' "Acta 12pdf".
            If Letra = " " Or Letra = "Ñ" Or Letra = "Á" Or Letra = "É" Or Letra = "Í" Or Letra = "Ó" Or Letra = "Ú" Then
                respuesta = respuesta & Letra
            Else
                If (Letra = ":" Or Letra = "," Or Letra = ";" Or Letra = "?" Or Letra = "¿" Or Letra = "!") Then
                    Continue For
                End If

                pos = Asc(Letra)
                If Not (pos < 48 Or (pos >= 58 And pos <= 64) Or (pos >= 91 And pos <= 96) Or pos >= 123) Then
                    respuesta = respuesta & Letra
                End If
            End If

        Next
L0:
        On Error Resume Next
        ' The result is assigned after L0, so after an error the characters gathered so far are
        ' still returned rather than Nothing.
        QUITARCARACTERESNOVALIDOSNOMBREFILES = respuesta
        Exit Function
L1:
        Resume L0
        Resume
    End Function

    ''' <summary>
    ''' The first three fixes need a following space and the last two a space on each side, so a
    ''' word at the end of the text is never changed. Example: "QUARAREL DL PINO" gives "QUARAREL DE PINO".
    ''' </summary>
    Function CorregirPreposiciones(vprep As String) As String
        On Error GoTo L1
        ' Replace compares exactly by default, so only uppercase text is corrected;
        ' CorregirNombresOCR uppercases before calling.
        vprep = Replace(vprep, "DF ", "DE ")
        vprep = Replace(vprep, "DL ", "DE ")
        vprep = Replace(vprep, "DG ", "DE ")
        vprep = Replace(vprep, " OE ", " DE ")
        vprep = Replace(vprep, " OS ", " DE ")
        CorregirPreposiciones = vprep
L0:
        On Error Resume Next
        Exit Function
L1:
        Resume L0
        Resume
    End Function

    Function QUITARCARACTERESAlfabeticos(cNombre As String) As String
        On Error GoTo L1
        Dim i As Int16
        Dim pos As Int16
        Dim respuesta As String = ""
        Dim Letra As String
        Dim MyLong As Int16
        MyLong = Len(cNombre)
        For i = 1 To MyLong
            Letra = Mid(cNombre, i, 1)
            pos = Asc(Letra)
            ' Only codes 48–57, the ASCII digits, are kept: "B-123.45" gives "12345", and text
            ' with no digits gives "".
            If (pos >= 48 And pos <= 57) Then
                respuesta = respuesta & Letra
            End If
        Next
        QUITARCARACTERESAlfabeticos = respuesta
L0:
        On Error Resume Next
        Exit Function
L1:
        Resume L0
        Resume
    End Function
    Function EsNumeroObmeza(cNombre As String) As Boolean
        'cNombre Nombre a comprobar
        On Error GoTo L1
        ' The result starts True and turns False at the first character outside 0–9, so an empty
        ' or Nothing input gives True; ObtenerColeccionItem tests for "" separately for that
        ' reason.
        EsNumeroObmeza = True
        Dim i As Int16
        Dim pos As Int16
        Dim Letra As String
        Dim MyLong As Int16
        MyLong = Len(cNombre)
        For i = 1 To MyLong
            Letra = Mid(cNombre, i, 1)
            pos = Asc(Letra)
            If Not (pos >= 48 And pos <= 57) Then
                EsNumeroObmeza = False
                Exit For
            End If
        Next
L0:
        On Error Resume Next
        Exit Function
L1:
        Resume L0
        Resume
    End Function
    Function CorregirNumeroDI(vnumdni As String) As String
        On Error GoTo L1
        Dim rdni As String = vnumdni
        ' Tabs become hyphens and every hyphen is removed further down, so tabs, spaces and the
        ' listed punctuation all vanish, while "!" and "¡" become "1" and the character with code
        ' 149 is dropped.
        rdni = Replace(Trim(vnumdni), vbTab, "-")
        rdni = Replace(rdni, " ", "")
        rdni = UCase(Replace(rdni, "--", ""))
        rdni = Replace(rdni, "-", "")
        rdni = Replace(rdni, "?", "")
        rdni = Replace(rdni, ".", "")
        rdni = Replace(rdni, "'", "")
        rdni = Replace(rdni, "*", "")
        rdni = Replace(rdni, "/", "")
        rdni = Replace(rdni, ">", "")
        rdni = Replace(rdni, "<", "")
        rdni = Replace(rdni, "$", "")
        rdni = Replace(rdni, "&", "")
        rdni = Replace(rdni, "!", "1")
        rdni = Replace(rdni, "¡", "1")
        rdni = Replace(rdni, (ControlChars.Quote), "")
        rdni = Replace(rdni, "~", "")
        rdni = Replace(rdni, (Chr(149)), "")
        rdni = UCase(Replace(rdni, "--", ""))

        ' A nine-character result that starts with 8 or 9 and ends in a digit has its first
        ' character replaced by "B": "81234567-8" cleans to "812345678" and becomes "B12345678".
        ' Other lengths are left as they are.
        If Len(rdni) = 9 And Left(rdni, 1) = "8" And EsNumeroObmeza(Right(rdni, 1)) Then rdni = "B" & Right(rdni, Len(rdni) - 1)
        If Len(rdni) = 9 And Left(rdni, 1) = "9" And EsNumeroObmeza(Right(rdni, 1)) Then rdni = "B" & Right(rdni, Len(rdni) - 1)
L0:
        On Error Resume Next
        CorregirNumeroDI = rdni
        Exit Function
L1:
        Resume L0
        Resume
    End Function
    Function ObtenerColeccionItem(strcad As String) As Collection
        'Obtener Coleccion de elementos por medio del Tabulador y Espacios
        On Error GoTo L0
        Dim unCol As New Collection
        Dim coleccionOrdenada As Collection
        Dim i As Int16
        Dim f, cad As String
        cad = ""
        f = ""
        Dim numespacios As Int16 = 0
        Dim VieneAntes As String = ""
        Dim list_itemAntesError = ""
        Dim bSehizoUniondeDos = False

        ' First pass splits on tabs and spaces. A tab adds the pending token and then three " "
        ' markers. A space adds the pending token, or a single " " marker when none is pending. No
        ' marker is added at position 1. Example: "12 34", a tab, "AB" gives "12", "34", " ", " ",
        ' " ", "AB".
        For i = 1 To Len(strcad)
            f = Mid(strcad, i, 1)
            If f = vbTab Then
                If cad <> "" Then
                    unCol.Add(cad)
                End If
                If i > 1 Then
                    'Añadiendo espacios al insertar tabulador
                    unCol.Add(" ")
                    unCol.Add(" ")
                    unCol.Add(" ")
                End If
                cad = ""
            ElseIf f = " " Then
                If cad <> "" Then
                    unCol.Add(cad)  'Añadir la cadena anterior a insertar después del espacio
                Else
                    If i > 1 Then unCol.Add(" ") 'Añadir cadena con espacio
                End If
                cad = ""
            Else
                cad = cad & f
            End If
        Next

        If cad <> "" Then unCol.Add(cad)
        ' Fewer than two items are returned as split, with no joining.
        If unCol.Count < 2 Then Return unCol

        coleccionOrdenada = New Collection
        i = 0  'Borrando Item anterior
        cad = ""
        ' coleccionOrdenada is the same object as unCol, so every item added in the loop below is
        ' appended to the collection being walked; the New Collection above is discarded.
        coleccionOrdenada = unCol
        bSehizoUniondeDos = False
        ' In the second pass i trails the 1-based position of f by one, so unCol(i) is the item
        ' before f and unCol(i - 1) the one before that; the first item is only stepped over.
        For Each f In coleccionOrdenada
            If i > 0 Then
                ' Markers are passed over. After a group is completed, the next item, marker or
                ' not, only clears bSehizoUniondeDos, so a real item directly after the group is
                ' not examined.
                If Not f = " " And Not bSehizoUniondeDos Then

                    ' When the previous cleaned token and this one both hold only digits and this
                    ' raw token starts with "." or ",", their join is appended as an extra item;
                    ' VieneAntes has already lost its own separators at this point.
                    If Not (String.IsNullOrEmpty(VieneAntes)) AndAlso Not (String.IsNullOrEmpty(f)) AndAlso (EsNumeroObmeza((QuitarSignosSeparacionNumeros(VieneAntes))) AndAlso EsNumeroObmeza((QuitarSignosSeparacionNumeros(f)))) Then
                        If Right(VieneAntes, 1) = "." OrElse Left(f, 1) = "." OrElse Right(VieneAntes, 1) = "," OrElse Left(f, 1) = "," Then
                            Dim CADE = VieneAntes + f
                            unCol.Add(CADE)
                        End If
                    End If
                    VieneAntes = QuitarSignosSeparacionNumeros(f)
                    ' Digit tokens accumulate in cad. A total of 11 digits, or 9 digits starting
                    ' above 5, is appended as one item and cad restarts. Example: "123 456 789 12"
                    ' builds "123456", then "123456789" (first digit 1, so it goes on) and appends
                    ' "12345678912"; "612 345 678" appends "612345678".
                    If EsNumeroObmeza(VieneAntes) And VieneAntes <> "" Then
                        If cad <> "" Then
                            If Len(cad & VieneAntes) = 11 Then
                                unCol.Add(cad & VieneAntes) : cad = "" : bSehizoUniondeDos = True
                            Else
                                If Len(cad & VieneAntes) = 9 And Val(Left(cad, 1)) > 5 Then
                                    unCol.Add(cad & VieneAntes) : cad = "" : bSehizoUniondeDos = True
                                Else
                                    cad = cad & VieneAntes
                                End If
                            End If
                        Else
                            'Encontrar el caso error detectado en banco
                            list_itemAntesError = QuitarSignosSeparacionNumeros(unCol(i))
                            ' With nothing accumulated, a group starts from the previous item plus
                            ' this one, but only if the previous item is all digits. When the
                            ' previous item is a " " marker, the item two back is used instead, so
                            ' one marker gap is bridged.
                            If (list_itemAntesError = " ") Then
                                'En caso error solo es espacio con caso error
                                If (i > 1) Then
                                    list_itemAntesError = QuitarSignosSeparacionNumeros(unCol(i - 1))
                                    If (list_itemAntesError = " ") Then
                                        cad = ""
                                    Else
                                        If EsNumeroObmeza(list_itemAntesError) Then
                                            If Len(cad) = 11 Then
                                                unCol.Add(cad)
                                            Else
                                                If Len(cad) = 9 And Val(Left(cad, 1)) > 5 Then
                                                    unCol.Add(cad)
                                                End If
                                            End If

                                            cad = list_itemAntesError + VieneAntes 'Se ha comprobado el grupo anterior y se empieza otro
                                        Else
                                            cad = ""
                                        End If
                                    End If
                                Else
                                    cad = ""
                                End If
                            Else
                                'Comprobar que el grupo acumulado no es un url1
                                If EsNumeroObmeza(list_itemAntesError) Then
                                    If Len(cad) = 11 Then
                                        unCol.Add(cad)
                                    Else
                                        If Len(cad) = 9 And Val(Left(cad, 1)) > 5 Then
                                            unCol.Add(cad)
                                        End If
                                    End If
                                    cad = list_itemAntesError + VieneAntes   'Se ha comprobado el grupo anterior y empieza otro grupo
                                Else
                                    cad = ""
                                End If
                            End If

                        End If
                    Else
                        'Comprobar que el grupo acumulado no es un valor rep2
                        If Not cad = "" Then
                            ' A non-digit item closes any pending group with no length check: cad
                            ' is inserted before position i, ahead of the previous item, and i is
                            ' bumped so the counter stays aligned with the shifted items.
                            unCol.Add(cad, , , i) 'El grupo lo fuerza el valor rep
                            i = i + 1
                        End If
                        cad = ""
                    End If

                Else
                    bSehizoUniondeDos = False  'añadir mas elementos a resultado
                End If 'Proceso de comprobación
            End If
            i = i + 1
        Next

        ' Whatever is still accumulated is appended with no length check.
        If Not cad = "" Then unCol.Add(cad) 'Iteracion final de comprobación
        coleccionOrdenada = unCol
        unCol = New Collection 'Limpiar resultado para reiniciar
        ' Only items that are not blank are copied, which drops the " " markers; the joined groups
        ' stay at the end, after the original tokens.
        For Each f In coleccionOrdenada
            If Not Trim(f) = "" Then unCol.Add(f) 'Eliminar espacios añadidos en comprobación anterior
        Next

        'agrupar cadenas
        '7 2159 18 90272499
        If unCol.Count < 4 Then Return unCol
        ' The last pass looks for four consecutive all-digit items of lengths 4, 4, 2 and 10 and
        ' appends their 20-digit join, stopping at the first match. Example: "1234", "5678", "12",
        ' "1234567890" add "12345678121234567890".
        i = 1
        For Each f In unCol
            If i > unCol.Count - 3 Then Exit For 'No se puede dar si solo quedan tres códigos
            If EsNumeroObmeza(f) And Len(f) = 4 Then
                If EsNumeroObmeza(unCol(i + 1)) And Len(unCol(i + 1)) = 4 Then
                    If EsNumeroObmeza(unCol(i + 2)) And Len(unCol(i + 2)) = 2 Then
                        If EsNumeroObmeza(unCol(i + 3)) And Len(unCol(i + 3)) = 10 Then
                            unCol.Add(f & unCol(i + 1) & unCol(i + 2) & unCol(i + 3))
                            Exit For
                        End If
                    End If
                End If
            End If
            i = i + 1
        Next

        On Error Resume Next
        ObtenerColeccionItem = unCol
        Exit Function
' An error anywhere jumps here and returns unCol as it stands, so a failure before the cleanup
' pass can return a collection that still holds markers.
L0:
        Return unCol
    End Function

    Function EsSimboloMonedaObmeza(ByVal strcad As String) As Boolean
        'VALIDAR SIMBOLOS MONEDA TITULO 2 Comun
        On Error GoTo L0
        Dim simbolos As String = ",?,e,eu,eur,euro,euros,pt,pts,ptas,€,$"
        ' The input is lowercased and wrapped in commas so that only a whole entry matches: "EUR"
        ' finds ",eur," and gives True, while "eu r" or an empty string give False. An error falls
        ' to L0, and the function returns its default False.
        If InStr(1, simbolos, "," & LCase(strcad) & ",") > 0 Then
            Return True
        Else
            Return False
        End If
L0:
    End Function

    Function ColToSTRntn(varColection As Collection, strCarSeparador As String, Optional NumVecesCarSeparador As Int16 = 1) As String
        'COMVERTIR COLECTION A CADENAS SIN CORTES DE CARACTERES
        On Error GoTo L1
        Dim cadena As String = ""
        ' Nothing or an empty collection gives "" without entering the loop.
        If varColection Is Nothing Then
            GoTo L0
        ElseIf varColection.Count = 0 Then
            GoTo L0
        End If
        Dim varitem As Object
        Dim vi As Int16
        For Each varitem In varColection
            ' Every item, the last included, is followed by the separator repeated
            ' NumVecesCarSeparador times, and only one final character is cut afterwards. Example:
            ' ("a","b") with "|" once gives "a|b|", then "a|b"; with "|" twice it ends as "a||b|".
            If NumVecesCarSeparador = 1 Then
                cadena = cadena & varitem & strCarSeparador
            Else
                cadena = cadena & varitem
                For vi = 1 To NumVecesCarSeparador
                    cadena = cadena & strCarSeparador
                Next
            End If
        Next

        cadena = Left(cadena, Len(cadena) - 1)
L0:
        On Error Resume Next
        ColToSTRntn = cadena
        Exit Function
L1:
        Resume

    End Function

    Function QuitarSignosSeparacionNumeros(strcad As String) As String
        'Conservar Carácteres imprimibles
        On Error GoTo L0
        ' The first filter keeps only ASCII letters, digits and its whitelist. The Replace chain
        ' then removes ".", ",", "-", "?", "/", "+", "(" and ")" (codes 45, 63, 47, 43, 40, 41).
        ' Spaces stay, so "(91) 555-12.34" gives "91 5551234".
        strcad = QUITARCARACTERESNOIMPRIMIBLES(strcad)
        Return Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(strcad, ".", ""), ",", ""), Chr(45), ""), Chr(63), ""), Chr(47), ""), Chr(43), ""), Chr(40), ""), Chr(41), "")
L0:
    End Function

    Function QuitarDosoMasEspacios(strcad As String) As String
        On Error GoTo L0
        ' Each Replace pass works left to right without rescanning its own output, so long runs
        ' shrink in steps. Example: nine spaces become four after the first six-space pass and one
        ' after the four-space pass.
        strcad = Replace(strcad, vbTab, " ")
        strcad = Replace(strcad, "      ", " ")
        strcad = Replace(strcad, "      ", " ")
        strcad = Replace(strcad, "     ", " ")
        strcad = Replace(strcad, "    ", " ")
        strcad = Replace(strcad, "   ", " ")
        strcad = Replace(strcad, "  ", " ")
        Return strcad
L0:
    End Function

    Function colEliminarDuplicados(colOrigen As Collection) As Collection
        'Eliminar Duplicados de una colection
        On Error GoTo L0
        Dim col As Collection = New Collection
        ' A Nothing collection fails on Count and the handler returns Nothing; an empty one gives
        ' an empty collection.
        If colOrigen.Count = 0 Then Return col
        Dim f As Object
        Dim y As Object
        Dim yaRepet As Boolean
        ' Each item is compared with every item already kept, using late-bound =, so order is
        ' preserved and only the first occurrence stays: ("a","b","a") gives ("a","b"). The work
        ' grows with the square of the count.
        For Each f In colOrigen
            'Para cada uno de origen comprobar si existe en el destino
            yaRepet = False
            For Each y In col
                'Comprobar si ya se encuentra en la tabla destino
                yaRepet = (y = f)
                If yaRepet Then Exit For
            Next
            If Not yaRepet Then
                col.Add(f)
            End If
        Next
        'si no está el origen en el destino, añadirlo.
        On Error Resume Next
        Return col
L0:

    End Function

    Function PuntoToComaComaToPunto(ByVal strvalor As String) As String
        'PASAR PUNTO A COMA - COMA A PUNTO
        Dim strRes As String
        ' "-" is the temporary mark for dots, so "1.234,56" gives "1,234.56", and any hyphen
        ' already in the input ends as a comma: "-5.0" gives ",5,0".
        strRes = Replace(strvalor, ".", "-")
        strRes = Replace(strRes, ",", ".")
        strRes = Replace(strRes, "-", ",")
        Return strRes
    End Function

    Function CadenaToMoneda(ByVal strvalor As String) As Double
        'Convertir cadena a número independientemente de los separadores de miles y decimales
        'que vienen en los números de las facturas
        On Error GoTo L2
        Dim resultado As Double = 0
        ' CDbl reads the text with the current culture's separators; the branches below decide
        ' which mark becomes ",", which becomes "." and which is removed. Any failure jumps to L2
        ' and returns resultado as it was, 0 if no CDbl succeeded, so "abc" gives 0.
        If Len(strvalor) = 1 Then
            resultado = CDbl(strvalor)
        Else
            ' Doubled marks collapse and mixed pairs become one ","; then leading and trailing
            ' dots and commas are stripped, so ",12.50." becomes "12.50". If nothing is left, the
            ' value is 0.
            strvalor = Replace(strvalor, ",,", ",")
            strvalor = Replace(strvalor, "..", ".")
            strvalor = Replace(strvalor, ",.", ",")
            strvalor = Replace(strvalor, ".,", ",")
            Do While Right(strvalor, 1) = "."
                strvalor = Left(strvalor, Len(strvalor) - 1)
            Loop
            Do While Right(strvalor, 1) = ","
                strvalor = Left(strvalor, Len(strvalor) - 1)
            Loop
            Do While Left(strvalor, 1) = "."
                strvalor = Right(strvalor, Len(strvalor) - 1)
            Loop
            Do While Left(strvalor, 1) = ","
                strvalor = Right(strvalor, Len(strvalor) - 1)
            Loop
            If Len(strvalor) = 0 Then
                resultado = 0
            ElseIf Len(strvalor) = 1 Then
                resultado = CDbl(strvalor)
            Else
                Dim posPunto, posPunto2, posComa, posComa2 As Int16
                Select Case Len(strvalor)
                    ' Up to four characters, every dot becomes a comma, so "1.5" is read as "1,5".
                    Case Is < 5
                        strvalor = Replace(strvalor, ".,", ",")
                        strvalor = Replace(strvalor, ".", ",")
                        strvalor = Replace(strvalor, ",,", ",")
                        resultado = CDbl(strvalor)
                    ' At five characters, a dot at position 3 or later becomes a comma ("12.50" to
                    ' "12,50"), while a dot at position 2, or none, leaves the text as it is, so
                    ' "1.250" goes to CDbl unchanged.
                    Case 5
                        posPunto = InStr(1, strvalor, ".")
                        If posPunto > 2 Then
                            strvalor = Replace(strvalor, ".,", ",")
                            strvalor = Replace(strvalor, ".", ",")
                            strvalor = Replace(strvalor, ",,", ",")
                            resultado = CDbl(Replace(strvalor, ".", ","))
                        Else
                            resultado = CDbl(strvalor)
                        End If
                    Case Else
                        posPunto = InStr(1, strvalor, ".")
                        ' Six characters or more with no dot: plain digits go straight to CDbl.
                        If posPunto = 0 Then
                            posComa = InStr(1, strvalor, ",")
                            If posComa = 0 Then
                                resultado = CDbl(strvalor)
                            Else
                                ' With two or more commas, a comma second, third or fifth from the
                                ' end stays as the decimal mark and earlier commas become dots
                                ' ("1,234,56" gives "1.234,56"); otherwise every comma becomes a
                                ' dot ("1,234,567" gives "1.234.567").
                                posComa2 = InStr(posComa + 1, strvalor, ",")
                                If posComa2 > 0 Then
                                    If Len(strvalor) - posComa2 = 0 Or Right(strvalor, 1) = "," Then
                                        If Len(strvalor) - posComa < 3 Or Left(Right(strvalor, 5), 1) = "," Then
                                            resultado = CDbl(Left(strvalor, Len(strvalor) - 1))
                                        Else
                                            resultado = CDbl(Replace(Left(strvalor, Len(strvalor) - 1), ",", "."))
                                        End If
                                    ElseIf Left(Right(strvalor, 2), 1) = "," Then
                                        strvalor = Replace(Left(strvalor, Len(strvalor) - 2), ",", ".") & Right(strvalor, 2)
                                        resultado = CDbl(strvalor)
                                    ElseIf Left(Right(strvalor, 3), 1) = "," Then
                                        strvalor = Replace(Left(strvalor, Len(strvalor) - 3), ",", ".") & Right(strvalor, 3)
                                        resultado = CDbl(strvalor)
                                    ElseIf Left(Right(strvalor, 5), 1) = "," Then
                                        strvalor = Replace(Left(strvalor, Len(strvalor) - 5), ",", ".") & Right(strvalor, 5)
                                        resultado = CDbl(strvalor)
                                    Else
                                        resultado = CDbl(Replace(strvalor, ",", "."))
                                    End If
                                Else
                                    ' With one comma, it stays decimal when fewer than three
                                    ' characters follow it or it is fifth from the end ("12345,67"
                                    ' is unchanged); otherwise it becomes a dot ("123,456" gives
                                    ' "123.456").
                                    If Len(strvalor) - posComa < 3 Or Left(Right(strvalor, 5), 1) = "," Then
                                        resultado = CDbl(strvalor)
                                    Else
                                        resultado = CDbl(Replace(strvalor, ",", "."))
                                    End If
                                End If
                            End If
                        Else
                            posComa = InStr(1, strvalor, ",")
                            If posComa = 0 Then
                                posPunto2 = InStr(posPunto + 1, strvalor, ".")
                                If posPunto2 = 0 Then
                                    ' With one dot and no comma, it becomes a comma when fewer
                                    ' than three characters follow it or it is fifth from the end
                                    ' ("1234.56" gives "1234,56"); otherwise it stays ("123.456").
                                    If Len(strvalor) - posPunto < 3 Or Left(Right(strvalor, 5), 1) = "." Then
                                        strvalor = Replace(strvalor, ".", ",")
                                    End If
                                    resultado = CDbl(strvalor)
                                Else
                                    ' Several dots: one or two digits after the last dot make it
                                    ' decimal, so "1.234.5" becomes "1.234,5", 1234.5; otherwise
                                    ' the dots group thousands and "1.234.567" is 1234567.
                                    If Len(strvalor) - posPunto = 0 Or Right(strvalor, 1) = "." Then
                                        If Len(strvalor) - posPunto2 < 3 Then
                                            strvalor = Left(strvalor, Len(strvalor) - posPunto2) & "," & Right(strvalor, posPunto2 - 1)
                                            resultado = CDbl(strvalor)
                                        Else
                                            resultado = CDbl(strvalor)
                                        End If
                                    ElseIf Left(Right(strvalor, 2), 1) = "." Then
                                        strvalor = Left(strvalor, Len(strvalor) - 2) & "," & Right(strvalor, 1)
                                        resultado = CDbl(strvalor)
                                    ElseIf Left(Right(strvalor, 3), 1) = "." Then
                                        strvalor = Left(strvalor, Len(strvalor) - 3) & "," & Right(strvalor, 2)
                                        resultado = CDbl(strvalor)
                                    Else
                                        resultado = CDbl(strvalor)
                                    End If
                                End If
                            Else
                                posComa2 = InStr(posComa + 1, strvalor, ",")
                                If posComa2 = 0 Then
                                    ' With one comma and at least one dot, fewer than three
                                    ' characters after the comma keep the text ("1.234,56"); fewer
                                    ' than three after the first dot swap the two marks
                                    ' ("1,234.56" gives "1.234,56").
                                    If Len(strvalor) - posComa < 3 Then
                                        resultado = CDbl(strvalor)
                                    ElseIf Len(strvalor) - posPunto < 3 Then
                                        strvalor = Replace(strvalor, ".", "-")
                                        strvalor = Replace(strvalor, ",", ".")
                                        strvalor = Replace(strvalor, "-", ",")
                                        resultado = CDbl(strvalor)
                                    Else
                                        ' Otherwise the text is tried as it stands and, if that
                                        ' fails, both marks are removed and the digits are read as
                                        ' a whole number.
                                        If Double.TryParse(strvalor, resultado) Then
                                        Else
                                            strvalor = Replace(strvalor, ".", "")
                                            strvalor = Replace(strvalor, ",", "")
                                            resultado = CDbl(strvalor)
                                        End If
                                    End If
                                Else
                                    ' With several commas and a dot, fewer than three characters
                                    ' after the first dot swap the marks. Otherwise a single dot
                                    ' and all commas become dots, and with several dots the commas
                                    ' are removed.
                                    If Len(strvalor) - posPunto < 3 Then
                                        strvalor = Replace(strvalor, ".", "-")
                                        strvalor = Replace(strvalor, ",", ".")
                                        strvalor = Replace(strvalor, "-", ",")
                                        resultado = CDbl(strvalor)
                                    Else
                                        posPunto2 = InStr(posPunto + 1, strvalor, ".")
                                        If posPunto2 = 0 Then
                                            strvalor = Replace(strvalor, ".", "-")
                                            strvalor = Replace(strvalor, ",", ".")
                                            strvalor = Replace(strvalor, "-", ".")
                                            resultado = CDbl(strvalor)
                                        Else
                                            strvalor = Replace(strvalor, ",", "")
                                            resultado = CDbl(strvalor)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                End Select
            End If
        End If
L1:
        CadenaToMoneda = resultado
        Exit Function
L2:
        Resume L1
        Resume
    End Function

    Function ObtenerColeccionItemTelefono(strcad As String, cortarnum As Boolean) As ColCadenasDiccionario
        'Obtener coleccion de telefonos por medio del Tabulador y Espacios
        On Error GoTo L0
        Dim unCol As New ColCadenasDiccionario
        Dim i As Int16
        Dim f, cad As String
        cad = ""
        f = ""
        Dim numespacios As Int16
        Dim VieneAntes As String = ""
        numespacios = 0
        Dim ultimoAnadido As String = ""
        Dim bSehizoUniondeDos = False

        ' Hyphens, dots, slashes and backslashes become spaces and brackets go, so "(91)
        ' 555-12-34" arrives as "91 555 12 34"; "?", "¿" and lowercase "ó" are read as the digit
        ' 2.
        strcad = Replace(strcad, "-", " ")
        strcad = Replace(strcad, ".", " ")
        strcad = Replace(strcad, "/", " ")
        strcad = Replace(strcad, "\", " ")
        strcad = Replace(strcad, "(", "")
        strcad = Replace(strcad, ")", "")
        strcad = Replace(strcad, "?", "2")
        strcad = Replace(strcad, "¿", "2")
        strcad = Replace(strcad, "ó", "2")
        ' A single space inside a number does not split it, so "91 555 12 34" gives "915551234".
        ' numespacios counts spaces since the last digit, and a token closes only at a second
        ' space, a tab or a non-digit character, which is itself dropped.
        For i = 1 To Len(strcad)
            f = Mid(strcad, i, 1)
            If f = vbTab Then
                If cad <> "" And ultimoAnadido <> cad Then
                    unCol.Add(cad)
                    ultimoAnadido = cad
                End If
                cad = ""
                numespacios = 0
            ElseIf f = " " Then
                If cad <> "" Then
                    numespacios = numespacios + 1
                    If Not numespacios < 2 Then
                        If cad <> "" And ultimoAnadido <> cad Then
                            unCol.Add(cad)
                            ultimoAnadido = cad
                        End If
                        cad = ""
                        numespacios = 0
                    End If
                End If
            Else
                If EsNumeroObmeza(f) Then
                    ' In VB And binds tighter than Or, so the test reads as 8 digits starting
                    ' above 5, or 10 digits. With cortarnum, the digit that brings cad to 9 or 11
                    ' digits closes the token at once, so "612 345 678 913" gives "612345678" and
                    ' "913".
                    If cortarnum And (Len(cad) = 8 And Val(Left(cad, 1)) > 5 Or Len(cad) = 10) Then
                        cad = cad & f
                        unCol.Add(cad)
                        ultimoAnadido = cad
                        cad = ""
                        numespacios = 0
                    Else
                        numespacios = 0
                        cad = cad & f
                    End If
                Else
                    ' The checks against ultimoAnadido stop a token equal to the one just added
                    ' from being added again, though equal tokens that are not consecutive are all
                    ' kept; the cortarnum cut adds without this check.
                    If cad <> "" And ultimoAnadido <> cad Then
                        unCol.Add(cad)
                        ultimoAnadido = cad
                    End If
                    cad = ""
                    numespacios = 0
                End If
            End If
        Next

        If cad <> "" And cad <> ultimoAnadido Then
            unCol.Add(cad)
        End If
        On Error Resume Next
        ObtenerColeccionItemTelefono = unCol
        Exit Function
' An error returns the tokens gathered so far.
L0:
        Return unCol
    End Function

    Function QuitarCaracteresNOAlfabeticosPrincipioFinal(cNombre As String) As String
        'Quitar los caracteres no alfanumericos del principio y del final
        Dim i, pos As Integer
        Dim Letra As String
        Dim respuesta As String = cNombre
        Try
            respuesta = ""
            Dim posicion As Integer = 0
            ' The forward scan finds the first ASCII letter or digit, and the backward scan, over
            ' the already-cut text, finds the last one; everything between is kept as it is.
            ' Example: "--ABC 12.." gives "ABC 12".
            For i = 1 To Len(cNombre)
                Letra = Mid(cNombre, i, 1)
                pos = Asc(Letra)
                If Not (pos < 48 Or (pos >= 58 And pos <= 64) Or (pos >= 91 And pos <= 96) Or pos >= 123) Then
                    posicion = i
                    Exit For
                End If
            Next
            If posicion > 0 Then
                respuesta = cNombre.Substring(posicion - 1, cNombre.Length - posicion + 1)
            Else
                respuesta = cNombre
            End If
            posicion = 0
            For i = Len(respuesta) To 1 Step -1
                Letra = Mid(respuesta, i, 1)
                pos = Asc(Letra)
                If Not (pos < 48 Or (pos >= 58 And pos <= 64) Or (pos >= 91 And pos <= 96) Or pos >= 123) Then
                    posicion = i
                    Exit For
                End If
            Next
            ' With no letter or digit at all, posicion stays 0 and the result is "", so "..."
            ' gives "".
            If posicion < Len(respuesta) Then respuesta = respuesta.Substring(0, posicion)
            Return respuesta
        Catch ex As Exception
        End Try
        ' The Catch is empty, so an error returns respuesta as it stood at that moment.
        Return respuesta
    End Function
End Module
