' Keeps per-user settings in a Propiedades.xml file and an appended text log in a per-user
' application-data folder. It also offers helpers that turn text, where look-alike letters may
' stand in for digits, into numbers, dates and checked identifiers. Settings readers and writers
' resolve the folder through DirectorioConfiguracionUsuario unless given one, and they lower-case
' property names. They report failures through Log, which resolves the same folder again, so every
' default-folder log call recomputes the folder and may create it. Readers return "" for anything
' missing or unreadable, and writers return False on failure.
Option Explicit On

Imports System.IO
Public Module M_UtlConfiguracion

    ''' <summary>
    ''' Size limit in kilobytes; Log multiplies it by 1024, so the log rolls over once it exceeds
    ''' 2,097,152 bytes.
    ''' </summary>
    Public Const C_MAX_SIZE_LOG As Integer = 2048

    ''' <summary>
    ''' Reads from the default per-user folder; see the two-argument overload for lookup rules.
    ''' </summary>
    Public Function ObtenerPropConfig(ByVal NombrePropiedad As String) As String
        Return ObtenerPropConfig(DirectorioConfiguracionUsuario, NombrePropiedad)
    End Function
    ''' <summary>
    ''' Finds the name anywhere in the document through a descendant XPath, so the first PROPIEDAD
    ''' with that lower-cased name wins even if it is nested. Returns "" when the file is missing or
    ''' cannot be loaded, when no node matches, or when the node lacks a valor attribute; in that
    ''' last case the exception is logged into Carpeta. With two string arguments, this overload is
    ''' chosen over the ParamArray one.
    ''' </summary>
    Public Function ObtenerPropConfig(ByVal Carpeta As String, ByVal NombrePropiedad As String) As String
        Dim doc As New System.Xml.XmlDocument
        Try
            If Not IO.File.Exists(IO.Path.Combine(Carpeta, "Propiedades.xml")) Then Return ""
            Try
                doc.Load(IO.Path.Combine(Carpeta, "Propiedades.xml"))
            Catch ex As Exception
                ' Load failures go to the default per-user log rather than Carpeta's, unlike the
                ' outer catch.
                Log(ex)
                Return ""
            End Try
            Dim Nodo As System.Xml.XmlNode
            ' The name is lower-cased to match how ColocarPropConfig stores names. A name
            ' containing a single quote makes the XPath invalid, which ends in the outer catch and
            ' returns "".
            Nodo = doc.DocumentElement.SelectSingleNode("//PROPIEDAD[@name='" & NombrePropiedad.ToLower & "']")
            If Nodo Is Nothing Then
                Return ""
            Else
                Return Nodo.Attributes.Item("valor").Value
            End If
        Catch ex As Exception
            Log(Carpeta, ex)
        End Try
        Return ""
    End Function
    Public Function ObtenerPropConfig(ByVal Carpeta As String, ByVal ParamArray NombrePropieda() As String) As String
        Dim doc As New System.Xml.XmlDocument
        Try
            If Not IO.File.Exists(IO.Path.Combine(Carpeta, "Propiedades.xml")) Then Return ""
            Try
                doc.Load(IO.Path.Combine(Carpeta, "Propiedades.xml"))
            Catch ex As Exception
                Log(ex)
                Return ""
            End Try
            Dim Nodo As System.Xml.XmlNode
            Nodo = doc.DocumentElement
            For Each NombrePropiedad As String In NombrePropieda
                Nodo = Nodo.SelectSingleNode("PROPIEDAD[@name='" & NombrePropiedad.ToLower & "']")
                If Nodo Is Nothing Then Return ""
            Next
            ' With an empty name array the loop never leaves the root, which has no valor
            ' attribute, so "" is returned instead.
            If Nodo Is doc.DocumentElement Then Return ""
            Return Nodo.Attributes.Item("valor").Value
        Catch ex As Exception
            Log(Carpeta, ex)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Writes to the default per-user folder.
    ''' </summary>
    Public Function ColocarPropConfig(ByVal NombrePropiedad As String, ByVal valor As String) As Boolean
        Return ColocarPropConfig(DirectorioConfiguracionUsuario, NombrePropiedad, valor)
    End Function

    ''' <summary>
    ''' Creates or updates one property and saves the file. A missing or unparsable file starts from
    ''' an empty PROPIEDADES root, so saving replaces an unreadable file's content with just this
    ''' property. Returns False, the function's default value, when anything throws.
    ''' </summary>
    Public Function ColocarPropConfig(ByVal Carpeta As String, ByVal NombrePropiedad As String, ByVal Valor As String) As Boolean
        Dim doc As New System.Xml.XmlDocument
        Try
            Dim ruta As String = IO.Path.Combine(Carpeta, "Propiedades.xml")
            If Not IO.File.Exists(ruta) Then
                doc.LoadXml("<PROPIEDADES></PROPIEDADES>")
            Else
                Try
                    doc.Load(IO.Path.Combine(Carpeta, "Propiedades.xml"))
                Catch ex As Exception
                    doc.LoadXml("<PROPIEDADES></PROPIEDADES>")
                End Try
            End If

            Dim Nodo As System.Xml.XmlNode
            ' Uses the same descendant search as the reader, so the node updated is the one
            ' ObtenerPropConfig would read.
            Nodo = doc.DocumentElement.SelectSingleNode("//PROPIEDAD[@name='" & NombrePropiedad.ToLower & "']")
            If Nodo Is Nothing Then
                ' A new node is appended as a direct child of the root, with a lower-cased name
                ' and an empty valor that is set below.
                Nodo = doc.DocumentElement.AppendChild(doc.CreateElement("PROPIEDAD"))
                Nodo.Attributes.Append(doc.CreateAttribute("name"))
                Nodo.Attributes.Item("name").Value = NombrePropiedad.ToLower
                Nodo.Attributes.Append(doc.CreateAttribute("valor"))
            End If
            Nodo.Attributes.Item("valor").Value = Valor
            doc.Save(ruta)

            Return True
        Catch ex As Exception
            Log(Carpeta, ex)
        End Try
    End Function

    ''' <summary>
    ''' The value comes before the names here, unlike the three-argument overload. Three strings
    ''' bind to (Carpeta, Nombre, Valor), so this path writer needs four or more strings or an
    ''' explicit array.
    ''' </summary>
    Public Function ColocarPropConfig(ByVal Carpeta As String, ByVal Valor As String, ByVal ParamArray NombrePropiedad() As String) As Boolean
        Dim doc As New System.Xml.XmlDocument
        Try
            Dim ruta As String = IO.Path.Combine(Carpeta, "Propiedades.xml")
            If Not IO.File.Exists(ruta) Then
                doc.LoadXml("<PROPIEDADES></PROPIEDADES>")
            Else
                Try
                    doc.Load(IO.Path.Combine(Carpeta, "Propiedades.xml"))
                Catch ex As Exception
                    doc.LoadXml("<PROPIEDADES></PROPIEDADES>")
                End Try
            End If

            Dim Nodo As System.Xml.XmlNode
            Nodo = doc.DocumentElement
            For Each Nombre As String In NombrePropiedad
                Dim NodoNombre As System.Xml.XmlNode
                NodoNombre = Nodo.SelectSingleNode("PROPIEDAD[@name='" & Nombre.ToLower & "']")
                If NodoNombre Is Nothing Then
                    ' Missing levels are created on the way, each with an empty valor, so
                    ' intermediate nodes read back as "". Example: names ("a","b") on an empty
                    ' file yield root > PROPIEDAD a (valor "") > PROPIEDAD b (valor = Valor).
                    Nodo = Nodo.AppendChild(doc.CreateElement("PROPIEDAD"))
                    Nodo.Attributes.Append(doc.CreateAttribute("name"))
                    Nodo.Attributes.Item("name").Value = Nombre.ToLower
                    Nodo.Attributes.Append(doc.CreateAttribute("valor"))
                Else
                    Nodo = NodoNombre
                End If
            Next
            ' With no names, Nodo is still the root, which has no valor attribute; the exception
            ' is logged and False returned.
            Nodo.Attributes.Item("valor").Value = Valor
            doc.Save(ruta)
            Return True
        Catch ex As Exception
            Log(Carpeta, ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds ApplicationData plus a fixed subfolder plus a name taken from the last segment of the
    ''' executable's folder, with any extension-like suffix dropped. For example, "C:\Apps\Gestion"
    ''' gives "Gestion"; if that lookup throws, "Comun" is used. The path is recomputed on every
    ''' call.
    ''' </summary>
    Public Function DirectorioConfiguracionUsuario() As String
        Dim Carpeta As String
        Try
            Carpeta = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.DirectoryPath)
        Catch ex As Exception
            Carpeta = "Comun"
        End Try
        DirectorioConfiguracionUsuario = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\" + Carpeta)
        ' Only a folder that does not exist yet is created and recorded under HKEY_CURRENT_USER;
        ' an existing folder skips the registry write.
        If Not IO.Directory.Exists(DirectorioConfiguracionUsuario) Then
            M_Arrays.CreaRuta(DirectorioConfiguracionUsuario)

            Try
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LorviVex\" & Carpeta & "\", "CONFIGPATH", DirectorioConfiguracionUsuario, Microsoft.Win32.RegistryValueKind.String)
            Catch ex As Exception
                ' Registry failures are logged but the path is still returned.
                Log(ex)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Keeps only the digits, then sums the value's base-24 digits, takes that sum modulo 23 and
    ''' appends the table character at that zero-based index. Example: "50" = 2×24 + 2, so the digit
    ''' sum is 4, 4 mod 23 = 4, and the fifth table character is appended to "50". Values too large
    ''' for Integer throw and yield "".
    ''' </summary>
    Private Function CalculaNIF(ByVal strA As String) As String
        Try
            Dim i As Integer
            strA = Trim(strA)

            If Len(strA) = 0 Then
                Return ""
            Else
                Dim sb As New System.Text.StringBuilder()
                For i = 0 To strA.Length - 1
                    If "0123456789".IndexOf(strA(i)) > -1 Then
                        sb.Append(strA(i))
                    End If
                Next
                strA = sb.ToString

            End If
            Dim temp, nDiv As Integer
            Dim nMod As Integer
            Dim sTemp As String

            temp = 0
            ' If strA had no digits it is now "", Val gives 0, and the first table character is
            ' returned alone.
            nMod = Val(strA)
            Do
                nDiv = Int(nMod / 24)
                nMod = nMod - (24 * nDiv)
                temp = temp + nMod
                nMod = nDiv
            Loop While nDiv <> 0

            nDiv = Int(temp / 23)
            nMod = temp - (23 * nDiv)
            sTemp = Mid("TRWAGMYFPDXBNJZSQVHLCKE", (nMod + 1), 1)
            CalculaNIF = strA & sTemp
        Catch ex As Exception
            Log(ex)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Uppercases valor, which the caller sees even on failure because it is passed ByRef. It drops
    ''' the last character and keeps the digits of the rest through EsNumero, where look-alike
    ''' letters become digits, and requires at least 7 of them. It then rebuilds the check character
    ''' with CalculaNIF and succeeds only if the result equals the whole uppercased input. Empty or
    ''' Nothing input throws and returns False.
    ''' </summary>
    Public Function Verificar_NIF(ByRef valor As String) As Boolean
        Try
            valor = valor.ToUpper
            Dim NifTemp As String = valor.Substring(0, valor.Length - 1)
            NifTemp = EsNumero(NifTemp, True)
            If NifTemp.Length >= 7 Then
                Dim numero As Double
                ' This parse only gates on the digits being numeric; the full digit string is what
                ' CalculaNIF receives.
                If Double.TryParse(NifTemp.Substring(0, NifTemp.Length - 1), numero) Then
                    NifTemp = CalculaNIF(NifTemp)
                Else
                    Return False
                End If
            Else
                Return False
            End If
            If NifTemp <> valor Then Return False
            valor = NifTemp
            Return True
        Catch ex As Exception
            Log(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Replacements are case-sensitive and every target maps to a digit that no later Replace
    ''' touches, so their order does not matter; spaces are removed. Example: "2O1S" becomes "2015".
    ''' </summary>
    Public Function remplazarLetrasXNumeros(ByVal str As String) As String
        Return str.Replace("O", "0").Replace("o", "0").Replace("A", "4") _
            .Replace("S", "5").Replace("l", "1").Replace("Z", "2").Replace("I", "1").Replace("i", "1") _
            .Replace(" ", "").Replace("&", "8").Replace("(", "0").Replace("$", "8") _
            .Replace("g", "9").Replace("á", "6").Replace("B", "8").Replace("Q", "0").Replace("G", "6")
    End Function

    ''' <summary>
    ''' Tries increasingly aggressive repairs and returns the first one Date.TryParse accepts,
    ''' formatted as the current culture's short date. If none succeeds, it returns the last cleaned
    ''' string of digits and separators, which callers cannot assume is a date.
    ''' </summary>
    Public Function EsFecha(ByVal dato As String) As String


        Dim miDato As String
        Dim mifecha As Date
        Try
            ' Puts spaces around every "de" so text like "5de marzo" can parse; this also splits
            ' "de" inside other words.
            If dato.Contains("de") Then
                dato = dato.Replace("de", " de ")
            End If
            If Date.TryParse(dato, mifecha) Then
                Return mifecha.ToShortDateString
            End If
        Catch ex As Exception
            Log(ex)
        End Try
        ' Second attempt: drop one leading punctuation, separator or symbol character, turn
        ' characters with codes 63 or 151 into "-", and remove all spaces.
        If dato.Length >= 1 Then
            If Char.IsPunctuation(dato.Chars(0)) Or Char.IsSeparator(dato.Chars(0)) Or Char.IsSymbol(dato.Chars(0)) Then
                dato = dato.Substring(1)
            End If
        End If
        For i As Integer = 0 To dato.Length - 1
            If (Asc(Mid(dato, i + 1, 1)) = 63 Or Asc(Mid(dato, i + 1, 1)) = 151) Then dato = dato.Substring(0, i) + "-" + dato.Substring(i + 1)
        Next
        dato = dato.Replace(" ", "")
        Try
            If Date.TryParse(dato, mifecha) Then
                Return mifecha.ToShortDateString
            End If
        Catch ex As Exception
            Log(ex)
        End Try


        ' Third attempt, for 7 to 11 characters when positions 2 and 5 are a non-digit or the
        ' digit 1: day from positions 0–1, month from 3–4, year from 6 on. Example: in
        ' "45.13.2021", day 45 exceeds 31 so it becomes "5", month 13 exceeds 12 so it becomes
        ' "3", and the year is kept, giving "5/3/2021". Any exception here is swallowed by the
        ' empty catch below and the next attempt runs.
        Select Case dato.Length
            Case 7 To 11
                Try
                    If Char.IsNumber(dato(2)) = False OrElse CType(dato.Substring(2, 1), Integer) = 1 Then
                        If Char.IsNumber(dato(5)) = False OrElse CType(dato.Substring(5, 1), Double) = 1 Then
                            'En esa posicion no hay ningun numero o los anyos no siendo siglo 21 suelen ser mas pequeños que 1000
                            'Buscamos el mes y año menos inequívocos
                            miDato = ""
                            Dim miMes As String = ""
                            Dim miAnyo As String = ""
                            For i As Integer = 0 To 1
                                Dim miLetra = remplazarLetrasXNumeros(dato(i))
                                If Char.IsNumber(miLetra) Then
                                    ' Leading zeros are skipped, so "07" gives "7" and "00" gives
                                    ' "".
                                    If miDato.Length <> 0 OrElse CType(miLetra, Integer) <> 0 Then
                                        miDato += miLetra
                                    End If
                                End If
                            Next
                            If miDato.Length = 2 Then
                                If CType(miDato.Substring(0, 1), Integer) > 3 OrElse (CType(miDato.Substring(0, 1), Integer) = 3 AndAlso CType(miDato.Substring(1, 1), Integer) > 1) Then
                                    'Si el mes es mayor que 31, me quedo con el segundo numero
                                    miDato = miDato(1)
                                End If
                            End If
                            If Not String.IsNullOrEmpty(miDato) Then
                                For i As Integer = 3 To 4
                                    Dim miLetra = remplazarLetrasXNumeros(dato(i))
                                    If Char.IsNumber(miLetra) Then
                                        If miMes.Length <> 0 OrElse CType(miLetra, Integer) <> 0 Then
                                            miMes += miLetra
                                        End If
                                    End If
                                Next
                                If miMes.Length = 2 Then
                                    If CType(miMes.Substring(0, 1), Integer) > 1 OrElse (CType(miMes.Substring(0, 1), Integer) = 1 AndAlso CType(miMes.Substring(1, 1), Integer) > 2) Then
                                        'Si el mes es mayor que 12, me quedo con el segundo numero
                                        If CType(miMes.Substring(1, 1), Integer) > 0 Then
                                            miMes = miMes(1)
                                        Else
                                            miMes = miMes(0)
                                        End If
                                    End If

                                End If
                                ' An unreadable month defaults to 1.
                                If miMes.Length = 0 Then
                                    miMes = "1"
                                End If
                                If Not String.IsNullOrEmpty(miMes) Then
                                    For i As Integer = 6 To dato.Length - 1
                                        Dim myAnyo = remplazarLetrasXNumeros(dato(i))
                                        If Char.IsNumber(myAnyo) Then
                                            miAnyo += myAnyo
                                        End If
                                    Next
                                    ' Four-digit years not starting with 19 or 20, and all
                                    ' three-digit years, keep the digits from index 2 on. For
                                    ' example, "3021" becomes "21" and "021" becomes "1".
                                    If (miAnyo.Length = 4 AndAlso (CType(miAnyo.Substring(0, 2), Integer) <> 19 AndAlso
                                    CType(miAnyo.Substring(0, 2), Integer) <> 20)) OrElse miAnyo.Length = 3 Then
                                        'Si el año tiene cuatro digitos y no es 19 o 20, me quedo con los dos ultimos numeros
                                        miAnyo = miAnyo.Substring(2, miAnyo.Length - 2)
                                    End If
                                    If Not String.IsNullOrEmpty(miAnyo) Then
                                        ' The day is clamped to the month's length; for example,
                                        ' 31 with month 2 of year 2021 becomes 28.
                                        If CType(miDato, Integer) > Date.DaysInMonth(CType(miAnyo, Integer), CType(miMes, Integer)) Then
                                            miDato = Date.DaysInMonth(CType(miAnyo, Integer), CType(miMes, Integer))
                                        End If
                                        dato = miDato + "/" + miMes + "/" + miAnyo
                                    End If
                                End If


                            End If
                        End If
                    End If
                Catch
                End Try
        End Select
        Try
            If Date.TryParse(dato, mifecha) Then
                Return mifecha.ToShortDateString
            End If
        Catch ex As Exception
            Log(ex)
        End Try
        ' Fourth attempt: map look-alike letters, drop trailing non-digits, and keep only digits,
        ' "/", "-", ":" and spaces.
        dato = remplazarLetrasXNumeros(dato)

        Do While dato.Length > 0 AndAlso Char.IsNumber(dato.Chars(dato.Length - 1)) = False
            dato = dato.Substring(0, dato.Length - 1)
        Loop
        miDato = ""
        For Each letra As Char In dato
            If Char.IsDigit(letra) Or CType(letra, String) = "/" Or CType(letra, String) = "-" Or CType(letra, String) = ":" Or CType(letra, String) = " " Then miDato &= CType(letra, String)
        Next
        Try
            If miDato.Contains("/") Then
                ' A slash-separated value must have at least three parts, so "5/3" alone is not
                ' accepted here.
                If miDato.Split("/").Length > 2 Then
                    If Date.TryParse(miDato, mifecha) Then
                        Return mifecha.ToShortDateString
                    End If
                End If
            Else
                If Date.TryParse(miDato, mifecha) Then
                    Return mifecha.ToShortDateString
                End If
            End If
        Catch ex As Exception
            Log(ex)
        End Try
        ' Fifth attempt, on 5 to 8 characters. The pair at positions 0–1 is limited to 31, the
        ' pair at 2–3 to 12, and the rest is the year. The second pair serves as the month for the
        ' day clamp. Separators take positions too, so "5/3/21" yields the pairs "5" and "3".
        If miDato.Length > 4 AndAlso miDato.Length < 9 Then
            'Buscamos el mes y año menos inequívocos
            Dim miMes As String = ""
            Dim miDia As String = ""
            Dim miAnyo As String = ""
            For i As Integer = 0 To 1
                If Char.IsNumber(miDato.Chars(i)) Then
                    If miMes.Length <> 0 OrElse CType(miDato.Substring(i, 1), Integer) <> 0 Then
                        miMes += miDato(i)
                    End If
                End If
            Next
            If miMes.Length = 2 Then
                If CType(miMes.Substring(0, 1), Integer) > 3 Then
                    'Si el mes es mayor que 31, me quedo con el segundo numero
                    miMes = miMes(1)
                End If
            End If
            If Not String.IsNullOrEmpty(miMes) Then
                For i As Integer = 2 To 3
                    If Char.IsNumber(miDato.Chars(i)) Then
                        If miDia.Length <> 0 OrElse CType(miDato.Substring(i, 1), Integer) <> 0 Then
                            miDia += miDato(i)
                        End If
                    End If
                Next
                If miDia.Length = 2 Then
                    If CType(miDia.Substring(0, 1), Integer) > 1 OrElse (CType(miDia.Substring(0, 1), Integer) = 1 AndAlso CType(miDia.Substring(1, 1), Integer) > 2) Then
                        'Si el mes es mayor que 12, me quedo con el segundo numero
                        If CType(miDia.Substring(1, 1), Integer) > 0 Then
                            miDia = miDia(1)
                        Else
                            miDia = miDia(0)
                        End If
                    End If
                End If
                If Not String.IsNullOrEmpty(miDia) Then
                    For i As Integer = 4 To miDato.Length - 1
                        If Char.IsNumber(miDato.Chars(i)) Then
                            miAnyo += miDato(i)
                        End If
                    Next
                    If (miAnyo.Length = 4 AndAlso (CType(miAnyo.Substring(0, 2), Integer) <> 19 AndAlso
                    CType(miAnyo.Substring(0, 2), Integer) <> 20)) OrElse miAnyo.Length = 3 Then
                        'Si el año tiene cuatro digitos y no es 19 o 20, me quedo con los dos ultimos numeros
                        miAnyo = miAnyo.Substring(2, miAnyo.Length - 2)
                    End If
                    ' A year of all zeros becomes 2000.
                    If CType(miAnyo, Integer) = 0 Then
                        miAnyo = "2000"
                    End If
                    If Not String.IsNullOrEmpty(miAnyo) Then
                        If CType(miMes, Integer) > Date.DaysInMonth(CType(miAnyo, Integer), CType(miDia, Integer)) Then
                            miMes = Date.DaysInMonth(CType(miAnyo, Integer), CType(miDia, Integer))
                        End If
                        miDato = miMes + "/" + miDia + "/" + miAnyo
                        Try
                            If Date.TryParse(miDato, mifecha) Then
                                Return mifecha.ToShortDateString
                            End If
                        Catch ex As Exception
                            Log(ex)
                        End Try
                    End If
                End If
            End If
        End If
        ' Last try with spaces removed; on failure the cleaned string is returned as it stands.
        miDato = miDato.Replace(" ", "")
        Try
            If Date.TryParse(miDato, mifecha) Then
                Return mifecha.ToShortDateString
            End If
        Catch ex As Exception
            Log(ex)
        End Try
        Return miDato
    End Function

    ''' <summary>
    ''' Normalises text into a number string with "," as the only decimal separator, or "0" when
    ''' nothing is left. With Entero set, only digits survive the filter. Example: "1.234,5O"
    ''' becomes "1.234,50", then "1,234,50" once dots turn into commas, and finally "1234,50".
    ''' </summary>
    Public Function EsNumero(ByVal dato As String, ByVal Entero As Boolean) As String
        dato = dato.Trim()
        Do While dato.Length > 0 AndAlso Char.IsPunctuation(dato.Chars(dato.Length - 1))
            dato = dato.Substring(0, dato.Length - 1)
        Loop
        ' A space or "~" third from the end, before a final digit, is read as a lost decimal
        ' separator, so "12 50" becomes "12,50".
        If dato.Length > 3 AndAlso ((CType(dato.Chars(dato.Length - 3), String) = " " Or CType(dato.Chars(dato.Length - 3), String) = "~") And Char.IsNumber(dato.Chars(dato.Length - 1))) Then
            dato = dato.Substring(0, dato.Length - 3) + "," + dato.Substring(dato.Length - 2)
        End If
        dato = remplazarLetrasXNumeros(dato)
        Dim miDato As String = ""
        Dim cont As Integer = 0
        For Each letra As Char In dato

            ' "-" and code-63 characters count only as the first kept character. Below, symbols
            ' become "." and code 63 becomes "-".
            Dim esValido = If(Entero, Char.IsDigit(letra), Char.IsDigit(letra) OrElse (CType(letra, String) = "-" AndAlso cont = 0) OrElse CType(letra, String) = "," OrElse CType(letra, String) = "." OrElse Char.IsSymbol(letra) OrElse (Asc(letra) = 63 AndAlso cont = 0))

            If esValido Then
                If Char.IsSymbol(letra) Then
                    miDato &= "."
                    cont += 1
                ElseIf Asc(letra) = 63 Then
                    miDato &= "-"
                    cont += 1
                Else
                    miDato &= CType(letra, String)
                    cont += 1
                End If
            End If
        Next
        If Not String.IsNullOrEmpty(miDato) Then
            ' Strips leading punctuation other than "-"; the next loop strips trailing
            ' punctuation, including a trailing "-".
            Do While (miDato.Length > 0 AndAlso (Char.IsPunctuation(miDato.Chars(0)) AndAlso CType(miDato.Chars(0), String) <> "-"))
                If miDato.Length > 1 Then
                    miDato = miDato.Substring(1)
                Else

                    miDato = ""
                End If
            Loop
        End If
        If Not String.IsNullOrEmpty(miDato) Then
            Do While (miDato.Length > 0 AndAlso Char.IsPunctuation(miDato.Chars(miDato.Length - 1)))
                miDato = miDato.Substring(0, miDato.Length - 1)
            Loop
        End If
        miDato = miDato.Replace(".", ",")
        Dim coma As Boolean
        ' Scanning from the end keeps only the last comma, so earlier ones, such as thousands
        ' separators, are deleted.
        For i As Integer = miDato.Length - 1 To 0 Step -1
            If CType(miDato.Chars(i), String) = "," Then
                If coma Then
                    miDato = miDato.Substring(0, i) + miDato.Substring(i + 1)
                End If
                coma = True
            End If
        Next

        If String.IsNullOrEmpty(miDato) Then
            miDato = "0"
        End If
        Return miDato
    End Function


    Public Function EsNumero(ByVal dato As String) As String
        Return EsNumero(dato, False)
    End Function
    ''' <summary>
    ''' Only ex.Message is written; stack traces are not kept.
    ''' </summary>
    Public Sub Log(ByVal Carpeta As String, ByVal ex As Exception)
        Log(Carpeta, ex.Message)
    End Sub

    Public Sub Log(ByVal ex As Exception)
        Log(ex.Message)
    End Sub

    ''' <summary>
    ''' Resolves the default folder on every call, which may create it and touch the registry.
    ''' </summary>
    Public Sub Log(ByVal Cadena As String)
        Log(DirectorioConfiguracionUsuario, Cadena)
    End Sub
    ''' <summary>
    ''' Before appending, a file larger than C_MAX_SIZE_LOG kilobytes is renamed with a timestamp so
    ''' that a new file starts. A missing file makes FileInfo.Length throw, which the empty catch
    ''' ignores. Each entry is a time header, the message and a separator line. If writing fails,
    ''' the message goes to the console instead.
    ''' </summary>
    Public Sub Log(ByVal Carpeta As String, ByVal Cadena As String)
        Dim ArchivoLog As String = IO.Path.Combine(Carpeta, "Registro.log")
        Try
            Try
                Dim Fi As New IO.FileInfo(ArchivoLog)
                If Fi.Length > C_MAX_SIZE_LOG * 1024 Then
                    IO.File.Move(ArchivoLog, IO.Path.Combine(IO.Path.GetDirectoryName(ArchivoLog), "LogSistema - " & Format(Now, "yyyyMMddHHmmss") & ".log"))
                End If
            Catch

            End Try

            Dim X As New StreamWriter(ArchivoLog, True)
            X.WriteLine(New String("/", 15) & Now & New String("/", 15))
            X.WriteLine(Cadena)
            X.WriteLine(New String("/", 50))
            X.Close()
        Catch
            Console.WriteLine(Cadena & vbCrLf)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the log with the shell's associated program; on any failure it returns the default
    ''' False without logging.
    ''' </summary>
    Public Function AbrirRegistro() As Boolean
        Dim ArchivoLog As String = IO.Path.Combine(DirectorioConfiguracionUsuario, "Registro.log")
        Try
            Process.Start(ArchivoLog)
            Return True
        Catch

        End Try
    End Function
    ''' <summary>
    ''' File.Delete does not throw for a missing file, so that case returns True; other failures are
    ''' logged and return False.
    ''' </summary>
    Public Function BorrarRegistro() As Boolean
        Dim ArchivoLog As String = IO.Path.Combine(DirectorioConfiguracionUsuario, "Registro.log")
        Try
            IO.File.Delete(ArchivoLog)
            Return True
        Catch ex As Exception
            Log(ex)
        End Try
    End Function
End Module
