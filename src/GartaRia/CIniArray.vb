''' <summary>
''' Reads and writes "clave=valor" entries under "[SECCION]" in INI files (names compared without
''' case), in managed code.
''' </summary>
Public Class CIniArray

    ''' <summary>
    ''' Each header line switches enSeccion, so keys count only between the matching header and the
    ''' next one. A section that appears twice is searched in both places, and the first match wins.
    ''' Lines without "=" are skipped. The value is trimmed, so "Clave = a b " gives "a b". A
    ''' missing file gives valorPorDefecto.
    ''' </summary>
    Public Shared Function ObtenerValor(archivo As String, seccion As String, clave As String, valorPorDefecto As String) As String
        If Not IO.File.Exists(archivo) Then Return valorPorDefecto
        Dim enSeccion As Boolean = False
        For Each linea As String In IO.File.ReadAllLines(archivo, System.Text.Encoding.Default)
            Dim l As String = linea.Trim
            If l.StartsWith("[") Then
                ' Trimming brackets and spaces lets "[ General ]" match "general".
                enSeccion = String.Equals(l.Trim("["c, "]"c).Trim, seccion, StringComparison.OrdinalIgnoreCase)
            ElseIf enSeccion AndAlso l.Contains("=") AndAlso String.Equals(l.Substring(0, l.IndexOf("=")).Trim, clave, StringComparison.OrdinalIgnoreCase) Then
                Return l.Substring(l.IndexOf("=") + 1).Trim
            End If
        Next
        Return valorPorDefecto
    End Function

    ''' <summary>
    ''' Only the first occurrence of the section is searched. The first matching key there is
    ''' replaced. Otherwise the key is inserted at the end of that section, and a new section is
    ''' added at the end of the file when none exists.
    ''' </summary>
    Public Shared Sub EscribirValor(archivo As String, seccion As String, clave As String, valor As String)
        Dim lineas As New List(Of String)
        If IO.File.Exists(archivo) Then lineas.AddRange(IO.File.ReadAllLines(archivo, System.Text.Encoding.Default))
        Dim inicio As Integer = -1
        Dim fin As Integer = lineas.Count
        For i As Integer = 0 To lineas.Count - 1
            Dim l As String = lineas(i).Trim
            If l.StartsWith("[") Then
                ' The next header marks the end of the target section, so a new key goes just
                ' before it.
                If inicio >= 0 Then fin = i : Exit For
                If String.Equals(l.Trim("["c, "]"c).Trim, seccion, StringComparison.OrdinalIgnoreCase) Then inicio = i
            ElseIf inicio >= 0 AndAlso l.Contains("=") AndAlso String.Equals(l.Substring(0, l.IndexOf("=")).Trim, clave, StringComparison.OrdinalIgnoreCase) Then
                ' The line is rewritten with clave exactly as passed, so the original key's case
                ' and spacing are lost.
                lineas(i) = clave & "=" & valor
                IO.File.WriteAllLines(archivo, lineas, System.Text.Encoding.Default)
                Return
            End If
        Next
        If inicio < 0 Then
            lineas.Add("[" & seccion & "]")
            fin = lineas.Count
        End If
        ' For ["[A]","x=1","[B]"], writing A/y=2 gives fin=2, so "y=2" lands before "[B]".
        lineas.Insert(fin, clave & "=" & valor)
        IO.File.WriteAllLines(archivo, lineas, System.Text.Encoding.Default)
    End Sub

End Class
