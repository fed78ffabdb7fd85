' Shows the locally known products in a grid and checks, downloads and installs their updates
' against a remote update list, either one row at a time or in an automatic run. Command-line
' flags, or the buttons, set a bit-flag options field, and the Load and Shown handlers use it to
' decide whether to start DoThings. DoThings repeats ActualizarTodoAuto, which handles the updater
' product first, then required products, then optional ones, each group under its own named mutex.
' Each group goes through DescargarInstalarProductos, DownloadProductUpdates (random waits between
' retries) and LaunchProductInstaller, or the program relaunches itself elevated. Two dictionaries
' link grid rows and product objects both ways, and MyInitialize rebuilds them whenever the remote
' list is reloaded. Option Compare Text makes the `=` and `Select Case` string comparisons in this
' file case-insensitive.
Option Compare Text

Imports Lorvivex.Actualizar.LibreriaBase
Imports System.Threading

Public Class MainUpdater
    ''' <summary>
    ''' Loaded once when the form is built. Only the Download settings are read here: MaxTries and
    ''' the wait range used by DownloadProductUpdates.
    ''' </summary>
    Private ReadOnly _config As QuameTraConfig = QuameTraConfig.LoadOrDefault()
    ''' <summary>
    ''' Bit flags from the command line or from the buttons. Starts at zero (no flags) and is
    ''' combined with `Or` in MainUpdater_Load. DoThings, MainUpdater_Shown and
    ''' RelaunchWithPrivileges test single bits with `And`.
    ''' </summary>
    Private _optQuameTra As RestartCheckUpdatesEnum = Nothing
    ''' <summary>
    ''' Product object to its grid row. Together with _dicRow2Obj it must hold the same pairs, so
    ''' both are cleared and filled together in MyInitialize. Most bulk loops iterate this one, in
    ''' row insertion order.
    ''' </summary>
    Private ReadOnly _dicObj2Row As New Dictionary(Of IActualizarLibLorvivex, DataGridViewRow)
    Private ReadOnly _dicRow2Obj As New Dictionary(Of DataGridViewRow, IActualizarLibLorvivex)

    Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.MyInitialize()

    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the product display list and rebuilds both lookup dictionaries.
    ''' Callers that replace Main.MainObject.UpdatesInfo must call this afterwards, because the
    ''' visibility and version cells are derived from it. Any failure is logged and rethrown, so a
    ''' half-built grid is never silently kept.
    ''' </summary>
    Private Sub MyInitialize()
        SimpleLog.Log("MyInitialize")
        Main.MainObject.Productos.UpdateListaMostrar()
        GridProductos.Rows.Clear()
        _dicObj2Row.Clear()
        _dicRow2Obj.Clear()

        Try
            ' One row per displayed product. The name goes in the first cell and the two version
            ' cells start empty. Dictionary.Add throws on a product that appears twice in
            ' ListaMostrar, and the catch below logs and rethrows that.
            For Each item In Main.MainObject.Productos.ListaMostrar
                Dim row As New DataGridViewRow
                row.CreateCells(GridProductos, item.ProductFriendlyName, "", "", Nothing)
                row.Height = 30
                GridProductos.Rows.Add(row)
                _dicObj2Row.Add(item, row)
                _dicRow2Obj.Add(row, item)
            Next
            ' Rows stay in the grid but are hidden when the product has no entry in the remote
            ' list for its ProductID and Branch. UpdateListState later still visits them and
            ' writes the "not in list" text.
            For Each kvp In _dicObj2Row
                ' Buscamos el producto en la lista de UpdatesInfo por Product Id y rama
                Dim updInfo = Main.MainObject.UpdatesInfo.FindProduct(kvp.Key.ProductID, kvp.Key.Branch)
                If updInfo Is Nothing Then
                    kvp.Value.Visible = False
                Else
                    kvp.Value.Visible = True
                End If
            Next
            ' Filled in a separate pass, after all rows exist, from the product's own
            ' installed-version query rather than from the remote list.
            For Each kvp In _dicObj2Row
                kvp.Value.Cells(InstalledVersionColumn.Name).Value = kvp.Key.GetVersionInstalada
            Next
        Catch ex As Exception
            ' The message is logged first, then the full text with the stack trace; Throw keeps
            ' the original stack for the caller.
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles clicks on the four button columns, which are only visible in advanced mode. The UI
    ''' is disabled before the Try, and every Exit Sub inside the Try still runs the Finally, so the
    ''' controls are re-enabled on each path, including errors, which are shown and logged rather
    ''' than rethrown.
    ''' </summary>
    Private Sub GridProductos_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridProductos.CellContentClick
        ActualizarIU(False)
        Try
            Dim msg As String = String.Empty
            Dim act As String = String.Empty
            ' Clicks on the header row report a negative index; the Finally still re-enables the
            ' UI.
            If e.RowIndex < 0 Then
                Exit Sub
            End If
            Dim selObj As IActualizarLibLorvivex = Nothing
            Dim row = GridProductos.Rows(e.RowIndex)
            If Not _dicRow2Obj.ContainsKey(row) Then
                selObj = Nothing
            Else
                selObj = _dicRow2Obj(row)
            End If

            If row Is Nothing Then
                Exit Sub
            End If
            'Miramos que hay que hacer
            Dim strAccion As String = String.Empty
            ' Columns are matched by their current Index, so reordering the designer columns does
            ' not change which action runs. Clicks on the name or version columns fall to Case
            ' Else and do nothing.
            Select Case e.ColumnIndex
                Case BtnComprobarColumn.Index
                    ' Check only. On failure the message is shown in a dialog, and the grid is
                    ' left unchanged. On success the installed version is refreshed, and the
                    ' available cell shows "Actualizado" when both versions match.
                    Dim updInfo = Main.MainObject.UpdatesInfo.FindProduct(selObj.ProductID, selObj.Branch)
                    If Not selObj.ComprobarActualizaciones(updInfo, msg) Then
                        MsgBox(msg, MsgBoxStyle.Critical)
                        Exit Sub
                    End If
                    row.Cells(InstalledVersionColumn.Name).Value = selObj.VersionLocal
                    ' Example: installed "2.1" and available "2.1" give "Actualizado"; installed
                    ' "2.0" and available "2.1" show "2.1".
                    If selObj.VersionLocal = selObj.VersionDisponible Then
                        row.Cells(AvailableVersionColumn.Name).Value = "Actualizado"
                    Else
                        row.Cells(AvailableVersionColumn.Name).Value = selObj.VersionDisponible
                    End If
                ' Check, then download. Unlike the check button, a failed check is written into
                ' the available-version cell instead of a dialog, and the download is skipped.
                Case BtnDescargarColumn.Index
                    Dim updInfo = Main.MainObject.UpdatesInfo.FindProduct(selObj.ProductID, selObj.Branch)
                    If Not selObj.ComprobarActualizaciones(updInfo, msg) Then
                        row.Cells(AvailableVersionColumn.Name).Value = msg
                    Else
                        row.Cells(InstalledVersionColumn.Name).Value = selObj.VersionLocal
                        If selObj.VersionLocal = selObj.VersionDisponible Then
                            row.Cells(AvailableVersionColumn.Name).Value = "Actualizado"
                        Else
                            row.Cells(AvailableVersionColumn.Name).Value = selObj.VersionDisponible
                        End If
                        ' Descargado leaves the version text just written. Error shows the error
                        ' message, and EnCursoEnOtroEquipo shows the third out-parameter (act)
                        ' instead.
                        Select Case selObj.DescargarActualizaciones(updInfo, msg, act)
                            Case ResultDescargarEnum.Descargado
                            Case ResultDescargarEnum.Error
                                row.Cells(AvailableVersionColumn.Name).Value = msg
                            Case ResultDescargarEnum.EnCursoEnOtroEquipo
                                row.Cells(AvailableVersionColumn.Name).Value = act
                        End Select
                    End If
                    strAccion = "Descargar"
                ' The updater product is handled differently from every other product: installing
                ' it ends this program via Salir and then Close. Other products are installed with
                ' NoRestart and the form stays open.
                Case BtnActualizarColumn.Index
                    strAccion = "Actualizar"
                    'Miramos si el producto que se trata de actualizar es éste programa
                    If selObj Is Main.MainObject.Productos.Updater Then
                        'Es éste programa --> salir tras actualizar
                        If Not selObj.Actualizar(RestartCheckUpdatesEnum.Salir, False, msg) Then
                            row.Cells(AvailableVersionColumn.Name).Value = msg
                            Exit Sub
                        End If
                        'Salimos del programa
                        Me.Close()
                    Else
                        Dim updInfo = Main.MainObject.UpdatesInfo.FindProduct(selObj.ProductID, selObj.Branch)
                        ' Downloads first only when the update file is not already at
                        ' PathActualizacion, so a file left by the download button or by an
                        ' earlier run is installed as is.
                        If Not System.IO.File.Exists(selObj.PathActualizacion) Then
                            If Not selObj.ComprobarActualizaciones(updInfo, msg) Then
                                row.Cells(AvailableVersionColumn.Name).Value = msg
                                Exit Sub
                            End If
                            Select Case selObj.DescargarActualizaciones(updInfo, msg, act)
                                Case ResultDescargarEnum.Descargado
                                Case ResultDescargarEnum.Error
                                    row.Cells(AvailableVersionColumn.Name).Value = msg
                                    Exit Sub
                                Case ResultDescargarEnum.EnCursoEnOtroEquipo
                                    row.Cells(AvailableVersionColumn.Name).Value = act
                                    Exit Sub
                            End Select
                        End If
                        ' Install step; any failure message replaces the available-version text
                        ' and stops here.
                        If Not selObj.Actualizar(RestartCheckUpdatesEnum.NoRestart, False, msg) Then
                            row.Cells(AvailableVersionColumn.Name).Value = msg
                            Exit Sub
                        End If
                        ' Re-check after installing, so VersionLocal reflects the newly installed
                        ' version before the cell is updated below.
                        If Not selObj.ComprobarActualizaciones(updInfo, msg) Then
                            row.Cells(AvailableVersionColumn.Name).Value = msg
                            Exit Sub
                        End If
                        If selObj.VersionLocal = selObj.VersionDisponible Then
                            row.Cells(AvailableVersionColumn.Name).Value = "Actualizado"
                        Else
                            row.Cells(AvailableVersionColumn.Name).Value = selObj.VersionDisponible
                        End If
                    End If
                ' Starts the separate registration tool if it exists in the product's install
                ' folder; nothing happens otherwise. The same existence check decides in
                ' GridProductos_CellPainting whether the hammer icon is drawn.
                Case BtnRegistrarEnsambladosColumn.Index
                    Dim pathEnsambladores As String = IO.Path.Combine(selObj.GetPathInstalacion, "GestionEnsamblados.exe")
                    If System.IO.File.Exists(pathEnsambladores) Then
                        Dim pInstaladorEnsambladores As New Process
                        pInstaladorEnsambladores.StartInfo.FileName = pathEnsambladores
                        pInstaladorEnsambladores.Start()
                    End If
                Case Else
                    Exit Select
            End Select
        Catch ex As Exception
            MsgBox(ex.Message)
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
        Finally
            ActualizarIU(True)
        End Try
    End Sub

    ''' <summary>
    ''' Draws a centred icon over each button cell instead of the default button face. Cells with no
    ''' icon (other columns, or the register column when the tool is absent) keep default painting
    ''' because Handled stays False.
    ''' </summary>
    Private Sub GridProductos_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles GridProductos.CellPainting
        Try
            Dim picture As Bitmap = Nothing
            ' Header cells (RowIndex -1) are left to default painting.
            If e.RowIndex >= 0 Then
                Dim row = GridProductos.Rows(e.RowIndex)
                Dim selObj As IActualizarLibLorvivex = Nothing
                If Not _dicRow2Obj.ContainsKey(row) Then
                    selObj = Nothing
                Else
                    selObj = _dicRow2Obj(row)
                End If
                Dim cell = row.Cells(e.ColumnIndex)
                Select Case e.ColumnIndex
                    Case BtnComprobarColumn.Index
                        picture = My.Resources.Resources.globe_search_icon_24x24
                    Case BtnDescargarColumn.Index
                        picture = My.Resources.Resources.download_icon_small_24x24
                    Case BtnActualizarColumn.Index
                        picture = My.Resources.Resources.install_icon_24x24
                    Case BtnRegistrarEnsambladosColumn.Index
                        ' This file check runs on every repaint of the cell, not just once per
                        ' row.
                        Dim pathEnsambladores As String = IO.Path.Combine(selObj.GetPathInstalacion, "GestionEnsamblados.exe")
                        If System.IO.File.Exists(pathEnsambladores) Then
                            picture = My.Resources.Resources.hammer_24x24
                        End If
                    Case Else
                        picture = Nothing
                End Select
                'Comprobamos si hay que dibujar algo
                If picture IsNot Nothing Then
                    ' Paints the normal background and borders first, so the icon is drawn on top
                    ' of them.
                    e.Paint(e.CellBounds, DataGridViewPaintParts.All)
                    If GridProductos.Enabled Then
                        ' Centres the icon in the cell. Example: cell X=200, width 100, icon 24
                        ' gives X = 200 + (100-24)/2 = 238; the same applies vertically.
                        Dim posicion = New Rectangle(CInt(e.CellBounds.X + (e.CellBounds.Width - picture.Width) / 2), _
                                                     CInt(e.CellBounds.Y + (e.CellBounds.Height - picture.Height) / 2), _
                                                     picture.Width, picture.Height)
                        Dim selection = New Rectangle(0, 0, picture.Width, picture.Height)
                        e.Graphics.DrawImage(picture, posicion, selection, GraphicsUnit.Pixel)
                    Else
                        ' While the grid is disabled during an operation, only a gray outline is
                        ' drawn instead of the icon, so the buttons look inactive.
                        Dim r As New Rectangle(e.CellBounds.X, e.CellBounds.Y, e.CellBounds.Width, e.CellBounds.Height)
                        e.Graphics.DrawRectangle(Pens.Gray, r)
                    End If
                    ' Stops the grid painting its own content over the icon or outline.
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
        End Try
    End Sub

    Private Sub CmdCerrar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdCerrar.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enables or disables every button and the grid together. Callers pair a False call with a
    ''' later True call around long synchronous work.
    ''' </summary>
    Public Sub ActualizarIU(ByVal habilitar As Boolean)
        CmdAuto.Enabled = habilitar
        CmdComprobarTodo.Enabled = habilitar
        CmdDescargarTodo.Enabled = habilitar
        CmdLimpiarEstado.Enabled = habilitar
        CmdCerrar.Enabled = habilitar
        GridProductos.Enabled = habilitar
        ' Forces an immediate repaint so the disabled state (and the gray outlines from
        ' CellPainting) show before the blocking work starts.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reloads the remote list, then runs DoThings with only the NoRestart option, which clears any
    ''' command-line flags. With the Auto bit off, DoThings skips the install step and just
    ''' recolours the grid through UpdateListState.
    ''' </summary>
    Private Sub CmdComprobarTodo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdComprobarTodo.Click
        Try
            ActualizarIU(False)
            'Descargamos nuevo listado de productos
            UpdatesInfo.DownloadXml()
            'Actualizamos la lista de productos disponibles
            Main.MainObject.UpdatesInfo = New UpdatesInfo
            ' Set before DoThings, which reads the field. The values from MainUpdater_Load are
            ' overwritten here.
            _optQuameTra = RestartCheckUpdatesEnum.NoRestart
            'Actualizamos la información en el grid
            MyInitialize()
            ' MyInitialize must run first because DoThings and UpdateListState iterate the
            ' dictionaries it rebuilds.
            DoThings()
        Catch ex As Exception
            SimpleLog.Log(ex.ToString)
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            ActualizarIU(True)
        End Try
    End Sub

    ''' <summary>
    ''' Checks and downloads every product in grid order but installs nothing. Each row's outcome is
    ''' written into its available-version cell, and a failure on one product does not stop the
    ''' others.
    ''' </summary>
    Private Sub CmdDescargarTodo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdDescargarTodo.Click
        ActualizarIU(False)
        Try
            Dim msg As String = String.Empty
            Dim act As String = String.Empty
            For Each kvp In _dicObj2Row
                'Sólo comprobamos el producto si dispoamos de él
                Dim updInfo = Main.MainObject.UpdatesInfo.FindProduct(kvp.Key.ProductID, kvp.Key.Branch)
                ' Products missing from the remote list and failed checks are marked and skipped
                ' with Continue For.
                If updInfo Is Nothing Then
                    kvp.Value.Cells(AvailableVersionColumn.Name).Value = "El producto no está en la lista"
                    Continue For
                ElseIf Not kvp.Key.ComprobarActualizaciones(updInfo, msg) Then
                    kvp.Value.Cells(AvailableVersionColumn.Name).Value = msg
                    Continue For
                End If
                ' Each outcome overwrites the cell: "Descargado", the act text for
                ' EnCursoEnOtroEquipo, or the error message.
                Select Case kvp.Key.DescargarActualizaciones(updInfo, msg, act)
                    Case ResultDescargarEnum.Descargado
                        kvp.Value.Cells(AvailableVersionColumn.Name).Value = "Descargado"
                    Case ResultDescargarEnum.EnCursoEnOtroEquipo
                        kvp.Value.Cells(AvailableVersionColumn.Name).Value = act
                    Case ResultDescargarEnum.Error
                        kvp.Value.Cells(AvailableVersionColumn.Name).Value = msg
                End Select
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
        Finally
            ActualizarIU(True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the user-facing text for a product whose earlier update was flagged as started but
    ''' never finished. It names the product id and its available version, and is used by
    ''' LaunchProductInstaller and DescargarInstalarProductos.
    ''' </summary>
    Private Shared Function GetMensajeErrorActualizacionPreviaFallida(ByVal item As IActualizarLibLorvivex) As String
        Dim msg As String
        msg = "Se ha detectado que una actualización previa de " & item.ProductID & " " & item.VersionDisponible & " falló." _
              & vbCrLf & vbCrLf _
              & "Inicie la actualización manualmente o borre el estado de actualizaciones previas." _
              & vbCrLf & vbCrLf _
              & "Si el problema persiste contecte con Lorvivex S.L."
        Return msg
    End Function

    ''' <summary>
    ''' Parses the command line into the options flags, starts in normal mode, and decides whether
    ''' to run hidden. Only the exact value Auto (with no ShowWindow bit) hides the form and runs
    ''' DoThings here. With -show as well, the form is shown and MainUpdater_Shown starts DoThings
    ''' instead.
    ''' </summary>
    Private Sub MainUpdater_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        SimpleLog.Log("MainUpdater_Load")
        ' Command() returns the arguments only, without the executable path.
        Dim strParam As String = Command()
        ' Splits on single spaces, so repeated spaces yield empty entries that match no case and
        ' are ignored. Unknown arguments are ignored as well.
        Dim arrParam() As String = strParam.Split(Space(1))
        For Each val As String In arrParam
            Select Case val.Trim.ToLower
                Case "-show"
                    _optQuameTra = _optQuameTra Or RestartCheckUpdatesEnum.ShowWindow
                Case "-auto"
                    _optQuameTra = _optQuameTra Or RestartCheckUpdatesEnum.Auto
            End Select
        Next
        rbModoNormal.Checked = True
        ShowHideIndividualButtons(Me, Nothing)
        ' Example: "-auto" alone gives exactly Auto and runs hidden; "-auto -show" gives Auto Or
        ' ShowWindow, which fails this equality and shows the form.
        If _optQuameTra = RestartCheckUpdatesEnum.Auto Then
            Me.Hide()
            Me.DoThings()
        Else
            Me.Show()
        End If
    End Sub

    ''' <summary>
    ''' Shows the four per-row button columns only in advanced mode. It is also called directly from
    ''' Load with a Nothing argument, to apply normal mode at start-up.
    ''' </summary>
    Private Sub ShowHideIndividualButtons(sender As Object, e As EventArgs) Handles rbModoNormal.Click, rbModoAvanzado.Click
        GridProductos.Columns(BtnComprobarColumn.Index).Visible = (rbModoAvanzado.Checked)
        GridProductos.Columns(BtnDescargarColumn.Index).Visible = (rbModoAvanzado.Checked)
        GridProductos.Columns(BtnActualizarColumn.Index).Visible = (rbModoAvanzado.Checked)
        GridProductos.Columns(BtnRegistrarEnsambladosColumn.Index).Visible = (rbModoAvanzado.Checked)
    End Sub

    ''' <summary>
    ''' Runs up to three passes. When the Auto bit is set, each pass runs ActualizarTodoAuto and
    ''' reacts to its result. Every pass that is not cut short then calls UpdateListState. When
    ''' nothing installable remains, the method stops, and closes the form only when the options are
    ''' exactly Auto. Errors show the form and a dialog, clear the options to NoRestart and leave
    ''' the loop.
    ''' </summary>
    Private Sub DoThings()
        Dim rnd As New Random
        Try
            ' Only logs which options are active; behaviour is decided by the bit tests in the
            ' loop below.
            If _optQuameTra = RestartCheckUpdatesEnum.NoRestart Then
                SimpleLog.Log(vbTab & RestartCheckUpdatesEnum.NoRestart.ToString)
            Else
                If (_optQuameTra And RestartCheckUpdatesEnum.Auto) = RestartCheckUpdatesEnum.Auto Then
                    SimpleLog.Log(vbTab & RestartCheckUpdatesEnum.Auto.ToString)
                End If
                If (_optQuameTra And RestartCheckUpdatesEnum.ShowWindow) = RestartCheckUpdatesEnum.ShowWindow Then
                    SimpleLog.Log(vbTab & RestartCheckUpdatesEnum.ShowWindow.ToString)
                End If
            End If
            ' Lets pending window messages (painting, the Hide or Show from Load) be processed
            ' before the blocking work starts.
            Application.DoEvents()
            ' Three passes allow installs that only become possible after earlier ones, since
            ' UpdateListState returns True while any installable update remains.
            For i As Integer = 1 To 3
                If (_optQuameTra And RestartCheckUpdatesEnum.Auto) = RestartCheckUpdatesEnum.Auto Then
                    Dim sw As New Stopwatch()
                    sw.Start()
                    ' Times the call so a "No" result after more than two minutes can be treated
                    ' as an unattended prompt rather than a real refusal.
                    Dim ret = ActualizarTodoAuto(_optQuameTra)
                    Select Case ret.ErrorCode
                        Case CheckDownloadinstallResultEnum.NoError
                            ' MustQuit is set when the updater itself is being replaced or the
                            ' program relaunched elevated, so this instance must end here.
                            If ret.MustQuit Then
                                SimpleLog.Log("ActualizarTodoAuto = True and MustQuit = True => Cerrando formulario")
                                Me.Close()
                                Exit Sub
                            Else
                                'Actualizamos la información en el grid
                                MyInitialize()
                            End If
                        ' Any error makes the hidden form visible before the dialog, so the
                        ' message is not shown from an invisible window.
                        Case CheckDownloadinstallResultEnum.ErrorComprobandoActualizaciones, _
                            CheckDownloadinstallResultEnum.ErrorDescargandoActualizaciones, _
                            CheckDownloadinstallResultEnum.ErrorInstalandoActualizaciones, _
                            CheckDownloadinstallResultEnum.ErrorUnexpected
                            If Not Me.Visible Then
                                Me.Visible = True
                            End If
                            Application.DoEvents()
                            Dim MensajeError As String = String.Empty
                            If ret.ErrorCode = CheckDownloadinstallResultEnum.ErrorComprobandoActualizaciones Then
                                MensajeError = "Se ha producido un error comprobando actualizaciones: " & ret.ErrorMessage
                            ElseIf ret.ErrorCode = CheckDownloadinstallResultEnum.ErrorDescargandoActualizaciones Then
                                MensajeError = "Se ha producido un error descargando actualizaciones: " & ret.ErrorMessage
                            ElseIf ret.ErrorCode = CheckDownloadinstallResultEnum.ErrorInstalandoActualizaciones Then
                                MensajeError = "Se ha producido un error instalando actualizaciones: " & ret.ErrorMessage
                            Else
                                MensajeError = "Se ha producido un error inesperado: " & ret.ErrorMessage
                            End If
                            MsgBox(MensajeError, MsgBoxStyle.Critical)
                            ' Clearing the options means the Auto-bit test fails on any later
                            ' pass, and the exact-Auto close in the repeat check no longer
                            ' applies.
                            _optQuameTra = RestartCheckUpdatesEnum.NoRestart
                            Exit For
                        ' Reached when the elevation prompt is declined or times out, which
                        ' ActualizarTodoAuto maps to UserResultNo. Continue For skips
                        ' UpdateListState for this pass.
                        Case CheckDownloadinstallResultEnum.UserResultNo
                            Dim mensaje As String = "Ha seleccionado ‘NO’ cuando el sistema de actualizaciones de Lorvivex " _
                                                    & "ha solicitado autorización para instalar actualizaciones" & vbCrLf & vbCrLf _
                                                    & "Le recordamos que es importante mantener las aplicaciones de Lorvivex " _
                                                    & "actualizadas para asegurar su correcto funcionamiento, así como para " _
                                                    & "incorporar las últimas novedades." & vbCrLf & vbCrLf _
                                                    & "Por ello, le sugerimos encarecidamente que responda " _
                                                    & "‘SI’ cuando el sistema de actualizaciones de Lorvivex " _
                                                    & "solicite autorización para instalar nuevas versiones de los " _
                                                    & "programas." & vbCrLf & vbCrLf _
                                                    & "¿Desea instalar las nuevas versiones de los programas de Lorvivex?"

                            SimpleLog.Log("El usuario ha cancelado la instalación o se ha superado el tiempo máximo. Tiempo transcurrido: " & sw.Elapsed.ToString)
                            ' Example: a "No" after 3 minutes on pass 1 or 2 retries silently; on
                            ' pass 3 the form closes. A "No" within 2 minutes asks the user again:
                            ' Yes retries on the next pass, No closes the form.
                            If sw.Elapsed.TotalMinutes > 2 Then
                                If i >= 3 Then
                                    SimpleLog.Log("Se han realizado " & i & " intentos y el usuario no parece estar activo. Cerrando")
                                    Me.Close()
                                    Exit Sub
                                End If
                                Continue For
                            ElseIf MsgBox(mensaje, MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                SimpleLog.Log(mensaje)
                                SimpleLog.Log("El usuario ha respondido SI. Se continúa")
                                Continue For
                            Else
                                SimpleLog.Log(mensaje)
                                SimpleLog.Log("El usuario ha respondido NO. Cerrando")
                                Me.Close()
                                Exit Sub
                            End If
                    End Select
                End If

                ' True while some product still has an installable update, in which case the loop
                ' runs another pass. On the third pass the loop ends anyway.
                Dim repetir As Boolean = UpdateListState()
                If Not repetir Then
                    ' An exact comparison: options that include ShowWindow, or Salir as set by
                    ' CmdAuto_Click, leave the form open when the work is done.
                    If _optQuameTra = RestartCheckUpdatesEnum.Auto Then
                        SimpleLog.Log("ActualizarTodoAuto = True and opc línea comandos = RestartCheckUpdatesEnum.Auto => Cerrando formulario")
                        Me.Close()
                        Exit Sub
                    Else
                        'Si no hay actualizaciones todo ha terminado
                        Exit Sub
                    End If
                End If
            Next
        Catch ex As Exception
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
            If Not Me.Visible Then
                Me.Visible = True
            End If
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the version cells and colours for every grid row, and returns True when at least
    ''' one product has an update that is not download-only and that CanInstallNow allows. Red marks
    ''' products missing from the remote list or failing the check, yellow marks pending updates,
    ''' and light green marks up-to-date products.
    ''' </summary>
    Private Function UpdateListState() As Boolean
        If _dicObj2Row Is Nothing Then
            Return False
        End If
        Dim NecesitaReinicio As Boolean = False
        ' Calls ComprobarActualizaciones for every product, so this does a full check, not just a
        ' repaint.
        For Each kvp In _dicObj2Row
            'Sólo comprobamos el producto si dispoamos de él
            Dim updInfo = Main.MainObject.UpdatesInfo.FindProduct(kvp.Key.ProductID, kvp.Key.Branch)
            Dim msg As String = String.Empty
            If updInfo Is Nothing Then
                kvp.Value.Cells(InstalledVersionColumn.Name).Value = "El producto no está en la lista"
                kvp.Value.Cells(AvailableVersionColumn.Name).Value = ""
                kvp.Value.Cells(AvailableVersionColumn.Name).Style.BackColor = Color.Red
                Continue For
            ElseIf Not kvp.Key.ComprobarActualizaciones(updInfo, msg) Then
                kvp.Value.Cells(InstalledVersionColumn.Name).Value = msg
                kvp.Value.Cells(AvailableVersionColumn.Name).Value = ""
                kvp.Value.Cells(AvailableVersionColumn.Name).Style.BackColor = Color.Red
                Continue For
            Else
                kvp.Value.Cells(InstalledVersionColumn.Name).Value = kvp.Key.VersionLocal
            End If
            ' VB's `And` does not short-circuit, so CanInstallNow is still called for
            ' download-only products, although only products that are not download-only can set
            ' the result. A yellow cell alone therefore does not make DoThings repeat.
            If kvp.Key.HayActualizaciones Then
                'Si alguna actualización debe aplicarse y es auto entonces hay que repetir el ciclo
                If (Not kvp.Key.SoloDescargar) And kvp.Key.CanInstallNow(msg) Then NecesitaReinicio = True
                kvp.Value.Cells(AvailableVersionColumn.Name).Value = kvp.Key.VersionDisponible
                kvp.Value.Cells(AvailableVersionColumn.Name).Style.BackColor = Color.Yellow
            Else
                kvp.Value.Cells(AvailableVersionColumn.Name).Value = "Actualizado"
                kvp.Value.Cells(AvailableVersionColumn.Name).Style.BackColor = Color.LightGreen
            End If
        Next
        Return NecesitaReinicio
    End Function

    ''' <summary>
    ''' Orchestrates one automatic pass. It builds the list of products to process, splits it into
    ''' required and optional, then runs the updater, then the required products under one named
    ''' mutex, then the optional products under another. It returns at the first error or MustQuit,
    ''' and returns NoError with MustQuit False only when every step completes.
    ''' </summary>
    Private Function ActualizarTodoAuto(ByVal optQuameTra As RestartCheckUpdatesEnum) As CheckDownloadInstallResult
        Dim ret As New CheckDownloadInstallResult
        SimpleLog.Log("Construyendo listas de productos requeridos y opcionales")
        Dim listaRequeridos As New List(Of IActualizarLibLorvivex)
        Dim listaOpcionales As New List(Of IActualizarLibLorvivex)
        Dim listaProcesar As New List(Of IActualizarLibLorvivex)
        ' The updater is excluded here because DescargarInstalarQuameTra handles it first. Products
        ' missing from the remote list are skipped.
        For Each product In _dicObj2Row.Keys
            'El propio actualizador se trata aparte
            If product IsNot Main.MainObject.Productos.Updater Then
                ' Only products present in the remote list for their ProductID and Branch are
                ' processed.
                If Main.MainObject.UpdatesInfo.FindProduct(product.ProductID, product.Branch) Is Nothing Then
                    Continue For
                End If
                SimpleLog.Log("Verificando si " & product.ProductID & " está instalado y si debe instalarse")
                ' Installed products are always processed. Uninstalled ones are processed only
                ' when configured to be installed in that case.
                If product.EstaInstalado Then
                    SimpleLog.Log(product.ProductID & " SÍ está instalado")
                    listaProcesar.Add(product)
                ElseIf product.AccionSiNoInstalado = AccionSiNoInstaladoEnum.Instalar Then
                    SimpleLog.Log(product.ProductID & " NO está instalado. La acción es instalarlo")
                    listaProcesar.Add(product)
                Else
                    SimpleLog.Log(product.ProductID & " NO está instalado y no está configurado para instalarlo")
                End If
            End If
        Next
        ' Kept in grid order within each list; Requerido alone decides the group.
        For Each product In listaProcesar
            If product.Requerido Then
                SimpleLog.Log("Añadiendo " & product.ProductID & " a la lista de requeridos")
                listaRequeridos.Add(product)
            Else
                SimpleLog.Log("Añadiendo " & product.ProductID & " a la lista de opcionales")
                listaOpcionales.Add(product)
            End If
        Next
        SimpleLog.Log("Listas de productos requeridos y opcionales construidas")
        ' Exceptions in the updater or required steps are caught here and turned into a result
        ' code, so DoThings receives a value instead of an exception.
        Try
            SimpleLog.Log("Creando mutex lorvivex.updater.required")
            Dim mutexCreado As Boolean = False
            ' Requests initial ownership. If another process already created the mutex, ownership
            ' is not granted, so WaitOne blocks until that process releases it. This serialises
            ' the updater and required-product installs across instances.
            Using mutexRequeridos As New Mutex(True, "lorvivex.updater.required", mutexCreado)
                If Not mutexCreado Then
                    SimpleLog.Log("El mutex lorvivex.updater.required ya está creado. Esperando")
                    mutexRequeridos.WaitOne()
                End If
                SimpleLog.Log("mutex lorvivex.updater.requiredobtenido")
                ' The updater goes first: if it has been replaced or the program relaunched
                ' elevated, MustQuit stops everything else in this instance.
                ret = DescargarInstalarQuameTra(optQuameTra)
                If ret.ErrorCode <> CheckDownloadinstallResultEnum.NoError Then
                    mutexRequeridos.ReleaseMutex()
                    Return ret
                End If
                If ret.MustQuit Then
                    SimpleLog.Log("MustQuit = " & ret.MustQuit.ToString)
                    mutexRequeridos.ReleaseMutex()
                    Return ret
                End If
                SimpleLog.Log("Procesando productos requeridos")
                ' Each early return releases the mutex first, before Using disposes it, so a
                ' waiting instance can proceed.
                ret = DescargarInstalarProductos(listaRequeridos)
                If ret.ErrorCode <> CheckDownloadinstallResultEnum.NoError Then
                    mutexRequeridos.ReleaseMutex()
                    Return ret
                End If
                If ret.MustQuit Then
                    SimpleLog.Log("MustQuit = " & ret.MustQuit.ToString)
                    mutexRequeridos.ReleaseMutex()
                    Return ret
                End If
                mutexRequeridos.ReleaseMutex()
                SimpleLog.Log("Mutex lorvivex.updater.required Liberado")
            End Using
        Catch ex As Exception
            ' When the user declines the elevation prompt started by RelaunchWithPrivileges,
            ' Process.Start throws a Win32Exception, which the test below turns into UserResultNo
            ' so DoThings can ask again. Any other exception becomes ErrorUnexpected.
            SimpleLog.Log("Catch productos requeridos")
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
            SimpleLog.Log("Devolviendo False")
            'El usuario ha cancelado la elevación de privilegios
            If ex.GetType Is GetType(System.ComponentModel.Win32Exception) AndAlso CType(ex, System.ComponentModel.Win32Exception).NativeErrorCode = 1223 Then
                ret.ErrorCode = CheckDownloadinstallResultEnum.UserResultNo
            Else
                ret.ErrorCode = CheckDownloadinstallResultEnum.ErrorUnexpected
            End If
            ret.ErrorMessage = ex.Message
            Return ret
        End Try
        ' Optional products use a separate mutex, so a process installing optional products does
        ' not hold up required installs in other instances. Exceptions here always map to
        ' ErrorUnexpected.
        Try
            SimpleLog.Log("Adquiriendo mutex lorvivex.updater.optional")
            Dim mutexOpcionalCreado As Boolean = False
            ' Same pattern as the required mutex: if ownership is not granted on creation, WaitOne
            ' waits for it.
            Using mutexOpcionales As New Mutex(True, "lorvivex.updater.optional", mutexOpcionalCreado)
                If Not mutexOpcionalCreado Then
                    SimpleLog.Log("El mutex lorvivex.updater.optional ya está creado. Esperando")
                    mutexOpcionales.WaitOne()
                End If
                SimpleLog.Log("Mutex lorvivex.updater.optional obtenido")
                SimpleLog.Log("Procesando productos opcionales")
                ' Reuses ret, so an error or MustQuit from the optional group is what reaches
                ' DoThings.
                ret = DescargarInstalarProductos(listaOpcionales)
                If ret.ErrorCode <> CheckDownloadinstallResultEnum.NoError Then
                    mutexOpcionales.ReleaseMutex()
                    Return ret
                End If
                If ret.MustQuit Then
                    SimpleLog.Log("MustQuit = " & ret.MustQuit.ToString)
                    mutexOpcionales.ReleaseMutex()
                    Return ret
                End If
                mutexOpcionales.ReleaseMutex()
                SimpleLog.Log("Mutex lorvivex.updater.optional liberado")
            End Using
        Catch ex As Exception
            SimpleLog.Log("Catch productos opcionales")
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
            SimpleLog.Log("Devolviendo False")
            ret.ErrorCode = CheckDownloadinstallResultEnum.ErrorUnexpected
            ret.ErrorMessage = ex.Message
            Return ret
        End Try
        ' Reached only when both groups ran without error and neither asked to quit. MustQuit
        ' keeps whatever the optional step set, which is False on this path.
        SimpleLog.Log("Devolviendo True")
        ret.ErrorCode = CheckDownloadinstallResultEnum.NoError
        Return ret
    End Function

    ''' <summary>
    ''' Descarga las actualizaciones de un producto tipo IActualizarLibLorvivex
    ''' (incluido el Actualizador Lorvivex de 2ª generación)
    ''' </summary>
    ''' <param name="updInfo">Descriptor del actualizador: la clase UpdateInfo contiene la información 
    ''' necesaria sobre el producto, obtenida de la lista central de actualizaciones</param>
    ''' <remarks>Sólo debe lanzarse desde el primer nivel (no llamarse recurrentemente)</remarks>
    Private Function DownloadProductUpdates(ByVal product As IActualizarLibLorvivex, ByVal updInfo As UpdateInfo) As DownloadQuameTraResult
        'Descargmos el producto
        Dim updResult As New DownloadQuameTraResult
        ' nTry only numbers the log lines. numRetries counts failed attempts and is compared with
        ' MaxTries after each failure. Example: MaxTries = 2 gives four attempts and three waits,
        ' since the method returns when the fourth failure finds numRetries = 3 > 2.
        Dim nTry As Integer = 1
        Dim numRetries As Integer = 0
        Dim rnd As New Random
        ' The loop exits only on Descargado or through the Return once retries are exhausted. Any
        ' result outside the three cases handled below would repeat with no wait.
        Do
            SimpleLog.Log("Descargando actualizaciones " & nTry)
            updResult.DownloadResult = product.DescargarActualizaciones(updInfo, updResult.ErrorMessage, updResult.Message)
            Select Case updResult.DownloadResult
                ' EnCursoEnOtroEquipo waits and counts toward MaxTries like Error, and is returned
                ' as is once the limit is passed. The loop ends on Descargado or past that limit.
                Case ResultDescargarEnum.Error, ResultDescargarEnum.EnCursoEnOtroEquipo
                    ' Error and EnCursoEnOtroEquipo differ only in what is logged. Both wait,
                    ' count as retries, and are returned unchanged once the limit is passed.
                    If updResult.DownloadResult = ResultDescargarEnum.Error Then
                        SimpleLog.Log(updResult.ErrorMessage)
                        SimpleLog.Log(New StackTrace().ToString)
                    Else
                        SimpleLog.Log("ResultDescargarEnum.EnCursoEnOtroEquipo")
                    End If
                    ' Tested before waiting, so the last failure returns at once without a final
                    ' sleep.
                    If (numRetries > _config.Download.MaxTries) Then
                        Return updResult
                    End If
                    ' Random.Next excludes the upper bound, so the wait ranges from
                    ' MinMiliSecondsToWait up to one less than MaxMiliSecondsToWait. The random
                    ' spread keeps several machines from retrying in step.
                    Dim ms As Integer = rnd.Next(_config.Download.MinMiliSecondsToWait, _config.Download.MaxMiliSecondsToWait)
                    ' Under a debugger the wait is divided by 10000 with integer division, so
                    ' 30000 ms becomes 3 ms.
                    If Debugger.IsAttached Then
                        ms = ms \ 10000
                    End If
                    Dim fWhenNextTry As DateTime = Date.Now.AddMilliseconds(ms)
                    SimpleLog.Log("Esperando " & (ms / 1000) & " segundos. Se volverá a intentar a las " & fWhenNextTry)
                    numRetries += 1
                    System.Threading.Thread.Sleep(ms)
                Case ResultDescargarEnum.Descargado
                    updResult.DownloadResult = ResultDescargarEnum.Descargado
                    SimpleLog.Log("Descarga OK. Saliendo de bucle")
                    Exit Do
            End Select
            nTry += 1
        Loop
        Return updResult
    End Function

    ''' <summary>
    ''' Installs one product. If an earlier update to this version was flagged as started, the
    ''' install is refused and an error message is returned. Otherwise the result of Actualizar is
    ''' passed back through ErrorProcess and ErrorMessage.
    ''' </summary>
    Private Function LaunchProductInstaller(ByVal product As IActualizarLibLorvivex,
                                           ByVal updInfo As UpdateInfo,
                                           ByVal optQuameTra As RestartCheckUpdatesEnum) As LaunchUpdateQuameTraResult
        Dim ret As New LaunchUpdateQuameTraResult
        'Comprobamos si está en curso su propia actualización
        If product.ActualizacionIniciada(updInfo.Version) Then
            ' A started flag that is still set means an earlier install of this same version did
            ' not finish, so it is reported instead of being retried silently.
            ret.ErrorProcess = True
            ret.ErrorMessage = GetMensajeErrorActualizacionPreviaFallida(product)
            SimpleLog.Log(ret.ErrorMessage)
            SimpleLog.Log(New StackTrace().ToString)
            Return ret
        Else
            SimpleLog.Log("Actualizando")
            ' The second argument is whether the form is hidden, so hidden automatic runs and
            ' visible runs call Actualizar differently.
            If Not product.Actualizar(optQuameTra, Not Me.Visible, ret.ErrorMessage) Then
                ret.ErrorProcess = True
                Return ret
            Else
                ret.ErrorProcess = False
                Return ret
            End If
        End If
    End Function
    ''' <summary>
    ''' Handles the updater product itself. A failed check or download is an error. No update, an
    ''' install date in the future, or CanInstallNow returning False all give NoError without
    ''' quitting. Otherwise the updater is installed when already elevated, or the program
    ''' relaunches elevated; both of these set MustQuit.
    ''' </summary>
    Private Function DescargarInstalarQuameTra(ByVal optQuameTra As RestartCheckUpdatesEnum) As CheckDownloadInstallResult
        Dim checkResult As New CheckDownloadInstallResult
        'Comprobamos actualizaciones sobre el actualizador
        Dim updaterInfo = Main.MainObject.UpdatesInfo.FindProduct(Main.MainObject.Productos.Updater.ProductID, Main.MainObject.Productos.Updater.Branch)
        Dim msg As String = String.Empty
        ' Uses the updater's remote entry found by ProductID and Branch; the check's message
        ' becomes the error text on failure.
        Dim checkSucceeded As Boolean = Main.MainObject.Productos.Updater.ComprobarActualizaciones(updaterInfo, msg)
        If Not checkSucceeded Then
            'Error al comprobar actualizaciones
            checkResult.ErrorCode = CheckDownloadinstallResultEnum.ErrorComprobandoActualizaciones
            checkResult.ErrorMessage = msg
            Return checkResult
        End If
        'Si no hay actualizaciones no hay nada más que hacer
        If Not Main.MainObject.Productos.Updater.HayActualizaciones Then
            ' With nothing to install, the started flag for the listed version is cleared, so a
            ' stale flag cannot block a later update.
            SimpleLog.Log("No hay actualizaciones")
            'Borramos el estado
            Main.MainObject.Productos.Updater.ActualizacionIniciada(updaterInfo.Version) = False
            checkResult.ErrorCode = CheckDownloadinstallResultEnum.NoError
            Return checkResult
        End If
        'Si hay actualizaciones hay que descargarlas
        SimpleLog.Log("Actualizaciones encontradas")
        ' Uses the same retry loop as other products; any final result other than Descargado is an
        ' error.
        Dim updDownload As DownloadQuameTraResult = DownloadProductUpdates(Main.MainObject.Productos.Updater, updaterInfo)
        If updDownload.DownloadResult <> ResultDescargarEnum.Descargado Then
            checkResult.ErrorCode = CheckDownloadinstallResultEnum.ErrorDescargandoActualizaciones
            checkResult.ErrorMessage = updDownload.ErrorMessage
            Return checkResult
        End If
        'Si se ha descargado hay que ver si se puede instalar una vez descargada
        If updaterInfo.InstallOnDate.HasValue AndAlso Date.Today < updaterInfo.InstallOnDate Then
            ' The file stays downloaded, so a later run on or after InstallOnDate can install it
            ' without downloading it again.
            SimpleLog.Log("La actualización encontrada tiene fecha de instalación " & updaterInfo.InstallOnDate & ". Se ha descargado pero no se instalará")
            checkResult.ErrorCode = CheckDownloadinstallResultEnum.NoError
            checkResult.Message = "No se instalará hasta el " & updaterInfo.InstallOnDate.ToString
            Return checkResult
        End If
        Dim msgAInstall As String = String.Empty
        ' A refusal here is not an error. The reason is logged and returned in Message, and other
        ' products still run.
        If Not Main.MainObject.Productos.Updater.CanInstallNow(msgAInstall) Then
            checkResult.ErrorCode = CheckDownloadinstallResultEnum.NoError
            checkResult.Message = "El producto " & Main.MainObject.Productos.Updater.ProductID & " no se instalará: " & msgAInstall
            SimpleLog.Log(checkResult.Message)
            Return checkResult
        End If
        'Miramos si debe elevar
        Dim priv As New PrivilegesUtl
        ' Already elevated: installs directly with the caller's options. Not elevated: starts an
        ' elevated copy of the program that will redo the work.
        If priv.ElevatedPrivileges Then
            Dim ret = LaunchProductInstaller(Main.MainObject.Productos.Updater, updaterInfo, optQuameTra)
            If ret.ErrorProcess Then
                checkResult.ErrorCode = CheckDownloadinstallResultEnum.ErrorInstalandoActualizaciones
                checkResult.ErrorMessage = ret.ErrorMessage
                Return checkResult
            End If
        Else
            ' If the user declines, the exception from Process.Start propagates to
            ' ActualizarTodoAuto's catch.
            RelaunchWithPrivileges()
        End If
        'En ambos casos debe salir
        checkResult.ErrorCode = CheckDownloadinstallResultEnum.NoError
        checkResult.MustQuit = True
        Return checkResult
    End Function
    ''' <summary>
    ''' Processes one product group in three passes: check all, download all, then pick the
    ''' installable ones. It fails fast on the first check, download or stale-started-flag error.
    ''' Installation runs only when the process is elevated; otherwise it relaunches elevated and
    ''' asks the caller to quit.
    ''' </summary>
    Private Function DescargarInstalarProductos(ByVal listaProductos As List(Of IActualizarLibLorvivex)) As CheckDownloadInstallResult
        Dim ret As New CheckDownloadInstallResult
        Dim listaSiDescargados As New List(Of IActualizarLibLorvivex)
        ' Every product is checked before anything is downloaded, so one failed check aborts the
        ' whole group with nothing downloaded.
        For Each product In listaProductos
            Dim updInfo = Main.MainObject.UpdatesInfo.FindProduct(product.ProductID, product.Branch)
            SimpleLog.Log("Comprobando actualizaciones de " & product.ProductID)
            Dim msg1 As String = String.Empty
            If Not product.ComprobarActualizaciones(updInfo, msg1) Then
                ret.ErrorCode = CheckDownloadinstallResultEnum.ErrorComprobandoActualizaciones
                ret.ErrorMessage = msg1
                Return ret
            End If
            If Not product.HayActualizaciones Then
                SimpleLog.Log("No hay actualizaciones de " & product.ProductID & ". Reseteando estado de instalación")
                'Borramos el estado
                product.ActualizacionIniciada(updInfo.Version) = False
            Else
                SimpleLog.Log("Añadiendo " & product.ProductID & " a la lista de actualizaciones disponibles")
                listaSiDescargados.Add(product)
            End If
        Next
        ' An empty list, or no pending updates, returns NoError with MustQuit False.
        If (listaSiDescargados.Count = 0) Then
            ret.ErrorCode = CheckDownloadinstallResultEnum.NoError
            Return ret
        End If
        'Si hay actualizaciones hay que descargarlas
        For Each product In listaSiDescargados
            ' Downloads run one product at a time, each with its own retry budget. The first
            ' product that cannot be downloaded ends the group, and later products are not
            ' downloaded.
            Dim updInfo = Main.MainObject.UpdatesInfo.FindProduct(product.ProductID, product.Branch)
            Dim updDownload As DownloadQuameTraResult = DownloadProductUpdates(product, updInfo)
            If updDownload.DownloadResult <> ResultDescargarEnum.Descargado Then
                ret.ErrorCode = CheckDownloadinstallResultEnum.ErrorDescargandoActualizaciones
                ret.ErrorMessage = updDownload.ErrorMessage
                Return ret
            End If
        Next
        SimpleLog.Log("Actualizaciones descargadas")
        Dim listaParaInstalar As New List(Of IActualizarLibLorvivex)
        ' A product is skipped for installation when it is download-only, its install date is
        ' still ahead, or CanInstallNow refuses. Skipped products are logged, not reported as
        ' errors.
        For Each item In listaSiDescargados
            If item.HayActualizaciones Then
                Dim msg As String = String.Empty
                'Miramos si sólo debe descargarse
                Dim updInfo = Main.MainObject.UpdatesInfo.FindProduct(item.ProductID, item.Branch)
                ' Example: a product marked SoloDescargar with an update stays downloaded here and
                ' is not listed for installation.
                If item.SoloDescargar Then
                    SimpleLog.Log("El producto " & item.ProductID & " informa que sólo debe descargarse")
                ElseIf updInfo.InstallOnDate.HasValue AndAlso Date.Today < updInfo.InstallOnDate Then
                    SimpleLog.Log("La fecha de instalación del producto " & item.ProductID & " (" & updInfo.InstallOnDate.ToString & ") aún no ha llegado " & Now.ToString)
                ElseIf Not item.CanInstallNow(msg) Then
                    SimpleLog.Log("El producto " & item.ProductID & " indica que no se puede/debe lanzar la instalación/actualización: " & msg)
                Else
                    ' A started flag still set for this version aborts the whole group with the
                    ' "previous update failed" message, before any product in it is installed.
                    If (item.ActualizacionIniciada(updInfo.Version)) Then
                        ret.ErrorCode = CheckDownloadinstallResultEnum.ErrorInstalandoActualizaciones
                        ret.ErrorMessage = GetMensajeErrorActualizacionPreviaFallida(item)
                        Return ret
                    Else
                        listaParaInstalar.Add(item)
                    End If
                End If
            End If
        Next
        ' When everything was skipped, no elevation is needed and nothing relaunches.
        If listaParaInstalar.Count = 0 Then
            ret.MustQuit = False
            ret.ErrorCode = CheckDownloadinstallResultEnum.NoError
            Return ret
        End If
        Dim priv As New PrivilegesUtl
        ' Installs in list order, each with NoRestart; the first failed install stops the rest of
        ' the group.
        If priv.ElevatedPrivileges Then
            'Finalmente las instalamos        
            For Each product In listaParaInstalar
                SimpleLog.Log("Iniciando actualización de " & product.ProductID)
                Dim updInfo = Main.MainObject.UpdatesInfo.FindProduct(product.ProductID, product.Branch)
                Dim updLaunch = LaunchProductInstaller(product, updInfo, RestartCheckUpdatesEnum.NoRestart)
                If updLaunch.ErrorProcess Then
                    ret.ErrorCode = CheckDownloadinstallResultEnum.ErrorInstalandoActualizaciones
                    ret.ErrorMessage = updLaunch.ErrorMessage
                    Return ret
                End If
                SimpleLog.Log("Actualización finalizada")
            Next
            ret.ErrorCode = CheckDownloadinstallResultEnum.NoError
            ret.MustQuit = False
            Return ret
        Else
            ' Without elevation nothing is installed here. The downloaded files stay for the
            ' elevated instance, and MustQuit lets this instance end.
            ret.ErrorCode = CheckDownloadinstallResultEnum.NoError
            ret.MustQuit = True
            RelaunchWithPrivileges()
            Return ret
        End If
    End Function
    ''' <summary>
    ''' Starts a new copy of this executable with the "runas" verb, which asks Windows for
    ''' elevation. The current options are added back as arguments so the elevated copy resumes in
    ''' the same mode. It does not wait for the new process.
    ''' </summary>
    Private Sub RelaunchWithPrivileges()
        Dim param As String = Command()
        ' String.Contains is an ordinal, case-sensitive method, so Option Compare Text does not
        ' apply to this check.
        If (_optQuameTra And RestartCheckUpdatesEnum.Auto) = RestartCheckUpdatesEnum.Auto Then
            If Not param.Contains(" -Auto") Then
                param &= " -Auto"
            End If
        End If
        If (_optQuameTra And RestartCheckUpdatesEnum.ShowWindow) = RestartCheckUpdatesEnum.ShowWindow Then
            If Not param.Contains(" -Show") Then
                param &= " -Show"
            End If
        End If
        ' Command() carries the original arguments, plus any flag appended above.
        Dim infoRelaunch As New ProcessStartInfo(Application.ExecutablePath, param)
        ' "runas" needs the shell to start the process, which is Process's default on the .NET
        ' Framework.
        infoRelaunch.Verb = "runas"
        Dim procRelaunch As Process
        procRelaunch = New Process
        With procRelaunch
            .EnableRaisingEvents = True
            .StartInfo = infoRelaunch
            .Start()
        End With
    End Sub

    ''' <summary>
    ''' Runs after the form is first displayed. With the Auto bit set (for example "-auto -show") it
    ''' starts the automatic run; otherwise it only fills versions and colours through
    ''' UpdateListState.
    ''' </summary>
    Private Sub MainUpdater_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        SimpleLog.Log("MainUpdater_Shown")
        If (_optQuameTra And RestartCheckUpdatesEnum.Auto) = RestartCheckUpdatesEnum.Auto Then
            Me.DoThings()
        Else
            Me.UpdateListState()
        End If
    End Sub

    ''' <summary>
    ''' Full automatic run started by the user: clears every product's saved state, reloads the
    ''' remote list, rebuilds the grid and runs DoThings with Salir and Auto.
    ''' </summary>
    Private Sub CmdAuto_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdAuto.Click
        Try
            ActualizarIU(False)
            ' Salir makes the options differ from plain Auto, so DoThings does not take its
            ' exact-Auto close path when the work finishes.
            _optQuameTra = RestartCheckUpdatesEnum.Salir Or RestartCheckUpdatesEnum.Auto
            ' Clearing saved state first removes started flags left by earlier runs, which would
            ' otherwise block installs with the "previous update failed" error.
            For Each item In _dicObj2Row.Keys
                item.LimpiarEstado()
            Next
            ' The remote list is replaced only after the download, and MyInitialize then rebuilds
            ' the rows and dictionaries from the new list before DoThings iterates them.
            UpdatesInfo.DownloadXml()
            'Actualizamos la lista de productos disponibles
            Main.MainObject.UpdatesInfo = New UpdatesInfo
            'Actualizamos la información en el grid
            MyInitialize()
            DoThings()
        Catch ex As Exception
            SimpleLog.Log(ex.ToString)
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            ActualizarIU(True)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the saved update state for every product shown, leaving the grid contents as they
    ''' were; no remote check is made.
    ''' </summary>
    Private Sub CmdLimpiarEstado_Click(sender As Object, e As EventArgs) Handles CmdLimpiarEstado.Click
        ActualizarIU(False)
        For Each item In _dicObj2Row.Keys
            item.LimpiarEstado()
        Next
        ActualizarIU(True)
    End Sub
End Class
