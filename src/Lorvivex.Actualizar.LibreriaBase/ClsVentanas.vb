''' <summary>
''' Top-level windows of running programs.
''' </summary>
Public Class ClsVentanas

    ''' <summary>
    ''' Main window handles of the running Word processes (WINWORD) that show one.
    ''' </summary>
    Public Function GetWordMainWindows() As List(Of IntPtr)
        Return (From p In Process.GetProcessesByName("WINWORD")
                Where p.MainWindowHandle <> IntPtr.Zero
                Select p.MainWindowHandle).ToList
    End Function

End Class
