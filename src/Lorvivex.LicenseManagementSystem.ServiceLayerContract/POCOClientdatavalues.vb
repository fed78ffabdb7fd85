' Holds one value stored against a client configuration and a config-data tag, exchanged as a WCF
' data contract. MetadataType points DataAnnotations tooling at the nested class for members with
' the same names.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

<DataContract> _
<MetadataType(GetType(POCOClientdatavalues.POCOClientdatavaluesMetaData))> _
Public Class POCOClientdatavalues

    <DataMember, DisplayName("Id")> _
    Public Property Id() As Integer

    <DataMember, DisplayName("IdLicenseClientConfig")> _
    Public Property IdLicenseClientConfig() As Integer

    <DataMember, DisplayName("IConfigDataTag")> _
    Public Property IdConfigDataTag() As Integer

    <DataMember, DisplayName("Value")> _
    Public Property Value() As String

    ''' <summary>
    ''' This property lacks DataMember, so the linked tag object is never serialized and only
    ''' IdConfigDataTag travels.
    ''' </summary>
    Public Property ConfigDataTag() As POCOConfigdatatags

    Public Class POCOClientdatavaluesMetaData
        Public Property Id As Integer
        Public Property IdLicenseClientConfig As Integer
        Public Property IdConfigDataTag As Integer
        Public Property Value As String
    End Class

End Class
