' Drives CGestPlug through its numeric return codes: loading a consumer's configuration, adding
' and removing connector DLLs and plugin folders, storing user credentials per connector, login
' and logout, and sending and searching documents. Each test builds its consumer name from a new
' GUID, so a second manager made for that name sees what the first one saved, and other tests do
' not. GestorCargado gets a manager past the code gate, and CopiaConector gives every connector
' its own path. A connector must be added and a user logged in before documents are sent or
' searched.
Imports Xunit
Imports FenbeNia
Imports PririLia

Public Class FenbeNiaTests
    ''' <summary>
    ''' The usage code given to every CargarConfiguracion call. With bDllCargada unset, this same
    ''' code is refused with 1, as CargarConfiguracion_ExigeConsumidorYCodigoDeUso shows.
    ''' </summary>
    Private Const C_CODIGO_044 As String = "{8BB9A32C-B347-4db8-8235-D7601122E6FE}"

    ''' <summary>
    ''' A new folder for each call, named by a GUID. Files placed in separate calls never share a
    ''' folder.
    ''' </summary>
    Private Shared Function CarpetaTemporal() As String
        Dim c As String = IO.Path.Combine(IO.Path.GetTempPath(), "FenbeNiaTests_" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(c)
        Return c
    End Function

    ''' <summary>
    ''' A manager past its usage-code gate: the flag the gate would set is set, then the configuration
    ''' of the consumer is loaded as 044 loads it.
    ''' </summary>
    Friend Shared Function GestorCargado(consumidor As String) As CGestPlug
        Dim gestor As New CGestPlug
        ' Without this flag, CargarConfiguracion answers 1 ("001 - Código No Correcto") for any
        ' non-empty consumer.
        GetType(CGestPlug).GetField("bDllCargada", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(gestor, True)
        ' Asserting 0 here means a configuration failure shows up in this helper and not in a
        ' later step.
        Assert.Equal(0, gestor.CargarConfiguracion(C_CODIGO_044, consumidor))
        Return gestor
    End Function

    Friend Shared Function CopiaConector() As String
        Dim ruta As String = IO.Path.Combine(CarpetaTemporal(), "ConectorCarpeta.dll")
        ' Each copy lands in a fresh folder, so two calls give two different paths with the same
        ' file name. That is how one manager can take the same connector twice (both AddConector
        ' calls return 0).
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ConectorCarpeta.dll"), ruta)
        Return ruta
    End Function

    <Fact>
    Public Sub CargarConfiguracion_ExigeConsumidorYCodigoDeUso()
        Dim gestor As New CGestPlug
        ' An empty consumer returns 2.
        Assert.Equal(2, gestor.CargarConfiguracion(C_CODIGO_044, ""))
        ' A named consumer with the gate flag unset returns 1.
        Assert.Equal(1, gestor.CargarConfiguracion(C_CODIGO_044, "Pruebas" & Guid.NewGuid.ToString("N")))
        Assert.Equal("001 - Código No Correcto", gestor.UltimaExcepcion)
        ' After that failure the configuration stays unloaded, and AddConector and LoginUsuario
        ' both refuse with 1.
        Assert.False(gestor.ConfiguracionCargada)
        Assert.Equal(1, gestor.AddConector(CopiaConector()))
        Assert.Equal(1, gestor.LoginUsuario("COD"))
    End Sub

    <Fact>
    Public Sub AddConector_CargaGuardaYEliminaConectores()
        Dim consumidor As String = "Pruebas" & Guid.NewGuid.ToString("N")
        Dim gestor As CGestPlug = GestorCargado(consumidor)
        Dim dll As String = CopiaConector()
        ' The codes are 4 for a missing file, 5 for a file that is not an assembly, 3 for an
        ' assembly with no connector (ColItem's own assembly), 0 for an added connector and -2 for
        ' the same path added again.
        Assert.Equal(4, gestor.AddConector(IO.Path.Combine(CarpetaTemporal(), "no.dll")))
        Dim noNet As String = IO.Path.Combine(CarpetaTemporal(), "texto.dll")
        IO.File.WriteAllText(noNet, "no es un ensamblado")
        Assert.Equal(5, gestor.AddConector(noNet))
        Assert.Equal(3, gestor.AddConector(GetType(ColItem).Assembly.Location))
        Assert.Equal(0, gestor.AddConector(dll))
        Assert.Equal(-2, gestor.AddConector(dll))
        Dim contenido As Boolean
        Assert.Equal(0, gestor.ContieneConector(dll, contenido))
        Assert.True(contenido)

        ' A second manager for the same consumer lists the connector, so AddConector has saved it
        ' into the consumer's configuration.
        Dim otro As CGestPlug = GestorCargado(consumidor)
        Dim conectores As ColItem = Nothing
        Assert.Equal(0, otro.ConectoresAsociados(conectores))
        Assert.Equal("ConectorCarpeta", Assert.Single(conectores.Cast(Of CItem)).Texto)
        Assert.Equal(0, otro.EliminarConector(New CItem("ConectorCarpeta", dll)))
        ' Once the connector is removed, a fresh manager's ConectoresAsociados returns 9, the code
        ' for no connectors.
        Assert.Equal(9, GestorCargado(consumidor).ConectoresAsociados(conectores))
    End Sub

    <Fact>
    Public Sub AddCarpetaPlugin_CargaLosConectoresDeLaCarpeta()
        Dim consumidor As String = "Pruebas" & Guid.NewGuid.ToString("N")
        Dim gestor As CGestPlug = GestorCargado(consumidor)
        ' 11 is returned for a folder that does not exist.
        Assert.Equal(11, gestor.AddCarpetaPlugin(IO.Path.Combine(CarpetaTemporal(), "no")))
        Dim dll As String = CopiaConector()
        Assert.Equal(0, gestor.AddCarpetaPlugin(IO.Path.GetDirectoryName(dll)))
        ' Another manager reports the folder as CarpetaPlugin and contains the copied DLL, so the
        ' folder and its connectors were saved.
        Dim otro As CGestPlug = GestorCargado(consumidor)
        Assert.Equal(IO.Path.GetDirectoryName(dll), otro.CarpetaPlugin)
        Dim contenido As Boolean
        otro.ContieneConector(dll, contenido)
        Assert.True(contenido)
    End Sub

    <Fact>
    Public Sub Usuarios_GuardaCredencialesPorConector()
        Dim gestor As CGestPlug = GestorCargado("Pruebas" & Guid.NewGuid.ToString("N"))
        ' 9 is returned before any connector is added.
        Assert.Equal(9, gestor.AddUsuarioConector("COD1", "ana", "dom", "secreto", ""))
        Dim dll As String = CopiaConector()
        gestor.AddConector(dll)
        ' 8 is returned when the named path is not a loaded connector. With an empty path (next
        ' call) the user is stored, and Conectores(0) then holds the credentials.
        Assert.Equal(8, gestor.AddUsuarioConector("COD1", "ana", "dom", "secreto", dll & "x"))
        Assert.Equal(0, gestor.AddUsuarioConector("COD1", "ana", "dom", "secreto", ""))
        Dim usuarios As ColItem = Nothing
        Assert.Equal(0, gestor.UsuariosAsociados(usuarios))
        Dim usuario As CUsuario = Assert.Single(usuarios.Cast(Of CItem)).Valor
        Assert.Equal("COD1", usuario.CodUusuario)
        Dim nombre As String = "", dominio As String = "", pwd As String = ""
        Assert.Equal(0, usuario.ObtenerDatos(usuario.Conectores(0), nombre, dominio, pwd))
        Assert.Equal({"ana", "dom", "secreto"}, {nombre, dominio, pwd})
        ' The password is read back through ObtenerDatos but does not appear as plain text in the
        ' connector's Propiedades.xml.
        Assert.DoesNotContain("secreto", IO.File.ReadAllText(IO.Path.Combine(usuario.Conectores(0).DirectorioConfiguracion, "Propiedades.xml")))
        ' The user is removed as "cod1" and then not found as "COD1" (1), so user codes match
        ' regardless of case.
        Assert.Equal(0, usuario.Conectores(0).EliminarUsuario("cod1"))
        Assert.Equal(1, usuario.Conectores(0).CargarUsuario("COD1", nombre, dominio, pwd))
    End Sub

    <Fact>
    Public Sub EnvioYBusqueda_DeDocumentosPorElConector()
        Dim gestor As CGestPlug = GestorCargado("Pruebas" & Guid.NewGuid.ToString("N"))
        Dim dll As String = CopiaConector()
        gestor.AddConector(dll)
        gestor.AddUsuarioConector("COD1", "ana", "dom", "secreto", "")
        Dim carpeta As String = CarpetaTemporal()
        Dim id As String = Guid.NewGuid.ToString("N")
        Dim doc As String = IO.Path.Combine(carpeta, id & "A.pdf")
        IO.File.WriteAllText(doc, "factura")
        IO.File.WriteAllText(IO.Path.Combine(carpeta, id & "B.txt"), "otra")

        Assert.Equal(0, gestor.LoginUsuario("COD1"))
        ' 7 is returned for a document that does not exist.
        Assert.Equal(7, gestor.CargarDocumento(IO.Path.Combine(carpeta, "no.pdf")))
        Assert.Equal(0, gestor.CargarDocumento(doc, CGestPlug.ETipoDocumento.PDF))
        Dim ultimo As Xml.XmlNode = gestor.ResultadoUltimoDocEnviado()
        ' IdDocumento is the file name without its extension.
        Assert.Equal(id & "A", ultimo.Attributes("IdDocumento").Value)
        Assert.Equal("1", ultimo.SelectSingleNode("CONECTORES/CONECTOR").Attributes("exito").Value)
        ' Only the folder's *.txt file (B) is sent here. A was sent by the call above.
        Assert.Equal(0, gestor.CargarCarpetaDocumentos(carpeta, "*.txt"))

        Dim encontrados As New ColItem
        ' The result holds one item per connector; that item's Valor is a ColItem of the matching
        ' paths.
        Assert.Equal(0, gestor.BuscarDocumento(id & "B", encontrados))
        Dim porConector As CItem = Assert.Single(encontrados.Cast(Of CItem))
        Assert.Equal("ConectorCarpeta", porConector.Texto)
        Assert.EndsWith(id & "B.txt", CStr(Assert.Single(CType(porConector.Valor, ColItem).Cast(Of CItem)).Valor))
        encontrados = New ColItem
        ' Both A and B were sent today, so the date search finds 2 entries containing id.
        Assert.Equal(0, gestor.BuscarDocumento(Now.Year, Now.Month, Now.Day, encontrados))
        Assert.Equal(2, CType(encontrados.Item("ConectorCarpeta").Valor, ColItem).Cast(Of CItem).Count(Function(i) CStr(i.Valor).Contains(id)))
        Dim opciones As New ColItem
        Assert.Equal(0, gestor.OpcionesBusqueda(New CItem("ConectorCarpeta", dll), opciones))
        encontrados = New ColItem
        ' The connector's first search option, with id as the value, also finds both documents.
        Assert.Equal(0, gestor.BuscarDocumento(opciones(0).Valor, id, encontrados))
        Assert.Equal(2, CType(encontrados.Item("ConectorCarpeta").Valor, ColItem).Count)
        Assert.Equal(0, gestor.LogOut())
        Assert.Single(gestor.DocEnviados().ChildNodes.Cast(Of Xml.XmlNode))
        Dim lista As New ColItem
        lista.Add(New CItem("ConectorCarpeta", dll))
        lista.Add(New CItem("NoCargado", dll & "x"))
        ' If any connector in the list is not loaded, both LoginUsuario and LogOut return -7 and
        ' leave CasoExcepcion(-7)'s text in UltimaExcepcion.
        Assert.Equal(-7, gestor.LoginUsuario(lista, "COD1"))
        Assert.Equal(gestor.CasoExcepcion(-7), gestor.UltimaExcepcion)
        Assert.Equal(-7, gestor.LogOut(lista))
        Assert.Equal(gestor.CasoExcepcion(-7), gestor.UltimaExcepcion)
    End Sub

    <Fact>
    Public Sub CargarDocumento_SinSesionDelUsuarioLoRegistraComoFallido()
        Dim gestor As CGestPlug = GestorCargado("Pruebas" & Guid.NewGuid.ToString("N"))
        Dim doc As String = IO.Path.Combine(CarpetaTemporal(), "F001.pdf")
        IO.File.WriteAllText(doc, "factura")
        ' With no connector, login returns -6. Once one is added, an unknown user still logs in
        ' (0), but the send fails with 6 and is recorded with exito "0".
        Assert.Equal(-6, gestor.LoginUsuario("DESCONOCIDO"))
        gestor.AddConector(CopiaConector())
        Assert.Equal(0, gestor.LoginUsuario("DESCONOCIDO"))
        Assert.Equal(6, gestor.CargarDocumento(doc))
        Assert.Equal("0", gestor.ResultadoUltimoDocEnviado().SelectSingleNode("CONECTORES/CONECTOR").Attributes("exito").Value)
    End Sub

    <Fact>
    Public Sub CargarDocumento_FallidoEnTodosLosConectoresDevuelve6()
        Dim gestor As CGestPlug = GestorCargado("Pruebas" & Guid.NewGuid.ToString("N"))
        Dim doc As String = IO.Path.Combine(CarpetaTemporal(), "F001.pdf")
        IO.File.WriteAllText(doc, "factura")
        Assert.Equal(0, gestor.AddConector(CopiaConector()))
        Assert.Equal(0, gestor.AddConector(CopiaConector()))
        Assert.Equal(0, gestor.LoginUsuario("DESCONOCIDO"))
        ' Both connectors fail, and the call returns 6.
        Assert.Equal(6, gestor.CargarDocumento(doc))
    End Sub

    <Fact>
    Public Sub CargarCarpetaYBuscarDocumento_FallidosEnTodosLosConectoresDevuelven6()
        Dim gestor As CGestPlug = GestorCargado("Pruebas" & Guid.NewGuid.ToString("N"))
        Assert.Equal(0, gestor.AddConector(CopiaConector()))
        Assert.Equal(0, gestor.AddConector(CopiaConector()))
        Assert.Equal(0, gestor.LoginUsuario("DESCONOCIDO"))
        ' Folder upload and search give the same 6 when every connector fails.
        Assert.Equal(6, gestor.CargarCarpetaDocumentos(CarpetaTemporal(), "*.pdf"))
        Assert.Equal(6, gestor.BuscarDocumento("F001", New ColItem))
    End Sub

    <Fact>
    Public Sub CargarDocumento_ParaPriviTixTomaElIdDeOrdenRecepcion()
        ' For the consumer "PriviTix", the sent document's IdDocumento is taken from
        ' ORDEN_RECEPCION in the DatosFactura attachment: 77, not F001.
        Dim gestor As CGestPlug = GestorCargado("PriviTix")
        gestor.AddConector(CopiaConector())
        gestor.AddUsuarioConector("COD1", "ana", "", "", "")
        Dim carpeta As String = CarpetaTemporal()
        Dim doc As String = IO.Path.Combine(carpeta, "F001.pdf")
        IO.File.WriteAllText(doc, "factura")
        Dim datos As String = IO.Path.Combine(carpeta, "datos.xml")
        IO.File.WriteAllText(datos, "<D><RECEPTORES><RECEPTOR><EMISORES><EMISOR><FACTURAS><FACTURA><ORDEN_RECEPCION>77</ORDEN_RECEPCION></FACTURA></FACTURAS></EMISOR></EMISORES></RECEPTOR></RECEPTORES></D>")
        Dim adjuntos As New ColItem
        adjuntos.Add(New CItem("DatosFactura", datos))
        gestor.LoginUsuario("COD1")
        Assert.Equal(0, gestor.CargarDocumento(doc, adjuntos))
        Dim ultimo As Xml.XmlNode = gestor.ResultadoUltimoDocEnviado()
        Assert.Equal("77", ultimo.Attributes("IdDocumento").Value)
        Assert.Equal(datos, ultimo.SelectSingleNode("ADJUNTOS/ADJUNTO").Attributes("valor").Value)
        ' This consumer name is fixed rather than made per run, so the connector is removed again.
        ' It is named by the path recorded in the send result.
        gestor.EliminarConector(New CItem("c", gestor.ResultadoUltimoDocEnviado().SelectSingleNode("CONECTORES/CONECTOR/@nombre").Value))
    End Sub
End Class
