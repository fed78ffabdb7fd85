Namespace My.Resources
    ''' <summary>
    ''' Recursos del proyecto: el icono de la bandeja y la imagen de Acerca de (en blanco).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Lorvivex.DigiFactIn.HotFolder.Certificar.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property
        Friend ReadOnly Property digifactin_ib2_icon() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("digifactin_ib2_icon"), System.Drawing.Icon)
            End Get
        End Property
        Friend ReadOnly Property NotarTumbado() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NotarTumbado"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
