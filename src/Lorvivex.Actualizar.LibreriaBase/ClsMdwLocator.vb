''' <summary>
''' Finds the Access workgroup file (Lorvivex.mdw) of an installation.
''' </summary>
Public Class ClsMdwLocator

    ''' <summary>
    ''' The Lorvivex.mdw in the installation's root folder, else "".
    ''' </summary>
    Public Function GetMdwLocation(ByVal carpetaRaiz As String) As String
        If String.IsNullOrEmpty(carpetaRaiz) Then Return String.Empty
        Dim mdw As String = IO.Path.Combine(carpetaRaiz, "Lorvivex.mdw")
        Return If(IO.File.Exists(mdw), mdw, String.Empty)
    End Function

End Class
