' Windows form for searching documents through plugin connectors on behalf of one or more
' configured users. A plugin manager, either built here from a use code and consumer or passed in
' already loaded, supplies the connectors, users and search options that fill the lists. Each
' manager call returns a code: a positive value is an error and a negative one a warning, both
' reported with the manager's last exception text. Radio buttons choose search by ID, by date or
' by plugin option and enable the matching controls. The search button checks the input, disables
' the form and hands the values to a worker thread, which logs each user in, searches, logs out
' and then shows the gathered results.
Imports PririLia
Imports PririLia.ColItem
Imports PririLia.CItem
Imports FenbeNia.CUsuario
Imports System.Threading.Thread
Public Class FrmBuscarDocumento


    ''' <summary>
    ''' Set to True when either constructor fails to get a usable plugin manager; nothing in this
    ''' form reads it.
    ''' </summary>
    Private bCerrarAplicacion As Boolean
    ''' <summary>
    ''' The one plugin manager shared by every handler, the user dialog and the search thread; calls
    ''' such as LoginUsuario and LogOut change its state between calls.
    ''' </summary>
    Private ObjGestPlug As FenbeNia.CGestPlug

    ''' <summary>
    ''' Parameterless delegate that habilitarForm uses to call itself again on the UI thread.
    ''' </summary>
    Public Delegate Sub _generico()

    ''' <summary>
    ''' Builds its own manager and loads the configuration for the given use code and consumer
    ''' before any list is filled.
    ''' </summary>
    Public Sub New(ByVal CodUso As String, ByVal Consumidor As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        ObjGestPlug = New FenbeNia.CGestPlug

        Dim lRet = ObjGestPlug.CargarConfiguracion(CodUso, Consumidor)

        'Se ha producido un error
        If lRet > 0 Then
            ' On an error the lists and consumer box are left empty, so the form opens with
            ' nothing to select.
            MessageBox.Show("Excepción: " + ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
            bCerrarAplicacion = True
            'Se han producido warnins.
        Else
            ' A warning is shown but loading still goes on, unlike the error case.
            If lRet < 0 Then

                MessageBox.Show("Advertencia: " + ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            End If

            'Cargo datos en interfaz gráfica de elementos de configuración cargados por la clase
            'de administración
            ReCargarPlugins()
            txtConsumidor.Text = ObjGestPlug.Consumidor


        End If
    End Sub

    ''' <summary>
    ''' Reuses a manager the caller has already configured, so both share the same state.
    ''' </summary>
    Public Sub New(ByVal obGestion As FenbeNia.CGestPlug)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

        'El consumidor no ha sido cargado. No debe ejecutar esta clase
        If Not obGestion.ConfiguracionCargada Then
            ' An unloaded manager is never stored, so ObjGestPlug stays Nothing and the lists stay
            ' empty.
            bCerrarAplicacion = True
            MessageBox.Show("Excepción: Gestor de Plugins no Cargado", "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            'Obtengo la clase pasada
            ObjGestPlug = obGestion

            'Cargo los plugins
            ReCargarPlugins()
            txtConsumidor.Text = ObjGestPlug.Consumidor
        End If
    End Sub

    ''' <summary>
    ''' Clears and refills the connector list, the connector combo and the user list from the
    ''' manager. Clearing first keeps entries from doubling when it runs again after users or
    ''' connectors are added.
    ''' </summary>
    Private Sub ReCargarPlugins()
        Dim lColPlugins As ColItem
        Dim lColusuarios As ColItem

        lstPlugins.Items.Clear()
        lstUsuarios.Items.Clear()
        cmbPluginUsuario.Items.Clear()

        'Cargo los conectores
        ObjGestPlug.ConectoresAsociados(lColPlugins)

        'Cargo los plugins en sus respectivos componentes
        Try
            ' The collection is filled by the manager call above and may come back Nothing or
            ' empty, in which case the lists stay empty. An exception while adding is dropped,
            ' keeping whatever items were already added.
            If Not lColPlugins Is Nothing AndAlso lColPlugins.Count > 0 Then
                For Each Element As CItem In lColPlugins
                    lstPlugins.Items.Add(Element)
                    ' The same connector items go into the combo, which is what advanced search
                    ' picks one plugin from.
                    cmbPluginUsuario.Items.Add(Element)
                Next
            End If
        Catch ex As Exception
        End Try

        'Busco la colección de usuarios
        ObjGestPlug.UsuariosAsociados(lColusuarios)

        'Cargo los usuarios en sus respectivos componentes
        Try
            If Not lColusuarios Is Nothing AndAlso lColusuarios.Count > 0 Then
                For Each Elemento As CItem In lColusuarios
                    lstUsuarios.Items.Add(Elemento)
                Next
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub BtnAddUsuarios_Click(sender As Object, e As System.EventArgs) Handles BtnAddUsuarios.Click
        ' The user dialog gets the same manager, so users it adds show up in the reload below.
        Dim Formulario As New FrmGestUsuarios(ObjGestPlug)
        ' The dialog takes this form's colour and TopMost setting so it looks the same and is not
        ' hidden behind this form.
        Formulario.BackColor = Me.BackColor
        Formulario.TopMost = Me.TopMost
        Formulario.ShowDialog()
        Formulario.Dispose()
        ReCargarPlugins()

    End Sub

    Private Sub btnAddPlugins_Click(sender As Object, e As System.EventArgs) Handles btnAddPlugins.Click
        Dim lRet As Integer
        Dim CuadroArchivo As New OpenFileDialog

        CuadroArchivo.Filter = "Librerías Dinámicas (*.dll)|*.dll"
        CuadroArchivo.Title = "Seleccione la librería dinámica que va a conectar"

        ' The library path is only passed to the manager when the user confirms a file.
        If CuadroArchivo.ShowDialog = Windows.Forms.DialogResult.OK Then

            lRet = ObjGestPlug.AddConector(CuadroArchivo.FileName)

            If lRet > 0 Then
                MessageBox.Show("Excepción: " + ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ElseIf lRet < 0 Then
                MessageBox.Show("Advertencia: " + ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        End If
        ' The lists are reloaded even when the dialog was cancelled or the add failed.
        ReCargarPlugins()
    End Sub

    ''' <summary>
    ''' Shared by all three radio buttons. Everything is disabled first, then only the controls of
    ''' the checked mode are enabled. ID and date search both use the connector list; advanced
    ''' search uses one plugin from the combo plus an option and a value.
    ''' </summary>
    Private Sub checkeoRB(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbBusqAvanzada.CheckedChanged, rbBuscarFecha.CheckedChanged, rbBuscarID.CheckedChanged

        Deshabilitar()

        If rbBuscarFecha.Checked OrElse rbBuscarID.Checked Then
            btnAddPlugins.Enabled = True
            btnQuitarPlugins.Enabled = True
            lstPlugins.Enabled = True
        End If

        If rbBuscarFecha.Checked Then
            dtpFechaSeleccionada.Enabled = True
        ElseIf rbBuscarID.Checked Then
            txtIDDoc.Enabled = True
        Else
            cmbPluginUsuario.Enabled = True
            btnOpciones.Enabled = True
            lstOpciones.Enabled = True
            txtValor.Enabled = True
        End If

    End Sub

    Private Sub Deshabilitar()
        btnAddPlugins.Enabled = False
        btnQuitarPlugins.Enabled = False
        lstPlugins.Enabled = False
        txtIDDoc.Enabled = False
        dtpFechaSeleccionada.Enabled = False
        cmbPluginUsuario.Enabled = False
        btnOpciones.Enabled = False
        lstOpciones.Enabled = False
        txtValor.Enabled = False

    End Sub

    '--------------------------------------------BUSQUEDA--------------------------------------------
    Private Sub btnBusqueda_Click(sender As Object, e As EventArgs) Handles btnBusqueda.Click
        Dim sMensaje As String
        Dim arrayUsuarios() As FenbeNia.CUsuario
        Dim iContador As Integer
        Dim ColPluginsBusqueda As ColItem
        Dim ItemOpcion As PririLia.CItem
        Dim launchBusqueda As Threading.Thread

        ' Every mode needs at least one user.
        If lstUsuarios.SelectedItems.Count = 0 Then
            MessageBox.Show("Advertencia:  No se ha seleccionado usuarios", "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If rbBuscarFecha.Checked OrElse rbBuscarID.Checked Then
            If lstPlugins.SelectedItems.Count = 0 Then
                MessageBox.Show("Advertencia:  No se ha seleccionado ningún conector", "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If

        If rbBuscarID.Checked Then
            If String.IsNullOrEmpty(txtIDDoc.Text) Then
                MessageBox.Show("Advertencia:  No se ha introducido ID a buscar", "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        ElseIf rbBusqAvanzada.Checked Then
            If cmbPluginUsuario.SelectedItem Is Nothing Then
                MessageBox.Show("Advertencia:  No se ha seleccionado ningún Plugin", "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            If lstOpciones.SelectedItem Is Nothing Then
                MessageBox.Show("Advertencia:  No se ha seleccionado ninguna opción por la qué buscar", "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            If String.IsNullOrEmpty(txtValor.Text) Then
                MessageBox.Show("Advertencia:  No se ha introducido valor a buscar", "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

        End If
        'Mensaje con los diferentes datos introducidos por pantalla
        sMensaje = ""
        iContador = 0
        sMensaje += "|Usuarios: "

        For Each elemento As PririLia.CItem In lstUsuarios.SelectedItems
            ' The array grows by one per selected user, so three selected users give lengths 1, 2
            ' and 3 in turn and the array ends with exactly one entry per selection.
            ReDim Preserve arrayUsuarios(iContador)
            ' Valor of each user item is expected to hold the user object itself, since it is
            ' stored straight into the user array.
            arrayUsuarios(iContador) = elemento.Valor
            ' The message records the choices for the results form; with users U1 and U2 and
            ' plugin P it becomes "|Usuarios: U1,U2,|Plugins: P,", each name followed by a comma.
            sMensaje += elemento.Texto + ","
            iContador += 1

        Next

        sMensaje += "|Plugins: "
        ColPluginsBusqueda = New ColItem

        If rbBuscarFecha.Checked OrElse rbBuscarID.Checked Then
            For Each elemento As PririLia.CItem In lstPlugins.SelectedItems
                ColPluginsBusqueda.Add(elemento)
                sMensaje += elemento.Texto + ","
            Next
        Else
            ' Advanced mode searches through exactly one plugin, the one picked in the combo.
            ColPluginsBusqueda.Add(cmbPluginUsuario.SelectedItem)
            sMensaje &= cmbPluginUsuario.SelectedItem.Texto & ","
        End If

        ItemOpcion = Nothing

        ' In ID and date modes the option may be Nothing; Buscar only reads it in advanced mode.
        If Not lstOpciones.SelectedItem Is Nothing Then
            ItemOpcion = lstOpciones.SelectedItem
        End If

        'Deshabilito el formulario para que asi no se pueda usar durante la busqueda
        Me.Enabled = False

        ' The search runs off the UI thread so the disabled form still repaints while the plugins
        ' work.
        launchBusqueda = New Threading.Thread(AddressOf Buscar)

        ' STA because this thread goes on to show message boxes and the results form itself.
        launchBusqueda.SetApartmentState(Threading.ApartmentState.STA)
        ' As a background thread it does not keep the process alive if the application closes
        ' mid-search.
        launchBusqueda.IsBackground = True
        ' A thread start takes a single argument, so the values are packed into one Object
        ' array. Buscar unpacks them by position, so the order must stay: message, users, plugins,
        ' option, then the search mode and the values read from the controls.
        launchBusqueda.Start(New Object() {sMensaje, arrayUsuarios, ColPluginsBusqueda, ItemOpcion, _
                                           rbBuscarID.Checked, rbBuscarFecha.Checked, txtIDDoc.Text, _
                                           dtpFechaSeleccionada.Value, txtValor.Text})

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Results from every user go into the single ColBusqueda
    ''' collection, so the results form shows them combined.
    ''' </summary>
    Private Sub Buscar(ByVal objetos As Object)
        Dim sMensaje As String = objetos(0)
        Dim arrayUsuarios() As FenbeNia.CUsuario = objetos(1)
        Dim ColPluginsBusqueda As ColItem = objetos(2)
        Dim ItemOpcion As PririLia.CItem = objetos(3)
        Dim bBuscarID As Boolean = objetos(4)
        Dim bBuscarFecha As Boolean = objetos(5)
        Dim sIDDoc As String = objetos(6)
        Dim dFecha As Date = objetos(7)
        Dim sValor As String = objetos(8)
        Dim sCriterio As String = ""
        Dim ColBusqueda As PririLia.ColItem
        ColBusqueda = New PririLia.ColItem

        Dim lRet As Integer

        Dim Formulario As FrmResultados

        ' Each user is logged in to the chosen plugins with their code; a login error skips that
        ' user's search, while a login warning is shown and the search goes ahead.
        For Each Usuario As FenbeNia.CUsuario In arrayUsuarios

            lRet = ObjGestPlug.LoginUsuario(ColPluginsBusqueda, Usuario.CodUusuario)
            If lRet > 0 Then
                MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else

                If lRet < 0 Then
                    MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

                ' The flags taken from the radio buttons choose one of three manager overloads: by
                ' ID text, by year, month and day, or by option value and search text.
                If bBuscarID Then
                    sCriterio = "| Búsqued a través de ID: " + sIDDoc
                    lRet = ObjGestPlug.buscarDocumento(sIDDoc, ColBusqueda)
                ElseIf bBuscarFecha Then
                    sCriterio = "| Búsqued a través de Fehca: " + dFecha
                    lRet = ObjGestPlug.buscarDocumento(dFecha.Year, dFecha.Month, dFecha.Day, ColBusqueda)
                Else
                    sCriterio = "| Búsqued a través de Opciones:" +
                    " 1) Opcion: " + ItemOpcion.Texto + ", 2) Valor: " + sValor
                    lRet = ObjGestPlug.buscarDocumento(ItemOpcion.Valor, sValor, ColBusqueda)
                End If

                If lRet > 0 Then
                    MessageBox.Show("Excepción: " & ObjGestPlug.UltimaExcepcion, "Excepción en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ElseIf lRet < 0 Then
                    MessageBox.Show("Advertencia: " & ObjGestPlug.UltimaExcepcion, "Advertencia en Gestión de Plugin", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

                ' LogOut only runs after a login that did not fail, so each successful login is
                ' paired with a logout before the next user.
                ObjGestPlug.LogOut()
            End If
        Next
        ' sCriterio is rewritten for every user who logs in, so only the last one's text is
        ' appended; if no login succeeds it stays empty.
        sMensaje += sCriterio
        ' The form is re-enabled before the results appear, and Invoke waits until that is done.
        habilitarForm()
        ' The results form is shown modally from this worker thread, so the thread ends only when
        ' that form is closed.
        Formulario = New FrmResultados(sMensaje, ColBusqueda)
        Formulario.ShowDialog()

    End Sub

    ''' <summary>
    ''' Re-enables the form from any thread: from the worker it marshals itself onto the UI thread
    ''' with Invoke, where InvokeRequired is False and the Else branch runs.
    ''' </summary>
    Private Sub habilitarForm()
        If Me.InvokeRequired Then
            Dim Delegado As _generico
            Delegado = New _generico(AddressOf habilitarForm)
            Me.Invoke(Delegado)
        Else
            Me.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Asks the manager for the search options of the plugin picked in the combo; without a pick
    ''' nothing changes.
    ''' </summary>
    Private Sub btnOpciones_Click(sender As System.Object, e As System.EventArgs) Handles btnOpciones.Click
        Dim ColBusq As ColItem

        'Comprobamos que ya hay un plugin registro
        If cmbPluginUsuario.SelectedItem Is Nothing Then
            Exit Sub
        End If
        ' Clearing first drops options left over from a plugin picked earlier.
        lstOpciones.Items.Clear()
        ColBusq = New ColItem
        'Buscamos las opciones del plugin y habilitamos el siguiente componente
        'si procede
        ObjGestPlug.OpcionesBusqueda(cmbPluginUsuario.SelectedItem, ColBusq)
        If ColBusq.Count > 0 Then
            For Each Item As PririLia.CItem In ColBusq
                lstOpciones.Items.Add(Item)
            Next
        End If

    End Sub

    '--------------------------------------------------------------------------
    '                PROCEDIMIENTOS DE AYUDA
    '--------------------------------------------------------------------------
    Private Sub btnAyuda_Click(sender As System.Object, e As System.EventArgs) Handles btnAyuda.Click
        Try
            Dim ArchivoAbrir As String
            ' The help file is named after the form's Name, with an .htm extension, inside a
            ' folder under the common program files folder.
            ArchivoAbrir = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), _
                    "Lorvivex/Bin/Ayuda/" + Name + ".htm")

            If Not IO.File.Exists(ArchivoAbrir) Then
                MessageBox.Show("No se ha podido localizar el archivo de ayuda asociado a este formulario", _
                                "Lorvivex Gestión de Plugins", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            ' Process.Start opens the page with whatever program the system has for that file
            ' type.
            Process.Start(ArchivoAbrir)
        Catch ex As Exception
            ' Any failure while building the path or opening the file is shown with the form's
            ' caption in the title.
            MessageBox.Show(ex.Message, "Excepcion " & Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Escape closes the form and F1 opens its help page as if the help button were clicked. All
    ''' other keys go to the base handling; for these two the function returns False by default.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            Me.Close()
        ElseIf keyData = Keys.F1 Then
            btnAyuda_Click(btnAyuda, New System.EventArgs)
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function

 
End Class
