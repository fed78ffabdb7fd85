''' <summary>
''' Keys of the file error messages in MensajesExcepcionArchivo.
''' </summary>
Public Enum EnumCodigoTipoExcepcionArchivo
    ArchivoNoExiste = 1
    ExtensionArchivoDistintoPdf = 2
    TiempoCreacionSuperado = 3
    NoSePuedeObtenerUsuarioArchivo = 4
End Enum
