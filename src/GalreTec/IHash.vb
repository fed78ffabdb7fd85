' Three public enumerations with explicit values from zero, so reordering members keeps each
' stored integer.
Imports System.Runtime.CompilerServices

Public Enum HashAlgorithm
    SHA1 = 0
    SHA256 = 1
    SHA384 = 2
    SHA512 = 3
End Enum

Public Enum SignatureStandard
    Pkcs7 = 0
    Cades = 1
End Enum

Public Enum UnidadMedida
    Centimetros = 0
    Inches = 1
    Puntos = 2
    Pixels = 3

End Enum
