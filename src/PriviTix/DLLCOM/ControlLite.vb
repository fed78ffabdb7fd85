' Defines the classes that Newtonsoft.Json fills from a control document, with ControlLite as the
' root holding the locked flag, database path and user. The "@"-prefixed JsonProperty names follow
' the form Json.NET uses for XML attributes, so each attribute becomes a string property.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Namespace DLLCOM
Public Class XmlFicherosControl

    <JsonProperty("@version")>
    Public Property Version As String
    <JsonProperty("@encoding")>
    Public Property Encoding As String

End Class

Public Class Bloqueado
    <JsonProperty("@valor")>
    Public Property Valor As String
End Class

Public Class BaseDatos
    <JsonProperty("@ruta")>
    Public Property Ruta As String
End Class

Public Class Usuario
    <JsonProperty("@id")>
    Public Property Id As String
End Class

Public Class Anno
    ''' <summary>
    ''' Num starts as an empty string rather than Nothing; Docdigitalizados and Docregistrados stay
    ''' Nothing when absent.
    ''' </summary>
    Public Sub New()
        Me.Num = ""
    End Sub


    ''' <summary>
    ''' Ejercicio actual
    ''' </summary>
    <JsonProperty("@num")>
    Public Property Num As String
    <JsonProperty("@docdigitalizados")>
    Public Property Docdigitalizados As String
    <JsonProperty("@docregistrados")>
    Public Property Docregistrados As String
End Class

Public Class ControlLite

    Public Property BLOQUEADO As Bloqueado
    Public Property BASEDATOS As BaseDatos
    Public Property USUARIO As Usuario

End Class
End Namespace
