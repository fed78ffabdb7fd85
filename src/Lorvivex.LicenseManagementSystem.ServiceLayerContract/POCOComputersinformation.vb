' Holds one information value recorded for a computer, keyed by the computer id and an information
' type id, with every property sent as a data member.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

<DataContract> _
<MetadataType(GetType(POCOComputersinformation.POCOComputersinformationMetaData))> _
Public Class POCOComputersinformation

    <DataMember, DisplayName("Id")> _
    Public Property Id() As Integer

    <DataMember, DisplayName("IdComputer")> _
    Public Property IdComputer() As Integer

    <DataMember, DisplayName("IdInformationType")> _
    Public Property IdInformationType() As Integer

    <DataMember, DisplayName("Value")> _
    Public Property Value() As String

    ''' <summary>
    ''' This class declares no attributes, so it changes no validation or display, and the labels
    ''' come from the outer class.
    ''' </summary>
    Public Class POCOComputersinformationMetaData
        Public Property Id As Integer
        Public Property IdComputer As Integer
        Public Property IdInformationType As Integer
        Public Property Value As String
    End Class
End Class
