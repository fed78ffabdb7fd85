' Four-member enumeration whose members take implicit values 0 through 3 in declaration order.
Imports System.Runtime.CompilerServices

Friend Enum EStratum
   Unspecified
   PrimaryReference
   SecondaryReference
   Reserved
End Enum
