' Carries one audit-trail entry over the WCF service contract: which user acted, when, which
' action, under what role, and the value before and after. Besides the ids it also serializes the
' related Action and User objects, so a sender may fill the ids, the objects or both, and nothing
' in this class keeps them in step.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization

#Region "WCF"
#End Region
<DataContract()>
<MetadataType(GetType(POCOUsertrack.POCOUsertrackMetaData))>
Public Class POCOUsertrack
#Region "WCF"
    <DataMember()> _
    <DisplayName("Id")> _
    Public Property Id As Int32

    ''' <summary>
    ''' Nullable, so an entry may carry no user id, and the serializer then writes this member as
    ''' nil.
    ''' </summary>
    <DataMember()> _
    <DisplayName("Id Usuario")> _
    Public Property IdUser As Nullable(Of Int32)

    <DataMember()> _
    <DisplayName("Fecha/Hora")> _
    Public Property ActionDate As Nullable(Of DateTime)

    <DataMember()> _
    <DisplayName("Id Accion")> _
    Public Property IdAction As Int32

    <DataMember()> _
    <DisplayName("Rol")> _
    Public Property Role As String

    <DataMember()> _
    <DisplayName("Valor Previo")> _
    Public Property PreviousValue As String

    <DataMember()> _
    <DisplayName("Valor Posterior")> _
    Public Property ActualValue As String

    <DataMember()> _
    <DisplayName("Datos Adicionales")> _
    Public Property AdditionalData As String

    <DataMember()>
    Public Property Action As POCOActiontrack

    <DataMember()>
    Public Property User As POCOUsers

#End Region

    ''' <summary>
    ''' Matched to the outer class by name only, so the serialized type of ActionDate stays the
    ''' outer Nullable(Of DateTime).
    ''' </summary>
    Public Class POCOUsertrackMetaData
#Region "METADATA"

        Public Property Id As Int32

        Public Property IdUser As Nullable(Of Int32)

        Public Property ActionDate As DateTime

        Public Property IdAction As Int32

        Public Property Role As String

        Public Property PreviousValue As String

        Public Property ActualValue As String

        Public Property AdditionalData As String


#End Region


    End Class

End Class
