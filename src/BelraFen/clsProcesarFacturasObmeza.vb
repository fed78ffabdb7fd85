''' <summary>
''' Exposes the class to COM; the three constants supply the class, interface and event GUIDs that
''' the ComClass attribute registers.
''' </summary>
<ComClass(clsProcesarFacturasObmeza.ClassId, clsProcesarFacturasObmeza.InterfaceId, clsProcesarFacturasObmeza.EventsId)> _
Public Class clsProcesarFacturasObmeza

#Region "Required additions for COM registration"

  Public Const ClassId As String = "c084e75b-0b3b-4520-9f3a-f88379ec2430"

  Public Const InterfaceId As String = "7cabe575-0b79-4697-adb0-ebf5daa356f1"

  Public Const EventsId As String = "1d1839c3-8a41-4667-bf2c-5b492c8da2bc"
#End Region

End Class
