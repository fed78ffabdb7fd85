Namespace My.Resources

    ''' <summary>
    ''' Recursos del proyecto: nombre de la aplicación y de su carpeta de configuración, y la plantilla del
    ''' archivo Metadatos.ini que ntnUsePdfNet crea cuando falta.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("RalraNix.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property C_APPLICATION_NAME() As String
            Get
                Return ResourceManager.GetString("C_APPLICATION_NAME")
            End Get
        End Property

        Friend ReadOnly Property C_APPLICATION_NAME_CONFIG() As String
            Get
                Return ResourceManager.GetString("C_APPLICATION_NAME_CONFIG")
            End Get
        End Property

        Friend ReadOnly Property MetadatosPDF() As String
            Get
                Return ResourceManager.GetString("MetadatosPDF")
            End Get
        End Property
    End Module
End Namespace
