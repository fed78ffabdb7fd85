' Drives the console program's Main with command-line arguments and checks both its exit code and
' the text it prints. Every test goes through Run, which swaps Console.Out for a StringWriter for
' the duration of the call and then restores it, so the printed text can be asserted on. The
' shared constructor prepares the agent's folders and service before any test runs. The test
' collection attribute keeps these tests from running in parallel with the other classes that
' share that environment. Exit code 0 marks a command that succeeded, and 1 marks one that was
' refused or failed.
Imports System.IO
Imports Lorvivex.LicenseManagementSystem.BririMex
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main
Imports Xunit

' The licence console ObmezaCommander (001), run through its Main as from the command line.
<Collection("Licence agent")>
Public Class LorvivexLicenseManagementSystemBririMexTests

    ''' <summary>
    ''' Whichever of the two agent test classes runs first does the setup; Prepare returns at once
    ''' on every later call.
    ''' </summary>
    Shared Sub New()
        LicenceAgentEnvironment.Prepare()
    End Sub

    ''' <summary>
    ''' Output is ByRef so the captured text reaches the caller even when Main throws, because the
    ''' Finally block restores the original writer and then copies what was written.
    ''' </summary>
    Private Shared Function Run(ByRef output As String, ParamArray args() As String) As Integer
        Dim writer As New StringWriter
        Dim original = Console.Out
        Console.SetOut(writer)
        Try
            Return Program.Main(args)
        Finally
            Console.SetOut(original)
            output = writer.ToString
        End Try
    End Function

    <Fact>
    Public Sub Help_ListsTheCommands()
        Dim output As String = Nothing
        ' /Help with no option prints a boxed banner, recognised by its box-drawing characters,
        ' its version line and a caution note.
        Assert.Equal(0, Run(output, "/Help"))
        Assert.Contains("╔═", output)
        Assert.Contains("Lorvivex Commander 1.0", output)
        Assert.Contains("Utilice esta herramienta con precaución", output)
        ' The short form /h with -clean drops the banner, so the output starts directly with the
        ' description text.
        Assert.Equal(0, Run(output, "/h", "-clean"))
        Assert.StartsWith("Herramienta para ejecutar comandos de administración", output)
        Assert.Contains("Sintaxis: ObmezaCommander /Comando -opcion", output)
        Assert.Contains("/CheckIdPC [/ID]", output)
    End Sub

    <Fact>
    Public Sub WrongCommandOrOption_SpanishMessages()
        Dim output As String = Nothing
        ' An unknown command, an unknown option of a known command and a loose parameter with no
        ' option before it each give exit code 1 and their own message.
        Assert.Equal(1, Run(output, "/Borrar"))
        Assert.Contains("El comando Borrar no se admite, al menos en esta versión del programa", output)
        Assert.Equal(1, Run(output, "/Help", "-Todo"))
        Assert.Contains("La opcion Todo para el comando Help no se admite o se desconoce.", output)
        Assert.Equal(1, Run(output, "/DLF", "suelto"))
        Assert.Contains("El parámetro suelto no pertenece a ninguna opción", output)
    End Sub

    <Fact>
    Public Sub DelLicFileAndDelCliFile_DeleteTheAgentsFiles()
        ' Only the first path of each list is used. The licence folder is created because it
        ' cannot exist yet under the fresh temporary root.
        Dim licence = AgentConfig.Instance.LicenseFileDestinationPathList(0)
        Dim client = AgentConfig.Instance.ClientFilePathList(0)
        Directory.CreateDirectory(Path.GetDirectoryName(licence.Replace("\", "/")))
        File.WriteAllText(licence, "fichero de prueba")
        File.WriteAllText(client, "fichero de prueba")
        Dim output As String = Nothing

        ' /DelLicFile removes the licence file only, so the client file must survive it; the short
        ' form /DCF then removes the client file.
        Assert.Equal(0, Run(output, "/DelLicFile"))
        Assert.False(File.Exists(licence))
        Assert.Contains("Archivo borrado correctamente", output)
        Assert.True(File.Exists(client))
        Assert.Equal(0, Run(output, "/DCF"))
        Assert.False(File.Exists(client))
    End Sub

    <Fact>
    Public Sub CheckIdPC_PrintsTheMachineId()
        Dim output As String = Nothing
        ' The printed id must match the one the configuration holds, and that id is 128 characters
        ' long.
        Assert.Equal(0, Run(output, "/CheckIdPC"))
        Assert.Contains("ID única del equipo: " & AgentConfig.Instance.IdUniqueComputer, output)
        Assert.Equal(128, AgentConfig.Instance.IdUniqueComputer.Length)
    End Sub

    <Fact>
    Public Sub CheckUpdateAndMakeUpdate_NoUpdateFromTheRefusingServer()
        Dim output As String = Nothing
        ' The service refuses every call, so both checking for an update and making one end with
        ' code 1.
        Assert.Equal(1, Run(output, "/CU"))
        Assert.Contains("No hay ninguna actualización nueva para obmezaAgent", output)
        Assert.Equal(1, Run(output, "/MakeUpdate"))
        Assert.Contains("No se realizará la actualización", output)
    End Sub

    <Fact>
    Public Sub AgentServiceCommands_ReportNoServiceHere()
        Dim output As String = Nothing
        ' No agent service is installed on the test machine, so /CAS and /F end with code 1, while
        ' /VER still succeeds and reports agent id 12.
        Assert.Equal(1, Run(output, "/CAS"))
        Assert.Contains("El servicio agente no está instalado en el equipo", output)
        Assert.Equal(1, Run(output, "/F"))
        Assert.Equal(0, Run(output, "/VER"))
        Assert.Contains("(Id de agente 12)", output)
    End Sub

End Class
