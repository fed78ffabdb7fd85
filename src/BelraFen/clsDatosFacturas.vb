Imports DigiFactIn.DatosAInterpretar
Imports System.Text
Imports System.Math
Imports System.Convert
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices

<ComClass(clsDatosFacturas.ClassId, clsDatosFacturas.InterfaceId, clsDatosFacturas.EventsId)>
Partial Public Class clsDatosFacturas
    ' He creado otro CLS con el bloque de funciones de InterpretarDatos del clsDigiFactIn para no impactar en el proyecto de DigiFactIn
    Public Const ClassId As String = "192ecd54-83ca-4d87-afff-4ba8b9302590"
    ''' <summary>
    ''' InterfaceId and EventsId, with ClassId above, are the fixed identifiers the ComClass
    ''' attribute gives to the class, its default interface and its events interface. COM clients
    ''' find the class by them, so changing one breaks existing registrations.
    ''' </summary>
    Public Const InterfaceId As String = "c239e9ae-72e7-4d0b-b89a-bd3ae73b3383"
    Public Const EventsId As String = "6baf0dd1-86a7-4dd0-beed-e04120baee20"
    ''' <summary>
    ''' Per-bucket results written by ProcesarMonedas: base, rate, VAT amount and total for the
    ''' general rate, then the same four for reduced and super-reduced. A value of 0, which is what
    ''' Nothing means for a Double, is read as an empty bucket. So the first match for a rate is
    ''' stored without a check, and later ones must pass a check against the collected amounts.
    ''' </summary>
    Private m_resdbBaseGeneral As Double
    Private m_resdbTipoIVAGeneral As Double
    Private m_resdbImpIVAGeneral As Double
    Private m_resdbTotalGeneral As Double
    Private m_resdbBaseReducido As Double
    Private m_resdbTipoIVAReducido As Double
    Private m_resdbImpIVAReducido As Double
    Private m_resdbTotalReducido As Double
    Private m_resdbBaseSuperReducido As Double
    Private m_resdbTipoIVASuperReducido As Double
    Private m_resdbImpIVASuperReducido As Double
    Private m_resdbTotalSuperReducido As Double
    ''' <summary>
    ''' Invoice total. ProcesarMonedas sets it to the sum of bucket totals, or to bases plus VAT
    ''' minus retention when a retention rate is set, or to _DatosInter.TotalMasAlto when no amounts
    ''' could be paired. A reset to 0 during post-processing sends it down that same fallback.
    ''' </summary>
    Private m_resdbTotalFactura As Double

    ''' <summary>
    ''' Default VAT rates in whole percent (21, 10, 4). ProcesarLineaTXT takes a bare number equal
    ''' to one of them as a percentage. ProcesarMonedas uses them both as candidate rates and as the
    ''' Select Case labels that choose which bucket a match fills, so a rate equal to none of the
    ''' three fills nothing. Setting any one to 0 makes ProcesarMonedas use only the positive
    ''' constants and ignore the detected percentages.
    ''' </summary>
    Private m_cteTipoIVAGeneral As Short = 21
    Private m_cteTipoIVAReducido As Short = 10
    Private m_cteTipoIVASuperReducido As Short = 4

    ''' <summary>
    ''' Document-level interpreter. It receives the array of all non-blank trimmed lines after the
    ''' per-line pass. ProcesarMonedas reads its TotalMasAlto and useDatosInterpretados.OtrosNumeros
    ''' to check or replace the computed invoice total. The field is public, so callers can reach it
    ''' directly.
    ''' </summary>
    Public _DatosInter As New obmezaUseDatosInterpretados
    ''' <summary>
    ''' When True, ProcesarMonedas looks for an exempt base in two places. It does so per match only
    ''' if exactly one percentage was detected in the text. It does so once more over the summed
    ''' buckets after the matching loop when more than one candidate rate was used.
    ''' </summary>
    Private _FacturaConBaseExenta As Boolean = False
    Private _resdbBaseExenta As Double
    ''' <summary>
    ''' Withholding rate in percent, 19 by default. CalcularRetencion applies it per match only when
    ''' a single candidate rate is in play, and CalcularRetencionMultiplesBases applies it to the
    ''' summed bases. One matching rule in ProcesarMonedas runs only when this rate is 0. For
    ''' example, a base of 100.00 gives 19.00 withheld.
    ''' </summary>
    Private _cteTipoRetencion As Single = 19
    ''' <summary>
    ''' Withheld amount written by ProcesarMonedas. The general bucket's pair writes it, and so does
    ''' the summed-bases calculation when several candidate rates were used and a retention rate is
    ''' set.
    ''' </summary>
    Private _resdbImporteRetencion As Double
    '--------------------------------------------------------------
    Public Property colTelefonos() As ColCadenasDiccionario
        Get
            Return m_colTelefonos
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            ' The processing and initialising methods call Add and Clear on the object held in
            ' each of these fields. A dictionary set to Nothing through a setter therefore makes
            ' every call that uses it fail.
            m_colTelefonos = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colTelefonosCIF() As ColCadenasDiccionario
        Get
            Return m_colTelefonosCIF
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colTelefonosCIF = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colEmail() As ColCadenasDiccionario
        Get
            Return m_colEmail
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colEmail = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colWEB() As ColCadenasDiccionario
        Get
            Return m_colWEB
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colWEB = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colCodigosPostales() As ColCadenasDiccionario
        Get
            Return m_colCodigosPostales
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colCodigosPostales = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colProvincias() As ColCadenasDiccionario
        Get
            Return m_colProvincias
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colProvincias = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colDirecciones() As ColCadenasDiccionario
        Get
            Return m_colDirecciones
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colDirecciones = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colCIF() As ColCadenasDiccionario
        Get
            Return m_colCIF
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colCIF = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colFechas() As ColCadenasDiccionario
        Get
            Return m_colFechas
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colFechas = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colNumeros() As ColCadenasDiccionario
        Get
            Return m_colNumeros
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colNumeros = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colNombresProveed() As ColCadenasDiccionario
        Get
            Return m_colNombresProveed
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colNombresProveed = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colPalabras() As ColCadenasDiccionario
        Get
            Return m_colPalabras
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colPalabras = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colFrases() As ColCadenasDiccionario
        Get
            Return m_colFrases
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colFrases = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colFrasesDescriptivas() As ColCadenasDiccionario
        Get
            Return m_colFrasesDescriptivas
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colFrasesDescriptivas = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colCCC() As ColCadenasDiccionario
        Get
            Return m_colCCC
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colCCC = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colMunicipios() As ColCadenasDiccionario
        Get
            Return m_colMunicipios
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colMunicipios = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colMonedas() As ColCadenasDiccionario
        Get
            Return m_colMonedas
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colMonedas = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colmonedasnegativas() As ColCadenasDiccionario
        Get
            Return m_colmonedasnegativas
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colmonedasnegativas = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property colPorcentajes() As ColCadenasDiccionario
        Get
            Return m_colPorcentajes
        End Get
        Set(ByVal value As ColCadenasDiccionario)
            m_colPorcentajes = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property resdbBaseGeneral() As Double
        Get
            Return m_resdbBaseGeneral
        End Get
        Set(ByVal value As Double)
            m_resdbBaseGeneral = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property resdbTipoIVAGeneral() As Double
        Get
            Return m_resdbTipoIVAGeneral
        End Get
        Set(ByVal value As Double)
            m_resdbTipoIVAGeneral = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property resdbImpIVAGeneral() As Double
        Get
            Return m_resdbImpIVAGeneral
        End Get
        Set(ByVal value As Double)
            m_resdbImpIVAGeneral = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property resdbTotalGeneral() As Double
        Get
            Return m_resdbTotalGeneral
        End Get
        Set(ByVal value As Double)
            m_resdbTotalGeneral = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property resdbBaseReducido() As Double
        Get
            Return m_resdbBaseReducido
        End Get
        Set(ByVal value As Double)
            m_resdbBaseReducido = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property resdbTipoIVAReducido() As Double
        Get
            Return m_resdbTipoIVAReducido
        End Get
        Set(ByVal value As Double)
            m_resdbTipoIVAReducido = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property resdbImpIVAReducido() As Double
        Get
            Return m_resdbImpIVAReducido
        End Get
        Set(ByVal value As Double)
            m_resdbImpIVAReducido = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property resdbTotalReducido() As Double
        Get
            Return m_resdbTotalReducido
        End Get
        Set(ByVal value As Double)
            m_resdbTotalReducido = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property resdbBaseSuperReducido() As Double
        Get
            Return m_resdbBaseSuperReducido
        End Get
        Set(ByVal value As Double)
            m_resdbBaseSuperReducido = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property resdbTipoIVASuperReducido() As Double
        Get
            Return m_resdbTipoIVASuperReducido
        End Get
        Set(ByVal value As Double)
            m_resdbTipoIVASuperReducido = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property resdbImpIVASuperReducido() As Double
        Get
            Return m_resdbImpIVASuperReducido
        End Get
        Set(ByVal value As Double)
            m_resdbImpIVASuperReducido = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property resdbTotalSuperReducido() As Double
        Get
            Return m_resdbTotalSuperReducido
        End Get
        Set(ByVal value As Double)
            m_resdbTotalSuperReducido = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property resdbTotalFactura() As Double
        Get
            Return m_resdbTotalFactura
        End Get
        Set(ByVal value As Double)
            m_resdbTotalFactura = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property cteTipoIVAGeneral() As Short
        Get
            Return m_cteTipoIVAGeneral
        End Get
        Set(ByVal value As Short)
            ' Changing the general rate affects which bare numbers ProcesarLineaTXT stores as
            ' percentages as well as which bucket a match lands in. Set it before the lines are
            ' processed, not only before ProcesarMonedas.
            Me.m_cteTipoIVAGeneral = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property cteTipoIVAReducido() As Short
        Get
            Return m_cteTipoIVAReducido
        End Get
        Set(ByVal value As Short)
            Me.m_cteTipoIVAReducido = value
        End Set
    End Property
    '--------------------------------------------------------------
    Public Property cteTipoIVASuperReducido() As Short
        Get
            Return m_cteTipoIVASuperReducido
        End Get
        Set(ByVal value As Short)
            ' A value of 0 here, as for the other two rates, makes ProcesarMonedas ignore the
            ' percentages found in the text and use only the positive constants.
            Me.m_cteTipoIVASuperReducido = value
        End Set
    End Property
    '--------------------------------------------------------------------------------------------'
    Public Property FacturaConBaseExenta As Boolean
        Get
            Return _FacturaConBaseExenta
        End Get
        Set(ByVal value As Boolean)
            _FacturaConBaseExenta = value
        End Set
    End Property
    '--------------------------------------------------------------------------------------------'
    Public Property resdbBaseExenta() As Double
        Get
            ' Besides the exempt-base searches, ProcesarMonedas also writes the whole highest
            ' total here when no rate constant is positive.
            Return _resdbBaseExenta
        End Get
        Set(ByVal value As Double)
            _resdbBaseExenta = value
        End Set
    End Property
    '--------------------------------------------------------------------------------------------'
    Public Property cteTipoRetencion() As Single
        Get
            Return _cteTipoRetencion
        End Get
        Set(ByVal value As Single)
            ' Setting 0 disables withholding everywhere. It also enables the base-from-total
            ' matching rule and the re-summing of bucket totals into the invoice total in
            ' ProcesarMonedas.
            _cteTipoRetencion = value
        End Set
    End Property
    '--------------------------------------------------------------------------------------------'
    Public Property resdbImporteRetencion() As Double
        Get
            Return _resdbImporteRetencion
        End Get
        Set(ByVal Value As Double)
            _resdbImporteRetencion = Value
        End Set
    End Property
    '--------------------------------------------------------------------------------------------'
    Public Sub IncializarDiccionariosProveedor()
        ' Clears the fourteen supplier and text dictionaries but leaves dates, numbers, amounts,
        ' negative amounts and percentages, which InicializarImportesCero clears. Between the two
        ' methods every dictionary property of the class is emptied. Processing only adds, so
        ' skipping either call mixes the previous invoice's data into the next.
        m_colCIF.Clear()
        m_colCCC.Clear()
        m_colCodigosPostales.Clear()
        m_colDirecciones.Clear()
        m_colEmail.Clear()
        m_colFrasesDescriptivas.Clear()
        m_colMunicipios.Clear()
        m_colNombresProveed.Clear()
        m_colProvincias.Clear()
        m_colTelefonos.Clear()
        m_colTelefonosCIF.Clear()
        m_colWEB.Clear()
        m_colFrases.Clear()
        m_colPalabras.Clear()
    End Sub
    '--------------------------------------------------------------------------------------------'
    Public Function ProcesarTxtDatosOCR(ByVal strArchivoTXT As String, Optional ByRef strMensajeError As String = "") As Integer
        ' Any runtime error jumps to L1, which resumes at L0. There the reader is closed again
        ' with errors ignored and the current lngrespuesta is returned. Whatever the lines
        ' processed so far added to the dictionaries stays.
        On Error GoTo L1
        Dim strcad As String
        ' -1 is returned when the file does not exist, with strMensajeError set for the caller.
        ' Otherwise the result is whatever the last ProcesarLineaTXT call returned, and it stays
        ' -1 when the file has no non-blank line.
        Dim lngrespuesta As Integer = -1
        If Not File.Exists(strArchivoTXT) Then
            strMensajeError = "No se ha encontrado el archivo del Documento resultado del OCR " & strArchivoTXT
            Return lngrespuesta
        End If
        ' Encoding.Default decodes the OCR text with the platform default encoding, so accented
        ' characters in names and addresses depend on the file having been written in that
        ' encoding.
        Dim SR As New StreamReader(strArchivoTXT, System.Text.Encoding.Default)
        ' ArrayFrases grows by one slot per non-blank line through ReDim Preserve, and
        ' ContadorLineasFrases holds its last index. If the file has no such line the array stays
        ' Nothing and is still passed to _DatosInter.
        Dim ArrayFrases() As String = Nothing
        Dim ContadorLineasFrases As Integer = -1
        Do Until SR.EndOfStream
            strcad = SR.ReadLine
            ' IsNullOrEmpty drops empty lines, and the trimmed-equals-empty test drops lines made
            ' only of spaces. Neither kind reaches the array, colFrases or the per-line parser.
            If Not String.IsNullOrEmpty(strcad) Then
                strcad = Trim(strcad)
                If Not strcad = "" Then
                    ContadorLineasFrases = ContadorLineasFrases + 1
                    ReDim Preserve ArrayFrases(ContadorLineasFrases)
                    ArrayFrases(ContadorLineasFrases) = strcad
                    ' colFrases stores the line with runs of spaces collapsed and non-printable
                    ' characters removed, while the array and ProcesarLineaTXT receive the merely
                    ' trimmed text.
                    Me.colFrases.Add(QUITARCARACTERESNOIMPRIMIBLES(QuitarDosoMasEspacios(strcad)))
                    ' Each line is classified on its own and in file order. The flags used inside
                    ' ProcesarLineaTXT are local to it, so nothing such as bIsDatoEmpresa carries
                    ' from one line to the next.
                    lngrespuesta = ProcesarLineaTXT(strcad)
                End If
            End If
        Loop
        SR.Close()
        SR.Dispose()
        ' The document-level pass runs only after every line has been parsed. When it reports
        ' failure, TotalMasAlto is forced to 0, and that is the value ProcesarMonedas then uses as
        ' its fallback total.
        If _DatosInter.ProcesarLineasArrayTxt(ArrayFrases) Then
            _DatosInter.ObtenerTotales()
        Else
            _DatosInter.TotalMasAlto = 0
        End If
        ' Duplicates are removed once, after all lines, because the parsers add freely; for
        ' example, an 8-starting number is added both raw and in its B-prefixed form. Dates,
        ' numbers, amounts, negative amounts, percentages, words, phrases and addresses are not
        ' deduplicated here. ProcesarMonedas deduplicates amounts itself, and percentages on the
        ' paths that use them.
        m_colTelefonosCIF.RemoveDuplicados()
        m_colTelefonos.RemoveDuplicados()
        Me.m_colCIF.RemoveDuplicados()
        Me.m_colCCC.RemoveDuplicados()
        Me.m_colWEB.RemoveDuplicados()
        Me.m_colEmail.RemoveDuplicados()
        m_colNombresProveed.RemoveDuplicados()
        m_colFrasesDescriptivas.RemoveDuplicados()
        m_colProvincias.RemoveDuplicados()
        m_colCodigosPostales.RemoveDuplicados()
        m_colMunicipios.RemoveDuplicados()
' Shared exit for both paths. After a normal finish, Close and Dispose run a second time and
' Resume Next absorbs any error. After an error they release the reader if it was opened.
L0:
        On Error Resume Next
        SR.Close()
        SR.Dispose()
        ProcesarTxtDatosOCR = lngrespuesta
        Exit Function
L1:
        Resume L0
        Resume
    End Function
    '--------------------------------------------------------------------------------------------'
    Public Function ProcesarResultadoDatosOCR(ByVal ResultOCR As String, Optional ByRef strMensajeError As String = "") As Integer
        Dim strcad As String
        Dim lngrespuesta As Integer
        ' Same flow as ProcesarTxtDatosOCR but on text already in memory. Any exception, including
        ' one from Split when ResultOCR is Nothing, is caught and turns the result into -1.
        ' Entries added before the failure stay in the dictionaries.
        Try
            lngrespuesta = -1
            Dim ArrayFrases() As String = Nothing
            ' The text is split on line feed only. Each piece is trimmed before use, and empty
            ' pieces from consecutive line feeds are skipped like blank lines.
            Dim ArrayResult() As String = ResultOCR.Split(vbLf)
            Dim ContadorLineasFrases As Integer = -1
            For I = 0 To ArrayResult.GetUpperBound(0)
                strcad = ArrayResult(I)
                If Not String.IsNullOrEmpty(strcad) Then
                    strcad = Trim(strcad)
                    If Not strcad = "" Then
                        ContadorLineasFrases = ContadorLineasFrases + 1
                        ReDim Preserve ArrayFrases(ContadorLineasFrases)
                        ArrayFrases(ContadorLineasFrases) = strcad
                        Me.colFrases.Add(QUITARCARACTERESNOIMPRIMIBLES(QuitarDosoMasEspacios(strcad)))
                        lngrespuesta = ProcesarLineaTXT(strcad)
                    End If
                End If
            Next
            If _DatosInter.ProcesarLineasArrayTxt(ArrayFrases) Then
                _DatosInter.ObtenerTotales()
            Else
                _DatosInter.TotalMasAlto = 0
            End If
            m_colTelefonosCIF.RemoveDuplicados()
            m_colTelefonos.RemoveDuplicados()
            Me.m_colCIF.RemoveDuplicados()
            Me.m_colCCC.RemoveDuplicados()
            Me.m_colWEB.RemoveDuplicados()
            Me.m_colEmail.RemoveDuplicados()
            m_colNombresProveed.RemoveDuplicados()
            m_colFrasesDescriptivas.RemoveDuplicados()
            m_colProvincias.RemoveDuplicados()
            m_colCodigosPostales.RemoveDuplicados()
            m_colMunicipios.RemoveDuplicados()
        Catch ex As Exception
            lngrespuesta = -1
        End Try
        ProcesarResultadoDatosOCR = lngrespuesta

    End Function
    '--------------------------------------------------------------------------------------------------------------------------------------------------------'
    Public Function ProcesarLineaTXT(ByVal strcad As String) As Long
        ' Classifies one line in stages. It first finds tax IDs and phones with regular
        ' expressions, then phone candidates from the token splitter, then runs a whole-line date
        ' test and the web and email expressions. A token-by-token pass follows, and finally a
        ' decision on where the whole line goes. Any runtime error jumps to L1 and returns at L0,
        ' leaving whatever this line already added in place.
        On Error GoTo L1
        Dim lngRespuesta As Long
        lngRespuesta = -1
        Dim varItem As Object
        Dim StrImpSinPuntos As String
        Dim StrImpSinLetras As String
        Dim strNumSinGuion As String
        Dim StrCadenaSinPuntos As String
        Dim StrNumero As String
        Dim ColItems As Collection
        Dim bCodigoPostal As Boolean = False
        Dim mIsNombreProveedor As Boolean = False
        ' bIsTelefono is set by most recognitions: phones, dates, account codes, emails, webs,
        ' IDs, supplier names, and some amounts and percentages. In the final step it stops the
        ' line from being saved as a descriptive phrase and, in one branch, as an address.
        Dim bIsTelefono As Boolean = False
        ' bIsDatoEmpresa marks the line as company data. Once it is set, later numbers on the line
        ' are not stored as amounts or percentages through the numeric paths. Phones found before
        ' the token pass set it for the whole line; a registry phrase sets it only for the tokens
        ' after it.
        Dim bIsDatoEmpresa As Boolean = False
        Dim mColeccionItemsTelefono As ColCadenasDiccionario
        Dim bIsInscritoRegistro As Boolean = False
        mColeccionItemsTelefono = Nothing
        strcad = strcad.Trim
        ' Each item from the tax-ID expression is sorted. An item starting with 8 could also be a
        ' phone, so it goes to colTelefonosCIF only if it checks as a B-type ID, and it is stored
        ' both raw and with B in place of the 8. For example, 812345678 is checked as letter B,
        ' digits 1234567 and control 8, and would be stored as 812345678 and B12345678.
        mColeccionItemsTelefono = ProcesarCIFExpR(strcad)
        For Each varItem In mColeccionItemsTelefono
            If Left(varItem, 1) = "8" Then
                If TestNifJuridica("B", Mid(varItem, 2, 7), Right(varItem, 1), "") Then
                    m_colTelefonosCIF.Add(varItem)
                    m_colTelefonosCIF.Add("B" & Right(varItem, 8))
                End If
            Else
                ' Items that start with a digit and end with a non-digit go to colCIF without a
                ' checksum test. All other items must pass TestNifJuridica, using their own first
                ' character as the letter.
                If IsNumeric(Left(varItem, 1)) And Not IsNumeric(Right(varItem, 1)) Then
                    m_colCIF.Add(varItem)
                Else
                    If TestNifJuridica(Left(varItem, 1), Mid(varItem, 2, 7), Right(varItem, 1), "") Then
                        m_colCIF.Add(varItem)
                    End If
                End If
            End If
        Next
        mColeccionItemsTelefono = Nothing
        mColeccionItemsTelefono = ProcesarTelefonoExpR(strcad)
        For Each varItem In mColeccionItemsTelefono
            ' Nine-digit regex phones starting with 99, 89 or 80 are skipped. One starting with 8
            ' is stored as an ID/phone pair when it checks as a B-type ID, and as a plain phone
            ' otherwise. Any other nine-digit item is a phone, and so is an eleven-digit item
            ' starting with 3. Each stored phone marks the line as company data.
            If Len(varItem) = 9 And Not Val(Left(varItem, 2)) = 99 And Not Val(Left(varItem, 2)) = 89 And Not Val(Left(varItem, 2)) = 80 Then
                If Val(Left(varItem, 1)) = 8 Then
                    If TestNifJuridica("B", Mid(varItem, 2, 7), Right(varItem, 1), "") Then
                        m_colTelefonosCIF.Add(varItem)
                        m_colTelefonosCIF.Add("B" & Right(varItem, 8))
                        bIsTelefono = True
                        bIsDatoEmpresa = True
                    Else
                        m_colTelefonos.Add(varItem)
                        bIsTelefono = True
                        bIsDatoEmpresa = True
                    End If
                Else

                    bIsTelefono = True
                    m_colTelefonos.Add(varItem)
                    bIsDatoEmpresa = True
                End If
            Else
                If Len(varItem) = 11 And Val(Left(varItem, 1)) = 3 Then
                    bIsTelefono = True
                    m_colTelefonos.Add(varItem)
                    bIsDatoEmpresa = True
                End If
            End If
        Next
        mColeccionItemsTelefono = Nothing
        ' Colons become spaces, so a label such as Tel:912345678 splits into a label token and a
        ' number token. Em dashes become hyphens, so the hyphen handling below applies to them.
        ' strcad keeps this form for the rest of the method.
        strcad = Trim(Replace(strcad, ":", " "))
        strcad = Replace(strcad, "—", "-")
        ColItems = ObtenerColeccionItem(strcad)
        ' The phone-word test only decides the second argument passed to
        ' ObtenerColeccionItemTelefono.
        If FraseContienePalabrasTelefono(strcad) Then
            mColeccionItemsTelefono = ObtenerColeccionItemTelefono(strcad, True)
        Else
            mColeccionItemsTelefono = ObtenerColeccionItemTelefono(strcad, False)
        End If
        Dim nPosItem As Integer = 1
        Dim intPrimerDigito As Integer
        For Each varItem In mColeccionItemsTelefono

            intPrimerDigito = Val(Left(varItem, 1))
            If Len(varItem) = 9 And Not Val(Left(varItem, 2)) = 99 And Not Val(Left(varItem, 2)) = 89 And Not Val(Left(varItem, 2)) = 80 Then
                If intPrimerDigito = 8 Then
                    If TestNifJuridica("B", Mid(varItem, 2, 7), Right(varItem, 1), "") Then
                        m_colTelefonosCIF.Add(varItem)
                        m_colTelefonosCIF.Add("B" & Right(varItem, 8))
                        bIsTelefono = True
                        bIsDatoEmpresa = True
                    Else
                        m_colTelefonos.Add(varItem)
                        bIsTelefono = True
                        bIsDatoEmpresa = True
                    End If
                Else
                    ' Unlike the regular-expression loop above, this loop keeps a nine-digit
                    ' candidate that does not start with 8 only when it starts with 6 or 9. For
                    ' example, 712345678 is dropped here but was kept as a phone there.
                    If intPrimerDigito = 6 Or intPrimerDigito = 9 Then
                        m_colTelefonos.Add(varItem)
                        bIsTelefono = True
                        bIsDatoEmpresa = True
                    End If
                End If
            Else
                If Len(varItem) = 11 And intPrimerDigito = 3 Then
                    bIsTelefono = True
                    m_colTelefonos.Add(varItem)
                    bIsDatoEmpresa = True
                End If
            End If
        Next
        mColeccionItemsTelefono = Nothing
        ' The whole line, after the colon and dash replacements, is stored as a date when
        ' EsFecha's result parses as a date. The individual tokens are tested again in the token
        ' pass.
        If Not IsNothing(strcad) Then
            If IsDate(EsFecha(strcad)) Then
                Me.m_colFechas.Add(strcad)
            End If
        End If
        ' The web and email expressions run only on lines that contain W (any case) or @. Their
        ' matches are stored as returned, and the token pass can add entries for the same line
        ' again; duplicates are removed after all lines.
        If InStr(1, UCase(strcad), "W") > 0 Then
            Dim strcadLimpia As String = QUITARCARACTERESNOIMPRIMIBLES(strcad)
            For Each varWEB As Object In ExpresionesRegularesNET.ProcesarWEBExpR(QUITARCARACTERESNOIMPRIMIBLES(strcadLimpia))
                m_colWEB.Add(varWEB)
            Next
        End If
        If InStr(1, strcad, "@") > 0 Then
            Dim strcadLimpia As String = QUITARCARACTERESNOIMPRIMIBLES(strcad)
            For Each varEmail As Object In ProcesarEMAILExpR(strcadLimpia)
                m_colEmail.Add(varEmail)
            Next
        End If

        ' nPosItem is the 1-based position of the current token in ColItems, a VB
        ' Collection. It is used to read the tokens before and after the current one, and it
        ' advances for every token, empty ones included.
        For Each varItem In ColItems
            ' Each token is cleaned of non-printable characters and trimmed before any test. All
            ' later tests use this cleaned form, while the email and web rules further down look
            ' at the raw token.
            StrNumero = Trim(QUITARCARACTERESNOIMPRIMIBLES(varItem))
            If Not StrNumero = "" Then

                ' A registry-inscription phrase marks the line as company data, so later tokens
                ' are not taken as amounts. It also makes the final step store the whole line as
                ' an address and as descriptive text.
                If EsFraseInscripcionRegistro(StrNumero) Then
                    bIsDatoEmpresa = True
                    bIsInscritoRegistro = True
                End If
                ' Three derived forms are built. strNumSinGuion drops hyphens, parentheses,
                ' percent signs and " & ". StrImpSinPuntos drops dots and commas from the original
                ' token. StrCadenaSinPuntos drops dots, commas and slashes from strNumSinGuion.
                ' For -1.234,56 they are 1.234,56, -123456 and 123456; for 91-123-45-67 they are
                ' 911234567, 91-123-45-67 and 911234567.
                strNumSinGuion = Replace(StrNumero, "-", "")
                strNumSinGuion = Replace(strNumSinGuion, "(", "")
                strNumSinGuion = Replace(strNumSinGuion, ")", "")
                strNumSinGuion = Replace(strNumSinGuion, "%", "")
                strNumSinGuion = Replace(strNumSinGuion, " & ", "")
                StrImpSinPuntos = Replace(StrNumero, ".", "")
                StrImpSinPuntos = Replace(StrImpSinPuntos, ",", "")
                StrCadenaSinPuntos = Replace(strNumSinGuion, ".", "")
                StrCadenaSinPuntos = Replace(StrCadenaSinPuntos, ",", "")
                StrCadenaSinPuntos = Replace(StrCadenaSinPuntos, "/", "")
                ' StrImpSinPuntos still holds hyphens, slashes and other signs, so the numeric
                ' branch below is taken only when EsNumeroOBMEZA accepts the token with just its
                ' dots and commas removed. Tokens it rejects go to the else branch, which tests
                ' the digit-only form StrCadenaSinPuntos.
                If Not StrCadenaSinPuntos = "" Then
                    'Es un numero postal
                    If EsNumeroOBMEZA(StrImpSinPuntos) Then
                        ' A numeric token whose CadenaToMoneda value equals one of the three rate
                        ' constants becomes a percentage unless the line is company data.
                        ' Otherwise it is money when it had a dot or comma (StrCadenaSinPuntos
                        ' differs from strNumSinGuion) and no slash; a leading hyphen also adds
                        ' the negated amount as text to colmonedasnegativas. Anything else, such
                        ' as 2023, goes to colNumeros, as does every such token on a company-data
                        ' line.
                        If IsNumeric(strNumSinGuion) OrElse IsNumeric(PuntoToComaComaToPunto(strNumSinGuion)) Then
                            Dim importe As Double = CadenaToMoneda(strNumSinGuion)
                            If (importe = m_cteTipoIVAGeneral Or importe = m_cteTipoIVAReducido Or importe = m_cteTipoIVASuperReducido) And bIsDatoEmpresa = False Then
                                m_colPorcentajes.Add(importe)
                            Else
                                If Not StrCadenaSinPuntos = strNumSinGuion And InStr(1, strNumSinGuion, "/") = 0 And bIsDatoEmpresa = False Then
                                    m_colMonedas.Add(importe)
                                    If Left(StrNumero, 1) = "-" Then
                                        m_colmonedasnegativas.Add("-" & importe)
                                    End If
                                Else
                                    m_colNumeros.Add(strNumSinGuion)
                                End If
                            End If
                        End If
                        ' This test is separate from the amount logic above, so one token can be
                        ' both an amount or number and a phone. A phone here is nine digits
                        ' starting with 6, 8 or 9 but not 80, 89 or 99, or eleven digits starting
                        ' with 31 to 34.
                        If (Len(StrCadenaSinPuntos) = 9 And Val(Left(StrCadenaSinPuntos, 1)) > 5 And Not Val(Left(StrCadenaSinPuntos, 1)) = 7 And Not Val(Left(StrCadenaSinPuntos, 2)) = 99 And Not Val(Left(StrCadenaSinPuntos, 2)) = 89 And Not Val(Left(StrCadenaSinPuntos, 2)) = 80) Or (Len(StrCadenaSinPuntos) = 11 And Val(Left(StrCadenaSinPuntos, 2)) > 30 And Val(Left(StrCadenaSinPuntos, 2)) < 35) Then
                            'Es un telefono
                            bIsTelefono = True
                            m_colTelefonos.Add(StrCadenaSinPuntos)
                        Else
                            ' Twenty digits after dropping separators is read as a bank account
                            ' code. Like the phone rule, it sets bIsTelefono, which keeps the line
                            ' from being saved as a descriptive phrase.
                            If Len(StrCadenaSinPuntos) = 20 Then
                                '' Es un CCC
                                bIsTelefono = True
                                colCCC.Add(StrCadenaSinPuntos)
                            Else
                                ' Postcode test: five digits between 1002 and 52099 by
                                ' string-to-number comparison, with no comma, not ending in .- and
                                ' no dot as the fourth character. So 28001 qualifies, while 123.45
                                ' is rejected as a decimal amount. A postcode also lets the final
                                ' step treat the line as an address.
                                If Len(StrCadenaSinPuntos) = 5 And StrCadenaSinPuntos > 1001 And StrCadenaSinPuntos < 52100 And InStr(1, strNumSinGuion, ",") = 0 And Not Right(StrNumero, 2) = ".-" And Not Mid(strNumSinGuion, 4, 1) = "." Then
                                    '' Es un codigo postal
                                    bCodigoPostal = True
                                    Me.colCodigosPostales.Add(StrCadenaSinPuntos)
                                    ' The municipality is read from the following tokens. The next
                                    ' token is taken if it is longer than three characters and
                                    ' neither a number nor a currency symbol. Otherwise, if a
                                    ' second token follows and qualifies, the two are joined when
                                    ' the first is not a number, and only the second is kept when
                                    ' it is. For example, tokens 28001, EL, ESCORIAL store EL
                                    ' ESCORIAL after CorregirNombresOCR. The position checks keep
                                    ' nPosItem + 1 and + 2 inside the collection.
                                    If ColItems.Count >= 2 And nPosItem < ColItems.Count Then
                                        If Len(ColItems(nPosItem + 1)) > 3 And Not EsNumeroObmeza(ColItems(nPosItem + 1)) And Not EsSimboloMonedaObmeza(ColItems(nPosItem + 1)) Then
                                            Me.colMunicipios.Add(CorregirNombresOCR(ColItems(nPosItem + 1)))
                                        Else
                                            If nPosItem < ColItems.Count - 1 Then

                                                If Len(ColItems(nPosItem + 2)) > 3 And Not EsNumeroObmeza(ColItems(nPosItem + 2)) And Not EsSimboloMonedaObmeza(ColItems(nPosItem + 2)) Then
                                                    If Not EsNumeroObmeza(ColItems(nPosItem + 1)) Then
                                                        Me.colMunicipios.Add(CorregirNombresOCR(ColItems(nPosItem + 1)) & " " & CorregirNombresOCR(ColItems(nPosItem + 2)))
                                                    Else
                                                        Me.colMunicipios.Add(CorregirNombresOCR(ColItems(nPosItem + 2)))
                                                    End If
                                                End If
                                            End If

                                        End If
                                    End If
                                Else
                                    ' A seven- or eight-digit token may be the number part of an
                                    ' ID whose letters were split off. The previous token must
                                    ' have 3 or 2 characters respectively; it is cleaned and
                                    ' corrected, and the joined value is kept only if
                                    ' ComprobarNumDoc accepts it and it is nine characters long.
                                    If Len(StrCadenaSinPuntos) = 8 Or Len(StrCadenaSinPuntos) = 7 Then
                                        If nPosItem > 1 Then
                                            Dim mNumeroCIF As String
                                            mNumeroCIF = ColItems(nPosItem - 1)
                                            If Len(ColItems(nPosItem - 1)) = 8 - Len(StrCadenaSinPuntos) + 2 Then
                                                mNumeroCIF = CorregirNumeroDI(Trim(QuitarSignosSeparacionNumeros(ColItems(nPosItem - 1))))
                                                If mNumeroCIF <> "" Then
                                                    mNumeroCIF = mNumeroCIF & StrCadenaSinPuntos
                                                    If ComprobarNumDoc(mNumeroCIF, "") And Len(mNumeroCIF) = 9 Then
                                                        bIsTelefono = True
                                                        colCIF.Add(mNumeroCIF)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Date cascade for numeric tokens, where the first hit wins. It tries
                        ' EsFecha first. Next comes IsDate on tokens over five characters that
                        ' contain a separator and end in two numeric characters. Then IsDate with
                        ' dots turned into slashes, and finally DateTime.TryParse. IsDate and
                        ' TryParse follow the current culture, so 12.03.2021 may only be accepted
                        ' at the third step, as 12/03/2021. The raw token is stored.
                        If EsFecha(StrNumero) <> "" Then
                            bIsTelefono = True
                            Me.colFechas.Add(StrNumero)
                        Else
                            If IsDate(StrNumero) And Len(StrNumero) > 5 And (InStr(1, StrNumero, "-", CompareMethod.Binary) > 0 Or InStr(1, StrNumero, "\", CompareMethod.Binary) > 0 Or InStr(1, StrNumero, "/", CompareMethod.Binary) > 0 Or InStr(1, StrNumero, ".", CompareMethod.Binary) > 0 Or InStr(1, StrNumero, ",", CompareMethod.Binary) > 0) And EsNumeroObmeza(Right(StrNumero, 2)) Then
                                bIsTelefono = True
                                Me.colFechas.Add(StrNumero)
                            Else
                                If IsDate(Replace(StrNumero, ".", "/")) And Len(StrNumero) > 5 And InStr(1, StrNumero, ".") > 0 Then
                                    bIsTelefono = True
                                    Me.colFechas.Add(StrNumero)
                                Else
                                    Dim fechaLeida As DateTime
                                    If DateTime.TryParse(StrNumero, fechaLeida) Then
                                        bIsTelefono = True
                                        Me.colFechas.Add(StrNumero)
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' Es un Numero NO Postal
                        If EsNumeroObmeza(StrCadenaSinPuntos) AndAlso ((Len(StrCadenaSinPuntos) = 9 AndAlso Val(Left(StrCadenaSinPuntos, 1)) > 5 AndAlso Not Val(Left(StrCadenaSinPuntos, 1)) = 7 AndAlso Not Val(Left(StrCadenaSinPuntos, 2)) = 99 AndAlso Not Val(Left(StrCadenaSinPuntos, 2)) = 80 AndAlso Not Val(Left(StrCadenaSinPuntos, 2)) = 89) OrElse (Len(StrCadenaSinPuntos) = 11 AndAlso Val(Left(StrCadenaSinPuntos, 2)) > 30 AndAlso Val(Left(StrCadenaSinPuntos, 2)) < 35)) Then
                            'Es un telefono
                            bIsTelefono = True
                            ' Tokens rejected by the numeric test reach the same phone rule
                            ' through their digit-only form. This is how hyphenated or bracketed
                            ' numbers such as 91-123-45-67 or (91)1234567 become 911234567.
                            m_colTelefonos.Add(StrCadenaSinPuntos)
                        Else
                            ' Same account-code rule on the digit-only form; for example,
                            ' 1234-5678-12-1234567890 gives twenty digits.
                            If EsNumeroObmeza(StrCadenaSinPuntos) And Len(StrCadenaSinPuntos) = 20 Then
                                bIsTelefono = True
                                colCCC.Add(StrCadenaSinPuntos)
                            Else
                                If EsNumeroObmeza(StrNumero) And Len(StrNumero) = 10 And Mid(StrNumero, 3, 1) = "1" And Mid(StrNumero, 6, 1) = "1" Then
                                    StrNumero = Left(StrNumero, 2) & "/" & Mid(StrNumero, 4, 2) & "/" & Right(StrNumero, 4)
                                    If (IsDate(StrNumero)) Then
                                        bIsTelefono = True
                                        Me.colFechas.Add(StrNumero)
                                    End If
                                Else
                                    ' A token with a separator that IsDate accepts is a date
                                    ' unless its digit-only form is nine characters long. For
                                    ' example, 12/03/2021 qualifies, since its last two
                                    ' characters, 21, are numeric.
                                    If (IsDate(StrNumero) And Len(StrNumero) > 5 And Not Len(StrCadenaSinPuntos) = 9 And (InStr(1, StrNumero, "-", CompareMethod.Binary) > 0 Or InStr(1, StrNumero, "\", CompareMethod.Binary) > 0 Or InStr(1, StrNumero, "/", CompareMethod.Binary) > 0 Or InStr(1, StrNumero, ",", CompareMethod.Binary) > 0 Or InStr(1, StrNumero, ".", CompareMethod.Binary) > 0)) And EsNumeroObmeza(Right(StrNumero, 2)) Then
                                        bIsTelefono = True
                                        Me.colFechas.Add(StrNumero)
                                    Else
                                        ' A token ending in % counts as a percentage only for 7,
                                        ' 16 or 4, which are fixed values rather than the rate
                                        ' constants, and only while the line has no company data.
                                        If Right(StrNumero, 1) = "%" And Len(StrNumero) > 1 And bIsDatoEmpresa = False Then
                                            StrNumero = Left(StrNumero, Len(StrNumero) - 1)
                                            If IsNumeric(StrNumero) Then
                                                Dim dImp As Double = CadenaToMoneda(StrNumero)
                                                If dImp = 7 Or dImp = 16 Or dImp = 4 Then
                                                    bIsTelefono = True
                                                    m_colPorcentajes.Add(dImp)
                                                End If
                                            End If
                                        Else
                                            ' A currency-symbol token makes the previous token an
                                            ' amount when that token is numeric without its dots
                                            ' and commas, IsNumeric accepts it, and the line is
                                            ' not company data.
                                            If EsSimboloMonedaObmeza(StrNumero) And nPosItem > 1 Then
                                                strNumSinGuion = Trim(QUITARCARACTERESNOIMPRIMIBLES(ColItems(nPosItem - 1)))
                                                If strNumSinGuion <> "" Then
                                                    StrImpSinPuntos = Replace(strNumSinGuion, ".", "")
                                                    StrImpSinPuntos = Replace(StrImpSinPuntos, ",", "")
                                                    If EsNumeroObmeza(StrImpSinPuntos) And IsNumeric(strNumSinGuion) And bIsDatoEmpresa = False Then
                                                        bIsTelefono = True
                                                        Me.colMonedas.Add(CadenaToMoneda(strNumSinGuion))
                                                        If Left(StrNumero, 1) = "-" Then
                                                            m_colmonedasnegativas.Add("-" & CadenaToMoneda(strNumSinGuion))
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' A lone % takes the previous token as the rate,
                                                ' again accepting only 7, 16 or 4.
                                                If StrNumero = "%" And nPosItem > 1 And bIsDatoEmpresa = False Then
                                                    strNumSinGuion = Trim(QUITARCARACTERESNOIMPRIMIBLES(ColItems(nPosItem - 1)))
                                                    StrImpSinPuntos = Replace(strNumSinGuion, ".", "")
                                                    StrImpSinPuntos = Replace(StrImpSinPuntos, ",", "")
                                                    If EsNumeroObmeza(StrImpSinPuntos) Then
                                                        Dim dImp As Double = CadenaToMoneda(strNumSinGuion)
                                                        If dImp = 7 Or dImp = 16 Or dImp = 4 Then
                                                            bIsTelefono = True
                                                            m_colPorcentajes.Add(dImp)
                                                        End If
                                                    End If
                                                Else

                                                    ' Every token that reaches this point is stored as a
                                                    ' word. It is then tried in turn as an email, a web
                                                    ' address, an amount with a trailing currency
                                                    ' symbol, a company-type marker, an ID, a plain
                                                    ' number and a street-type word.
                                                    Me.colPalabras.Add(StrNumero)
                                                    Dim StrCadSinPuntos As String = Replace(StrNumero, ".", "")
                                                    StrCadSinPuntos = Replace(UCase(StrCadSinPuntos), ",", "")
                                                    Dim mNumeroCIF As String = CorregirNumeroDI(StrNumero)
                                                    If InStr(1, varItem, "@") > 0 And InStr(1, varItem, ".") > 0 Then
                                                        If Left(varItem, 1) = "@" Then
                                                            If nPosItem > 1 Then
                                                                varItem = ColItems(nPosItem - 1) & varItem
                                                            End If
                                                        End If
                                                        If Right(varItem, 1) = "." Then
                                                            If nPosItem < ColItems.Count Then
                                                                varItem = varItem & ColItems(nPosItem + 1)
                                                            End If
                                                        End If
                                                        bIsTelefono = True
                                                        Me.colEmail.Add(varItem)
                                                    Else
                                                        If (InStr(1, UCase(varItem), "WWW") > 0 Or InStr(1, UCase(varItem), "IVWW") > 0) And (InStr(1, varItem, ".") > 0 Or InStr(1, varItem, ",") > 0) Then
                                                            If Len(varItem) = 4 Or Len(varItem) = 5 Then
                                                                Dim StrWEB As String = QuitarDosoMasEspacios(strcad)
                                                                StrWEB = Trim(QUITARCARACTERESNOIMPRIMIBLES(strcad))
                                                                StrWEB = Replace(StrWEB, vbTab, "")
                                                                StrWEB = Replace(StrWEB, " ", ".")
                                                                StrWEB = Replace(StrWEB, "..", ".")
                                                                varItem = StrWEB
                                                            End If
                                                            bIsTelefono = True
                                                            Me.colWEB.Add(varItem)
                                                        Else
                                                            ' A token ending in a currency symbol is money when
                                                            ' the rest is numeric. A leading hyphen stores the
                                                            ' negative value in colmonedasnegativas and the
                                                            ' positive one in colMonedas, so -12,50€ adds the
                                                            ' values of -12,50 and 12,50. This path does not
                                                            ' look at bIsDatoEmpresa.
                                                            If EsSimboloMonedaObmeza(Right(StrNumero, 1)) And Len(StrNumero) > 1 Then
                                                                StrCadSinPuntos = Replace(StrCadSinPuntos, "-", "")
                                                                If EsNumeroObmeza(Left(StrCadSinPuntos, Len(StrCadSinPuntos) - 1)) And IsNumeric(Left(StrNumero, Len(StrNumero) - 1)) Then
                                                                    If Left(StrNumero, 1) = "-" Then
                                                                        Me.colmonedasnegativas.Add(CadenaToMoneda(Left(StrNumero, Len(StrNumero) - 1)))
                                                                        StrNumero = Replace(StrNumero, "-", "")
                                                                        Me.colMonedas.Add(CadenaToMoneda(Left(StrNumero, Len(StrNumero) - 1)))
                                                                    Else
                                                                        Me.colMonedas.Add(CadenaToMoneda(Left(StrNumero, Len(StrNumero) - 1)))
                                                                    End If
                                                                End If
                                                            Else

                                                                ' A company-type token makes the whole line,
                                                                ' upper-cased and stripped of dots and commas, a
                                                                ' supplier name. The exceptions are lines of 150
                                                                ' characters or more and lines containing either of
                                                                ' two fixed company names. For example, Talleres
                                                                ' Norte, S.L. would be stored as TALLERES NORTE SL
                                                                ' if EsItemSociedad accepts SL.
                                                                If EsItemSociedad(StrCadSinPuntos) Then
                                                                    Dim mverificasociedad As String
                                                                    mverificasociedad = Trim(QUITARCARACTERESNOIMPRIMIBLES(strcad))
                                                                    StrImpSinLetras = Replace(Replace(UCase(mverificasociedad), ",", ""), ".", "")
                                                                    If Len(StrImpSinLetras) < 150 And InStr(1, StrImpSinLetras, "EVLELIO SOFTWARE SL") = 0 And InStr(1, StrImpSinLetras, "LORVIVEX SL") = 0 Then
                                                                        If Not StrImpSinLetras = "EVLELIO SOFTWARE SL" AndAlso Not StrImpSinLetras = "LORVIVEX SL" Then
                                                                            bIsTelefono = True
                                                                            m_colNombresProveed.Add(QuitarDosoMasEspacios(StrImpSinLetras))
                                                                        End If
                                                                    End If

                                                                Else

                                                                    ' Otherwise the token, passed through
                                                                    ' CorregirNumeroDI, is an ID when ComprobarNumDoc
                                                                    ' accepts it and it has nine characters.
                                                                    If ComprobarNumDoc(mNumeroCIF, "") And Len(mNumeroCIF) = 9 Then
                                                                        bIsTelefono = True
                                                                        m_colCIF.Add(mNumeroCIF)

                                                                    Else
                                                                        ' Remaining numeric forms follow the amount rules
                                                                        ' used for numeric tokens, except that the
                                                                        ' percentage test uses the fixed 7, 16 and 4.
                                                                        If EsNumeroObmeza(StrCadenaSinPuntos) And IsNumeric(strNumSinGuion) Then
                                                                            Dim dImp As Double = CadenaToMoneda(strNumSinGuion)
                                                                            If (dImp = 7 Or dImp = 16 Or dImp = 4) And bIsDatoEmpresa = False Then
                                                                                m_colPorcentajes.Add(dImp)
                                                                            Else
                                                                                If Not StrCadenaSinPuntos = strNumSinGuion And IsNumeric(strNumSinGuion) And bIsDatoEmpresa = False Then
                                                                                    colMonedas.Add(dImp)
                                                                                    If Left(StrNumero, 1) = "-" Then
                                                                                        m_colmonedasnegativas.Add("-" & dImp)
                                                                                    End If
                                                                                Else
                                                                                    m_colNumeros.Add(strNumSinGuion)
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            ' On a line of at least three tokens, the first
                                                                            ' token that QUITARCARACTERESAlfabeticos empties and
                                                                            ' Estipovia accepts sets mIsNombreProveedor. Despite
                                                                            ' its name, that flag only sends the line to the
                                                                            ' address test at the end.
                                                                            If Len(StrCadSinPuntos) >= 2 And Len(QUITARCARACTERESAlfabeticos(StrCadSinPuntos)) = 0 And EsNumeroObmeza(StrCadSinPuntos) = False And mIsNombreProveedor = False And ColItems.Count >= 3 Then
                                                                                If Estipovia(StrCadSinPuntos) Then
                                                                                    mIsNombreProveedor = True
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If

                                                                End If

                                                            End If

                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End If

                                    End If
                                End If
                            End If
                        End If

                    End If

                End If
            End If
            nPosItem = nPosItem + 1
        Next
        ' After the token pass the whole line is judged. It is cleaned of non-printable
        ' characters, trimmed and passed through QuitarCaracteresNOAlfabeticosPrincipioFinal,
        ' which gives the text that is stored.
        StrNumero = Trim(QUITARCARACTERESNOIMPRIMIBLES(strcad))
        StrNumero = QuitarCaracteresNOAlfabeticosPrincipioFinal(StrNumero)
        Dim mitad As Integer = -1
        Dim strcad1 As String = String.Empty
        Dim strcad2 As String = String.Empty
        ' Lines over 100 characters are stored as descriptive phrases in two pieces. mitad is half
        ' the length rounded down; the first piece takes characters 0 to mitad - 1, and the second
        ' takes mitad - 1 characters starting at mitad + 1. For 101 characters the pieces are 0 to
        ' 49 and 51 to 99.
        If StrNumero.Length > 100 Then
            mitad = Int(StrNumero.Length / 2)
            strcad1 = StrNumero.Substring(0, mitad)
            strcad2 = StrNumero.Substring(mitad + 1, mitad - 1)
        End If
        ' A registry-inscription line is stored whole as an address and, whole or in the two
        ' pieces, as a descriptive phrase, whatever else it contained.
        If bIsInscritoRegistro Then
            Me.colDirecciones.Add(QuitarDosoMasEspacios(StrNumero))
            If Not mitad = -1 Then
                Me.colFrasesDescriptivas.Add(QuitarDosoMasEspacios(strcad1))
                Me.colFrasesDescriptivas.Add(QuitarDosoMasEspacios(strcad2))
            Else
                Me.colFrasesDescriptivas.Add(QuitarDosoMasEspacios(StrNumero))

            End If
        Else
            ' A line with a street-type word is an address when it has at least two tokens and
            ' more than five characters, is not a number, and has a comma, backslash, slash, º or
            ' postcode.
            If mIsNombreProveedor Then
                If ColItems.Count >= 2 And Len(strcad) > 5 And Not EsNumeroObmeza(strcad) And (InStr(1, strcad, ",") > 0 Or InStr(1, UCase(strcad), "\") > 0 Or InStr(1, UCase(strcad), "/") > 0 Or InStr(1, UCase(strcad), "º") > 0 Or bCodigoPostal) Then
                    Me.colDirecciones.Add(QuitarDosoMasEspacios(StrNumero))
                End If
            Else
                ' Otherwise an address needs more than three tokens, nothing recognised on the
                ' line, a comma, and one of a backslash, slash, º, hyphen or postcode.
                If Not bIsTelefono And ColItems.Count > 3 And Len(strcad) > 5 And InStr(1, strcad, ",") > 0 And Not EsNumeroObmeza(strcad) And (InStr(1, UCase(strcad), "\") > 0 Or InStr(1, UCase(strcad), "/") > 0 Or InStr(1, UCase(strcad), "º") > 0 Or InStr(1, UCase(strcad), "-") > 0 Or bCodigoPostal) Then
                    Me.colDirecciones.Add(QuitarDosoMasEspacios(StrNumero))
                Else

                    ' Este no se descartar si cumple alguna condicion de las anteriores 
                    If ColItems.Count >= 2 And Len(strcad) > 10 And Not EsNumeroObmeza(StrNumero) And Not bIsTelefono And Not bCodigoPostal Then
                        ' Lines that are not addresses, have no recognised token or postcode, have
                        ' two or more tokens and are over ten characters long become descriptive
                        ' phrases. A line of a single token longer than one character becomes a
                        ' supplier-name candidate instead.
                        If Not mitad = -1 Then
                            Me.colFrasesDescriptivas.Add(QuitarDosoMasEspacios(strcad1))
                            Me.colFrasesDescriptivas.Add(QuitarDosoMasEspacios(strcad2))
                        Else
                            Me.colFrasesDescriptivas.Add(QuitarDosoMasEspacios(StrNumero))
                        End If
                    Else
                        'Sólo existe una palabra la cadena completa
                        If ColItems.Count = 1 And Len(StrNumero) > 1 Then
                            ' 03/11/2023
                            ' No lo puedo descartar porque a lo mejor un nombre tiene solo una palabra
                            Me.colNombresProveed.Add(StrNumero)
                        End If
                    End If
                End If
            End If
        End If
L0:
        ProcesarLineaTXT = lngRespuesta
        Exit Function
L1:
        Resume L0
        Resume
    End Function
    '--------------------------------------------------------------------------------------------'
    Public Function ProcesarMonedas() As Boolean

        ' Pairs the collected amounts under each candidate VAT rate. For each rate, every amount
        ' above 1 is tried as a VAT or total (dbMonedaItem) against every other amount above 1 as
        ' a base (dbPorcentaje, which holds an amount, not a rate). The first pair that fits one
        ' of eight rules is rounded and written to the bucket whose constant equals the rate.
        ' Afterwards the total is assembled, unsupported buckets are cleared, signs restored, and
        ' TotalMasAlto used when nothing paired.
        Dim ColUniqueMonedas As ColCadenasDiccionario
        Dim bRespuesta As Boolean
        Try
            bRespuesta = False
            Dim ContMonedasFac As Integer
            Dim Tipoiva As Short
            Dim dbBase As Double
            Dim dbPorcentaje As Double
            Dim dbImporte As Double
            Dim dbTotal As Double
            Dim dbiva As Double
            Dim dbMonedaItem As Double
            Dim inValorPorcentaje As Short
            Dim dbIvaCalculado As Double
            Dim dbBaseCalculada As Double
            Dim dbImporteRetencion As Double = 0
            Dim dbBaseExenta As Double = 0
            Dim ContIvaGeneral As Short = 0
            Dim ContIvaReducido As Short = 0
            Dim ContIvaSuperReducido As Short = 0
            Dim ColMonedasFactura As New ColCadenasDiccionario

            Dim d_Suma As Double = 0
            m_colMonedas.RemoveDuplicados()
            ' ColMonedasFactura, the list of base candidates, comes from m_colMonedas after
            ' deduplication. Both loops therefore walk the same amounts in the same order, and the
            ' first fitting candidate in that order wins.
            ColMonedasFactura = m_colMonedas
            Dim mColporcentajes As ColCadenasDiccionario
            ' With all three constants nonzero, the candidate rates are the detected percentages
            ' plus the three constants, deduplicated; for example, detected 21 and 7 give the set
            ' 21, 7, 10, 4. If any constant is 0, detected percentages are ignored and only the
            ' positive constants are used.
            If Not m_cteTipoIVAGeneral = Nothing And Not m_cteTipoIVAReducido = Nothing And Not m_cteTipoIVASuperReducido = Nothing Then
                mColporcentajes = New ColCadenasDiccionario
                m_colPorcentajes.RemoveDuplicados()
                For Each objPorcentaje As Object In m_colPorcentajes
                    mColporcentajes.Add(objPorcentaje)
                Next
                mColporcentajes.Add(m_cteTipoIVAGeneral)
                mColporcentajes.Add(m_cteTipoIVAReducido)
                mColporcentajes.Add(m_cteTipoIVASuperReducido)
                mColporcentajes.RemoveDuplicados()
            Else
                mColporcentajes = New ColCadenasDiccionario
                If m_cteTipoIVAGeneral > 0 Then mColporcentajes.Add(m_cteTipoIVAGeneral)
                If m_cteTipoIVAReducido > 0 Then mColporcentajes.Add(m_cteTipoIVAReducido)
                If m_cteTipoIVASuperReducido > 0 Then mColporcentajes.Add(m_cteTipoIVASuperReducido)
                If mColporcentajes.Count = 0 Then
                    ' No positive rate at all: the invoice is treated as fully exempt, with the
                    ' highest total as both exempt base and invoice total, and the bucket fields
                    ' stay as they were.
                    resdbBaseExenta = _DatosInter.TotalMasAlto
                    resdbTotalFactura = _DatosInter.TotalMasAlto
                    Return True
                End If
            End If

            ' NumeroPorcentajes counts the candidate rates and decides whether CalcularRetencion
            ' withholds anything. With three distinct nonzero constants it is at least 3, so
            ' per-pair retention is 0 and withholding is applied only later, on the summed bases.
            Dim NumeroPorcentajes As Integer = mColporcentajes.Count
            For Each inValorPorcentaje In mColporcentajes
                ' The working values are reset for each rate, so a match found under one rate is
                ' never written under another.
                dbBase = 0
                dbiva = 0
                dbImporte = 0
                dbTotal = 0
                dbImporteRetencion = 0
                dbBaseExenta = 0
                d_Suma = 0
                ' Only amounts above 1 take part, on both sides of the pair, so an amount of 1 or
                ' less is never used as a pair member.
                For Each dbMonedaItem In m_colMonedas
                    If dbMonedaItem > 1 Then
                        ' ContMonedasFac is the position of the current candidate in
                        ' ColMonedasFactura, counted over every entry including skipped ones. The
                        ' last rule uses it to read the entry that follows.
                        ContMonedasFac = 1
                        For Each dbPorcentaje In ColMonedasFactura
                            If Not dbPorcentaje = dbMonedaItem And dbPorcentaje > 1 Then
                                ' Rule 1: the candidate is the base and the item its VAT, so the
                                ' base times the rate (rounded to two decimals) must equal the
                                ' item. At 21%, 100.00 and 21.00 give base 100.00, VAT 21.00 and
                                ' total 121.00 minus any retention.
                                If Math.Round(dbPorcentaje * Math.Round(inValorPorcentaje / 100, 2), 2) = dbMonedaItem And dbMonedaItem > 0.5 Then
                                    dbBase = dbPorcentaje
                                    dbiva = inValorPorcentaje
                                    dbImporte = dbMonedaItem
                                    dbImporteRetencion = CalcularRetencion(dbBase, NumeroPorcentajes)
                                    ' The exempt-base search replaces the plain total only when
                                    ' the flag is set and exactly one percentage was detected in
                                    ' the text. It then writes dbTotal through its ByRef argument,
                                    ' and dbTotal keeps its earlier value when the search finds
                                    ' nothing.
                                    If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                        dbBaseExenta = CalcularEncontrarBaseExenta(dbBase, dbImporte, dbImporteRetencion, dbTotal)
                                    Else
                                        dbTotal = dbPorcentaje + dbMonedaItem - dbImporteRetencion
                                    End If

                                    bRespuesta = True
                                    Exit For
                                Else
                                    ' Rule 2: the item is the total, so base plus computed VAT
                                    ' minus retention must equal it. At 21%, 100.00 and 121.00
                                    ' give base 100.00, VAT 21.00 and total 121.00. The same
                                    ' invoice is often also found by rule 1 from the 21.00 item,
                                    ' which is why a filled bucket is verified before it is
                                    ' overwritten.
                                    If dbPorcentaje + Math.Round(dbPorcentaje * Math.Round(inValorPorcentaje / 100, 2), 2) - CalcularRetencion(dbPorcentaje, NumeroPorcentajes) = dbMonedaItem And dbMonedaItem > 0.5 Then
                                        dbBase = dbPorcentaje
                                        dbiva = inValorPorcentaje
                                        dbImporte = Math.Round(dbPorcentaje * (Math.Round(inValorPorcentaje / 100, 2)), 2)
                                        dbImporteRetencion = CalcularRetencion(dbBase, NumeroPorcentajes)
                                        If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                            dbBaseExenta = CalcularEncontrarBaseExenta(dbBase, dbImporte, dbImporteRetencion, dbTotal)
                                        Else
                                            dbTotal = dbMonedaItem
                                        End If
                                        bRespuesta = True
                                        Exit For
                                    Else
                                        ' Rule 3 allows for rounding: the computed total may
                                        ' differ from the item by 0.01 to 0.03, and the VAT must
                                        ' be larger than that gap. A base of 10.05 at 21% gives
                                        ' VAT 2.11, so a printed total of 12.17 (gap 0.01) is
                                        ' accepted and kept as the total.
                                        dbIvaCalculado = Math.Round(dbPorcentaje * Math.Round(inValorPorcentaje / 100, 2), 2)
                                        If (Math.Round(Abs(dbPorcentaje + dbIvaCalculado - dbMonedaItem - CalcularRetencion(dbPorcentaje, NumeroPorcentajes)), 2) = 0.01 Or Math.Round(Abs(dbPorcentaje + dbIvaCalculado - dbMonedaItem - CalcularRetencion(dbPorcentaje, NumeroPorcentajes)), 2) = 0.02 Or Math.Round(Abs(dbPorcentaje + dbIvaCalculado - dbMonedaItem - CalcularRetencion(dbPorcentaje, NumeroPorcentajes)), 2) = 0.03) And dbIvaCalculado > Math.Round(Abs(dbPorcentaje + dbIvaCalculado - dbMonedaItem - CalcularRetencion(dbPorcentaje, NumeroPorcentajes)), 2) Then
                                            dbBase = dbPorcentaje
                                            dbiva = inValorPorcentaje
                                            dbImporte = dbIvaCalculado
                                            dbImporteRetencion = CalcularRetencion(dbBase, NumeroPorcentajes)
                                            If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                                dbBaseExenta = CalcularEncontrarBaseExenta(dbBase, dbImporte, dbImporteRetencion, dbTotal)
                                            Else
                                                dbTotal = dbMonedaItem
                                            End If
                                            bRespuesta = True
                                            Exit For
                                        Else
                                            ' Rule 4 reads the candidate as the VAT and rebuilds
                                            ' the base using 100 divided by the rate, rounded to
                                            ' two decimals. At 21% that factor is 4.76, so VAT
                                            ' 21.00 gives base 99.96, and an item of 120.99 (gap
                                            ' 0.03) is taken as the total.
                                            dbBaseCalculada = Math.Round(dbPorcentaje * Math.Round(100 / inValorPorcentaje, 2), 2)
                                            If (Math.Round(Abs(dbPorcentaje + dbBaseCalculada - dbMonedaItem - CalcularRetencion(dbBaseCalculada, NumeroPorcentajes)), 2) = 0.01 Or Math.Round(Abs(dbPorcentaje + dbBaseCalculada - dbMonedaItem - CalcularRetencion(dbBaseCalculada, NumeroPorcentajes)), 2) = 0.02 Or Math.Round(Abs(dbPorcentaje + dbBaseCalculada - dbMonedaItem - CalcularRetencion(dbBaseCalculada, NumeroPorcentajes)), 2) = 0.03) And dbPorcentaje > 0.5 Then
                                                dbBase = dbBaseCalculada
                                                dbiva = inValorPorcentaje
                                                dbImporte = dbPorcentaje
                                                dbImporteRetencion = CalcularRetencion(dbBase, NumeroPorcentajes)
                                                If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                                    dbBaseExenta = CalcularEncontrarBaseExenta(dbBase, dbImporte, dbImporteRetencion, dbTotal)
                                                Else
                                                    dbTotal = dbMonedaItem
                                                End If
                                                bRespuesta = True
                                                Exit For
                                            Else
                                                ' Rule 5: the item is the base when it lies within
                                                ' 0.20 of that rebuilt base, and the candidate is
                                                ' its VAT. With VAT 21.00 at 21%, the rebuilt 99.96
                                                ' accepts an item of 100.00, giving total 121.00
                                                ' minus retention.
                                                If Abs(dbMonedaItem - dbBaseCalculada) < 0.2 And dbMonedaItem >= 1 Then
                                                    dbBase = dbMonedaItem
                                                    dbiva = inValorPorcentaje
                                                    dbImporte = dbPorcentaje
                                                    dbImporteRetencion = CalcularRetencion(dbBase, NumeroPorcentajes)
                                                    If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                                        dbBaseExenta = CalcularEncontrarBaseExenta(dbBase, dbImporte, dbImporteRetencion, dbTotal)
                                                    Else
                                                        dbTotal = dbPorcentaje + dbMonedaItem - dbImporteRetencion
                                                    End If
                                                    bRespuesta = True
                                                    Exit For
                                                Else
                                                    ' Rule 6 derives the VAT from the item as a total:
                                                    ' item / (1 + rate) * rate, with both factors
                                                    ' rounded to two decimals. At 21%, 121.00 gives
                                                    ' 21.00, so a candidate of 21.00 is the VAT; the
                                                    ' base comes from CalculoBaseImponibleSoloconIva and
                                                    ' the total is the item minus retention.
                                                    dbIvaCalculado = Math.Round(dbMonedaItem / Math.Round(1 + inValorPorcentaje / 100, 2) * Math.Round(inValorPorcentaje / 100, 2), 2)
                                                    If dbIvaCalculado = dbPorcentaje And dbIvaCalculado > 0.05 Then
                                                        dbBase = CImportesFacturasHelper.CalculoBaseImponibleSoloconIva(dbIvaCalculado, inValorPorcentaje)
                                                        dbiva = inValorPorcentaje
                                                        dbImporte = dbPorcentaje
                                                        dbImporteRetencion = CalcularRetencion(dbBase, NumeroPorcentajes)
                                                        If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                                            dbBaseExenta = CalcularEncontrarBaseExenta(dbBase, dbImporte, dbImporteRetencion, dbTotal)
                                                        Else
                                                            dbTotal = dbMonedaItem - dbImporteRetencion
                                                        End If

                                                        bRespuesta = True
                                                        Exit For
                                                    Else
                                                        ' Rule 7 is used only when the retention rate is 0.
                                                        ' The item divided by 1 + rate, rounded, must equal
                                                        ' the candidate, so 121.00 and 100.00 at 21% give
                                                        ' base 100.00, VAT 21.00 and total 121.00. This rule
                                                        ' has no exempt-base or retention handling.
                                                        dbBaseCalculada = (Math.Round(dbMonedaItem / Math.Round(1 + inValorPorcentaje / 100, 2), 2))
                                                        If dbBaseCalculada = dbPorcentaje And dbMonedaItem >= 1 AndAlso cteTipoRetencion = 0 Then
                                                            dbBase = dbPorcentaje
                                                            dbiva = inValorPorcentaje
                                                            dbImporte = Math.Round(dbMonedaItem / (1 + inValorPorcentaje / 100) * (inValorPorcentaje / 100), 2)
                                                            dbTotal = dbMonedaItem
                                                            bRespuesta = True
                                                            Exit For
                                                        Else
                                                            ' Rule 8 pairs the candidate with the next entry of
                                                            ' ColMonedasFactura as its VAT. Candidate plus that
                                                            ' entry must equal the item minus retention, and the
                                                            ' entry must equal the candidate times the rate. The
                                                            ' rule applies only while a following entry exists.
                                                            If ContMonedasFac < ColMonedasFactura.Count Then
                                                                If dbPorcentaje + CDbl(ColMonedasFactura.Item(ContMonedasFac + 1)) = dbMonedaItem - CalcularRetencion(dbPorcentaje, NumeroPorcentajes) And Math.Round(dbPorcentaje * Math.Round(inValorPorcentaje / 100, 2), 2) = CDbl(ColMonedasFactura.Item(ContMonedasFac + 1)) Then
                                                                    dbBase = dbPorcentaje
                                                                    dbiva = inValorPorcentaje
                                                                    dbImporte = CDbl(ColMonedasFactura.Item(ContMonedasFac + 1))
                                                                    dbImporteRetencion = CalcularRetencion(dbBase, NumeroPorcentajes)
                                                                    If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                                                        dbBaseExenta = CalcularEncontrarBaseExenta(dbBase, dbImporte, dbImporteRetencion, dbTotal)
                                                                    Else
                                                                        dbTotal = dbMonedaItem
                                                                    End If
                                                                    bRespuesta = True
                                                                    Exit For
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ContMonedasFac = ContMonedasFac + 1
                        Next
                        ' A nonzero dbBase marks a found pair. After rounding to cents it goes to
                        ' the bucket whose constant equals the rate. A rate that matches no
                        ' constant, such as 7 or 16 with the defaults, writes nothing, although
                        ' the method will still return True.
                        If Not dbBase = Nothing Then
                            d_Suma = Nothing
                            dbBase = Math.Round(dbBase, 2)
                            dbImporte = Math.Round(dbImporte, 2)
                            dbTotal = Math.Round(dbTotal, 2)
                            Select Case inValorPorcentaje
                                Case m_cteTipoIVAGeneral 'General
                                    ' An empty general bucket takes the first pair directly. A
                                    ' later pair is checked by scanning the amounts until its
                                    ' base, VAT and total have all been seen. The first confirmed
                                    ' pair overwrites the bucket, and later confirmed pairs
                                    ' overwrite it only if base plus VAT equals the total to the
                                    ' cent. Until a pair is confirmed, each new pair replaces the
                                    ' bucket unless its base or VAT is exactly 1.
                                    If resdbBaseGeneral = Nothing Then
                                        resdbBaseGeneral = dbBase
                                        resdbTipoIVAGeneral = m_cteTipoIVAGeneral
                                        resdbImpIVAGeneral = dbImporte
                                        resdbTotalGeneral = dbTotal
                                        ' Only the general bucket records the retention of its
                                        ' pair; the reduced and super-reduced cases below leave
                                        ' resdbImporteRetencion unchanged.
                                        resdbImporteRetencion = dbImporteRetencion
                                        If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                            resdbBaseExenta = dbBaseExenta
                                        End If
                                    Else
                                        Dim bExisteBase As Boolean = False
                                        Dim bExisteimp As Boolean = False
                                        Dim bExisteTotal As Boolean = False
                                        ' The three existence flags are set as the scan goes, and
                                        ' the test after each entry stops the scan at the first
                                        ' point where all three values have been seen.
                                        For Each ValorMoneda In m_colMonedas
                                            If CDbl(ValorMoneda) = dbBase Then
                                                bExisteBase = True
                                            End If
                                            If CDbl(ValorMoneda) = dbImporte Then
                                                bExisteimp = True
                                            End If
                                            If CDbl(ValorMoneda) = dbTotal Then
                                                bExisteTotal = True
                                            End If
                                            If bExisteTotal And bExisteimp And bExisteBase Then
                                                If ContIvaGeneral = 0 Then
                                                    resdbBaseGeneral = dbBase
                                                    resdbTipoIVAGeneral = inValorPorcentaje
                                                    resdbImpIVAGeneral = dbImporte
                                                    resdbTotalGeneral = dbTotal
                                                    resdbImporteRetencion = dbImporteRetencion
                                                    If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                                        resdbBaseExenta = dbBaseExenta
                                                    End If
                                                    ContIvaGeneral = ContIvaGeneral + 1
                                                Else
                                                    If Math.Round(dbBase + dbImporte, 2) = dbTotal Then
                                                        resdbBaseGeneral = dbBase
                                                        resdbTipoIVAGeneral = inValorPorcentaje
                                                        resdbImpIVAGeneral = dbImporte
                                                        resdbTotalGeneral = dbTotal
                                                        resdbImporteRetencion = dbImporteRetencion
                                                        If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                                            resdbBaseExenta = dbBaseExenta
                                                        End If
                                                        ContIvaGeneral = ContIvaGeneral + 1
                                                    End If
                                                End If
                                                Exit For
                                            End If
                                        Next
                                        If ContIvaGeneral = 0 And Not dbBase = 1 And Not dbImporte = 1 Then
                                            resdbBaseGeneral = dbBase
                                            resdbTipoIVAGeneral = inValorPorcentaje
                                            resdbImpIVAGeneral = dbImporte
                                            resdbTotalGeneral = dbTotal
                                            resdbImporteRetencion = dbImporteRetencion
                                            If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                                resdbBaseExenta = dbBaseExenta
                                            End If
                                        End If
                                    End If
                                ' The reduced bucket follows the same first-fill and confirmation
                                ' steps as the general one. It stores the matched rate rather than
                                ' the constant and has no exclusion of pairs whose base or VAT is
                                ' 1.
                                Case m_cteTipoIVAReducido 'Reducido
                                    If resdbBaseReducido = Nothing Then
                                        resdbBaseReducido = dbBase
                                        resdbTipoIVAReducido = dbiva
                                        resdbImpIVAReducido = dbImporte
                                        resdbTotalReducido = dbTotal
                                        If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                            resdbBaseExenta = dbBaseExenta
                                        End If
                                    Else
                                        Dim bExisteBase As Boolean = False
                                        Dim bExisteimp As Boolean = False
                                        Dim bExisteTotal As Boolean = False
                                        For Each ValorMoneda In m_colMonedas
                                            If CDbl(ValorMoneda) = dbBase Then
                                                bExisteBase = True
                                            End If
                                            If CDbl(ValorMoneda) = dbImporte Then
                                                bExisteimp = True
                                            End If
                                            If CDbl(ValorMoneda) = dbTotal Then
                                                bExisteTotal = True
                                            End If
                                            If bExisteTotal And bExisteimp And bExisteBase Then
                                                If ContIvaReducido = 0 Then
                                                    resdbBaseReducido = dbBase
                                                    resdbTipoIVAReducido = dbiva
                                                    resdbImpIVAReducido = dbImporte
                                                    resdbTotalReducido = dbTotal
                                                    If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                                        resdbBaseExenta = dbBaseExenta
                                                    End If
                                                    ContIvaReducido = ContIvaReducido + 1
                                                Else
                                                    If Math.Round(dbBase + dbImporte, 2) = dbTotal Then
                                                        resdbBaseReducido = dbBase
                                                        resdbTipoIVAReducido = dbiva
                                                        resdbImpIVAReducido = dbImporte
                                                        resdbTotalReducido = dbTotal
                                                        If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                                            resdbBaseExenta = dbBaseExenta
                                                        End If
                                                        ContIvaReducido = ContIvaReducido + 1
                                                    End If
                                                End If
                                                Exit For
                                            End If
                                        Next
                                        If ContIvaReducido = 0 Then
                                            resdbBaseReducido = dbBase
                                            resdbTipoIVAReducido = dbiva
                                            resdbImpIVAReducido = dbImporte
                                            resdbTotalReducido = dbTotal
                                            If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                                resdbBaseExenta = dbBaseExenta
                                            End If
                                        End If
                                    End If
                                ' Same steps for the super-reduced bucket, again without the
                                ' exclusion of values equal to 1.
                                Case m_cteTipoIVASuperReducido 'Superreducido
                                    If resdbBaseSuperReducido = Nothing Then
                                        resdbBaseSuperReducido = dbBase
                                        resdbTipoIVASuperReducido = dbiva
                                        resdbImpIVASuperReducido = dbImporte
                                        resdbTotalSuperReducido = dbTotal
                                        If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                            resdbBaseExenta = dbBaseExenta
                                        End If
                                    Else
                                        Dim bExisteBase As Boolean = False
                                        Dim bExisteimp As Boolean = False
                                        Dim bExisteTotal As Boolean = False
                                        For Each ValorMoneda In m_colMonedas
                                            If CDbl(ValorMoneda) = dbBase Then
                                                bExisteBase = True
                                            End If
                                            If CDbl(ValorMoneda) = dbImporte Then
                                                bExisteimp = True
                                            End If
                                            If CDbl(ValorMoneda) = dbTotal Then
                                                bExisteTotal = True
                                            End If
                                            If bExisteTotal And bExisteimp And bExisteBase Then
                                                If ContIvaSuperReducido = 0 Then
                                                    resdbBaseSuperReducido = dbBase
                                                    resdbTipoIVASuperReducido = dbiva
                                                    resdbImpIVASuperReducido = dbImporte
                                                    resdbTotalSuperReducido = dbTotal
                                                    If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                                        resdbBaseExenta = dbBaseExenta
                                                    End If
                                                    ContIvaSuperReducido = ContIvaSuperReducido + 1
                                                Else
                                                    If Math.Round(dbBase + dbImporte, 2) = dbTotal Then
                                                        resdbBaseSuperReducido = dbBase
                                                        resdbTipoIVASuperReducido = dbiva
                                                        resdbImpIVASuperReducido = dbImporte
                                                        resdbTotalSuperReducido = dbTotal
                                                        If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                                            resdbBaseExenta = dbBaseExenta
                                                        End If
                                                        ContIvaSuperReducido = ContIvaSuperReducido + 1
                                                    End If
                                                End If
                                                Exit For
                                            End If
                                        Next
                                        If ContIvaSuperReducido = 0 Then
                                            resdbBaseSuperReducido = dbBase
                                            resdbTipoIVASuperReducido = dbiva
                                            resdbImpIVASuperReducido = dbImporte
                                            resdbTotalSuperReducido = dbTotal
                                            If _FacturaConBaseExenta AndAlso m_colPorcentajes.Count = 1 Then
                                                resdbBaseExenta = dbBaseExenta
                                            End If
                                        End If
                                    End If
                            End Select
                            ' The working values are cleared after every write, so the next amount
                            ' starts without a match.
                            dbBase = 0
                            dbiva = 0
                            dbImporte = 0
                            dbTotal = 0
                            dbBaseExenta = 0
                            dbImporteRetencion = 0
                            If Not d_Suma = Nothing Then

                                d_Suma = Nothing
                                Exit For
                            End If
                        Else
                            dbBase = 0
                            dbiva = 0
                            dbImporte = 0
                            dbTotal = 0
                            dbBaseExenta = 0
                            dbImporteRetencion = 0
                            d_Suma = Nothing
                        End If
                    End If

                Next
            Next
            If bRespuesta Then
                ' With more than one candidate rate, which the defaults always give, and a
                ' positive retention rate, the total is summed bases plus summed VAT minus
                ' withholding on the summed bases. For one general pair of 100.00 and 21.00 at
                ' 19%, that is 100.00 + 21.00 - 19.00 = 102.00. Without retention it is the sum of
                ' the bucket totals.
                If mColporcentajes.Count > 1 Then
                    If cteTipoRetencion > 0 Then
                        dbTotal = Math.Round(resdbBaseGeneral + resdbBaseSuperReducido + resdbBaseReducido, 2)
                        resdbImporteRetencion = CalcularRetencionMultiplesBases(dbTotal)
                        resdbTotalFactura = dbTotal + Math.Round(resdbImpIVASuperReducido + resdbImpIVAReducido + resdbImpIVAGeneral, 2) - resdbImporteRetencion
                    Else
                        resdbTotalFactura = Math.Round(resdbTotalSuperReducido + resdbTotalReducido + resdbTotalGeneral, 2)
                    End If
                    ' The invoice-wide exempt-base search receives the summed bucket bases as its
                    ' first argument. It may rewrite resdbTotalFactura through the ByRef total;
                    ' when no amount fits, it returns 0 and the total keeps its value.
                    If _FacturaConBaseExenta Then
                        Dim dbBaseFactura As Double = Math.Round(resdbBaseSuperReducido + resdbBaseReducido + resdbBaseGeneral, 2)
                        Dim dbIvaFactura As Double = Math.Round(resdbImpIVASuperReducido + resdbImpIVAReducido + resdbImpIVAGeneral, 2)
                        Dim dbRetencionFactura As Double = resdbImporteRetencion
                        Dim dbTotalFactura As Double = resdbTotalFactura
                        Dim dbBaseExentaFactura As Double = CalcularEncontrarBaseExenta(dbBaseFactura, dbIvaFactura, dbRetencionFactura, dbTotalFactura)
                        resdbTotalFactura = dbTotalFactura
                        resdbBaseExenta = dbBaseExentaFactura
                    End If
                    Dim bExisteTotal As Boolean = False
                    Dim bExisteTotalSuper As Boolean = False
                    Dim bExisteTotalRed As Boolean = False
                    Dim bExisteTotalGene As Boolean = False
                    ' When the total is not simply one bucket's total, the amounts are searched
                    ' for it, and the search stops once it is found; meanwhile the code records
                    ' which bucket totals were seen. Buckets are cleared only when the invoice
                    ' total is not found among the amounts.
                    If Not resdbTotalFactura = resdbTotalSuperReducido And Not resdbTotalFactura = resdbTotalReducido And Not resdbTotalFactura = resdbTotalGeneral Then
                        For Each dbMonedaItem In m_colMonedas
                            If dbMonedaItem > 0 Then
                                If dbMonedaItem = resdbTotalFactura Then
                                    bExisteTotal = True
                                    Exit For
                                Else
                                    If dbMonedaItem = resdbTotalSuperReducido Then
                                        bExisteTotalSuper = True
                                    End If
                                    If dbMonedaItem = resdbTotalReducido Then
                                        bExisteTotalRed = True
                                    End If
                                    If dbMonedaItem = resdbTotalGeneral Then
                                        bExisteTotalGene = True
                                    End If
                                End If
                            End If
                        Next
                        If bExisteTotal = False Then
                            If bExisteTotalSuper = False And bExisteTotalRed = False And bExisteTotalGene = False Then
                                ' Neither a bucket total nor the invoice total appears among the
                                ' amounts. With no confirmed pairs, the counts are rebuilt from
                                ' the detected percentages, and each bucket whose rate was not
                                ' detected is cleared, provided some other rate was. For example,
                                ' detecting only 21 clears the reduced and super-reduced buckets.
                                If ContIvaSuperReducido = 0 And ContIvaReducido = 0 And ContIvaGeneral = 0 Then
                                    ContIvaSuperReducido = 0
                                    ContIvaReducido = 0
                                    ContIvaGeneral = 0
                                    mColporcentajes = m_colPorcentajes
                                    mColporcentajes.RemoveDuplicados()
                                    For Each Tipoiva In mColporcentajes
                                        If Tipoiva = m_cteTipoIVASuperReducido Then
                                            ContIvaSuperReducido = ContIvaSuperReducido + 1
                                        End If
                                        If Tipoiva = m_cteTipoIVAReducido Then
                                            ContIvaReducido = ContIvaReducido + 1
                                        End If
                                        If Tipoiva = m_cteTipoIVAGeneral Then
                                            ContIvaGeneral = ContIvaGeneral + 1
                                        End If
                                    Next
                                End If
                                If ContIvaSuperReducido = 0 And (ContIvaReducido > 0 Or ContIvaGeneral > 0) Then
                                    resdbBaseSuperReducido = Nothing
                                    resdbTipoIVASuperReducido = Nothing
                                    resdbImpIVASuperReducido = Nothing
                                    resdbTotalSuperReducido = Nothing
                                End If
                                If ContIvaReducido = 0 And (ContIvaSuperReducido > 0 Or ContIvaGeneral > 0) Then
                                    resdbBaseReducido = Nothing
                                    resdbTipoIVAReducido = Nothing
                                    resdbImpIVAReducido = Nothing
                                    resdbTotalReducido = Nothing
                                End If
                                If ContIvaGeneral = 0 And (ContIvaSuperReducido > 0 Or ContIvaReducido > 0) Then
                                    resdbBaseGeneral = Nothing
                                    resdbTipoIVAGeneral = Nothing
                                    resdbImpIVAGeneral = Nothing
                                    resdbTotalGeneral = Nothing
                                End If
                            Else
                                ' Some bucket totals appear among the amounts. Without confirmed
                                ' pairs, each filled bucket whose total was not seen is cleared
                                ' when another bucket's total was. With confirmed pairs,
                                ' unconfirmed filled buckets are cleared and the invoice total
                                ' reset to 0; it is re-summed at once when no retention rate is
                                ' set, and otherwise replaced by the highest-total fallback.
                                If ContIvaSuperReducido = 0 And ContIvaReducido = 0 And ContIvaGeneral = 0 Then
                                    If resdbTotalSuperReducido > 0 And bExisteTotalSuper = False And (bExisteTotalRed = True Or bExisteTotalGene = True) Then
                                        ' Ya existe Algun total Red o General
                                        resdbBaseSuperReducido = Nothing
                                        resdbTipoIVASuperReducido = Nothing
                                        resdbImpIVASuperReducido = Nothing
                                        resdbTotalSuperReducido = Nothing
                                    End If
                                    If resdbTotalReducido > 0 And bExisteTotalRed = False And (bExisteTotalSuper = True Or bExisteTotalGene = True) Then
                                        ' Ya existe Algun total Reducido o General
                                        resdbBaseReducido = Nothing
                                        resdbTipoIVAReducido = Nothing
                                        resdbImpIVAReducido = Nothing
                                        resdbTotalReducido = Nothing
                                    End If
                                    If resdbTotalGeneral > 0 And bExisteTotalGene = False And (bExisteTotalRed = True Or bExisteTotalSuper = True) Then
                                        ' Ya existe Algun total Red o Super
                                        resdbBaseGeneral = Nothing
                                        resdbTipoIVAGeneral = Nothing
                                        resdbImpIVAGeneral = Nothing
                                        resdbTotalGeneral = Nothing
                                    End If
                                Else
                                    If ContIvaSuperReducido = 0 And resdbTotalSuperReducido > 0 Then
                                        resdbBaseSuperReducido = Nothing
                                        resdbTipoIVASuperReducido = Nothing
                                        resdbImpIVASuperReducido = Nothing
                                        resdbTotalSuperReducido = Nothing
                                        resdbTotalFactura = Nothing
                                    End If
                                    If ContIvaReducido = 0 And resdbTotalReducido > 0 Then
                                        resdbBaseReducido = Nothing
                                        resdbTipoIVAReducido = Nothing
                                        resdbImpIVAReducido = Nothing
                                        resdbTotalReducido = Nothing
                                        resdbTotalFactura = Nothing
                                    End If
                                    If ContIvaGeneral = 0 And resdbTotalGeneral > 0 Then
                                        resdbBaseGeneral = Nothing
                                        resdbTipoIVAGeneral = Nothing
                                        resdbImpIVAGeneral = Nothing
                                        resdbTotalGeneral = Nothing
                                        resdbTotalFactura = Nothing
                                    End If

                                End If
                            End If
                            ' With no retention rate, the invoice total is rebuilt as the sum of
                            ' the surviving bucket totals, with cleared buckets counting as 0.
                            If cteTipoRetencion = Nothing Then resdbTotalFactura = resdbTotalSuperReducido + resdbTotalReducido + resdbTotalGeneral
                        End If
                    Else
                        ' The total equals one bucket's total. An unconfirmed reduced or
                        ' super-reduced bucket is dropped only when its VAT is exactly 1. An
                        ' unconfirmed general bucket is dropped when its base or VAT is 1 and its
                        ' base, VAT and total are not all among the amounts. Dropping a bucket
                        ' also clears the invoice total.
                        If ContIvaSuperReducido = 0 And resdbTotalSuperReducido > 0 Then
                            If resdbImpIVASuperReducido = 1 Then
                                resdbBaseSuperReducido = Nothing
                                resdbTipoIVASuperReducido = Nothing
                                resdbImpIVASuperReducido = Nothing
                                resdbTotalSuperReducido = Nothing
                                resdbTotalFactura = Nothing
                            End If
                        End If
                        If ContIvaReducido = 0 And resdbTotalReducido > 0 Then
                            If resdbImpIVAReducido = 1 Then
                                resdbBaseReducido = Nothing
                                resdbTipoIVAReducido = Nothing
                                resdbImpIVAReducido = Nothing
                                resdbTotalReducido = Nothing
                                resdbTotalFactura = Nothing
                            End If
                        End If
                        If ContIvaGeneral = 0 And resdbTotalGeneral > 0 Then
                            If resdbImpIVAGeneral = 1 Or resdbBaseGeneral = 1 Then
                                Dim bExisteBase As Boolean = False
                                Dim bExisteimp As Boolean = False
                                bExisteTotal = False
                                For Each ValorMoneda In m_colMonedas
                                    If CDbl(ValorMoneda) = resdbBaseGeneral Then
                                        bExisteBase = True
                                    End If
                                    If CDbl(ValorMoneda) = resdbImpIVAGeneral Then
                                        bExisteimp = True
                                    End If
                                    If CDbl(ValorMoneda) = resdbTotalGeneral Then
                                        bExisteTotal = True
                                    End If
                                Next
                                If Not (bExisteTotal And bExisteimp And bExisteBase) Then
                                    resdbBaseGeneral = Nothing
                                    resdbTipoIVAGeneral = Nothing
                                    resdbImpIVAGeneral = Nothing
                                    resdbTotalGeneral = Nothing
                                    resdbTotalFactura = Nothing
                                End If
                            End If
                        End If
                    End If
                Else
                    ' A single candidate rate happens only when a constant is 0 or the constants
                    ' coincide. In that case the bucket totals, already net of the per-pair
                    ' retention, are summed.
                    resdbTotalFactura = resdbTotalSuperReducido + resdbTotalReducido + resdbTotalGeneral
                End If
                If Not resdbTotalFactura = Nothing Then
                    ' A total that differs from the interpreter's highest total and is not among
                    ' its other numbers is checked against that highest total. If the highest
                    ' total is larger and its general-rate base appears among the amounts, the
                    ' general bucket is rewritten from the highest total, with VAT as the
                    ' difference. resdbTotalFactura itself is not changed here.
                    If Not resdbTotalFactura = _DatosInter.TotalMasAlto Then
                        Dim EsMoneda As Boolean = False
                        For Each MonedaXtract As Double In _DatosInter.useDatosInterpretados.OtrosNumeros
                            If resdbTotalFactura = MonedaXtract Then
                                EsMoneda = True
                                Exit For
                            End If
                        Next
                        If Not EsMoneda AndAlso cteTipoIVAGeneral > 0 Then
                            If _DatosInter.TotalMasAlto > resdbTotalFactura Then
                                dbBase = CImportesFacturasHelper.CalculoBaseImponibleSoloconTotal(_DatosInter.TotalMasAlto, cteTipoIVAGeneral)
                                For Each dbcolMonedas As Double In colMonedas
                                    If dbcolMonedas = dbBase Then
                                        resdbBaseGeneral = dbBase
                                        resdbTipoIVAGeneral = cteTipoIVAGeneral
                                        resdbTotalGeneral = _DatosInter.TotalMasAlto
                                        resdbImpIVAGeneral = resdbTotalGeneral - resdbBaseGeneral
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Signs are restored from the negative amounts. If the negated total is among
                    ' them, the total becomes negative. Each bucket whose negated base or VAT is
                    ' among them has both base and VAT negated, while its total is left as is. For
                    ' example, a total of 121.00 with -121 recorded becomes -121.00.
                    ColUniqueMonedas = m_colmonedasnegativas
                    ColUniqueMonedas.RemoveDuplicados()
                    For Each dbPorcentaje In ColUniqueMonedas
                        If resdbTotalFactura * -1 = dbPorcentaje Then
                            resdbTotalFactura = resdbTotalFactura * -1
                            For Each dbMonedasnegativas In ColUniqueMonedas
                                If resdbBaseGeneral * -1 = dbMonedasnegativas OrElse resdbImpIVAGeneral * -1 = dbMonedasnegativas Then
                                    resdbBaseGeneral = resdbBaseGeneral * -1
                                    resdbImpIVAGeneral = resdbImpIVAGeneral * -1
                                End If
                                If resdbBaseReducido * -1 = dbMonedasnegativas OrElse resdbImpIVAReducido * -1 = dbMonedasnegativas Then
                                    resdbBaseReducido = resdbBaseReducido * -1
                                    resdbImpIVAReducido = resdbImpIVAReducido * -1
                                End If
                                If resdbBaseSuperReducido * -1 = dbMonedasnegativas OrElse resdbImpIVASuperReducido * -1 = dbMonedasnegativas Then
                                    resdbBaseSuperReducido = resdbBaseSuperReducido * -1
                                    resdbImpIVASuperReducido = resdbImpIVASuperReducido * -1
                                End If
                            Next
                            Exit For
                        End If
                    Next
                Else
                    ' A total of 0 after post-processing falls back to the highest total. Each
                    ' positive rate gets a base and VAT computed as if that whole total were taxed
                    ' at it; the bucket totals and rate fields are not written on this path.
                    resdbTotalFactura = _DatosInter.TotalMasAlto
                    If m_cteTipoIVAGeneral > 0 Then
                        resdbBaseGeneral = CImportesFacturasHelper.CalculoBaseImponibleSoloconTotal(resdbTotalFactura, m_cteTipoIVAGeneral)
                        resdbImpIVAGeneral = Math.Round(resdbTotalFactura - resdbBaseGeneral, 2)
                    End If
                    If m_cteTipoIVAReducido > 0 Then
                        resdbBaseReducido = CImportesFacturasHelper.CalculoBaseImponibleSoloconTotal(resdbTotalFactura, m_cteTipoIVAReducido)
                        resdbImpIVAReducido = Math.Round(resdbTotalFactura - resdbBaseReducido, 2)
                    End If
                    If m_cteTipoIVASuperReducido > 0 Then
                        resdbBaseSuperReducido = CImportesFacturasHelper.CalculoBaseImponibleSoloconTotal(resdbTotalFactura, m_cteTipoIVASuperReducido)
                        resdbImpIVASuperReducido = Math.Round(resdbTotalFactura - resdbBaseSuperReducido, 2)
                    End If
                End If
            Else
                ' No pair fitted under any rate, so the result is built entirely from
                ' _DatosInter.TotalMasAlto, in the same way as the zero-total case above.
                resdbTotalFactura = _DatosInter.TotalMasAlto
                If m_cteTipoIVAGeneral > 0 Then
                    resdbBaseGeneral = CImportesFacturasHelper.CalculoBaseImponibleSoloconTotal(resdbTotalFactura, m_cteTipoIVAGeneral)
                    resdbImpIVAGeneral = Math.Round(resdbTotalFactura - resdbBaseGeneral, 2)
                End If
                If m_cteTipoIVAReducido > 0 Then
                    resdbBaseReducido = CImportesFacturasHelper.CalculoBaseImponibleSoloconTotal(resdbTotalFactura, m_cteTipoIVAReducido)
                    resdbImpIVAReducido = Math.Round(resdbTotalFactura - resdbBaseReducido, 2)
                End If
                If m_cteTipoIVASuperReducido > 0 Then
                    resdbBaseSuperReducido = CImportesFacturasHelper.CalculoBaseImponibleSoloconTotal(resdbTotalFactura, m_cteTipoIVASuperReducido)
                    resdbImpIVASuperReducido = Math.Round(resdbTotalFactura - resdbBaseSuperReducido, 2)
                End If
            End If
            ' Any exception is absorbed by the empty Catch. The function then reaches End Function
            ' and returns False, and any result fields already written keep their values.
            Return bRespuesta
        Catch ex As Exception

        End Try

    End Function

    '-----------------------------------------------------------------------------------------------'
    '-----------------------------------------------------------------------------------------------'
    '-----------------------------------------------------------------------------------------------'
    Public Sub InicializarImportesCero()
        ' Resets every result field to 0, the value ProcesarMonedas reads as an empty bucket, and
        ' clears the dates, numbers, amounts, negative amounts and percentages. The supplier
        ' dictionaries, rate constants, retention rate and exempt flag keep their values. If a
        ' Clear fails, the empty Catch skips the remaining steps, so the exempt base and retention
        ' can stay from the previous invoice.
        Try
            m_resdbBaseGeneral = Nothing
            m_resdbTipoIVAGeneral = Nothing
            m_resdbImpIVAGeneral = Nothing
            m_resdbTotalGeneral = Nothing
            m_resdbBaseReducido = Nothing
            m_resdbTipoIVAReducido = Nothing
            m_resdbImpIVAReducido = Nothing
            m_resdbTotalReducido = Nothing
            m_resdbBaseSuperReducido = Nothing
            m_resdbTipoIVASuperReducido = Nothing
            m_resdbImpIVASuperReducido = Nothing
            m_resdbTotalSuperReducido = Nothing
            m_resdbTotalFactura = Nothing
            m_colPorcentajes.Clear()
            m_colFechas.Clear()
            m_colNumeros.Clear()
            m_colMonedas.Clear()
            m_colmonedasnegativas.Clear()
            _resdbBaseExenta = Nothing
            _resdbImporteRetencion = Nothing
        Catch ex As Exception

        End Try

    End Sub
    '-------------------------------------------------------------------------------------------'
    Public Sub ProcesarTxtSoloProveedorOCR(ByVal strtexto As String)
        MsgBox("Sin Hacer")
    End Sub
    '-------------------------------------------------------------------------------------------'
    Public Sub ProcesarTxtSoloMonedasOCR(ByVal strtexto As String)
        MsgBox("Sin Hacer")
    End Sub
    '---------------------------------------------------------
    Private Function CalcularRetencion(ByVal dbBaseImponible As Double, ByVal NumeroBases As Integer) As Double
        ' Procesamos si solo hay un tipo de retencion
        If cteTipoRetencion > 0 AndAlso NumeroBases = 1 Then
            ' Withholding is applied per pair only with a positive rate and exactly one candidate
            ' rate. For example, a base of 250.00 at 19% gives 47.50; any other case gives 0.
            Return Math.Round(dbBaseImponible * cteTipoRetencion / 100, 2)
        Else
            Return 0
        End If
    End Function
    '---------------------------------------------------------------------------------------------
    Private Function CalcularRetencionMultiplesBases(ByVal dbBaseImponibleTotal As Double) As Double
        ' Withholding on the summed bases of all buckets, applied whenever the rate is positive;
        ' bases of 100.00 and 50.00 at 19% give 28.50.
        If cteTipoRetencion > 0 Then
            Return Math.Round(dbBaseImponibleTotal * cteTipoRetencion / 100, 2)
        Else
            Return 0
        End If
    End Function
    '-------------------------------------------------------------------------------------------'
    Private Function CalcularEncontrarBaseExenta(ByVal dbBaseImponible As Double, ByVal dImporteIva As Double, ByVal dImporteRetencion As Double, ByRef dImporteTotal As Double) As Double
        'Buscamos la Base si sabemos que existe bebido a que el tipo de retencion es mayor de 0
        ' Si no esta cargada el total de la factura ya que podria existit la situcion siguiente
        ' Base + iva - Retencion = Total y el total sea Menor de la Base de la Factura
        Dim colMonedasFactura As New ColCadenasDiccionario
        ' dBaseTotal is the given base minus VAT minus retention. An amount equal to it is
        ' remembered. For a larger amount, the gap rounded to cents is accepted as the exempt base
        ' if the gap itself is also an amount; the ByRef total is then set to gap plus dBaseTotal
        ' and the gap is returned. For example, base 100.00, VAT 21.00 and retention 19.00 give
        ' 60.00, and amounts 90.00 and 30.00 yield exempt base 30.00 and total 90.00.
        colMonedasFactura = m_colMonedas
        Dim colAuxMonedas As New ColCadenasDiccionario
        colAuxMonedas = m_colMonedas
        Dim dBaseTotal As Double = 0
        Dim dbaseteorica As Double = 0
        Dim dBaseExenta As Double = 0
        ' Both loops walk m_colMonedas, so the first amount in its order that produces a matching
        ' gap decides the result.
        For Each dMoneda1 As Double In colMonedasFactura
            dBaseTotal = dbBaseImponible - dImporteIva - dImporteRetencion
            If dMoneda1 = dBaseTotal Then
                dbaseteorica = dBaseTotal
            Else
                If dMoneda1 > dBaseTotal Then
                    dBaseExenta = Math.Round(dMoneda1 - dBaseTotal, 2)
                    For Each dMoneda2 As Double In colAuxMonedas
                        If Math.Round(dMoneda2, 2) = dBaseExenta Then
                            dImporteTotal = dBaseExenta + dBaseTotal
                            Return dBaseExenta
                        End If
                    Next
                End If
            End If
        Next
        ' If no gap matched but an amount equal to dBaseTotal above 0 was seen, that amount
        ' becomes the total and the exempt base is 0.
        If dbaseteorica > 0 Then
            dImporteTotal = dbaseteorica
            Return 0

        End If
    End Function
End Class
