''' <summary>
''' Holds one invoice detail line with every value as text; UseQueryFormRecognizer fills it from
''' recognizer line items for display.
''' </summary>
Public Class cLineaDetalleEspannolString
    Public Property CodigoProducto As String
    Public Property Fecha As String
    Public Property Descripcion As String
    Public Property Unidades As String
    Public Property ImporteUnitario As String
    Public Property Importe As String
    Public Property ImporteIva As String
    Public Property Total As String
    ''' <summary>
    ''' Every property starts as String.Empty, so a value the filler skips shows blank instead of
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        Me.CodigoProducto = String.Empty
        Me.Fecha = String.Empty
        Me.Descripcion = String.Empty
        Me.Unidades = String.Empty
        Me.ImporteUnitario = String.Empty
        Me.Importe = String.Empty
        Me.ImporteIva = String.Empty
        Me.Total = String.Empty


    End Sub
End Class
