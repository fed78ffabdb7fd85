''' <summary>
''' Configuración del log de mantenimiento: el archivo XML del log y el nivel a registrar, leídos
''' de OPCIONES/@archivolog y OPCIONES/@nivelaregistrar del archivo de configuración.
''' </summary>
Public Class CConfiguracion
    Public Property ArchivoLog As String = IO.Path.Combine(M_Global.DirectorioConfiguracionUsuario(), "MantenimientoXML.xml")
    ''' <summary>
    ''' Se registran las trazas de nivel menor que este valor.
    ''' </summary>
    Public Property NivelARegistrar As Integer

    Public Sub New()
    End Sub

    Public Sub New(Fichero As String)
        Dim xml As New Xml.XmlDocument
        xml.Load(Fichero)
        Dim opciones As Xml.XmlNode = xml.DocumentElement("OPCIONES")
        NivelARegistrar = CInt(opciones.Attributes("nivelaregistrar").Value)
        If opciones.Attributes("archivolog") IsNot Nothing Then ArchivoLog = opciones.Attributes("archivolog").Value
    End Sub
End Class
