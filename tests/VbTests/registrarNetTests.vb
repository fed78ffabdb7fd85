' Runs registrarNet.exe inside the test domain, where ExecuteAssembly returns the program's exit
' code, and checks the codes for registering, unregistering and bad input.
Imports Xunit

Public Class registrarNetTests
    Private Shared Function Ejecutar(ParamArray args() As String) As Integer
        Return AppDomain.CurrentDomain.ExecuteAssembly(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "registrarNet.exe"), args)
    End Function

    <Fact>
    Public Sub Main_RegistraElEnsambladoOIndicaQueLaPlataformaNoLoPermite()
        Dim dll As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GartaRia.dll")
        Dim resultado As Integer = Ejecutar("-r", dll)
        ' Either 0 or 3 passes, but -ru must give the same code as -r.
        Assert.Contains(resultado, {0, 3})
        Assert.Equal(resultado, Ejecutar("-ru", dll))
    End Sub

    <Fact>
    Public Sub Main_RechazaArgumentosYDllsQueNoCargan()
        Assert.Equal(1, Ejecutar())
        Assert.Equal(1, Ejecutar("-x", "a.dll"))
        ' A random GUID name makes sure the dll does not exist.
        Assert.Equal(2, Ejecutar("-r", IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".dll")))
    End Sub
End Class
