''' <summary>
''' Valores de retorno de una consulta del servidor Ntp
''' </summary>
''' <remarks></remarks>
Friend Enum ELeapIndicator
    ''' <summary>
    ''' No hay aviso alguno
    ''' </summary>
    ''' <remarks></remarks>
    NoWarning = 0
    ''' <summary>
    ''' El último minuto del día tendrá 61 segundos
    ''' </summary>
    ''' <remarks></remarks>
    LastMinute61 = 1
    ''' <summary>
    ''' El último minuto del día tendrá 59 segundos
    ''' </summary>
    ''' <remarks></remarks>
    LastMinute59 = 2
    ''' <summary>
    ''' Hay un aviso de advertencia (alarm)
    ''' </summary>
    ''' <remarks></remarks>
    Alarm = 3
End Enum
