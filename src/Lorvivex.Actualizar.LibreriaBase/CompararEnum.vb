''' <summary>
''' The values -1, 0 and 1 let a Math.Sign comparison result be cast directly.
''' </summary>
Public Enum CompararEnum
    Igual = 0
    Menor = -1
    Mayor = 1
End Enum
