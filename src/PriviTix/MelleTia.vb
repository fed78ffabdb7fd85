' Wraps an external OCR engine and queries over its JSON result. usezalvaLin decrypts the
' configured subscription key and builds a new obmezaProcessOCR for each image. It runs doOCRBMP,
' maps the engine's status onto its own three-value result, and reads text from ResultadoString.
' usemelleTia takes an OCR JSON result and answers queries through obmezaConsultas, such as the
' text inside rectangles or the rectangle of a word. It also shows JSON or text in FormVisorTexto.
' ResultJsonPagOcrCognitivo pairs a page number with one such query object.
Imports zalvaLin
Imports zalvaLin.obmezaProcessOCR
Imports melleTia
Imports TorneTra.Utilities

''' <summary>
''' Para recuperar json pag en el reconocimiento de documento identidad
''' </summary>
Public Class ResultJsonPagOcrCognitivo
    ''' <summary>
    ''' Pairs a page number with the usemelleTia query object built for that page's OCR result.
    ''' </summary>
    Public Structure ResultJsonPageOCR
        Dim pagina As Integer
        Dim ResultJsonOCR As usemelleTia
    End Structure

End Class
''' <summary>
''' Clase Obmeza OCRCognitivo de uso interno
''' </summary>
Friend Class usezalvaLin
    ''' <summary>
    ''' Both values are read from the global configuration when the object is created. The key is
    ''' run through M_Encriptar.Decriptar on every HacerOCR call, not here.
    ''' </summary>
    Private _SubscriptionKey As String = PriviTix.DLLCOM.CUserFact.m_Configuracion.OcrCognitivoKey
    Private _SubscriptionExtremo As String = PriviTix.DLLCOM.CUserFact.m_Configuracion.OcrCognitivoExtremo
    Private _ResultadoTxt As String
    ''' <summary>
    ''' Replaced by each HacerOCR call, so it always holds the engine, status and result of the last
    ''' image. ProcesarOcrBMP, ProcesarOcrListaBMP and JsonOCrCompleto all read it.
    ''' </summary>
    Private _ProcesarOCr As zalvaLin.obmezaProcessOCR
    Private _JsonOcrCompleto As zalvaLin.obmezaProcessOCR.OCRcognitive
    ''' <summary>
    ''' Status of the last HacerOCR call. Before any call it is Ok, the enum's zero value.
    ''' </summary>
    Private _OcrIsSuccesfull As EnumResultOCRCognitive

    Public Enum EnumResultOCRCognitive
        Ok = 0
        NoLeido = 1
        ErrorServicio = 2
    End Enum

    Public Property ResultadoTxt As String
        Get
            Return _ResultadoTxt
        End Get
        Set(value As String)
            _ResultadoTxt = value
        End Set
    End Property
    Public Property ProcesarOCr As obmezaProcessOCR
        Get
            Return _ProcesarOCr
        End Get
        Set(value As obmezaProcessOCR)
            _ProcesarOCr = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the result again from _ProcesarOCr on every access, so HacerOCR must have run first;
    ''' until then _ProcesarOCr is Nothing.
    ''' </summary>
    Public ReadOnly Property JsonOCrCompleto As obmezaProcessOCR.OCRcognitive
        Get
            _JsonOcrCompleto = _ProcesarOCr.ResultadoJson
            Return _JsonOcrCompleto
        End Get
    End Property
    Public Property OcrIsSuccesfull As EnumResultOCRCognitive
        Get
            Return _OcrIsSuccesfull
        End Get
        Set(value As EnumResultOCRCognitive)
            _OcrIsSuccesfull = value
        End Set
    End Property

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Hace OCR y lo pone en el portapapeles
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ProcesarOcrConResultadoAlPortapapeles(ByVal img As System.Drawing.Bitmap) As String
        Dim strTexto As String = String.Empty
        Try
            ' The text goes to the clipboard even when OCR failed, in which case it is empty. Any
            ' exception is swallowed, and the text read so far is still returned.
            strTexto = ProcesarOcrBMP(img)
            ClipboardUtilities.ClipboardSetText(strTexto)

        Catch ex As Exception

        End Try
        Return strTexto
    End Function
    ''' <summary>
    ''' Lee el texto de un bitmap y retorna el texto OCR
    ''' </summary>
    ''' <param name="img"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ProcesarOcrBMP(ByVal img As System.Drawing.Bitmap) As String
        Dim strTexto As String = String.Empty
        Try

            HacerOCR(img)

            ' Only Ok yields text. NoLeido and ErrorServicio both return an empty string, so the
            ' caller can tell them apart only through OcrIsSuccesfull.
            If _OcrIsSuccesfull = EnumResultOCRCognitive.Ok Then
                strTexto = _ProcesarOCr.ResultadoString
            End If

        Catch ex As Exception

        End Try
        Return strTexto
    End Function

    Public Function ProcesarOcrListaBMP(BMPimages As List(Of Bitmap)) As List(Of String)
        Dim ListaOCr As New List(Of String)
        Try
            ' Each image gets its own engine through HacerOCR. An image whose status is neither
            ' ProOk nor SinTexto adds no entry, so the list can be shorter than BMPimages. An
            ' exception ends the loop and returns the entries collected so far.
            For i = 0 To BMPimages.Count - 1
                Me.HacerOCR(BMPimages.Item(i))
                If _ProcesarOCr.ProcessStatus = zalvaLin.obmezaProcessOCR.EnumResultOCRCognitive.ProOk Then
                    ListaOCr.Add(Me._ProcesarOCr.ResultadoString)
                ElseIf _ProcesarOCr.ProcessStatus = zalvaLin.obmezaProcessOCR.EnumResultOCRCognitive.SinTexto Then
                    ListaOCr.Add(String.Empty)
                End If
            Next
        Catch ex As Exception

        End Try

        Return ListaOCr
    End Function
    ''' <summary>
    ''' Realiza el OCR de una Img
    ''' </summary>
    ''' <param name="img"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HacerOCR(ByVal img As System.Drawing.Bitmap) As Boolean
        Dim vok As Boolean = False
        Try
            ' The key is decrypted and a fresh engine is built on every call, so no state carries
            ' over from a previous image.
            Dim Key As String = M_Encriptar.Decriptar(Me._SubscriptionKey, "")
            _ProcesarOCr = New obmezaProcessOCR(Key, Me._SubscriptionExtremo)
            ' A demo key shows the warning on every call, but OCR still goes ahead with that key.
            If Key.Equals(Demo.Key) Then
                PriviTix.DLLCOM.CUserFact.MensajesError = "Está usando una clave de Demo. NO puede usarla en producción y está limitada a 500 transacciones al mes."
                M_Global.MostrarErrores()
            End If

            ' When doOCRBMP returns False, SinTexto maps to NoLeido and every other engine status
            ' maps to ErrorServicio.
            vok = _ProcesarOCr.doOCRBMP(img)
            If vok = False Then
                Select Case _ProcesarOCr.ProcessStatus
                    Case obmezaProcessOCR.EnumResultOCRCognitive.SinTexto
                        _OcrIsSuccesfull = EnumResultOCRCognitive.NoLeido
                    Case obmezaProcessOCR.EnumResultOCRCognitive.ErrorServicio
                        _OcrIsSuccesfull = EnumResultOCRCognitive.ErrorServicio
                    Case obmezaProcessOCR.EnumResultOCRCognitive.NoOCrIniciado
                        _OcrIsSuccesfull = EnumResultOCRCognitive.ErrorServicio
                    Case obmezaProcessOCR.EnumResultOCRCognitive.ClaveExpirada
                        _OcrIsSuccesfull = EnumResultOCRCognitive.ErrorServicio
                    Case obmezaProcessOCR.EnumResultOCRCognitive.MensageError
                        _OcrIsSuccesfull = EnumResultOCRCognitive.ErrorServicio
                    Case Else
                        _OcrIsSuccesfull = EnumResultOCRCognitive.ErrorServicio
                End Select
            Else
                _OcrIsSuccesfull = EnumResultOCRCognitive.Ok

            End If
        Catch ex As Exception
            ' On an exception _OcrIsSuccesfull is set to ErrorServicio.
            _OcrIsSuccesfull = EnumResultOCRCognitive.ErrorServicio
            vok = False
        End Try
        Return vok
    End Function
End Class
''' <summary>
''' Para leer los Json y realizar consultas
''' </summary>
Public Class usemelleTia
    Private _JsonOcrCompleto As zalvaLin.obmezaProcessOCR.OCRcognitive
    Private _ConsultasJson As melleTia.obmezaConsultas
    ''' <summary>
    ''' Retorna o establece el resultado Json del OCR
    ''' </summary>
    Public Property JsonOCrCompleto As obmezaProcessOCR.OCRcognitive
        Get
            Return _JsonOcrCompleto
        End Get
        Set(value As obmezaProcessOCR.OCRcognitive)
            _JsonOcrCompleto = value
        End Set
    End Property
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' This constructor leaves _ConsultasJson as Nothing, and assigning JsonOCrCompleto later
        ' does not create it. LeerTextoZona then returns empty and FindRectanguloPorValor returns
        ' an empty Rectangle.
        Me._JsonOcrCompleto = New OCRcognitive
    End Sub
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="ResulOcrJsonActual"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ResulOcrJsonActual As OCRcognitive)
        _JsonOcrCompleto = ResulOcrJsonActual
        ' The query object is built once from this result. Setting JsonOCrCompleto afterwards does
        ' not rebuild it, so queries keep using the result passed here.
        _ConsultasJson = New melleTia.obmezaConsultas(_JsonOcrCompleto)
    End Sub
    Public Function LeerTextoZona(ByVal rectZonas As Rectangle) As String
        Dim strTextoLeido As String = String.Empty
        ' Without a result or a query object, the method returns an empty string instead of
        ' querying.
        If IsNothing(_JsonOcrCompleto) OrElse IsNothing(_ConsultasJson) Then Return strTextoLeido
        strTextoLeido = _ConsultasJson.GetLineTextIncludedInRectangle(rectZonas)
        Return strTextoLeido
    End Function
    Public Function LeerTextoPortapapeles(ByVal rectZonas As Rectangle) As String
        Dim strTextoLeido As String = String.Empty
        ' Unlike LeerTextoZona there is no Nothing check here, so an object built with the
        ' parameterless constructor throws at this call.
        strTextoLeido = _ConsultasJson.GetLineTextIncludedInRectangle(rectZonas)
        ' An empty match is replaced by a message, so the clipboard and the return value are never
        ' empty. Callers cannot tell the message from read text by emptiness.
        If String.IsNullOrEmpty(strTextoLeido) Then
            strTextoLeido = "No se podido copiar texto al portapapeles"
        End If
        ClipboardUtilities.ClipboardSetText(strTextoLeido)
        Return strTextoLeido
    End Function
    ''' <summary>
    ''' Leetodas la zonas de una lista de zonas
    ''' </summary>
    ''' <param name="listRec"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LeerListaZonas(ByVal listRec As List(Of Rectangle)) As List(Of String)
        Dim ListTextoZona As New List(Of String)
        Try
            ' The inner catch adds an empty string for a failing zone, so the result keeps one
            ' entry per rectangle in input order. For example, three rectangles where the second
            ' throws give {text, "", text}.
            For Counter = 0 To listRec.Count - 1
                Try
                    ListTextoZona.Add(LeerTextoZona(listRec.Item(Counter)))
                Catch exZona As Exception
                    ListTextoZona.Add(String.Empty)
                End Try
            Next
        Catch ex As Exception

        End Try

        Return ListTextoZona
    End Function
    ''' <summary>
    ''' Abre un visor con el resultado las zonmas 
    ''' </summary>
    Public Function AbrirVisorJson() As Boolean
        Dim vok As Boolean = False
        Try
            ' Any failure while loading or showing the viewer is reported in a message box, and
            ' the method then returns False.
            Dim frm As New FormVisorTexto
            frm.AbrirTextoJson(_JsonOcrCompleto)
            frm.ShowDialog()
            vok = True
        Catch ex As Exception
            MessageBox.Show("Error Abrir Visor Texto:" + ex.Message, "Error al cargar el resultado", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        Return vok
    End Function
    Public Function AbrirVisorString(ByVal s As String) As Boolean
        Dim vok As Boolean = False
        Try
            Dim frm As New FormVisorTexto
            frm.AbrirTextoString(s)
            frm.ShowDialog()
            vok = True
        Catch ex As Exception
            MessageBox.Show("Error Abrir Visor Texto:" + ex.Message, "Error al cargar el resultado", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        Return vok
    End Function
    ''' <summary>
    ''' Retorna el rectangulo de una zona de texto
    ''' </summary>
    ''' <param name="svalor"></param>
    ''' <param name="vok">Si encontro texto = True</param>
    ''' <returns>Rectangulo del texto localizado</returns>
    ''' <remarks></remarks>
    Public Function FindRectanguloPorValor(svalor As String, ByRef vok As Boolean, Ultima As Boolean) As Rectangle
        Try
            ' This early return leaves vok untouched, so it keeps whatever value the caller passed
            ' in.
            If IsNothing(_ConsultasJson) Then Return New Rectangle
            ' The result is assigned through the function name. If an exception occurs, the
            ' message box is shown and the default empty Rectangle is returned.
            FindRectanguloPorValor = _ConsultasJson.FindFirstWordRectangle(svalor, Ultima)
            vok = _ConsultasJson.IsResultOK
        Catch ex As Exception
            MessageBox.Show("Error al buscar Zona Texto:" + ex.Message, "Error al buscar zona", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function

End Class
