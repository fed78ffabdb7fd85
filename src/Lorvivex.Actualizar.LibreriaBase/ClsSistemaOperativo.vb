' Works out the running Windows version, preferring the registry's CurrentVersion numbers over
' Environment.OSVersion, and maps it to TipoSOenum; WindowsXP_o_Anterior builds on that result.
Imports Microsoft.Win32

''' <summary>
''' Operating system as TipoSOenum. Systems other than Windows are Unknown, with the platform's
''' own description.
''' </summary>
Public Class ClsInfoSO
    Public Property Id As TipoSOenum = TipoSOenum.Unknown
    Public Property Descripcion As String = String.Empty
End Class

Public Class ClsSistemaOperativo

    Public Function GetOperatingSystemType() As ClsInfoSO
        Dim info As New ClsInfoSO With {.Descripcion = Environment.OSVersion.VersionString}
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return info
        Dim v = Environment.OSVersion.Version
        ' Without a manifest, Windows 8.1 and 10 report 6.2; their own key tells the real number.
        Using key = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
            If key IsNot Nothing Then
                info.Descripcion = CStr(key.GetValue("ProductName", info.Descripcion))
                ' When the key lacks CurrentMajorVersionNumber, the OSVersion numbers are kept.
                If key.GetValue("CurrentMajorVersionNumber") IsNot Nothing Then
                    v = New Version(CInt(key.GetValue("CurrentMajorVersionNumber")), CInt(key.GetValue("CurrentMinorVersionNumber", 0)))
                End If
            End If
        End Using
        ' Major*10+Minor packs both into one key: 6.3 gives 63 (Win81) and 10.0 gives 100; an
        ' unlisted pair leaves Id as Unknown.
        Select Case v.Major * 10 + v.Minor
            Case 50 : info.Id = TipoSOenum.Win2000
            Case 51 : info.Id = TipoSOenum.WinXP
            Case 52 : info.Id = TipoSOenum.WinXP64bits
            Case 60 : info.Id = TipoSOenum.WinVista
            Case 61 : info.Id = TipoSOenum.Win7
            Case 62 : info.Id = TipoSOenum.Win8
            Case 63 : info.Id = TipoSOenum.Win81
            Case 100 : info.Id = TipoSOenum.Win10
        End Select
        Return info
    End Function

    Public Function WindowsXP_o_Anterior() As Boolean
        Dim id = GetOperatingSystemType().Id
        ' Depends on the TipoSOenum order, with XP and older at or below WinXP64bits; Unknown is
        ' ruled out first.
        Return id <> TipoSOenum.Unknown AndAlso id <= TipoSOenum.WinXP64bits
    End Function

End Class
