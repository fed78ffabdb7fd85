' Checks that Fixit's Main leaves the lanmanserver DisableLeasing value at 0 when its check does
' not pass on the test machine, while DesactivarLeasing called directly sets it to 1; the test
' shares the Actualizador collection with the other tests that write under HKLM.
Imports Lorvivex.DisableLeasing.Fixit
Imports Microsoft.Win32
Imports Xunit

<Collection("Actualizador")>
Public Class LorvivexDisableLeasingFixitTests
    Private Const Clave As String = "SYSTEM\CurrentControlSet\Services\lanmanserver\parameters"

    ''' <summary>
    ''' OpenSubKey returns Nothing for a missing key, so this read relies on the key created below.
    ''' </summary>
    Private Function Valor() As Integer
        Using key = Registry.LocalMachine.OpenSubKey(Clave)
            Return CInt(key.GetValue("DisableLeasing"))
        End Using
    End Function

    <Fact>
    Public Sub NotWindows10_LeavesTheValueAlone_BehindTheCheckSetsIt()
        ' Starts from 0 so that the effect of each call shows.
        Using key = Registry.LocalMachine.CreateSubKey(Clave)
            key.SetValue("DisableLeasing", 0, RegistryValueKind.DWord)
        End Using

        Module1.Main()
        Assert.Equal(0, Valor())

        Module1.DesactivarLeasing()
        Assert.Equal(1, Valor())
    End Sub

End Class
