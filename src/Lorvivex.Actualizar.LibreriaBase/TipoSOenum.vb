''' <summary>
''' Windows versions numbered from zero in order, with Unknown first, so an unset value reads
''' Unknown.
''' </summary>
Public Enum TipoSOenum
    Unknown
    Win95
    Win98
    WinMe
    WinNT351
    WinNT4
    Win2000
    WinXP
    WinXP64bits
    Win2003Server
    WinHomeServer
    Win2003ServerR2
    WinVista
    Win2008Server
    Win7
    Win2008ServerR2
    Win8
    Win2012Server
    Win81
    Win2012ServerR2
    Win10
    Win2016Server
End Enum
