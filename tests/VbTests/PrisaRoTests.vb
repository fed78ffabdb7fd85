' Exercises the document-count licence validator in PrisaRo. Control records are written with
' Guardar and read back with Leer, and a validator configured through ConfigServerLicense then
' checks them. Each test works in its own temporary folder, which holds a local copy, a database
' copy and a per-workstation record of the control data. Validador writes all three files and
' configures a validator over them in one step, with the licence starting ten days back. The tests
' cover file integrity, licence days, lock flags, the document limit and the merging of differing
' copies.
Imports System.IO
Imports PrisaRo
Imports Xunit

Public Class PrisaRoTests
    ''' <summary>
    ''' xUnit creates a new class instance for each test, so each test gets its own folder.
    ''' </summary>
    Private ReadOnly _dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "prisaro_" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>
    ''' The bloqueado value is the lock flag. The database path and user id are fixed values that
    ''' only need to survive the save and read.
    ''' </summary>
    Private Function Control(bloqueado As Integer, ParamArray annos() As XMLRegistros.ANNO) As XMLRegistros.CONTROLLITE
        Return New XMLRegistros.CONTROLLITE With {
            .BLOQUEADO = New XMLRegistros.BLOQUEADO With {.Valor = bloqueado},
            .BASEDATOS = New XMLRegistros.BASEDATOS With {.Ruta = "1-2-3"},
            .USUARIO = New XMLRegistros.USUARIO With {.Id = "S-1"},
            .ANNO = annos.ToList()}
    End Function

    Private Function Anno(num As String, dig As Integer, reg As Integer) As XMLRegistros.ANNO
        Return New XMLRegistros.ANNO With {.Num = num, .Docdigitalizados = dig, .Docregistrados = reg}
    End Function

    ' Writes the local and database copies and the workstation record, then configures the validator.
    Private Function Validador(local As XMLRegistros.CONTROLLITE, bd As XMLRegistros.CONTROLLITE, maxDocs As Integer, dias As Integer, Optional puesto As Integer = 0) As PrisaRo.Digifactin
        ' The files are written through Guardar, in the same encoded form that the validator
        ' reads.
        PrisaRo.Digifactin.Guardar(local, Path.Combine(_dir, "local"))
        PrisaRo.Digifactin.Guardar(bd, Path.Combine(_dir, "bd"))
        PrisaRo.Digifactin.Guardar(New XMLRegistros.CONTROLPORPUESTO With {.BLOQUEADO = New XMLRegistros.BLOQUEADO With {.Valor = puesto}}, Path.Combine(_dir, "puesto"))
        Dim v As New PrisaRo.Digifactin
        ' ConfigServerLicense returns 0 when all three files load. The licence runs for the given
        ' number of days, starting ten days ago.
        Assert.Equal(0, v.ConfigServerLicense(Path.Combine(_dir, "bd"), Path.Combine(_dir, "local"), Path.Combine(_dir, "puesto"), _dir, maxDocs, New List(Of Integer) From {dias}, Today.AddDays(-10)))
        Return v
    End Function

    <Fact>
    Public Sub ControlRecords_WriteEncryptedAndReadBack()
        Dim ruta As String = Path.Combine(_dir, "registrarConf.exe")
        PrisaRo.Digifactin.Guardar(Control(1, Anno("2025", 7, 3), Anno("2026", 4, 9)), ruta)

        ' The saved file does not contain the root element name in plain text, yet Leer restores
        ' every field.
        Assert.DoesNotContain("CONTROLLITE", File.ReadAllText(ruta))
        Dim leido = PrisaRo.Digifactin.Leer(Of XMLRegistros.CONTROLLITE)(ruta)
        Assert.Equal(1, leido.BLOQUEADO.Valor)
        Assert.Equal("1-2-3", leido.BASEDATOS.Ruta)
        Assert.Equal({"2025", "2026"}, leido.ANNO.Select(Function(a) a.Num))
        Assert.Equal(9, leido.ANNO(1).Docregistrados)
    End Sub

    <Fact>
    Public Sub AlteredOrMissingControlFile_FailsRegFiles()
        Dim v = Validador(Control(0, Anno("2026", 1, 1)), Control(0, Anno("2026", 1, 1)), 0, 30)
        Assert.True(v.ValidateRegFiles())
        ' A plain-XML database copy is not in the saved format. Reconfiguring therefore returns 1,
        ' ValidateRegFiles fails and ValidateRegData returns 1.
        File.WriteAllText(Path.Combine(_dir, "bd"), "<CONTROLLITE/>")
        Assert.Equal(1, v.ConfigServerLicense(Path.Combine(_dir, "bd"), Path.Combine(_dir, "local"), Path.Combine(_dir, "puesto"), _dir, 0, New List(Of Integer) From {30}, Today))
        Assert.False(v.ValidateRegFiles())
        Assert.Equal(1, v.ValidateRegData())
    End Sub

    <Fact>
    Public Sub LicenceDays_AreAddedUpAndExpire()
        ' An unconfigured validator fails, and so does one whose 10 days started 10 days ago.
        Assert.False(New PrisaRo.Digifactin().ValidateLicense())
        Assert.False(Validador(Control(0), Control(0), 0, 10).ValidateLicense())
        Dim v As New PrisaRo.Digifactin
        ' The day counts are added up: 6 + 5 = 11 days, starting 10 days ago, still covers today.
        v.ConfigServerLicense("", "", "", _dir, 0, New List(Of Integer) From {6, 5}, Today.AddDays(-10))
        Assert.True(v.ValidateLicense())
    End Sub

    <Fact>
    Public Sub LockFlags_BlockInAnyRecord()
        ' Any lock flag blocks: -1 in the database copy or 1 in the workstation record, while 0
        ' everywhere does not.
        Assert.False(Validador(Control(0), Control(0), 0, 30).EstoyBloqueadoPorArchivosControl)
        Assert.True(Validador(Control(0), Control(-1), 0, 30).EstoyBloqueadoPorArchivosControl)
        Assert.True(Validador(Control(0), Control(0), 0, 30, puesto:=1).EstoyBloqueadoPorArchivosControl)
    End Sub

    <Fact>
    Public Sub DocumentLimit_BlocksAtTheMaximumOfEitherCount()
        ' GetDocsDig gives 50 and GetDocsReg gives 49. The digitised count reaches the maximum of
        ' 50, so the validator blocks and ValidateRegData returns 99.
        Dim v = Validador(Control(0, Anno("2025", 2, 49)), Control(0, Anno("2026", 50, 1)), 50, 30)
        Assert.Equal(50, v.GetDocsDig())
        Assert.Equal(49, v.GetDocsReg())
        Assert.True(v.EstoyBloqueadoPorMaximoDocumentos)
        Assert.Equal(99, v.ValidateRegData())
        ' A maximum of 0 does not block, even at 50 digitised documents.
        Assert.False(Validador(Control(0, Anno("2026", 50, 1)), Control(0), 0, 30).EstoyBloqueadoPorMaximoDocumentos)
    End Sub

    <Fact>
    Public Sub DifferingCopies_AreJoinedWithTheHigherCounts()
        ' The copies differ, and ValidateRegData returns 2 on this pass.
        Dim v = Validador(Control(0, Anno("2025", 5, 1), Anno("2026", 2, 2)), Control(0, Anno("2026", 3, 1)), 100, 30)
        Assert.True(v.ValidateDB())
        Assert.Equal(2, v.ValidateRegData())

        ' The database copy now holds the joined records. Year 2025 comes from the local copy
        ' alone, and 2026 takes max(2,3) = 3 digitised and max(2,1) = 2 registered.
        Dim bd = PrisaRo.Digifactin.Leer(Of XMLRegistros.CONTROLLITE)(Path.Combine(_dir, "bd"))
        Assert.Equal({"2025:5:1", "2026:3:2"}, bd.ANNO.Select(Function(a) a.Num & ":" & a.Docdigitalizados & ":" & a.Docregistrados))
        ' Reconfigured over copies that now match, the data check returns 0.
        v.ConfigServerLicense(Path.Combine(_dir, "bd"), Path.Combine(_dir, "local"), Path.Combine(_dir, "puesto"), _dir, 100, New List(Of Integer) From {30}, Today)
        Assert.Equal(0, v.ValidateRegData())
    End Sub
End Class
