''' <summary>
''' Numbering starts at 0 with SymmetricActive. Code that casts a raw number to EMode depends on
''' this order, so members must not be reordered.
''' </summary>
Friend Enum EMode
    ''' <summary>
    ''' Simétrico Activo
    ''' </summary>
    ''' <remarks></remarks>
    SymmetricActive = 0
    ''' <summary>
    ''' Simétrico Pasivo
    ''' </summary>
    ''' <remarks></remarks>
    SymmetricPassive = 1
    ''' <summary>
    ''' Cliente
    ''' </summary>
    ''' <remarks></remarks>
    Client = 2
    ''' <summary>
    ''' Servidor
    ''' </summary>
    ''' <remarks></remarks>
    Server = 3
    ''' <summary>
    ''' Difusión
    ''' </summary>
    ''' <remarks></remarks>
    Broadcast = 4
    ''' <summary>
    ''' Desconocido
    ''' </summary>
    ''' <remarks></remarks>
    Unknown = 5
End Enum
