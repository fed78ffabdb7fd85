''' <summary>
''' Outcome values: close the image, continue, or one of three errors.
''' </summary>
Public Enum EnumResultadoSeparador
    CerrarImagen
    Continuar
    ErrorImagen
    ErrorSeparadorPrimeraPagina
    ErrorSeparadorJuntos
End Enum
