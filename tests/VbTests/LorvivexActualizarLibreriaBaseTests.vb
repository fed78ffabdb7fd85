' Tests the Lorvivex updater base library: comparing version strings, the update list with its
' per-installation overrides, an INI reader that does not call kernel32, downloading the list, and
' checking and installing one product found through its uninstall registry key.
' EntornoActualizador builds what each test needs. NuevaConfiguracion points the windir variable
' at a new temp folder holding Lorvivex.ini and a Datos folder, and Servidor starts a local update
' server over a folder that holds setup.exe. Windir, the default web proxy and HKLM keys are
' shared by the whole process, so the class sits in the Actualizador collection, whose tests xUnit
' runs one after another.
Imports System.IO
Imports System.Xml
Imports Lorvivex.Actualizar.LibreriaBase
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' What the updater tests share: the Windows folder (windir) is a new folder with Lorvivex.ini and
''' its data folder, and the update server stand-in serves a folder holding the setup stand-in as
''' setup.exe. The tests that use it run one at a time (collection "Actualizador").
''' </summary>
Friend Module EntornoActualizador
    ''' <summary>
    ''' Registry path of installed programs under HKLM; a product is found through its own sub key
    ''' below this path.
    ''' </summary>
    Friend Const UninstallPath As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\"

    ''' <summary>
    ''' Returns the new folder. The [Otros] rutadatos entry in Lorvivex.ini names the Datos folder
    ''' inside it, and the lines end with LF only.
    ''' </summary>
    Friend Function NuevaConfiguracion() As String
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "act_" & Guid.NewGuid.ToString("N"))).FullName
        Directory.CreateDirectory(Path.Combine(dir, "Datos"))
        File.WriteAllText(Path.Combine(dir, "Lorvivex.ini"), "[Otros]" & vbLf & "rutadatos=" & Path.Combine(dir, "Datos") & vbLf)
        ' Sets windir for this process only, so code that locates Lorvivex.ini through windir
        ' reads the temp folder; the value stays until the next call.
        Environment.SetEnvironmentVariable("windir", dir)
        Return dir
    End Function

    Friend Function Servidor(dir As String) As UpdateServer.UpdateServer
        ' The setup program built alongside the tests is copied in as setup.exe, overwriting any
        ' earlier copy.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Setup.exe"), Path.Combine(dir, "setup.exe"), True)
        ' Port 0 is passed here, and the tests read the port actually used from Port.
        Return UpdateServer.UpdateServer.Start(dir, 0)
    End Function

    ''' <summary>
    ''' Builds one product element with single-quoted attributes and an empty branch, so it can be
    ''' spliced into XML strings.
    ''' </summary>
    Friend Function Producto(nombre As String, version As String, url As String, hash As String) As String
        Return $"<product name='{nombre}' branch=''><version>{version}</version><setup-url>{url}</setup-url><hash>{hash}</hash></product>"
    End Function
End Module

<Collection("Actualizador")>
Public Class LorvivexActualizarLibreriaBaseTests

    <Fact>
    Public Sub VersionStrings_CompareNumericPartsAndMissingZeros()
        Dim v As New ClsVersionString
        ' Version parts compare as numbers, so 9 is less than 10, whereas text order would put
        ' 1.10 first.
        Assert.True(v.MenorQue("1.9", "1.10"))
        ' Missing parts count as zero, so the longer string equals the shorter one and
        ' MayorIgualQue holds; the same rule makes 2.0 equal 2.0.0.
        Assert.True(v.MayorIgualQue("2016.09.01.00.00", "2016.09.01"))
        Assert.False(v.MenorIgualQue("2.0.0.13", "2.0.0.12"))
        Assert.Equal(CompararEnum.Igual, v.Comparar("2.0", "2.0.0"))
        ' Major is the first part, which is 4 here.
        Assert.Equal(4, New ClsVersion("4.10.2").Major)
    End Sub

    <Fact>
    Public Sub UpdatesList_OverridesOfThisInstallationWinByPriority()
        ' The list's overrides by licence id ask the licence agent for this computer's id.
        LicenceAgentEnvironment.Prepare()
        Dim dir = NuevaConfiguracion()
        ' The installation id, written with braces, a dash and upper case, is read from
        ' ConfiguracionGeneral.ini in the Datos folder.
        File.WriteAllText(Path.Combine(dir, "Datos", "ConfiguracionGeneral.ini"), "[Configuracion]" & vbLf & "installation-guid={AB-CD}" & vbLf)
        Dim doc As New XmlDocument
        ' Three overrides of product a: priority 5 with abcd, priority 1 with {ab-cd} and priority
        ' 9 with ffff. Product b exists only inside legacy.
        doc.LoadXml("<updates>" & Producto("a", "1.0", "u", "h") &
                    "<update-overrides>" &
                    "<update-override priority='5'><installation-guid><guid>abcd</guid></installation-guid>" & Producto("a", "2.0", "u2", "h2") & "</update-override>" &
                    "<update-override priority='1'><installation-guid><guid>{ab-cd}</guid></installation-guid>" & Producto("a", "3.0", "u3", "h3") & "</update-override>" &
                    "<update-override priority='9'><installation-guid><guid>ffff</guid></installation-guid>" & Producto("a", "9.0", "u9", "h9") & "</update-override>" &
                    "</update-overrides><legacy>" & Producto("b", "0.5", "ub", "hb") & "</legacy>" &
                    "<ilorvivex-tasks><ilorvivex-task name='QuameTraTask' selective='no'/></ilorvivex-tasks></updates>")

        Dim lista As New UpdatesInfo(doc)

        ' Version 2.0 and hash h2 win. ffff matches no id and is skipped. Both abcd and {ab-cd}
        ' match {AB-CD}, so the comparison ignores case, braces and dash, and of those two the
        ' higher priority, 5, beats 1.
        Assert.Equal({"2.0", "h2"}, {lista.FindProduct("a", "").Version, lista.FindProduct("a", "").Hash})
        ' Products inside legacy are still found by name.
        Assert.Equal("0.5", lista.FindProduct("b", "").Version)
        ' selective='no' is read as False.
        Assert.False(lista.TasksInfo.Single.Selective)
    End Sub

    <Fact>
    Public Sub Ini_ReadsWritesAndDeletesWithoutKernel32()
        Dim ini As New ClsIni(Path.Combine(NuevaConfiguracion(), "prueba.ini"))
        ini.WriteEntry("Uno", "clave", "valor")
        ini.WriteEntry("Dos", "otra", "x")
        ' Writing the same section and key in a different case replaces the value. The section
        ' keeps its first spelling, Uno, while the key takes the new spelling, CLAVE, as
        ' ReadSection shows.
        ini.WriteEntry("uno", "CLAVE", "nuevo")

        Assert.Equal("nuevo", ini.ReadEntry("Uno", "clave"))
        ' A missing key gives the supplied default.
        Assert.Equal("def", ini.ReadEntry("Uno", "falta", "def"))
        ' Sections come back in the order they were first written.
        Assert.Equal({"Uno", "Dos"}, ini.ReadSections())
        ' ReadSection returns key and value flattened into one array.
        Assert.Equal({"CLAVE", "nuevo"}, ini.ReadSection("Uno"))
        ini.DeleteKey("Uno", "clave")
        ' Lookups after a delete also ignore case.
        Assert.False(ini.ExisteEntrada("Uno", "CLAVE"))
        ini.DeleteSection("Dos")
        Assert.False(ini.ExisteSeccion("Dos"))
    End Sub

    <Fact>
    Public Sub Ini_DateKeepsDayAndMonthAndAMissingFileGivesTheDefault()
        Dim ini As New ClsIni(Path.Combine(NuevaConfiguracion(), "fechas.ini"))
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            ' VB date literals are month/day/year, so both dates here are 5 March 2024. The file
            ' does not exist yet, so the default comes back.
            Assert.Equal(#3/5/2024#, ini.ReadFecha("Fechas", "inicio", #3/5/2024#))
            ' A different default now returns the first date, so the earlier read left that date
            ' in the file, and under en-US it reads back without day and month swapped.
            Assert.Equal(#3/5/2024#, ini.ReadFecha("Fechas", "inicio", #1/1/2000#))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
    End Sub

    <Fact>
    Public Sub UpdateListDownload_LeavesNoTemporaryFile()
        Dim dir = NuevaConfiguracion()
        ' The served folder holds the update list that the download asks for.
        File.WriteAllText(Path.Combine(dir, "lorvivex-updates.xml"), "<updates>" & Producto("a", "1.0", "u", "h") & "</updates>")
        Dim srv = Servidor(dir)
        Dim proxy = Net.WebRequest.DefaultWebProxy
        ' Takes a snapshot of the *.xml files in temp before the download, so any file left behind
        ' can be spotted.
        Dim antes = Directory.GetFiles(Path.GetTempPath(), "*.xml")
        Try
            ' Every request goes through the local server as proxy, with bypassOnLocal True.
            ' DefaultWebProxy is process-wide, hence the restore in Finally.
            Net.WebRequest.DefaultWebProxy = New Net.WebProxy($"http://127.0.0.1:{srv.Port}", True)
            ' The list is saved to copia.xml, and True means it was downloaded and written.
            Assert.True(UpdatesInfo.DownloadXml(Path.Combine(dir, "copia.xml"), 5000))

            ' Only files that are new since the snapshot count, so temp files made by other
            ' processes do not fail the test.
            Assert.Empty(Directory.GetFiles(Path.GetTempPath(), "*.xml").Except(antes))
        Finally
            Net.WebRequest.DefaultWebProxy = proxy
            srv.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub InstalledProduct_VersionFromItsUninstallKeyDecidesTheUpdate()
        NuevaConfiguracion()
        ' An Uninstall sub key ending in _is1 with a DisplayVersion marks the product as
        ' installed; the key is removed in Finally.
        Using key = Registry.LocalMachine.CreateSubKey(UninstallPath & "QuameTra_is1")
            key.SetValue("DisplayVersion", "1.0.5")
        End Using
        Try
            Dim producto As New QuameTra.QuameTraMain
            Dim msg As String = String.Empty
            Dim upd As New UpdateInfo With {.Product = "lorvivex.updater", .Version = "1.0.5.0", .SetupUrl = "http://x/setup.exe"}

            Assert.True(producto.EstaInstalado)
            Assert.True(producto.ComprobarActualizaciones(upd, msg))
            Assert.Equal("1.0.5", producto.VersionLocal)
            Assert.False(producto.HayActualizaciones)
            ' 1.1 is newer than 1.0.5, so the same check now reports an update.
            upd.Version = "1.1"
            producto.ComprobarActualizaciones(upd, msg)
            Assert.True(producto.HayActualizaciones)
            ' With no list entry, the check gives False and a message saying the product is not in
            ' the list.
            Assert.False(producto.ComprobarActualizaciones(Nothing, msg))
            Assert.Contains("no está en la lista", msg)
        Finally
            Registry.LocalMachine.DeleteSubKeyTree(UninstallPath & "QuameTra_is1")
        End Try
    End Sub

    <Fact>
    Public Sub Install_RunsTheSetupSilentlyAndRemembersTheStartedVersion()
        Dim dir = NuevaConfiguracion()
        Dim srv = Servidor(dir)
        Try
            Dim producto As New QuameTra.QuameTraMain
            ' Clears any started-update state left by earlier runs, which would otherwise make
            ' ActualizacionIniciada true from the start.
            producto.LimpiarEstado()
            Dim upd As New UpdateInfo With {.Product = "lorvivex.updater", .Version = "2.0",
                .SetupUrl = $"http://127.0.0.1:{srv.Port}/setup.exe", .Hash = New ClsHash().ComputeSha1(Path.Combine(dir, "setup.exe"))}
            Dim msg As String = String.Empty, act As String = String.Empty

            Assert.True(producto.ComprobarActualizaciones(upd, msg))
            Assert.Equal(ResultDescargarEnum.Descargado, producto.DescargarActualizaciones(upd, msg, act))
            ' Runs the setup with NoRestart; if it fails, the assertion shows msg.
            Assert.True(producto.Actualizar(RestartCheckUpdatesEnum.NoRestart, True, msg), msg)

            ' The setup program writes its arguments to a file beside the download, and the last
            ' line must hold the silent-install switches.
            Assert.Equal("/VERYSILENT /SUPPRESSMSGBOXES /NORESTART", File.ReadAllLines(producto.PathActualizacion & ".args.txt").Last)
            ' A new instance sees the started version, so that state is stored outside the object;
            ' LimpiarEstado below clears it again.
            Assert.True(New QuameTra.QuameTraMain().ActualizacionIniciada("2.0"))
            producto.LimpiarEstado()
            Assert.False(producto.ActualizacionIniciada("2.0"))
        Finally
            srv.Stop()
        End Try
    End Sub

End Class
