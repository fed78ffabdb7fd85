''' <summary>
''' Loads plugin-manager assemblies from fixed paths by reflection and creates types in them by full
''' name, returning Object so callers use late binding. Only FenbeNia caches its instance; the other
''' factories create a new object on each call.
''' </summary>
Public Class InstanciarObjetosGestorPlugins
    'el propósito de esta clase es instanciar objetos de gestor de plugins sin necesidad de referenciar los ensamblados públicos y evitar así que el cliente pueda modificarlos a su antojo
    Private Shared rutaFenbeNia As String = ".\Dependencias\Internas\GestorPlugins\FenbeNia.dll"
    ''' <summary>
    ''' Assembly.LoadFrom resolves these relative paths against the process's current directory, not
    ''' the executable's folder.
    ''' </summary>
    Private Shared rutaTormeNia As String = ".\Dependencias\Internas\GestorPlugins\TormeNia.dll"
    Private Shared rutaPririLia As String = ".\Dependencias\Internas\GestorPlugins\PririLia.dll"
    Private Shared _fenbeNia As Object = Nothing
    Private Shared _tormeNia As Object = Nothing
    Public Shared Function FenbeNia() As Object
        If IsNothing(_fenbeNia) Then
            _fenbeNia = instanciar(rutaFenbeNia, "FenbeNia.CGestPlug")
        End If
        Return _fenbeNia
    End Function
    Public Shared Function TormeNia() As Object
        Return instanciar(rutaTormeNia, "TormeNia.CAxGestPlug")
    End Function
    Public Shared Function PririLia() As Object
        Return instanciar(rutaPririLia, "PririLia.ColItem")
    End Function
    Public Shared Function ObmezaCitem() As Object
        Return instanciar(rutaPririLia, "PririLia.CItem")
    End Function
    ''' <summary>
    ''' Any load or listing error is replaced by one generic exception. If no exported type has the
    ''' given name, typeDeInterface stays Nothing and Activator.CreateInstance, which sits outside
    ''' the Try, throws instead.
    ''' </summary>
    Private Shared Function instanciar(ByVal rutaensamblado As String, ByVal nombreDelTipo As String) As Object
        Dim typeDeInterface As Type = Nothing
        Try
            Dim _ensamblado As Object = System.Reflection.Assembly.LoadFrom(rutaensamblado)
            Dim _tipos() As Type = _ensamblado.GetExportedTypes()
            For Each tipo As Type In _tipos
                If tipo.FullName = nombreDelTipo Then
                    typeDeInterface = tipo
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw New Exception("No se pueden instanciar los componentes para la ejecución de plugins. Reinstalar la aplicación podría solucionar el problema.")
        End Try
        Return Activator.CreateInstance(typeDeInterface)
    End Function
End Class
