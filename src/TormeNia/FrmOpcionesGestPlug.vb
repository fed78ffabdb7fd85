''' <summary>
''' Dialog for managing the plugin connectors of one consumer: it shows the plugin folder, lists the
''' connectors and lets the user add, remove or configure them and pick a new folder. Each action is
''' delegated to a single CGestPlug instance, which either the form builds and loads from a use code
''' and consumer or the caller passes in already loaded. Its integer results follow one convention:
''' positive is an error, negative a warning and zero success. Every add or remove ends by
''' rebuilding the list from the manager, so the list mirrors its state rather than local edits.
''' </summary>
Public Class FrmOpcionesGestPlug
    ''' <summary>
    ''' Set when the manager cannot be used; the Shown handler reads it and closes the form, because
    ''' the constructor itself cannot close a form that is not yet displayed.
    ''' </summary>
    Private bCerrarAplicacion As Boolean
    ''' <summary>
    ''' Stays Nothing when the second constructor rejects its argument, so the form must close
    ''' before any button uses it.
    ''' </summary>
    Private ObjGestPlug As FenbeNia.CGestPlug
    Sub New(ByVal CodUso As String, ByVal Consumidor As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Crear el objeto de gestión de plugins
        ObjGestPlug = New FenbeNia.CGestPlug

        ' Cargar la configuración para la gestión de plugins
        Dim lRet As Integer = ObjGestPlug.CargarConfiguracion(CodUso, Consumidor)
        ' A positive code is an error: nothing is filled in and the form closes once shown.
        If lRet > 0 Then
            MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
            bCerrarAplicacion = True
        Else
            ' A negative code is only a warning: the user is told, but the fields and list are
            ' still loaded.
            If lRet < 0 Then
                MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            ' Asignar valores
            txtCarpetaPlugins.Text = ObjGestPlug.CarpetaPlugin
            txtConsumidor.Text = ObjGestPlug.Consumidor

            ' Si todo esta ok, cargar los plugins en el listbox
            ReCargarPlugins()
        End If
    End Sub

    ''' <summary>
    ''' Reuses a manager that is already loaded, so no configuration is read here; only its
    ''' ConfiguracionCargada flag is checked.
    ''' </summary>
    Sub New(ByVal obGestion As FenbeNia.CGestPlug)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        If Not obGestion.ConfiguracionCargada Then
            bCerrarAplicacion = True
            MessageBox.Show("Excepción: Gestor de Plugins no Cargado", "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ObjGestPlug = obGestion

            txtCarpetaPlugins.Text = ObjGestPlug.CarpetaPlugin
            txtConsumidor.Text = ObjGestPlug.Consumidor

            ' Si todo esta ok, cargar los plugins en el listbox
            ReCargarPlugins()
        End If
    End Sub

    Private Sub ReCargarPlugins()
        ' Añadir los conectores en el ListBox
        lstPlugins.Items.Clear()
        Dim oCol As PririLia.ColItem
        ' oCol starts as Nothing and is only read after this call, so the list stays empty unless
        ' the manager supplies a collection.
        ObjGestPlug.ConectoresAsociados(oCol)

        ' Any failure while filling is swallowed, which can leave the list partly filled.
        Try
            If Not oCol Is Nothing Then
                If oCol.Count > 0 Then
                    For Each elem As PririLia.CItem In oCol
                        lstPlugins.Items.Add(elem)
                    Next
                End If
            End If
        Catch ex As Exception
            ' No hacer nada en caso de error
        End Try

    End Sub
    Private Sub FrmOpcionesGestPlug_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If bCerrarAplicacion Then
            Me.Close()
        End If
    End Sub

    Private Sub btnAddPlug_Click(sender As Object, e As EventArgs) Handles btnAddPlug.Click
        ' Preguntar por la DLL a usar
        Dim dlgOpenDll As New OpenFileDialog
        dlgOpenDll.Filter = "Librerías Dinámicas (*.dll)|*.dll"
        dlgOpenDll.Title = "Seleccione la librería dinámica que va a conectar"

        If Not String.IsNullOrEmpty(txtCarpetaPlugins.Text) Then
            dlgOpenDll.InitialDirectory = txtCarpetaPlugins.Text
        End If

        ' On cancel nothing is added, but the list is still rebuilt afterwards.
        If dlgOpenDll.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Añadir el conector y cargar el listbox de nuevo
            Dim lRet As Integer = ObjGestPlug.AddConector(dlgOpenDll.FileName)
            If lRet > 0 Then
                MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf lRet < 0 Then
                MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
        ' Cargar los plugins añadidos
        Call ReCargarPlugins()
    End Sub

    Private Sub btnGestPlug_Click(sender As Object, e As EventArgs) Handles btnGestPlug.Click
        ' The same manager instance is handed over, so changes made in that dialog act on this
        ' form's manager.
        Using frmUsuarios As New FrmGestUsuarios(ObjGestPlug)
            frmUsuarios.ShowDialog()
        End Using
    End Sub

    Private Sub btnQuitarPlug_Click(sender As Object, e As EventArgs) Handles btnQuitarPlug.Click
        If lstPlugins.SelectedItem Is Nothing Then
            MessageBox.Show("Debe seleccionar el conector a eliminar", "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' The selected list entry, a CItem from ConectoresAsociados, is passed back to the manager
        ' as is.
        Dim lRet As Integer = ObjGestPlug.EliminarConector(lstPlugins.SelectedItem)
        If lRet > 0 Then
            MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf lRet < 0 Then
            MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        ' Cargar los plugins añadidos
        Call ReCargarPlugins()
    End Sub

    Private Sub btnSelectCarpeta_Click(sender As Object, e As EventArgs) Handles btnSelectCarpeta.Click
        Dim dlgSelectDir As New FolderBrowserDialog
        dlgSelectDir.Description = "Selecciona una carpeta de Plugins para """ & ObjGestPlug.Consumidor & """"

        ' On cancel the folder is unchanged. Otherwise the new path goes to the manager and the
        ' text box, but the list is not rebuilt.
        If dlgSelectDir.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        ' Grabar la ruta elegida para los plugins y mostrarlo en el textbox
        ObjGestPlug.CarpetaPlugin = dlgSelectDir.SelectedPath
        txtCarpetaPlugins.Text = dlgSelectDir.SelectedPath
    End Sub

    Private Sub btnAyuda_Click(sender As Object, e As EventArgs) Handles btnAyuda.Click
        Try
            ' The help page is named after the form, e.g. Name "FrmOpcionesGestPlug" gives
            ' Bin/Ayuda/FrmOpcionesGestPlug.htm under the common program files folder.
            ' Process.Start opens it with the application associated with .htm.
            Dim rutaFichero As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "Lorvivex/Bin/Ayuda/" & Me.Name & ".htm")
            If Not System.IO.File.Exists(rutaFichero) Then
                MessageBox.Show("No se ha podido localizar el archivo de ayuda asociado a este formulario", "Lorvivex Gestión de Plugins", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Exit Sub
            Else
                Process.Start(rutaFichero)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Excepcion " + Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Escape closes the form and F1 opens help. Both paths end without a Return, so they return
    ''' False, the default. Any other key goes to the base handling.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            Me.Close()
        ElseIf keyData = Keys.F1 Then
            btnAyuda_Click(btnAyuda, New EventArgs)
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function
    Private Sub LstPlugins_SelectedValueChanged(sender As Object, e As EventArgs) Handles lstPlugins.SelectedValueChanged
        btnConfPlugin.Visible = False
        ' The configure button is shown only when the selected item's Texto contains the marker,
        ' compared in upper case, so the match ignores case. Texto is resolved by late binding on
        ' the Object item.
        If (Not IsNothing(CType(sender, ListBox).SelectedItem)) AndAlso CType(sender, ListBox).SelectedItem.Texto.ToUpper.Contains("NTNTHEREFORE") Then
            btnConfPlugin.Visible = True ' Indicar que en el Item seleccionado el puede tener configuracion
        End If
    End Sub
    Private Sub btnConfPlugin_Click(sender As Object, e As EventArgs) Handles btnConfPlugin.Click
        Try
            ' The plugin assembly is loaded from the item's Valor.Ruta, its type is created by
            ' full name, and MostrarConfigurador is called late bound. Any failure on the way,
            ' such as a missing file, type or method, is shown as a plain message.
            Dim objAss As Reflection.Assembly = Reflection.Assembly.LoadFrom(lstPlugins.SelectedItem.Valor.Ruta)
            Dim objPlugin As Object = Activator.CreateInstance(objAss.GetType(lstPlugins.SelectedItem.Valor.Tipo.FullName))
            objPlugin.MostrarConfigurador()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
