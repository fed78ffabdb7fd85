' Six product modes numbered from zero, with None first and Ultimate, five, last.
Namespace Agente
    Public Enum EnumProductMode
        None
        Lite
        Standard
        Pro
        Full
        Ultimate
    End Enum
End Namespace
