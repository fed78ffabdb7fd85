''' <summary>
''' Maps numeric file-error codes to message text, optionally appending a creation date to the
''' message.
''' </summary>
Friend Module MensajesExcepcionArchivo
    Private _DiccMensajes As New Dictionary(Of Integer, String) From {
        {1, "El archivo no existe o no se puede acceder a el."},
        {2, "El archivo no tiene extensión .pdf."},
        {3, "El archivo tiene una fecha de creación muy anterior al HotFolder."},
        {4, "No se ha podido obtener el autor (Propietario Windows) del archivo."},
        {5, "No se ha podido cargar archivo."}
    }
    Public Function DevolverMensaje(ByRef keyIndx As Integer, Optional fecha As String = "") As String
        ' Keys run 1 to 5; any other code throws KeyNotFoundException.
        Dim m = _DiccMensajes(keyIndx)
        ' An empty or missing fecha leaves the message unchanged; otherwise a carriage return and
        ' a "Fecha de Creación:" line are appended.
        If Not String.IsNullOrEmpty(fecha) Then
            m = m & vbCr & "Fecha de Creación: " & fecha
        End If

        Return m
    End Function
End Module
