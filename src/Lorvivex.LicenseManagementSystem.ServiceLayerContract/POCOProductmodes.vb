' Describes a product mode, an id and a text name, as a data contract; validation comes from the
' nested metadata class.
Option Explicit On
Option Strict On

Imports System.Runtime.Serialization
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel

<DataContract()> _
<MetadataType(GetType(POCOProductmodes.POCOProductmodesMetaData))> _
Public Class POCOProductmodes

#Region " Metadata "

    Public Sub New()
    End Sub


    <DataMember()>
    <DisplayName("Id")>
    Public Property Id As Integer

    <DataMember()>
    <DisplayName("Modo")>
    Public Property Mode As String

#End Region

#Region " Class MetaData "

    Public Class POCOProductmodesMetaData
        Public Sub New()
        End Sub


        Public Property Id As Integer

        ''' <summary>
        ''' MetadataType maps this by name onto the outer Mode, so validators that honour it reject
        ''' a null or empty Mode.
        ''' </summary>
        <Required(ErrorMessage:="El Modo es obligatorio")>
        Public Property Mode As String

    End Class

#End Region

End Class
