Module FuncionesClsDatosFacturas
    ''' <summary>
    ''' Matching is by substring on the upper-cased phrase, so short keys such as TL, TF, AX or TAL
    ''' also match inside longer words. Any phrase containing those letters anywhere returns True.
    ''' </summary>
    Public Function FraseContienePalabrasTelefono(ByVal strcad As String) As Boolean
        On Error GoTo Error_In
        Dim strPalTlf(10) As String
        Dim ind As Short

        FraseContienePalabrasTelefono = False
        'Comprobar que en la frase no hay ninguna de las siguientes palabras que pueden
        'llevar el teléfono
        strcad = UCase(strcad)
        strPalTlf(0) = "FAX"
        strPalTlf(1) = "TLF"
        strPalTlf(2) = "TEL"
        strPalTlf(3) = "AX."
        strPalTlf(4) = "TELEFONO"
        strPalTlf(5) = "TELF"
        strPalTlf(6) = "TELÉFONO"
        strPalTlf(7) = "TL"
        strPalTlf(8) = "TF"
        strPalTlf(9) = "AX"
        strPalTlf(10) = "TAL"

        ' The loop bounds must match the array bounds of strPalTlf. Order does not matter, because
        ' the first hit returns True.
        For ind = 0 To 10
            If InStr(1, strcad, strPalTlf(ind)) > 0 Then
                FraseContienePalabrasTelefono = True
                Exit Function
            End If
        Next

' A runtime error jumps here and leaves the result False.
Error_In:

    End Function
    Public Function EsFraseInscripcionRegistro(ByVal strcad As String) As Boolean
        On Error GoTo Error_ffir
        Dim SlStrings As String
        'Devuelve si en la cadena se encuentran alguno de los strings
        EsFraseInscripcionRegistro = False

        ' The leading and trailing commas let the first and last entries match like the rest.
        SlStrings = ",HOJA,FOLIO,INSCRIPCION,TOMO,LIBRO,REGISTRO,MERCANTIL,SECCION,SECCIÓN,INSCRIPCIÓN,DEL,CIF,C1F,C.I.F,CI.F,C.LF,C.I.F.,CIE,INSCRITO,INSC.,INSC,REG.,MERC.,"

        ' The whole upper-cased phrase must equal one entry exactly. "TOMO" matches but "TOMO 12"
        ' does not, and an empty phrase never matches. A phrase that itself contains commas can
        ' match a run of entries, such as "HOJA,FOLIO".
        If InStr(1, SlStrings, "," & UCase(strcad) & ",") > 0 Then
            EsFraseInscripcionRegistro = True : Exit Function
        End If
Salir_ffir:
        Exit Function
Error_ffir:
        Resume Salir_ffir
    End Function
    ''' <summary>
    ''' Only the shape is checked: an optional letter at each end around digits. No control letter
    ''' is verified. strMensajeError is written only on the non-digit and too-many-digits paths;
    ''' every other False leaves it as passed in.
    ''' </summary>
    Public Function ComprobarNumDoc(ByVal strNumDoc As String, Optional ByRef strMensajeError As String = "") As Boolean

        On Error GoTo Errores_ComprobarCIF
        Dim vSalida As Boolean
        vSalida = False
        Dim SNumDoc As String
        Dim SLetraInicialDoc As String
        Dim SLetraFinalDoc As String
        strNumDoc = CorregirNumeroDI(strNumDoc)
        SNumDoc = strNumDoc
        SLetraInicialDoc = ""
        SLetraFinalDoc = ""

        'Comprobaciones que si no se cumplen no significa que el NIF/CIF sea un error
        If strNumDoc = "B99999999" Then ComprobarNumDoc = False : Exit Function

        ' Length is tested before any letter is stripped, so "X123456" is rejected here even
        ' though it has a letter.
        If Len(strNumDoc) <= 7 Then
            vSalida = False : GoTo Salir_ComprobarCIF
        End If

        'Comprobar si hay alguna letra al principio
        '-------------------------------------------------
        If Not EsNumeroObmeza(Left(SNumDoc, 1)) Then
            ' Only one leading character is taken as a letter; a second one stays in SNumDoc and
            ' fails the digits test.
            SLetraInicialDoc = Left(SNumDoc, 1)
            SNumDoc = Mid(SNumDoc, 2)
        End If
        'Comprobar si hay alguna letra al final
        '-------------------------------------------------
        If Not EsNumeroObmeza(Right(SNumDoc, 1)) And Len(SNumDoc) > 0 Then
            SLetraFinalDoc = Right(SNumDoc, 1)
            SNumDoc = Mid(SNumDoc, 1, Len(SNumDoc) - 1)
        End If

        'Llegado a este punto el número de documento puede tener letra
        'solo al principio, al final o en ambos sitios. ES POSIBLE QUE NO TENGA NINGUNA
        'Comprobar que no es falsa alarma (no tiene letra en ningún sitio)
        If SLetraInicialDoc = "" And SLetraFinalDoc = "" Then
            'no tiene letra pero sí que tiene números, hay forma de que pueda ser DNI
            vSalida = False
            GoTo Salir_ComprobarCIF
        End If

        'Comprobar que lo que queda son números
        If Not EsNumeroObmeza(SNumDoc) Then
            vSalida = False
            strMensajeError = "Un DNI/NIF/NIE/CIF debe tener uno de los siguientes formatos:" & vbCrLf &
                              "DNI: dígitos" & vbCrLf &
                              "NIF: dígitos + Letra" & vbCrLf &
                              "NIF: Letra + dígitos + Letra" & vbCrLf &
                              "NIE: X + dígitos + Letra" & vbCrLf &
                              "CIF: Letra + dígitos" & vbCrLf &
                              "CIF: Letra + dígitos + Letra"
            GoTo Salir_ComprobarCIF
        End If

        'Hay que comprobar que tiene lo que se pide
        If (SLetraInicialDoc = "" Xor SLetraFinalDoc = "") Then
            ' With a letter at one end only, up to 8 digits are accepted. Shorter runs are
            ' left-padded, so "1234567" becomes "01234567".
            If Len(SNumDoc) < 8 Then
                'tiene el formato de DNI/NIF/CIF/.... pero es incorrecto (faltan dígitos, se rellena con ceros)
                SNumDoc = New String("0"c, 8 - Len(SNumDoc)) & SNumDoc
            ElseIf Len(SNumDoc) > 8 Then
                'tiene el formato de DNI/NIF/CIF/.... pero es incorrecto (sobran dígitos)
                strMensajeError = "Nº de dígitos incorrecto. Un DNI/NIF/CIF/NIE puede tener un máximo " &
                                  "de 8 dígitos o 7 si empieza y termina por una letra."
                vSalida = False : GoTo Salir_ComprobarCIF
            End If
        ElseIf SLetraInicialDoc <> "" And SLetraFinalDoc <> "" Then
            ' With a letter at both ends, runs of 7 or 8 digits are accepted. Shorter runs are
            ' padded on the right and more than 8 are rejected.
            If Len(SNumDoc) < 7 Then
                'tiene el formato de DNI/NIF/CIF/.... pero es incorrecto (faltan dígitos, se rellena con ceros)
                SNumDoc = SNumDoc & New String("0"c, 7 - Len(SNumDoc))
            ElseIf Len(SNumDoc) > 8 Then
                'tiene el formato de DNI/NIF/CIF/.... pero es incorrecto (sobran dígitos)
                strMensajeError = "Nº de dígitos incorrecto. Un DNI/NIF/CIF/NIE puede tener un máximo " &
                                  "de 8 dígitos o 7 si empieza y termina por una letra."
                vSalida = False : GoTo Salir_ComprobarCIF
            End If
        End If

        ' Reached only when at least one letter is present and the middle is all digits of an
        ' accepted length.
        vSalida = True

Salir_ComprobarCIF:
        ' Stops an error while assigning the result from re-entering the handler.
        On Error Resume Next
        ComprobarNumDoc = vSalida
        Exit Function
Errores_ComprobarCIF:
        ' Any runtime error makes the document invalid rather than propagating.
        vSalida = False
        Resume Salir_ComprobarCIF
        Resume
    End Function
    Public Function EsItemSociedad(ByVal strcad As String) As Boolean
        On Error GoTo Error_ffir
        Dim SlStrings As String
        'Devuelve si en la cadena se encuentran alguno de los strings
        EsItemSociedad = False

        ' Entries have no dots, so a dotted form such as "S.L." does not match "SL". Punctuation
        ' must be gone before calling.
        SlStrings = ",SL,SA,CB,SCOOP,SAL,SLL,SC,SCOM,SGR,SIM,SIMCAV,FIM,FIAMM,FP,AIE,AEIE,SOCIEDAD,CIVIL,SAD,UTE,MUTUA,SAT,SLNE,"

        ' The same whole-token rule applies as in EsFraseInscripcionRegistro: the phrase must
        ' equal one entry exactly.
        If InStr(1, SlStrings, "," & UCase(strcad) & ",") > 0 Then
            EsItemSociedad = True : Exit Function
        End If
Salir_ffir:
        Exit Function
Error_ffir:
        Resume Salir_ffir
    End Function
    Public Function Estipovia(ByVal strcad As String) As Boolean
        Try

            Estipovia = False

        Catch ex As Exception

        End Try
    End Function
End Module
