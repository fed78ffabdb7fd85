''' <summary>
''' Se utiliza para insertar empresas en los listbox... a las que se les asignan propiedades
''' </summary>
''' <remarks></remarks>
Friend Class ItemEmpresa
   Public Empresa As DLLCOM.CEmpresa
   Public Color As System.Drawing.Color
   Public Bold As Boolean
   ''' <summary>
   ''' With this constructor Color stays Color.Empty and Bold stays False.
   ''' </summary>
   Public Sub New(datos As DLLCOM.CEmpresa)
      Empresa = datos
   End Sub
   Public Sub New(datos As DLLCOM.CEmpresa, colorEmpresa As System.Drawing.Color)
      Empresa = datos
      Me.Color = colorEmpresa
      Me.Bold = False
   End Sub

   ''' <summary>
   ''' The list box shows the company's Nombre as the item text.
   ''' </summary>
   Public Overrides Function ToString() As String
      Return Empresa.Nombre
   End Function

   ''' <summary>
   ''' Items of the same company are equal, so a combo finds a company's item from a new ItemEmpresa.
   ''' </summary>
   Public Overrides Function Equals(obj As Object) As Boolean
      Return TypeOf obj Is ItemEmpresa AndAlso DirectCast(obj, ItemEmpresa).Empresa Is Empresa
   End Function

   Public Overrides Function GetHashCode() As Integer
      Return If(Empresa Is Nothing, 0, Empresa.GetHashCode())
   End Function
End Class
