' Rotation angles in degrees; each member's value equals its angle.
Imports System.Runtime.InteropServices

<Guid("6A55AED6-EAFE-45B3-920A-B0150756FE93")> _
Public Enum EnumAnguloRotacion

    Grados0 = 0
    Grados90 = 90
    Grados180 = 180
    Grados270 = 270

End Enum
