' Reads and writes INI files through private Shared functions that keep the kernel32 profile names
' and return conventions. Each of those functions loads the whole file with LeerLineas, and each
' write saves the whole file back. ReadEntry, WriteEntry and the Delete methods call those
' functions directly. The typed Read methods parse on top of ReadEntry and write the default back
' when an entry is missing or empty, so reading can change the file. ExisteEntrada and
' ExisteSeccion scan the file themselves with a StreamReader. Option Compare Text makes every =
' comparison of section and key names case-insensitive, as well as the Select Case in BoolFromStr.
Option Compare Text

Public Class ClsIni

#Region "Atributo Privado"
    Private _strIniFile As String
    ''' <summary>
    ''' Scratch buffer that ReadSection and ReadSections each overwrite before use; nothing in it is
    ''' read again between calls.
    ''' </summary>
    Private sBuffer As String
#End Region

    ''' <summary>
    ''' Without a path, _strIniFile stays Nothing: Exists returns False, LeerLineas treats the file
    ''' as empty so reads give their defaults, and writes fail inside the Try and return 0.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal sIniFile As String)

        _strIniFile = sIniFile

    End Sub

    ''' <summary>
    ''' Nothing, and any text outside the listed words, gives False, so a typo in the file reads as
    ''' False rather than as a caller's default; "-1" counts as True alongside "1".
    ''' </summary>
    Public Overridable Function BoolFromStr(ByVal strValor As String) As Boolean
        Dim bValor As Boolean = False

        If (strValor Is Nothing) Then
            Return False
        End If

        Select Case strValor.ToLower
            Case "1", "-1", "true", "verdadero", "si", "sí"
                bValor = True

            Case "0", "false", "falso", "no"
                bValor = False

            Case Else
                bValor = False
        End Select

        Return bValor
    End Function

    Public Overridable Function StrFromBool(ByVal bValor As Boolean) As String
        If bValor Then
            Return "1"
        Else
            Return "0"
        End If
    End Function

    Public Overridable ReadOnly Property Path() As String
        Get
            Return _strIniFile
        End Get
    End Property

    Public Overridable ReadOnly Property Exists() As Boolean
        Get
            Return IO.File.Exists(_strIniFile)
        End Get
    End Property

    ''' <summary>
    ''' seccionActiva turns on at a matching header and off at any other bracketed line, so a key is
    ''' found in any block of a repeated section. The StreamReader throws if the file is missing.
    ''' The text before "=" is compared untrimmed, so "clave =1" does not match "clave" here,
    ''' although BuscarClave would find it.
    ''' </summary>
    Public Overridable Function ExisteEntrada(ByVal sSection As String, ByVal sEntry As String) As Boolean
        Dim bResultado As Boolean = False

        Using f As IO.StreamReader = New IO.StreamReader(_strIniFile, System.Text.Encoding.Default)
            Dim seccionActiva As Boolean = False
            While f.Peek() >= 0

                Dim sContenido As String = f.ReadLine()

                If sContenido.Trim = "[" & sSection & "]" Then
                    seccionActiva = True
                ElseIf sContenido.Trim.StartsWith("[") And sContenido.Trim.EndsWith("]") Then
                    'Otra sección
                    seccionActiva = False
                ElseIf seccionActiva AndAlso sContenido.IndexOf("=") <> -1 AndAlso sContenido.Substring(0, sContenido.IndexOf("=")) = sEntry Then
                    bResultado = True
                    Exit While
                End If
            End While
        End Using

        Return bResultado
    End Function

    ''' <summary>
    ''' Only trimmed header lines are tested; like ExisteEntrada, this throws when the file does not
    ''' exist.
    ''' </summary>
    Public Overridable Function ExisteSeccion(ByVal sSection As String) As Boolean
        Dim bResultado As Boolean = False

        Using f As IO.StreamReader = New IO.StreamReader(_strIniFile, System.Text.Encoding.Default)
            While f.Peek() >= 0
                Dim sContenido As String = f.ReadLine()

                If sContenido.Trim = "[" & sSection & "]" Then
                    bResultado = True
                    Exit While
                End If

            End While
        End Using

        Return bResultado
    End Function

    ''' <summary>
    ''' An empty or Nothing key removes the whole section, as DeleteSection does, because
    ''' vbNullString is Nothing and WritePrivateProfileString treats a Nothing key as removing the
    ''' section.
    ''' </summary>
    Public Overridable Sub DeleteKey(ByVal sSection As String, Optional ByVal sKey As String = "")
        If Len(sKey) = 0 Then
            WritePrivateProfileString(sSection, vbNullString, vbNullString, _strIniFile)
        Else
            WritePrivateProfileString(sSection, sKey, vbNullString, _strIniFile)
        End If
    End Sub

    Public Overridable Sub DeleteSection(ByVal sSection As String)
        WritePrivateProfileString(sSection, vbNullString, vbNullString, _strIniFile)
    End Sub

    ''' <summary>
    ''' The 255-character buffer sets nSize, so GetPrivateProfileString cuts values to 254
    ''' characters. A key present with an empty value also yields length 0 and so returns sDefault,
    ''' just like a missing key.
    ''' </summary>
    Public Overridable Function ReadEntry(ByVal sSection As String, ByVal sKeyName As String, Optional ByVal sDefault As String = "") As String
        Dim sTemp As String
        Dim iLenTemp As Integer

        sTemp = New String(vbNullChar, 255)

        iLenTemp = GetPrivateProfileString(sSection, sKeyName, sDefault, sTemp, Len(sTemp), _strIniFile)

        If iLenTemp = 0 Then
            Return sDefault
        Else
            Return Left$(sTemp, iLenTemp)
        End If
    End Function

    Public Overridable Sub WriteEntry(ByVal sSection As String, ByVal sKeyName As String, ByVal sValue As String)
        WritePrivateProfileString(sSection, sKeyName, sValue, _strIniFile)
    End Sub

    ''' <summary>
    ''' The result is a flat array alternating key and value, because Split breaks on the nulls
    ''' between lines and on "=" alike. Section lines a=1 and b=2 give a buffer of a=1, null, b=2,
    ''' null, null, which is 9 characters; the count returned is 8, Substring(0, 7) drops the last
    ''' separator, and Split gives {a, 1, b, 2}. A value containing "=" splits into extra items. A
    ''' missing section, or one with no "=" lines, returns the one-element array holding Nothing.
    ''' </summary>
    Public Overridable Function ReadSection(ByVal sSection As String) As String()
        Dim aSectionArray() As String = New String(0) {}
        sBuffer = New String(vbNullChar, Short.MaxValue)
        Dim nLenSection As Integer = GetPrivateProfileSection(sSection, sBuffer, sBuffer.Length, _strIniFile)

        If nLenSection > 0 Then
            sBuffer = sBuffer.Substring(0, nLenSection - 1).TrimEnd()
            aSectionArray = sBuffer.Split(ControlChars.NullChar, "="c)
        End If
        Return aSectionArray
    End Function

    ''' <summary>
    ''' Names come from every bracketed line in the file, in order and with repeats kept; with no
    ''' headers or no file, the result is the one-element array holding Nothing.
    ''' </summary>
    Public Overridable Function ReadSections() As String()
        Dim aSectionArray() As String = New String(0) {}
        sBuffer = New String(vbNullChar, Short.MaxValue)
        Dim nLenSection As Integer = GetPrivateProfileSectionNames(sBuffer, sBuffer.Length, _strIniFile)

        If nLenSection > 0 Then
            sBuffer = sBuffer.Substring(0, nLenSection - 1).TrimEnd()
            aSectionArray = sBuffer.Split(ControlChars.NullChar)
        End If
        Return aSectionArray
    End Function

    ''' <summary>
    ''' GetCallingAssembly gives the assembly whose code called AppPath, so the folder returned
    ''' depends on the caller, not on where ClsIni is loaded from.
    ''' </summary>
    Public Overridable Function AppPath(Optional ByVal backSlash As Boolean = False) As String
        Dim sFile As String

        sFile = System.IO.Path.GetDirectoryName(Reflection.Assembly.GetCallingAssembly.Location)

        If backSlash Then
            sFile = sFile & "\"
        End If

        Return sFile
    End Function

    ''' <summary>
    ''' A missing or empty entry is replaced in the file by defaultValue, so later reads see that
    ''' value even if a caller passes a different default.
    ''' </summary>
    Public Function ReadString(ByVal sSection As String, ByVal sKeyName As String, ByVal defaultValue As String) As String
        Dim str As String = Me.ReadEntry(sSection, sKeyName, String.Empty)
        If String.IsNullOrEmpty(str) Then
            str = defaultValue
            Me.WriteEntry(sSection, sKeyName, str)
        End If
        Return str
    End Function

    Public Sub WriteString(ByVal sSection As String, ByVal sKeyName As String, ByVal value As String)
        Me.WriteEntry(sSection, sKeyName, value)
    End Sub

    ''' <summary>
    ''' In the custom format "dd/MM/yyyy" the slash stands for the current culture's date separator,
    ''' both here and in WriteFecha. A file written under one culture may therefore fail the exact
    ''' parse under another and fall through to TryParse. A present but unparseable value stays in
    ''' the file, and only the returned date falls back.
    ''' </summary>
    Public Function ReadFecha(ByVal sSection As String, ByVal sKeyName As String, ByVal defaultValue As DateTime) As DateTime
        Dim fecha As DateTime = DateTime.MinValue
        Dim str As String = Me.ReadEntry(sSection, sKeyName, String.Empty)
        Dim fechaPorDefecto As Boolean = False
        If String.IsNullOrEmpty(str) Then
            fechaPorDefecto = True
        Else
            ' Parsing tries the dd/MM/yyyy format used by writes first, then the current culture.
            If (Not DateTime.TryParseExact(str, "dd/MM/yyyy", Globalization.CultureInfo.CurrentCulture, Globalization.DateTimeStyles.None, fecha) AndAlso Not DateTime.TryParse(str, fecha)) Then
                fechaPorDefecto = True
            End If
        End If

        If fechaPorDefecto Then
            fecha = defaultValue
            ' Solo escribo en el ini en el caso de que no exista la entrada
            If (Not Me.Exists OrElse Not Me.ExisteEntrada(sSection, sKeyName)) Then
                str = fecha.ToString("dd/MM/yyyy")
                Me.WriteEntry(sSection, sKeyName, str)
            End If
        End If
        Return fecha
    End Function

    Public Sub WriteFecha(ByVal sSection As String, ByVal sKeyName As String, ByVal value As DateTime)
        Dim str As String = value.ToString("dd/MM/yyyy")
        Me.WriteEntry(sSection, sKeyName, str)
    End Sub

    ''' <summary>
    ''' Only a missing or empty value gets the default written back, as "1" or "0"; unrecognised
    ''' text such as "maybe" is kept and reads as False, not as defaultValue.
    ''' </summary>
    Public Function ReadBoolean(ByVal sSection As String, ByVal sKeyName As String, ByVal defaultValue As Boolean) As Boolean
        Dim str As String = Me.ReadEntry(sSection, sKeyName, "")
        If String.IsNullOrEmpty(str) Then
            str = Me.StrFromBool(defaultValue)
            Me.WriteEntry(sSection, sKeyName, str)
        End If
        Return Me.BoolFromStr(str)
    End Function

    Public Sub WriteBoolean(ByVal sSection As String, ByVal sKeyName As String, ByVal value As Boolean)
        Dim str As String = Me.StrFromBool(value)
        Me.WriteEntry(sSection, sKeyName, str)
    End Sub

    ''' <summary>
    ''' A missing value, and any value Integer.TryParse rejects (such as "12a" or a number beyond
    ''' Integer range), is overwritten in the file with defaultValue.
    ''' </summary>
    Public Function ReadInteger(ByVal sSection As String, ByVal sKeyName As String, ByVal defaultValue As Integer) As Integer
        Dim str As String = Me.ReadEntry(sSection, sKeyName, String.Empty)
        Dim resultado As Integer
        If String.IsNullOrEmpty(str) Then
            Me.WriteEntry(sSection, sKeyName, CStr(defaultValue))
            resultado = defaultValue
        Else
            Dim value As Integer = 0
            If Not Integer.TryParse(str, value) Then
                Me.WriteEntry(sSection, sKeyName, CStr(defaultValue))
                resultado = defaultValue
            Else
                resultado = value
            End If
        End If
        Return resultado
    End Function

    Public Sub WriteInteger(ByVal sSection As String, ByVal sKeyName As String, ByVal value As Integer)
        Me.WriteEntry(sSection, sKeyName, CStr(value))
    End Sub

#Region "Declaraciones KERNEL"
    ''' <summary>
    ''' Managed replacement of the kernel32 profile functions, which Mono lacks: same names, same
    ''' results. Files are read and written with Encoding.Default, like the StreamReaders above.
    ''' </summary>
    Private Shared Function LeerLineas(ByVal lpFileName As String) As List(Of String)
        ' A missing file reads as an empty list, so reads give their defaults and the next write
        ' creates the file.
        If lpFileName Is Nothing OrElse Not IO.File.Exists(lpFileName) Then Return New List(Of String)
        Return New List(Of String)(IO.File.ReadAllLines(lpFileName, System.Text.Encoding.Default))
    End Function

    ''' <summary>
    ''' Index of the section header, or -1; fin gets the index after its last line.
    ''' </summary>
    Private Shared Function BuscarSeccion(ByVal lineas As List(Of String), ByVal lpAppName As String, ByRef fin As Integer) As Integer
        ' Only the first matching header counts, so later blocks with the same name are never
        ' seen. fin stops at the next trimmed line starting with "["; for the lines [A], x=1, [B],
        ' a search for A returns 0 with fin set to 2.
        For i As Integer = 0 To lineas.Count - 1
            If lineas(i).Trim = "[" & lpAppName & "]" Then
                fin = i + 1
                While fin < lineas.Count AndAlso Not lineas(fin).Trim.StartsWith("[")
                    fin += 1
                End While
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Searches strictly between the header and fin. pos &gt; 0 skips lines that start with "=";
    ''' the key is trimmed and compared case-insensitively, and the first match wins.
    ''' </summary>
    Private Shared Function BuscarClave(ByVal lineas As List(Of String), ByVal ini As Integer, ByVal fin As Integer, ByVal lpKeyName As String) As Integer
        For i As Integer = ini + 1 To fin - 1
            Dim pos As Integer = lineas(i).IndexOf("=")
            If pos > 0 AndAlso lineas(i).Substring(0, pos).Trim = lpKeyName Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Items separated and ended by nulls, plus one more null; the count leaves out the last one.
    ''' </summary>
    Private Shared Function ListaConNulos(ByVal items As IEnumerable(Of String), ByRef buffer As String) As Integer
        ' With no items, the buffer is left as the caller passed it and 0 is returned, so callers
        ' test the count before cutting the buffer.
        If Not items.Any Then Return 0
        buffer = String.Join(vbNullChar, items) & vbNullChar & vbNullChar
        Return buffer.Length - 1
    End Function

    Private Shared Function GetPrivateProfileSectionNames(ByRef lpszReturnBuffer As String, ByVal nSize As Integer, _
        ByVal lpFileName As String) As Integer
        ' nSize is not applied here, so the joined names are never cut to the caller's buffer
        ' size.
        Return ListaConNulos((From l In LeerLineas(lpFileName) Where l.Trim.StartsWith("[") AndAlso l.Trim.EndsWith("]")
                              Select l.Trim.Substring(1, l.Trim.Length - 2)), lpszReturnBuffer)
    End Function

    Private Shared Function GetPrivateProfileSection(ByVal lpAppName As String, ByRef lpReturnedString As String, _
        ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim lineas = LeerLineas(lpFileName), fin As Integer
        Dim ini As Integer = BuscarSeccion(lineas, lpAppName, fin)
        If ini < 0 Then Return 0
        ' Skip and Take(fin - ini - 1) cover the section body; only lines containing "=" are kept,
        ' each trimmed as a whole, so "a = 1" keeps its inner spaces.
        Return ListaConNulos((From l In lineas.Skip(ini + 1).Take(fin - ini - 1) Where l.Contains("=") Select l.Trim), lpReturnedString)
    End Function

    ''' <summary>
    ''' The value is everything after the first "=", trimmed, with one pair of surrounding double
    ''' quotes removed: k = "a b" gives a b. It is cut to nSize - 1 characters. A missing section or
    ''' key returns lpDefault, or empty for Nothing, together with its length.
    ''' </summary>
    Private Shared Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, _
        ByVal lpDefault As String, ByRef lpReturnedString As String, ByVal nSize As Integer, _
        ByVal lpFileName As String) As Integer
        Dim lineas = LeerLineas(lpFileName), fin As Integer
        Dim valor As String = lpDefault
        Dim ini As Integer = BuscarSeccion(lineas, lpApplicationName, fin)
        Dim linea As Integer = If(ini < 0, -1, BuscarClave(lineas, ini, fin, lpKeyName))
        If linea >= 0 Then
            valor = lineas(linea).Substring(lineas(linea).IndexOf("=") + 1).Trim
            ' The Length > 1 guard keeps a value made of a single quote from reaching Substring(1,
            ' -1).
            If valor.Length > 1 AndAlso valor.StartsWith("""") AndAlso valor.EndsWith("""") Then valor = valor.Substring(1, valor.Length - 2)
        End If
        If valor Is Nothing Then valor = String.Empty
        If valor.Length > nSize - 1 Then valor = valor.Substring(0, nSize - 1)
        lpReturnedString = valor
        Return valor.Length
    End Function

    ''' <summary>
    ''' A Nothing key removes the section and a Nothing value removes the key; the file is created
    ''' when missing.
    ''' </summary>
    Private Shared Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, _
        ByVal lpString As String, ByVal lpFileName As String) As Integer
        ' Every call rewrites the whole file even when nothing changes, so deleting from a missing
        ' file creates it empty. A new key goes at fin, after any blank or comment lines that end
        ' the section. An unknown section is appended at the end with its key. Removing a section
        ' deletes its header through fin. A matched key's line is rewritten with the caller's
        ' casing and no spaces around "=". Any exception, such as a missing folder, returns 0.
        Try
            Dim lineas = LeerLineas(lpFileName), fin As Integer
            Dim ini As Integer = BuscarSeccion(lineas, lpApplicationName, fin)
            If lpKeyName Is Nothing Then
                If ini >= 0 Then lineas.RemoveRange(ini, fin - ini)
            Else
                Dim linea As Integer = If(ini < 0, -1, BuscarClave(lineas, ini, fin, lpKeyName))
                If lpString Is Nothing Then
                    If linea >= 0 Then lineas.RemoveAt(linea)
                ElseIf linea >= 0 Then
                    lineas(linea) = lpKeyName & "=" & lpString
                ElseIf ini >= 0 Then
                    lineas.Insert(fin, lpKeyName & "=" & lpString)
                Else
                    lineas.Add("[" & lpApplicationName & "]")
                    lineas.Add(lpKeyName & "=" & lpString)
                End If
            End If
            IO.File.WriteAllLines(lpFileName, lineas, System.Text.Encoding.Default)
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function

#End Region

End Class
