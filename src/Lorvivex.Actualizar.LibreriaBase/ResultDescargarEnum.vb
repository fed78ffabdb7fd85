' A download outcome; Descargado is an alias of Ok, so both read as zero.
Imports System
Imports System.Runtime.InteropServices

<Guid("3F24A992-F00E-412E-A497-EBE487C88790")>
Public Enum ResultDescargarEnum
    Ok
    [Error]
    EnCursoEnOtroEquipo
    Descargado = Ok
End Enum
