Imports Lorvivex.DigiFactIn.HotFolder.Certificar
Imports Xunit

' The checks 043 runs on a PDF handed to it (arguments, token, file name, file data) before the licence answer.
Public Class LorvivexDigiFactInHotFolderCertiTests
    Private Shared Function Pdf(nombre As String) As String
        Dim carpeta As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "HotFolderCerti_" & Guid.NewGuid.ToString("N"))
        System.IO.Directory.CreateDirectory(carpeta)
        Dim ruta As String = System.IO.Path.Combine(carpeta, nombre)
        System.IO.File.WriteAllText(ruta, "%PDF-1.4")
        Return ruta
    End Function

    <Fact>
    Public Sub ArgumentosYToken_SoloDesdeElCanalHotFolder()
        Dim p As New ProcesarParametros
        Assert.Contains("Número Parámetros Incorrectos", Assert.Throws(Of ExcepcionCanalSeguro)(Sub() p.ProcesarArgumentos({"a.pdf"})).Message)
        p.ProcesarArgumentos({"/tmp/Mis*Docs/FC_1.pdf", "/tmp/p.xml", " /token-digifactin.digitalizar.HotFolder "})
        Assert.Equal("/tmp/Mis Docs/FC_1.pdf", p.RutaPdfOrigen)
        Assert.Equal("/tmp/p.xml", p.RutaArchivoConfiguracion)
        Dim v As New ValidarTokenSeguro
        v.ValidarToken(p.strToken)
        For Each malo In {"/token-digifactin.digitalizar.KodakPro", "/token-otro.digitalizar.HotFolder", "/token-digifactin.digitalizar.HotFolder.x"}
            Assert.Throws(Of ExcepcionCanalSeguro)(Sub() v.ValidarToken(malo))
        Next
    End Sub

    <Fact>
    Public Sub NombreDelArchivo_TipoSeparadorYFecha()
        Dim n As New CanalHotFolderParametrosNombreArchivo
        n.ObtenerParametros("/tmp/FC_contador_20261214.pdf")
        Assert.Equal("FC", n.TipoDocumento)
        Assert.Equal("contador", n.Separador)
        For Each malo In {"/tmp/FC.pdf", "/tmp/XX_20261214.pdf", "/tmp/FC_a_b_c_d_e.pdf"}
            Assert.Throws(Of ExcepcionCanalSeguro)(Sub() Call New CanalHotFolderParametrosNombreArchivo().ObtenerParametros(malo))
        Next
    End Sub

    <Fact>
    Public Sub DatosArchivo_ExisteEsPdfRecienteYConPropietario()
        Dim d As New DatosArchivo
        Dim ruta As String = Pdf("FC_1.pdf")
        Assert.True(d.ObtenerDatosArchivoPDF(ruta))
        Assert.Equal(Environment.UserName, d.UsuarioWindows)
        Assert.Contains("no existe", Assert.Throws(Of ExcepcionArchivo)(Sub() d.ObtenerDatosArchivoPDF(ruta & ".no")).Message)
        Dim txt As String = System.IO.Path.ChangeExtension(ruta, "txt")
        System.IO.File.WriteAllText(txt, "")
        Assert.Contains(".pdf", Assert.Throws(Of ExcepcionArchivo)(Sub() d.ObtenerDatosArchivoPDF(txt)).Message)
        System.IO.File.SetLastWriteTime(ruta, Now.AddMinutes(-10))
        Assert.Contains("fecha de creación", Assert.Throws(Of ExcepcionArchivo)(Sub() d.ObtenerDatosArchivoPDF(ruta)).Message)
    End Sub
End Class
