' Builds a box out of double-line box-drawing characters as a single string and writes it to the
' console in the border colour. CreateRectangle moves the console cursor to Location before it
' builds the string. Because of this, GetString also repositions the cursor, just as Draw does.
Imports System.Drawing
Imports System.Text

Public Class ConsoleRectangle

    Public Property Location As Point
    Public Property Width As Integer
    Public Property Height As Integer

    Public BorderColor As ConsoleColor

    Public Sub New(width As Integer, height As Integer, location As Point, borderColor As ConsoleColor)
        Me.Width = width
        Me.Height = height
        Me.Location = location
        Me.BorderColor = borderColor

    End Sub

    Public Sub Draw()

        Console.ForegroundColor = Me.BorderColor
        System.Console.Write(CreateRectangle)
        Console.ResetColor()

    End Sub

    Public Function GetString() As String

        Return CreateRectangle()

    End Function

    Private Function CreateRectangle() As String

        Console.CursorTop = Me.Location.Y
        Console.CursorLeft = Me.Location.X

        Dim rect As New StringBuilder

        'preparamos las cadenas necesarias para la impresión
        Dim HorzLine As String = ""
        Dim VertLine As String = ""

        rect.Append(" ╔")
        ' The loop runs Width+1 times, so a Width of 50 gives 51 bar characters and 51 interior
        ' spaces.
        For i As Integer = 0 To Me.Width
            HorzLine = HorzLine & " "
            rect.Append("═")
        Next
        ' The top line starts at column X with a space, which puts the corner at X+1. Later lines
        ' start at column 0, so X+1 spaces of padding put each wall directly under that corner.
        For i As Integer = 0 To Me.Location.X
            VertLine = VertLine & " "
        Next
        rect.Append("╗" & System.Environment.NewLine)

        ' This adds Height+1 interior rows, so a Height of 2 gives three rows and five lines in
        ' total.
        For i As Integer = 0 To Me.Height
            rect.Append(VertLine & "║" & HorzLine & "║" & Environment.NewLine)
        Next

        rect.Append(VertLine & "╚")
        For i As Integer = 0 To Me.Width
            rect.Append("═")
        Next

        rect.Append("╝" & Environment.NewLine)

        Return rect.ToString

    End Function

End Class
