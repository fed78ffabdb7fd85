''' <summary>
''' Holds postal code, province, town and country as plain strings, with no behaviour.
''' </summary>
Public Class ModeloProveedor

    Public Property CodPostal As String
    Public Property Provincia As String
    Public Property Poblacion As String
    Public Property Pais As String

End Class
