Imports Xunit

Public Class PrisaRoTests
    <Fact>
    Public Sub Placeholder()
        Assert.NotNull(GetType(PrisaRo.XMLRegistros))
    End Sub
End Class
