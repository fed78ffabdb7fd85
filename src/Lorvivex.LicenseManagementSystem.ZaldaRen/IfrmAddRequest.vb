''' <summary>
''' Exposes the IDisplayRequest being edited by the add-request form.
''' </summary>
Public Interface IfrmAddRequest

    Property CurrentItem() As IDisplayRequest

End Interface
