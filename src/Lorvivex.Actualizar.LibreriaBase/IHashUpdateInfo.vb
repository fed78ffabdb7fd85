''' <summary>
''' Any implementer exposes a readable and settable UpdatesInfo list through one property.
''' </summary>
Public Interface IHashUpdateInfo
    Property UpdatesInfo As UpdatesInfo
End Interface
