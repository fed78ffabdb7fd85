Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Interprets the recognised lines of a page, one line per call: invoice-number candidates
''' (NumeroInterpretado, which skips words holding the supplier's or the account's NIF or postal
''' code), amounts (TotalInterpretado: those of lines with "total" go to Numeros, the rest to
''' OtrosNumeros) and dates (per formatoFecha, or any day-month-year date when it is empty).
''' Candidates accumulate over the calls; positions are line numbers in Lineas.
''' </summary>
Public Class DatosInterpretados
    Private ReadOnly m_numero As New NumeroInterpretado()
    Private ReadOnly m_total As New TotalInterpretado()

    Property Lineas As String()
    Property Pagina As Integer
    Property formatoFecha As String = ""
    Property CIFProveedor As String = ""
    Property CIFCuentaExplotacion As String = ""
    Property CodPostalProveedor As String = ""
    Property CodPostalCuentaExplotacion As String = ""
    Property OtraFecha As String = ""
    ''' <summary>Dates as the current culture's short date, so DateTime.Parse reads them back.</summary>
    Property OtrasFechas As New ArrayList()
    ''' <summary>0 for a date on a line with the "fecha" label, 1 for any other.</summary>
    Property PesoOtrasFechas As New ArrayList()
    Property PosicionOtrasFechas As New ArrayList()

    Property formatoNumero As String
        Get
            Return m_numero.formatoNumero
        End Get
        Set(ByVal Value As String)
            m_numero.formatoNumero = Value
        End Set
    End Property

    Property OtraFactura As String
        Get
            Return m_numero.OtraFactura
        End Get
        Set(ByVal Value As String)
            m_numero.OtraFactura = Value
        End Set
    End Property

    Property OtrasFacturas As ArrayList
        Get
            Return m_numero.OtrasFacturas
        End Get
        Set(ByVal Value As ArrayList)
            m_numero.OtrasFacturas = Value
        End Set
    End Property

    Property PesoOtrasFacturas As ArrayList
        Get
            Return m_numero.PesoOtrasFacturas
        End Get
        Set(ByVal Value As ArrayList)
            m_numero.PesoOtrasFacturas = Value
        End Set
    End Property

    Property PosicionOtrasFacturas As ArrayList
        Get
            Return m_numero.PosicionOtrasFacturas
        End Get
        Set(ByVal Value As ArrayList)
            m_numero.PosicionOtrasFacturas = Value
        End Set
    End Property

    Property Numeros As ArrayList
        Get
            Return m_total.Numeros
        End Get
        Set(ByVal Value As ArrayList)
            m_total.Numeros = Value
        End Set
    End Property

    Property OtrosNumeros As ArrayList
        Get
            Return m_total.OtrosNumeros
        End Get
        Set(ByVal Value As ArrayList)
            m_total.OtrosNumeros = Value
        End Set
    End Property

    ''' <summary>
    ''' Interprets Lineas(linea) of page pagina; the next line is looked at for a number in the
    ''' same column as its label. Blank lines and indexes outside Lineas are skipped.
    ''' </summary>
    Public Sub InterpretarLinea(ByVal linea As Integer, ByVal pagina As Integer)
        If Lineas Is Nothing OrElse linea < 0 OrElse linea > Lineas.GetUpperBound(0) OrElse String.IsNullOrEmpty(Lineas(linea)) Then Exit Sub
        Dim texto As String = Lineas(linea).Trim()
        If texto = "" Then Exit Sub
        Dim siguienteLinea As String = If(linea < Lineas.GetUpperBound(0), Lineas(linea + 1), "")
        m_numero.BuscarEnTabla(Lineas, linea, siguienteLinea, linea, CIFProveedor, CIFCuentaExplotacion, CodPostalProveedor, CodPostalCuentaExplotacion)
        ' The amount reader gets the words that hold a digit, so its repairs of split numbers
        ' ("1 234 56€" is 1.234,56) see the amount without its label.
        m_total.obtenerNumero(String.Join(" ", texto.Split(" "c).Where(Function(p) p.Any(AddressOf Char.IsDigit))), texto.ToLower().Contains("total"))
        buscarFechas(texto, linea)
    End Sub

    Private Sub buscarFechas(ByVal texto As String, ByVal linea As Integer)
        Dim peso As Integer = If(texto.ToLower().Contains("fecha"), 0, 1)
        For Each palabra As String In texto.Split(" "c)
            palabra = palabra.Trim(":"c, ","c, ";"c, "."c)
            Dim fecha As Date
            Dim leida As Boolean
            If String.IsNullOrEmpty(formatoFecha) Then
                leida = Regex.IsMatch(palabra, "^\d{1,2}[/\-.]\d{1,2}[/\-.](\d{4}|\d{2})$") AndAlso Date.TryParse(palabra.Replace("-"c, "/"c).Replace("."c, "/"c), fecha)
            Else
                comprobarSignos(formatoFecha, palabra, "/", "I")
                comprobarSignos(formatoFecha, palabra, "/", "1")
                comprobarSignos(formatoFecha, palabra, "/", "!")
                comprobarSignos(formatoFecha, palabra, "-", "—")
                leida = Date.TryParseExact(palabra, formatoFecha, CultureInfo.CurrentCulture, DateTimeStyles.None, fecha)
            End If
            If leida Then
                OtrasFechas.Add(fecha.ToShortDateString())
                PesoOtrasFechas.Add(peso)
                PosicionOtrasFechas.Add(linea)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Puts the sign back where the format has it and the word holds the character it is
    ''' misread as: with format "dd/MM/yyyy", "15I03I2024" becomes "15/03/2024".
    ''' </summary>
    Public Shared Sub comprobarSignos(ByVal formato As String, ByRef palabra As String, ByVal signo As String, ByVal signoError As String)
        If String.IsNullOrEmpty(formato) OrElse String.IsNullOrEmpty(palabra) Then Exit Sub
        For indice As Integer = 0 To Math.Min(formato.Length, palabra.Length) - 1
            If formato(indice) = signo AndAlso palabra(indice) = signoError Then
                palabra = palabra.Remove(indice, 1).Insert(indice, signo)
            End If
        Next
    End Sub
End Class
