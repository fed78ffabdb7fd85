' Carries one stored configuration value across the service boundary, with keys to its license
' product configuration and its config data tag; the nested metadata class adds no attributes.
Option Explicit On
Option Strict On

Imports System.Runtime.Serialization
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel

<DataContract()> _
<MetadataType(GetType(POCOProductdatavalues.POCOProductdatavaluesMetaData))> _
Public Class POCOProductdatavalues

#Region " Metadata "

    Public Sub New()
    End Sub


    <DataMember()>
    <DisplayName("Id")>
    Public Property Id As Integer

    <DataMember()>
    <DisplayName("IdLicenseProductConfig")>
    Public Property IdLicenseProductConfig As Integer

    <DataMember()>
    <DisplayName("IdConfigDataTag")>
    Public Property IdConfigDataTag As Integer

    <DataMember()>
    <DisplayName("Value")>
    Public Property Value As String


    ''' <summary>
    ''' Has no DataMember, so the data contract serializer leaves it out; callers receive only
    ''' IdConfigDataTag, never the tag itself.
    ''' </summary>
    Public Property ConfigDataTag As POCOConfigdatatags

#End Region

#Region " Class MetaData "

    Public Class POCOProductdatavaluesMetaData
        Public Sub New()
        End Sub


        Public Property Id As Integer

        Public Property IdLicenseProductConfig As Integer

        Public Property IdConfigDataTag As Integer

        Public Property Value As String

    End Class

#End Region

End Class
