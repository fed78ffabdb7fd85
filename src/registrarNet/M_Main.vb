''' <summary>
''' registrarNet.exe -r "dll" registers the COM classes of a .NET assembly (as regasm /codebase);
''' -ru unregisters them first and then registers them again. Where the runtime has no COM
''' registration (Mono), the assembly is still loaded and checked, and the log and the console say
''' that nothing was registered. Exit code: 0 done, 1 wrong arguments, 2 the DLL cannot be loaded,
''' 3 registration not possible here.
''' </summary>
Module M_Main

    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 OrElse (args(0) <> "-r" AndAlso args(0) <> "-ru") Then
            Console.WriteLine("Uso: registrarNet.exe -r|-ru ""<dll>""")
            Return 1
        End If
        Dim ensamblado As Reflection.Assembly
        Try
            ensamblado = Reflection.Assembly.LoadFrom(args(1))
        Catch ex As Exception
            Log(args(1) & ": " & ex.Message)
            Console.WriteLine(ex.Message)
            Return 2
        End Try
        Try
            Dim registro As New RegistrationServices
            If args(0) = "-ru" Then registro.UnregisterAssembly(ensamblado)
            registro.RegisterAssembly(ensamblado, AssemblyRegistrationFlags.SetCodeBase)
            Log("Registrado para COM: " & args(1))
            Console.WriteLine("Registrado para COM: " & args(1))
            Return 0
        Catch ex As Exception When TypeOf ex Is NotImplementedException OrElse TypeOf ex Is PlatformNotSupportedException
            Log("Registro COM no disponible en esta plataforma, no se ha registrado: " & args(1))
            Console.WriteLine("Registro COM no disponible en esta plataforma, no se ha registrado: " & args(1))
            Return 3
        Catch ex As Exception
            Log(args(1) & ": " & ex.ToString)
            Console.WriteLine(ex.Message)
            Return 3
        End Try
    End Function

End Module
