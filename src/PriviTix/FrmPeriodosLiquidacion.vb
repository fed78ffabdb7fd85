' Windows Forms screen that shows the settlement periods of the chosen operating account in three
' grids by state (open "0", closed "1", semi-closed "-1"), lists the invoices of the selected
' period, and signs, re-signs, exports to CSV, opens, deletes or sends documents through plugins.
' Changing the account, the tab or the document type calls cargarPeriodos, which refills the
' period grids and starts HiloCargarFacturas on a background STA thread for the first row. That
' thread asks the period for its invoices and passes each result to AddToRejillaFacturas, which
' marshals onto the UI thread and fills one of two invoice grids chosen by
' bAlternadoFacturasAbiertas. The shared flags bEnAnteProceso and EnProceso, together with
' PeriodoEnProgreso.DetenBusqueda, make a new load request stop the running search and wait for it
' before starting. Signing goes through Firmar and then PeriodoCerradoCorrecto, which can show a
' wait form on its own thread, synchronized with the MarquesinaCreada event.
Option Explicit On

Imports System.IO
Imports System.Collections.Generic
Imports System.Text
Imports iTextSharp.text.pdf
Imports PriviTix.DLLCOM
Imports System.Reflection
Imports System.IO.Packaging
Imports System.Threading
Imports System.Xml
Imports PririLia
Imports GartaRia

Friend Class FrmPeriodosLiquidacion
    ''' <summary>
    ''' Periods of the selected account as last loaded by cargarPeriodos; when bEnReApertura is set,
    ''' cargarPeriodos reuses this collection instead of fetching it again.
    ''' </summary>
    Private Periodos As DLLCOM.ColPeriodosLiquidacion
    Public NoPuedeCerrar As Boolean

    ''' <summary>
    ''' Delegate types used to re-enter methods on the UI thread through Invoke when they are called
    ''' from worker threads.
    ''' </summary>
    Private Delegate Sub _addtorejilla(ByVal resfactura As CResultado)
    Private Delegate Sub _generico()
    Private Delegate Sub _CambiarEstiloBarraProgreso(ByVal bMarquesina As Boolean)
    ''' <summary>
    ''' When true, cargarPeriodos redraws the grids from the periods already held instead of asking
    ''' CUserFact for them again.
    ''' </summary>
    Private bEnReApertura As Boolean
    Private iniciado As Boolean
    ''' <summary>
    ''' Set while a load of invoices has been requested and not yet finished; HiloPreCargarFacturas
    ''' waits on it and the finally block of HiloCargarFacturas clears it.
    ''' </summary>
    Private bEnAnteProceso As Boolean
    ''' <summary>
    ''' True only while HiloCargarFacturas is fetching invoices; a newer load waits for it to drop
    ''' before starting.
    ''' </summary>
    Private EnProceso As Boolean
    Private bPararProceso As Boolean
    ''' <summary>
    ''' Selects which of the two invoice grids is current (dgvFactAbiertas2 when true,
    ''' dgvFactAbiertas when false); each new load flips it, and the open, delete and resend buttons
    ''' read the current grid through it.
    ''' </summary>
    Private bAlternadoFacturasAbiertas As Boolean
    ''' <summary>
    ''' Period whose invoices are being fetched; setting its DetenBusqueda asks its running search
    ''' to stop so a newer request can start.
    ''' </summary>
    Private PeriodoEnProgreso As CPeriodoLiquidacion
    Private MarquesinaEnviarAPlugins As FrmEsperaEnviarAPlugins
    ''' <summary>
    ''' Lock held by HiloPreCargarFacturas so that checking and setting bEnAnteProceso happen as one
    ''' step when several cell-enter threads race.
    ''' </summary>
    Private ReadOnly BloqueoAnteProceso As New Object
    ''' <summary>
    ''' Signalled by the wait form's Shown event, so ComenzarMarquesinaEnviarAPlugins returns only
    ''' once the form is on screen.
    ''' </summary>
    Private ReadOnly MarquesinaCreada As New ManualResetEvent(False)


    Public Sub New()
        InitializeComponent()

        ' FacturasONotas = 1 goes with index 0 of cmbTipoDocumento, the same mapping its
        ' SelectedIndexChanged handler applies.
        CUserFact.m_Configuracion.FacturasONotas = 1
        cmbTipoDocumento.SelectedIndex = 0

        Try


            System.Windows.Forms.Application.EnableVisualStyles()

            ' Providers and operating accounts are cached in shared CUserFact fields and fetched
            ' only when still Nothing, so reopening the form reuses them.
            If CUserFact.m_Proveedores Is Nothing Then
                CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
            End If
            If CUserFact.m_CuentasExplotacion Is Nothing Then
                CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion
            End If

            ' Filling and selecting in the account combo raises its SelectedIndexChanged, which is
            ' what first loads the periods.
            recargarComboCuentasExplotacion()

            ' The help text is an RTF string resource; it is turned into UTF-8 bytes so the
            ' RichTextBox can load it from a stream.
            Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(My.Resources.FirmarPeriodos)
            Dim rtf As New MemoryStream(buffer)

            rtBInfo.LoadFile(rtf, RichTextBoxStreamType.RichText)

            If CUserFact.m_Configuracion.MostrarInfo = 0 Then 'debe ocultar la caja de información
                ' Simulates a left click on the splitter button to collapse the info panel; the
                ' click handler only toggles when no drag has happened, which holds at start-up.
                btnDesplazamiento_MouseClick(Me, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
            End If

            cmbCuentasExplotacion.SelectionLength = 0

            btnReenviarPlugin.Visible = False
            If CUserFact.m_Configuracion.ExtenderPlugins = 0 Then
                btnEnviarPlug.Enabled = False
            Else

                ' Each connector's Ruta is read as an assembly file, and the resend button appears
                ' only when one of those assemblies has the matching name (compared in upper
                ' case).
                Dim conectores As New ColItem
                Dim conector As New CItem

                CUserFact.oGestorPlugins.ConectoresAsociados(conectores)

                For Each conector In conectores

                    Dim buff As String = conector.Valor.Ruta.ToString

                    ' GetAssemblyName throws for a missing file or a file that is not an assembly;
                    ' the outer Catch logs it and the remaining connectors are not checked.
                    Dim an As AssemblyName =
                                           AssemblyName.GetAssemblyName(buff)

                    If an.Name.ToUpper = "NTNTHEREFOREPLUGIN" Then
                        btnReenviarPlugin.Visible = True
                        Exit For
                    End If
                Next
            End If


        Catch ex As System.Exception
            M_Global.Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' carga las cuentas de explotación en el combo
    ''' </summary>
    Private Sub cargarCuentasExplotacion()

        ' Rebuilds the combo from CUserFact.m_CuentasExplotacion, wrapping each account in an
        ' ItemEmpresa; with exactly one account it is selected at once.
        If cmbCuentasExplotacion.Items.Count > 0 Then
            cmbCuentasExplotacion.Items.Clear()
        End If

        For Each cue As CCuentaExplotacion In CUserFact.m_CuentasExplotacion
            cmbCuentasExplotacion.Items.Add(New ItemEmpresa(cue))
        Next

        If cmbCuentasExplotacion.Items.Count = 1 Then
            cmbCuentasExplotacion.SelectedIndex = 0
        End If

    End Sub
    ''' <summary>
    ''' cambia el contenido de la interfaz gráfica con el listado completo de cuentas de explotación
    ''' </summary>
    Private Sub recargarComboCuentasExplotacion()
        cargarCuentasExplotacion()

        ' With a session account, the matching item is found by object identity, not by NIF, and
        ' the combo is locked so the user stays on that account.
        If Not CUserFact.CuentaSesion Is Nothing Then
            For Each cue As ItemEmpresa In cmbCuentasExplotacion.Items
                If (CType(cue.Empresa, CCuentaExplotacion) Is CUserFact.CuentaSesion) Then
                    cmbCuentasExplotacion.SelectedItem = cue
                    cmbCuentasExplotacion.SelectionLength = 0
                    Exit For
                End If
            Next
            cmbCuentasExplotacion.Enabled = False
        Else
            Dim result As Boolean
            If Not CUserFact.m_Configuracion.CuentaPorDefecto Is Nothing Then
                ' The default account is searched by NIF only when there are two or more items,
                ' because a single item was already selected by cargarCuentasExplotacion.
                If Not cmbCuentasExplotacion.Items Is Nothing AndAlso cmbCuentasExplotacion.Items.Count > 1 Then
                    For Each cue As ItemEmpresa In cmbCuentasExplotacion.Items
                        If cue.Empresa.NIF = CUserFact.m_Configuracion.CuentaPorDefecto Then
                            cmbCuentasExplotacion.SelectedItem = cue
                            result = True
                            Exit For
                        End If
                    Next
                End If
            End If
            ' If there is no default account or it was not found, the first account is used, so
            ' any non-empty combo ends with a selection.
            If Not result AndAlso cmbCuentasExplotacion.Items.Count > 0 Then
                cmbCuentasExplotacion.SelectedIndex = 0
            End If
            ' In the UsuarioFirmante management mode the user cannot switch accounts even without
            ' a session account.
            If CUserFact.m_Configuracion.TipoGestion = ETipoGestion.UsuarioFirmante Then
                cmbCuentasExplotacion.Enabled = False
            End If
        End If

        cmbCuentasExplotacion.SelectionLength = 0

    End Sub

    ''' <summary>
    ''' carga los períodos de liquidación del componente
    ''' </summary>
    Private Sub cargarPeriodos()
        ' Called from worker threads too (AbrirResultado2, AbrirResultado), so it re-runs itself
        ' on the UI thread through Invoke.
        If Me.InvokeRequired Then
            Dim d As New _generico(AddressOf cargarPeriodos)
            Me.Invoke(d)
        Else

            Try

                dgvPeriodos.Rows.Clear()

                dgvPeriodosCerrados.Rows.Clear()
                dgvPeriodosSemiCerrados.Rows.Clear()

                If Not bEnReApertura Then

                    ' With an empty combo there is no selected account, and Periodos keeps
                    ' whatever it held before.
                    If cmbCuentasExplotacion.Items.Count > 0 Then
                        Periodos =
                            CUserFact.ObtenerPeriodos(CType(CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa).Empresa,
                                                            CCuentaExplotacion))
                    End If

                End If

                ' An exception on one period is logged, so the rest of the periods are still
                ' listed.
                For Each periodo As CPeriodoLiquidacion In Periodos
                    Try

                    Dim facts, facts_nover, facts_abiertas As Integer

                    ' CalculoFacturas fills the three counters by reference: total invoices, open
                    ' invoices and unverified invoices.
                    periodo.CalculoFacturas(facts, facts_abiertas, facts_nover)

                    ' Estado decides the grid: "0" open, "1" closed, "-1" semi-closed; a period
                    ' with any other state is not listed. The Tag of each row keeps the period for
                    ' the button handlers.
                    Select Case periodo.Estado


                        Case "0"

                            dgvPeriodos.Rows.Add(periodo.Fecha, facts, facts_nover)

                            dgvPeriodos.Rows(dgvPeriodos.Rows.Count - 1).Tag = periodo

                        Case "1"
                            Try
                                ' A closed period whose signature fails to verify is still listed,
                                ' shown in white bold on red so it stands out.
                                Dim bCorrecto As Boolean = periodo.VerificarFirma
                                    dgvPeriodosCerrados.Rows.Add(periodo.Fecha, facts, IIf(bCorrecto, "Firma Correcta", "Firma Errónea"))

                                    If Not bCorrecto Then

                                        dgvPeriodosCerrados.Rows(dgvPeriodosCerrados.Rows.Count - 1).DefaultCellStyle.BackColor = System.Drawing.Color.Red
                                        dgvPeriodosCerrados.Rows(dgvPeriodosCerrados.Rows.Count - 1).DefaultCellStyle.ForeColor = System.Drawing.Color.White
                                        dgvPeriodosCerrados.Rows(dgvPeriodosCerrados.Rows.Count - 1).DefaultCellStyle.Font = New Font("Verdana", 9, FontStyle.Bold)

                                    End If

                                    dgvPeriodosCerrados.Rows(dgvPeriodosCerrados.Rows.Count - 1).Tag = periodo

                                Catch ex As Exception
                                M_Global.Log(ex.ToString)
                            End Try

                        Case "-1"

                            ' The last count column is total minus open, e.g. 12 invoices with 3
                            ' still open shows 9.
                            dgvPeriodosSemiCerrados.Rows.Add(periodo.Fecha, facts, facts_nover, facts_abiertas, facts - facts_abiertas)

                            dgvPeriodosSemiCerrados.Rows(dgvPeriodosSemiCerrados.Rows.Count - 1).Tag = periodo

                    End Select
                    Catch ex As Exception
                        M_Global.Log(ex.ToString)

                    End Try


                Next

                dgvFactAbiertas.Rows.Clear()
                dgvFactAbiertas2.Rows.Clear()
                ' After the period grids are rebuilt, the first row of the visible tab is selected
                ' and its invoices are loaded in the background.
                iniciado = True
                Try

                    Dim dgv As DataGridView

                    ' Tab index maps to grid: 0 open, 1 closed, 2 semi-closed.
                    Select Case tbPeriodos.SelectedIndex
                        Case 0
                            dgv = dgvPeriodos
                        Case 1
                            dgv = dgvPeriodosCerrados
                        Case 2
                            dgv = dgvPeriodosSemiCerrados
                    End Select

                    If dgv.Rows.Count > 0 Then
                        dgv.Rows(0).Cells(0).Selected = True
                        ' The flag is raised before the thread starts, so a cell-enter thread
                        ' running at the same time finds a load pending and does not start a
                        ' second one.
                        bEnAnteProceso = True
                        Dim per As CPeriodoLiquidacion = CType(dgv.Rows(dgv.SelectedCells(0).RowIndex).Tag, CPeriodoLiquidacion)
                        Dim t As New Thread(AddressOf HiloCargarFacturas)

                        t.IsBackground = True
                        t.SetApartmentState(ApartmentState.STA)
                        ' The thread receives {period, clicked column}; column 0 falls to the Case
                        ' Else of HiloCargarFacturas, which lists all invoices of the period.
                        t.Start(New Object() {per, dgv.SelectedCells(0).ColumnIndex})
                    End If
                Catch ex As System.Exception
                    M_Global.Log(ex.ToString)

                End Try

            Catch ex As System.Exception
                M_Global.Log(ex.ToString)
            End Try
        End If

    End Sub

    Private Sub CambiaIndiceComboCuentaEx(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCuentasExplotacion.SelectedIndexChanged
        ' During Items.Clear the selection becomes empty, and the reload is skipped until an
        ' account is selected again.
        If cmbCuentasExplotacion.SelectedItem IsNot Nothing Then
            cargarPeriodos()
        End If
    End Sub

    ''' <summary>
    ''' Does the same as the end of cargarPeriodos for the newly selected tab: clears both invoice
    ''' grids and loads the invoices of that tab's first period.
    ''' </summary>
    Private Sub CambiaIndicetbPeriodos(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbPeriodos.SelectedIndexChanged
        Try


            dgvFactAbiertas.Rows.Clear()
            dgvFactAbiertas2.Rows.Clear()

            Try

                Dim dgv As DataGridView
                Dim tabcont As System.Windows.Forms.TabControl = CType(sender, TabControl)

                Select Case tabcont.SelectedIndex
                    Case 0
                        dgv = dgvPeriodos
                    Case 1
                        dgv = dgvPeriodosCerrados
                    Case 2
                        dgv = dgvPeriodosSemiCerrados
                End Select

                If dgv.Rows.Count > 0 Then
                    dgv.Rows(0).Cells(0).Selected = True
                    bEnAnteProceso = True
                    Dim per As CPeriodoLiquidacion = CType(dgv.Rows(dgv.SelectedCells(0).RowIndex).Tag, CPeriodoLiquidacion)
                    Dim t As New Thread(AddressOf HiloCargarFacturas)

                    t.IsBackground = True
                    t.SetApartmentState(ApartmentState.STA)
                    t.Start(New Object() {per, dgv.SelectedCells(0).ColumnIndex})
                End If
            Catch ex As System.Exception
                M_Global.Log(ex.ToString)

            End Try
        Catch

        End Try
    End Sub



    ''' <summary>
    ''' Toggles the check box column (index 3) of the open periods grid; an empty cell counts as
    ''' unchecked, so the first click sets it to True. The buttons read this box as the row's last
    ''' cell.
    ''' </summary>
    Private Sub ClicEnCeldaPeriodosAbiertos(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPeriodos.CellContentClick
        If dgvPeriodos.SelectedCells(0).ColumnIndex = 3 Then
            If Not dgvPeriodos.SelectedCells(0).Value Is Nothing Then
                dgvPeriodos.SelectedCells(0).Value = Not dgvPeriodos.SelectedCells(0).Value
            Else
                dgvPeriodos.SelectedCells(0).Value = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same toggle for the semi-closed grid, whose check box is column 5 after its five count
    ''' columns.
    ''' </summary>
    Private Sub ClicEnCeldaPeriodosSemicerrados(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPeriodosSemiCerrados.CellContentClick
        If dgvPeriodosSemiCerrados.SelectedCells(0).ColumnIndex = 5 Then
            If Not dgvPeriodosSemiCerrados.SelectedCells(0).Value Is Nothing Then
                dgvPeriodosSemiCerrados.SelectedCells(0).Value = Not dgvPeriodosSemiCerrados.SelectedCells(0).Value
            Else
                dgvPeriodosSemiCerrados.SelectedCells(0).Value = True
            End If
        End If
    End Sub
    Private Sub ClicEnCeldaPeriodosCerrados(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPeriodosCerrados.CellContentClick
        If dgvPeriodosCerrados.SelectedCells(0).ColumnIndex = 3 Then
            If Not dgvPeriodosCerrados.SelectedCells(0).Value Is Nothing Then
                dgvPeriodosCerrados.SelectedCells(0).Value = Not dgvPeriodosCerrados.SelectedCells(0).Value
            Else
                dgvPeriodosCerrados.SelectedCells(0).Value = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared by both invoice grids; column 4 is the check box read as the last cell by the open,
    ''' delete and resend handlers.
    ''' </summary>
    Private Sub ClicEnCeldaFactura(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvFactAbiertas.CellContentClick, dgvFactAbiertas2.CellContentClick
        If CType(sender, DataGridView).SelectedCells(0).ColumnIndex = 4 Then
            If Not CType(sender, DataGridView).SelectedCells(0).Value Is Nothing Then
                CType(sender, DataGridView).SelectedCells(0).Value = Not CType(sender, DataGridView).SelectedCells(0).Value
            Else
                CType(sender, DataGridView).SelectedCells(0).Value = True
            End If
        End If


    End Sub

    ''' <summary>
    ''' Envia a visualizar los documentos marcados
    ''' </summary>
    ''' <param name="sender">objeto que procesa el evento</param>
    ''' <param name="e">argumentos del evento</param>
    Private Sub ClicEnbtnAbrir(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbrir.Click
        Dim t As Thread
        Dim resultados As CResultado()
        Dim nres As Integer = 0
        Dim dgv As DataGridView
        ' Only the current invoice grid is read; the hidden one may still hold rows from an
        ' earlier load.
        If bAlternadoFacturasAbiertas Then
            dgv = dgvFactAbiertas2
        Else
            dgv = dgvFactAbiertas
        End If
        For Each row As DataGridViewRow In dgv.Rows

            ' A cell with no value compares as False, so only rows ticked by the user are taken;
            ' the array grows by one element per ticked row.
            If row.Cells(row.Cells.Count - 1).Value = True Then
                ReDim Preserve resultados(nres)
                resultados(nres) = CType(row.Tag, CResultado)
                nres += 1
            End If
        Next

        ' With no ticked rows the array stays Nothing and nothing is opened; otherwise the
        ' documents are shown one after another on a background STA thread.
        If Not resultados Is Nothing Then
            t = New Thread(AddressOf AbrirResultado2)
            t.SetApartmentState(ApartmentState.STA)
            t.IsBackground = True
            t.Start(resultados)
        End If
    End Sub
    ''' <summary>
    ''' Elimina el documento
    ''' </summary>
    ''' <param name="sender">objeto que procesa el evento</param>
    ''' <param name="e">argumentos del evento</param>
    Private Sub ClicEnbtnEliminar(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click
        Dim dgv As DataGridView
        If bAlternadoFacturasAbiertas Then
            dgv = dgvFactAbiertas2
        Else
            dgv = dgvFactAbiertas
        End If
        For Each row As DataGridViewRow In dgv.Rows

            If row.Cells(row.Cells.Count - 1).Value = True Then
                Dim facthandler As CResultado = CType(row.Tag, CResultado)
                ' EliminarDocumento returns a code where only values above 1 are shown as errors;
                ' the periods are reloaded afterwards so counts and grids reflect the deletion.
                Dim nretorno As Integer = facthandler.EliminarDocumento
                If nretorno > 1 Then
                    CUserFact.MensajesError = facthandler.UltimaExcepcion
                    M_Global.MostrarErrores()
                End If
            End If
        Next
        cargarPeriodos()
    End Sub

    ''' <summary>
    ''' Realiza el cierre del período especificado
    ''' </summary>
    ''' <param name="sender">objeto que procesa el evento</param>
    ''' <param name="e">argumentos del evento</param>
    Private Sub ClicEnbtnFirmar(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirmar.Click
        Dim nrows As Integer
        For Each row As System.Windows.Forms.DataGridViewRow In dgvPeriodos.Rows
            ' Each ticked open period is confirmed one by one, with No as the default button, and
            ' signed only on Yes.
            If row.Cells(row.Cells.Count - 1).Value = True Then
                nrows += 1
                Dim periodo As CPeriodoLiquidacion = CType(row.Tag, CPeriodoLiquidacion)
                If MessageBox.Show("¿Está seguro de realizar la Firma Electronica del período """ & periodo.Fecha & """?",
                                   "DigiFactIn Cierre de Períodos de Liquidación Tributaria",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                   MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                    Firmar(periodo)
                End If
            End If
        Next

        ' The periods are reloaded only when something was ticked, even if every confirmation was
        ' answered No.
        If nrows = 0 Then

            MessageBox.Show("No se ha seleccionado ningún Periodo de Liquidación a cerrar" & vbCrLf & vbCrLf &
                            "Para seleccionar los períodos por favor haga click en la casilla de verificación de los mismos",
                            "DigiFactIn", MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
        Else
            cargarPeriodos()
        End If
    End Sub

    ''' <summary>
    ''' Re-signs each ticked semi-closed period through the same Firmar path, without asking for
    ''' confirmation first.
    ''' </summary>
    Private Sub ClicEnbtnReApertura(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReApertura.Click
        Dim nrows As Integer
        For Each row As System.Windows.Forms.DataGridViewRow In dgvPeriodosSemiCerrados.Rows
            If row.Cells(row.Cells.Count - 1).Value = True Then
                nrows += 1
                Dim periodo As CPeriodoLiquidacion = CType(row.Tag, CPeriodoLiquidacion)
                Firmar(periodo)
            End If
        Next

        If nrows = 0 Then

            MessageBox.Show("No se ha seleccionado ningún Periodo de Liquidación a cerrar" & vbCrLf & vbCrLf &
                            "Para seleccionar los períodos por favor haga click en la casilla de verificación de los mismos",
                            "DigiFactIn", MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
        Else
            cargarPeriodos()
        End If
    End Sub

    Private Sub ClicEnbtnRecuperarFacturasERP(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRecuperarFacturasERP.Click
        ' The account count is taken before the import so that new accounts brought in by the file
        ' can be detected afterwards.
        Dim nCuentas As Integer
        nCuentas = CUserFact.m_CuentasExplotacion.Count

        Dim fich As New OpenFileDialog
        fich.Filter = "Archivos XML (*.xml)|*.xml|Todos los archivos (*.*)|*.*"
        fich.Title = "Seleccionar archivo para importar "
        If fich.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim uf As New CUserFact
            Try
                M_Global.ComenzarEsperaPlain("Cargando contenido...")
                ' A result above 0 means the import failed; its message is appended to
                ' MensajesError and shown by MostrarErrores after the wait indicator is closed.
                If uf.RecuperarDatosDocumentosERP(fich.FileName) > 0 Then
                    CUserFact.MensajesError &= vbCrLf & uf.UltimaExcepcion & vbCrLf
                Else
                    M_Global.terminarEsperaPlain()
                    MessageBox.Show("   Datos recuperados con éxito    ", "DigiFactIn Recuperación de Datos",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Finally
                M_Global.terminarEsperaPlain()
            End Try
            M_Global.MostrarErrores()
        End If
        ' If the import added accounts, the combo is rebuilt, and that rebuild reloads the periods
        ' through the selection change; otherwise only the periods are reloaded.
        If CUserFact.m_CuentasExplotacion.Count > nCuentas Then
            recargarComboCuentasExplotacion()
        Else
            If Not cmbCuentasExplotacion.SelectedItem Is Nothing Then
                cargarPeriodos()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Evento que permite cerrar el programa
    ''' </summary>
    ''' <param name="sender">objeto que procesa el evento</param>
    ''' <param name="e">argumentos del evento</param>
    Private Sub ClicEnbtnSalir(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Carga las facturas pertenecientes a ese periodo de liquidación
    ''' </summary>
    ''' <param name="sender">objeto que procesa el evento</param>
    ''' <param name="e">argumentos del evento</param>
    Private Sub EntrarCeldaPeriodos(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPeriodos.CellEnter, dgvPeriodosSemiCerrados.CellEnter, dgvPeriodosCerrados.CellEnter
        ' The sender is late-bound as one of the three period grids; the work moves to a thread so
        ' the UI is not blocked while an earlier load is being stopped.
        If sender.SelectedCells IsNot Nothing Then
            If sender.SelectedCells.Count > 0 Then
                Dim t As New Thread(AddressOf HiloPreCargarFacturas)
                t.IsBackground = True
                t.SetApartmentState(ApartmentState.STA)
                t.Start(sender)
            End If
        End If
    End Sub

    Private Sub pnFacturas_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnFacturas.Resize
        If Me.WindowState <> FormWindowState.Minimized Then
            ' Keeps the border control inset inside the invoice panel; skipped while minimized,
            ' when the panel size is not meaningful.
            Me.bordeFactNoVer.Size = New Size(Me.pnFacturas.Width - 2, Me.pnFacturas.Height - 10)
        End If
    End Sub


#Region "Eventos para desplazar el boton"

    ''' <summary>
    ''' bDesplazarbarra is true between MouseDown and MouseUp on the splitter; bYaDesplazado records
    ''' that a drag moved it, so the following click does not also toggle the panel.
    ''' </summary>
    Private bYaDesplazado, bDesplazarbarra As Boolean
    ''' <summary>
    ''' Horizontal layout: splitter position with the info panel expanded, info box width, and its
    ''' border width.
    ''' </summary>
    Const C_Tope_Info As Integer = 170
    Const C_Tamaño_Info As Integer = 158
    Const C_Tamaño_BordeInfo As Integer = 161
    Private Sub btnDesplazamiento_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseClick
        ' A click toggles the info panel between collapsed (width 0, splitter at the box's left
        ' edge) and expanded (splitter at 170, box 158, border 161).
        If Not bYaDesplazado Then
            If Me.rtBInfo.Width = 0 Then
                Me.btnDesplazamiento.Left = C_Tope_Info
                Me.rtBInfo.Width = C_Tamaño_Info
                Me.bordeInfo.Width = C_Tamaño_BordeInfo
            Else
                Me.rtBInfo.Width = 0
                Me.bordeInfo.Width = 0
                Me.btnDesplazamiento.Left = Me.rtBInfo.Left
            End If

            ' pnDisplay moves to just right of the splitter and grows by the distance it moved, so
            ' its right edge stays put: a left of 200 moving to 30 adds 170 to its width.
            Dim ancho As Integer = Me.pnDisplay.Left
            Me.pnDisplay.Left = Me.btnDesplazamiento.Left + Me.btnDesplazamiento.Width


            ancho = ancho - Me.pnDisplay.Left
            Me.pnDisplay.Width += ancho
        End If
    End Sub

    Private Sub btnDesplazamiento_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseMove
        If bDesplazarbarra Then
            ' The cursor's screen X minus the form's screen X gives the position within the form,
            ' kept between the info box's left edge and 170.
            Dim x As Integer = Windows.Forms.Cursor.Position.X
            If (x - Me.Location.X < C_Tope_Info AndAlso
                x - Me.Location.X >= Me.rtBInfo.Left) Then
                Me.btnDesplazamiento.Left = x - Me.Location.X
                ' The info box and its border shrink by the distance the splitter sits left of
                ' 170, e.g. a splitter at 120 gives widths 108 and 111.
                Dim difx As Integer = C_Tope_Info - Me.btnDesplazamiento.Left
                Me.rtBInfo.Width = C_Tamaño_Info - difx
                Me.bordeInfo.Width = C_Tamaño_BordeInfo - difx
                Dim ancho As Integer = Me.pnDisplay.Left
                Me.pnDisplay.Left = Me.btnDesplazamiento.Left + Me.btnDesplazamiento.Width


                ancho = ancho - Me.pnDisplay.Left
                Me.pnDisplay.Width += ancho
                Me.bYaDesplazado = True
            End If

        End If
    End Sub

    Private Sub btnDesplazamiento_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseDown
        Me.bYaDesplazado = False
        bDesplazarbarra = True
    End Sub

    Private Sub btnDesplazamiento_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento.MouseUp
        bDesplazarbarra = False
    End Sub

    ''' <summary>
    ''' Vertical layout: default splitter top, default periods panel height, a value not read in the
    ''' code shown, the smallest invoice panel height, and the vertical offset from the form's top
    ''' to the panel coordinates.
    ''' </summary>
    Const C_BtnDsp2 As Integer = 357
    Const C_PosDirIni As Integer = 255
    Const C_PosFileIni As Integer = 178
    Const C_MinimPosFile As Integer = 217
    Const C_BordeSuperior As Integer = 100
    Private bYaDesplazado2, bDesplazarbarra2 As Boolean

    Private Sub btnDesplazamiento2_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento2.MouseClick

        If Not bYaDesplazado2 Then
            ' At or below the minimum height the invoice panel is restored to the default layout;
            ' otherwise it collapses to 217 while its bottom edge stays fixed.
            If Me.pnFacturas.Height <= C_MinimPosFile Then
                Me.pnPeriodos.Height = C_PosDirIni
                Me.btnDesplazamiento2.Top = C_BtnDsp2

                ' The new height runs from just below the splitter down to the panel's old bottom
                ' edge.
                Dim alt As Integer = Me.pnFacturas.Top + Me.pnFacturas.Height - (C_BtnDsp2 + Me.btnDesplazamiento2.Height)


                Me.pnFacturas.Top = C_BtnDsp2 + Me.btnDesplazamiento2.Height
                Me.pnFacturas.Height = alt
            Else
                ' The extra height is moved to the periods panel: a 400-high invoice panel gives
                ' pos 183, so the panel, the splitter and the periods panel's bottom all move down
                ' 183.
                Dim pos As Integer = Me.pnFacturas.Height - C_MinimPosFile
                Me.pnFacturas.Height = C_MinimPosFile
                Me.pnFacturas.Top += pos
                Me.btnDesplazamiento2.Top += pos
                Me.pnPeriodos.Height += pos
            End If
        End If

    End Sub

    Private Sub btnDesplazamiento2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento2.MouseMove
        If bDesplazarbarra2 Then
            Dim y As Integer = Windows.Forms.Cursor.Position.Y
            ' The cursor's screen Y is converted to a splitter top inside pnDisplay, and difY is
            ' how far that is from the current top.
            Dim difY As Integer = y - (Me.Location.Y + Me.pnDisplay.Location.Y + C_BordeSuperior) - Me.btnDesplazamiento2.Top

            ' The move is allowed only below the default top (357) and either when the invoice
            ' panel keeps at least 217 pixels or when the splitter goes up.
            If (y - (Me.Location.Y + Me.pnDisplay.Location.Y + C_BordeSuperior)) > C_BtnDsp2 AndAlso ((Me.pnFacturas.Top + Me.pnFacturas.Height) - ((y - (Me.Location.Y + Me.pnDisplay.Location.Y + C_BordeSuperior)) + Me.btnDesplazamiento2.Height) >= C_MinimPosFile OrElse difY < 0) Then
                Me.btnDesplazamiento2.Top = y - (Me.Location.Y + Me.pnDisplay.Location.Y + C_BordeSuperior)
                Me.pnPeriodos.Height += difY
                ' The invoice panel keeps its bottom edge and starts right under the splitter,
                ' taking back what the periods panel gained.
                Me.pnFacturas.Height = (Me.pnFacturas.Top + Me.pnFacturas.Height) - (Me.btnDesplazamiento2.Top + Me.btnDesplazamiento2.Height)
                Me.pnFacturas.Top = Me.btnDesplazamiento2.Top + Me.btnDesplazamiento2.Height

                Me.bYaDesplazado2 = True
            End If
        End If
    End Sub

    Private Sub btnDesplazamiento2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento2.MouseDown
        bYaDesplazado2 = False
        bDesplazarbarra2 = True
    End Sub

    Private Sub btnDesplazamiento2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnDesplazamiento2.MouseUp
        bDesplazarbarra2 = False
    End Sub


    Private Sub FrmPeriodosLiquidacion_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Me.WindowState <> FormWindowState.Minimized Then
            ' After a resize, a splitter left above its default top or below the display panel is
            ' reset to the default layout.
            If (Me.btnDesplazamiento2.Top < C_BtnDsp2) OrElse (Me.btnDesplazamiento2.Top > Me.pnDisplay.Height) Then
                Me.pnPeriodos.Height = C_PosDirIni
                Me.btnDesplazamiento2.Top = C_BtnDsp2
                Dim alt As Integer = Me.pnFacturas.Top + Me.pnFacturas.Height - (C_BtnDsp2 + Me.btnDesplazamiento2.Height)
                Me.pnFacturas.Top = C_BtnDsp2 + Me.btnDesplazamiento2.Height
                Me.pnFacturas.Height = alt
            End If

        End If
    End Sub

    ''' <summary>
    ''' Closing the manual resets the icon's hover look, since the mouse may have left while the PDF
    ''' opened.
    ''' </summary>
    Private Sub pctAyuda_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PctAyuda.Click
        M_Global.MostrarAyuda("Manuales\4.- Cierre Periodos.pdf")
        PctAyuda.BackColor = System.Drawing.Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

    Private Sub pctAyuda_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PctAyuda.MouseEnter
        PctAyuda.BackColor = System.Drawing.Color.FromArgb(255, 229, 229, 229)
        PctAyuda.BorderStyle = BorderStyle.FixedSingle
        ' Select gives the picture focus so the hover look follows the mouse.
        PctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PctAyuda.MouseLeave
        PctAyuda.BackColor = System.Drawing.Color.Transparent
        PctAyuda.BorderStyle = BorderStyle.None
    End Sub

#End Region

    Private Sub FrmPeriodosLiquidacion_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Closes the plain wait indicator once the form is on screen.
        M_Global.terminarEsperaPlain()
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Escape ends the message loop of the UI thread, which closes this form and every other
        ' form on that thread; F1 opens the manual like a click on the help icon and, having no
        ' Return, yields False.
        If keyData = System.Windows.Forms.Keys.Escape Then
            Application.ExitThread()
            Return True
        ElseIf keyData = System.Windows.Forms.Keys.F1 Then
            Me.pctAyuda_Click(PctAyuda, New System.EventArgs)
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function

    Public Sub HiloPreCargarFacturas(ByVal sender As Object)

        ' If a load is pending, the running search is asked to stop and the thread polls every 100
        ' ms, at most 100 times (about 10 seconds), until the flag clears.
        If bEnAnteProceso Then

            For i As Integer = 0 To C_BordeSuperior - 1
                If bEnAnteProceso Then
                    If Not Me.PeriodoEnProgreso Is Nothing Then
                        Me.PeriodoEnProgreso.DetenBusqueda = True

                    End If

                    Thread.Sleep(C_BordeSuperior)
                Else
                    Exit For
                End If
            Next
        End If
        ' Inside the lock, only one waiting thread finds the flag down and starts the load; if the
        ' wait ran out with the flag still up, this cell change starts nothing.
        SyncLock BloqueoAnteProceso
        If Not bEnAnteProceso Then
            bEnAnteProceso = True
            ' Runs off the UI thread, reading the sender grid's selected row and column to build
            ' the {period, column} pair for HiloCargarFacturas.
            Dim per As CPeriodoLiquidacion = CType(CType(sender, DataGridView).Rows(sender.SelectedCells(0).rowindex).Tag, CPeriodoLiquidacion)
            Dim t As New Thread(AddressOf HiloCargarFacturas)

            t.IsBackground = True
            t.SetApartmentState(ApartmentState.STA)
            t.Start(New Object() {per, sender.SelectedCells(0).ColumnIndex})
        End If
        End SyncLock
    End Sub

    Public Sub HiloCargarFacturas(ByVal caso As Object)

        ' Waits up to 1000 × 100 ms (about 100 seconds) for a running search to end, setting
        ' DetenBusqueda on each pass to hurry it; if still busy after that, this request is
        ' dropped.
        For i As Integer = 0 To 999
            If EnProceso Then
                If Not Me.PeriodoEnProgreso Is Nothing Then
                    Me.PeriodoEnProgreso.DetenBusqueda = True

                End If
                Thread.Sleep(C_BordeSuperior)
            Else
                Exit For
            End If

        Next

        If Not EnProceso Then
            ' Each load switches to the other invoice grid, and BorrarResultados clears and shows
            ' it while hiding the previous one.
            bAlternadoFacturasAbiertas = Not bAlternadoFacturasAbiertas
            Me.BorrarResultados()
            EnProceso = True
            Try
                PeriodoEnProgreso = CType(caso(0), CPeriodoLiquidacion)

                Me.CambiarEstiloBarraProgreso(True)

                ' The clicked column picks the list: 2 unverified invoices; 3 all invoices for a
                ' closed period or the open ones otherwise; 4 closed invoices; any other column
                ' all invoices. Each result is passed to AddToRejillaFacturas as it is found.
                Select Case caso(1)
                    Case 2

                        DirectCast(caso(0), CPeriodoLiquidacion).ObtenerFacturasNoVerificadas(AddressOf Me.AddToRejillaFacturas)

                    Case 3
                        Dim p As CPeriodoLiquidacion = DirectCast(caso(0), CPeriodoLiquidacion)
                        If p.Estado = "1" Then
                            p.ObtenerFacturas(AddressOf Me.AddToRejillaFacturas)
                        Else

                            p.ObtenerFacturasAbiertas(AddressOf Me.AddToRejillaFacturas)
                        End If

                    Case 4

                        DirectCast(caso(0), CPeriodoLiquidacion).ObtenerFacturasCerradas(AddressOf Me.AddToRejillaFacturas)

                    Case Else

                        DirectCast(caso(0), CPeriodoLiquidacion).ObtenerFacturas(AddressOf Me.AddToRejillaFacturas)

                End Select

            Finally

                Me.CambiarEstiloBarraProgreso(False)
                EnProceso = False
                bEnAnteProceso = False


            End Try

        End If
    End Sub


    Public Sub AbrirResultado()

        Dim dgv As DataGridView
        If bAlternadoFacturasAbiertas Then
            dgv = dgvFactAbiertas2
        Else
            dgv = dgvFactAbiertas
        End If

        ' Opens only the document of the selected row of the current grid; a VisorDocumento result
        ' above 0 is shown as an error, otherwise the periods are reloaded.
        Dim resulta As CResultado = CType(dgv.Rows(dgv.SelectedCells(0).RowIndex).Tag, CResultado)
        If (resulta.VisorDocumento > 0) Then
            CUserFact.MensajesError = resulta.UltimaExcepcion
            M_Global.MostrarErrores()
        Else
            Try
                cargarPeriodos()
            Catch
            End Try


        End If

    End Sub

    Public Sub AbrirResultado2(ByVal obj As Object)

        Dim resulta As CResultado

        ' Receives the CResultado array from ClicEnbtnAbrir and opens each document in turn on
        ' this worker thread.
        For Each resulta In DirectCast(obj, IEnumerable)

            If Not resulta Is Nothing Then
                ' The document label depends on the type combo: FacturasONotas 0 means expense
                ' notes, anything else invoices.
                Dim tipoDoc As String = "Factura Certificada"

                If CUserFact.m_Configuracion.FacturasONotas = 0 Then
                    tipoDoc = "Nota de Gasto Certificada"
                End If

                If (resulta.VisorDocumento(tipoDoc, Nothing, Nothing, Nothing) > 0) Then
                    CUserFact.MensajesError = resulta.UltimaExcepcion
                    M_Global.MostrarErrores()
                End If
            End If
        Next
        Try
            ' Reloading afterwards refreshes counts that viewing may have changed; cargarPeriodos
            ' marshals itself to the UI thread, and any failure here is ignored.
            cargarPeriodos()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Callback given to the period's search, called once per result from the loading thread; it
    ''' marshals itself onto the UI thread with Invoke.
    ''' </summary>
    Public Sub AddToRejillaFacturas(ByVal ResFactura As CResultado)


        If Me.InvokeRequired Then
            Try
                Dim d As New _addtorejilla(AddressOf AddToRejillaFacturas)
                ' Errors from Invoke, such as when the form's handle is already gone, are ignored
                ' so the search thread is not broken.
                Me.Invoke(d, New Object() {ResFactura})
            Catch
            End Try

        Else
            Try
                Dim dgv As DataGridView
                ' The target grid is read when each result arrives, so it follows the flag set by
                ' the latest HiloCargarFacturas.
                If bAlternadoFacturasAbiertas Then
                    dgv = dgvFactAbiertas2
                Else
                    dgv = dgvFactAbiertas
                End If

                If Not dgv.Visible Then
                    dgv.Visible = True
                End If

                ' The open and delete buttons, disabled by BorrarResultados, come back with the
                ' first result that arrives.
                If Not btnAbrir.Enabled Then
                    btnAbrir.Enabled = True
                    btnEliminar.Enabled = True
                End If


                ' Results missing a number, a date or a provider are not listed.
                If ((Not ResFactura Is Nothing) AndAlso
                    (Not ResFactura.NumeroDocumento Is Nothing) AndAlso
                    (Not ResFactura.Fecha Is Nothing) AndAlso
                    (Not ResFactura.Proveedor Is Nothing)) Then
                    ' MostrarPorNombre shows the provider's name through sacarNombreProveedor
                    ' instead of the stored provider value.
                    If CUserFact.m_Configuracion.MostrarPorNombre Then
                        dgv.Rows.Add(ResFactura.NumeroDocumento, ResFactura.Fecha, M_Global.sacarNombreProveedor(ResFactura.Proveedor), ResFactura.Verificada)
                    Else
                        dgv.Rows.Add(ResFactura.NumeroDocumento, ResFactura.Fecha, ResFactura.Proveedor, ResFactura.Verificada)

                    End If

                    ' The Tag keeps the CResultado that the open, delete and resend handlers read
                    ' back.
                    dgv.Rows(dgv.Rows.Count - 1).Tag = ResFactura
                End If
            Catch ex As System.Exception
                M_Global.Log(ex.ToString)
            End Try

        End If
    End Sub

    Public Sub CargarRejillasDatosFacturas()

    End Sub
    Public Sub BorrarResultados()

        ' Called from HiloCargarFacturas on a worker thread, hence the Invoke; it clears only the
        ' grid that is about to be filled and makes it the visible one.
        If Me.InvokeRequired Then
            Dim d As New _generico(AddressOf BorrarResultados)
            Me.Invoke(d)

        Else
            btnAbrir.Enabled = False
            btnEliminar.Enabled = False
            If bAlternadoFacturasAbiertas Then

                dgvFactAbiertas2.Rows.Clear()
                dgvFactAbiertas2.Visible = True
                dgvFactAbiertas.Visible = False
            Else

                dgvFactAbiertas.Rows.Clear()
                dgvFactAbiertas.Visible = True
                dgvFactAbiertas2.Visible = False
            End If
        End If

    End Sub
    Private Sub CambiarEstiloBarraProgreso(ByVal bMarquesina As Boolean)
        ' Marquee style while a search runs, block style once it ends; invoked on the bar's thread
        ' when called from a worker.
        If bpgrBusqueda.InvokeRequired Then
            Dim d As New _CambiarEstiloBarraProgreso(AddressOf CambiarEstiloBarraProgreso)
            bpgrBusqueda.Invoke(d, New Object() {bMarquesina})
        Else
            If bMarquesina Then

                bpgrBusqueda.Style = ProgressBarStyle.Marquee

            Else

                bpgrBusqueda.Style = ProgressBarStyle.Blocks

            End If

        End If
    End Sub

    Private Sub Firmar(ByVal periodo As CPeriodoLiquidacion)

        Dim nRet As Integer
        ' Firmar returns a code; 0 means signed, and 3 and 11 are warnings that can be overridden
        ' by signing again with Firmar(True).
        nRet = periodo.Firmar


        ' With code 600 while DeboInformarEstadoPrograma is true, nothing else is shown here.
        If EstadoLicencia.DeboInformarEstadoPrograma AndAlso nRet = 600 Then
            Exit Sub
        ElseIf nRet = 3 Then
            ' Code 3: the period has invoices with a VAT register mismatch; FrmMensajesError shows
            ' the text and only an OK answer forces the signature.
            CUserFact.MensajesError =
                "El período: " & periodo.Fecha &
                " contiene facturas que se han registrado con un descuadre en su registro de IVA, " & vbCrLf &
                "Se recomienda que se revise una por una las facturas ""No Verificadas""."
            Dim frmError As New FrmMensajesError(True, True)
            frmError.lbinfo.Text =
                "Si desea Firmar el período pese a estas advertencias pulse continuar, aunque se recomienda " & vbCrLf &
                "enérgicamente que revise los datos"
            frmError.btnValidar.Visible = False
            If frmError.ShowDialog = Windows.Forms.DialogResult.OK Then

                nRet = periodo.Firmar(True)
                If nRet <> 0 Then
                    M_Global.MostrarErrores()

                Else
                    PeriodoCerradoCorrecto(periodo)

                End If
            Else
                Exit Sub

            End If
        ElseIf nRet = 11 Then
            ' Code 11: the period has invoices with no VAT register number; handled the same way
            ' as code 3.
            CUserFact.MensajesError =
                "El período: " & periodo.Fecha &
                " contiene facturas a las que no se les ha asignado un Número de Registro de IVA. " & vbCrLf &
                "Se recomienda que se revise una por una las facturas ""No Verificadas""."
            Dim frmError As New FrmMensajesError(True, True)
            frmError.lbinfo.Text =
                "Si desea Firmar el período pese a estas advertencias pulse continuar, aunque se recomienda " & vbCrLf &
                "enérgicamente que revise los datos"
            frmError.btnValidar.Visible = False

            If frmError.ShowDialog = Windows.Forms.DialogResult.OK Then

                nRet = periodo.Firmar(True)
                If nRet <> 0 Then
                    M_Global.MostrarErrores()

                Else
                    PeriodoCerradoCorrecto(periodo)

                End If
            Else
                Exit Sub
            End If


        ElseIf nRet <> 0 Then
            M_Global.MostrarErrores()
        Else
            PeriodoCerradoCorrecto(periodo)
        End If
    End Sub
    Sub PeriodoCerradoCorrecto(ByVal Periodo As CPeriodoLiquidacion)

        Dim Conectores As New ColItem
        ' The connectors are read before the Try so that the Catch can tell whether the wait form
        ' may have been opened.
        CUserFact.oGestorPlugins.ConectoresAsociados(Conectores)

        Try
            ' Plugins are used only when enabled in configuration and at least one connector is
            ' attached; otherwise only the plain success message is shown.
            If CUserFact.m_Configuracion.ExtenderPlugins = 1 AndAlso
                Not Conectores Is Nothing AndAlso
                Conectores.Count > 0 Then
                ComenzarMarquesinaEnviarAPlugins()
                ' A failed send still reports the signature as done, after a warning about the
                ' plugins.
                If Not M_Global.EnviarDocumentoPorPlugins(Periodo, Nothing) Then
                    terminarMarquesinaEnviarAPlugins()
                    M_Global.Advertencia("No se ha podido enviar el documento a través de los plugins")
                    InformeNormal(Periodo)

                    terminarMarquesinaEnviarAPlugins()
                Else
                    terminarMarquesinaEnviarAPlugins()
                    ' On success the gestor's reply to the last sent document is shown in
                    ' FrmPeriodoEnviado, with the period date put in place of "#" in its text.
                    Dim Resultado As XmlNode =
                            CUserFact.oGestorPlugins.ResultadoUltimoDocEnviado

                    Dim frm As New FrmPeriodoEnviado(Periodo, Resultado)
                    frm.lbInfo.Text = frm.lbInfo.Text.Replace("#", Periodo.Fecha)
                    frm.ShowDialog()
                    terminarMarquesinaEnviarAPlugins()
                End If

            Else
                InformeNormal(Periodo)
            End If
        Catch ex As Exception
            ' Repeats the plugin test so the wait form is closed only in the case where it may
            ' have been opened.
            If CUserFact.m_Configuracion.ExtenderPlugins = 1 AndAlso
               Not Conectores Is Nothing AndAlso
               Conectores.Count > 0 Then
             terminarMarquesinaEnviarAPlugins()
            End If
            M_Global.Log(ex.ToString())
        End Try


    End Sub

    Sub InformeNormal(ByVal Periodo As CPeriodoLiquidacion)
        MessageBox.Show("El período: " & Periodo.Fecha & " se ha firmado de forma correcta",
                        "DigiFactIn",
                               MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Function ComenzarMarquesinaEnviarAPlugins() As Boolean

        ' A wait form already present is closed before another one is created.
        If Not MarquesinaEnviarAPlugins Is Nothing Then
            terminarMarquesinaEnviarAPlugins()

        End If

        ' The wait form gets its own STA thread and message loop so it keeps animating while this
        ' thread is busy sending.
        Dim t As New Thread(AddressOf AbrirMarquesinaEnviarAPlugins)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)

        ' Reset before Start so a Set left over from a previous run cannot let WaitOne return
        ' before the new form is shown.
        MarquesinaCreada.Reset()
        t.Start()
        MarquesinaCreada.WaitOne()

    End Function

    Private Sub AbrirMarquesinaEnviarAPlugins()
        MarquesinaEnviarAPlugins = New FrmEsperaEnviarAPlugins()
        MarquesinaEnviarAPlugins.TopMost = False
        AddHandler MarquesinaEnviarAPlugins.Shown, Sub() MarquesinaCreada.Set()
        ' Application.Run blocks this thread until the form is closed, which cerrar is expected to
        ' bring about from terminarMarquesinaEnviarAPlugins.
        System.Windows.Forms.Application.Run(MarquesinaEnviarAPlugins)

    End Sub

    Private Sub terminarMarquesinaEnviarAPlugins()
        If Not MarquesinaEnviarAPlugins Is Nothing Then

            MarquesinaEnviarAPlugins.cerrar()

        End If
    End Sub

    Private Sub FrmPeriodosLiquidacion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = CUserFact.m_Configuracion.NombrePrograma & " Períodos de Liquidación"

        ' The icon path in configuration is relative to the program folder; a bad icon or an
        ' unknown color name is logged, and because both share one Try, a failed icon also leaves
        ' the background color unchanged.
        Dim rutaReal As String = M_Utilidades.PathDigiFactIn

        Try
            Dim rutaIcono As String = IO.Path.Combine(rutaReal, CUserFact.m_Configuracion.Icono)

            Dim m_icon As New Icon(rutaIcono)

            Me.Icon = m_icon

            Dim Converter As New ColorConverter
            Me.BackColor = CType(Converter.ConvertFromString(CUserFact.m_Configuracion.ColorDeFondo), Color)

        Catch ex As System.Exception
            M_Global.Log(ex)

        End Try
    End Sub


    Private Sub btnEnviarPlug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnviarPlug.Click
        ' The local Periodos hides the form's field and is used only to collect the periods to
        ' send.
        Dim Periodos As New ColPeriodosLiquidacion
        Dim nrows As Integer
        For Each row As System.Windows.Forms.DataGridViewRow In dgvPeriodosCerrados.Rows
            If row.Cells(row.Cells.Count - 1).Value = True Then
                nrows += 1
                Dim periodo As CPeriodoLiquidacion = CType(row.Tag, CPeriodoLiquidacion)
                Periodos.Add(periodo)
            End If
        Next

        ' With no ticked closed period, every closed period in the grid is sent.
        If nrows = 0 Then
            For Each row As System.Windows.Forms.DataGridViewRow In dgvPeriodosCerrados.Rows
                nrows += 1
                Dim periodo As CPeriodoLiquidacion = CType(row.Tag, CPeriodoLiquidacion)
                Periodos.Add(periodo)
            Next
        End If

        If nrows = 0 Then
            M_Global.Advertencia("No hay periodos de liquidación para enviar")
        Else
            Dim frm As New FrmOpcEnviaraPlug()


            frm.ShowDialog()

            ' Closing the options dialog without accepting cancels the send; bTodosLosDocumentos
            ' from the dialog is passed on to the send.
            If Not frm.botonAceptarPulsado Then
                Exit Sub
            End If

            Dim Conectores As New ColItem
            Dim Conector As New CItem
            CUserFact.oGestorPlugins.ConectoresAsociados(Conectores)

            If Not Conectores Is Nothing AndAlso
                Conectores.Count > 0 Then

                M_Global.EnviarPeriodosPorPlugins(frm.bTodosLosDocumentos, Periodos)
            Else
                MsgBox("No hay ningún plugin cargado", MsgBoxStyle.Exclamation Or
                       MsgBoxStyle.OkOnly, "No se ha podido realizar el envío")
            End If

            Periodos.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Exporta el contenido de los resultados de los periodos a un CSV
    ''' </summary>
    ''' <param name="gridview">grid view con los periodos a exportar</param>
    Private Sub btnExportarPeriodos(ByVal gridview As DataGridView)
        Dim nrows As Integer
        ' CSV header with 18 semicolon-separated columns; ExportarPeriodoCSV writes one line per
        ' invoice in this order.
        Dim buffer As String = "Cuenta de Explotacion;Fecha;Periodo;Proveedor; NIF Proveedor;Numero Documento; base Imponible (%); impuesto; base imponible (%); impuesto; base imponible (%); impuesto; base exenta; suplidos; retencion; total; fecha digitalizacion; fecha registro" & vbCrLf
        If CUserFact.m_CuentasExplotacion Is Nothing Then
            CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion
        End If
        For Each row As System.Windows.Forms.DataGridViewRow In gridview.Rows
            ' Each ticked period is appended to the buffer and then unticked; the wait marquee
            ' starts with the first ticked row only.
            If row.Cells(row.Cells.Count - 1).Value = True Then
                nrows += 1
                Dim periodo As CPeriodoLiquidacion = CType(row.Tag, CPeriodoLiquidacion)

                If nrows = 1 Then
                    M_Global.ComenzarMarquesinaExportarCSV()
                End If

                Me.ExportarPeriodoCSV(periodo, buffer)
                row.Cells(row.Cells.Count - 1).Value = False

            End If
        Next

        ' Without any ticked row nothing is written and a message explains how to tick; otherwise
        ' the file is saved and opened before the marquee closes.
        If nrows = 0 Then

            MessageBox.Show("No se ha seleccionado ningún Periodo de Liquidación para exportar a CSV" & vbCrLf & vbCrLf &
                            "Para seleccionar los períodos por favor haga click en la casilla de verificación de los mismos",
                            "DigiFactIn", MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
        Else
            Me.guardarCSVPeriodos(buffer)
            M_Global.terminarMarquesinaExportarCSV()
        End If
    End Sub
    ''' <summary>
    ''' Exporta el contenido de los resultados de los periodos abiertos a un CSV
    ''' </summary>
    ''' <param name="sender">objeto que procesa el evento</param>
    ''' <param name="e">argumentos del evento</param>
    Private Sub btnExportarPeriodosAbiertosCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportarPeriodosAbiertosCSV.Click
        btnExportarPeriodos(dgvPeriodos)
    End Sub
    ''' <summary>
    ''' Exporta el contenido de los resultados detodos los periodos cerrados a un CSV
    ''' </summary>
    ''' <param name="sender">objeto que procesa el evento</param>
    ''' <param name="e">argumentos del evento</param>
    Private Sub btnExportarPeriodosCerradosCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportarPeriodosCerradosCSV.Click
        btnExportarPeriodos(dgvPeriodosCerrados)
    End Sub
    ''' <summary>
    ''' Exporta el contenido de los resultados detodos los periodos semi-cerrados a un CSV
    ''' </summary>
    ''' <param name="sender">objeto que procesa el evento</param>
    ''' <param name="e">argumentos del evento</param>
    Private Sub btnExportarPeriodosCerradosConFacturasAbiertasCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportarPeriodosCerradosConFacturasAbiertasCSV.Click
        btnExportarPeriodos(dgvPeriodosSemiCerrados)
    End Sub
    ''' <summary>
    ''' Exporta el contenido de los resultados de los períodos selecionados al buffer pasado como argumento
    ''' </summary>
    ''' <param name="periodo">período a exportar</param>
    ''' <param name="buffer">buffer con el contenido CSV de los periodos seleccionados en las rejillas del interfaz 
    ''' visual</param>
    Private Sub ExportarPeriodoCSV(ByVal periodo As CPeriodoLiquidacion, ByRef buffer As String)

        ' All invoices of the period are fetched at once; the buffer is passed by reference so
        ' lines for several periods add up in one string.
        Dim resultados As ColResultados = periodo.ObtenerFacturas
        Try
            If Not resultados Is Nothing Then
                For Each res As CResultado In resultados


                ' The account column shows the account's name when it is found in the cached
                ' accounts, otherwise the raw value held by the result.
                If CUserFact.m_CuentasExplotacion.Item(res.CuentaExplotacion) Is Nothing Then
                    buffer &= res.CuentaExplotacion & ";"
                Else
                    buffer &= CUserFact.m_CuentasExplotacion.Item(res.CuentaExplotacion).Nombre & ";"
                End If

                If Not String.IsNullOrEmpty(res.Fecha) Then
                    buffer &= res.Fecha & ";"
                Else
                    buffer &= "Fecha No Registrada;"
                End If

                buffer &= res.Periodo & ";"

                buffer &= M_Global.sacarNombreProveedor(res.Proveedor) & ";"
                buffer &= res.Proveedor & ";"
                buffer &= res.NumeroDocumento & ";"

                ' Only certified invoices and certified expense notes that carry their certified
                ' data get the amount columns.
                If (res.TipoDocumento = "Factura Certificada" Or res.TipoDocumento = "Nota de Gasto Certificada") AndAlso _
                        Not res.Factura_Certificada Is Nothing Then

                    Dim iVAS As Integer = 0

                    ' Up to three VAT registers are written, each as two fields "base(rate%)" and
                    ' "tax"; any further registers are left out.
                    For Each iva As CRegistroIva In res.Factura_Certificada.RegistrosIva
                        If iVAS > 2 Then
                            Exit For
                        End If
                        ' Amounts are rounded to 2 decimals and a comma becomes a point whatever
                        ' the culture; for the rate a ".00" is then removed, so 21 becomes "21"
                        ' while 10.5 stays "10.50".
                        buffer &=
                        Format(Math.Round(iva.BaseImponible, 2), "0.00").Replace(",", ".") & "(" &
                        Format(Math.Round(iva.Tipo, 2), "0.00").Replace(",", ".").Replace(".00", "") & "%);"
                        buffer &= Format(Math.Round(iva.IVA, 2), "0.00").Replace(",", ".") & ";"
                        iVAS += 1
                    Next

                    ' Pads the unused register slots with two empty fields each: with one
                    ' register, two slots add ";;;;", keeping the following columns aligned.
                    For i As Integer = iVAS To 2
                        buffer &= ";;"

                    Next

                    ' Exempt base, supplied costs and withholding are written only when above 0,
                    ' otherwise left as empty fields.
                    If res.Factura_Certificada.BaseExenta > 0 Then
                        buffer &= Format(Math.Round(res.Factura_Certificada.BaseExenta, 2), "0.00").Replace(",", ".") & ";"
                    Else
                        buffer &= ";"
                    End If

                    If res.Factura_Certificada.Suplidos > 0 Then
                        buffer &= Format(Math.Round(res.Factura_Certificada.Suplidos, 2), "0.00").Replace(",", ".") & ";"
                    Else
                        buffer &= ";"
                    End If

                    If res.Factura_Certificada.Retencion > 0 Then
                        buffer &= Format(Math.Round(res.Factura_Certificada.Retencion, 2), "0.00").Replace(",", ".") & ";"
                    Else
                        buffer &= ";"
                    End If


                    buffer &= Format(Math.Round(res.Factura_Certificada.Total, 2), "0.00").Replace(",", ".") & ";"
                    ' The digitization date is the last write time of the document file, and the
                    ' registration date that of its index file, both as dd/MM/yyyy HH:mm in the
                    ' invariant culture.
                    buffer &= System.IO.File.GetLastWriteTime(res.RutaArchivo).ToString("dd/MM/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture) & ";"
                    Dim rutaIndice As String = M_Global.rutaArchivoIndice(res.Factura_Certificada.NumOrden, res.Factura_Certificada.TipoDocumento.Tipo)
                    buffer &= System.IO.File.GetLastWriteTime(rutaIndice).ToString("dd/MM/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture)
                Else
                    ' Other documents get ten empty fields in place of the six tax fields and the
                    ' four amount fields, then the file date, leaving the registration date empty.
                    buffer &= ";;;;;;;;;;"
                    buffer &= System.IO.File.GetLastWriteTime(res.RutaArchivo).ToString("dd/MM/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture) & ";"
                    End If
                buffer &= vbCrLf

                Next

            End If


        Catch ex As System.Exception
            ' An error while exporting a period is logged; whatever that period had already added
            ' to the buffer stays there.
            M_Global.Log(ex)
        End Try
    End Sub

    Private Sub guardarCSVPeriodos(ByVal buffer As String)

        Try
            ' The file always has the same name inside the configured export folder and is
            ' overwritten on every export.
            Dim ruta As String = System.IO.Path.Combine(M_Arrays.CreaRuta(CUserFact.m_Configuracion.RutaExportacionCSV), M_Arrays.adaptStrANombreFichero("ResultadosPeriodos.csv"))
            Dim file As New System.IO.StreamWriter(ruta, False)

            file.Write(buffer)
            file.Close()
            ' Opens the saved file with the program the system associates with .csv files.
            Process.Start(System.IO.Path.Combine(M_Arrays.CreaRuta(CUserFact.m_Configuracion.RutaExportacionCSV), M_Arrays.adaptStrANombreFichero("ResultadosPeriodos.csv")))
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("No se ha podido guardar el CSV con los resultados de los periodos de liquidación seleccionados" & vbCrLf & vbCrLf & "Error: " & ex.Message, "DigiFactIn", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            M_Global.Log(ex)
        End Try
    End Sub

    Private Sub btnConfImp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfImp.Click

        ' The check marks are refreshed from configuration each time the import menu opens, so
        ' they always show the saved settings.
        tsmnCopiarArchivos.Checked = CUserFact.m_Configuracion.CopiarOMover
        tsmnControlDuplicados.Checked = CUserFact.m_Configuracion.ControlDuplicados
        cnMenuImportar.Show(pnFacturas, btnRecuperarFacturasERP.Location.X, CType(sender, Button).Location.Y + CType(sender, Button).Size.Height)
    End Sub

    Private Sub tsmnControlDuplicados_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmnControlDuplicados.Click
        Try


            ' The new setting is taken from the item's Checked state at click time: checked gives
            ' e_Ninguna, unchecked e_Todos; the item is then unchecked and the configuration
            ' saved.
            CUserFact.m_Configuracion.ControlDuplicados = _
                CType(IIf(tsmnControlDuplicados.Checked, M_Constantes.e_Ninguna, M_Constantes.e_Todos), Integer)
            If tsmnControlDuplicados.Checked Then
                tsmnControlDuplicados.Checked = False
            End If
            CUserFact.m_Configuracion.GuardarCambios()
        Catch ex As System.Exception
            M_Global.Log(ex)
        End Try
    End Sub
    Private Sub tsmnCopiarArchivos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmnCopiarArchivos.Click
        Try


            ' Same pattern for copying or moving files: checked gives 0, unchecked 1, and the
            ' change is saved at once.
            CUserFact.m_Configuracion.CopiarOMover = _
                CType(IIf(tsmnCopiarArchivos.Checked, 0, 1), Integer)
            If tsmnCopiarArchivos.Checked Then
                tsmnCopiarArchivos.Checked = False
            End If
            CUserFact.m_Configuracion.GuardarCambios()
        Catch ex As System.Exception
            M_Global.Log(ex)
        End Try
    End Sub

    Private Sub pnDisplay_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnDisplay.Paint

    End Sub

    Private Sub cmbTipoDocumento_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoDocumento.SelectedIndexChanged
        ' Index 0 lists invoices (FacturasONotas 1) and any other index expense notes (0); the
        ' periods are reloaded for the new type.
        If cmbTipoDocumento.SelectedIndex = 0 Then

            CUserFact.m_Configuracion.FacturasONotas = 1
        Else
            CUserFact.m_Configuracion.FacturasONotas = 0

        End If
        cargarPeriodos()
    End Sub
    Private Sub btnReenviarPlugin_Click(sender As System.Object, e As System.EventArgs) Handles btnReenviarPlugin.Click
        ' Resends the certified document of each ticked row in the current invoice grid through
        ' the attached connectors, under the same plugin conditions as PeriodoCerradoCorrecto.
        Dim Conectores As New ColItem

        CUserFact.oGestorPlugins.ConectoresAsociados(Conectores)

        Try

            If CUserFact.m_Configuracion.ExtenderPlugins = 1 AndAlso
                Not Conectores Is Nothing AndAlso
                Conectores.Count > 0 Then
                ComenzarMarquesinaEnviarAPlugins()
                Dim dgv As DataGridView
                If bAlternadoFacturasAbiertas Then
                    dgv = dgvFactAbiertas2
                Else
                    dgv = dgvFactAbiertas
                End If

                For Each row As DataGridViewRow In dgv.Rows

                    If row.Cells(row.Cells.Count - 1).Value = True Then
                        Dim resulta As CResultado = CType(row.Tag, CResultado)


                            ' Each row is sent on its own; a failure warns and goes on with the
                            ' next row.
                            If Not M_Global.EnviarDocumentoPorPlugins(resulta.Factura_Certificada, Conectores) Then
                                terminarMarquesinaEnviarAPlugins()
                                M_Global.Advertencia("No se ha podido enviar el documento a través de los plugins")
                                terminarMarquesinaEnviarAPlugins()
                            Else
                                terminarMarquesinaEnviarAPlugins()
                                Dim Resultado As XmlNode =
                                        CUserFact.oGestorPlugins.ResultadoUltimoDocEnviado
                                terminarMarquesinaEnviarAPlugins()
                            End If

                    End If

                Next



                terminarMarquesinaEnviarAPlugins()
            End If
        Catch ex As Exception
            ' The wait form is closed on error only when the plugin conditions held, since only
            ' then could it have been opened.
            If CUserFact.m_Configuracion.ExtenderPlugins = 1 AndAlso
                Not Conectores Is Nothing AndAlso
                Conectores.Count > 0 Then
                terminarMarquesinaEnviarAPlugins()
            End If
            M_Global.Log(ex.ToString())
        End Try


    End Sub
End Class
