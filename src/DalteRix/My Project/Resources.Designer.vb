Namespace My.Resources

    ''' <summary>
    ''' Recursos del proyecto: LogMantenimiento es la plantilla vacía del log XML de mantenimiento.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("DalteRix.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property LogMantenimiento() As String
            Get
                Return ResourceManager.GetString("LogMantenimiento")
            End Get
        End Property
    End Module
End Namespace
