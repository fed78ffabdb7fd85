''' <summary>
''' Position and size of the custom visible signature (Configuracion.PosicionTamannoPersonalizadoFirmaVisible); no
''' caller reads members of it.
''' </summary>
Public Class PosTamFV
End Class
