Imports Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts
Namespace Global.Lorvivex.LicenseManagementSystem.ServiceLayerContract
''' <summary>
''' datos necesarios para configurar la tarea de ping en el servicio
''' </summary>
<Serializable()>
Public Class AgentServiceConfiguration

    ''' <summary>
    ''' A new instance always carries a Profile, so CurrentProfile is not Nothing until it is set.
    ''' Deserialization does not run this constructor and keeps the serialized value instead.
    ''' </summary>
    Sub New()
        CurrentProfile = New Contracts.Profile
    End Sub

    ''' <summary>
    ''' obtiene o establece el perfil, un grupo de herramientas, del usuario
    ''' </summary>
    Public Property CurrentProfile As Contracts.Profile
    ''' <summary>
    ''' obtiene o establece la frecuencia entre peticiones (ping), durante los dias que se hacen pings y
    ''' dentro de las franjas horarias establecidas en los intervalos de ping
    ''' </summary>
    Public Property Lapse As Integer
    ''' <summary>
    ''' permite obligar al agente a realizar un ping
    ''' </summary>
    Public Property ForcePing As Boolean
    ''' <summary>
    ''' obtiene o establece la fecha en que se hizo el ultimo ping, si la fecha corresponde a HOY, se ha hecho 
    ''' un ping durante el dia de hoy
    ''' </summary>
    Public Property LastPing As Date
    ''' <summary>
    ''' obtiene o establece la franja horaria de comienzo en la que se llevara a cabo las peticiones de ping
    ''' </summary>
    Public Property StartInterval As Integer
    ''' <summary>
    ''' obtiene o establece la franja horaria de final en la que se llevara a cabo las peticiones de ping
    ''' </summary>
    Public Property EndInterval As Integer
    ''' <summary>
    ''' obtiene o establece si el programa de monitorizacion debe cerrarse o no tras la ejecucion de un ping
    ''' </summary>
    Public Property AutoClose As Boolean
    ''' <summary>
    ''' obtiene o establece el numero de intentos de conectar con el servidor tras una peticion fallida de
    ''' ping. un valor de cero interpreta que no hay intentos de conexion y el programa de monitorizacion 
    ''' volvera a intentarlo en la proxima franja horaria disponible
    ''' </summary>
    Public Property Retries As Integer
    ''' <summary>
    ''' obtiene o establece el tiempo de cada reintento de peticion de ping al servidor tras un fallo en la 
    ''' conexion con el servidor. un valor de cero interpreta que no hay intentos de conexion y el progama de
    '''  monitorizacion volvera a intentarlo en la proxima franja horaria disponible
    ''' </summary>
    Public Property RetryTime As Integer
    ''' <summary>
    ''' obtiene o establece si el programa de monitorizacion registrara el log en el archivo indicado en el
    ''' horario de ejecucion
    ''' </summary>
    Public Property DoLog As Boolean
    ''' <summary>
    ''' obtiene o establece la ruta de guardado de log del programa de monitorizacion 
    ''' </summary>
    Public Property LogFilePath As String

    ''' <summary>
    ''' Comprueba, comparando la fecha de hoy con la de la propiedad LastPing, si el programa de monitorizacion rela los pings
    ''' durante la jornada del dia
    ''' </summary>
    Function JobDone() As Boolean
        ' Only the calendar day counts, in local time. A LastPing at 00:05 today gives True, and
        ' one at 23:55 yesterday gives False. The default Date.MinValue gives False, so an agent
        ' that never pinged is not done.
        Return Date.Compare(LastPing.Date, Date.Now.Date) = 0
    End Function
End Class


End Namespace
