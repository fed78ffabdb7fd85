' Holds the hot-folder configuration for this channel. The constructor prepares a factory and an
' empty configuration. LoadConfiguration replaces that configuration with either the factory's
' default one or one read from a file, and returns the string produced by validating it.
Imports Lorvivex.DigiFactIn.HotFolder.Config

Friend Class CanalHotFolderConfig

    Private _Conf As FactoriaHotFolderConfig
    Private _MeConf As HotFolderConfig
    ''' <summary>
    ''' Creates an empty configuration when none is held, so validation still has an object even if
    ''' the factory returned Nothing.
    ''' </summary>
    Public ReadOnly Property MeConf As HotFolderConfig
        Get
            If _MeConf Is Nothing Then
                _MeConf = New HotFolderConfig
            End If
            Return _MeConf
        End Get
    End Property

    Public Sub New()
        Try
            If _MeConf Is Nothing Then
                _Conf = New FactoriaHotFolderConfig
                _MeConf = New HotFolderConfig

            End If

        Catch ex As Exception

        End Try
    End Sub

    Public Function LoadConfiguration(Optional RutaFileConfig As String = "") As String
        ' An empty path, which is also the default argument, selects the default configuration
        ' instead of reading a file.
        If RutaFileConfig = "" Then
            _MeConf = _Conf.ObtenerConfiguracionDefecto()
        Else
            _MeConf = _Conf.ObtenerConfiguracionArchivo(RutaFileConfig)
        End If
        Return MeConf.ValidarConfiguracion()
    End Function
End Class
