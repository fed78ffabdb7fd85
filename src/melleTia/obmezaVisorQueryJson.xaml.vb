' Shows text in a web browser control by building an HTML string and passing it to
' NavigateToString. AbrirHtml places each recognised OCR word as an absolutely positioned div
' taken from its bounding box, AbrirString puts each text line in its own div, and AbrirHtmlString
' shows given markup as it is. Each public method returns True on success; on any exception it
' shows the message in a box and returns False.
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports zalvaLin

Public Class obmezaVisorQueryJson
    Inherits UserControl
    ''' <summary>
    ''' Reads a comma-separated box as X, Y, width and height in that order, converting each part to
    ''' an integer; fewer than four parts or a non-numeric part throws.
    ''' </summary>
    Private Function createBoundingFromString(str As String) As Drawing.Rectangle
        Dim ar = str.Split(",")
        Return New Drawing.Rectangle(ar(0), ar(1), ar(2), ar(3))
    End Function

    Public Function AbrirHtml(p As zalvaLin.obmezaProcessOCR.OCRcognitive) As Boolean
        Dim res As Boolean = False
        Try
            CargarHtml(p)
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Abrir Html", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
        Return res
    End Function

    Public Function AbrirHtmlString(p As String) As Boolean
        Dim res As Boolean = False
        Try
            mewebrowser.NavigateToString(p)
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Abrir Html", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
        Return res
    End Function

    Public Function AbrirString(p As String) As Boolean
        Dim res As Boolean = False
        Try
            Dim lines() As String
            ' Separators are tried in turn, and the next one is used only when the previous split
            ' left a single piece; text with none of them becomes one div.
            lines = p.Split(vbCr)
            If lines.Count = 1 Then
                lines = p.Split(vbNewLine)
                If lines.Count = 1 Then
                    lines = p.Split(vbLf)
                End If
            End If
            Dim html As New Text.StringBuilder()
            html.AppendLine("<html>")
            html.AppendLine(String.Format("{0}<body>", vbTab))
            For lineIndex = 0 To lines.GetUpperBound(0)
                html.AppendLine(String.Format("{0}{1}<div>{2}</div>", vbTab, vbTab, System.Net.WebUtility.HtmlEncode(lines(lineIndex))))
            Next
            html.AppendLine(String.Format("{0}</body>", vbTab))
            html.AppendLine("</html>")
            mewebrowser.NavigateToString(html.ToString())
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Abrir String", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' p is late bound, so regions, lines, words, boundingBox and text are resolved at run time,
    ''' and any failure lands in AbrirHtml's handler.
    ''' </summary>
    Private Sub CargarHtml(p As Object)
        Dim html As New Text.StringBuilder()
        html.AppendLine("<html>")
        html.AppendLine("<head><meta charset=""UTF-8""></head>")
        html.AppendLine(String.Format("{0}<body>", vbTab))
        For Each r In p.regions
            For Each l In r.lines
                Dim line As New Documents.Bold()
                For Each w In l.words
                    Dim bb = createBoundingFromString(w.boundingBox)
                    ' A box of "10,20,50,15" gives top:20;left:10;font-size:15px, so the box
                    ' height sets the font size; the word text is HTML-encoded first.
                    html.AppendLine(String.Format("{0}{1}<div style=""position:absolute;top:{2};left:{3};font-size:{4}px"">{5}</div>", vbTab, vbTab, bb.Top, bb.Left, bb.Height, System.Net.WebUtility.HtmlEncode(CStr(w.text))))
                Next
            Next
        Next
        html.AppendLine(String.Format("{0}</body>", vbTab))
        html.AppendLine("</html>")
        mewebrowser.NavigateToString(html.ToString())
    End Sub

End Class
