' Defines a serializable data contract for one row of active license information: dates, counter
' key, request, computer, version, distributor, license type, product and installed version
' details. Each public property is marked as a DataMember, so a DataContractSerializer carries it
' across the service boundary. Each also has a DisplayName that supplies the Spanish caption
' data-bound UI shows. A nested metadata class is linked through MetadataType, and frameworks that
' honor that attribute match its properties to these by name.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization

  <DataContract()> _
  <MetadataType(GetType(POCOActivelicensesview.POCOActivelicensesviewMetaData))> _
  Public Class POCOActivelicensesview


  ''' <summary>
  ''' The parameterless constructor leaves every property at its default, so non-nullable Date
  ''' members hold Date.MinValue and Integer members zero until they are assigned.
  ''' </summary>
  Public Sub New()

  End Sub

  ''' <summary>
  ''' Mirrors each property by name and type but carries no annotations, so it adds no validation
  ''' rules; an attribute added here applies to the same-named property of the outer class.
  ''' </summary>
  Public Class POCOActivelicensesviewMetaData

      Public Sub New()

      End Sub

      Public Property Id As Integer

      Public Property CaducityDate As Date

      Public Property UpdateLimitDate As Date

      Public Property CounterKey As String

      Public Property IdCounterKeyAlgorithm As Integer?

      Public Property IdRequest As Integer

      Public Property IdComputer As Integer

      Public Property IdVersion As Integer

      Public Property IdRequestReason As Integer

      Public Property RequestDate As Date

      Public Property AutomatedAttend As Boolean

      Public Property AttendedDate As Date?

      Public Property IdAttendedBy As Integer?

      Public Property IdDistributor As Integer?

      Public Property IdLicenseType As Integer

      Public Property DistributorName As String

      Public Property LicenseType As String

      Public Property ProductName As String

      Public Property CompleteVersion As String

      Public Property RequestReason As String

      Public Property IdProductMode As Integer?

      Public Property ProductMode As String

      Public Property IdInstalledVersion As Integer

      Public Property InstaledVersion As String

  End Class
      
  ''' <summary>
  ''' A DataMember without a Name uses the property name on the wire, so renaming any property here
  ''' changes the contract that clients see.
  ''' </summary>
  <DataMember()> _
  <DisplayName("Id")> _
  Public Property Id As Integer
      
  <DataMember()> _
  <DisplayName("F.Caducidad")> _
  Public Property CaducityDate As Date
      
  <DataMember()> _
  <DisplayName("F.Actualización")> _
  Public Property UpdateLimitDate As Date
      
  <DataMember()> _
  <DisplayName("Contraclave")> _
  Public Property CounterKey As String
      
  ''' <summary>
  ''' Nullable, so a row without a counter key algorithm is sent as Nothing rather than zero; the
  ''' other Integer? and Date? members behave the same way.
  ''' </summary>
  <DataMember()> _
  <DisplayName("Id Algoritmo de Contraclave")> _
  Public Property IdCounterKeyAlgorithm As Integer?
      
  <DataMember()> _
  <DisplayName("Id Petición")> _
  Public Property IdRequest As Integer
      
  <DataMember()> _
  <DisplayName("Id Ordenador")> _
  Public Property IdComputer As Integer
      
  <DataMember()> _
  <DisplayName("Id Versión")> _
  Public Property IdVersion As Integer
      
  <DataMember()> _
  <DisplayName("Id Razón")> _
  Public Property IdRequestReason As Integer
      
  <DataMember()> _
  <DisplayName("F.Petición")> _
  Public Property RequestDate As Date
      
  <DataMember()> _
  <DisplayName("Atención Automática")> _
  Public Property AutomatedAttend As Boolean
      
  <DataMember()> _
  <DisplayName("Fecha de Atención")> _
  Public Property AttendedDate As Date?
      
  <DataMember()> _
  <DisplayName("Id Atendido Por")> _
  Public Property IdAttendedBy As Integer?
      
  <DataMember()> _
  <DisplayName("Id Distribuidor")> _
  Public Property IdDistributor As Integer?
      
  <DataMember()> _
  <DisplayName("Id Tipo Licencia")> _
  Public Property IdLicenseType As Integer
      
  <DataMember()> _
  <DisplayName("Distribuidor")> _
  Public Property DistributorName As String
      
  <DataMember()> _
  <DisplayName("Tipo Licencia")> _
  Public Property LicenseType As String
      
  <DataMember()> _
  <DisplayName("Producto")> _
  Public Property ProductName As String
      
  <DataMember()> _
  <DisplayName("Versión")> _
  Public Property CompleteVersion As String
      
  <DataMember()> _
  <DisplayName("Razón")> _
  Public Property RequestReason As String
      
  <DataMember()> _
  <DisplayName("Id Modalidad")> _
  Public Property IdProductMode As Integer?
      
  <DataMember()> _
  <DisplayName("Modalidad")> _
  Public Property ProductMode As String
      
  <DataMember()> _
  <DisplayName("Id Versión Instalada")> _
  Public Property IdInstalledVersion As Integer
      
  ''' <summary>
  ''' Changing this name alters the serialized member name and breaks the by-name link to
  ''' InstaledVersion in the metadata class.
  ''' </summary>
  <DataMember()> _
  <DisplayName("Version instalada")> _
  Public Property InstaledVersion As String
      
  End Class
