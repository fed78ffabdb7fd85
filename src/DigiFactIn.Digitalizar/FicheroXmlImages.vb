''' <summary>
''' A string-only holder for a batch's name, location, image resolution and compression, and
''' creation and modification dates.
''' </summary>
Public Class FicheroXmlImages

    Public Property BatchName As String
    Public Property BatchLocation As String
    Public Property Imageresolution As String
    Public Property Imagecompression As String
    Public Property CreatedDate As String
    Public Property LastModification As String

End Class
