' Holds classes for Newtonsoft.Json, where the "?xml" property takes the XML declaration and a
' second property holds each control document's root element.
Option Explicit On
Imports System.Xml
Imports System.Security.Cryptography.X509Certificates
Namespace DLLCOM
  Public Class ControlPorPuesto
    Public Property BLOQUEADO As Bloqueado
  End Class
  Public Class XmlControlPorPuesto
    <Newtonsoft.Json.JsonProperty("?xml")>
    Public Property Xml As XmlFicherosControl
    Public Property CONTROLPORPUESTO As ControlPorPuesto
  End Class

  Public Class XmlControlLite
    <Newtonsoft.Json.JsonProperty("?xml")>
    Public Property Xml As XmlFicherosControl
    Public Property CONTROLLITE As ControlLite
  End Class


End Namespace
