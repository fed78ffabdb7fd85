' Records a client tied to an authorized key and an activation date, with tax number, name and
' contact details, as a serializable data contract; the nested metadata class adds no attributes.
Option Explicit On
Option Strict On

Imports System.Runtime.Serialization
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel

<DataContract()> _
<MetadataType(GetType(POCOUntrustedclients.POCOUntrustedclientsMetaData))> _
Public Class POCOUntrustedclients

#Region " Metadata "

    Public Sub New()
    End Sub


    <DataMember()>
    <DisplayName("Id")>
    Public Property Id As Integer

    ''' <summary>
    ''' A plain Integer, so it is 0 until set.
    ''' </summary>
    <DataMember()>
    <DisplayName("Id Clave Autorizada")>
    Public Property IdAuthorizedKey As Integer

    <DataMember()>
    <DisplayName("Fecha de activación")>
    Public Property ActivationDate As Date

    ''' <summary>
    ''' All contact fields are free text with no length or format rules here or in the metadata
    ''' class, so any string, null included, is accepted.
    ''' </summary>
    <DataMember()>
    <DisplayName("NIF/CIF")>
    Public Property CIF As String

    <DataMember()>
    <DisplayName("Name")>
    Public Property Name As String

    <DataMember()>
    <DisplayName("Address")>
    Public Property Address As String

    <DataMember()>
    <DisplayName("City")>
    Public Property City As String

    <DataMember()>
    <DisplayName("Mail")>
    Public Property Mail As String

    <DataMember()>
    <DisplayName("Phone")>
    Public Property Phone As String

#End Region

#Region " Class MetaData "
    ''' <summary>
    ''' Omits IdAuthorizedKey and ActivationDate; adding an attribute for either needs a matching
    ''' property here first.
    ''' </summary>
    Public Class POCOUntrustedclientsMetaData
        Public Sub New()
        End Sub


        Public Property Id As Integer

        Public Property CIF As String

        Public Property Name As String

        Public Property Address As String

        Public Property City As String

        Public Property Mail As String

        Public Property Phone As String

    End Class

#End Region

End Class
