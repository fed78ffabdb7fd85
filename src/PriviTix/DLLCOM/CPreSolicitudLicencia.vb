' Exposes one COM-callable method that passes a user name and password to a new
' PreSolicitudLicencia and returns its EnumResultadoPresolicitud result.
Imports PrisaRo
Namespace DLLCOM
<ComClass(CPreSolicitudLicencia.ClassId, CPreSolicitudLicencia.InterfaceId, CPreSolicitudLicencia.EventsId)> _
Public Class CPreSolicitudLicencia

    ' GUIDs of the class, interface and events interface
    Friend Const ClassId As String = "696146CE-2C41-4065-BBA0-34CBADA6A307"
    Friend Const InterfaceId As String = "A4288BFF-51E2-4D71-A0C8-D03B7C4FAF53"
    Friend Const EventsId As String = "5CA3CCFE-5FA6-4397-8178-603E7A19058B"

    Public Function PreSolicitudLicenciaIntegradores(ByVal user As String, ByVal passwd As String) As EnumResultadoPresolicitud
        ' A fresh instance is made on each call, so no state carries between calls.
        Dim o As New PreSolicitudLicencia
        Return o.PreSolicitud(user, passwd)
    End Function

End Class
End Namespace
