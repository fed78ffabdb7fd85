Imports System.Runtime.InteropServices

<Guid("1182555F-D33F-462A-B40B-1F5AB84410D4")>
Public Enum RestartCheckUpdatesEnum
    None
    Show
    Auto
End Enum
