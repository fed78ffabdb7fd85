' Exercises the GartaRia helper library through its shared functions: hashing strings and files,
' reading and writing INI values, the Propiedades.xml property store, NIF and number checks, log
' rotation, array and file-name utilities, and date parsing. Each test that touches the disk gets
' its own folder from CarpetaTemporal, so no two tests share files and they can run in any order.
' Tests that change the thread culture put it back in a Finally block, because the culture belongs
' to the thread and would otherwise carry into later tests on the same worker.
Imports Xunit
Imports GartaRia

Public Class GartaRiaTests
    ''' <summary>
    ''' Makes a fresh folder under the temp path, named with a GUID in N format (32 hex digits, no
    ''' dashes), and returns it; the folders are not deleted afterwards.
    ''' </summary>
    Private Shared Function CarpetaTemporal() As String
        Dim c As String = IO.Path.Combine(IO.Path.GetTempPath(), "GartaRiaTests_" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(c)
        Return c
    End Function

    <Fact>
    Public Sub CalcularValoresHash_DaElHexDelHashDeCadenaYArchivo()
        ' The expected value is 40 uppercase hex digits with no separators, which is the 20 bytes
        ' of a SHA-1 digest written out.
        Assert.Equal("A9993E364706816ABA3E25717850C26C9CD0D89D", CalcularValoresHash.HashString_Str("abc", CalcularValoresHash.Algorithm.SHA1))
        Dim archivo As String = IO.Path.Combine(CarpetaTemporal(), "a.txt")
        IO.File.WriteAllText(archivo, "abc")
        ' WriteAllText writes UTF-8 without a byte order mark, so the file holds exactly the bytes
        ' of abc, and hashing the file must equal hashing the string.
        Assert.Equal(CalcularValoresHash.HashString_Str("abc", CalcularValoresHash.Algorithm.SHA256), CalcularValoresHash.HashArchivo_Str(archivo, CalcularValoresHash.Algorithm.SHA256))
        ' The _B variant returns raw bytes: SHA-512 gives 64 of them, against 128 characters for
        ' its hex form.
        Assert.Equal(64, CalcularValoresHash.HashString_B("abc", CalcularValoresHash.Algorithm.SHA512).Length)
    End Sub

    <Fact>
    Public Sub CIniArray_EscribeYLeeValoresPorSeccion()
        Dim ini As String = IO.Path.Combine(CarpetaTemporal(), "config.ini")
        ' The INI file does not exist yet, so the read falls back to the default passed in.
        Assert.Equal("122", CIniArray.ObtenerValor(ini, "PATRON", "PUNTOCORTE", "122"))
        IO.File.WriteAllLines(ini, {"[Otros]", "RutaFinalDigiGen=0", "", "[PATRON]", "ARRIBA=270"})
        ' Section and key are matched ignoring case, so this overwrites the existing
        ' RutaFinalDigiGen entry instead of adding a second one, as the read below shows.
        CIniArray.EscribirValor(ini, "otros", "rutafinaldigigen", "1")
        ' A key absent from an existing section is added to that section only; the PATRON read
        ' further down stays empty.
        CIniArray.EscribirValor(ini, "Otros", "Nueva", "x")
        ' A section that does not exist is created together with its key.
        CIniArray.EscribirValor(ini, "NUEVA", "CLAVE", "y")
        Assert.Equal("1", CIniArray.ObtenerValor(ini, "Otros", "RutaFinalDigiGen", ""))
        Assert.Equal("x", CIniArray.ObtenerValor(ini, "Otros", "Nueva", ""))
        Assert.Equal("", CIniArray.ObtenerValor(ini, "PATRON", "Nueva", ""))
        ' Entries that were not written keep the values the file already had.
        Assert.Equal("270", CIniArray.ObtenerValor(ini, "PATRON", "ARRIBA", ""))
        Assert.Equal("y", CIniArray.ObtenerValor(ini, "NUEVA", "CLAVE", ""))
    End Sub

    <Fact>
    Public Sub PropConfig_GuardaYLeePropiedadesEnPropiedadesXml()
        Dim carpeta As String = CarpetaTemporal()
        ' With nothing stored yet, the read gives an empty string rather than an error.
        Assert.Equal("", ObtenerPropConfig(carpeta, "Ruta"))
        Assert.True(ColocarPropConfig(carpeta, "Ruta", "c:\datos"))
        ' The property name is looked up ignoring case.
        Assert.Equal("c:\datos", ObtenerPropConfig(carpeta, "RUTA"))
        Assert.True(ColocarPropConfig(carpeta, "v", "a", "b", "c"))
        ' Several name arguments address one property, and the read must give the same full
        ' sequence of names.
        Assert.Equal("v", ObtenerPropConfig(carpeta, "a", "b", "c"))
        ' Leaving out a middle name finds nothing and returns empty.
        Assert.Equal("", ObtenerPropConfig(carpeta, "a", "c"))
    End Sub

    <Fact>
    Public Sub DirectorioConfiguracionUsuario_EstaBajoLorvivex()
        ' The returned folder must exist after the call; only its parent folder's name is checked,
        ' not the full path, so the base location can differ between machines.
        Dim d As String = DirectorioConfiguracionUsuario()
        Assert.True(IO.Directory.Exists(d))
        Assert.Equal("Lorvivex", IO.Path.GetFileName(IO.Path.GetDirectoryName(d)))
    End Sub

    <Fact>
    Public Sub Verificar_NIF_CompruebaLaLetra()
        ' The NIF is passed by reference: a valid one comes back with its letter in upper case, as
        ' the next assertion checks.
        Dim nif As String = "12345678z"
        ' 12345678 mod 23 = 14, and position 14 of the NIF letter sequence is Z, so the lower-case
        ' z is accepted.
        Assert.True(Verificar_NIF(nif))
        Assert.Equal("12345678Z", nif)
        Assert.False(Verificar_NIF("12345678A"))
        ' A separator inside the digits makes the NIF invalid even though the letter is right.
        Assert.False(Verificar_NIF("1234-5678Z"))
    End Sub

    <Fact>
    Public Sub EsNumero_LimpiaTextoDeOcr()
        ' The dots are dropped as thousands separators and the comma stays as the decimal mark.
        Assert.Equal("1234567,89", EsNumero("1.234.567,89"))
        ' With the second argument True, a letter O is read as zero and the dot is removed: 12.5O
        ' becomes 1250.
        Assert.Equal("1250", EsNumero("12.5O", True))
        ' Text with no digits left gives 0 rather than an empty string.
        Assert.Equal("0", EsNumero("..."))
    End Sub

    <Fact>
    Public Sub Log_RotaElRegistroPasadoSuTamano()
        Dim carpeta As String = CarpetaTemporal()
        ' VB array bounds are inclusive, so this writes C_MAX_SIZE_LOG * 1024 + 1 bytes, one byte
        ' past the limit, which forces a rotation on the next write.
        IO.File.WriteAllBytes(IO.Path.Combine(carpeta, "Registro.log"), New Byte(C_MAX_SIZE_LOG * 1024) {})
        Log(carpeta, "mensaje")
        ' Exactly one rotated copy matching the LogSistema pattern appears, and Registro.log
        ' starts again holding the new message.
        Assert.Single(IO.Directory.GetFiles(carpeta, "LogSistema - *.log"))
        Assert.Contains("mensaje", IO.File.ReadAllText(IO.Path.Combine(carpeta, "Registro.log")))
    End Sub
    <Fact>
    Public Sub M_Arrays_EliminaNulosYEscapaNombresDeFichero()
        Dim arr As Object() = {"a", Nothing, "b"}
        ' The null is removed and b moves up into the freed slot.
        Assert.Equal(1, M_Arrays.EliminarNulos(arr))
        Assert.Equal("b", arr(1))
        ' The dashes and the ñ are dropped and the letters are upper-cased.
        Assert.Equal("X1234567L", M_Arrays.NIFCIF("x-1234567-ñl"))
        ' The name holds each character the escaping handles, plus a tab.
        Dim nombre As String = "a/b_c:d*e?f<g>h|i""j\k" & vbTab
        ' Escapes are marked with underscores: / becomes _b_, a literal _ is doubled and : becomes
        ' _d_. The first twelve characters are therefore a, _b_, b, __, c, _d_, d.
        Assert.Equal("a_b_b__c_d_d", M_Arrays.adaptStrANombreFichero(nombre).Substring(0, 12))
        ' The escaping can be undone: converting back gives the original name, tab and quote
        ' included.
        Assert.Equal(nombre, M_Arrays.convNombreFicheroAStr(M_Arrays.adaptStrANombreFichero(nombre)))
        ' With False the asterisk stays as it is, while the slash is still escaped.
        Assert.Equal("F_b_1*", M_Arrays.adaptStrANombreFichero("F/1*", False))
        Dim cadenas As String() = {"", "a", "", "b"}
        ' Two empty strings are removed, yet 1 is returned, which is the upper index of the two
        ' kept entries; the same reading fits the 1 that EliminarNulos returned above.
        Assert.Equal(1, M_Arrays.EliminarCadenasVacias(cadenas))
        Assert.Equal({"a", "b"}, cadenas.Take(2))
        Dim ruta As String = IO.Path.Combine(CarpetaTemporal(), "x", "y")
        ' Creates the nested x and y folders in one call and returns the path it was given.
        Assert.Equal(ruta, M_Arrays.CreaRuta(ruta))
        Assert.True(IO.Directory.Exists(ruta))
        IO.File.WriteAllText(IO.Path.Combine(ruta, "1.tif"), "nuevo")
        IO.File.WriteAllText(IO.Path.Combine(ruta, "2.pdf"), "")
        IO.Directory.CreateDirectory(IO.Path.Combine(ruta, "sub"))
        Dim destino As String = IO.Path.Combine(CarpetaTemporal(), "d")
        IO.Directory.CreateDirectory(destino)
        IO.File.WriteAllText(IO.Path.Combine(destino, "1.tif"), "viejo")
        M_Arrays.CopiarDirectorio(ruta, destino, False, "*.tif", False)
        ' With a *.tif filter and both flags False, neither the PDF nor the sub folder is copied.
        Assert.Equal({"1.tif"}, IO.Directory.GetFileSystemEntries(destino).Select(Function(f) IO.Path.GetFileName(f)))
        ' The 1.tif already in the destination keeps its old contents instead of being replaced.
        Assert.Equal("viejo", IO.File.ReadAllText(IO.Path.Combine(destino, "1.tif")))
    End Sub

    <Fact>
    Public Sub EsFecha_AnyoDeCuatroCifrasDelSigloXX()
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        ' es-ES gives day/month/year output; the original culture is saved first so it can be
        ' restored.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Try
            ' Eight digits are read as ddMMyyyy, and the four-digit year is kept as 1920 rather
            ' than moved into another century.
            Assert.Equal("15/03/1920", GartaRia.M_UtlConfiguracion.EsFecha("15031920"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
    End Sub

    ''' <summary>A Propiedades.xml that does not load (half written) is not overwritten by the next property.</summary>
    <Fact>
    Public Sub ColocarPropConfig_NoSobrescribeUnArchivoQueNoSeLee()
        Dim carpeta As String = CarpetaTemporal()
        Dim archivo As String = IO.Path.Combine(carpeta, "Propiedades.xml")
        ' The root element is never closed, so the file cannot load as XML.
        IO.File.WriteAllText(archivo, "<PROPIEDADES><PROPIEDAD name=""ruta"" valor=""datos""/>")
        ' ColocarPropConfig reports failure instead of replacing the unreadable file, and the
        ' file's contents stay byte for byte as they were written.
        Assert.False(ColocarPropConfig(carpeta, "v", "x"))
        Assert.Equal("<PROPIEDADES><PROPIEDAD name=""ruta"" valor=""datos""/>", IO.File.ReadAllText(archivo))
    End Sub
End Class
