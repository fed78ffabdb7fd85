' Stand-in for a connector ("conector") of the plug-in manager 024 FenbeNia.CGestPlug, which are
' outside code. It has the functions the manager calls by name and keeps every document it is sent
' in a folder "Documentos\<yyyy-MM-dd>" beside its own DLL, where its searches find them again.
' Return codes as the manager expects: 0 ok, > 0 failure.

Public Class Conector
    Private m_Usuario As String
    Private ReadOnly m_Mensajes As String() = {"Éxito", "Usuario no válido", "No hay sesión abierta", "No existe el documento o la carpeta", "Opción de búsqueda no válida"}

    Private ReadOnly Property CarpetaDocumentos As String
        Get
            Return Path.Combine(Path.GetDirectoryName(GetType(Conector).Assembly.Location), "Documentos")
        End Get
    End Property

    Public Function LoginUsuario(Consumidor As String, Dominio As String, Usuario As String, Password As String) As Integer
        If String.IsNullOrEmpty(Usuario) Then Return 1
        m_Usuario = Usuario
        Return 0
    End Function

    Public Function LogOut() As Integer
        m_Usuario = Nothing
        Return 0
    End Function

    Public Function CargarDocumento(Ruta As String) As Integer
        Return CargarDocumento(Ruta, 0, Nothing)
    End Function

    Public Function CargarDocumento(Ruta As String, Adjuntos As ColItem) As Integer
        Return CargarDocumento(Ruta, 0, Adjuntos)
    End Function

    Public Function CargarDocumento(Ruta As String, Tipo As Integer) As Integer
        Return CargarDocumento(Ruta, Tipo, Nothing)
    End Function

    Public Function CargarDocumento(Ruta As String, Tipo As Integer, Adjuntos As ColItem) As Integer
        If m_Usuario Is Nothing Then Return 2
        If Not File.Exists(Ruta) Then Return 3
        Dim destino As String = Path.Combine(CarpetaDocumentos, Now.ToString("yyyy-MM-dd"))
        Directory.CreateDirectory(destino)
        File.Copy(Ruta, Path.Combine(destino, Path.GetFileName(Ruta)), True)
        If Adjuntos IsNot Nothing Then
            For Each adjunto As CItem In Adjuntos
                If TypeOf adjunto.Valor Is String AndAlso File.Exists(adjunto.Valor) Then
                    File.Copy(adjunto.Valor, Path.Combine(destino, Path.GetFileNameWithoutExtension(Ruta) & "." & Path.GetFileName(adjunto.Valor)), True)
                End If
            Next
        End If
        Return 0
    End Function

    Public Function CargarCarpetaDocumentos(Carpeta As String, Patron As String) As Integer
        Return CargarCarpetaDocumentos(Carpeta, Patron, 0)
    End Function

    Public Function CargarCarpetaDocumentos(Carpeta As String, Patron As String, Tipo As Integer) As Integer
        If m_Usuario Is Nothing Then Return 2
        If Not Directory.Exists(Carpeta) Then Return 3
        For Each archivo As String In Directory.GetFiles(Carpeta, If(String.IsNullOrEmpty(Patron), "*", Patron))
            Dim r As Integer = CargarDocumento(archivo, Tipo, Nothing)
            If r <> 0 Then Return r
        Next
        Return 0
    End Function

    Private Function Buscar(Filtro As Func(Of String, String, Boolean), ByRef Documentos As ColItem) As Integer
        If m_Usuario Is Nothing Then Return 2
        If Documentos Is Nothing Then Documentos = New ColItem
        If Not Directory.Exists(CarpetaDocumentos) Then Return 0
        For Each dia As String In Directory.GetDirectories(CarpetaDocumentos)
            For Each archivo As String In Directory.GetFiles(dia)
                If Filtro(Path.GetFileName(dia), archivo) Then Documentos.Add(New CItem(Path.GetFileName(dia) & " " & Path.GetFileName(archivo), archivo))
            Next
        Next
        Return 0
    End Function

    Public Function BuscarDocumento(ID As String, ByRef Documentos As ColItem) As Integer
        Return Buscar(Function(dia, archivo) Path.GetFileNameWithoutExtension(archivo).Equals(ID, StringComparison.OrdinalIgnoreCase), Documentos)
    End Function

    Public Function BuscarDocumento(Anno As Integer, Mes As Integer, Dia As Integer, ByRef Documentos As ColItem) As Integer
        Dim fecha As String = New Date(Anno, Mes, Dia).ToString("yyyy-MM-dd")
        Return Buscar(Function(d, archivo) d = fecha, Documentos)
    End Function

    Public Function OpcionesBusqueda(ByRef Opciones As ColItem) As Integer
        If Opciones Is Nothing Then Opciones = New ColItem
        Opciones.Add(New CItem("Nombre contiene", "NOMBRE"))
        Opciones.Add(New CItem("Extensión", "EXTENSION"))
        Return 0
    End Function

    Public Function BuscarDocumento(Opcion As String, Valor As String, ByRef Documentos As ColItem) As Integer
        Select Case Opcion
            Case "NOMBRE" : Return Buscar(Function(d, archivo) Path.GetFileName(archivo).IndexOf(Valor, StringComparison.OrdinalIgnoreCase) >= 0, Documentos)
            Case "EXTENSION" : Return Buscar(Function(d, archivo) Path.GetExtension(archivo).TrimStart("."c).Equals(Valor.TrimStart("."c), StringComparison.OrdinalIgnoreCase), Documentos)
            Case Else : Return 4
        End Select
    End Function

    Public Function MensajeExcepcion(Codigo As Integer) As String
        If Codigo >= 0 AndAlso Codigo < m_Mensajes.Length Then Return m_Mensajes(Codigo)
        Return ""
    End Function
End Class
