Imports Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts
Imports System.Runtime.Serialization


Namespace Global.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main
''' <summary>
''' objeto de transferencia que indica si se ha tramitado o no una peticion al servidor
''' </summary>
<DataContract()>
Public Class POCOResponseToRequest


    ''' <summary>
    ''' Only DataMember properties cross the wire, so a new property needs this attribute to reach
    ''' clients.
    ''' </summary>
    <DataMember()>
    Public Property AdditionalData As String
    <DataMember()>
    Public Property HasBeenAcepted As Boolean
    <DataMember()>
    Public Property HasBeenDelayed As Boolean
    <DataMember()>
    Public Property LongDescription As String
    <DataMember()>
    Public Property ShortDescription As String
End Class
End Namespace
