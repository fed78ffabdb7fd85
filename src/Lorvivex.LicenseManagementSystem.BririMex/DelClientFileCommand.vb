Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

''' <summary>
''' Forgets the client's user and password that the agent keeps (Client.bin).
''' </summary>
Public Class DelClientFileCommand
    Inherits BaseCommand

    Public Sub New()
        CommandName = "DelCliFile"
        MinOptions = 0
    End Sub

    Public Overrides Function Execute() As Boolean
        Return DeleteFiles(AgentConfig.Instance.ClientFilePathList)
    End Function

    ''' <summary>
    ''' Deletes every file of the list that exists; False when one could not be deleted.
    ''' </summary>
    Friend Shared Function DeleteFiles(ListFilePaths As List(Of String)) As Boolean
        Dim Result As Boolean = True
        Console.WriteLine(Environment.NewLine)
        For Each FilePath As String In ListFilePaths
            If IO.File.Exists(FilePath) Then
                Console.WriteLine("Se intentará borrar el archivo->" & FilePath)
                Try
                    IO.File.Delete(FilePath)
                    Console.WriteLine(vbTab & "Archivo borrado correctamente")
                Catch ex As Exception
                    Console.WriteLine(vbTab & "No puedo borrarse el archivo")
                    Result = False
                End Try
            End If
        Next
        Return Result
    End Function

End Class
