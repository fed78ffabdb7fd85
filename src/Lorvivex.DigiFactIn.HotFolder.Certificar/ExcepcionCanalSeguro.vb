''' <summary>
''' Exception for secure-channel failures that prefixes the given text, which callers take from the
''' shared message table below by numeric code.
''' </summary>
Public Class ExcepcionCanalSeguro
    Inherits System.Exception

    ''' <summary>
    ''' Keys are 1 to 4 only; looking up any other code throws KeyNotFoundException.
    ''' </summary>
    Public Shared DiccMensajesCanalSeguro As New Dictionary(Of Integer, String) From {
        {1, "Token no Valido. El documento no se ha digitalizado en un proceso ininterrumpido desde un canal seguro homologado, no se puede certificar."},
        {2, "Número Parámetros Incorrectos. Ha instanciado el programa desde un canal no seguro."},
        {3, "El nombre de archivo no cumple con las reglas de nombre de DigiFactIn.HotFolder."},
        {4, "El código de la unidad administrativa en los metadatos ENI, parece no ser correcto. Tamaño menor de 9 caracteres"}
    }


    Public Sub New(ByVal Mensaje As String)
        MyBase.New(String.Format("Error Canal Seguro: {0}", Mensaje))
    End Sub
End Class
