' Wraps one form-recognizer result together with a prideRix.obmezaQuery built over it, and passes
' text, HTML, zone-reading and word-search requests on to that query. Shared helpers copy
' recognizer line items to and from DLLCOM invoice detail collections, clone them, or turn them
' into all-text rows for display. The parameterless constructor leaves both the result and the
' query as Nothing. In that case LeerTextoZona and the Find methods return empty values, while the
' other delegating methods and LineasDetalleEspanol need the constructor that takes a result.
Imports System.Drawing

Public Class UseQueryFormRecognizer
    Private _ResultadoDatos As ObmezaFormRecognizerModel
    Public Property ResultadoDatos As ObmezaFormRecognizerModel
        Get
            Return _ResultadoDatos
        End Get
        Set(value As ObmezaFormRecognizerModel)

        End Set
    End Property

    Private _ConsultasJson As prideRix.obmezaQuery

    Private _LineasDetalleEspanol As List(Of cLineaDetalleEspannolString)

    ''' <summary>
    ''' The getter rebuilds the list from the recognizer result on every read, so a list assigned
    ''' through the setter is replaced the next time it is read.
    ''' </summary>
    Public Property LineasDetalleEspanol As List(Of cLineaDetalleEspannolString)
        Get
            MatchLineasDetalleOCRToLineasDetalleEspannolString()
            Return _LineasDetalleEspanol
        End Get
        Set(value As List(Of cLineaDetalleEspannolString))
            _LineasDetalleEspanol = value
        End Set
    End Property
    Public Sub New()

        'Constructor sin parametros para el Crystal Report
        _ResultadoDatos = Nothing
    End Sub
    Public Sub New(ByVal ResulOcrJsonActual As ObmezaFormRecognizerModel)

        _ResultadoDatos = ResulOcrJsonActual
        ' The query is created once from the result given here, and every delegating method below
        ' reads through it.
        Me._ConsultasJson = New prideRix.obmezaQuery(_ResultadoDatos)

    End Sub

    Public Function ConvertirTodosDatosFacturaToStringConceptos() As String
        Return Me._ConsultasJson.ConvertirDatosFacturaToStringEstructurado()

    End Function
    Public Function ConvertirDatosFacturaToStringConceptos() As String
        Return Me._ConsultasJson.ConvertirDatosFacturaToStringConceptos()
    End Function
    Public Function PruebaTodasLasPalabaras() As String
        Return Me._ConsultasJson.TodasLosParrafos.ToString

    End Function

    Public Function GetHTML() As String
        Return Me._ConsultasJson.ParrafosToHtml()
    End Function
    Public Function GetHTML_lINES() As String
        Return Me._ConsultasJson.LineasToHtml()
    End Function
    Public Function GetHTML_PAGElINES(ByVal pag As Integer) As String
        Return Me._ConsultasJson.LineasPaginaToHtml(pag)
    End Function
    Public Function GetHTML_WORDS() As String
        Return Me._ConsultasJson.PalabrasToHtml
    End Function
    ''' <summary>
    ''' Returns True only after the dialog has been shown and closed. Any error while loading or
    ''' showing it is reported in a message box and gives False.
    ''' </summary>
    Public Function AbrirVisorJson(ByVal pag As Integer) As Boolean
        'Abrir Form con el visor HTML de Json leido
        Dim ResOK As Boolean = False
        Try
            Dim formVisor As New FormVisorTexto
            'Cargar visor txt Json
            formVisor.AbrirTextoJsonFormRecognize(Me._ResultadoDatos, pag)

            formVisor.ShowDialog()
            ResOK = True
        Catch ex As Exception
            MessageBox.Show("Error Abrir Visor Texto:" & ex.Message, "Error al cargar el resultado", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        Return ResOK
    End Function

   
    ''' <summary>
    ''' Returns an empty string when no result is loaded. Otherwise it asks the query for the words
    ''' inside the rectangle, passing False as the second argument where the clipboard variant
    ''' passes True.
    ''' </summary>
    Public Function LeerTextoZona(ByVal rectZonas As System.Drawing.Rectangle) As String
        Dim s_res As String = String.Empty
        If IsNothing(_ResultadoDatos) Then
            Return s_res
        End If
        s_res = Me._ConsultasJson.GetPalabraTextIncludedInRectangle(rectZonas, False)
        Return s_res


    End Function

    ''' <summary>
    ''' Unlike LeerTextoZona, this has no check for missing data. When nothing is found, the
    ''' fallback message is both put on the clipboard and returned, so callers cannot detect failure
    ''' by an empty result.
    ''' </summary>
    Public Function LeerTextoPortapapeles(ByVal rectZonas As System.Drawing.Rectangle) As String
        Dim s_res As String = String.Empty


        s_res = Me._ConsultasJson.GetPalabraTextIncludedInRectangle(rectZonas, True)
        If String.IsNullOrEmpty(s_res) Then
            s_res = "No se podido copiar texto al portapapeles"
        End If

        TorneTra.Utilities.ClipboardUtilities.ClipboardSetText(s_res)
        Return s_res
    End Function
    ''' <summary>
    ''' A zone that throws gives an empty text in its place, so the list stays aligned with
    ''' listRec. Nothing for listRec gives an empty list.
    ''' </summary>
    Public Function LeerListaZonas(ByVal listRec As List(Of Rectangle)) As List(Of String)
        Dim lista As New List(Of String)
        Try
            For i = 0 To listRec.Count - 1
                Try
                    lista.Add(LeerTextoZona(listRec(i)))
                Catch exZona As Exception
                    lista.Add(String.Empty)
                End Try
            Next
        Catch ex As Exception

        End Try
        Return lista
    End Function
    ''' <summary>
    ''' vok is written only when the search runs without error. With no query, or after an
    ''' exception, vok keeps the caller's value and the rectangle returned is empty (all zeros).
    ''' Ultima is passed straight to FindFirstWordRectangle.
    ''' </summary>
    Public Function FindRectanguloPorValor(ByVal svalor As String, ByRef vok As Boolean, ByVal Ultima As Boolean) As Rectangle
        Dim vRectRes As New Rectangle
        Try
            If IsNothing(Me._ConsultasJson) Then
                Return vRectRes
            End If
            vRectRes = Me._ConsultasJson.FindFirstWordRectangle(svalor, Ultima)
            vok = Me._ConsultasJson.IsResultOK
        Catch ex As Exception
            MessageBox.Show("Error al buscar Zona Texto:" & ex.Message, "Error al buscar zona", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        Return vRectRes
    End Function

    ''' <summary>
    ''' Uses the same guards as FindRectanguloPorValor: no query or an error gives an empty
    ''' rectangle.
    ''' </summary>
    Public Function FindRectanguloPrimerParrafo() As Rectangle
        Dim vRectRes As New Rectangle
        Dim Vok As Boolean
        Try
            If IsNothing(Me._ConsultasJson) Then
                Return vRectRes
            End If
            vRectRes = Me._ConsultasJson.FindFirsRectangleParrafo()
            Vok = Me._ConsultasJson.IsResultOK
        Catch ex As Exception
            MessageBox.Show("Error al buscar Zona Texto:" & ex.Message, "Error al buscar zona", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        Return vRectRes
    End Function
    ''' <summary>
    ''' Copies the same eight fields one to one into new detail lines. Unlike ClonarLineasDetalle, a
    ''' Nothing list is not checked and makes the loop throw.
    ''' </summary>
    Public Shared Function MatchLineasDetalleOCRToLineasDetalleFactura(ByVal LineasOrigen As List(Of ObmezaFormRecognizerModel.LineItem)) As DLLCOM.ColLineasDetalle
        Dim vColRes As New DLLCOM.ColLineasDetalle

        For Each _Linea As ObmezaFormRecognizerModel.LineItem In LineasOrigen
            Dim _LineaDetalle As New DLLCOM.CLineaDetalleFactura()
            _LineaDetalle.CodigoProducto = _Linea.Codigo
            _LineaDetalle.Fecha = _Linea.Fecha
            _LineaDetalle.Descripcion = _Linea.Descripcion
            _LineaDetalle.Unidades = _Linea.Unidades
            _LineaDetalle.ImporteUnitario = _Linea.ImporteUnitario
            _LineaDetalle.Cantidad = _Linea.Cantidad
            _LineaDetalle.ImporteIva = _Linea.ImporteIva
            _LineaDetalle.Total = _Linea.Total


            vColRes.Add(_LineaDetalle)


        Next
        Return vColRes


    End Function

    ''' <summary>
    ''' This is the reverse of the mapping above over the same eight fields, so a round trip keeps
    ''' those fields and leaves any other fields of the new items at their defaults.
    ''' </summary>
    Public Shared Function MatchLineasDetalleFacturaToLineasDetalleOCR(ByVal vColRes As DLLCOM.ColLineasDetalle) As List(Of ObmezaFormRecognizerModel.LineItem)
        Dim vListRes As New List(Of ObmezaFormRecognizerModel.LineItem)

        For Each _LineaDetalle As DLLCOM.CLineaDetalleFactura In vColRes
            Dim _Linea As New ObmezaFormRecognizerModel.LineItem()
            _Linea.Codigo = _LineaDetalle.CodigoProducto
            _Linea.Fecha = _LineaDetalle.Fecha
            _Linea.Descripcion = _LineaDetalle.Descripcion
            _Linea.Unidades = _LineaDetalle.Unidades
            _Linea.ImporteUnitario = _LineaDetalle.ImporteUnitario
            _Linea.Cantidad = _LineaDetalle.Cantidad
            _Linea.ImporteIva = _LineaDetalle.ImporteIva
            _Linea.Total = _LineaDetalle.Total


            vListRes.Add(_Linea)


        Next
        Return vListRes


    End Function
    ''' <summary>
    ''' Builds the display rows afresh on each call. The OCR Cantidad lands in the Importe column.
    ''' Unidades is copied only when present; otherwise the row keeps the String.Empty set by its
    ''' constructor.
    ''' </summary>
    Public Sub MatchLineasDetalleOCRToLineasDetalleEspannolString()
        'Recibimos un listado con las lineas del OCR y lo pasamos a un listado de lineas tipo strign
        Me._LineasDetalleEspanol = New List(Of cLineaDetalleEspannolString)

        For Each _Linea As ObmezaFormRecognizerModel.LineItem In Me._ResultadoDatos.Lines()
            Dim _LineaDetalle As New cLineaDetalleEspannolString()
            _LineaDetalle.CodigoProducto = _Linea.Codigo
            _LineaDetalle.Fecha = CType(_Linea.Fecha, String)
            _LineaDetalle.Descripcion = _Linea.Descripcion
            If Not IsNothing(_Linea.Unidades) Then
                _LineaDetalle.Unidades = _Linea.Unidades
            End If
            _LineaDetalle.ImporteUnitario = CType(_Linea.ImporteUnitario, String)
            _LineaDetalle.Importe = CType(_Linea.Cantidad, String)
            _LineaDetalle.ImporteIva = CType(_Linea.ImporteIva, String)
            _LineaDetalle.Total = CType(_Linea.Total, String)


            Me._LineasDetalleEspanol.Add(_LineaDetalle)


        Next


    End Sub
    ''' <summary>
    ''' Makes a new LineItem for each source item, so assigning fields on the copies leaves the
    ''' originals untouched. A Nothing list gives an empty list rather than an error.
    ''' </summary>
    Public Shared Function ClonarLineasDetalle(ByVal LineasOrigen As List(Of ObmezaFormRecognizerModel.LineItem)) As List(Of ObmezaFormRecognizerModel.LineItem)
        Dim vListRes As New List(Of ObmezaFormRecognizerModel.LineItem)

        'Recibimos un listado con las lineas del OCR y lo pasamos a un listado de lineas tipo strign

        If IsNothing(LineasOrigen) Then
            Return vListRes
        End If

        For Each _LineaDetalle As ObmezaFormRecognizerModel.LineItem In LineasOrigen
            Dim _Linea As New ObmezaFormRecognizerModel.LineItem
            _Linea.Codigo = _LineaDetalle.Codigo
            _Linea.Fecha = _LineaDetalle.Fecha
            _Linea.Descripcion = _LineaDetalle.Descripcion
            ' Missing units are skipped, leaving the new item's Unidades at the LineItem default.
            If Not IsNothing(_LineaDetalle.Unidades) Then
                _Linea.Unidades = _LineaDetalle.Unidades
            End If
            _Linea.ImporteUnitario = _LineaDetalle.ImporteUnitario
            _Linea.Cantidad = _LineaDetalle.Cantidad
            _Linea.ImporteIva = _LineaDetalle.ImporteIva
            _Linea.Total = _LineaDetalle.Total


            vListRes.Add(_Linea)


        Next

        Return vListRes

    End Function
End Class
