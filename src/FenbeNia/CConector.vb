
''' <summary>
''' A connector (plug-in) DLL: loaded by LoadFrom, its first public type that has the basic set of
''' functions (MG_FenbeNia) is created and then called by name through Tipo and Objeto. Its users
''' and their credentials are kept in Propiedades.xml of its own configuration folder, under
''' "usuarios", with the password encrypted.
''' </summary>
Public Class CConector
    Private Const C_USUARIOS As String = "usuarios"

    Friend Funciones_Basicas() As S_Funciones
    Friend Funciones_Avanzadas() As S_Funciones

    Private m_Ruta As String
    Private m_Tipo As Type
    Private m_Objeto As Object
    Private m_Usuarios() As CUsuario
    Private m_UltimaExcepcion As String

    Public DirectorioConfiguracion As String
    Public SalidaFuncion As Integer
    Public bUsuarioLogeado As Boolean

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Loads a connector saved under "ensamblados": the node's "ruta" child holds the DLL path. A
    ''' DLL that cannot be loaded throws.
    ''' </summary>
    Public Sub New(ByVal dirConfiguracion As String, ByVal nodo As XmlNode)
        Dim ruta As String = nodo.SelectSingleNode("PROPIEDAD[@name='ruta']").Attributes("valor").Value
        Dim tmp As String = ruta.Replace("\", "_").Replace(":", "_").Replace(".dll", "")
        If tmp.Length > 128 Then tmp = tmp.Substring(tmp.Length - 128)
        DirectorioConfiguracion = M_Arrays.CreaRuta(Path.Combine(dirConfiguracion, tmp))
        Funciones_Basicas = MG_FenbeNia.m_Funciones_Basicas
        Funciones_Avanzadas = MG_FenbeNia.m_Funciones_Avanzadas
        Dim resultado As Integer = CargarDLL(ruta)
        If resultado > 0 Then Throw New Exception(ruta & ": " & resultado & " " & UltimaExcepcion)
    End Sub

    Public ReadOnly Property Ruta() As String
        Get
            Return m_Ruta
        End Get
    End Property

    Public ReadOnly Property Tipo() As Type
        Get
            Return m_Tipo
        End Get
    End Property

    Public ReadOnly Property Objeto() As Object
        Get
            Return m_Objeto
        End Get
    End Property

    Public ReadOnly Property Usuarios() As CUsuario()
        Get
            Return m_Usuarios
        End Get
    End Property

    ''' <summary>
    ''' Reading clears the message.
    ''' </summary>
    Public ReadOnly Property UltimaExcepcion() As String
        Get
            Try
                Return m_UltimaExcepcion
            Finally
                m_UltimaExcepcion = ""
            End Try
        End Get
    End Property

    Private Shared Function TieneFunciones(ByVal t As Type, ByVal funciones() As S_Funciones) As Boolean
        For Each f As S_Funciones In funciones
            If t.GetMethod(f.Nombre, BindingFlags.Instance Or BindingFlags.DeclaredOnly Or BindingFlags.Public, Nothing,
                           If(f.TiposParametros, Type.EmptyTypes), Nothing) Is Nothing Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' 0 with the basic and advanced functions, -1 with the basic ones only, 3 when no type has the
    ''' basic set, 5 when the file is not a .NET assembly, 500 on any other error.
    ''' </summary>
    Public Function CargarDLL(ByVal RutaEnsamblado As String) As Integer
        Try
            Dim ensamblado As [Assembly]
            Try
                ensamblado = [Assembly].LoadFrom(RutaEnsamblado)
            Catch ex As BadImageFormatException
                Return 5
            End Try
            For Each t As Type In ensamblado.GetExportedTypes()
                If t.IsClass AndAlso Not t.IsAbstract AndAlso TieneFunciones(t, Funciones_Basicas) Then
                    m_Tipo = t
                    m_Objeto = Activator.CreateInstance(t)
                    m_Ruta = RutaEnsamblado
                    If TieneFunciones(t, Funciones_Avanzadas) Then Return 0
                    Return -1
                End If
            Next
            Return 3
        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Return 500
        End Try
    End Function

    Public Sub CargarUsuarios()
        m_Usuarios = Nothing
        Dim rutaXML As String = Path.Combine(DirectorioConfiguracion, "Propiedades.xml")
        If Not File.Exists(rutaXML) Then Return
        Dim xDoc As New XmlDocument
        xDoc.Load(rutaXML)
        Dim i As Integer = 0
        For Each nodo As XmlNode In xDoc.DocumentElement.SelectNodes("PROPIEDAD[@name='" & C_USUARIOS & "']/PROPIEDAD")
            ReDim Preserve m_Usuarios(i)
            m_Usuarios(i) = New CUsuario(nodo)
            m_Usuarios(i).m_Conectores = New CConector() {Me}
            i += 1
        Next
    End Sub

    ''' <summary>
    ''' 0 when the user is found (its data returned ByRef), 1 when it is not.
    ''' </summary>
    Public Function CargarUsuario(ByVal CodUsuario As String, ByRef NombreUsuario As String, ByRef Dominio As String, ByRef pwd As String) As Integer
        Try
            If String.IsNullOrEmpty(M_UtlConfiguracion.ObtenerPropConfig(DirectorioConfiguracion, New String() {C_USUARIOS, CodUsuario})) Then Return 1
            NombreUsuario = M_UtlConfiguracion.ObtenerPropConfig(DirectorioConfiguracion, New String() {C_USUARIOS, CodUsuario, "nombre"})
            Dominio = M_UtlConfiguracion.ObtenerPropConfig(DirectorioConfiguracion, New String() {C_USUARIOS, CodUsuario, "dominio"})
            pwd = M_UtlConfiguracion.ObtenerPropConfig(DirectorioConfiguracion, New String() {C_USUARIOS, CodUsuario, "password"})
            If Not String.IsNullOrEmpty(pwd) Then pwd = M_Encriptar.Decriptar(pwd, CodUsuario)
            Return 0
        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Return 500
        End Try
    End Function

    ''' <summary>
    ''' 0 when saved, 13 when a value could not be written.
    ''' </summary>
    Public Function GuardarUsuario(ByVal CodUsuario As String, ByVal NombreUsuario As String, ByVal Dominio As String, ByVal pwd As String) As Integer
        Dim clave As String = If(String.IsNullOrEmpty(pwd), "", M_Encriptar.Encriptar(pwd, CodUsuario))
        If M_UtlConfiguracion.ColocarPropConfig(DirectorioConfiguracion, CodUsuario, New String() {C_USUARIOS, CodUsuario}) AndAlso
           M_UtlConfiguracion.ColocarPropConfig(DirectorioConfiguracion, NombreUsuario, New String() {C_USUARIOS, CodUsuario, "nombre"}) AndAlso
           M_UtlConfiguracion.ColocarPropConfig(DirectorioConfiguracion, Dominio, New String() {C_USUARIOS, CodUsuario, "dominio"}) AndAlso
           M_UtlConfiguracion.ColocarPropConfig(DirectorioConfiguracion, clave, New String() {C_USUARIOS, CodUsuario, "password"}) Then Return 0
        m_UltimaExcepcion = "013 - No se ha podido establecer la propiedad adecuadamente"
        Return 13
    End Function

    Public Function EliminarUsuario(ByVal CodUsuario As String) As Integer
        Try
            Dim rutaXML As String = Path.Combine(DirectorioConfiguracion, "Propiedades.xml")
            If Not File.Exists(rutaXML) Then Return 1
            Dim xDoc As New XmlDocument
            xDoc.Load(rutaXML)
            Dim nodo As XmlNode = xDoc.DocumentElement.SelectSingleNode("PROPIEDAD[@name='" & C_USUARIOS & "']/PROPIEDAD[@name='" & CodUsuario.ToLower & "']")
            If nodo Is Nothing Then Return 1
            nodo.ParentNode.RemoveChild(nodo)
            xDoc.Save(rutaXML)
            Return 0
        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Return 500
        End Try
    End Function
End Class
