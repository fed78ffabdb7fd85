' Extracts candidate tax identifiers, phone numbers, email addresses and web addresses from free
' text with regular expressions; each function returns its finds in a ColCadenasDiccionario and
' echoes most matches to the console. Every Procesar function first rewrites the input with
' Replace calls, then tries its patterns in a fixed order. The first pattern whose first match is
' non-empty supplies every result, and later patterns run only when earlier ones found nothing.
' The functions share no state and can be called in any order.
Imports System.Text.RegularExpressions
Module ExpresionesRegularesNET

  ''' <summary>
  ''' Prints each match with its groups and captures; for the sample text it prints three matches
  ''' whose group 1 is "One", "red", "blue" at positions 0, 8, 16 and whose group 2 is "car" at 4,
  ''' 12, 21.
  ''' </summary>
  Public Sub ejemploayuda()

    ' Define a regular expression with two capturing groups.
    ' Groups are enclosed in parentheses.
    ' The first group matches an word containing 1 or more Latin characters.
    ' The second group matches the word 'car'.
    Dim txt As String = "One car red car blue car"
    Dim pat As String = "(\w+)\s+(car)"

    ' Instantiate the regular expression object.
    Dim r As Regex = New Regex(pat, RegexOptions.IgnoreCase)

    ' Match the regular expression pattern against a text string.
    Dim m As Match = r.Match(txt)
    Dim matchCount As Integer = 0
    While m.Success
      ' Get the matched string.
      matchCount += 1
      Console.WriteLine("Match" + matchCount.ToString())
      Dim i As Integer
      For i = 1 To 2
        Dim g As Group = m.Groups(i)
        Console.WriteLine("Group" + i.ToString() + "='" + g.ToString() + "'")
        Dim cc As CaptureCollection = g.Captures
        ' The groups carry no quantifier, so each CaptureCollection here holds exactly one
        ' capture, equal to the group's value.
        For j As Int32 = 0 To cc.Count - 1
          Dim c As Capture = cc(j)
          Console.WriteLine("Capture" + j.ToString() + "='" + c.ToString() + "', Position=" + c.Index.ToString())
        Next j
      Next i
      ' NextMatch resumes scanning after the current match; the loop ends when Success turns
      ' False.
      m = m.NextMatch()
    End While
  End Sub


  ''' <summary>Función para Procesar NIFS, CIFS, NIE, CIF sediferenciaTipoEstructura
  '''expr As String = "CIF A-12.345.678"  : encontrar y formatear CIF 12345678 </summary>
  Public Function ProcesarCIFExpR(strtext As String) As ColCadenasDiccionario
    ' Any runtime error jumps to L1, which resumes at L0, so the caller still gets whatever was
    ' collected before the error.
    On Error GoTo L1
    Dim moResultado As New ColCadenasDiccionario
    'Reemplazamos los siguientes caracteres que pueden dar problemas con los siguientes caracteres que no dan problemas

    'IZQ CARACTER IZQ   ? CARACTER DER
    strtext = strtext.Replace("?", "-")
    ' " - " is replaced before "- " and " -" so a spaced hyphen collapses to one "-" instead of
    ' leaving a stray space.
    strtext = strtext.Replace(" - ", "-")
    strtext = strtext.Replace("- ", "-")
    strtext = strtext.Replace(" -", "-")
    strtext = strtext.Replace("--", "-")
    strtext = strtext.Replace(":", " ")
    strtext = strtext.Replace("-.", "-")
    ' The padding lets patterns that begin with a required non-digit or non-letter character match
    ' an identifier at the very start of the text.
    strtext = " " & strtext & " "

    ' Case-sensitive: one letter, an optional separator, then eight digits grouped 2-3-3, 2-2-2-2
    ' or one by one with optional dots or spaces; (?!\d) rejects a run of digits that continues.
    ' "CIF A-12.345.678" matches "A-12.345.678", which becomes "A12345678".
    Dim g As String = "[A|B|C|D|E|F|G|H|J][-| |\\|\/|.]?(\d{2}(\.| )?\d{3}(\.| )?\d{3}|\d{2}(\.| )?\d{2}(\.| )?\d{2}(\.| )?\d{2}|\d{1}( |\.)?\d{1}( |\.)?\d{1}( |\.)?\d{1}( |\.)?\d{1}( |\.)?\d{1}( |\.)?\d{1}( |\.)?\d{1})(?!\d)"
    Dim m As Match
    Dim NIFTEMPORAL As String
    Dim r As Regex = New Regex(g)
    m = r.Match(strtext)
    ' Testing only the first match decides the cascade: a later pattern is never tried once an
    ' earlier one matched anything.
    If m.Length > 0 Then
      While m.Success
        Console.WriteLine("Match1: " & m.ToString)
        NIFTEMPORAL = m.ToString
        NIFTEMPORAL = NIFTEMPORAL.Replace(" ", "")
        NIFTEMPORAL = NIFTEMPORAL.Replace(" ", "")
        NIFTEMPORAL = NIFTEMPORAL.Replace(vbTab, "")
        ' Only matches longer than nine characters lose their punctuation; if still too long, the
        ' last nine characters are kept.
        If Len(NIFTEMPORAL) > 9 Then
          NIFTEMPORAL = NIFTEMPORAL.Replace(".", "")
          NIFTEMPORAL = NIFTEMPORAL.Replace("-", "")
          NIFTEMPORAL = NIFTEMPORAL.Replace("-", "")
          NIFTEMPORAL = NIFTEMPORAL.Replace("\", "")
          NIFTEMPORAL = NIFTEMPORAL.Replace("/", "")
          If Len(NIFTEMPORAL) > 9 Then
            NIFTEMPORAL = Right(NIFTEMPORAL, 9)
          End If
        End If
        moResultado.Add(NIFTEMPORAL)
        m = m.NextMatch()
      End While
    Else
      'CIF #2 Exp Reg: [^A-Z][P|Q|S|K|N][-| |\\|\/]?\d{7}[-| |\\|\/]?[A-Z]
      g = "[^A-Z][P|Q|S|K|N][-| |\\|\/]?\d{7}[-| |\\|\/]?[A-Z]"
      ' Pattern 2 includes the preceding non-capital character in the match, so "(Q1234567J" is
      ' ten characters long and Right trims it to "Q1234567J".
      r = New Regex(g)
      m = r.Match(strtext)
      If m.Length > 0 Then
        While m.Success
          Console.WriteLine("Match2: " & m.ToString)
          NIFTEMPORAL = m.ToString
          NIFTEMPORAL = NIFTEMPORAL.Replace(" ", "")
          NIFTEMPORAL = NIFTEMPORAL.Replace(" ", "")
          NIFTEMPORAL = NIFTEMPORAL.Replace(vbTab, "")
          If NIFTEMPORAL.Length > 9 Then
            NIFTEMPORAL = NIFTEMPORAL.Replace(".", "")
            NIFTEMPORAL = NIFTEMPORAL.Replace("-", "")
            NIFTEMPORAL = NIFTEMPORAL.Replace("\", "")
            NIFTEMPORAL = NIFTEMPORAL.Replace("/", "")
            ' Only exactly ten characters are trimmed here; longer results are added unchanged.
            If NIFTEMPORAL.Length = 10 Then
              NIFTEMPORAL = Right(NIFTEMPORAL, 9)
            End If
          End If
          moResultado.Add(NIFTEMPORAL)
          m = m.NextMatch()
        End While
      Else
        'CIF #3 Exp Reg:[^0-9]\d{2}\.?\d{3}\.?\d{3}[-| |\\|\/]?[A-Z](?![A-Z])
        'CIF #4 precedido de €, Exp Reg: [^0-9]\d{2}\.?\d{3}\.?\d{3}[-| |\\|\/]?[A-Z](?![A-Z])
        g = "[^0-9]\d{2}\.?\d{3}\.?\d{3}[-| |\\|\/]?[A-Z](?![A-Z])"
        r = Nothing
        ' Pattern 3 is eight digits and a trailing letter; " 12.345.678-Z" loses its spaces, dots
        ' and hyphen to give "12345678Z".
        r = New Regex(g)
        m = r.Match(strtext)
        If m.Length > 0 Then
          While m.Success
            Console.WriteLine("Match3: " & m.ToString)
            NIFTEMPORAL = m.ToString
            NIFTEMPORAL = NIFTEMPORAL.Replace(" ", "")
            NIFTEMPORAL = NIFTEMPORAL.Replace(" ", "")
            NIFTEMPORAL = NIFTEMPORAL.Replace(vbTab, "")
            If NIFTEMPORAL.Length > 9 Then
              NIFTEMPORAL = NIFTEMPORAL.Replace(".", "")
              NIFTEMPORAL = NIFTEMPORAL.Replace("-", "")
              NIFTEMPORAL = NIFTEMPORAL.Replace("\", "")
              NIFTEMPORAL = NIFTEMPORAL.Replace("/", "")
              If NIFTEMPORAL.Length > 9 Then
                ' ASCII 48 to 57 are the digits: a result starting with a digit keeps its first
                ' nine characters, otherwise the leading extra character is dropped by keeping the
                ' last nine.
                If Asc(Left(NIFTEMPORAL, 1)) >= 48 And Asc(Left(NIFTEMPORAL, 1)) <= 57 Then
                  NIFTEMPORAL = Left(NIFTEMPORAL, 9)
                Else
                  NIFTEMPORAL = Right(NIFTEMPORAL, 9)
                End If

              End If
            End If
            moResultado.Add(NIFTEMPORAL)
            m = m.NextMatch()
          End While
        Else
          'CIF #4 Exp Reg:[^0-9]8[-| |\\|\/|.]?(\d{2}\.?\d{3}\.?\d{3}|\d{2}\.?\d{2}\.?\d{2}\.?\d{2})(?!\d) 
          g = "[^0-9]8[-| |\\|\/|.]?(\d{2}\.?\d{3}\.?\d{3}|\d{2}\.?\d{2}\.?\d{2}\.?\d{2})(?!\d)"
          ' Pattern 4 needs a non-digit, then "8", then eight digits; " 8-12.345.678" yields
          ' "812345678".
          r = New Regex(g)
          m = r.Match(strtext)
          If m.Length > 0 Then
            While m.Success
              Console.WriteLine("Match4: " & m.ToString)
              NIFTEMPORAL = m.ToString
              NIFTEMPORAL = NIFTEMPORAL.Replace(" ", "")
              NIFTEMPORAL = NIFTEMPORAL.Replace(" ", "")
              NIFTEMPORAL = NIFTEMPORAL.Replace(vbTab, "")
              If NIFTEMPORAL.Length > 9 Then
                NIFTEMPORAL = NIFTEMPORAL.Replace(".", "")
                NIFTEMPORAL = NIFTEMPORAL.Replace("-", "")
                NIFTEMPORAL = NIFTEMPORAL.Replace("\", "")
                NIFTEMPORAL = NIFTEMPORAL.Replace("/", "")
                If NIFTEMPORAL.Length = 10 Then
                  NIFTEMPORAL = Right(NIFTEMPORAL, 9)
                End If
              End If
              moResultado.Add(NIFTEMPORAL)
              m = m.NextMatch()
            End While
          End If
        End If
      End If
    End If
' Normal completion and the error path both end here, so the return value is always the collection
' built so far.
L0:
    'En caso de error seguimos
    On Error Resume Next
    'Establecemos valores de retorno
    ProcesarCIFExpR = moResultado
    Exit Function
L1: Resume L0
    Resume
  End Function
  ''' <summary>
  ''' Funcion para encontrar números de telefonos con formato movil Exp Reg:(\+3[1-4]\d{9}(?![0-9])|[^0-9]3[1-4]\d{9}(?![0-9]))
  ''' </summary>
  ''' <param name="strtext">TEXTO a buscar</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function ProcesarTelefonoExpR(strtext As String) As ColCadenasDiccionario
    ' Errors resume at L0 and return the partial collection.
    On Error GoTo L1
    Dim moResultado As New ColCadenasDiccionario

    ' Separators become "*" so that after all spaces are removed below, neighbouring numbers are
    ' not merged into one long digit run.
    strtext = Replace(strtext, vbTab, "*")
    strtext = Replace(strtext, "?", "*")
    strtext = Replace(strtext, ":", "*")
    strtext = Replace(strtext, "(", "")
    strtext = Replace(strtext, ")", "")
    strtext = Replace(strtext, " . ", "*")
    strtext = Replace(strtext, ".", "")
    strtext = Replace(strtext, " - ", "*")
    strtext = Replace(strtext, "  ", "*")
    ' This runs after double spaces became "*", so only single spaces inside a number are closed
    ' up: "600 123 456" becomes "600123456".
    strtext = Replace(strtext, " ", "")
    ' These characters are mapped to digits before matching, so text containing them can still
    ' yield a number.
    strtext = Replace(strtext, "§", "9")
    strtext = Replace(strtext, "ó", "0")
    strtext = Replace(strtext, "]", "3")
    strtext = Replace(strtext, "?", "2")
    strtext = Replace(strtext, "¿", "2")
    '
    strtext = " " & strtext & " "
    '

    Dim g As String
    Dim m As Match
    Dim NIFTEMPORAL As String

    'Telefono Movil de 9 cifras
    g = "[^0-9//][6|8|9]\d{8}(?!\d)"

    ' "Tel: 600 123 456" becomes " Tel*600123456 " and matches "*600123456"; Mid then drops the
    ' leading character to give "600123456".
    Dim r As Regex = New Regex(g, RegexOptions.IgnoreCase)
    m = r.Match(strtext)
    If m.Length > 0 Then
      While m.Success
        Console.WriteLine("MatchTel1: " & m.ToString)
        NIFTEMPORAL = m.ToString
        moResultado.Add(Mid(NIFTEMPORAL, 2, 9))
        m = m.NextMatch()
      End While
    Else
      'Telefono con prefijo internacional
      g = "(\+3[1|4|6]\d{9}(?![0-9])|[^0-9]3[1|4|6]\d{9}(?![0-9]))"
      ' Right keeps eleven characters, dropping the "+" or the preceding non-digit: "+34600123456"
      ' gives "34600123456".
      r = New Regex(g, RegexOptions.IgnoreCase)
      m = r.Match(strtext)
      If m.Length > 0 Then
        While m.Success
          Console.WriteLine("MatchTel2: " & m.ToString)
          NIFTEMPORAL = Right(m.ToString, 11)
          moResultado.Add(NIFTEMPORAL)
          m = m.NextMatch()
        End While
      Else
        ' The hyphenated patterns are tried only when the text contains a "-".
        If InStr(1, strtext, "-") > 0 Then
          'Telefono con guiones, formato 2-2-2-2
          g = "[^0-9//][6|8|9]+?(\d{2}\-?\d{2}\-?\d{2}\-?\d{2}|\d{2}\-?\d{6})(?!\d)"
          ' " 612-34-56-78" matches; removing hyphens and keeping the last nine characters gives
          ' "612345678".
          r = New Regex(g, RegexOptions.IgnoreCase)
          m = r.Match(strtext)
          If m.Length > 0 Then
            While m.Success
              Console.WriteLine("MatchTel3: " & m.ToString)
              NIFTEMPORAL = Replace(m.ToString, "-", "")
              moResultado.Add(Right(NIFTEMPORAL, 9))
              m = m.NextMatch()
            End While
          Else
            'Telefono con guiones, formato 1-3-2-2
            g = "[^0-9//][6|8|9]+?(\d{1}\-?\d{3}\-?\d{2}\-?\d{2}|\d{1}\-?\d{3}\-?\d{4}|\d{1}\-?\d{7})(?!\d)"
            ' Same handling for the 1-3-2-2, 1-3-4 and 1-7 groupings, such as "6-123-45-67".
            r = New Regex(g, RegexOptions.IgnoreCase)
            m = r.Match(strtext)
            If m.Length > 0 Then
              While m.Success
                Console.WriteLine("MatchTel4: " & m.ToString)
                NIFTEMPORAL = Replace(m.ToString, "-", "")
                moResultado.Add(Right(NIFTEMPORAL, 9))
                m = m.NextMatch()
              End While
            End If
          End If
        End If
      End If
    End If
L0:
    ProcesarTelefonoExpR = moResultado
    ' r is cleared only on this shared exit path, after the result is assigned.
    r = Nothing
    Exit Function
L1: Resume L0
    Resume
  End Function
  '
  'Función para encontrar EMAILS
  Public Function ProcesarEMAILExpR(strtext As String) As ColCadenasDiccionario
    ' Errors resume at L0 and return the partial collection.
    On Error GoTo L1
    Const EXP_REG_MAIL = "[_a-zA-Z0-9-]+(\.[_a-zA-Z0-9-]+)*@[_a-zA-Z0-9-]+(\.[_a-zA-Z0-9-]+)*.*(?=(\s))"
    Const EXP_REG_MAIL_NUEVA = "([\w\d\-\.]+)@{1}(([\w\d\-]{1,67})|([\w\d\-]+\.[\w\d\-]{1,67}))\.(([a-zA-Z\d]{2,4})(\.[a-zA-Z\d]{2})?)"
    Dim moResultado As New ColCadenasDiccionario

    'Corregir error dominios incorrectos con 2 ..

    strtext = Replace(strtext, "..", ".")

    Dim expReg As String
    Dim m As Match
    Dim NIFTEMPORAL As String
    Dim r As Regex

    ' The appended space guarantees whitespace for the (?=(\s)) lookahead in EXP_REG_MAIL.
    strtext = strtext & " "

    'Buscamos EMAIL con formato hola@ dominio.com
    expReg = "([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(( [a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)"

    ' Pattern 1 requires a space right after "@". Trim removes only outer spaces, so "hola@
    ' dominio.com" is stored with its inner space.
    r = New Regex(expReg, RegexOptions.IgnoreCase)
    m = r.Match(strtext)
    If m.Length > 0 Then
      While m.Success
        Console.WriteLine("MatchMail1: " & m.ToString)
        NIFTEMPORAL = m.ToString
        moResultado.Add(Trim(NIFTEMPORAL))
        m = m.NextMatch()
      End While
    Else
      'Buscamos EMAIL con formato hola@dominio.com
      expReg = "([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)"
      r = New Regex(expReg, RegexOptions.IgnoreCase)
      m = r.Match(strtext)
      If m.Length > 0 Then
        While m.Success
          Console.WriteLine("MatchMail2: " & m.ToString)
          NIFTEMPORAL = m.ToString
          moResultado.Add(Trim(NIFTEMPORAL))
          m = m.NextMatch()
        End While
      Else
        'Buscamos EMAIL con formato hola@dominio.xx.
        expReg = EXP_REG_MAIL
        ' Because of the greedy ".*", a match runs on to the last whitespace on its line before
        ' any newline, so it can include text after the address.
        r = New Regex(expReg, RegexOptions.IgnoreCase)
        m = r.Match(strtext)
        If m.Length > 0 Then
          While m.Success
            Console.WriteLine("MatchMail3: " & m.ToString)
            NIFTEMPORAL = m.ToString
            moResultado.Add(Trim(NIFTEMPORAL))
            m = m.NextMatch()
          End While
        Else
          expReg = EXP_REG_MAIL_NUEVA
          ' EXP_REG_MAIL_NUEVA is tried only when the three earlier patterns found nothing.
          r = New Regex(expReg, RegexOptions.IgnoreCase)
          m = r.Match(strtext)
          If m.Length > 0 Then
            While m.Success
              Console.WriteLine("MatchMail4: " & m.ToString)
              NIFTEMPORAL = m.ToString
              moResultado.Add(Trim(NIFTEMPORAL))
              m = m.NextMatch()
            End While
          End If

        End If
      End If
    End If
L0:
    On Error Resume Next
    ProcesarEMAILExpR = moResultado
    Exit Function
L1: Resume L0
    Resume

  End Function
  '
  'Función para encontrar WEB
  Public Function ProcesarWEBExpR(strtext As String) As ColCadenasDiccionario
    ' Unlike the other functions, an error jumps straight to End Function without setting the
    ' result, so the caller receives Nothing.
    On Error GoTo L0

    Dim expReg As String
    Dim r As Regex
    Dim m As Match
    Dim NIFTEMPORAL As String
    Dim moResultado As New ColCadenasDiccionario

    Const EXP_REG_WEB_NUEVA = "((www|w.+?w|ww.+?)\.[a-zA-Z0-9_\-\.]+)((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)"
    Const EXP_REG_WEB4 = "(www|w.+?w|ww.+?|w)\.{1}.*"
    Const EXP_REG_ULTIMA = "(ht|f)tp(s?)\:\/\/[0-9a-zA-Z]([-.\w]*[0-9a-zA-Z])*(:[0-9]*)*(\/?)( [a-zA-Z0-9\-\.\?\,\'\/\\\+&amp;%\$#_]*)?\s"


    '1 Reemplazamos buscamos www#
    strtext = Replace(strtext, " ", ".")
    strtext = Replace(strtext, "..", ".")

    'Primera EXP REGULAR parecida al mail aunque ojo con ww.  y » que se han detectado
    expReg = EXP_REG_WEB_NUEVA
    r = New Regex(expReg, RegexOptions.IgnoreCase)
    m = r.Match(strtext)
    If m.Length > 0 Then
      While m.Success
        Console.WriteLine("MatchWEB1: " & m.ToString)
        NIFTEMPORAL = m.ToString
        moResultado.Add(Trim(NIFTEMPORAL))
        m = m.NextMatch()
      End While
    Else
      'Segunda EXP REGULAR
      expReg = EXP_REG_WEB4
      ' The trailing ".*" takes the rest of the line from the first "w" prefix that is followed by
      ' a dot.
      r = New Regex(expReg, RegexOptions.IgnoreCase)
      m = r.Match(strtext)
      If m.Length > 0 Then
        While m.Success
          NIFTEMPORAL = m.ToString
          moResultado.Add(Trim(NIFTEMPORAL))
          m = m.NextMatch()
        End While
      Else
        'Última exp regular
        expReg = EXP_REG_ULTIMA
        ' URLs with an http, https, ftp or ftps scheme are tried last; the match must end in a
        ' whitespace character.
        r = New Regex(expReg, RegexOptions.IgnoreCase)
        m = r.Match(strtext)
        If m.Length > 0 Then
          While m.Success
            NIFTEMPORAL = m.ToString
            moResultado.Add(Trim(NIFTEMPORAL))
            m = m.NextMatch()
          End While
        End If
      End If
    End If
    On Error Resume Next
    ProcesarWEBExpR = moResultado
    Exit Function
L0:
  End Function
End Module
