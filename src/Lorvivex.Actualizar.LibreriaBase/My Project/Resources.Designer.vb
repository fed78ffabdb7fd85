Namespace My.Resources

    ''' <summary>
    ''' Recursos del proyecto: lorvivex_updates es la lista de actualizaciones por defecto, vacía.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Lorvivex.Actualizar.LibreriaBase.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property lorvivex_updates() As String
            Get
                Return ResourceManager.GetString("lorvivex_updates")
            End Get
        End Property
    End Module
End Namespace
