''' <summary>
''' A string-only holder for a batch's name, location, first and last document ids, and creation,
''' modification and output dates.
''' </summary>
Public Class FicheroXmlFicheros

    Public Property BatchName As String
    Public Property BatchLocation As String
    Public Property FirstDocumentId As String
    Public Property LastDocumentId As String
    Public Property CreatedDate As String
    Public Property LastModification As String
    Public Property OutPutDate As String

End Class
