Imports FenbeNia

Public Class FrmEnviarDocumentos

#Region "Inicializar Formulario"

    ''' <summary>
    ''' Constructor del Formulario se inicializa y configura los plugins asociados a ese consumidor
    ''' </summary>
    ''' <param name="CodUso">Código de Uso</param>
    ''' <param name="Consumidor">Consumidor</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal CodUso As String, ByVal Consumidor As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        ObjGestPlug = New CGestPlug

        Dim rtdo As Integer = ObjGestPlug.CargarConfiguracion(CodUso, Consumidor)
        ' This is overwritten below on success or warning. It keeps the name passed in only when
        ' loading fails.
        txtConsumidor.Text = Consumidor
        ' Result convention of CGestPlug: >0 is an error, <0 is a warning where the configuration
        ' is still usable, and 0 is success. Only an error stops the plugin lists from loading.
        If rtdo > 0 Then
            MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' A form cannot close itself from its constructor, so the flag is left for the Shown
            ' handler to act on.
            bCerrarAplicacion = True
        ElseIf rtdo < 0 Then
            MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtConsumidor.Text = ObjGestPlug.Consumidor
            ReCargarPlugins()

        Else
            txtConsumidor.Text = ObjGestPlug.Consumidor
            ReCargarPlugins()

        End If

    End Sub

    ''' <summary>
    ''' Constructor del Formulario abierto desde el Formulario de Gestion de Documentos
    ''' se pasa por parametro la configuración de los plugins asociados de ese consumidor
    ''' </summary>
    ''' <param name="obGestion">Objeto de Gestión de Plugins</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal obGestion As CGestPlug)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        If Not obGestion.ConfiguracionCargada Then
            ' ObjGestPlug stays Nothing on this path. The form is closed as soon as it is shown,
            ' before any button can use it.
            bCerrarAplicacion = True
            MessageBox.Show("Excepción: Gestor de Plugins no Cargado", "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' Reuses the caller's already-loaded manager instead of loading the configuration
            ' again.
            ObjGestPlug = obGestion
            txtConsumidor.Text = ObjGestPlug.Consumidor
            ReCargarPlugins()

        End If

    End Sub

    ''' <summary>
    ''' Evento en el que se cierra el formulario en caso de que hayan errores en la construcción de los plugins
    ''' </summary>
    ''' <param name="sender">Objeto que lanza el evento</param>
    ''' <param name="e">Argumentos del Evento</param>
    ''' <remarks></remarks>
    Private Sub FrmEnviarDocumentos_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Closing here, once the window exists, is what ends a form whose constructor failed.
        If bCerrarAplicacion Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Proceso que se encarga de cargar los datos de los plugins cargados y asociados y de 
    ''' los usuarios cargados y asociados a esos plugins
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReCargarPlugins()

        ' Both lists are rebuilt from scratch, so any selection the user made is lost after every
        ' reload.
        Me.lstPlugins.Items.Clear()
        Me.lstUsuarios.Items.Clear()

        Dim colPlug As PririLia.ColItem
        Dim colUsuario As PririLia.ColItem


        ObjGestPlug.ConectoresAsociados(colPlug)

        ' An empty or missing collection leaves the list empty without raising an error.
        If colPlug IsNot Nothing AndAlso colPlug.Count > 0 Then
            Try
                For Each itPlug As PririLia.CItem In colPlug
                    Me.lstPlugins.Items.Add(itPlug)
                Next
            Catch
            End Try
        End If

        ObjGestPlug.UsuariosAsociados(colUsuario)

        If colUsuario IsNot Nothing AndAlso colUsuario.Count > 0 Then
            Try

                For Each itUsuario As PririLia.CItem In colUsuario
                    Me.lstUsuarios.Items.Add(itUsuario)
                Next
            Catch
            End Try

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Abre la gestión de usuarios y vuelve a cargar los plugins y usuarios
    ''' </summary>
    ''' <param name="sender">Objeto que lanza el evento</param>
    ''' <param name="e">Argumentos del Evento</param>
    ''' <remarks></remarks>
    Private Sub BtnAddUsuarios_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAddUsuarios.Click

        Dim obFrmGest As New FrmGestUsuarios(ObjGestPlug)
        obFrmGest.BackColor = Me.BackColor
        obFrmGest.TopMost = Me.TopMost
        obFrmGest.ShowDialog()
        obFrmGest.Dispose()
        ' Reloads whatever the dialog returned, since users may have been added or removed.
        ReCargarPlugins()

    End Sub

    ''' <summary>
    ''' Añadir Plugin desde una librería dinámica
    ''' </summary>
    ''' <param name="sender">Objeto que lanza el evento</param>
    ''' <param name="e">Argumentos del Evento</param>
    ''' <remarks></remarks>
    Private Sub btnAddPlugins_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPlugins.Click

        Dim ofConect As New OpenFileDialog
        ofConect.Filter = "Librerías Dinámicas (*.dll)|*.dll"
        ofConect.Title = "Seleccione la librería dinámica que va a conectar"
        If ofConect.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim rtdo As Integer = ObjGestPlug.AddConector(ofConect.FileName)
            If rtdo > 0 Then
                MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf rtdo < 0 Then
                MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If

        ' Runs even when the file dialog is cancelled or adding fails, so the list always shows
        ' the manager's current state.
        ReCargarPlugins()

    End Sub

    ''' <summary>
    ''' Proceso donde se lanza la escritura de los documentos de la carpeta indicada, en cada uno de los Plugins indicados y asociados 
    ''' a los usuarios indicados, con el tipo de documento seleccionado
    ''' </summary>
    ''' <param name="sender">Objeto que lanza el evento</param>
    ''' <param name="e">Argumentos del Evento</param>
    ''' <remarks></remarks>
    Private Sub btnEnviar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnviar.Click

        Try
            ' GetFiles would throw on an empty or missing path, so it is rejected here with a
            ' message instead.
            If String.IsNullOrEmpty(txtCarpeta.Text) OrElse Not IO.Directory.Exists(txtCarpeta.Text) Then
                MessageBox.Show("Advertencia:  debe introducir una ruta de carpeta accesible", "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' An empty pattern falls back to every file.
            Dim patron As String = "*.*"
            If Not String.IsNullOrEmpty(Me.txtPatron.Text) Then patron = Me.txtPatron.Text

            ' Only the top level of the folder is searched; subfolders are not included.
            Dim sFiles() As String = IO.Directory.GetFiles(txtCarpeta.Text, patron)

            If sFiles Is Nothing OrElse sFiles.Length = 0 Then
                MessageBox.Show("Advertencia:  La ruta introducide no tiene archivos para ese patrón", "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If lstUsuarios.SelectedItems.Count = 0 Then
                MessageBox.Show("Advertencia:  No se han seleccionado usuarios", "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If lstPlugins.SelectedItems.Count = 0 Then
                MessageBox.Show("Advertencia:  No se han seleccionado ningún conector", "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim colUsuarios As CUsuario() = Nothing

            ' The array grows by one slot per selected user. The check above guarantees at least
            ' one user, so colUsuarios is never Nothing when the send loop runs.
            Dim index As Integer = 0
            For Each obItem As PririLia.CItem In lstUsuarios.SelectedItems
                ReDim Preserve colUsuarios(index)
                colUsuarios(index) = CType(obItem.Valor, CUsuario)
                index += 1
            Next

            ' The collection holds the same list items that were selected, not copies built from
            ' them.
            Dim colPlug As New PririLia.ColItem
            For Each obItem As PririLia.CItem In lstPlugins.SelectedItems
                colPlug.Add(obItem)
            Next

            Dim TipoDocumento As CGestPlug.ETipoDocumento = CGestPlug.ETipoDocumento.Otro
            If Not String.IsNullOrEmpty(Me.cmbTipoDocumento.Text) Then
                ' The enum value is taken from the item's position in the combo, so the order of
                ' its items must match the order of ETipoDocumento. Reordering or inserting items
                ' changes the type that is sent.
                TipoDocumento = Me.cmbTipoDocumento.SelectedIndex
            End If

            For Each colUsu As CUsuario In colUsuarios
                ' Each selected user logs in against the same set of selected connectors. An error
                ' (>0) skips that user's load and logout and moves on to the next user. A warning
                ' (<0) still goes on to load the folder.
                Dim rtdo As Integer = ObjGestPlug.LoginUsuario(colPlug, colUsu.CodUusuario)
                If rtdo > 0 Then
                    MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Continue For
                ElseIf rtdo < 0 Then
                    MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

                ' The folder is loaded once per logged-in user, so N selected users means N loads
                ' of the same files.
                rtdo = ObjGestPlug.CargarCarpetaDocumentos(txtCarpeta.Text, txtPatron.Text, TipoDocumento)

                If rtdo > 0 Then
                    MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ElseIf rtdo < 0 Then
                    MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

                ' The session is closed before the next user's login, so each user's documents go
                ' through their own login.
                ObjGestPlug.LogOut()
            Next

            ' The dialog returns OK once every user has been tried, even if some of them reported
            ' errors.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' Any unexpected exception leaves the dialog open so the user can retry.
            MessageBox.Show("Excepción: " & ex.Message, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    '''  Permite indicar las carpetas donde estan los documentos
    ''' </summary>
    ''' <param name="sender">Objeto que lanza el evento</param>
    ''' <param name="e">Argumentos del Evento</param>
    ''' <remarks></remarks>
    Private Sub btnCarpeta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCarpeta.Click

        Dim dlgCarpeta As New FolderBrowserDialog
        dlgCarpeta.Description = "Seleccione la carpeta donde se encuentre los documentos"
        dlgCarpeta.ShowNewFolderButton = False
        If dlgCarpeta.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtCarpeta.Text = dlgCarpeta.SelectedPath
        End If

    End Sub

    ''' <summary>
    ''' Quita el Plugin seleccionado
    ''' </summary>
    ''' <param name="sender">Objeto que lanza el evento</param>
    ''' <param name="e">Argumentos del Evento</param>
    ''' <remarks></remarks>
    Private Sub btnQuitarPlug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitarPlugins.Click

        ' With multi-selection, SelectedItem is only the first selected connector, so one
        ' connector is removed per click.
        If Me.lstPlugins.SelectedItem Is Nothing Then
            MessageBox.Show("Debe seleccionar el conector a eliminar", "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else

            Dim rtdo As Integer = ObjGestPlug.EliminarConector(Me.lstPlugins.SelectedItem)
            If rtdo > 0 Then
                MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf rtdo < 0 Then
                MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            ReCargarPlugins()
        End If

    End Sub

    ''' <summary>
    ''' Invoca a la ayuda
    ''' </summary>
    ''' <param name="sender">Objeto que lanza el evento</param>
    ''' <param name="e">Argumentos del Evento</param>
    ''' <remarks></remarks>
    Private Sub btnAyuda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAyuda.Click

        Try
            ' The help file is named after the form, for example FrmEnviarDocumentos.htm, under
            ' the common program files folder.
            Dim hhFile As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "Lorvivex/Bin/Ayuda/" & Me.Name & ".htm")

            If Not IO.File.Exists(hhFile) Then
                MessageBox.Show("No se ha podido localizar el archivo de ayuda asociado a este formulario", "Lorvivex Gestión de Plugins", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If
            ' The file is opened with whatever application Windows associates with .htm.
            Process.Start(hhFile)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Excepcion " & Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Control de Teclado
    ''' </summary>
    ''' <param name="keyData">Tecla</param>
    ''' <returns>Control de la Tecla en proceso</returns>
    ''' <remarks></remarks>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Handled here because dialog keys reach the form before the focused control, so F1 works
        ' from any field.
        If keyData = Keys.Escape Then
            Me.Close()
        ElseIf keyData = Keys.F1 Then
            btnAyuda_Click(btnAyuda, New System.EventArgs)
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function


#Region "Atributos"

    Dim bCerrarAplicacion As Boolean
    Dim ObjGestPlug As CGestPlug

#End Region


End Class
