''' <summary>
''' Get Registro o de ini de las opciones guardadas de Subidas de Documentos Pdf, y certificados
''' </summary>
Public Class OpcionesSubidaWebApi
    ''' <summary>
    ''' Supplies the upload options from the current user's registry key
    ''' HKEY_CURRENT_USER\Software\LorviVex\WebService. Each property reads its value only while its
    ''' cached field still holds the default False, empty string or 0, then stores what it read. A
    ''' value that is genuinely False, empty or 0 therefore goes back to the registry on every
    ''' access. ReiniciarOpciones clears the cache so the next reads pick up changed registry
    ''' values.
    ''' </summary>
    Private _SubirWebApiFirmado As Boolean = False
    Private _FirmarWebApi As Boolean = False
    Private _DesactivarProgesosubidaWeaPi As Boolean = False
    Private _URlService As String = String.Empty
    Private _USERSERVICE As String = String.Empty
    Private _PASSSERVICE As String = String.Empty
    Private _CrearTifWebApi As Boolean = False
    Private _DELETEFILE As Boolean = False
    Private _CERTIFICATE As String = String.Empty
    Private _REINTENTOS As Integer = 0
    Private _TEMPORIZADOR As Integer = 0

    Public ReadOnly Property SubirWebApiFirmado As Boolean
        Get
            If _SubirWebApiFirmado = False Then
                ' GetValue returns the given default when the value is missing and Nothing when
                ' the key itself is absent. Both become False when assigned to Boolean. Once True
                ' is read it stays cached until ReiniciarOpciones.
                _SubirWebApiFirmado = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "SENDSERVICE", False)
            End If
            Return _SubirWebApiFirmado
        End Get
    End Property

    Public ReadOnly Property FirmarWebApi As Boolean
        Get
            If _FirmarWebApi = False Then
                _FirmarWebApi = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "SIGN", False)
            End If
            Return _FirmarWebApi
        End Get
    End Property
    Public ReadOnly Property DesactivarProgesosubidaWeaPi As Boolean
        Get
            If _DesactivarProgesosubidaWeaPi = False Then
                ' The registry value read here is MOSTRARPROGRESO, not a name matching the
                ' property.
                _DesactivarProgesosubidaWeaPi = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "MOSTRARPROGRESO", False)
            End If
            Return _DesactivarProgesosubidaWeaPi
        End Get
    End Property
    Public ReadOnly Property URlService As String
        Get
            If String.IsNullOrEmpty(_URlService) Then
                ' The If(..., String.Empty) covers the Nothing that GetValue returns when the key
                ' does not exist. ToString then turns whatever registry type is stored into text.
                _URlService = If(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "URLSERVICE", String.Empty), String.Empty).ToString
            End If
            Return _URlService
        End Get
    End Property
    Public ReadOnly Property USERSERVICE As String
        Get
            If String.IsNullOrEmpty(_USERSERVICE) Then
                _USERSERVICE = If(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "USERSERVICE", String.Empty), String.Empty).ToString
            End If
            Return _USERSERVICE
        End Get
    End Property
    Public ReadOnly Property PASSSERVICE As String
        Get
            If String.IsNullOrEmpty(_PASSSERVICE) Then
                _PASSSERVICE = If(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "PASSSERVICE", String.Empty), String.Empty).ToString
            End If
            Return _PASSSERVICE
        End Get
    End Property
    Public ReadOnly Property CrearTifWebApi As Boolean
        Get
            If _CrearTifWebApi = False Then
                _CrearTifWebApi = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "CREARTIF", False)
            End If
            Return _CrearTifWebApi
        End Get
    End Property
    Public ReadOnly Property DELETEFILE As Boolean
        Get
            If _DELETEFILE = False Then
                _DELETEFILE = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "DELETEFILE", False)
            End If
            Return _DELETEFILE
        End Get
    End Property
    Public ReadOnly Property CERTIFICATE As String
        Get
            If String.IsNullOrEmpty(_CERTIFICATE) Then
                _CERTIFICATE = If(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "CERTIFICATE", String.Empty), String.Empty).ToString
            End If
            Return _CERTIFICATE
        End Get
    End Property
    Public ReadOnly Property REINTENTOS As Integer
        Get
            If _REINTENTOS = 0 Then
                ' Defaults to 2 when the value or key is missing. The value goes through ToString
                ' and back to Integer, so a non-numeric stored string throws InvalidCastException
                ' here.
                _REINTENTOS = If(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "REINTENTOS", 2), 2).ToString
            End If
            Return _REINTENTOS
        End Get
    End Property
    Public ReadOnly Property TEMPORIZADOR As Integer
        Get
            If _TEMPORIZADOR = 0 Then
                ' Defaults to 500 when the value or key is missing. A stored 0 is treated as not
                ' loaded and read again on each access.
                _TEMPORIZADOR = If(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LorviVex\WebService", "TEMPORIZADOR", 500), 500)
            End If
            Return _TEMPORIZADOR
        End Get
    End Property

    Public Sub New()

    End Sub
    ''' <summary>
    ''' _REINTENTOS and _TEMPORIZADOR are not reset, so they keep their cached numbers until a new
    ''' instance is created.
    ''' </summary>
    Public Sub ReiniciarOpciones()
        _SubirWebApiFirmado = False
        _FirmarWebApi = False
        _DesactivarProgesosubidaWeaPi = False
        _CrearTifWebApi = False
        _DELETEFILE = False
        _URlService = String.Empty
        _USERSERVICE = String.Empty
        _PASSSERVICE = String.Empty
        _CERTIFICATE = String.Empty
    End Sub
End Class
