Imports System.Runtime.InteropServices

Namespace DLLCOM
''' <summary>
''' Hidden from COM. The data of a company that suppliers and accounts share, and its enumerations.
''' </summary>
<ComVisible(False)>
Public Interface CEmpresa
    Property Tipo() As Persona
    Property NIF() As String
    Property Nombre() As String
    Property Direccion() As String
    Property codPostal() As String
    Property Ciudad() As String
    Property Provincia() As String
    Property Pais() As String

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
