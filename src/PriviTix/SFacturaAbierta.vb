' Keeps an open FileStream and a path string together as one value.
Imports System.IO

Friend Structure SFacturaAbierta
    Public FactAbierta As FileStream
    Public ruta As String
End Structure
