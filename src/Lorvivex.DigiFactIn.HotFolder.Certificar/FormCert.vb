''' <summary>
''' Shared form through which every processing notification is shown; it must be assigned before
''' use.
''' </summary>
Public Class FormCert
    Public Shared UseFormCer As FormCertificar
End Class
