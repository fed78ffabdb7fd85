' Maps each field name of the quality manual form to the rectangle (x, y, width, height) where its
' text is drawn on the page image; PanelFirmaManualDeCalidad looks up these keys when filling the
' form.
Namespace DLLCOM
Public Class DictionaryManualValues
    Inherits Dictionary(Of String, RectangleF)

    Public Sub New()
        MyBase.New
        ' Add throws on a duplicate key, so each field name may appear only once.
        Me.Add("Empresa", New RectangleF(315, 225, 450, 30))
        Me.Add("Responsable", New RectangleF(355, 275, 450, 30))
        Me.Add("Email", New RectangleF(415, 325, 450, 30))
        Me.Add("Direccion", New RectangleF(315, 375, 450, 30))
        Me.Add("CodigoPostal", New RectangleF(365, 425, 450, 30))
        Me.Add("Provincia", New RectangleF(315, 475, 450, 30))
        Me.Add("CIFNIF", New RectangleF(835, 220, 450, 30))
        Me.Add("Ciudad", New RectangleF(825, 425, 450, 30))
        Me.Add("Fecha", New RectangleF(280, 960, 450, 30))
        Me.Add("Firma", New RectangleF(0, 0, 450, 30))
    End Sub

End Class
End Namespace
