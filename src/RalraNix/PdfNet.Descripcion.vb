''' <summary>
''' Clase com-visible para ser llamada desde visual basic O C#
''' </summary>
Partial Public Class PdfNet
End Class
