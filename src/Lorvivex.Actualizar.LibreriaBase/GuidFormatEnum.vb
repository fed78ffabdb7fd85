''' <summary>
''' Four formats numbered zero to three; Clean, zero, is the default value.
''' </summary>
Public Enum GuidFormatEnum
    Clean
    Guiones
    LLavesGuiones
    ParentesisGuiones
End Enum
