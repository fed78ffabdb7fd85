' Describes one license request row for data binding. Browsable(False) hides the numeric id
' properties from property grids and bound views. The Spanish DisplayName values give column
' captions for the visible name, key and distributor fields. Inheriting INotifyPropertyChanged
' lets bound controls refresh when an implementation raises change events.
Imports System.ComponentModel
Public Interface IDisplayRequest
    Inherits INotifyPropertyChanged

    ''' <summary>
    ''' Each Id property is paired with a visible Name property, so the row can show text while
    ''' keeping the id.
    ''' </summary>
    <Browsable(False)>
    <DisplayName("Id del Producto")>
    Property IdProduct() As Integer

    <Browsable(False)>
    <DisplayName("Id de la versión")>
    Property IdVersion() As Integer

    <Browsable(False)>
    <DisplayName("Id de la versión Instalada")>
    Property IdInstalledVersion() As Integer

    <Browsable(False)>
    <DisplayName("Id Tipo de la Petición")>
    Property IdRequestType() As Integer

    <Browsable(False)>
    <DisplayName("Id de la Razón")>
    Property IdReason() As Integer

    <Browsable(False)>
    <DisplayName("Id de la Modalidad del Producto")>
    Property IdProductMode() As Integer

    <DisplayName("Producto")>
    Property ProductName() As String

    <DisplayName("Versión")>
    Property VersionName() As String

    <DisplayName("Versión instalada")>
    Property InstalledVersionName() As String

    <DisplayName("Modalidad")>
    Property ProductModeName() As String

    <DisplayName("Tipo de la Petición")>
    Property RequestTypeName() As String

    <DisplayName("Razón")>
    Property ReasonName() As String

    <DisplayName("Clave")>
    Property Key() As String

    <DisplayName("Distribuidor")>
    Property Distributor() As Boolean

    ''' <summary>
    ''' Integer? is the only nullable id here, so a request can carry no distributor id at all.
    ''' </summary>
    <Browsable(False)>
    <DisplayName("Id del Distribuidor")>
    Property IdDistributor() As Integer?

    <DisplayName("Código del Distribuidor")>
    Property DistributorCode() As String

    <DisplayName("Clave de Distribuidor")>
    Property DistributorPass() As String

End Interface
