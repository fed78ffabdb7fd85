Imports System.Runtime.InteropServices

Namespace DLLCOM
''' <summary>
''' Hidden from COM. It declares no members and only holds the nested enumerations.
''' </summary>
<ComVisible(False)>
Public Interface CEmpresa
    Enum Persona
        Fisica
        Juridica
    End Enum

    Enum Residencia
        Extranjero
        UnionEuropea
        Residente
    End Enum
End Interface
End Namespace
