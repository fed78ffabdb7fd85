''' <summary>
''' Hosts a viewer control and passes it one of three inputs: a whole OCR result, one page of a
''' form-recognizer model turned into HTML lines by UseQueryFormRecognizer, or a plain string.
''' </summary>
Public Class FormVisorTexto

    Public Sub AbrirTextoJson(ByVal p As zalvaLin.obmezaProcessOCR.OCRcognitive)
        ObmezaVisorQueryJson1.AbrirHtml(p)
    End Sub

    Public Sub AbrirTextoJsonFormRecognize(ByVal p As ObmezaFormRecognizerModel, ByVal pag As Integer)
        Dim queryForm As New UseQueryFormRecognizer(p)
        ObmezaVisorQueryJson1.AbrirHtmlString(queryForm.GetHTML_PAGElINES(pag))
    End Sub

    Public Sub AbrirTextoString(ByVal p As String)
        ObmezaVisorQueryJson1.AbrirString(p)
    End Sub
End Class
