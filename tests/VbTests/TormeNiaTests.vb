Imports Xunit
Imports FenbeNia
Imports PririLia

Public Class TormeNiaTests
    ''' <summary>
    ''' Runs accion (which opens modal dialogs) and hands each dialog that appears to alAbrir once;
    ''' a dialog is closed when alAbrir returns True, or on the next tick.
    ''' </summary>
    Private Shared Sub AlAbrirDialogos(accion As Action, alAbrir As Func(Of Form, Boolean))
        Dim fallo As Exception = Nothing
        Dim vistos As New List(Of Form)
        Dim t As New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible).ToList()
                                   Dim cerrar As Boolean = True
                                   If Not vistos.Contains(f) Then
                                       vistos.Add(f)
                                       Try
                                           cerrar = alAbrir(f)
                                       Catch ex As Exception
                                           fallo = If(fallo, ex)
                                       End Try
                                   End If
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
        Return CType(f.Controls.Find(nombre, True).Single, T)
    End Function

    Private Shared Function GestorConUsuario() As CGestPlug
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
                            If f.Name <> "FrmGestUsuario" Then Return True
                            nombreLeido = Control(Of TextBox)(f, "txtNombre").Text
                            Control(Of TextBox)(f, "txtNombre").Text = "beatriz"
                            f.BeginInvoke(New Action(AddressOf Control(Of Button)(f, "btnModificar").PerformClick))
                            Return False
                        End Function)
        Assert.Equal("ana", nombreLeido)
        Dim conectores As ColItem = Nothing
        gestor.ConectoresAsociados(conectores)
        Dim nombre As String = "", dominio As String = "", pwd As String = ""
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
            Application.DoEvents()
            Control(Of TextBox)(f, "txtDocumento").Text = doc
            Control(Of ListBox)(f, "lstUsuarios").SetSelected(0, True)
            Control(Of ListBox)(f, "lstPlugins").SetSelected(0, True)
            Control(Of Button)(f, "btnEnviar").PerformClick()
            Assert.Equal(DialogResult.OK, f.DialogResult)
        End Using
        Dim ultimo As Xml.XmlNode = gestor.ResultadoUltimoDocEnviado()
        Assert.Equal(IO.Path.GetFileNameWithoutExtension(doc), ultimo.Attributes("IdDocumento").Value)
        Assert.Equal("1", ultimo.SelectSingleNode("CONECTORES/CONECTOR/@exito").Value)
    End Sub
End Class
