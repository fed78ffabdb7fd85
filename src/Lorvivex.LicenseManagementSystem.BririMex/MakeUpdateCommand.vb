' Downloads and launches the newest agent update. It asks WSNewVersionChecker for the update data
' and makes sure the Updates folder under ALLUSERSPROFILE exists. It then has FileDownloader copy
' the file at the update's Url to an .exe named after its launch date, and starts that file. Each
' failing step prints a message and returns False. The command returns True only after the process
' has been started.
Imports Lorvivex.LicenseManagementSystem.Misc
Imports System.IO


Public Class MakeUpdateCommand
    Inherits BaseCommand

    Private Property _FileDownloader As New FileDownloader
    Private Property _CheckUpdate As New WSNewVersionChecker


    Public Sub New()
        CommandName = "MakeUpdate"
        MinOptions = 0
    End Sub

    Public Overrides Function Execute() As Boolean

        'Obtenemos los datos de la ultima actualizacion
        Dim InfoUpdate As _
        ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCOAgentupdates

        InfoUpdate = _CheckUpdate.GetNewVersionData
        ' A Nothing result stops the command before any folder or download work takes place.
        If IsNothing(InfoUpdate) Then
            Console.WriteLine("No se realizará la actualización")
            Return False
        End If

        'creamos el directorio en el que almacenaremos la actualización
        If Not CreateUpdateFolder() Then
            Console.WriteLine("No se ha podido crear la carpeta para almacenar las actualizaciones")
            Console.WriteLine("Confirme que cuenta con los permisos adecuados")
            Return False
        End If

        'Guardamos el directorio en el que almacenaremos la actualización
        Dim UpdateFolderName As String
        ' This path must match the one built in CreateUpdateFolder, because the two are composed
        ' separately.
        UpdateFolderName = System.Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & _
        "\Lorvivex\Licenses\Updates"

        'Actualizamos las direcciones de localizacion
        _FileDownloader.SourcePath = InfoUpdate.Url
        'El ejecutable se guarda en la ruta Lorvivex\Licenses\Updates con el formato "fechaDeLanzamiento".exe
        _FileDownloader.DestinationPath = UpdateFolderName & "\" & _
        InfoUpdate.LaunchDate.ToShortDateString().Replace("/", "-") & ".exe"

        ' The file name comes from LaunchDate.ToShortDateString, whose format depends on the
        ' current culture. Slashes are replaced with dashes so the date can be used as a file
        ' name.
        If Not _FileDownloader.DownloadFile Then
            Console.WriteLine("No se ha podido descargar la actualización")
            Return False
        End If

        Console.WriteLine("Se va a lanzar la actualización " & InfoUpdate.LaunchDate)

        ' The downloaded executable is started and not waited for, so True only means the launch
        ' was requested.
        Process.Start(_FileDownloader.DestinationPath)

        Return True

    End Function

    Private Function CreateUpdateFolder() As Boolean

        Dim UpdateFolderName As String = System.Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & _
        "\Lorvivex\Licenses\Updates"
        Try
            ' An existing folder is left untouched. Any exception from the check or the creation
            ' becomes False, which Execute reports as a permissions problem.
            If Not Directory.Exists(UpdateFolderName) Then
                Directory.CreateDirectory(UpdateFolderName)
            End If
        Catch
            Return False
        End Try

        Return True

    End Function

End Class
