''' <summary>
''' GUID text helpers for comparing GUIDs written in any of the GuidFormatEnum forms.
''' </summary>
Public Class ClsGUID

    ''' <summary>
    ''' Lowercase, without braces, parentheses or dashes; Nothing gives "".
    ''' </summary>
    Public Function CleanGUID(ByVal guid As String) As String
        If guid Is Nothing Then Return String.Empty
        Return guid.Trim.Trim("{"c, "}"c, "("c, ")"c).Replace("-", String.Empty).ToLower
    End Function

End Class
