' Advanced document search window. It fills its filter combos from the shared CUserFact caches and
' from the processed-documents folders. It runs each search on a background STA thread through a
' CBuscador and adds one grid row per result as the result arrives. The worker thread reads every
' filter through Invoke-marshalling helpers and passes AnnadirALista to Buscar as the per-result
' callback. Each row's Tag is the result's index in Resultados, which opening, deleting and plugin
' sending use to reach the CResultado behind a row. The last grid cell is the tick box that
' selects rows for these actions, and btnBuscar's caption doubles as the idle or running state of
' a search.
Imports PriviTix.DLLCOM
Friend Class FrmBusquedaAvanzada
    ''' <summary>
    ''' Results of the latest search. buscar resets it to Nothing before calling Buscar, and the
    ''' Finally block, the CSV export and plugin sending read it afterwards; grid rows reach their
    ''' entry by the index stored in their Tag.
    ''' </summary>
    Private Resultados As DLLCOM.ColResultados

#Region " Declaraciones "
    'Constantes del ordenar por columnas
    Private Const FechaMaxima As String = "31/12/9998"
    Private Const FechaMinima As String = "01/01/1753"
    ''' <summary>
    ''' NETFIX 2021-1 -arriba-
    ''' </summary>
    ''' <remarks>
    ''' Tomaremos una constante con la mínima posición posible para el sash del bordeInfo, que equivale al espacio que necesita el disclaimer de información vacíero más el propio sash
    ''' </remarks>
    Private Const C_Tope_Info As Integer = 170
    ''' <summary>
    ''' Expanded widths of rtBInfo and bordeInfo. Dragging the sash subtracts the same offset from
    ''' both, so the border always stays three pixels wider than the text box (161 against 158).
    ''' </summary>
    Private Const C_Tamaño_Info As Integer = 158
    Private Const C_Tamaño_BordeInfo As Integer = 161
    'Identifica si proviene de la lista o si fue inicializado (los eventos de mierda)
    Dim bInicializando As Boolean = True

    'Variable para guardar el último patrón de búsqueda por proveedor y poder crear
    'el autocomplete en el combo manualmente
    Dim PatternProveedor As String

    ''' <summary>
    ''' One CBuscador serves every search: Buscar runs on the worker thread, while detenerBusqueda
    ''' is called from the UI thread by both stop controls. Its FiltroDocsSinCentroAdministrativo
    ''' value also seeds the centre combo.
    ''' </summary>
    Dim buscador As New DLLCOM.CBuscador

    ''' <summary>
    ''' Set by either stop control; the per-NIF loop in buscar checks it after each Buscar call and
    ''' clears it when it ends the loop early.
    ''' </summary>
    Dim bDetenerBusqueda As Boolean

    ''' <summary>
    ''' Count of ticked rows, kept by dgvResultados_CellContentClick and reset on each new search
    ''' and after opened rows are coloured; only the Abrir button's enabled state depends on it.
    ''' </summary>
    Dim filasSeleccionadas As Integer = 0

    ''' <summary>
    ''' Number of results received by AnnadirALista in the current search, shown or not.
    ''' </summary>
    Dim iResultadosRecibidos As Integer = 0

#End Region

    ''' <summary>
    ''' Fills the combos from the shared caches, then locks the account combo when the user works
    ''' with a fixed account. The period list is built only after the account is chosen, so it
    ''' covers just that account's folders, or every account folder when none is selected. Any
    ''' exception is logged and leaves the form partly set up.
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        Application.EnableVisualStyles()

        Try
            ' A search-only licence level hides the delete button.
            If M_Global.NivelLicencia = ENivelLicencia.Buscador Then Me.btnEliminar.Visible = False
            ' Each shared list is loaded only while it is still Nothing, so a list already loaded
            ' into CUserFact by other code is reused.
            If DLLCOM.CUserFact.m_CuentasExplotacion Is Nothing Then DLLCOM.CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
            If DLLCOM.CUserFact.m_Proveedores Is Nothing Then DLLCOM.CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
            If DLLCOM.CUserFact.m_TiposDocumentos Is Nothing Then DLLCOM.CUserFact.m_TiposDocumentos = M_Utilidades.ObtenerTiposDocumentos(True)

            'Cargar Combos
            cargarCuentasExplotacion()
            cargarProveedores()
            cargarTiposDocumentos()

            ' The session account is matched by reference (Is), not by NIF, so it is only found if
            ' it is the same object held in m_CuentasExplotacion. Selecting it raises
            ' cmbCuentasExplotacion_SelectedIndexChanged, which fills the centre combo.
            If CUserFact.CuentaSesion IsNot Nothing Then
                For Each item As ItemEmpresa In cmbCuentasExplotacion.Items
                    If CType(item.Empresa, CCuentaExplotacion) Is CUserFact.CuentaSesion Then
                        cmbCuentasExplotacion.SelectedItem = item
                        cmbCuentasExplotacion.SelectionLength = 0
                        Exit For
                    End If
                Next

                cmbCuentasExplotacion.Enabled = False
                ' Drops the first grid column, the one AnnadirALista fills with the account name
                ' in the other mode.
                dgvResultados.Columns.RemoveAt(0)

            ElseIf CUserFact.m_Configuracion.TipoGestion = 0 Then ' de despacho solo
                ' TipoGestion 0: the configured default account is picked by NIF. If that account
                ' is missing or not found, the first item is used instead, and the combo is locked
                ' either way.
                Dim Encontrado As Boolean = False
                If CUserFact.m_Configuracion.CuentaPorDefecto IsNot Nothing Then
                    For Each item As ItemEmpresa In cmbCuentasExplotacion.Items
                        If item.Empresa.NIF = CUserFact.m_Configuracion.CuentaPorDefecto Then
                            cmbCuentasExplotacion.SelectedItem = item
                            Encontrado = True
                            Exit For
                        End If
                    Next

                End If
                If Not Encontrado Then cmbCuentasExplotacion.SelectedIndex = 0
                cmbCuentasExplotacion.Enabled = False
                dgvResultados.Columns.RemoveAt(0)
            End If

            ' The resource text is RTF; it is turned into UTF-8 bytes so RichTextBox.LoadFile can
            ' read it from a stream.
            Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(My.Resources.BusquedaDocumentos)
            Dim stream As New System.IO.MemoryStream(data)
            cargarPeriodosTributarios()

            rtBInfo.LoadFile(stream, RichTextBoxStreamType.RichText)

            ' MostrarInfo 0 starts with the info panel collapsed. The synthetic click toggles it
            ' from its designer width, and it takes effect because bYaDesplazado is still False
            ' here.
            If CUserFact.m_Configuracion.MostrarInfo = 0 Then btnDesplazamiento_MouseClick(Me, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))

            ' From here on ComboProveedor_SelectedIndexChanged syncs the name combo only while
            ' ComboProveedor is visible.
            bInicializando = False

            cmbCuentasExplotacion.SelectionLength = 0

            ' Applies the saved NIF-or-name mode for the provider filter. NIF mode also clears
            ' PatternProveedor, so no wildcard pattern is applied;
            ' EstablecerVisualizacionNIFNombre repeats this same block.
            If CUserFact.m_Configuracion.MostrarPorNombre Then
                ComboProveedor.Visible = False
                ComboProveedor.Enabled = False
                lbNombreNif.Text = "Nombre"
                tsmnPorNombre.Text = "Por Nif"
                comboProveedorNombre.Visible = True
                comboProveedorNombre.Enabled = True

            Else
                PatternProveedor = ""
                ComboProveedor.Visible = True
                ComboProveedor.Enabled = True
                lbNombreNif.Text = "NIF"
                tsmnPorNombre.Text = "Por Nombre"
                comboProveedorNombre.Visible = False
                comboProveedorNombre.Enabled = False
            End If

            ' The checkbox is the inverse of RecargarBusqueda: ticked means 0, so after documents
            ' are opened the rows are coloured instead of the search being re-run.
            chkNoRecargarBusqueda.Checked = CUserFact.m_Configuracion.RecargarBusqueda = 0

        Catch ex As Exception
            M_Global.Log(ex)
        Finally

        End Try

    End Sub

#Region " Métodos de carga de combos "
    ''' <summary>
    ''' Wraps each cached account in an ItemEmpresa. With exactly one account it is selected at
    ''' once, which also fills the centre combo through the selection handler.
    ''' </summary>
    Private Sub cargarCuentasExplotacion()

        If cmbCuentasExplotacion.Items.Count > 0 Then cmbCuentasExplotacion.Items.Clear()
        For Each cuenta As CCuentaExplotacion In CUserFact.m_CuentasExplotacion
            Me.cmbCuentasExplotacion.Items.Add(New ItemEmpresa(cuenta))
        Next
        If cmbCuentasExplotacion.Items.Count = 1 Then cmbCuentasExplotacion.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Each provider goes into both combos: the raw CProveedor into the NIF combo and an
    ''' ItemEmpresa wrapper into the name combo. The two selection handlers pair them by reference,
    ''' and buscar walks ComboProveedor.Items for wildcard matches.
    ''' </summary>
    Private Sub cargarProveedores()

        For Each proveedor As CProveedor In CUserFact.m_Proveedores
            ComboProveedor.Items.Add(proveedor)
            comboProveedorNombre.Items.Add(New ItemEmpresa(proveedor))
        Next
        If ComboProveedor.Items.Count = 1 Then ComboProveedor.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Lists period folder names from the processed tree, two levels deep: Procesadas, then the
    ''' account NIF, then the period. With an account selected only its folder is scanned, and only
    ''' if it exists; otherwise every subfolder of Procesadas is scanned. A name is kept if its
    ''' first character is a digit, and names repeated across accounts are added once: a folder
    ''' named 5A is listed, one named Otros is skipped.
    ''' </summary>
    Private Sub cargarPeriodosTributarios()
        'Obtener todas las carpetas de la primera fase
        Dim SQueueCarpetas As New Queue(Of String)

        If cmbCuentasExplotacion.SelectedItem IsNot Nothing Then
            If IO.Directory.Exists(IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, CType(CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa).Empresa, CCuentaExplotacion).NIF)) Then
                SQueueCarpetas.Enqueue(IO.Path.Combine(CUserFact.m_Configuracion.Procesadas, CType(CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa).Empresa, CCuentaExplotacion).NIF))
            End If
        Else
            For Each ruta As String In IO.Directory.GetDirectories(CUserFact.m_Configuracion.Procesadas)
                SQueueCarpetas.Enqueue(ruta)
            Next

        End If
        cmbPeriodoTributario.Items.Clear()
        ' The queue is filled only above, never inside this loop, so exactly one level below each
        ' account folder is read.
        While SQueueCarpetas.Count > 0
            For Each carpeta As String In IO.Directory.GetDirectories(SQueueCarpetas.Dequeue)
                ' Keeps only the last path segment, everything after the final separator.
                carpeta = carpeta.Substring(carpeta.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                Dim letra As String = carpeta(0)
                Dim inumero As Integer = 0
                If Integer.TryParse(letra, inumero) Then
                    If Not cmbPeriodoTributario.Items.Contains(carpeta) Then cmbPeriodoTributario.Items.Add(carpeta)
                End If
            Next
        End While

    End Sub

    Private Sub cargarTiposDocumentos()
        If ComboTipoDocumento.Items.Count > 0 Then ComboTipoDocumento.Items.Clear()
        For Each typedoc As CTipoDocumento In CUserFact.m_TiposDocumentos
            ComboTipoDocumento.Items.Add(typedoc)
        Next

        If ComboTipoDocumento.Items.Count = 1 Then
            ComboTipoDocumento.SelectedIndex = 0
        End If
    End Sub

#End Region

#Region " Métodos de búsqueda "
    ''' <summary>
    ''' Shared signature that lets the control-reading helpers re-invoke themselves on the UI
    ''' thread.
    ''' </summary>
    Private Delegate Function _ObtenValorControl(ByVal combo As Control) As String
    'Dado un combo, o un textbox, devuelve su valor
    Private Function ObtenerValorControl(ByVal combo As Control) As String
        If combo.InvokeRequired Then
            Dim _SetDelegado As New _ObtenValorControl(AddressOf ObtenerValorControl)
            Return combo.Invoke(_SetDelegado, New Object() {combo})
        Else
            If combo.Text IsNot Nothing Then
                Return combo.Text
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the NIF of the selected account item, or Nothing when no item is selected; typed
    ''' text that matches no item counts as no selection.
    ''' </summary>
    Private Function ObtenerCuentaExplotacion(ByVal combo As Control) As String
        If combo.InvokeRequired Then
            Dim _SetDelegado As New _ObtenValorControl(AddressOf ObtenerCuentaExplotacion)
            Return combo.Invoke(_SetDelegado, New Object() {combo})
        Else
            If (CType(combo, ComboBox)).SelectedItem IsNot Nothing Then
                Return CType(CType(combo, ComboBox).SelectedItem, ItemEmpresa).Empresa.NIF
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Delegate necesario para llamar a Me.btnBuscar_Click
    ''' </summary>
    ''' <remarks>Version Beta0022.5</remarks>
    Private Delegate Sub _generico()


    ''' <summary>
    ''' Simula un click en el botón de filtrar.
    ''' Realizará la actualización de las facturas.
    ''' </summary>
    ''' <remarks>Version Beta0022.5</remarks>
    Public Sub HacerClickEnBuscar()

        ' Off the UI thread the call is marshalled through btnBuscar.Invoke. If the Invoke throws,
        ' the error is logged and btnBuscar_Click is tried directly on the calling thread, with
        ' any second error ignored.
        If btnBuscar.InvokeRequired Then
            Try

                Dim _SetDelegado As New _generico(AddressOf HacerClickEnBuscar)
                btnBuscar.Invoke(_SetDelegado)
            Catch ex As Exception
                M_Global.Log(ex)
                Try
                    btnBuscar_Click(btnBuscar, New EventArgs())
                Catch
                End Try


            End Try
        Else

            ' Like a user click, this either starts a new search or, while one is running, stops
            ' it, depending on the button's caption.
            btnBuscar_Click(btnBuscar, New EventArgs())
        End If


    End Sub

    ''' <summary>
    ''' Dado un comboBox formateado de forma YYYYMMdd devuelvo el valor desde el combo.
    ''' No es muy elegante, pero hay que cumplir asi que, ahi va!
    ''' </summary>
    ''' <param name="comboFecha"></param>
    ''' <returns></returns>
    ''' <remarks>Eliminada la llamada a las fechas vacias. ahora usamos otro metodo de filtrar!</remarks>
    Private Function ObtenerValorFecha(ByVal comboFecha As Control) As String
        ' Returns the picker value as eight digits, year then month then day, or Nothing if the
        ' control is not a DateTimePicker. Whether the date filter applies is decided separately
        ' by chkFecha.
        If comboFecha.InvokeRequired Then
            Dim _SetDelegado As New _ObtenValorControl(AddressOf ObtenerValorFecha)
            Return comboFecha.Invoke(_SetDelegado, New Object() {comboFecha})
        Else
            Try
                Return Format(CType(comboFecha, DateTimePicker).Value, "yyyyMMdd")
            Catch
                Return Nothing
            End Try
        End If
    End Function

    Private Delegate Sub _AnnadirALista(ByVal documento As DLLCOM.CResultado)
    'Método que recibe el evento para añadir documentos a la lista
    Private Sub AnnadirALista(ByVal resultado As DLLCOM.CResultado)

        ' Buscar calls this once per result from the worker thread. It re-enters on the UI thread
        ' through Invoke, which blocks the worker until the row has been added.
        If Me.InvokeRequired Then
            Dim _SetlstDelegado As New _AnnadirALista(AddressOf AnnadirALista)
            Me.Invoke(_SetlstDelegado, New Object() {resultado})
        Else
            ' Each call is the next entry of Resultados, whether or not it is shown.
            Dim iIndiceResultado As Integer = iResultadosRecibidos
            ' The counter moves on before the early exit below. Example: if the second of three
            ' results has an unloaded account, the grid gets two rows, tagged 0 and 2.
            iResultadosRecibidos += 1
            ' With a session account or TipoGestion 0 the constructor removed the account column,
            ' so each row carries one value fewer.
            If CUserFact.CuentaSesion IsNot Nothing OrElse CUserFact.m_Configuracion.TipoGestion = 0 Then
                ' A visible ComboProveedor means NIF mode, so the provider cell shows
                ' resultado.Proveedor as is; in name mode sacarNombreProveedor converts it first.
                If ComboProveedor.Visible Then
                    dgvResultados.Rows.Add(resultado.Periodo, resultado.sCerrado, resultado.Proveedor, resultado.TipoDocumento, resultado.NumeroDocumento, resultado.Fecha)
                Else
                    dgvResultados.Rows.Add(resultado.Periodo, resultado.sCerrado, M_Global.sacarNombreProveedor(resultado.Proveedor), resultado.TipoDocumento, resultado.NumeroDocumento, resultado.Fecha)
                End If
            Else
                ' m_CuentasExplotacion is indexed by the result's account code; a result whose
                ' account is not in the cache gets no row.
                If CUserFact.m_CuentasExplotacion.Item(resultado.CuentaExplotacion) Is Nothing Then
                    'no está cargado
                    Exit Sub
                End If
                If ComboProveedor.Visible Then
                    dgvResultados.Rows.Add(CUserFact.m_CuentasExplotacion.Item(resultado.CuentaExplotacion).Nombre, resultado.Periodo, resultado.sCerrado, resultado.Proveedor, resultado.TipoDocumento, resultado.NumeroDocumento, resultado.Fecha)
                Else
                    dgvResultados.Rows.Add(CUserFact.m_CuentasExplotacion.Item(resultado.CuentaExplotacion).Nombre, resultado.Periodo, resultado.sCerrado, M_Global.sacarNombreProveedor(resultado.Proveedor), resultado.TipoDocumento, resultado.NumeroDocumento, resultado.Fecha)
                End If
            End If

            ' Tag holds the result's position in Resultados. Opening, deleting and plugin sending
            ' use it as the index into Resultados.
            dgvResultados.Rows(dgvResultados.Rows.Count - 1).Tag = iIndiceResultado
            ' The count label follows shown rows, not iResultadosRecibidos, so skipped results are
            ' not counted.
            lbNuResult.Text = dgvResultados.Rows.Count
        End If
    End Sub

    'Devuelve el valor del control referenciado
    Private Function sacarImporteIVA() As String
        ' Reuses the parameterless _SacarNif_Proveedor delegate to run on tbTipoIva's thread.
        If tbTipoIva.InvokeRequired Then
            Dim _SetDelegado As New _SacarNif_Proveedor(AddressOf sacarImporteIVA)
            Return tbTipoIva.Invoke(_SetDelegado)
        Else
            Dim tipoIva As Double
            ' A rate counts as a filter only when 0 < tipoIva < 100.01. Empty, unparsable or zero text
            ' returns Nothing, so no rate filter applies; this holds even though
            ' tbTipoIva_LostFocus accepts 0.
            If Not String.IsNullOrEmpty(tbTipoIva.Text) AndAlso Double.TryParse(M_Utilidades.EsNumero(tbTipoIva.Text, False), tipoIva) Then
                ' The Double is converted implicitly to the String return value using the current
                ' culture, so 10.5 comes back with that culture's decimal separator.
                If tipoIva > 0 AndAlso tipoIva < 100.01 Then Return tipoIva
            End If
            Return Nothing
        End If

    End Function
    Private Delegate Function _SacarNif_Proveedor() As String

    Private Delegate Function _ObtenSiChequeado(ByVal chkB As CheckBox) As Boolean
    ''' <summary>
    ''' Reads a checkbox's state on its own thread for the search worker; buscar passes these states
    ''' to Buscar to switch each range filter on or off.
    ''' </summary>
    Private Function ObtenSiChequeado(ByVal chkB As CheckBox) As Boolean
        If chkB.InvokeRequired Then
            Dim _SetDelegado As New _ObtenSiChequeado(AddressOf ObtenSiChequeado)
            Return chkB.Invoke(_SetDelegado, New Object() {chkB})
        Else
            Return chkB.Checked
        End If
    End Function


    ''' <summary>
    ''' Called when the finished search left at least one result. The plugin send button is enabled
    ''' only when ExtenderPlugins is 1, while DesActivarBotonesAbrirEliminar disables it regardless.
    ''' </summary>
    Public Sub ActivarBotonesAbrirEliminar()
        If Me.InvokeRequired Then
            Dim _SetlstDelegado As New _generico(AddressOf Me.ActivarBotonesAbrirEliminar)
            Me.Invoke(_SetlstDelegado)
        Else
            btnAbrir.Enabled = True
            btnEliminar.Enabled = True
            btnMostrarCSV.Enabled = True

            If CUserFact.m_Configuracion.ExtenderPlugins = 1 Then
                btnEnviarPlug.Enabled = True
            End If
        End If
    End Sub

    Public Sub DesActivarBotonesAbrirEliminar()
        If Me.InvokeRequired Then
            Dim _SetlstDelegado As New _generico(AddressOf Me.DesActivarBotonesAbrirEliminar)
            Me.Invoke(_SetlstDelegado)
        Else
            btnAbrir.Enabled = False
            btnEliminar.Enabled = False
            btnMostrarCSV.Enabled = False
            btnEnviarPlug.Enabled = False
        End If
    End Sub


    Private Delegate Sub _CambiarEstiloBarraProgreso(ByVal bMarquesina As Boolean)

    ''' <summary>
    ''' Switches btnBuscar between its two states. The caption set here is what btnBuscar_Click
    ''' tests, so the '&amp;Detener' caption makes the next click stop the search instead of
    ''' starting another.
    ''' </summary>
    Private Sub CambiarEstiloBarraProgreso(ByVal bMarquesina As Boolean)
        If bpgrBusqueda.InvokeRequired Then
            Dim _SetlstDelegado As New _CambiarEstiloBarraProgreso(AddressOf CambiarEstiloBarraProgreso)
            bpgrBusqueda.Invoke(_SetlstDelegado, New Object() {bMarquesina})
        Else
            pctDetenerBusqueda.Visible = bMarquesina
            If bMarquesina Then
                btnBuscar.Text = "&Detener"
                btnBuscar.Image = My.Resources.prohibitivo
                bpgrBusqueda.Style = ProgressBarStyle.Marquee
            Else
                btnBuscar.Text = "&Buscar"
                btnBuscar.Image = My.Resources.find
                bpgrBusqueda.Style = ProgressBarStyle.Blocks
            End If
        End If
    End Sub
    ''' <summary>
    ''' A new search clears the grid, the row count, the tick count and iResultadosRecibidos before
    ''' the worker starts, so the new Tags start from 0 again.
    ''' </summary>
    Private Sub btnBuscar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBuscar.Click
        If btnBuscar.Text = "&Buscar" Then
            dgvResultados.Rows.Clear()
            lbNuResult.Text = 0
            filasSeleccionadas = 0
            iResultadosRecibidos = 0

            ' The search runs on a background STA thread so the UI stays responsive while rows
            ' arrive; because it is a background thread, it does not keep the process alive once
            ' the foreground threads end.
            Dim th As New System.Threading.Thread(AddressOf buscar)
            th.IsBackground = True
            th.SetApartmentState(System.Threading.ApartmentState.STA)
            th.Start()
        Else
            ' Stopping sets the flag for the per-NIF loop and asks the shared CBuscador to stop
            ' its current call.
            bDetenerBusqueda = True
            buscador.detenerBusqueda()
        End If

    End Sub
    ''' <summary>
    ''' Runs on the worker thread. With a name pattern in PatternProveedor, it matches the pattern
    ''' against every provider name and runs one Buscar per matching NIF; otherwise it runs a single
    ''' Buscar with the NIF combo's text. The Finally block restores the button and enables the
    ''' result buttons only when Resultados holds items.
    ''' </summary>
    Private Sub buscar()

        CambiarEstiloBarraProgreso(True)
        Try
            ' Cleared so the Finally check reflects this search and not the previous one.
            Resultados = Nothing
            If Not String.IsNullOrEmpty(PatternProveedor) Then
                Dim i As Integer = 0
                Dim arrayDeNifs() As String
                ' The pattern is split on '*'. The first part must start the name, the last must
                ' end it, and each middle part must occur after the previous match, all
                ' case-insensitively. Example: AB*CD*EF against ABXCDYEF: AB starts it and
                ' iUltimoMatch becomes 2; CD is found at 1 in XCDYEF, so iUltimoMatch becomes 5;
                ' EF ends it, so the provider matches.
                Dim partesPatron() As String = PatternProveedor.Split("*"c)
                Dim autoCompleteString As New AutoCompleteStringCollection

                For Each prov As DLLCOM.CProveedor In ComboProveedor.Items
                    Dim bCadenaBuscada As Boolean = True
                    Dim iParte As Integer = 0
                    Dim iUltimoMatch As Integer = 0

                    For Each cadena As String In partesPatron

                        ' A pattern without '*' has one part and takes this branch, so it acts as
                        ' a prefix: ACME matches names starting with ACME. An empty first part, as
                        ' in *FOO, accepts any start and leaves iUltimoMatch at 0.
                        If iParte = 0 Then
                            If Not String.IsNullOrEmpty(cadena) Then
                                If Not prov.Nombre.ToUpper.StartsWith(cadena.ToUpper) Then
                                    bCadenaBuscada = False
                                    Exit For
                                End If
                            End If
                            iUltimoMatch = prov.Nombre.ToUpper.IndexOf(cadena.ToUpper) + cadena.ToUpper.Length
                        ElseIf partesPatron.Length = iParte + 1 Then
                            If Not String.IsNullOrEmpty(cadena) Then
                                If Not prov.Nombre.ToUpper.EndsWith(cadena.ToUpper) Then
                                    bCadenaBuscada = False
                                    Exit For
                                End If
                            End If
                        Else
                            If Not String.IsNullOrEmpty(cadena) Then
                                ' Searches only the text after the previous match. The index found
                                ' there is relative to that text, so it is added to iUltimoMatch
                                ' rather than assigned.
                                Dim textoPendiente As String = prov.Nombre.Substring(iUltimoMatch)
                                If Not textoPendiente.ToUpper.Contains(cadena.ToUpper) Then
                                    bCadenaBuscada = False
                                    Exit For
                                Else
                                    iUltimoMatch += textoPendiente.ToUpper.IndexOf(cadena.ToUpper) + cadena.ToUpper.Length
                                End If
                            End If
                        End If
                        iParte += 1
                    Next

                    If bCadenaBuscada Then
                        ' Grows the NIF array by one per match. It stays Nothing when no provider
                        ' matches, and then no search runs at all.
                        ReDim Preserve arrayDeNifs(i)
                        arrayDeNifs(i) = prov.NIF
                        i += 1
                    End If
                Next

                If arrayDeNifs IsNot Nothing Then
                    ' Cleared before the loop so a stop request left over from an earlier search
                    ' does not end this one at once.
                    bDetenerBusqueda = False
                    If CUserFact.m_Configuracion.GestionPeriodosCerrados = 0 Then


                    End If
                    For Each Nif As String In arrayDeNifs
                        ' The same filters are read again for each NIF. A stop request takes
                        ' effect between NIFs, after the running Buscar returns.
                        buscador.Buscar(ObtenerCuentaExplotacion(cmbCuentasExplotacion), ObtenerValorControl(txtNumeroFactura), Nif, ObtenerValorControl(ComboTipoDocumento), ObtenerValorControl(cmbPeriodoTributario), sacarImporteIVA, ObtenSiChequeado(chkBaseImponible), ObtenerValorControl(txtDesdeBI), ObtenerValorControl(txtHastaBI), ObtenSiChequeado(chkImporteIVA), ObtenerValorControl(txtDesdeIVA), ObtenerValorControl(txtHastaIVA), ObtenSiChequeado(chkFecha), ObtenerValorFecha(dtpDesdeFecha), ObtenerValorFecha(dtpHastaFecha), ObtenSiChequeado(ChkTotal), ObtenerValorControl(txtDesdeTotal), ObtenerValorControl(txtHastaTotal), ObtenerValorControl(txtNRegistroIVA), Resultados, AddressOf AnnadirALista, ObtenerValorControl(cmbCentroAdm))
                        If bDetenerBusqueda Then
                            bDetenerBusqueda = False
                            Exit For
                        End If

                    Next
                End If

            Else
                ' With no pattern, the NIF combo's text is the provider filter, in name mode too;
                ' there comboProveedorNombre_SelectedIndexChanged keeps ComboProveedor's selection
                ' in step.
                buscador.Buscar(ObtenerCuentaExplotacion(cmbCuentasExplotacion), ObtenerValorControl(txtNumeroFactura), ObtenerValorControl(ComboProveedor), ObtenerValorControl(ComboTipoDocumento), ObtenerValorControl(cmbPeriodoTributario), sacarImporteIVA, ObtenSiChequeado(chkBaseImponible), ObtenerValorControl(txtDesdeBI), ObtenerValorControl(txtHastaBI), ObtenSiChequeado(chkImporteIVA), ObtenerValorControl(txtDesdeIVA), ObtenerValorControl(txtHastaIVA), ObtenSiChequeado(chkFecha), ObtenerValorFecha(dtpDesdeFecha), ObtenerValorFecha(dtpHastaFecha), ObtenSiChequeado(ChkTotal), ObtenerValorControl(txtDesdeTotal), ObtenerValorControl(txtHastaTotal), ObtenerValorControl(txtNRegistroIVA), Resultados, AddressOf AnnadirALista, ObtenerValorControl(cmbCentroAdm))
            End If

            M_Global.MostrarErrores()
        Finally
            ' Runs even when the search throws, so the button does not stay in its stop state.
            CambiarEstiloBarraProgreso(False)
            If Resultados IsNot Nothing AndAlso Resultados.Count > 0 Then
                ActivarBotonesAbrirEliminar()
            Else
                DesActivarBotonesAbrirEliminar()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Botón para detener la búsqueda en marcha
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub pctDetenerBusqueda_Click(sender As Object, e As EventArgs) Handles pctDetenerBusqueda.Click
        ' Same stop action as clicking btnBuscar while its caption reads '&Detener'; this picture
        ' is visible only during a search.
        bDetenerBusqueda = True
        buscador.detenerBusqueda()
    End Sub


    ''' <summary>
    ''' Each range checkbox enables its from and to boxes; buscar passes the checkbox state itself
    ''' to Buscar to switch the range filter on.
    ''' </summary>
    Private Sub chkBaseImponible_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkBaseImponible.CheckedChanged
        txtDesdeBI.Enabled = chkBaseImponible.Checked
        txtHastaBI.Enabled = chkBaseImponible.Checked
    End Sub

    Private Sub chkImporteIVA_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkImporteIVA.CheckedChanged
        txtDesdeIVA.Enabled = chkImporteIVA.Checked
        txtHastaIVA.Enabled = chkImporteIVA.Checked
    End Sub

    Private Sub ChkTotal_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChkTotal.CheckedChanged
        txtDesdeTotal.Enabled = ChkTotal.Checked
        txtHastaTotal.Enabled = ChkTotal.Checked
    End Sub

    Private Sub chkFecha_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFecha.CheckedChanged
        dtpDesdeFecha.Enabled = chkFecha.Checked
        dtpHastaFecha.Enabled = chkFecha.Checked
    End Sub

    ''' <summary>
    ''' Flips the first selected cell when it is a Boolean cell, treating Nothing as unticked. The
    ''' count then follows the new value: True adds one and enables Abrir, and False subtracts one
    ''' and disables Abrir at zero. Both checks read the same value, so only one of them fires.
    ''' Example: ticking three rows and then unticking one leaves the count at 2 and Abrir enabled.
    ''' </summary>
    Private Sub dgvResultados_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvResultados.CellContentClick
        If dgvResultados.SelectedCells(0).ValueType.Name = "Boolean" Then
            If dgvResultados.SelectedCells(0).Value IsNot Nothing Then
                dgvResultados.SelectedCells(0).Value = Not dgvResultados.SelectedCells(0).Value
            Else
                dgvResultados.SelectedCells(0).Value = True
            End If
        End If

        ' For a non-Boolean cell the value is normally not 'True' or 'False', so TryParse fails
        ' and the count is left alone.
        Dim strValor As String = dgvResultados.SelectedCells(0).Value
        Dim boolValor As Boolean = False
        If Boolean.TryParse(strValor, boolValor) Then
            If dgvResultados.SelectedCells(0).Value = True Then
                filasSeleccionadas += 1
                btnAbrir.Enabled = True
            End If
        End If

        strValor = dgvResultados.SelectedCells(0).Value
        boolValor = False
        If Boolean.TryParse(strValor, boolValor) Then
            If dgvResultados.SelectedCells(0).Value = False Then
                filasSeleccionadas -= 1
                If filasSeleccionadas = 0 Then btnAbrir.Enabled = False
            End If
        End If

    End Sub

    ''' <remarks>Si el acceso al documento genera un cambio, se realizará una búsqueda nueva a partir del valor marcado</remarks>
    Public Sub AbrirResultado()
        ' Finds the result through the Tag of the row holding the first selected cell. A
        ' VisorDocumento return above 0 counts as failure: its exception text is shown and no new
        ' search runs. Otherwise the search is re-run through HacerClickEnBuscar.
        Dim rsl As DLLCOM.CResultado = Resultados.item(dgvResultados.Rows(dgvResultados.SelectedCells(0).RowIndex).Tag)
        If (rsl.VisorDocumento > 0) Then
            CUserFact.MensajesError = rsl.UltimaExcepcion
            M_Global.MostrarErrores()
            Exit Sub
        End If
        Try
            HacerClickEnBuscar()
        Catch
            'Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Called from the document-opening thread, so it marshals to the UI thread before touching the
    ''' controls.
    ''' </summary>
    Public Sub EstablecerVisualizacionNIFNombre()
        If Me.InvokeRequired Then
            Dim _SetlstDelegado As New _generico(AddressOf EstablecerVisualizacionNIFNombre)
            Me.Invoke(_SetlstDelegado)
        Else
            If CUserFact.m_Configuracion.MostrarPorNombre Then
                ComboProveedor.Visible = False
                ComboProveedor.Enabled = False
                lbNombreNif.Text = "Nombre"
                tsmnPorNombre.Text = "Por Nif"
                comboProveedorNombre.Visible = True
                comboProveedorNombre.Enabled = True

            Else
                PatternProveedor = ""
                ComboProveedor.Visible = True
                ComboProveedor.Enabled = True
                lbNombreNif.Text = "NIF"
                tsmnPorNombre.Text = "Por Nombre"
                comboProveedorNombre.Visible = False
                comboProveedorNombre.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on the thread started by btnAbrir_Click; obj is the Integer array of ticked rows' Tags,
    ''' each an index into Resultados. Documents open in turn, and a failure is shown without
    ''' stopping the rest. Afterwards the provider display mode is re-applied and, depending on
    ''' RecargarBusqueda, the opened rows are coloured or the search is re-run.
    ''' </summary>
    Public Sub AbrirResultado2(ByVal obj As Object)

        For Each itm As Integer In CType(obj, System.Collections.IEnumerable)
            Dim Rsl As DLLCOM.CResultado = Resultados.item(itm)

            ' With GestionPeriodosCerrados 0 the plain VisorDocumento overload is used.
            If CUserFact.m_Configuracion.GestionPeriodosCerrados = 0 Then
                If (Rsl.VisorDocumento > 0) Then
                    CUserFact.MensajesError = Rsl.UltimaExcepcion
                    M_Global.MostrarErrores()
                End If
            Else
                ' Any GestionPeriodosCerrados other than 0 uses the VisorDocumento overload. That
                ' overload also receives the type and account filters and cells 1 and 5 of the
                ' document's own grid row.
                If (Rsl.VisorDocumento(ObtenerValorControl(ComboTipoDocumento), ObtenerCuentaExplotacion(cmbCuentasExplotacion), ObtenerValorCelda(itm, 1), ObtenerValorCelda(itm, 5)) > 0) Then
                    CUserFact.MensajesError = Rsl.UltimaExcepcion
                    M_Global.MostrarErrores()
                End If
            End If
        Next
        Try
            EstablecerVisualizacionNIFNombre()
        Catch ex As Exception
            M_Global.Log(ex)
        End Try

        Try
            ' RecargarBusqueda 0, meaning chkNoRecargarBusqueda is ticked, keeps the current rows
            ' and marks the opened ones. Any other value re-runs the search, which rebuilds the
            ' grid.
            If CUserFact.m_Configuracion.RecargarBusqueda = 0 Then
                colorearResultadosAbiertos()
            Else
                HacerClickEnBuscar()
            End If
        Catch ex As Exception
            M_Global.Log(ex)
        End Try

    End Sub

    Private Delegate Function _ObtenValorCelda(ByVal iTag As Integer, ByVal iCelda As Integer) As Object
    ''' <summary>
    ''' Finds the row by its Tag rather than by position, because Tags and row indexes differ once a
    ''' result has been skipped. Returns Nothing when no row carries that Tag.
    ''' </summary>
    Private Function ObtenerValorCelda(ByVal iTag As Integer, ByVal iCelda As Integer) As Object
        If dgvResultados.InvokeRequired Then
            Return dgvResultados.Invoke(New _ObtenValorCelda(AddressOf ObtenerValorCelda), New Object() {iTag, iCelda})
        End If
        For Each dgvr As DataGridViewRow In dgvResultados.Rows
            If dgvr.Tag IsNot Nothing AndAlso CInt(dgvr.Tag) = iTag Then Return dgvr.Cells(iCelda).Value
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Every ticked row is unticked and painted salmon, and the tick count is reset to 0 to match.
    ''' </summary>
    Private Sub colorearResultadosAbiertos()
        If Me.InvokeRequired Then
            Dim _SetlstDelegado As New _generico(AddressOf Me.colorearResultadosAbiertos)
            Me.Invoke(_SetlstDelegado)
            Exit Sub
        End If

        For Each dgvr As DataGridViewRow In dgvResultados.Rows
            If dgvr.Cells(dgvr.Cells.Count - 1).Value = True Then
                dgvr.Cells(dgvr.Cells.Count - 1).Value = False
                dgvr.DefaultCellStyle.BackColor = Color.Salmon
            End If
        Next
        filasSeleccionadas = 0
    End Sub

    ''' <summary>
    ''' Tag '0' means the options panel is hidden. Showing it moves pnResultados to just below
    ''' pnOpcionesAv and adds the shift to its height, so its bottom edge stays put: Top 152 with a
    ''' panel bottom of 300 gives alto = -148, and the results panel shrinks by 148. Hiding moves it
    ''' back to Top 152 the same way.
    ''' </summary>
    Private Sub OpcionesAv_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpcionesAv.Click

        If OpcionesAv.Tag = "0" Then
            Dim alto As Integer = pnResultados.Top - (pnOpcionesAv.Top + pnOpcionesAv.Height)
            pnResultados.Top = pnOpcionesAv.Top + pnOpcionesAv.Height
            pnResultados.Height += alto

            pnOpcionesAv.Visible = True
            restablecerFechas()
            OpcionesAv.Text = "[&-] Ocultar"
            OpcionesAv.Tag = "1"
        Else
            Dim alto As Integer = pnResultados.Top - 152
            pnResultados.Top = 152
            pnResultados.Height += alto
            pnOpcionesAv.Visible = False
            OpcionesAv.Text = "[&+] Opciones"
            OpcionesAv.Tag = "0"
            ' Hiding also clears the IVA rate, the period, and the base and IVA amount checkboxes,
            ' so those hidden filters stop applying.
            Try
                tbTipoIva.Text = ""
                cmbPeriodoTributario.SelectedItem = Nothing
                cmbPeriodoTributario.Text = ""
                chkImporteIVA.Checked = False
                chkBaseImponible.Checked = False
            Catch ex As Exception
                M_Global.Log(ex)

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Es responzable de limpiar el valor para que no afecte a la búsqueda
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnLimpiarCExplotacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLimpiarCExplotacion.Click, btnLimpiarProveedor.Click, btnLimpiarTipoDoc.Click, btnLimpiarCentroAdm.Click
        ' One handler serves four clear buttons and tells them apart by control Name, so a
        ' button's Name must match its Case here.
        Select Case CType(sender, Button).Name
            Case "btnLimpiarCExplotacion"
                ' SelectedIndex is reset only when TipoGestion is 1; the text is cleared in any
                ' mode.
                If CUserFact.m_Configuracion.TipoGestion = 1 Then cmbCuentasExplotacion.SelectedIndex = -1
                If cmbCuentasExplotacion.Text <> "" Then cmbCuentasExplotacion.Text = ""
            Case "btnLimpiarProveedor"
                ComboProveedor.SelectedIndex = -1
                comboProveedorNombre.SelectedIndex = -1
                ' Clearing the provider also drops the wildcard pattern that buscar would
                ' otherwise use.
                PatternProveedor = ""
                If ComboProveedor.Text <> "" Then ComboProveedor.Text = ""
                If comboProveedorNombre.Text <> "" Then comboProveedorNombre.Text = ""
            Case "btnLimpiarTipoDoc"
                ComboTipoDocumento.SelectedIndex = -1
                If ComboTipoDocumento.Text <> "" Then ComboTipoDocumento.Text = ""
            Case "btnLimpiarCentroAdm"
                cmbCentroAdm.SelectedIndex = -1
                If cmbCentroAdm.Text <> "" Then cmbCentroAdm.Text = ""
        End Select
    End Sub

    ''' <summary>
    ''' Tamaña de la barra activa. Si el contenido de info está desplegado serán 158. 
    ''' En el caso de que aparezca, desaparecerá
    ''' </summary>
    ''' <remarks>2022-0 Hotfix3</remarks>
    Private Sub btnDesplazamiento_MouseClick(sender As Object, e As MouseEventArgs) Handles btnDesplazamiento.MouseClick
        ' A click that ended a drag is ignored through bYaDesplazado. Otherwise it toggles the
        ' info panel between collapsed (width 0, button at rtBInfo.Left) and expanded (button at
        ' C_Tope_Info, with widths C_Tamaño_Info and C_Tamaño_BordeInfo).
        If bYaDesplazado = False Then
            If rtBInfo.Width = 0 Then
                btnDesplazamiento.Left = C_Tope_Info
                rtBInfo.Width = C_Tamaño_Info
                bordeInfo.Width = C_Tamaño_BordeInfo
            Else

                rtBInfo.Width = 0
                bordeInfo.Width = 0
                btnDesplazamiento.Left = rtBInfo.Left

            End If
            ' pnDisplay's left edge follows the button's right edge, and its width grows by the
            ' shift so its right edge stays fixed: Left 200 moving to 30 adds 170 to the width.
            Dim iAncho = pnDisplay.Left
            pnDisplay.Left = btnDesplazamiento.Left + btnDesplazamiento.Width

            iAncho -= pnDisplay.Left
            pnDisplay.Width += iAncho
        End If
    End Sub

    ''' <summary>
    ''' While the button is held, the cursor's X relative to the form's left edge becomes the button
    ''' position, kept from rtBInfo.Left up to just below C_Tope_Info. Both panels shrink by the
    ''' same iDiff: at 120, iDiff is 50, so rtBInfo becomes 108 wide and bordeInfo 111.
    ''' </summary>
    Private Sub btnDesplazamiento_MouseMove(sender As Object, e As MouseEventArgs) Handles btnDesplazamiento.MouseMove
        If bDesplazarbarra Then
            Dim X = Cursor.Position.X
            If X - Location.X < C_Tope_Info Then
                If X - Location.X >= rtBInfo.Left Then
                    btnDesplazamiento.Left = X - Location.X
                    Dim iDiff As Integer = C_Tope_Info - btnDesplazamiento.Left
                    rtBInfo.Width = C_Tamaño_Info - iDiff
                    bordeInfo.Width = C_Tamaño_BordeInfo - iDiff
                    Dim iAncho = pnDisplay.Left
                    pnDisplay.Left = btnDesplazamiento.Left + btnDesplazamiento.Width

                    iAncho -= pnDisplay.Left
                    pnDisplay.Width += iAncho
                    ' Marks the gesture as a drag so the MouseClick raised on release does not
                    ' also toggle the panel.
                    bYaDesplazado = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' bYaDesplazado records that the current press moved the sash, and bDesplazarbarra that the
    ''' button is held; MouseDown sets them to False and True, and MouseUp clears bDesplazarbarra.
    ''' </summary>
    Private bYaDesplazado As Boolean
    Private bDesplazarbarra As Boolean
    Private Sub btnDesplazamiento_MouseDown(sender As Object, e As MouseEventArgs) Handles btnDesplazamiento.MouseDown
        bYaDesplazado = False
        bDesplazarbarra = True
    End Sub

    Private Sub btnDesplazamiento_MouseUp(sender As Object, e As MouseEventArgs) Handles btnDesplazamiento.MouseUp
        bDesplazarbarra = False
    End Sub

    ''' <summary>
    ''' Restores both pickers to the widest bounds. It runs before a period narrows them, so the
    ''' previous period's limits never block the new ones, and again when the options panel opens.
    ''' </summary>
    Private Sub restablecerFechas()
        dtpDesdeFecha.MaxDate = (Date.Parse(FechaMaxima))
        dtpDesdeFecha.MinDate = (Date.Parse(FechaMinima))
        dtpHastaFecha.MaxDate = (Date.Parse(FechaMaxima))
        dtpHastaFecha.MinDate = (Date.Parse(FechaMinima))
    End Sub
    ''' <summary>
    ''' Con lo malo que soy con las expresiones regulares...
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmbPeriodoTributario_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPeriodoTributario.LostFocus
        ' This runs on LostFocus. The period text is either a date, covering through its month's
        ' day count minus one day later, or date--month, covering through the last day of that
        ' month in the date's year. Example: a suffix of 2 in a non-leap year ends on day 28 of
        ' month 2.
        restablecerFechas()
        If cmbPeriodoTributario.SelectedItem IsNot Nothing AndAlso Not String.IsNullOrEmpty(cmbPeriodoTributario.Text) Then
            Dim sCadenaTexto As String = CStr(cmbPeriodoTributario.SelectedItem)

            Dim sDiaSegundo As String
            If sCadenaTexto.Contains("--") Then
                sDiaSegundo = sCadenaTexto.Substring(sCadenaTexto.IndexOf("--") + 2)
                sCadenaTexto = sCadenaTexto.Substring(0, sCadenaTexto.IndexOf("--"))
            End If
            Dim dDesde As Date = CDate(sCadenaTexto)
            Dim DDia As Integer, dHasta As Date
            If Not String.IsNullOrEmpty(sDiaSegundo) AndAlso Integer.TryParse(sDiaSegundo, DDia) Then
                dHasta = New Date(dDesde.Year, DDia, Date.DaysInMonth(dDesde.Year, DDia))
            Else
                ' Adds the month's length minus one, so a start on day 1 of a 30-day month ends on
                ' day 30; a later start day runs into the next month.
                dHasta = dDesde.AddDays(Date.DaysInMonth(dDesde.Year, dDesde.Month) - 1)
            End If
            ' Each bound is applied only when it lies strictly inside the constant range. MinDate
            ' is set on both pickers before Value, so the new value stays within range.
            If Date.Compare(dDesde, (FechaMinima)) > 0 AndAlso Date.Compare(dDesde, (FechaMaxima)) < 0 Then
                dtpDesdeFecha.MinDate = dDesde
                dtpHastaFecha.MinDate = dDesde
                dtpDesdeFecha.Value = dDesde
            End If
            If Date.Compare(dHasta, FechaMinima) > 0 AndAlso Date.Compare(dHasta, FechaMaxima) < 0 Then
                dtpDesdeFecha.MaxDate = dHasta
                dtpHastaFecha.MaxDate = dHasta
                dtpHastaFecha.Value = dHasta
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects the Tags of ticked rows into an Integer array; with none ticked nothing happens.
    ''' Opening runs on its own background STA thread, which receives the array as its start
    ''' argument.
    ''' </summary>
    Private Sub btnAbrir_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAbrir.Click

        'Aqui el tema de abrir Seleccionados

        Dim documentosAAbrir() As Integer
        Dim j As Integer = 0
        For Each dgvr As DataGridViewRow In dgvResultados.Rows
            If dgvr.Cells(dgvr.Cells.Count - 1).Value = True Then
                ReDim Preserve documentosAAbrir(j)
                documentosAAbrir(j) = dgvr.Tag
                j += 1
            End If
        Next

        If documentosAAbrir Is Nothing Then Exit Sub

        'Lanzamos el hilo a pelo.
        Dim thread As New Threading.Thread(AddressOf AbrirResultado2)
        thread.SetApartmentState(Threading.ApartmentState.STA)
        thread.IsBackground = True
        thread.Start(documentosAAbrir)
    End Sub

    ''' <summary>
    ''' Deletes each ticked row's document through its CResultado, found by Tag. Only a return above
    ''' 1 is treated as an error, so 0 and 1 are not. The search is then re-run so the grid reflects
    ''' the deletions.
    ''' </summary>
    Private Sub btnEliminar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEliminar.Click
        For Each dgvr As DataGridViewRow In dgvResultados.Rows
            If dgvr.Cells(dgvr.Cells.Count - 1).Value = True Then
                Dim rsl As DLLCOM.CResultado = Resultados.item(CInt(dgvr.Tag))
                Dim r As Integer = rsl.EliminarDocumento 'borrar carchivo pdf y lineasFactura y archivo de factura En Cola
                If r > 1 Then
                    CUserFact.MensajesError = rsl.UltimaExcepcion
                    M_Global.MostrarErrores()
                End If
            End If
        Next
        HacerClickEnBuscar()
    End Sub

    ''' <summary>
    ''' Mirrors the NIF combo's choice into the name combo, matching by object reference, and only
    ''' while the name combo is hidden and disabled. During construction it syncs even if
    ''' ComboProveedor is hidden.
    ''' </summary>
    Private Sub ComboProveedor_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboProveedor.SelectedIndexChanged
        'Hay que seleccionar el nombre en consecuencia.
        If ComboProveedor.SelectedItem IsNot Nothing Then
            Dim prov As DLLCOM.CProveedor = CType(ComboProveedor.SelectedItem, DLLCOM.CProveedor)
            If bInicializando OrElse ComboProveedor.Visible Then
                If Not comboProveedorNombre.Visible And Not comboProveedorNombre.Enabled Then
                    For Each provNom As ItemEmpresa In comboProveedorNombre.Items
                        If CType(provNom.Empresa, CProveedor) Is prov Then
                            comboProveedorNombre.SelectedItem = provNom
                        End If
                    Next
                End If
            End If
        End If
    End Sub


#End Region

    ''' <summary>
    ''' Clicks on the label or its rectangle behave like the menu button.
    ''' </summary>
    Private Sub Nombre_Nif_click(ByVal sen As System.Object, ByVal e As System.EventArgs) Handles rctNombreNif.Click, lbNombreNif.Click
        Button1_Click(sen, e)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNombreNif.Click

        ' The menu appears just right of the info panel and the label, so its position follows
        ' rtBInfo's current width, including when the panel is collapsed.
        ctMenuXNif.Show(Me, New Point(rtBInfo.Left + rtBInfo.Width + Label3.Width, lbNombreNif.Top + lbNombreNif.Height))
    End Sub

    ''' <summary>
    ''' Toggles between NIF and name mode and saves the choice at once through GuardarCambios, so
    ''' the constructor restores it the next time.
    ''' </summary>
    Private Sub PorNombreToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmnPorNombre.Click
        If ComboProveedor.Visible Then
            ComboProveedor.Visible = False
            ComboProveedor.Enabled = False
            lbNombreNif.Text = "Nombre"
            tsmnPorNombre.Text = "Por Nif"
            comboProveedorNombre.Visible = True
            comboProveedorNombre.Enabled = True
            comboProveedorNombre.Focus()
            CUserFact.m_Configuracion.MostrarPorNombre = 1
            CUserFact.m_Configuracion.GuardarCambios()
        Else
            PatternProveedor = ""
            ComboProveedor.Visible = True
            ComboProveedor.Enabled = True
            ComboProveedor.Focus()
            lbNombreNif.Text = "NIF"
            tsmnPorNombre.Text = "Por Nombre"
            comboProveedorNombre.Visible = False
            comboProveedorNombre.Enabled = False
            CUserFact.m_Configuracion.MostrarPorNombre = 0
            CUserFact.m_Configuracion.GuardarCambios()
        End If
    End Sub

    ''' <summary>
    ''' Typed text that selected no item becomes the wildcard pattern used by buscar; picking a real
    ''' item or leaving the box empty clears the pattern, so the NIF filter is used.
    ''' </summary>
    Private Sub comboProveedorNombre_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboProveedorNombre.LostFocus
        If comboProveedorNombre.SelectedItem Is Nothing AndAlso Not String.IsNullOrEmpty(comboProveedorNombre.Text) Then
            PatternProveedor = comboProveedorNombre.Text
        Else
            PatternProveedor = ""
        End If
    End Sub

    ''' <summary>
    ''' Mirrors a name selection into the hidden NIF combo, whose text buscar reads as the provider
    ''' filter.
    ''' </summary>
    Private Sub comboProveedorNombre_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles comboProveedorNombre.SelectedIndexChanged
        If comboProveedorNombre.Visible Then
            If comboProveedorNombre.SelectedItem IsNot Nothing Then
                Dim prov As DLLCOM.CProveedor = CType(CType(comboProveedorNombre.SelectedItem, ItemEmpresa).Empresa, CProveedor)
                If Not ComboProveedor.Visible And Not ComboProveedor.Enabled Then
                    ComboProveedor.SelectedItem = prov
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Calls M_Global.terminarEsperaPlain once the form has been shown for the first time.
    ''' </summary>
    Private Sub FrmBusquedaAvanzada_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        M_Global.terminarEsperaPlain()
    End Sub

    Private Sub pctAyuda_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PctAyuda.Click
        ' Opens the search manual through M_Global.MostrarAyuda, then resets the hover styling
        ' that MouseEnter set.
        M_Global.MostrarAyuda("Manuales\" & "3.- Busqueda Documentos.pdf")
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub pctAyuda_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PctAyuda.MouseEnter
        PctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)
        PctAyuda.BorderStyle = BorderStyle.FixedSingle
        PctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PctAyuda.MouseLeave
        PctAyuda.BackColor = Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub
    ''' <summary>
    ''' Escape ends this thread's message loop instead of closing the form, the same as FormClosing.
    ''' F1 opens help; Nothing converts to False, so the key still goes on to normal processing.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Escape
                Application.ExitThread()
                Return True
            Case Keys.F1
                pctAyuda_Click(PctAyuda, New EventArgs)
                Return Nothing
            Case Else
                Return MyBase.ProcessDialogKey(keyData)
        End Select

    End Function

    ''' <summary>
    ''' Writes every entry of Resultados, not just the ticked or shown rows, to Resultados.csv in
    ''' the export folder, overwriting it, then opens the file through the shell. Fields are
    ''' separated by semicolons, and amounts use '.' as the decimal mark whatever the culture.
    ''' </summary>
    Private Sub btnMostrarCSV_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMostrarCSV.Click
        Try
            If Resultados Is Nothing Then Exit Sub

            ' Header columns: six fixed fields, three base and tax pairs, exempt base, suplidos,
            ' retention, total, two dates, and a trailing column for extra data.
            Dim texto As String = "Cuenta de Explotacion;Fecha;Periodo;Proveedor; NIF Proveedor;Numero Documento; base Imponible (%); impuesto; base imponible (%); impuesto; base imponible (%); impuesto; base exenta; suplidos; retencion; total; fecha digitalizacion; fecha registro; Otros" & vbNewLine
            If CUserFact.m_CuentasExplotacion Is Nothing Then CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()

            ' With more than 100 results a marquee is shown, and it is ended at the close of the
            ' export or in the outer Catch.
            If Resultados.Count > 100 Then M_Global.ComenzarMarquesinaExportarCSV()
            For Each rsl As DLLCOM.CResultado In Resultados
                ' An unknown account code is written as the raw code instead of a name.
                If CUserFact.m_CuentasExplotacion.Item(rsl.CuentaExplotacion) Is Nothing Then
                    texto &= rsl.CuentaExplotacion & ";"
                Else
                    texto &= CUserFact.m_CuentasExplotacion.Item(rsl.CuentaExplotacion).Nombre & ";"
                End If

                If Not String.IsNullOrEmpty(rsl.Fecha) Then
                    texto &= rsl.Fecha & ";"
                Else
                    texto &= "Fecha No Registrada" & ";"
                End If

                texto &= rsl.Periodo & ";"
                texto &= M_Global.sacarNombreProveedor(rsl.Proveedor) & ";"
                texto &= rsl.Proveedor & ";"

                texto &= rsl.NumeroDocumento & ";"

                ' Amounts are written only for the three certified or electronic document types,
                ' and only when the result carries a Factura_Certificada.
                If (rsl.TipoDocumento = "Factura Certificada" OrElse rsl.TipoDocumento = "Nota de Gasto Certificada" OrElse rsl.TipoDocumento = "Factura Electrónica") AndAlso rsl.Factura_Certificada IsNot Nothing Then
                    Dim indice As Integer = 0
                    For Each rig As DLLCOM.CRegistroIva In rsl.Factura_Certificada.RegistrosIva
                        If indice > 2 Then Exit For
                        ' Each of at most three IVA records writes base(rate%);tax;. Example: base
                        ' 100, rate 21 and tax 21 give 100.00(21%);21.00;, while a rate of 10.5
                        ' keeps 10.50 because only a trailing .00 is removed. The comma-to-dot
                        ' Replace runs first.
                        texto &= Format(Math.Round(rig.BaseImponible, 2), "0.00").Replace(",", ".") & "(" & Format(Math.Round(rig.Tipo, 2), "0.00").Replace(",", ".").Replace(".00", "") & "%);"
                        texto &= Format(Math.Round(rig.IVA, 2), "0.00").Replace(",", ".") & ";"
                        indice += 1
                    Next

                    ' Fills each missing record with two empty fields: one record leaves indice at
                    ' 1, so ';;' is added twice.
                    For i As Integer = indice To 2
                        texto &= ";;"
                    Next


                    ' Exempt base, suplidos and retention are left empty when zero or negative.
                    If rsl.Factura_Certificada.BaseExenta > 0 Then
                        texto &= Format(Math.Round(rsl.Factura_Certificada.BaseExenta, 2), "0.00").Replace(",", ".") & ";"
                    Else
                        texto &= ";"

                    End If


                    If rsl.Factura_Certificada.Suplidos > 0 Then
                        texto &= Format(Math.Round(rsl.Factura_Certificada.Suplidos, 2), "0.00").Replace(",", ".") & ";"
                    Else
                        texto &= ";"

                    End If

                    If rsl.Factura_Certificada.Retencion > 0 Then
                        texto &= Format(Math.Round(rsl.Factura_Certificada.Retencion, 2), "0.00").Replace(",", ".") & ";"
                    Else
                        texto &= ";"

                    End If



                    texto &= Format(Math.Round(rsl.Factura_Certificada.Total, 2), "0.00").Replace(",", ".") & ";"

                    ' The digitalization column is the document file's last write time; the
                    ' registration column is the index file's, located from NumOrden and the
                    ' document type.
                    Dim dia As Date = System.IO.File.GetLastWriteTime(rsl.RutaArchivo)
                    texto &= dia.ToString("dd/MM/yyyy HH:mm") & ";"

                    Dim sPathArchivoIndice As String = M_Global.rutaArchivoIndice(rsl.Factura_Certificada.NumOrden, rsl.Factura_Certificada.TipoDocumento.Tipo)
                    texto &= (System.IO.File.GetLastWriteTime(sPathArchivoIndice)).ToString("dd/MM/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture) & ";"
                Else
                    ' Ten empty fields fill the six IVA columns and the four amount columns, and
                    ' the document file's time follows.
                    texto &= ";;;;;;;;;;"


                    texto &= (System.IO.File.GetLastWriteTime(rsl.RutaArchivo)).ToString("dd/MM/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture) & ";"
                End If


                ' Extra data: each datum is written as tag=value;, except LINEASDETALLE entries,
                ' which write their extended text followed by the detail lines string.
                If rsl.Factura_Certificada IsNot Nothing Then
                    For Each dFact As DLLCOM.CDatoFactura In rsl.Factura_Certificada.Datos.ArrayDatosFactura
                        If dFact.Tipo.TextoExtendido.ToUpper.StartsWith("LINEASDETALLE") Then
                            texto &= dFact.Tipo.TextoExtendido & ";"
                            If rsl.Factura_Certificada.ColLineasDetalle IsNot Nothing Then
                                texto &= rsl.Factura_Certificada.ColLineasDetalle.LineasDetalleToString
                            End If

                        Else
                            texto &= String.Format("{0}={1}", dFact.Tipo.enXML, dFact.Valor) & ";"
                        End If
                    Next
                End If

                texto &= vbNewLine
            Next
            Try
                ' A failure to save or open the file shows a message and is logged, and the
                ' marquee is still ended afterwards.
                Dim ruta As String = IO.Path.Combine(GartaRia.M_Arrays.CreaRuta(CUserFact.m_Configuracion.RutaExportacionCSV), GartaRia.M_Arrays.adaptStrANombreFichero("Resultados.csv"))
                Dim sw As New System.IO.StreamWriter(ruta, False)
                sw.Write(texto)
                sw.Close()
                Process.Start(IO.Path.Combine(GartaRia.M_Arrays.CreaRuta(CUserFact.m_Configuracion.RutaExportacionCSV), GartaRia.M_Arrays.adaptStrANombreFichero("Resultados.csv")))

            Catch ex As Exception
                MessageBox.Show("No se ha podido guardar el CSV con los resultados" & vbNewLine & vbNewLine & "Error: " & ex.Message.ToString, "DigiFactIn", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                M_Global.Log(ex)

            End Try

            If Resultados.Count > 100 Then M_Global.terminarMarquesinaExportarCSV()
        Catch ex As Exception
            M_Global.Log(ex)
            M_Global.terminarMarquesinaExportarCSV()

        End Try

    End Sub

    ''' <summary>
    ''' Accepts values from 0 to 100 and rewrites the text as, for example, 21.00%, with the decimal
    ''' mark taken from the current culture; anything else gives a warning and empties the box.
    ''' sacarImporteIVA re-parses this text when searching.
    ''' </summary>
    Private Sub tbTipoIva_LostFocus(sender As Object, e As EventArgs) Handles tbTipoIva.LostFocus
        If Not String.IsNullOrEmpty(tbTipoIva.Text) Then
            Dim tipoIva As Double

            If Not Double.TryParse(M_Utilidades.EsNumero(tbTipoIva.Text), tipoIva) Then
                M_Global.Advertencia("El tipo de IVA ha de ser un número real comprendido entre el 0 y el 100")
                tbTipoIva.Text = ""
            Else
                If tipoIva < 0 OrElse tipoIva > 100 Then
                    M_Global.Advertencia("El tipo de IVA ha de ser un número real comprendido entre el 0 y el 100")
                    tbTipoIva.Text = ""
                Else
                    tbTipoIva.Text = Format(tipoIva, "##0.00") & "%"
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends invoices to the loaded plugins. Once the options dialog is accepted, the ticked rows
    ''' are used, or every result when none is ticked; either way only certified or electronic
    ''' document types are kept.
    ''' </summary>
    Private Sub btnEnviarPlug_Click(sender As Object, e As EventArgs) Handles btnEnviarPlug.Click
        Try
            If Resultados.Count < 1 Then
                M_Global.Advertencia("No hay documentos para enviar")
                Exit Sub
            End If
            Dim cFacturas As New DLLCOM.ColFacturas
            'viene del directorio PROCESADAS

            Dim frmOpciones As New FrmOpcEnviaraPlug
            frmOpciones.ShowDialog()
            If Not frmOpciones.botonAceptarPulsado Then Exit Sub

            Dim documentosAEnviar() As Integer
            Dim j As Integer = 0
            For Each dgvr As DataGridViewRow In dgvResultados.Rows
                If dgvr.Cells(dgvr.Cells.Count - 1).Value = True Then
                    ReDim Preserve documentosAEnviar(j)
                    documentosAEnviar(j) = dgvr.Tag
                    j += 1
                End If
            Next

            If documentosAEnviar Is Nothing Then
                For Each rs As DLLCOM.CResultado In Resultados
                    If rs.TipoDocumento = "Factura Certificada" Or rs.TipoDocumento = "Nota de Gasto Certificada" Or rs.TipoDocumento = "Factura Electrónica" Then
                        cFacturas.Add(rs.Factura_Certificada)
                    End If
                Next
            Else
                For Each doc As Integer In documentosAEnviar
                    If Resultados.item(doc).TipoDocumento = "Factura Certificada" Or Resultados.item(doc).TipoDocumento = "Nota de Gasto Certificada" Or Resultados.item(doc).TipoDocumento = "Factura Electrónica" Then
                        cFacturas.Add(Resultados.item(doc).Factura_Certificada)
                    End If
                Next
            End If

            If cFacturas Is Nothing OrElse cFacturas.Count < 1 Then
                M_Global.Advertencia("No hay documentos para enviar")
                Exit Sub
            End If

            Dim colConectores As New PririLia.ColItem
            Dim item As New PririLia.CItem
            CUserFact.oGestorPlugins.ConectoresAsociados(colConectores)
            Dim bHaycliente As Boolean = False
            ' Scans the associated connectors for one particular assembly name. If that connector
            ' is present, each invoice's e-invoice XML is exported first, unless a file named
            ' after the account NIF, provider NIF and invoice number already exists in the export
            ' folder.
            For Each item In colConectores
                Dim RutaDll As String = item.Valor.Ruta.ToString()
                Dim assemblyName As System.Reflection.AssemblyName = System.Reflection.AssemblyName.GetAssemblyName(RutaDll)
                If assemblyName.Name = "ObmezaConectEurobits" Then
                    bHaycliente = True
                    Exit For
                End If
            Next
            If bHaycliente Then
                For Each Factura As CFactura In cFacturas
                    Dim strNombreFichero = Factura.CuentaExplotacion.NIF & "-" & Factura.Proveedor.NIF & "-" & Factura.NumeroFactura & ".xml"
                    If Not IO.File.Exists(IO.Path.Combine(GartaRia.M_Arrays.CreaRuta(CUserFact.m_Configuracion.RutaExportacionFacturaE), GartaRia.M_Arrays.adaptStrANombreFichero(strNombreFichero))) Then
                        Factura.ExportarXMLFacturaE()
                    End If
                Next
            End If
            ' Sending runs in the background through IniciarEnvioBG, which receives the dialog's
            ' all-documents choice and the collected invoices.
            If colConectores IsNot Nothing AndAlso colConectores.Count > 0 Then
                'Vamos a poner en background el envío multiple
                M_Global.IniciarEnvioBG(frmOpciones.bTodosLosDocumentos, cFacturas)
            Else
                MsgBox("No hay ningún plugin cargado", MsgBoxStyle.Exclamation, "No se ha podido realizar el envío")
            End If

            cFacturas.Clear()
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the configured title, the icon file (relative to the program's folder) and the
    ''' background colour. Any failure is logged, and the settings after it in the block are
    ''' skipped.
    ''' </summary>
    Private Sub FrmBusquedaAvanzada_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = CUserFact.m_Configuracion.NombrePrograma & " Búsqueda Documentos"
        Dim rutaDigiFactIn As String = M_Utilidades.PathDigiFactIn()
        Try
            Dim pathIcon As String = System.IO.Path.Combine(rutaDigiFactIn, CUserFact.m_Configuracion.Icono)
            Dim icon As New System.Drawing.Icon(pathIcon)
            Me.Icon = icon
            Dim converter As New ColorConverter

            Me.BackColor = CType(converter.ConvertFromString(CUserFact.m_Configuracion.ColorDeFondo), Color)
        Catch ex As Exception
            M_Global.Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the administrative centre list for the chosen account. When the account has
    ''' centres, the first entry is the buscador's filter value for documents without a centre,
    ''' followed by the centre names. The centre controls are enabled for any selected account, even
    ''' one with no centres.
    ''' </summary>
    Private Sub cmbCuentasExplotacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbCuentasExplotacion.SelectedIndexChanged
        cmbCentroAdm.SelectedIndex = -1
        If cmbCentroAdm.Items.Count > 0 Then cmbCentroAdm.Items.Clear()
        If cmbCuentasExplotacion.SelectedItem IsNot Nothing Then
            Dim ce As CCuentaExplotacion = CUserFact.m_CuentasExplotacion.Item(cmbCuentasExplotacion.SelectedItem.Empresa.NIF)
            If ce IsNot Nothing AndAlso ce.Centros IsNot Nothing AndAlso ce.Centros.Length > 0 Then
                cmbCentroAdm.Items.Add(buscador.FiltroDocsSinCentroAdministrativo)
                For Each cca As CCuentaExplotacion.CCentro In ce.Centros
                    cmbCentroAdm.Items.Add(cca.NombreCentro)
                Next
            End If

            lbCentroAdm.Enabled = True
            cmbCentroAdm.Enabled = True
            btnLimpiarCentroAdm.Enabled = True
        Else

            lbCentroAdm.Enabled = False
            cmbCentroAdm.Enabled = False
            btnLimpiarCentroAdm.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Typed text that matched no account leaves SelectedItem as Nothing, so the centre list is
    ''' cleared and its controls disabled.
    ''' </summary>
    Private Sub cmbCuentasExplotacion_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles cmbCuentasExplotacion.Validated
        If cmbCuentasExplotacion.SelectedItem IsNot Nothing Then
            lbCentroAdm.Enabled = True
            cmbCentroAdm.Enabled = True
            btnLimpiarCentroAdm.Enabled = True
        Else
            cmbCentroAdm.SelectedIndex = -1
            If cmbCentroAdm.Items.Count > 0 Then cmbCentroAdm.Items.Clear()
            lbCentroAdm.Enabled = False
            cmbCentroAdm.Enabled = False
            btnLimpiarCentroAdm.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' Ticked stores RecargarBusqueda 0 and unticked stores 1, saved immediately.
    ''' </summary>
    Private Sub chkNoRecargarBusqueda_CheckedChanged(sender As Object, e As EventArgs) Handles chkNoRecargarBusqueda.CheckedChanged
        CUserFact.m_Configuracion.RecargarBusqueda = IIf(chkNoRecargarBusqueda.Checked, 0, 1)
        CUserFact.m_Configuracion.GuardarCambios()
    End Sub

    ''' <summary>
    ''' Closing is always cancelled; this thread's message loop is ended instead, the same as
    ''' Escape.
    ''' </summary>
    Private Sub FrmBusquedaAvanzada_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        e.Cancel = True
        Application.ExitThread()
    End Sub

    Private Sub pnDisplay_Paint(sender As Object, e As PaintEventArgs) Handles pnDisplay.Paint

    End Sub
End Class
