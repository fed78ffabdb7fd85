''' <summary>
''' Exception for file problems; its message puts the given text and the file path on either side of
''' a carriage return.
''' </summary>
Public Class ExcepcionArchivo
    Inherits System.Exception

    Public Sub New(ByVal Mensaje As String, Optional ByVal RutaArchivo As String = "")
        MyBase.New(String.Format("Error Archivo: {0} {1} Archivo: {2}", Mensaje, vbCr, RutaArchivo))
    End Sub
End Class
