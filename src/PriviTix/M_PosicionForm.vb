Module M_PosicionForm
    ''' <summary>
    ''' Establece la posicion de un dialogo respecto a la posicion del cursor vertical
    ''' </summary>
    ''' <param name="Alto">Alto del formulario a mostrar o mover</param>
    ''' <returns>Posicion teniendo en cuenta los limites del area de trabajo</returns>
    Public Function mousePosicionTop(ByVal Alto As Integer) As Integer
        Dim altoForm As Integer = Alto
        Dim posy As Integer = Cursor.Position.Y
        ' The top edge sits 100 px above the cursor and is pulled up when the form would pass the
        ' primary screen's working-area height. Cursor 700, form 500, area 1040 gives 540. The
        ' result can be negative.
        If posy - 100 + altoForm - Screen.PrimaryScreen.WorkingArea.Height > 0 Then
            Return posy - 100 - (posy - 100 + altoForm - Screen.PrimaryScreen.WorkingArea.Height)
        Else
            Return posy - 100
        End If


    End Function

    ''' <summary>
    ''' Establece la posicion de un dialogo respecto a la posicion del cursor horizontal
    ''' </summary>
    ''' <param name="Ancho">Ancho del formulario a mostrar o mover</param>
    ''' <returns>Posicion teniendo en cuenta los limites del area de trabajo</returns>

    Public Function mousePosicionLeft(ByVal Ancho As Integer) As Integer
        Dim anchoform As Integer = Ancho
        Dim posx As Integer = Cursor.Position.X
        ' The same rule applies horizontally, against the working-area width.
        If posx - 100 + anchoform - Screen.PrimaryScreen.WorkingArea.Width > 0 Then
            Return posx - 100 - (posx - 100 + anchoform - Screen.PrimaryScreen.WorkingArea.Width)
        Else
            Return posx - 100
        End If
    End Function
End Module
