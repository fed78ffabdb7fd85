' Answers queries against a parsed OCR result supplied to the constructor, which holds regions
' that contain lines, which in turn contain words, each with a comma-separated bounding box. The
' queries return all word texts, the text that falls inside a rectangle (as single words, as
' grouped rows, or as one multi-line string), and the boxes where a search string occurs. Every
' query records success in the shared IsResultOK flag and copies an exception message into
' MensajeError, so a caller should read the flag right after each call. The single-string and
' single-rectangle queries are built on top of the list queries and rely on the flag those calls
' leave behind.
Imports System.Drawing
Imports Microsoft.VisualBasic.ApplicationServices
Imports zalvaLin.obmezaProcessOCR

<ComClass(obmezaConsultas.ClassId, obmezaConsultas.InterfaceId, obmezaConsultas.EventsId)>
Public Class obmezaConsultas

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Friend Const ClassId As String = "E080ADA4-FC5E-4E52-B113-F1EB3B61A5BB"
    Friend Const InterfaceId As String = "7B549F6F-ADFC-410A-9DA8-457BD000597C"
    Friend Const EventsId As String = "741A8DFC-3F99-4710-A8DD-7C9EBFE89972"
#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Private _ResultadoJson As OCRcognitive
    Private _ResultadoError As Boolean
    ''' <summary>
    ''' Overwritten by each query, so it only describes the most recent call; callers must read it
    ''' before making the next call.
    ''' </summary>
    Private _IsResultOK As Boolean
    Public Property IsResultOK As Boolean
        Get
            Return _IsResultOK
        End Get
        Set(value As Boolean)
            _IsResultOK = value
        End Set
    End Property

    ''' <summary>
    ''' Set only when an exception is caught and never cleared, so after a later successful call it
    ''' can still hold an older message.
    ''' </summary>
    Private _MensajeError As String

    Public Property MensajeError As String
        Get
            Return _MensajeError

        End Get
        Set(value As String)
            _MensajeError = value
        End Set
    End Property
    ''' <summary>
    ''' Every query reads from this stored object; if it or its regions are Nothing, each query
    ''' catches the exception and reports failure through the flag.
    ''' </summary>
    Public Sub New(ByVal ResultadoJsonOCR As OCRcognitive)
        _ResultadoJson = ResultadoJsonOCR

    End Sub
    ''' <summary>
    ''' Flattens regions, lines and words in document order; on any exception it returns Nothing
    ''' rather than an empty array.
    ''' </summary>
    Public Function TodasLasPalabaras() As String()
        Try
            Dim palabras = _ResultadoJson.regions.SelectMany(Function(x) x.lines).SelectMany(Function(y) y.words).Select(Function(x) x.text).ToArray
            _IsResultOK = True
            Return palabras
        Catch ex As Exception
            _MensajeError = ex.Message
            _IsResultOK = False
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' A word qualifies if its top-left corner lies inside Rect or its box overlaps Rect, and
    ''' results are sorted by Y, then X, to give reading order.
    ''' </summary>
    Public Function GetTextIncludedInRectangle(Rect As Rectangle) As List(Of String)

        Dim ResultadoLista As New List(Of String)
        Try
            Dim Reslt As IEnumerable(Of Word) = _ResultadoJson.regions.SelectMany(Function(x) x.lines).SelectMany(Function(y) y.words)
            ' An empty word set only clears the flag; execution continues, and the next check
            ' returns the empty list.
            If Reslt.Count = 0 Then
                _IsResultOK = False
            End If

            Dim reslt2 = Reslt.Where(Function(x) (Rect.Contains(createBoundingFromString(x.boundingBox).X, createBoundingFromString(x.boundingBox).Y) OrElse Rect.IntersectsWith(createBoundingFromString(x.boundingBox))))
            If reslt2.Count = 0 Then
                _IsResultOK = False
                Return ResultadoLista
            End If
            Dim Resultado = reslt2.OrderBy(Function(x) createBoundingFromString(x.boundingBox).Y).ThenBy(Function(y) createBoundingFromString(y.boundingBox).X)
            For Each oWord In Resultado
                ResultadoLista.Add(oWord.text)
            Next
            _IsResultOK = True

        Catch ex As Exception
            _MensajeError = ex.Message
            _IsResultOK = False
        End Try
        Return ResultadoLista
    End Function

    ''' <summary>
    ''' Expects "left,top,width,height"; for example, "10,20,30,40" gives a rectangle from (10,20)
    ''' to (40,60). Missing parts or non-numeric parts throw, and the public callers catch that
    ''' exception.
    ''' </summary>
    Private Function createBoundingFromString(str As String) As Rectangle
        Dim strArray() As String = str.Split(",")
        Return New Rectangle(CInt(strArray(0)), CInt(strArray(1)), CInt(strArray(2)), CInt(strArray(3)))
    End Function
    ''' <summary>
    ''' Selects lines the same way words are selected, then merges neighbouring lines into one row
    ''' and keeps only words whose top-left corner lies inside Rect.
    ''' </summary>
    Public Function GetListLineTextIncludedInRectangle(Rect As Rectangle) As List(Of String)

        Dim ResultadoLista As New List(Of String)
        Try
            Dim Reslt As IEnumerable(Of [Line]) = _ResultadoJson.regions.SelectMany(Function(x) x.lines)
            If Reslt.Count = 0 Then
                _IsResultOK = False
            End If

            Dim reslt2 = Reslt.Where(Function(x) (Rect.Contains(createBoundingFromString(x.boundingBox).X, createBoundingFromString(x.boundingBox).Y) OrElse Rect.IntersectsWith(createBoundingFromString(x.boundingBox))))
            If reslt2.Count = 0 Then
                _IsResultOK = False
                Return ResultadoLista
            End If
            Dim Resultado = reslt2.OrderBy(Function(x) createBoundingFromString(x.boundingBox).Y).ThenBy(Function(y) createBoundingFromString(y.boundingBox).X)
            'ahora agrupamos por renglon
            _IsResultOK = False
            ResultadoLista = New List(Of String)

            Dim oLine1 As [Line]
            Dim oLine2 As [Line]

            Dim ContinuaRenglon As Boolean = False
            Dim CadenaPegada As String = ""


            ' Lines whose top edges differ by less than 4 pixels count as one row. For example,
            ' with tops at 100, 102 and 130, the first two are joined and the row is emitted when
            ' the third starts a new one.
            For i = 0 To Resultado.Count - 1

                oLine1 = Resultado.ElementAtOrDefault(i)

                If i + 1 <= Resultado.Count - 1 Then
                    oLine2 = Resultado(i + 1)
                    Dim ARect As Rectangle = createBoundingFromString(oLine1.boundingBox)
                    Dim BRect As Rectangle = createBoundingFromString(oLine2.boundingBox)
                    If Math.Abs(ARect.Y - BRect.Y) < 4 Then
                        ContinuaRenglon = True
                    Else
                        ContinuaRenglon = False
                    End If
                Else
                    ContinuaRenglon = False
                End If



                ' Words from continued lines keep accumulating in CadenaPegada, each with a
                ' leading space that Trim removes when the row is added.
                For Each oWord In oLine1.words
                    Dim RctWord As Rectangle = createBoundingFromString(oWord.boundingBox)
                    If Rect.Contains(RctWord.X, RctWord.Y) Then
                        CadenaPegada &= " " & oWord.text
                    End If

                Next

                ' A row is emitted only when the next line starts a new row or this is the last
                ' line.
                If Not (String.IsNullOrEmpty(CadenaPegada) OrElse ContinuaRenglon) Then
                    ResultadoLista.Add(CadenaPegada.Trim)
                    CadenaPegada = ""
                End If

            Next

            If ResultadoLista.Count > 0 Then
                _IsResultOK = True
            End If

        Catch ex As Exception
            _MensajeError = ex.Message
            _IsResultOK = False
        End Try
        Return ResultadoLista
    End Function
    Public Function GetLineTextIncludedInRectangle(Rect As Rectangle) As String
        Dim Resultado As String = String.Empty
        Try
            ' The flag is cleared first, and the inner call then sets it; the row strings are
            ' joined with newlines.
            _IsResultOK = False
            Dim ResultadoLista As New List(Of String)
            ResultadoLista = GetListLineTextIncludedInRectangle(Rect)
            If ResultadoLista.Count = 0 Then

                _IsResultOK = False
                Return Resultado

            End If

            For Each renglon In ResultadoLista
                If Resultado = String.Empty Then
                    Resultado = renglon
                Else
                    Resultado &= vbNewLine & renglon
                End If

            Next

        Catch ex As Exception
            _MensajeError = ex.Message
            _IsResultOK = False
        End Try
        Return Resultado
    End Function
    ''' <summary>
    ''' The search first tries individual words and falls back to whole lines only when no word
    ''' matches, returning line boxes in that case.
    ''' </summary>
    Public Function FindListWordRectangle(spalabra As String) As List(Of Rectangle)
        Dim ResultadoLista As New List(Of Rectangle)
        Try
            Dim Reslt As IEnumerable(Of Word) = _ResultadoJson.regions.SelectMany(Function(x) x.lines).SelectMany(Function(y) y.words)

            If Reslt.Count = 0 Then
                _IsResultOK = False
                Return ResultadoLista
            End If


            ' partimos de hay que solo cuenta la palabba no importa su localizacion

            Dim reslt2 = Reslt.Where(Function(x) (x.text.Contains(spalabra) OrElse x.text = spalabra OrElse x.text.Replace(" ", "") = spalabra.Trim))
            ResultadoLista = reslt2.Select(Function(y) createBoundingFromString(y.boundingBox)).ToList
            If ResultadoLista.Count > 0 Then
                _IsResultOK = True
                Return ResultadoLista
            Else
                'busquemos dentro de las lineas
                _IsResultOK = False
                Dim Reslt3 As IEnumerable(Of [Line]) = _ResultadoJson.regions.SelectMany(Function(x) x.lines)
                If Reslt3.Count = 0 Then
                    _IsResultOK = False
                Else

                    ' Each line's words are joined with their spaces removed, so a search text
                    ' split across words can still match; for example, "AB" and "C12" give
                    ' "ABC12", which contains "BC1".
                    For Each renglon In Reslt3
                        Dim linea As String = ""

                        For Each palabra In renglon.words
                            linea &= palabra.text.Replace(" ", "")

                        Next
                        linea = linea.Trim

                        If linea.Contains(spalabra) OrElse linea = spalabra Then
                            ResultadoLista.Add(createBoundingFromString(renglon.boundingBox))
                            _IsResultOK = True
                        End If

                    Next

                End If

            End If

        Catch ex As Exception
            _MensajeError = ex.Message
            _IsResultOK = False
        End Try
        Return ResultadoLista
    End Function

    ''' <summary>
    ''' Ultima picks the last match instead of the first, in document order rather than sorted
    ''' order. When nothing matches, the function ends without a Return and so gives the default,
    ''' empty Rectangle.
    ''' </summary>
    Public Function FindFirstWordRectangle(spalabra As String, Ultima As Boolean) As Rectangle
        Try
            Dim ResultadoLista As List(Of Rectangle) = FindListWordRectangle(spalabra)
            If _IsResultOK Then
                If Ultima Then
                    Return ResultadoLista.LastOrDefault
                Else
                    Return ResultadoLista.FirstOrDefault
                End If
            End If

        Catch ex As Exception
            _MensajeError = ex.Message
            _IsResultOK = False
        End Try

    End Function

End Class
