' Flags: None, Show, Auto, Salir and Yes are 0, 1, 2, 4 and 8, so they combine with Or.
Imports System.Runtime.InteropServices

<Guid("1182555F-D33F-462A-B40B-1F5AB84410D4")>
<Flags>
Public Enum RestartCheckUpdatesEnum
    None
    Show
    Auto
    Salir = 4
    Yes = 8
    NoRestart = None
    ShowWindow = Show
End Enum
