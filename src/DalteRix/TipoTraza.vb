''' <summary>
''' Nivel de una traza del log de mantenimiento.
''' </summary>
Public Enum TipoTraza
    Informacion = 3
End Enum
