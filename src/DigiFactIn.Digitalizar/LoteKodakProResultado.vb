''' <summary>
''' A typed batch result that keeps dates, name and path for the batch and a separate set for its
''' images. The constructor starts ListaArchivos as an empty list, so NumeroDeArchivos reads zero
''' until files are added. Setting ListaArchivos to Nothing would make that count throw.
''' </summary>
Public Class LoteKodakProResultado

    Public Sub New()
        ListaArchivos = New List(Of String)
    End Sub

    Public Property FechaDeCreacion As DateTime
    Public Property UltimaModificacion As DateTime
    Public Property SalidaLote As DateTime
    Public Property ListaArchivos As List(Of String)

    Public ReadOnly Property NumeroDeArchivos As Integer
        Get
            Return ListaArchivos.Count
        End Get
    End Property

    Public Property Imageresolution As Integer
    Public Property Imagecompression As String
    Public Property FechaDeCreacionImagen As DateTime
    Public Property UltimaModificacionImagen As DateTime
    Public Property NombreLote As String
    Public Property RutaLote As String
    Public Property NombreLoteImagen As String
    Public Property RutaLoteImagen As String

End Class
