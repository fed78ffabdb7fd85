''' <summary>
''' Record pairing an index key with new and old document strings.
''' </summary>
Class CDocTransaccional
    Public Property IndxDoc As String
    Public ReadOnly Property TipoDocumento As DLLCOM.CTipoDocumento
    Public Property NewDoc As String
    Public Property OldDoc As String
End Class
