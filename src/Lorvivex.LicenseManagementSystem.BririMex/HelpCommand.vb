' Prints the usage text for the tool. With no options it clears the console and frames the command
' list with a blue boxed header and a red warning footer. When any option is given (Validate
' accepts only CLEAN), it prints just the list. DrawHeader positions its title and the body text
' by counting rows up and down from where ConsoleRectangle leaves the cursor.
Imports System.Text
Imports System.Drawing

Class HelpCommand
    Inherits BaseCommand

    ''' <summary>
    ''' indent supplies cursor columns in DrawHeader, while indentText pads the text in DrawText and
    ''' DrawFooter; both assume a width of 4.
    ''' </summary>
    Dim indent As Integer = 4
    Dim indentText As String = New String(" "c, 4)

    Public Sub New()
        CommandName = "Help"
        MinOptions = 0
        AvailableOptions.Add("CLEAN")
    End Sub

    Public Overrides Function Execute() As Boolean


        'Si no se define ninguna opción dibujamos cabecera y pie de página para que parezca un fichero de ayuda completo
        Dim simpleHelp As Boolean = Not IsNothing(Options.FirstOrDefault)

        'Borramos la consola 
        If Not simpleHelp Then
            ' The console is cleared only for the full help, so the short form is appended below
            ' whatever the console already shows.
            Console.Clear()
            DrawHeader()
        End If

        'Dibujamos el cuerpo de la ayuda
        DrawText()

        'Mostramos el pie
        If Not simpleHelp Then DrawFooter()

        Return True

    End Function

    Private Sub DrawHeader()

        Dim RectPoint As New Point(3, 3)

        ' At location (3,3) with height 2, the box fills rows 3 to 7, and its final newline leaves
        ' the cursor at row 8, column 0.
        Dim Rectangulo As New ConsoleRectangle(50, 2, RectPoint, ConsoleColor.Blue)

        Rectangulo.Draw()
        ' Moving up 3 from row 8 reaches row 5, the middle interior row. Column 7 lies just inside
        ' the left wall, which sits at column 4.
        Console.SetCursorPosition(indent + 3, Console.CursorTop - 3)
        Console.Write("Lorvivex Commander 1.0  ©2012 - Ayuda")
        ' Moving down 4 from row 5 puts the body on row 9, one blank line below the box, starting
        ' at column 4.
        Console.SetCursorPosition(indent, Console.CursorTop + 4)

    End Sub

    Private Sub DrawText()

        Dim help As New StringBuilder

        ' This first line has no padding because it starts at the column DrawHeader left, or at
        ' the current position in short mode.
        help.Append("Herramienta para ejecutar comandos de administración" & Environment.NewLine)
        help.Append(indentText & "Sintaxis: ObmezaCommander /Comando -opcion parám_1 parám_2...parám_N" & Environment.NewLine & Environment.NewLine)
        help.Append(indentText & "Comandos Disponibles:" & Environment.NewLine & Environment.NewLine)
        help.Append(indentText & indentText & "/Help [/H]" & vbTab & vbTab & vbTab & "Muestra esta ayuda" & Environment.NewLine)
        help.Append(indentText & indentText & "/DelLicFile [/DLF]" & vbTab & vbTab & "Borrar archivo de licencia" & Environment.NewLine)
        help.Append(indentText & indentText & "/DelCliFile [/DCF]" & vbTab & vbTab & "Dejar de recordar user/pass del cliente" & Environment.NewLine)
        help.Append(indentText & indentText & "/DelDisFile [/DDF]" & vbTab & vbTab & "Dejar de recordar user/pass del distribuidor" & Environment.NewLine)
        help.Append(indentText & indentText & "/CheckUpdate [/CU]" & vbTab & vbTab & "Informa de si existe alguna actualización nueva para obmezaAgent" & Environment.NewLine)
        help.Append(indentText & indentText & "/MakeUpdate [/MU]" & vbTab & vbTab & "Inicia la actualización de obmezaAgent" & Environment.NewLine)
        help.Append(indentText & indentText & "/ShowAgentVersion [/VER]" & vbTab & vbTab & "Muestra los datos de la versión del agente instalado" & Environment.NewLine)
        help.Append(indentText & indentText & "/ForcePing [/F]" & vbTab & vbTab & vbTab & "Reinicia el servicio Agente y lo fuerza a contactar con el servidor" & Environment.NewLine)
        help.Append(indentText & indentText & "/CheckAgentService [/CAS]" & vbTab & vbTab & "Informa de si el servicio agente se encuentra instalado en el equipo" & Environment.NewLine)
        help.Append(indentText & indentText & "/CheckIdPC [/ID]" & vbTab & vbTab & "Obtiene la ID unica del equipo" & Environment.NewLine)


        Console.Write(help.ToString)

    End Sub

    Private Sub DrawFooter()

        ' The colour is reset after writing, so output that follows returns to the default
        ' colours.
        Console.ForegroundColor = ConsoleColor.Red

        Dim help As New StringBuilder

        help.Append(Environment.NewLine & indentText & "Utilice esta herramienta con precaución" & Environment.NewLine)

        Console.Write(help.ToString)

        Console.ResetColor()


    End Sub

End Class
