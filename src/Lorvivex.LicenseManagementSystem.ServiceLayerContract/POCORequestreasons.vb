' Holds a request reason, an id plus its text, as a serializable data contract.
Option Explicit On
Option Strict On

Imports System.Runtime.Serialization
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel

<DataContract()> _
<MetadataType(GetType(POCORequestreasons.POCORequestreasonsMetaData))> _
Public Class POCORequestreasons
#Region " Metadata "

    Public Sub New()
    End Sub


    <DataMember()>
    <DisplayName("Id")>
    Public Property Id As Integer

    <DataMember()>
    <DisplayName("Reason")>
    Public Property Reason As String

#End Region

#Region " Class MetaData "

    ''' <summary>
    ''' Carries no attributes, so it adds nothing yet; one placed on a property here applies to the
    ''' outer property of the same name.
    ''' </summary>
    Public Class POCORequestreasonsMetaData
        Public Sub New()
        End Sub


        Public Property Id As Integer

        Public Property Reason As String

    End Class

#End Region

End Class
