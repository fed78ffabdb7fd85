''' <summary>
''' Helpers for arrays, strings and folders. The two compaction functions move kept entries to the
''' front of the caller's array in place and return the upper bound to pass to ReDim Preserve; the
''' array's length does not change. The character filters build a new string one character at a
''' time. adaptStrANombreFichero and convNombreFicheroAStr form an escape and unescape pair for file
''' names. The folder routines create destinations as needed and copy files, recursing into
''' subfolders.
''' </summary>
Public Module M_Arrays

    ''' <summary>
    ''' Shifts non-Nothing entries forward as it goes, keeping their order. For {a, Nothing, b}, b
    ''' moves to index 1, giving {a, b, b} and a result of 1. A Nothing array returns 0, the
    ''' function's default value.
    ''' </summary>
    Public Function EliminarNulos(ByRef Array As Object()) As Integer

        If Not Array Is Nothing Then
            Dim iHuecos As Integer = 0
            Dim bMoviendo As Boolean

            For i As Integer = 0 To Array.Length - 1
                If bMoviendo Then Array(i - iHuecos) = Array(i)

                If Array(i) Is Nothing Then
                    bMoviendo = True
                    iHuecos += 1
                End If
            Next i

            ' Length - (gaps + 1) is the last index in use, so an array of only Nothing entries
            ' gives -1.
            EliminarNulos = Array.Length - (iHuecos + 1)
        End If

    End Function

    Public Function quitarCaracteresRaros(str As String) As String
        Dim newStr As String = ""
        For Each car As Char In str
            ' Tab, CR and LF are kept, as are letters, digits, punctuation and separators that are
            ' not control characters; symbols such as "+" or "$" are dropped.
            If (Asc(car) = 9 OrElse car = vbCr OrElse car = vbLf) OrElse
                    ((Char.IsControl(car) = False) AndAlso (Char.IsLetterOrDigit(car) OrElse Char.IsPunctuation(car) OrElse Char.IsSeparator(car))) Then
                newStr &= car
            Else
                ' Asc converts through the system code page and yields 63 ("?") for a character it
                ' cannot map, so such rejected characters become "-" instead of disappearing.
                If Asc(car) = 63 Then
                    newStr &= "-"
                End If
            End If
        Next
        Return newStr
    End Function

    Public Function NIFCIF(str As String) As String
        Dim NewStr As String = ""
        For Each car As Char In str
            ' Keeps only ASCII letters and digits and upper-cases them, so "12.345.678-z" gives
            ' "12345678Z"; accented letters and spaces are removed.
            If ((Asc(car) >= Asc("0")) AndAlso (Asc(car) <= Asc("9"))) OrElse
                            ((Asc(car) >= Asc("A")) AndAlso (Asc(car) <= Asc("Z"))) OrElse
                            ((Asc(car) >= Asc("a")) AndAlso (Asc(car) <= Asc("z"))) Then
                NewStr &= Char.ToUpper(car)
            End If
        Next
        Return NewStr
    End Function

    ''' <summary>
    ''' Replaces characters not allowed in file names with underscore codes. Existing underscores
    ''' are doubled so convNombreFicheroAStr can tell them apart: "a/b_c" gives "a_b_b__c".
    ''' </summary>
    ''' <param name="EscaparComodines">False keeps "*" and "?" as they are, for a search pattern.</param>
    Public Function adaptStrANombreFichero(str As String, Optional EscaparComodines As Boolean = True) As String
        Dim newStr As String = ""
        If Not str Is Nothing Then
            For Each car As Char In str
                ' Wildcards let through here are neither escaped nor doubled, and
                ' convNombreFicheroAStr returns them unchanged.
                If Not EscaparComodines AndAlso (car = "*"c OrElse car = "?"c) Then
                    newStr &= car
                    Continue For
                End If
                Select Case car
                    Case "/"
                        newStr &= "_b_"
                    Case "\"
                        newStr &= "_cb_"
                    Case ":"
                        newStr &= "_d_"
                    Case "*"
                        newStr &= "_a_"
                    Case "?"
                        newStr &= "_p_"
                    Case ControlChars.Quote  '"
                        newStr &= "_co_"
                    Case "<"
                        newStr &= "_me_"
                    Case ">"
                        newStr &= "_ma_"
                    Case "|"
                        newStr &= "_o_"
                    Case "_"
                        newStr &= "__"
                    Case Else
                        ' A tab becomes "_t_"; every other character, including letters and
                        ' spaces, passes through unchanged.
                        If Asc(car) = 9 Then
                            newStr &= "_t_"
                        Else
                            newStr &= car
                        End If

                End Select
            Next
        End If
        Return newStr
    End Function

    ''' <summary>
    ''' Reverses adaptStrANombreFichero by reading the letter after each underscore. i is advanced
    ''' so that, together with the loop's own step, the whole code is consumed: for "_b_" it moves 2
    ''' and then 1 more, and for "__" it moves 1 and then 1 more.
    ''' </summary>
    Public Function convNombreFicheroAStr(str As String) As String
        Dim newStr As String = ""
        If Not str Is Nothing Then
            For i As Integer = 0 To str.Length - 1
                If str(i) = "_" Then
                    Select Case str(i + 1)
                        Case "b"
                            newStr &= "/"
                            i += 2
                        Case "c"
                            ' "c" and "m" each start two codes, so the second letter decides:
                            ' "_cb_" is a backslash and "_co_" a quote, "_me_" is "<" and "_ma_"
                            ' is ">".
                            If str(i + 2) = "b" Then
                                newStr &= "\"
                            Else
                                newStr &= ControlChars.Quote
                            End If
                            i += 3
                        Case "d"
                            newStr &= ":"
                            i += 2
                        Case "a"
                            newStr &= "*"
                            i += 2
                        Case "p"
                            newStr &= "?"
                            i += 2
                        Case "m"
                            If str(i + 2) = "e" Then
                                newStr &= "<"
                            Else
                                newStr &= ">"
                            End If
                            i += 3
                        Case "o"
                            newStr &= "|"
                            i += 2
                        Case "t"
                            newStr &= ControlChars.Tab
                            i += 2
                        Case "_"
                            newStr &= "_"
                            i += 1
                        Case Else
                            ' An underscore followed by an unknown letter is copied, and that
                            ' letter is handled on the next pass.
                            newStr &= "_"
                    End Select
                Else
                    newStr &= str(i)
                End If

            Next

        End If
        Return newStr
    End Function

    ''' <summary>
    ''' Moves non-empty entries to the front, keeping their order, and returns the upper bound of
    ''' those kept (-1 when none), for ReDim Preserve.
    ''' </summary>
    Public Function EliminarCadenasVacias(ByRef Array As String()) As Integer
        Dim n As Integer = 0
        ' For {"a", "", Nothing, "b"} the result is 1 and the array becomes {"a", "b", Nothing,
        ' "b"}; slots past the result keep their old values.
        If Array Is Nothing Then Return -1
        For i As Integer = 0 To Array.Length - 1
            If Not String.IsNullOrEmpty(Array(i)) Then
                Array(n) = Array(i)
                n += 1
            End If
        Next
        Return n - 1
    End Function

    Public Function CreaRuta(ruta As String) As String
        ' CreateDirectory also creates missing parent folders, and the path is returned so the
        ' call can be used inline.
        If Not IO.Directory.Exists(ruta) Then
            IO.Directory.CreateDirectory(ruta)
        End If
        Return ruta
    End Function

    ''' <summary>
    ''' Copies the files that match Patron; existing files are overwritten only with Sobrescribir, and
    ''' subfolders are copied only with Recursivo.
    ''' </summary>
    Public Function CopiarDirectorio(rutaRaiz As String, rutaDestino As String, Sobrescribir As Boolean, Patron As String, Recursivo As Boolean) As Boolean
        CreaRuta(rutaDestino)
        For Each archivo In IO.Directory.GetFiles(rutaRaiz, Patron)
            Dim destino As String = IO.Path.Combine(rutaDestino, IO.Path.GetFileName(archivo))
            ' With Sobrescribir False an existing target is left untouched, because the overwrite
            ' flag is reached only after the existence check. Patron applies in every subfolder
            ' too, and subfolders are created even when none of their files match.
            If Sobrescribir OrElse Not IO.File.Exists(destino) Then IO.File.Copy(archivo, destino, True)
        Next
        If Recursivo Then
            For Each DirectorioHijo As String In IO.Directory.GetDirectories(rutaRaiz)
                CopiarDirectorio(DirectorioHijo, IO.Path.Combine(rutaDestino, IO.Path.GetFileName(DirectorioHijo)), Sobrescribir, Patron, Recursivo)
            Next
        End If
        Return True
    End Function

    Public Function CopiarDirectorio(rutaRaiz As String, rutaDestino As String) As Boolean
        If Not IO.Directory.Exists(rutaDestino) Then
            IO.Directory.CreateDirectory(rutaDestino)
        End If

        For Each archivo In IO.Directory.GetFiles(rutaRaiz)
            IO.File.Copy(archivo, IO.Path.Combine(rutaDestino, IO.Path.GetFileName(archivo)), True)
        Next
        For Each DirectorioHijo As String In IO.Directory.GetDirectories(rutaRaiz)
            ' Takes the text after the last separator as the subfolder name; this overload copies
            ' every file and overwrites existing targets.
            CopiarDirectorio(DirectorioHijo, IO.Path.Combine(rutaDestino, DirectorioHijo.Substring(DirectorioHijo.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)))
        Next
        Return True
    End Function


End Module
