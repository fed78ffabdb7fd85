' Three actions, None, Instalar and Desinstalar; the other three names are aliases that share
' their numbers.
Imports System.Runtime.InteropServices

<Guid("BEF9C18B-37BA-49C4-8123-CFAFBCBF30F4")>
Public Enum AccionSiNoInstaladoEnum
    None
    Instalar
    Desinstalar
    NoHacerNada = None
    LoInstalo_Nunca = None
    LoInstalo = Instalar
End Enum
