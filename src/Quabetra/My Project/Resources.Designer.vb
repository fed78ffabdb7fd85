Namespace My.Resources
    ''' <summary>
    ''' Recursos del proyecto: conftwain es el archivo ini por defecto de la detección de la hoja separadora.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Quabetra.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property
        Friend ReadOnly Property conftwain() As Byte()
            Get
                Return CType(ResourceManager.GetObject("conftwain"), Byte())
            End Get
        End Property
    End Module
End Namespace
