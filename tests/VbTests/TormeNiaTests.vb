' Drives the plugin manager's WinForms dialogs end to end against a manager loaded with one
' connector and user COD1. Modal dialogs are handled by AlAbrirDialogos, whose UI timer inspects
' each new visible form, lets the test read or fill it, and closes it. Non-modal forms are shown
' directly, filled through controls found by name, and submitted by clicking their buttons. Each
' test then checks the effect through the manager itself, such as stored credentials, user codes,
' send results or search hits.
Imports Xunit
Imports FenbeNia
Imports PririLia

Public Class TormeNiaTests
    ''' <summary>
    ''' Runs accion (which opens modal dialogs) and hands each dialog that appears to alAbrir once;
    ''' a dialog is closed when alAbrir returns True, or on the next tick. Forms open before are left.
    ''' </summary>
    Private Shared Sub AlAbrirDialogos(accion As Action, alAbrir As Func(Of Form, Boolean))
        Dim fallo As Exception = Nothing
        Dim vistos As New List(Of Form)
        ' Forms open before accion are snapshotted, so the timer never touches them.
        Dim previos As List(Of Form) = FormulariosAbiertos().ToList()
        ' A WinForms timer ticks on the UI thread. A modal ShowDialog inside accion keeps pumping
        ' messages, so Tick still fires while accion is blocked.
        Dim t As New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               ' ToList snapshots the forms first, because Close inside the loop
                               ' changes the set of open forms.
                               For Each f As Form In FormulariosAbiertos().Where(Function(x) x.Visible AndAlso Not previos.Contains(x)).ToList()
                                   Dim cerrar As Boolean = True
                                   If Not vistos.Contains(f) Then
                                       vistos.Add(f)
                                       Try
                                           cerrar = alAbrir(f)
                                       Catch ex As Exception
                                           ' Only the first exception is kept. Catching it here
                                           ' stops it from escaping into the message loop, and it
                                           ' is rethrown once accion returns.
                                           fallo = If(fallo, ex)
                                       End Try
                                   End If
                                   ' A form already seen keeps cerrar True, so one that alAbrir
                                   ' left open is closed on the next tick.
                                   If cerrar Then f.Close()
                               Next
                           End Sub
        t.Start()
        Try
            accion()
        Finally
            t.Stop()
        End Try
        If fallo IsNot Nothing Then Throw fallo
    End Sub

    Private Shared Function Control(Of T As Windows.Forms.Control)(f As Form, nombre As String) As T
        ' Nested controls are searched too; Single throws unless exactly one control has that
        ' name.
        Return CType(f.Controls.Find(nombre, True).Single, T)
    End Function

    Private Shared Function GestorConUsuario() As CGestPlug
        ' Each call gets a manager under a unique name, with one connector and user COD1 whose
        ' name is ana.
        Dim gestor As CGestPlug = FenbeNiaTests.GestorCargado("Pruebas" & Guid.NewGuid.ToString("N"))
        gestor.AddConector(FenbeNiaTests.CopiaConector())
        gestor.AddUsuarioConector("COD1", "ana", "dom", "secreto", "")
        Return gestor
    End Function

    <Fact>
    Public Sub CAxGestPlug_AbreLasOpcionesConLosConectoresDelGestor()
        Dim gestor As CGestPlug = GestorConUsuario()
        Dim abiertos As New List(Of String)
        AlAbrirDialogos(Sub() Call New TormeNia.CAxGestPlug().MostrarFormOpcionesGestPlug(gestor),
                        Function(f)
                            abiertos.Add(f.Name)
                            ' Items are read late-bound. The first plugin listed must be
                            ' ConectorCarpeta, and the consumer box must show the manager's
                            ' Consumidor.
                            Assert.Equal("ConectorCarpeta", Control(Of ListBox)(f, "lstPlugins").Items(0).Texto)
                            Assert.Equal(gestor.Consumidor, Control(Of TextBox)(f, "txtConsumidor").Text)
                            Return True
                        End Function)
        Assert.Equal({"FrmOpcionesGestPlug"}, abiertos)
    End Sub

    <Fact>
    Public Sub CAxGestPlug_AbreElUsuarioYGuardaSusCredenciales()
        Dim gestor As CGestPlug = GestorConUsuario()
        Dim nombreLeido As String = Nothing
        Dim ax As Object = New TormeNia.CAxGestPlug()
        AlAbrirDialogos(Sub() ax.MostrarFormGestUsuario(gestor, "COD1"),
                        Function(f)
                            ' Dialogs other than the user form are closed at once.
                            If f.Name <> "FrmGestUsuario" Then Return True
                            nombreLeido = Control(Of TextBox)(f, "txtNombre").Text
                            Control(Of TextBox)(f, "txtNombre").Text = "beatriz"
                            ' BeginInvoke queues the click to run after this Tick handler returns.
                            ' Returning False leaves the form open for the click, and a later tick
                            ' closes it if it is still open.
                            f.BeginInvoke(New Action(AddressOf Control(Of Button)(f, "btnModificar").PerformClick))
                            Return False
                        End Function)
        Assert.Equal("ana", nombreLeido)
        Dim conectores As ColItem = Nothing
        gestor.ConectoresAsociados(conectores)
        Dim nombre As String = "", dominio As String = "", pwd As String = ""
        ' A 0 from CargarUsuario and the new name show that btnModificar saved the edit into the
        ' connector.
        Assert.Equal(0, CType(conectores(0).Valor, CConector).CargarUsuario("COD1", nombre, dominio, pwd))
        Assert.Equal("beatriz", nombre)
    End Sub

    <Fact>
    Public Sub FrmEnviarDocumento_EnviaElDocumentoPorLosUsuariosYConectoresElegidos()
        Dim gestor As CGestPlug = GestorConUsuario()
        Dim doc As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".pdf")
        IO.File.WriteAllText(doc, "factura")
        Using f As New TormeNia.FrmEnviarDocumento(gestor)
            f.Show()
            ' DoEvents lets the form finish loading its lists before items are selected.
            Application.DoEvents()
            Control(Of TextBox)(f, "txtDocumento").Text = doc
            Control(Of ListBox)(f, "lstUsuarios").SetSelected(0, True)
            Control(Of ListBox)(f, "lstPlugins").SetSelected(0, True)
            Control(Of Button)(f, "btnEnviar").PerformClick()
            Assert.Equal(DialogResult.OK, f.DialogResult)
        End Using
        ' The last send result is XML: IdDocumento is the file name without extension, and the
        ' connector's exito attribute is 1.
        Dim ultimo As Xml.XmlNode = gestor.ResultadoUltimoDocEnviado()
        Assert.Equal(IO.Path.GetFileNameWithoutExtension(doc), ultimo.Attributes("IdDocumento").Value)
        Assert.Equal("1", ultimo.SelectSingleNode("CONECTORES/CONECTOR/@exito").Value)
    End Sub
    <Fact>
    Public Sub CAxGestPlug_ConGestorSinCargarAvisaYCierra()
        Dim textos As New List(Of String)
        ' A manager that was never loaded makes the options call show an error dialog, which is
        ' identified by its caption.
        AlAbrirDialogos(Sub() Call New TormeNia.CAxGestPlug().MostrarFormOpcionesGestPlug(New CGestPlug),
                        Function(f)
                            textos.Add(f.Text)
                            Return True
                        End Function)
        Assert.Contains("Excepción en Gestión de Plugin", textos)
    End Sub

    <Fact>
    Public Sub FrmGestUsuarios_AnadeCodigosDeUsuarioYRechazaUsuarios()
        Dim gestor As CGestPlug = GestorConUsuario()
        Using f As New TormeNia.FrmGestUsuarios(gestor)
            f.Show()
            ' Two codes go through the input box in turn, each with its own timer run. Only NUEVO
            ' ends up next to COD1, so usuarios is rejected.
            For Each codigo As String In {"NUEVO", "usuarios"}
                AlAbrirDialogos(Sub() Control(Of Button)(f, "btnAddUsuario").PerformClick(),
                                Function(d)
                                    If d.Name <> "FrmInputBox" Then Return True
                                    Control(Of TextBox)(d, "txtEntrada").Text = codigo
                                    d.BeginInvoke(New Action(AddressOf Control(Of Button)(d, "btnAceptar").PerformClick))
                                    Return False
                                End Function)
            Next
        End Using
        Dim usuarios As ColItem = Nothing
        gestor.UsuariosAsociados(usuarios)
        ' The texts are sorted, so the check does not depend on the order the manager returns them
        ' in.
        Assert.Equal({"COD1", "NUEVO"}, usuarios.Cast(Of CItem).Select(Function(i) i.Texto).OrderBy(Function(t) t))
    End Sub

    <Fact>
    Public Sub FrmEnviarDocumentos_EnviaLosArchivosDeLaCarpeta()
        Dim gestor As CGestPlug = GestorConUsuario()
        Dim carpeta As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(carpeta)
        Dim id As String = Guid.NewGuid.ToString("N")
        IO.File.WriteAllText(IO.Path.Combine(carpeta, id & ".txt"), "uno")
        Using f As New TormeNia.FrmEnviarDocumentos(gestor)
            f.Show()
            Control(Of TextBox)(f, "txtCarpeta").Text = carpeta
            Control(Of TextBox)(f, "txtPatron").Text = "*.txt"
            Control(Of ListBox)(f, "lstUsuarios").SetSelected(0, True)
            Control(Of ListBox)(f, "lstPlugins").SetSelected(0, True)
            Control(Of Button)(f, "btnEnviar").PerformClick()
            Assert.Equal(DialogResult.OK, f.DialogResult)
        End Using
        ' The search runs as COD1 with the file name without extension as id. One hit under the
        ' first entry shows that the single file was sent.
        gestor.LoginUsuario("COD1")
        Dim encontrados As New ColItem
        Assert.Equal(0, gestor.BuscarDocumento(id, encontrados))
        Assert.Equal(1, CType(encontrados(0).Valor, ColItem).Count)
    End Sub

    <Fact>
    Public Sub FrmBuscarDocumento_MuestraLosDocumentosEncontrados()
        Dim gestor As CGestPlug = GestorConUsuario()
        Dim doc As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".pdf")
        IO.File.WriteAllText(doc, "factura")
        ' The document is stored beforehand under COD1, and the manager is logged out again before
        ' the form opens.
        gestor.LoginUsuario("COD1")
        gestor.CargarDocumento(doc)
        gestor.LogOut()
        Dim resultados As New List(Of String)
        Using f As New TormeNia.FrmBuscarDocumento(gestor)
            f.Show()
            Control(Of RadioButton)(f, "rbBuscarID").Checked = True
            Control(Of TextBox)(f, "txtIDDoc").Text = IO.Path.GetFileNameWithoutExtension(doc)
            Control(Of ListBox)(f, "lstUsuarios").SetSelected(0, True)
            Control(Of ListBox)(f, "lstPlugins").SetSelected(0, True)
            Control(Of Button)(f, "btnBusqueda").PerformClick()
            ' Results appear in a separate FrmResultados form, so the loop pumps messages and
            ' polls for up to 20 seconds. Invoke reads the result boxes and closes that form on
            ' its own thread.
            Dim limite As Date = Now.AddSeconds(20)
            Do While resultados.Count = 0 AndAlso Now < limite
                Application.DoEvents()
                Dim r As Form = FormulariosAbiertos().FirstOrDefault(Function(x) x.Name = "FrmResultados" AndAlso x.Visible)
                If r IsNot Nothing Then
                    r.Invoke(Sub()
                                 resultados.AddRange(r.Controls.Find("txtResultado", True).Select(Function(c) c.Text))
                                 r.Close()
                             End Sub)
                End If
                Threading.Thread.Sleep(50)
            Loop
        End Using
        ' There must be exactly one result, and it must end with the document's file name.
        Assert.EndsWith(IO.Path.GetFileName(doc), Assert.Single(resultados))
    End Sub

    <Fact>
    Public Sub CAxGestPlug_AlAceptarGuardaLosDatosDeUnUsuarioSinDatosEnElConector()
        Dim gestor As CGestPlug = GestorConUsuario()
        Dim ax As Object = New TormeNia.CAxGestPlug()
        AlAbrirDialogos(Sub() ax.MostrarFormGestUsuario(gestor, "COD2"),
                        Function(f)
                            ' COD2 has no data on the connector yet. The user form gets a name and
                            ' Aceptar, and any other dialog it raises is answered Yes. Setting
                            ' DialogResult on a modal form closes it, so False is returned to keep
                            ' the timer from calling Close.
                            If f.Name = "FrmGestUsuario" Then
                                Control(Of TextBox)(f, "txtNombre").Text = "carlos"
                                f.BeginInvoke(New Action(AddressOf Control(Of Button)(f, "btnAceptar").PerformClick))
                            Else
                                f.DialogResult = DialogResult.Yes
                            End If
                            Return False
                        End Function)
        Dim conectores As ColItem = Nothing
        gestor.ConectoresAsociados(conectores)
        Dim nombre As String = "", dominio As String = "", pwd As String = ""
        Assert.Equal(0, CType(conectores(0).Valor, CConector).CargarUsuario("COD2", nombre, dominio, pwd))
        Assert.Equal("carlos", nombre)
    End Sub
End Class
