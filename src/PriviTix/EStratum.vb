''' <summary>
''' Only values 0 to 3 have names. Casting a larger number yields an unnamed value.
''' </summary>
Friend Enum EStratum
    ''' <summary>
    ''' No especificado
    ''' </summary>
    ''' <remarks></remarks>
    Unspecified = 0
    ''' <summary>
    ''' Referencia primaria
    ''' </summary>
    ''' <remarks></remarks>
    PrimaryReference = 1
    ''' <summary>
    ''' Referencia secundaria a través de NTP
    ''' </summary>
    ''' <remarks></remarks>
    SecondaryReference = 2
    ''' <summary>
    ''' Dispositivo radio reservado
    ''' </summary>
    ''' <remarks></remarks>
    Reserved = 3
End Enum
