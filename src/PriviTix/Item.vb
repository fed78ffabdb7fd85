''' <summary>
''' Se utiliza para insertar elementos en los comboboxes
''' </summary>
''' <remarks></remarks>
Friend Class Item
   Public ReadOnly Texto As String
   Public ReadOnly Valor As Object
   Public Sub New(Texto As String, Valor As Object)
      Me.Texto = Texto
      Me.Valor = Valor
   End Sub
   ''' <summary>
   ''' Combo boxes show an item through ToString, so Texto is what the user sees.
   ''' </summary>
   Public Overrides Function ToString() As String
      Return Texto
   End Function
End Class
