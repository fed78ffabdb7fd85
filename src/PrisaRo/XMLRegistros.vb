' Maps two XML documents onto nested classes for XmlSerializer: a CONTROLLITE root holding a
' blocked flag, database path, user and a list of per-year counters, and a CONTROLPORPUESTO root
' holding a blocked flag and a unique id. Each leaf class stores its data only in XML attributes.
' The classes hold no logic of their own.
Imports System.Xml
Imports System.Xml.Serialization

Public Class XMLRegistros

    <XmlRoot(ElementName:="BLOQUEADO")>
    Public Class BLOQUEADO

        <XmlAttribute(AttributeName:="valor")>
        Public Property Valor As Integer
    End Class

    <XmlRoot(ElementName:="IDUNICA")>
    Public Class IDUNICA

        <XmlAttribute(AttributeName:="id")>
        Public Property Id As String
    End Class

    <XmlRoot(ElementName:="BASEDATOS")>
    Public Class BASEDATOS

        <XmlAttribute(AttributeName:="ruta")>
        Public Property Ruta As String
    End Class

    <XmlRoot(ElementName:="USUARIO")>
    Public Class USUARIO

        <XmlAttribute(AttributeName:="id")>
        Public Property Id As String
    End Class

    <XmlRoot(ElementName:="ANNO")>
    Public Class ANNO

        ''' <summary>
        ''' Num is kept as text, so any year string is accepted when read.
        ''' </summary>
        <XmlAttribute(AttributeName:="num")>
        Public Property Num As String

        <XmlAttribute(AttributeName:="docdigitalizados")>
        Public Property Docdigitalizados As Integer

        <XmlAttribute(AttributeName:="docregistrados")>
        Public Property Docregistrados As Integer
    End Class

    <XmlRoot(ElementName:="CONTROLLITE")>
    Public Class CONTROLLITE

        <XmlElement(ElementName:="BLOQUEADO")>
        Public Property BLOQUEADO As BLOQUEADO

        <XmlElement(ElementName:="BASEDATOS")>
        Public Property BASEDATOS As BASEDATOS

        <XmlElement(ElementName:="USUARIO")>
        Public Property USUARIO As USUARIO

        ''' <summary>
        ''' Repeated ANNO elements sit directly under CONTROLLITE without a wrapper element, one per
        ''' year.
        ''' </summary>
        <XmlElement(ElementName:="ANNO")>
        Public Property ANNO As List(Of ANNO)
    End Class

    <XmlRoot(ElementName:="CONTROLPORPUESTO")>
    Public Class CONTROLPORPUESTO

        <XmlElement(ElementName:="BLOQUEADO")>
        Public Property BLOQUEADO As BLOQUEADO

        <XmlElement(ElementName:="IDUNICA")>
        Public Property IDUNICA As IDUNICA
    End Class
End Class
