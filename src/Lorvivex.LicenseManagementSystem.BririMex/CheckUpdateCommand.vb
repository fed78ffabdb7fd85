' Queries the licence service through WSNewVersionChecker and prints the offered update's date,
' URL and notes. It returns True only when an update is offered.
Imports System.ServiceProcess
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

''' <summary>
''' Tells whether the licence service offers an update of the agent, and which.
''' </summary>
Public Class CheckUpdateCommand
    Inherits BaseCommand

    Public Sub New()
        CommandName = "CheckUpdate"
        MinOptions = 0
    End Sub

    Public Overrides Function Execute() As Boolean
        Dim InfoUpdate = New WSNewVersionChecker().GetNewVersionData
        ' Nothing covers both "no update" and "service unreachable", so both print the no-update
        ' message and return False.
        If IsNothing(InfoUpdate) Then
            Console.WriteLine("No hay ninguna actualización nueva para obmezaAgent")
            Return False
        End If
        Console.WriteLine("Actualización disponible: " & InfoUpdate.LaunchDate.ToShortDateString() & " " & InfoUpdate.Url)
        Console.WriteLine(InfoUpdate.Notes)
        Return True
    End Function

End Class
