Imports Microsoft.VisualBasic
Imports System
Imports System.Xml


<Microsoft.VisualBasic.ComClass("df0ef4b3-8c4f-4852-86cb-80ee7bedc279", "65c0c12d-5c05-4c12-9f5f-44fd00867e09", "f49b4e50-3a4e-43a3-8ad4-f42fc85365b1")> _
Public Class CUsuario

    Public Const ClassId As String = "df0ef4b3-8c4f-4852-86cb-80ee7bedc279"
    Public Const InterfaceId As String = "65c0c12d-5c05-4c12-9f5f-44fd00867e09"
    Public Const EventsId As String = "f49b4e50-3a4e-43a3-8ad4-f42fc85365b1"

    Private m_CodUsuario As String

    Friend m_Conectores() As CConector


    Private Sub New()
        MyBase.New()
    End Sub

    Public ReadOnly Property CodUusuario() As String
        Get
            Return (m_CodUsuario)
        End Get
    End Property

    Public ReadOnly Property Conectores() As CConector()
        Get
            Return m_Conectores
        End Get
    End Property



    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''    Creacion de una instancia de usuario con el codigo de usuario
    ''' </summary>
    ''' <param name="CodUsuario">Código de acceso, normalmente el login</param>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal CodUsuario As String)
        MyBase.New()
        m_CodUsuario = CodUsuario
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''    Creacion de una instancia de usuario a partir de un xmlNode
    ''' </summary>
    ''' <param name="nodo">Nodo de datos de usuario</param>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal nodo As XmlNode)
        MyBase.New()
        If (Not nodo Is Nothing) Then
            If Not nodo.Attributes("valor") Is Nothing Then
                m_CodUsuario = nodo.Attributes("valor").Value
            End If
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''    Función que devuelve los datos del usuario
    ''' </summary>
    ''' <param name="Conector">Conector que se va a utilizar para carga los datos, no
    ''' tiene por qué ser el mismo conectro que se usó para cargar la instancia de usuario</param>
    ''' <param name="NombreUsuario">Como variable ByRef devuelve el nombre del usuario
    ''' entro del gestor documental</param>
    ''' <param name="Dominio">Como variable ByRef devuelve el dominio del usuario en el 
    ''' gestor documental</param>
    ''' <param name="pwd">Como variable ByRef devuelve la contraseña del usuario</param>
    ''' <returns>Entero positivo si la carga de datos es correcta, o distinto de cero si
    ''' no es así</returns>
    ''' -----------------------------------------------------------------------------
    Public Function ObtenerDatos(ByVal Conector As FenbeNia.CConector, ByRef NombreUsuario As String, ByRef Dominio As String, ByRef pwd As String) As Integer
        Dim actCon As CConector
        If Conector Is Nothing Then
            Return 1
        End If
        If Me.Conectores Is Nothing Then
            Return 2
        End If
        If Me.Conectores.Length = 0 Then
            Return 3
        End If
        For Each actCon In Me.Conectores
            If Conector.Ruta.ToLower = actCon.Ruta.ToLower Then
                Return (Conector.CargarUsuario(Me.CodUusuario, NombreUsuario, Dominio, pwd))
            End If
        Next
        Return 4
    End Function

End Class
