Imports System.IO
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

Public Class DelLicenseFileCommand
    Inherits BaseCommand

    Public Sub New()
        CommandName = "DelLicFile"
        MinOptions = 0
    End Sub

    Public Overrides Function Execute() As Boolean

        '1.-Obtenemos las rutas en las que podría estar el archivo de Licencia
        Dim ListFilePaths As List(Of String) = AgentConfig.Instance.LicenseFileDestinationPathList

        Console.WriteLine(Environment.NewLine)

        '2.-Las Pasamos todas y tratamos de borrar TODOS los archivos de licencia que podamos encontrar
        For Each FilePath As String In ListFilePaths

            If IO.File.Exists(FilePath) Then
                Console.WriteLine("Se intentará borrar el archivo->" & FilePath)
                Try
                    File.Delete(FilePath)
                    Console.WriteLine(vbTab & "Archivo borrado correctamente")
                Catch ex As Exception
                    Console.WriteLine(vbTab & "No puedo borrarse el archivo")
                    Console.WriteLine(vbTab & "Verifique que no está en uso y que cuenta con los permisos adecuados")
                End Try

            End If

        Next

        '3.-Reportamos el resultado

        Return True

    End Function

End Class
