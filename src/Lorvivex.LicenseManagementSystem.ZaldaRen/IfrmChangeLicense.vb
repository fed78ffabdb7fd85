''' <summary>
''' Exposes the client CIF used by the change-license form.
''' </summary>
Public Interface IfrmChangeLicense

    Property ClientCif() As String

End Interface
