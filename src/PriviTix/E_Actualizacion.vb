''' <summary>
''' Groups the file, version, hash, date, description and EsperarTerminar flag of one update entry.
''' </summary>
Friend Structure E_Actualizacion
    Public Fichero As String
    Public Version As String
    Public Hash As String
    Public Fecha As String
    Public Descripcion As String
    Public EsperarTerminar As Boolean
End Structure
