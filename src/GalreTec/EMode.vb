' Six-member enumeration whose members take implicit values 0 through 5 in declaration order.
Imports System.Runtime.CompilerServices

Friend Enum EMode
    SymmetricActive
    SymmetricPassive
    Client
    Server
    Broadcast
    Unknown
End Enum
