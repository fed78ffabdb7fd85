''' <summary>
''' Parámetro de una función registrada en el log: nombre, tipo y valor como texto.
''' </summary>
Public Class CParametro
    Public ReadOnly Property Nombre As String
    Public ReadOnly Property Tipo As String
    Public Property Valor As String

    Public Sub New(pNombre As String, pTipo As String, pValor As String)
        Nombre = pNombre
        Tipo = pTipo
        Valor = pValor
    End Sub
End Class
