' Describes a command by its id, command text and description, and all three are sent as data
' members. The nested metadata class, matched through MetadataType, adds no attributes of its own.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

<DataContract> _
<MetadataType(GetType(POCOCommands.POCOCommandsMetaData))> _
Public Class POCOCommands

    <DataMember, DisplayName("Id")> _
    Public Property Id() As Integer

    <DataMember, DisplayName("Comando")> _
    Public Property Command() As String

    <DataMember, DisplayName("Descripcion")> _
    Public Property Description() As String

    Public Class POCOCommandsMetaData
        Public Property Id As Integer
        Public Property Command As String
        Public Property Description As String
    End Class


End Class
