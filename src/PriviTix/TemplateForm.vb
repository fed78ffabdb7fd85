''' <summary>
''' Plantilla de formulario leída de su archivo XML: la ruta de su imagen TIFF (elemento o atributo
''' RutaTIF).
''' </summary>
Friend Class TemplateForm
    Public Property RutaTIF As String

    Public Sub DeserializarDesdeXML(ByVal ruta As String)
        Dim doc As New Xml.XmlDocument
        doc.Load(ruta)
        Dim nodo As Xml.XmlNode = doc.SelectSingleNode("//@RutaTIF | //RutaTIF")
        RutaTIF = If(nodo Is Nothing, Nothing, nodo.InnerText)
    End Sub
End Class
