' Carries one display-list entry over the WCF service contract as a flat record of integer value,
' display text, list type and extra data. DisplayName supplies the Spanish labels that bound UI
' shows.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization

#Region "WCF"
#End Region
<DataContract()>
<MetadataType(GetType(POCODisplaylistsview.POCODisplaylistsviewMetaData))>
Public Class POCODisplaylistsview

#Region "WCF"
    <DataMember()> _
    <DisplayName("Id")> _
    Public Property Id As Int32

    <DataMember()> _
    <DisplayName("Valor")> _
    Public Property Value As Int32

    <DataMember()> _
    <DisplayName("Mostrar")> _
    Public Property Display As String

    <DataMember()> _
    <DisplayName("Tipo")> _
    Public Property DisplayListType As String

    <DataMember()> _
    <DisplayName("Datos Adicionales")> _
    Public Property AdditionalData As String


#End Region

#Region "METADATA"
    ''' <summary>
    ''' Matched to the outer class by property name only, so attributes placed here apply to the
    ''' same-named outer properties.
    ''' </summary>
    Public Class POCODisplaylistsviewMetaData
        Public Property Id As Int32
        Public Property Value As Int32
        Public Property Display As String
        Public Property DisplayListType As String
        Public Property AdditionalData As String

    End Class
#End Region

End Class
