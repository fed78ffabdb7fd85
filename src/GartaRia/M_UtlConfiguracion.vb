''' <summary>
''' Stores and reads named settings in a Propiedades.xml file per folder, works out the per-user
''' configuration folder, keeps a size-rotated text log, and turns loosely typed text into numbers,
''' dates and a checked NIF. Read and write calls load the XML, look up PROPIEDAD elements by
''' lower-cased name and read or set their valor attribute; the overloads without a folder use
''' DirectorioConfiguracionUsuario. Most failures go to Log, which writes Registro.log in the given
''' folder or, by default, in that user folder. EsFecha and EsNumero both pass their text through
''' remplazarLetrasXNumeros, and Verificar_NIF chains EsNumero and CalculaNIF. No module state is
''' kept; everything shared lives in files on disk.
''' </summary>
Public Module M_UtlConfiguracion
    ''' <summary>
    ''' Log multiplies this by 1024, so rotation happens once Registro.log passes 2048 KB, that is
    ''' 2,097,152 bytes.
    ''' </summary>
    Public Const C_MAX_SIZE_LOG = 2 * 1024 'Size in KB

    ''' <summary>
    ''' Uses the user folder, which DirectorioConfiguracionUsuario creates if it is missing.
    ''' </summary>
    Public Function ObtenerPropConfig(NombrePropiedad As String) As String
        Return ObtenerPropConfig(DirectorioConfiguracionUsuario, NombrePropiedad)
    End Function

    ''' <summary>
    ''' Returns "" for a missing file, an unreadable file, an unknown name or any other error, so
    ''' callers cannot tell a blank value from a missing one.
    ''' </summary>
    Public Function ObtenerPropConfig(Carpeta As String, NombrePropiedad As String) As String
        Dim xdoc As New Xml.XmlDocument

        Try
            Dim RutaConfig As String = System.IO.Path.Combine(Carpeta, "Propiedades.xml")

            If IO.File.Exists(RutaConfig) = False Then Return ""

            Try
                xdoc.Load(System.IO.Path.Combine(Carpeta, "Propiedades.xml"))
            Catch ex As Exception
                ' A load failure goes to the user-folder log, while later errors go to the log in
                ' Carpeta.
                Log(ex)
                Return ""
            End Try

            ' The "//" search matches at any depth, so a PROPIEDAD nested under another by the
            ' path overloads is found here too; the first match in document order wins.
            Dim nodoProp = xdoc.DocumentElement.SelectSingleNode($"//PROPIEDAD[@name='{NombrePropiedad.ToLower}']")
            If nodoProp Is Nothing Then Return ""

            ' A matching element with no valor attribute gives Nothing here, and the exception
            ' ends in the outer Catch and returns "".
            Return nodoProp.Attributes("valor").Value


        Catch ex As Exception
            Log(Carpeta, ex)

        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Follows a path of names, one nesting level each: ("a", "b") reads the valor of the PROPIEDAD
    ''' named "b" that is a direct child of the one named "a".
    ''' </summary>
    Public Function ObtenerPropConfig(Carpeta As String, ParamArray NombrePropieda() As String) As String
        Dim xdoc As New Xml.XmlDocument

        Try
            Dim RutaConfig As String = System.IO.Path.Combine(Carpeta, "Propiedades.xml")

            If IO.File.Exists(RutaConfig) = False Then Return ""

            Try
                xdoc.Load(System.IO.Path.Combine(Carpeta, "Propiedades.xml"))
            Catch ex As Exception
                Log(ex)
                Return ""
            End Try

            Dim nodoProp As Xml.XmlNode = xdoc.DocumentElement
            For Each nodoSearch In NombrePropieda
                ' The XPath is relative, so each name is looked up only among the direct children
                ' of the previous match.
                nodoProp = nodoProp.SelectSingleNode($"PROPIEDAD[@name='{nodoSearch.ToLower}']")
                If nodoProp Is Nothing Then Return ""
            Next

            ' Only reached with no names at all, since the loop would otherwise have moved off the
            ' root.
            If nodoProp Is xdoc.DocumentElement Then Return ""

            Return nodoProp.Attributes("valor").Value

        Catch ex As Exception
            Log(Carpeta, ex)

        End Try

        Return ""
    End Function

    Public Function ColocarPropConfig(NombrePropiedad As String, valor As String) As Boolean
        Return ColocarPropConfig(DirectorioConfiguracionUsuario, NombrePropiedad, valor)
    End Function

    ''' <summary>
    ''' Creates the file with an empty PROPIEDADES root when it does not exist, then updates or adds
    ''' the named property and saves; True only after a successful save.
    ''' </summary>
    Public Function ColocarPropConfig(Carpeta As String, NombrePropiedad As String, Valor As String) As Boolean
        Dim xdoc As New Xml.XmlDocument
        Try
            Dim RutaConfig As String = System.IO.Path.Combine(Carpeta, "Propiedades.xml")

            If IO.File.Exists(RutaConfig) = False Then
                xdoc.LoadXml("<PROPIEDADES></PROPIEDADES>")
            Else
                Try
                    xdoc.Load(System.IO.Path.Combine(Carpeta, "Propiedades.xml"))
                Catch ex As Exception
                    ' An unreadable file is left untouched and nothing is saved.
                    Log(Carpeta, ex)
                    Return False
                End Try
            End If

            ' As in the read, the match can be at any depth, so an existing nested property with
            ' this name is updated instead of a new top-level one being added.
            Dim nodoProp = xdoc.DocumentElement.SelectSingleNode($"//PROPIEDAD[@name='{NombrePropiedad.ToLower}']")
            If nodoProp Is Nothing Then
                ' New properties are always added directly under the root.
                nodoProp = xdoc.DocumentElement.AppendChild(xdoc.CreateElement("PROPIEDAD"))
                nodoProp.Attributes.Append(xdoc.CreateAttribute("name"))
                nodoProp.Attributes("name").Value = NombrePropiedad.ToLower
                nodoProp.Attributes.Append(xdoc.CreateAttribute("valor"))
            End If

            nodoProp.Attributes("valor").Value = Valor
            ' Saving fails when Carpeta does not exist; that exception, like any other here, is
            ' logged and the function returns False.
            xdoc.Save(RutaConfig)
            Return True

        Catch ex As Exception
            ' With no Return after the Catch, the Boolean result is the default False.
            Log(Carpeta, ex)

        End Try

    End Function

    ''' <summary>
    ''' Valor comes before the names because a ParamArray must be the last parameter.
    ''' </summary>
    Public Function ColocarPropConfig(Carpeta As String, Valor As String, ParamArray NombrePropiedad() As String) As Boolean
        Dim xdoc As New Xml.XmlDocument
        Try
            Dim RutaConfig As String = System.IO.Path.Combine(Carpeta, "Propiedades.xml")

            If IO.File.Exists(RutaConfig) = False Then
                xdoc.LoadXml("<PROPIEDADES></PROPIEDADES>")
            Else
                Try
                    xdoc.Load(System.IO.Path.Combine(Carpeta, "Propiedades.xml"))
                Catch ex As Exception
                    Log(Carpeta, ex)
                    Return False
                End Try
            End If

            Dim nodoProp As Xml.XmlNode = xdoc.DocumentElement
            For Each nombre In NombrePropiedad
                Dim nodo = nodoProp.SelectSingleNode($"PROPIEDAD[@name='{nombre.ToLower}']")
                If nodo Is Nothing Then
                    ' Once one level is missing, every later name is created under the new element
                    ' as well, building the whole chain in one call.
                    nodoProp = nodoProp.AppendChild(xdoc.CreateElement("PROPIEDAD"))
                    nodoProp.Attributes.Append(xdoc.CreateAttribute("name"))
                    nodoProp.Attributes("name").Value = nombre.ToLower
                    nodoProp.Attributes.Append(xdoc.CreateAttribute("valor"))
                Else
                    nodoProp = nodo
                End If
            Next

            ' With no names nodoProp is still the root, which has no valor attribute; the
            ' assignment throws and the call returns False.
            nodoProp.Attributes("valor").Value = Valor
            xdoc.Save(RutaConfig)
            Return True

        Catch ex As Exception
            Log(Carpeta, ex)

        End Try

    End Function

    ''' <summary>
    ''' Computed again on every call, including from each Log(String) and each call that defaults to
    ''' this folder.
    ''' </summary>
    Public Function DirectorioConfiguracionUsuario() As String
        Dim directorio As String
        Dim nombreProyecto As String

        Try
            nombreProyecto = String.Format("{0} {1}", My.Application.Info.AssemblyName, My.Application.Info.Version.Major)
        Catch ex As Exception
            nombreProyecto = "Comun"
        End Try

        ' For assembly "X" at version 3.2 the folder is %AppData%\Lorvivex\X 3, or Lorvivex\Comun
        ' if the assembly info fails.
        directorio = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), $"Lorvivex\{nombreProyecto}")
        ' The registry value is written only when the folder is first created. Log(ex) below calls
        ' back into this function, which comes back here only if the folder still does not exist.
        If System.IO.Directory.Exists(directorio) = False Then
            CreaRuta(directorio)
            Try
                My.Computer.Registry.SetValue($"HKEY_CURRENT_USER\Software\LorviVex\{nombreProyecto}\", "CONFIGPATH", directorio, Microsoft.Win32.RegistryValueKind.String)
            Catch ex As Exception
                Log(ex)
            End Try
        End If

        Return directorio
    End Function

    ''' <summary>
    ''' Keeps only the digits of strA and appends one letter taken from the table. The letter comes
    ''' from summing the base-24 digits of the number and taking that sum modulo 23.
    ''' </summary>
    Private Function CalculaNIF(strA As String) As String
        Dim Cadena As New Text.StringBuilder
        Dim intSuma As Integer
        Dim intCociente As Integer
        Dim intResto As Integer
        Dim strLetra As String
        Dim intNum As Integer
        Try
            strA = Trim(strA)
            If Len(strA) = 0 Then Return ""
            For I = 0 To strA.Length - 1
                If "0123456789".IndexOf(strA(I)) > -1 Then Cadena.Append(strA(I))
            Next
            strA = Cadena.ToString
            intSuma = 0
            ' Val of an empty string is 0, so input without digits still gets a letter and returns
            ' just that letter.
            intNum = Val(strA)
            ' For 25: 25 = 24×1 + 1 adds 1, then 1 = 24×0 + 1 adds 1; the quotient is 0, so the
            ' sum is 2.
            Do
                intCociente = Int(intNum / 24)
                intResto = intNum - 24 * intCociente
                intSuma = intSuma + intResto
                intNum = intCociente
            Loop Until intCociente = 0
            intCociente = Int(intSuma / 23)
            intResto = intSuma - 23 * intCociente
            ' The remainder is 0 to 22 and Mid is 1-based, so a sum of 2 picks the third character
            ' of the table.
            strLetra = Mid("TRWAGMYFPDXBNJZSQVHLCKE", intResto + 1, 1)
            Return strA & strLetra
        Catch ex As Exception
            Log(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' On success valor is replaced by the recomputed digits-plus-letter form; it has already been
    ''' upper-cased even when the check fails.
    ''' </summary>
    Public Function Verificar_NIF(ByRef valor As String) As Boolean
        Try
            Dim strFinal As String
            valor = valor.ToUpper
            ' Drops the last character, taken as the control letter; an empty string makes
            ' Substring throw, which is logged and gives False.
            strFinal = valor.Substring(0, valor.Length - 1)
            ' In integer mode EsNumero keeps only digits, after look-alike letters such as "O"
            ' have become digits.
            strFinal = EsNumero(strFinal, True)

            Dim numero As Double = Nothing
            ' At least seven digits are required before the letter is recomputed.
            If strFinal.Length >= 7 AndAlso Double.TryParse(strFinal.Substring(0, strFinal.Length - 1), numero) Then
                strFinal = CalculaNIF(strFinal)
            Else
                Return False
            End If

            ' The whole upper-cased input must equal the recomputed form, so spaces or separators
            ' in valor make the check fail.
            If valor <> strFinal Then Return False
            valor = strFinal
            Return True
        Catch ex As Exception
            Log(ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Maps characters that look like digits to those digits and removes spaces. Some mappings are
    ''' case-specific: "l" and "g" are mapped only in lower case, "S", "B", "Q" and "G" only in
    ''' upper case.
    ''' </summary>
    Public Function remplazarLetrasXNumeros(str As String) As String
        Return str.Replace("O", "0").Replace("o", "0").Replace("A", "4").Replace("S", "5").Replace("l", "1").Replace("Z", "2").Replace("I", "1").Replace("i", "1").Replace(" ", "").Replace("&", "8").Replace("(", "0").Replace("$", "8").Replace("g", "9").Replace("á", "6").Replace("B", "8").Replace("Q", "0").Replace("G", "6")
    End Function

    ''' <summary>
    ''' Tries one parse after another, each on a more heavily cleaned string, and returns the first
    ''' success as a short date string in the current culture. If nothing parses, it returns the
    ''' last cleaned text of digits and separators, which may not be a date.
    ''' </summary>
    Public Function EsFecha(dato As String) As String
        Dim parseDato As Date
        Dim retorno As String
        Dim res As Date

        Try
            ' "5de mayo" becomes "5 de  mayo", so Date.TryParse sees separate words.
            If dato.Contains("de") Then dato = dato.Replace("de", " de ")
            If Date.TryParse(dato, res) Then
                Return res.ToShortDateString
            End If
        Catch ex As Exception
            Log(ex)

        End Try

        ' Drops one leading punctuation, separator or symbol character, then turns "?" and
        ' character code 151 into "-".
        If dato.Length >= 1 AndAlso (Char.IsPunctuation(dato(0)) Or Char.IsSeparator(dato(0)) Or Char.IsSymbol(dato(0))) Then dato = dato.Substring(1)
        For I = 0 To dato.Length - 1
            If (Asc(Mid(dato, I + 1, 1)) = Asc("?") Or Asc(Mid(dato, I + 1, 1)) = 151) Then dato = dato.Substring(0, I) & "-" & dato.Substring(I + 1)
        Next
        dato = dato.Replace(" ", "")

        Try
            If Date.TryParse(dato, parseDato) Then
                Return parseDato.ToShortDateString
            End If
        Catch ex As Exception
            Log(ex)
        End Try

        ' Reads day, month and year by position, assuming separators at indexes 2 and 5.
        Select Case dato.Length
            Case 11, 10, 9, 8, 7
                Try
                    ' Positions 2 and 5 must be separators or a "1", which is treated as a misread
                    ' separator.
                    If (Not Char.IsNumber(dato(2)) OrElse CInt(dato.Substring(2, 1)) = 1) _
                        AndAlso (Not Char.IsNumber(dato(5)) OrElse CDbl(dato.Substring(5, 1)) = 1) Then
                        Dim dia As String = ""
                        Dim mes As String = ""
                        Dim año As String = ""
                        Dim caracter As String

                        For I = 0 To 1
                            caracter = remplazarLetrasXNumeros(dato(I))
                            ' A leading zero is skipped, so "05" gives day "5".
                            If Char.IsNumber(caracter) AndAlso (dia.Length <> 0 OrElse CInt(caracter) <> 0) Then dia = dia & caracter
                        Next

                        ' A day above 31 keeps only its second digit: "45" becomes "5".
                        If dia.Length = 2 AndAlso (CInt(dia.Substring(0, 1)) > 3 OrElse (CInt(dia.Substring(0, 1)) = 3 AndAlso CInt(dia.Substring(1, 1)) > 1)) Then dia = dia(1)

                        If Not String.IsNullOrEmpty(dia) Then
                            For I = 3 To 4
                                caracter = remplazarLetrasXNumeros(dato(I))
                                If Char.IsNumber(caracter) AndAlso (mes.Length <> 0 OrElse CInt(caracter) <> 0) Then mes = mes & caracter
                            Next

                            ' A month above 12 keeps its second digit, or its first when the
                            ' second is 0: "15" gives "5", "20" gives "2".
                            If mes.Length = 2 AndAlso (CInt(mes.Substring(0, 1)) > 1 OrElse (CInt(mes.Substring(0, 1)) = 1 AndAlso CInt(mes.Substring(1, 1)) > 2)) Then
                                If CInt(mes.Substring(1, 1)) > 0 Then
                                    mes = mes(1)
                                Else
                                    mes = mes(0)
                                End If
                            ElseIf mes.Length = 0 Then
                                ' A day with no readable month defaults to January.
                                mes = "1"
                            End If

                            If Not String.IsNullOrEmpty(mes) Then
                                For I = 6 To dato.Length - 1
                                    caracter = remplazarLetrasXNumeros(dato(I))
                                    If Char.IsNumber(caracter) Then año = año & caracter
                                Next
                                ' A four-digit year not starting with 19 or 20 keeps its last two
                                ' digits, and a three-digit year keeps its last digit.
                                If Not (año.Length <> 4 OrElse CInt(año.Substring(0, 2)) = 19 OrElse CInt(año.Substring(0, 2)) = 20) OrElse año.Length = 3 Then año = año.Substring(2, año.Length - 2)

                                If Not String.IsNullOrEmpty(año) Then
                                    ' The day is clamped to the month: "3I.O2.2O21" reads as day
                                    ' 31, month 2, year 2021 and becomes "28/2/2021". Any
                                    ' exception in this block is swallowed and dato is left as it
                                    ' was.
                                    If CInt(dia) > Date.DaysInMonth(año, mes) Then dia = Date.DaysInMonth(año, mes)
                                    dato = dia & "/" & mes & "/" & año
                                End If
                            End If
                        End If
                    End If
                Catch
                End Try
        End Select

        Try
            If Date.TryParse(dato, parseDato) Then
                Return parseDato.ToShortDateString
            End If
        Catch ex As Exception
            Log(ex)
        End Try

        dato = remplazarLetrasXNumeros(dato)
        ' Trailing characters that are not digits are removed after the look-alike mapping.
        While dato.Length > 0 AndAlso Not Char.IsNumber(dato(dato.Length - 1))
            dato = dato.Substring(0, dato.Length - 1)
        End While
        retorno = ""
        For Each c As Char In dato
            If Char.IsDigit(c) Or c = "/" Or c = "-" Or c = ":" Or c = " " Then retorno = retorno & c
        Next

        Try
            If retorno.Contains("/") Then
                ' Text with slashes is only parsed when it has at least three parts, so a partial
                ' "12/05" is not read as a date here.
                If (retorno.Split(New Char() {"/"c}).Length > 2) Then
                    If Date.TryParse(retorno, parseDato) Then
                        Return parseDato.ToShortDateString
                    End If
                End If
            Else
                If Date.TryParse(retorno, parseDato) Then
                    Return parseDato.ToShortDateString
                End If
            End If
        Catch ex As Exception
            Log(ex)
        End Try

        ' Compact form with no separators: day at indexes 0–1, month at 2–3, year from 4 on;
        ' "150321" becomes "15/3/21".
        If retorno.Length > 4 AndAlso retorno.Length < 9 Then
            Dim dia As String = ""
            Dim mes As String = ""
            Dim año As String = ""

            For I = 0 To 1
                If Char.IsNumber(retorno(I)) AndAlso (dia.Length <> 0 OrElse CInt(retorno.Substring(I, 1)) <> 0) Then dia = dia & retorno(I)
            Next

            If dia.Length = 2 AndAlso (CInt(dia.Substring(0, 1)) > 3) Then dia = dia(1)

            If Not String.IsNullOrEmpty(dia) Then
                For I = 2 To 3
                    If Char.IsNumber(retorno(I)) AndAlso (mes.Length <> 0 OrElse CInt(retorno.Substring(I, 1)) <> 0) Then mes = mes & retorno(I)
                Next

                If mes.Length = 2 AndAlso (CInt(mes.Substring(0, 1)) > 1 OrElse (CInt(mes.Substring(0, 1)) = 1 AndAlso CInt(mes.Substring(1, 1)) > 2)) Then
                    If CInt(mes.Substring(1, 1)) > 0 Then
                        mes = mes(1)
                    Else
                        mes = mes(0)
                    End If
                End If

                If Not String.IsNullOrEmpty(mes) Then
                    For I = 4 To retorno.Length - 1
                        If Char.IsNumber(retorno(I)) Then año = año & retorno(I)
                    Next
                    If Not (año.Length <> 4 OrElse CInt(año.Substring(0, 2)) = 19 OrElse CInt(año.Substring(0, 2)) = 20) OrElse año.Length = 3 Then año = año.Substring(2, año.Length - 2)
                    ' A year of all zeros becomes 2000.
                    If CInt(año) = 0 Then año = "2000"

                    If Not String.IsNullOrEmpty(año) Then
                        If CInt(dia) > Date.DaysInMonth(año, mes) Then dia = Date.DaysInMonth(año, mes)
                        retorno = dia & "/" & mes & "/" & año
                        Try
                            If Date.TryParse(retorno, parseDato) Then
                                Return parseDato.ToShortDateString
                            End If
                        Catch ex As Exception
                            Log(ex)
                        End Try
                    End If
                End If
            End If
        End If

        retorno = retorno.Replace(" ", "")
        Try
            If Date.TryParse(retorno, parseDato) Then
                Return parseDato.ToShortDateString
            End If
        Catch ex As Exception
            Log(ex)
        End Try

        Return retorno
    End Function

    ''' <summary>
    ''' Turns text into a number string that uses "," as the only decimal mark. In integer mode it
    ''' keeps digits only; "0" stands for no digits at all.
    ''' </summary>
    Public Function EsNumero(dato As String, Entero As Boolean) As String
        dato = dato.Trim
        While dato.Length > 0 AndAlso Char.IsPunctuation(dato(dato.Length - 1))
            dato = dato.Substring(0, dato.Length - 1)
        End While

        ' A space or "~" two places before a final digit is read as a decimal mark: "12 50"
        ' becomes "12,50".
        If dato.Length > 3 AndAlso ((dato(dato.Length - 3) = " " Or dato(dato.Length - 3) = "~") And Char.IsNumber(dato(dato.Length - 1))) Then
            dato = dato.Substring(0, dato.Length - 3) & "," & dato.Substring(dato.Length - 2)
        End If

        dato = remplazarLetrasXNumeros(dato)

        Dim res As String = ""

        Dim I As Integer = 0
        Dim coma As Boolean
        For Each c As Char In dato
            Dim esValido As Boolean
            If Entero Then
                esValido = Char.IsDigit(c)
            Else
                ' Outside integer mode a leading "-" or "?", commas, dots and any symbol character
                ' are kept as well.
                esValido = Char.IsDigit(c) OrElse (c = "-" AndAlso I = 0) OrElse c = "," OrElse c = "." OrElse Char.IsSymbol(c) OrElse (Asc(c) = Asc("?") AndAlso I = 0)
            End If

            If esValido Then
                ' Symbols become "." and a leading "?" becomes "-", so "?5" gives "-5".
                If Char.IsSymbol(c) Then
                    res = res & "."
                    I = I + 1
                ElseIf Asc(c) = Asc("?") Then
                    res = res & "-"
                    I = I + 1
                Else
                    res = res & c
                    I = I + 1
                End If
            End If
        Next

        If Not String.IsNullOrEmpty(res) Then
            ' Leading punctuation is removed except a minus sign; trailing punctuation, a lone "-"
            ' included, is removed next.
            Do While res.Length > 0 AndAlso Char.IsPunctuation(res(0)) AndAlso res(0) <> "-"
                If res.Length > 1 Then
                    res = res.Substring(1)
                Else
                    res = ""
                End If
            Loop
        End If

        If Not String.IsNullOrEmpty(res) Then
            Do While res.Length > 0 AndAlso Char.IsPunctuation(res(res.Length - 1))
                res = res.Substring(0, res.Length - 1)
            Loop
        End If
        res = res.Replace(".", ",")

        ' Scans from the end so that only the last comma is kept: "1.234,56" goes to "1,234,56"
        ' and then to "1234,56".
        For I = res.Length - 1 To 0 Step -1
            If res(I) = "," Then
                If coma Then
                    res = res.Substring(0, I) & res.Substring(I + 1)
                End If
                coma = True
            End If
        Next

        If String.IsNullOrEmpty(res) Then res = "0"

        Return res
    End Function

    Public Function EsNumero(dato As String) As String
        Return EsNumero(dato, False)
    End Function

    ''' <summary>
    ''' Only the message is written; the stack trace and inner exceptions are dropped.
    ''' </summary>
    Public Sub Log(Carpeta As String, ex As Exception)
        Log(Carpeta, ex.Message)
    End Sub

    Public Sub Log(ex As Exception)
        Log(ex.Message)
    End Sub

    ''' <summary>
    ''' Writes to the user-folder log, then also appends to c:\logs\log.txt when that directory
    ''' exists.
    ''' </summary>
    Public Sub Log(Cadena As String)
        Log(DirectorioConfiguracionUsuario, Cadena)
        If IO.Directory.Exists("C:\logs") Then
            Dim RutaLog As String = "c:\logs\log.txt"
            Dim st As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(RutaLog, True)
            st.WriteLine(Cadena)
            st.Close()
        End If
    End Sub

    ''' <summary>
    ''' Each entry is a line of slashes around the current time, the text, then a line of 50
    ''' slashes.
    ''' </summary>
    Public Sub Log(Carpeta As String, Cadena As String)
        Dim sw As System.IO.StreamWriter
        Dim RutaLog As String = System.IO.Path.Combine(Carpeta, "Registro.log")
        Try
            Try
                ' For a first entry the file does not exist yet; the exception from Length is
                ' swallowed and the StreamWriter below creates the file.
                Dim fi As New System.IO.FileInfo(RutaLog)
                If fi.Length > (C_MAX_SIZE_LOG * 1024) Then
                    ' The full log is renamed with a second-resolution timestamp, so a new
                    ' Registro.log starts on this write.
                    System.IO.File.Move(RutaLog, System.IO.Path.Combine(System.IO.Path.GetDirectoryName(RutaLog), "LogSistema - " & Format(Now, "yyyyMMddHHmmss") & ".log"))
                End If
            Catch
            End Try
            sw = New System.IO.StreamWriter(RutaLog, True)
            sw.WriteLine(New String("/"c, 15) & Now & New String("/"c, 15))
            sw.WriteLine(Cadena)
            sw.WriteLine(New String("/"c, 50))
            sw.Close()
        Catch
            ' When the file cannot be written the text goes to the console, so logging itself
            ' never throws from here.
            Console.WriteLine(Cadena & vbCrLf)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the log path to Process.Start; True once that call returns, otherwise the default
    ''' False with nothing logged.
    ''' </summary>
    Public Function AbrirRegistro() As Boolean
        Dim RutaLog As String = System.IO.Path.Combine(DirectorioConfiguracionUsuario, "Registro.log")
        Try
            Process.Start(RutaLog)
            Return True
        Catch
        End Try
    End Function

    Public Function BorrarRegistro() As Boolean
        Dim RutaLog As String = System.IO.Path.Combine(DirectorioConfiguracionUsuario, "Registro.log")
        Try
            ' File.Delete does not throw for a missing file, so True is also returned when there
            ' was no log to delete.
            System.IO.File.Delete(RutaLog)
            Return True
        Catch ex As Exception
            Log(ex)
        End Try
    End Function

End Module
