' State of one hot-folder PDF, filled step by step in ProcesarArchivoHotFolder and then read on
' the certification thread.
Imports ObdeMex.Helpers

Public Class DocumentoPDF
    Public Property RutaFile As String
    Public Property DatosNomArchivo As CanalHotFolderParametrosNombreArchivo
    Public Property DatosFile As DatosArchivo
    Public Property PDFByte As Byte()
    Public Property PassWord As String
    Public Property DatosImagen As PdfData
    Public Property NomHotFolder As String
    Public Property MetadatoDocumentID As String

End Class
