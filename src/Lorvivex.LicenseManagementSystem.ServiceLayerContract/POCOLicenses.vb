' Carries one issued license as a WCF data contract: its dates, counter key, revocation state and
' optional links to an algorithm, a revoker and a hired product. Every property is a DataMember,
' and the display labels repeat the property names.
Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

<DataContract()>
<MetadataType(GetType(POCOLicenses.POCOLicensesMetaData))>
Public Class POCOLicenses

    <DataMember()> <DisplayName("Id")> Public Property Id As Integer
    <DataMember()> <DisplayName("IdRequest")> Public Property IdRequest As Integer
    ''' <summary>
    ''' Both dates are non-nullable, so an unset value reads as Date.MinValue rather than Nothing.
    ''' </summary>
    <DataMember()> <DisplayName("CaducityDate")> Public Property CaducityDate As Date
    <DataMember()> <DisplayName("UpdateLimitDate")> Public Property UpdateLimitDate As Date
    <DataMember()> <DisplayName("CounterKey")> Public Property CounterKey As String
    ''' <summary>
    ''' Revoked and AutoRevoked are separate flags, and this class ties neither of them to
    ''' RevokedReason.
    ''' </summary>
    <DataMember()> <DisplayName("Revoked")> Public Property Revoked As Boolean
    <DataMember()> <DisplayName("AutoRevoked")> Public Property AutoRevoked As Boolean
    <DataMember()> <DisplayName("RevokedReason")> Public Property RevokedReason As String
    <DataMember()> <DisplayName("IdCounterKeyAlgorithm")> Public Property IdCounterKeyAlgorithm As Nullable(Of Integer)
    <DataMember()> <DisplayName("IdRevokedBy")> Public Property IdRevokedBy As Nullable(Of Integer)
    <DataMember> <DisplayName("IdHiredProduct")> Public Property IdHiredProduct As Nullable(Of Integer)

    ''' <summary>
    ''' Declares no attributes, so it adds no validation or display metadata beyond the names it
    ''' mirrors.
    ''' </summary>
    Public Class POCOLicensesMetaData
        Public Property Id As Integer
        Public Property IdRequest As Integer
        Public Property CaducityDate As Date
        Public Property UpdateLimitDate As Date
        Public Property CounterKey As String
        Public Property Revoked As Boolean
        Public Property AutoRevoked As Boolean
        Public Property RevokedReason As String
        Public Property IdCounterKeyAlgorithm As Nullable(Of Integer)
        Public Property IdRevokedBy As Nullable(Of Integer)
        Public Property IdHiredProduct As Nullable(Of Integer)
    End Class

End Class
