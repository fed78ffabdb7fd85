' Records that a command was queued for a computer, holding both foreign ids plus the creation and
' send dates for the data contract.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

<DataContract> _
<MetadataType(GetType(POCOCommands_scheduler.POCOCommands_schedulerMetaData))> _
Public Class POCOCommands_scheduler

    <DataMember, DisplayName("Id")> _
    Public Property Id() As Integer

    <DataMember, DisplayName("Id Commando")> _
    Public Property IdCommand() As Integer

    <DataMember, DisplayName("Id Equipo")> _
    Public Property IdComputer() As Integer

    <DataMember, DisplayName("F. Creación")> _
    Public Property CreatedDate() As Date

    ''' <summary>
    ''' This date is nullable, so an entry can be serialized before any send date is set.
    ''' </summary>
    <DataMember, DisplayName("F. Envío")> _
    Public Property SendedDate() As Date?

    ''' <summary>
    ''' Command and Computer lack DataMember, so callers receive only IdCommand and IdComputer and
    ''' must look up the objects themselves.
    ''' </summary>
    Public Property Command As POCOCommands

    Public Property Computer As POCOComputers

    Public Class POCOCommands_schedulerMetaData
        Public Property Id As Integer
        Public Property IdCommand As Integer
        Public Property IdComputer As Integer
        Public Property CreatedDate As Date
        Public Property SendedDate As Date?
    End Class

End Class
