' Logs one decision on a backward compatibility entry: which entry it refers to, whether it was
' granted, when it happened and, optionally, the hired product involved. Every property is a data
' member, so all of them cross the service contract.
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations
Imports Lorvivex.Misc.Validation
Imports System.Runtime.Serialization
Imports System.ComponentModel

<DataContract()>
<MetadataType(GetType(POCOBackwardcompatibilitylog.POCOBackwardcompatibilitylogMetaData))>
Public Class POCOBackwardcompatibilitylog
    'Datos Simples
    <DataMember()>
    <DisplayName("Id")>
    Public Property Id() As Integer

    <DataMember()>
    <DisplayName("IdBackwardCompatibility")>
    Public Property IdBackwardCompatibility() As Integer

    <DataMember()>
    <DisplayName("Granted")>
    Public Property Granted() As Boolean

    ''' <summary>
    ''' The brackets are needed because Date is a Visual Basic keyword, but the property name itself
    ''' is still Date.
    ''' </summary>
    <DataMember()>
    <DisplayName("Date")>
    Public Property [Date]() As Date

    ''' <summary>
    ''' Nullable, so a log entry may name no hired product, and Nothing means none was recorded.
    ''' </summary>
    <DataMember()>
    <DisplayName("IdHiredProduct")>
    Public Property IdHiredProduct() As Integer?

    Public Class POCOBackwardcompatibilitylogMetaData
        'Datos Simples
        Public Property Id() As Integer

        Public Property IdBackwardCompatibility() As Integer

        Public Property Granted() As Boolean

        Public Property [Date]() As Date

        Public Property IdHiredProduct() As Integer?

    End Class
End Class
