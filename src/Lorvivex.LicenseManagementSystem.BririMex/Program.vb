''' <summary>
''' ObmezaCommander /Comando -opcion parám_1 parám_2...parám_N: runs one command of CommandFactory.
''' Exit code 0 when the command ran and succeeded, 1 otherwise.
''' </summary>
Public Module Program

    Public Function Main(args As String()) As Integer
        Dim CommandName As String = If(args.Length = 0, "Help", args(0).TrimStart("/"c))
        Dim Command As BaseCommand = CommandFactory.GetCommand(CommandName)
        If IsNothing(Command) Then
            Console.WriteLine("El comando " & CommandName & " no se admite, al menos en esta versión del programa")
            Return 1
        End If

        'Cada "-opcion" recoge los parámetros que la siguen
        For Each Arg As String In args.Skip(1)
            If Arg.StartsWith("-") Then
                Command.Options.Add(New CommandOption With {.OptionName = Arg.Substring(1)})
            ElseIf Command.Options.Count > 0 Then
                Command.Options.Last.OptionParams.Add(Arg)
            Else
                Console.WriteLine("El parámetro " & Arg & " no pertenece a ninguna opción")
                Return 1
            End If
        Next

        Dim ErrorList As String = Command.Validate()
        If ErrorList <> String.Empty Then
            Console.WriteLine(ErrorList)
            Return 1
        End If

        Return If(Command.Execute(), 0, 1)
    End Function

End Module
