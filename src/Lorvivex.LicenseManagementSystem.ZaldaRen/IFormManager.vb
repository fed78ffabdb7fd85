''' <summary>
''' Supplies the form used to enter untrusted client data.
''' </summary>
Public Interface IFormManager

    Function GetUntrustedClientDataForm() As Form

End Interface
