' Reports whether the current Windows user is in the built-in Administrators role.
Imports System.Security.Principal

Public Class PrivilegesUtl

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Overridable, so a subclass can substitute its own role check.
    ''' </summary>
    Public Overridable Function ElevatedPrivileges() As Boolean
        Dim identity As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim principal As New WindowsPrincipal(identity)
        Return principal.IsInRole(WindowsBuiltInRole.Administrator)
    End Function

End Class
