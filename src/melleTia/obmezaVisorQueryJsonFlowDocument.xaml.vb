' Hosts a rich text editor that shows OCR results, plain text or a given FlowDocument, with
' handlers for bold, new, open, save and copy. CargarJson rebuilds the page layout as plain text:
' it orders words by box top and then left, and turns the gap between each word and the one before
' into newlines or tabs. Open and save choose RTF or XAML by file extension. GuardarDocumento
' serves both save buttons; the second one also opens the saved file with its associated program.
' A right-button press maps the mouse point to the word around it through WordBreaker.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents

Public Class obmezaVisorQueryJsonFlowDocument
    Inherits UserControl
    Private Function createBoundingFromString(str As String) As Drawing.Rectangle
        Dim ar = str.Split(",")
        Return New Drawing.Rectangle(ar(0), ar(1), ar(2), ar(3))
    End Function

    Public Function AbrirJson(p As zalvaLin.obmezaProcessOCR.OCRcognitive) As Boolean
        Dim res As Boolean = False
        Try
            CargarJson(p)
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Abrir Json", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
        Return res
    End Function

    Public Function AbrirString(p As String) As Boolean
        Dim res As Boolean = False
        Try
            richTextBox.Document = New FlowDocument
            richTextBox.AppendText(p)
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Abrir String", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
        Return res
    End Function

    Public Function AbrirFlowDocument(p As FlowDocument) As Boolean
        Dim res As Boolean = False
        Try
            richTextBox.Document = p
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Abrir FlowDocument", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
        Return res
    End Function


    ''' <summary>
    ''' With no selection, the caret's whole paragraph is toggled between bold and normal; with a
    ''' selection, only the selected text is toggled.
    ''' </summary>
    Private Sub cmdBold_Click(sender As Object, e As RoutedEventArgs)
        If richTextBox.Selection.Text = "" Then
            Dim currentPointer As TextPointer = richTextBox.Selection.Start

            Dim newFontWeight As FontWeight = currentPointer.Paragraph.FontWeight
            If (newFontWeight = FontWeights.Bold) Then
                newFontWeight = FontWeights.Normal
            Else
                newFontWeight = FontWeights.Bold
            End If
            currentPointer.Paragraph.FontWeight = newFontWeight
        Else
            Dim currentEditingValue As Object = richTextBox.Selection.GetPropertyValue(TextElement.FontWeightProperty)

            ' A selection that mixes weights has no single value, so the weight at the selection
            ' start is shown and nothing is changed.
            If (currentEditingValue Is DependencyProperty.UnsetValue) Then
                Dim range As New TextRange(richTextBox.Selection.Start, richTextBox.Selection.Start)
                MessageBox.Show(range.GetPropertyValue(TextElement.FontWeightProperty).ToString())
                Return
            End If

            Dim newFontWeight As FontWeight = CType(currentEditingValue, FontWeight)
            If (newFontWeight = FontWeights.Bold) Then
                newFontWeight = FontWeights.Normal
            Else
                newFontWeight = FontWeights.Bold
            End If

            richTextBox.Selection.ApplyPropertyValue(TextElement.FontWeightProperty, newFontWeight)
        End If

    End Sub


    Private Sub cmdOpen_Click(sender As Object, e As RoutedEventArgs)
        Dim openFileDialog As New Microsoft.Win32.OpenFileDialog()
        openFileDialog.Filter = "RichText Files (*.rtf)|*.rtf|XAML Files (*.xaml)|*.xaml|All Files (*.*)|*.*"

        Dim result As Boolean? = openFileDialog.ShowDialog()

        If result.GetValueOrDefault Then
            ' The range spans the whole document, so Load replaces all existing content.
            Dim range As New TextRange(richTextBox.Document.ContentStart, richTextBox.Document.ContentEnd)
            Using stream = IO.File.Open(openFileDialog.FileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                ' The extension check ignores case. Every other extension, including files picked
                ' under All Files, is parsed as XAML, as the save writes it; content that is not
                ' XAML is loaded as plain text.
                If IO.Path.GetExtension(openFileDialog.FileName).ToLower() = ".rtf" Then
                    range.Load(stream, DataFormats.Rtf)
                Else
                    Try
                        range.Load(stream, DataFormats.Xaml)
                    Catch ex As Exception
                        ' A failed XAML parse may have advanced the stream, so it is rewound
                        ' before the plain-text load.
                        stream.Position = 0
                        range.Load(stream, DataFormats.Text)
                    End Try
                End If
            End Using
        End If
    End Sub

    Private Sub cmdSave_Click(sender As Object, e As RoutedEventArgs)
        GuardarDocumento(False)
    End Sub

    Private Sub GuardarDocumento(abrirappdoc As Boolean)
        Dim saveFileDialog As New Microsoft.Win32.SaveFileDialog()
        saveFileDialog.Filter = "RichText Files (*.rtf)|*.rtf|XAML Files (*.xaml)|*.xaml|All Files (*.*)|*.*"

        Dim result As Boolean? = saveFileDialog.ShowDialog()

        If result.GetValueOrDefault Then
            Dim range As New TextRange(richTextBox.Document.ContentStart, richTextBox.Document.ContentEnd)
            ' File.Create overwrites an existing file of the same name.
            Using stream = IO.File.Create(saveFileDialog.FileName)
                ' Any extension other than .rtf is saved as XAML, which the open handler reads
                ' back as XAML.
                If IO.Path.GetExtension(saveFileDialog.FileName).ToLower() = ".rtf" Then
                    range.Save(stream, DataFormats.Rtf)
                Else
                    range.Save(stream, DataFormats.Xaml)
                End If

            End Using
            ' The file is started only after the Using block has closed the stream, so the program
            ' that opens it sees the complete content.
            If abrirappdoc Then
                System.Diagnostics.Process.Start(saveFileDialog.FileName)
            End If
        End If
    End Sub

    Private Sub cmdNew_Click(sender As Object, e As RoutedEventArgs)
        richTextBox.Document = New FlowDocument()
    End Sub


    ''' <summary>
    ''' Passing True to GetPositionFromPoint snaps to the nearest text position, so a click in empty
    ''' space still yields a pointer.
    ''' </summary>
    Private Sub richTextBox_MouseDown(sender As Object, e As Input.MouseEventArgs)
        If e.RightButton = System.Windows.Input.MouseButtonState.Pressed Then
            ' obtine rango word
            Dim WordRange As TextRange = WordBreaker.GetWordRange(richTextBox.GetPositionFromPoint(System.Windows.Input.Mouse.GetPosition(richTextBox), True))
        End If
    End Sub

    ''' <summary>
    ''' The new document gets an empty paragraph, and every later AppendText adds to the end of this
    ''' document.
    ''' </summary>
    Private Sub CargarJson(p As Object)
        Dim docjson As New FlowDocument
        docjson.Blocks.Add(New Paragraph())
        richTextBox.Document = docjson

        ' Flattens regions into lines and lines into words, keeping their order.
        Dim words = DirectCast(p, zalvaLin.obmezaProcessOCR.OCRcognitive).regions.SelectMany(Of zalvaLin.obmezaProcessOCR.Line)(Function(x) x.lines).SelectMany(Of zalvaLin.obmezaProcessOCR.Word)(Function(x) x.words)

        If words.Count > 0 Then
            ' Top-to-bottom, then left-to-right reading order; the box string is parsed again for
            ' each key.
            Dim ordenadas As IEnumerable(Of zalvaLin.obmezaProcessOCR.Word) = words.OrderBy(Of Integer)(Function(x) createBoundingFromString(x.boundingBox).Y).ThenBy(Of Integer)(Function(y) createBoundingFromString(y.boundingBox).X)
            Dim lastY As Integer = 0
            Dim lastX As Integer = 0
            Dim longlastword As Integer = 0
            For Each w In ordenadas
                Dim bb = createBoundingFromString(w.boundingBox)
                ' Zero counts as not set, so the first word takes its own coordinates and produces
                ' no gap.
                If lastX = 0 Then
                    lastX = bb.X
                End If
                If lastY = 0 Then
                    lastY = bb.Y
                End If
                ' A vertical move of more than 4 starts new lines. Example: a gap of 150 gives 150
                ' / 10 / 7 = 2.14, rounded to 2 newlines; a gap of 30 gives 0.43, which rounds to
                ' 0 and is raised to 1; at most 10 are added.
                If (bb.Y - lastY) > 4 Then
                    Dim cantlineas As Integer = (bb.Y - lastY) / 10 / 7
                    If cantlineas = 0 Then cantlineas = 1
                    If cantlineas > 10 Then cantlineas = 10
                    For index As Integer = 1 To cantlineas
                        richTextBox.AppendText(vbNewLine)
                    Next
                    ' The new line is indented by the word's X less 12 per character, divided by
                    ' 70 and truncated, at most 9 tabs. Example: X 400 with a 5-letter word gives
                    ' (400 - 60) / 70 = 4.86, so 4 tabs; a negative result adds none.
                    Dim cantsp As Integer = Int((bb.X - (w.text.Length * 12)) / 10 / 7)
                    If cantsp > 9 Then
                        cantsp = 9
                    End If

                    For index As Integer = 1 To cantsp
                        richTextBox.AppendText(vbTab)
                    Next
                ElseIf (bb.X - lastX) > (longlastword * 18) Then
                    Dim columnaActual As Integer = Int(bb.X / 10 / 7)
                    If columnaActual > 9 Then
                        columnaActual = 9
                    End If
                    ' Both columns are truncated divisions by 70, capped at 9. Example: previous X
                    ' 100 with 4 letters and current X 400: the jump of 300 exceeds 72, the
                    ' current column is 5, the previous end column is Int(148 / 70) = 2, so 3
                    ' tabs.
                    Dim columnaFinUltima As Integer = Int(((lastX + (longlastword * 12)) / 10 / 7))
                    If columnaFinUltima > 9 Then
                        columnaFinUltima = 9
                    End If
                    Dim cantst As Integer = columnaActual - columnaFinUltima
                    ' At least one tab is always added once the gap test has passed.
                    If cantst <= 0 Then
                        cantst = 1
                    End If
                    For index As Integer = 1 To cantst
                        richTextBox.AppendText(vbTab)
                    Next
                End If
                lastX = bb.X
                lastY = bb.Y
                longlastword = w.text.Length
                ' Each word is followed by a space, and the stored X, Y and length become the
                ' reference for the next word.
                richTextBox.AppendText(w.text & " ")
            Next
        End If
    End Sub

    ''' <summary>
    ''' With nothing selected, the whole document is selected and copied, and it stays selected
    ''' afterwards.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        If richTextBox.Selection.Text = "" Then
            richTextBox.SelectAll()
        End If
        richTextBox.Copy()
    End Sub

    Private Sub cmdsaveyprocess_Click(sender As Object, e As RoutedEventArgs)
        GuardarDocumento(True)
    End Sub
End Class
