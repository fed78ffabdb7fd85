Imports System.Xml

''' <summary>
''' Registro de una función en el log XML: un nodo FUNCION bajo el nodo LOG o DLL (o bajo la función
''' que la llama) con sus parámetros, y un nodo REGISTRO por cada traza escrita. Abierto hasta
''' dispose; las funciones llamadas mientras está abierto se anidan en él.
''' </summary>
Public Class CRegFuncion
    Implements IDisposable

    Private m_Nodo As XmlElement
    Private m_Hijos As New List(Of CRegFuncion)
    Private m_Cerrado As Boolean

    Public Sub New(NodoPadre As XmlNode, NombreClase As String, NombreFuncion As String, Parametros As ColParametros, NotasFuncion As String)
        Dim doc As XmlDocument = NodoPadre.OwnerDocument
        m_Nodo = NodoPadre.AppendChild(doc.CreateElement("FUNCION"))
        m_Nodo.SetAttribute("clase", NombreClase)
        m_Nodo.SetAttribute("nombre", NombreFuncion)
        m_Nodo.SetAttribute("hora", Now.ToLongTimeString)
        If Not String.IsNullOrEmpty(NotasFuncion) Then m_Nodo.SetAttribute("notas", NotasFuncion)
        If Parametros IsNot Nothing Then
            For Each P As CParametro In Parametros
                Dim nodoParametro As XmlElement = m_Nodo.AppendChild(doc.CreateElement("PARAMETRO"))
                nodoParametro.SetAttribute("nombre", P.Nombre)
                nodoParametro.SetAttribute("tipo", P.Tipo)
                nodoParametro.SetAttribute("valor", P.Valor)
            Next
        End If
    End Sub

    Public ReadOnly Property Cerrado As Boolean
        Get
            Return m_Cerrado
        End Get
    End Property

    ''' <summary>
    ''' La función abierta más interna de las que cuelgan de esta, o esta misma.
    ''' </summary>
    Public ReadOnly Property UltimoRegistroActivo As CRegFuncion
        Get
            For i As Integer = m_Hijos.Count - 1 To 0 Step -1
                If Not m_Hijos(i).Cerrado Then Return m_Hijos(i).UltimoRegistroActivo
            Next
            Return Me
        End Get
    End Property

    Public Function RegFuncionIn(NombreClase As String, NombreFuncion As String, Parametros As ColParametros, NotasFuncion As String) As CRegFuncion
        Dim oHijo As New CRegFuncion(m_Nodo, NombreClase, NombreFuncion, Parametros, NotasFuncion)
        m_Hijos.Add(oHijo)
        GuardarXML()
        Return oHijo
    End Function

    ''' <summary>
    ''' Añade la traza si su nivel es menor que el nivel a registrar de la configuración.
    ''' </summary>
    Public Sub Escribir(Nivel As Integer, Descripcion As String, TipoEvento As Integer, Linea As Integer)
        If Nivel >= CSystemLog.Configuracion.NivelARegistrar Then Return
        Dim nodoRegistro As XmlElement = m_Nodo.AppendChild(m_Nodo.OwnerDocument.CreateElement("REGISTRO"))
        nodoRegistro.SetAttribute("nivel", Nivel)
        nodoRegistro.SetAttribute("evento", TipoEvento)
        nodoRegistro.SetAttribute("linea", Linea)
        nodoRegistro.SetAttribute("hora", Now.ToLongTimeString)
        nodoRegistro.InnerText = Descripcion
        GuardarXML()
    End Sub

    Public Sub Escribir(Tipo As TipoTraza, Descripcion As String)
        Escribir(Tipo, Descripcion, 0, 0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Cerrado Then Return
        m_Cerrado = True
        m_Nodo.SetAttribute("fin", Now.ToLongTimeString)
        Try
            GuardarXML()
        Catch ex As Exception
            Log(ex)
        End Try
    End Sub
End Class
