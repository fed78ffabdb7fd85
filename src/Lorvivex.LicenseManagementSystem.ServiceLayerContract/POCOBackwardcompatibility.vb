' Links a client to an old unique computer identifier string and, when known, to a current
' computer id, keeping the old identifier next to the newer keys. All four properties are data
' members.
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations
Imports Lorvivex.Misc.Validation
Imports System.Runtime.Serialization
Imports System.ComponentModel

<DataContract()>
<MetadataType(GetType(POCOBackwardcompatibility.POCOBackwardcompatibilityMetaData))>
Public Class POCOBackwardcompatibility
    'Datos Simples
    <DataMember>
    <DisplayName("Id")>
    Public Property Id() As Integer

    ''' <summary>
    ''' Nullable, so an entry may have no computer id. IdClient is a plain Integer, so it always
    ''' holds a value, and that value is zero when it is never set.
    ''' </summary>
    <DataMember()>
    <DisplayName("IdComputer")>
    Public Property IdComputer() As Integer?

    <DataMember()>
    <DisplayName("IdClient")>
    Public Property IdClient() As Integer

    <DataMember()>
    <DisplayName("OldIdUniqueComputer")>
    Public Property OldIdUniqueComputer() As String


    Public Class POCOBackwardcompatibilityMetaData
        'Datos Simples
        Public Property Id() As Integer

        Public Property IdComputer() As Integer?

        Public Property IdClient() As Integer

        Public Property OldIdUniqueComputer() As String
    End Class
End Class
