' A control panel that hides itself to a tray icon and opens each tool (document processing,
' search, tax periods, options) on its own STA background thread. Each thread runs its form with
' Application.Run and blocks until that form closes. While a tool is open, its button, picture and
' tray menu item are disabled through cross-thread Invoke helpers. A Finally block re-enables them
' and shows the panel again once it is the only open form. The constructor sets which entries are
' enabled from the license level and closed-period setting, and compacts the layout for the
' dispatch-notes edition.
Imports DalteRix.QuararelLog
Imports DigiFactIn.DatosAInterpretar

Partial Friend Class FrmPanel

    ''' <summary>
    ''' Delegate signatures that match HabilitarControl, HabilitarItem and volverAMostrarPanel, so
    ''' those methods can pass themselves to Invoke when called from a worker thread.
    ''' </summary>
    Public Delegate Sub _HabilitarControl(cntrl As Control, habil As Boolean)
    Public Delegate Sub _HabilitarItem(cntrl As ToolStripMenuItem, habil As Boolean)
    Public Delegate Sub _VolverAMostrarPanel()

    ''' <summary>
    ''' Sets Enabled from any thread. Off the control's UI thread it calls itself again through
    ''' Invoke on that control, which blocks the worker until the UI thread has applied the change.
    ''' </summary>
    Public Sub HabilitarControl(cntrl As Control, habil As Boolean)
        If cntrl.InvokeRequired Then
            Dim hc As _HabilitarControl = AddressOf HabilitarControl
            cntrl.Invoke(hc, New Object() {cntrl, habil})
        Else
            cntrl.Enabled = habil
        End If

    End Sub

    ''' <summary>
    ''' ToolStripMenuItem is not a Control and has no InvokeRequired, so the thread check and the
    ''' Invoke go through the form itself; the menu must therefore live on the panel's thread.
    ''' </summary>
    Public Sub HabilitarItem(cntrl As ToolStripMenuItem, habil As Boolean)
        If Me.InvokeRequired Then
            Dim hc As _HabilitarItem = AddressOf HabilitarItem
            Me.Invoke(hc, New Object() {cntrl, habil})
        Else
            cntrl.Enabled = habil
        End If

    End Sub

    Private _volverAMostrar As Boolean = False
    Private _volverAMostrarAnterior As Boolean = False
    ''' <summary>
    ''' One handler serves the button, its picture and the tray menu item. The panel is sent to the
    ''' tray only if visible, because the menu item can be clicked while it is already hidden.
    ''' SetApartmentState must come before Start, and the worker needs STA to host WinForms forms
    ''' and dialogs. IsBackground lets the process end without waiting for it.
    ''' </summary>
    Private Sub CmdProcesarFact_Click(sender As Object, e As EventArgs) Handles CmdProcesarFact.Click, tsmnProcesar.Click, pctProcesarFact.Click
        Try
            If Me.Visible Then MostrarIcono()
            Dim Proc As New Threading.Thread(AddressOf Me.AbrirControlFacturas)
            Proc.IsBackground = True
            Proc.SetApartmentState(Threading.ApartmentState.STA)
            Proc.Start()
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Runs on the worker thread. Application.Run blocks until the processing form closes, so
    ''' Finally re-enables the entries only after the user leaves that form. Exit Try on the license
    ''' path also goes through Finally.
    ''' </summary>
    Public Sub AbrirControlFacturas()
        Try
            If EstadoLicencia.DeboBloquearLaIUDeProcesadoDeDocumentos Then
                MessageBox.Show("Su licencia no permite abrir el formulario de procesado de documentos", "Control de licencia", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Try
            End If

            HabilitarControl(CmdProcesarFact, False)
            HabilitarControl(pctProcesarFact, False)
            HabilitarItem(tsmnProcesar, False)

            ' The dispatch-notes edition passes the form a collection holding only the "Nota de
            ' Despacho" document type; other editions use the parameterless constructor.
            If Not EstadoLicencia.VersionNotasDeDespacho Then
                Dim FrmControl As New FrmControlFacturasPro
                FrmControl.WindowState = FormWindowState.Maximized
                Application.Run(FrmControl)
            Else
                Dim ColTipoDoc As New PriviTix.DLLCOM.ColTiposDocumentos
                Dim TDNotaDespacho As New PriviTix.DLLCOM.CTipoDocumento("Nota de Despacho")
                ColTipoDoc.Add(TDNotaDespacho)
                Dim FrmControl As New FrmControlFacturasPro(Nothing, ColTipoDoc, Nothing)
                FrmControl.WindowState = FormWindowState.Maximized
                Application.Run(FrmControl)
            End If

        Catch ex As Exception
            ' The wait indicator is ended before logging, and again in Finally, so it does not
            ' stay up after an error.
            M_Global.terminarEsperaPlain()
            M_Global.Log(ex)
        Finally
            ' When GestionPeriodosCerrados is 1, the processing button and picture stay disabled,
            ' as the constructor and AbrirConfigurador also enforce; the menu item is re-enabled
            ' either way.
            If DLLCOM.CUserFact.m_Configuracion.GestionPeriodosCerrados <> 1 Then
                HabilitarControl(CmdProcesarFact, True)
                HabilitarControl(pctProcesarFact, True)
            End If
            HabilitarItem(tsmnProcesar, True)
            M_Global.terminarEsperaPlain()

            ' A count of 1 means only the panel is left. With the panel and another tool's form
            ' open the count is 2, so the panel stays hidden until that tool also closes. Any
            ' exception here is discarded so it cannot escape the worker thread.
            Try
                If Application.OpenForms.Count <= 1 Then
                    volverAMostrarPanel()
                End If
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Shows the panel and hides the tray icon on the form's own thread. The parameterless Invoke
    ''' matches _VolverAMostrarPanel.
    ''' </summary>
    Public Sub volverAMostrarPanel()
        If Me.InvokeRequired Then
            Dim hc As _VolverAMostrarPanel = AddressOf volverAMostrarPanel
            Me.Invoke(hc)
        Else
            Try
                Me.Visible = True
                ntfIco.Visible = False
            Catch ex As Exception
                M_Global.Log(ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same launch pattern as processing: tray, then a background STA thread running AbrirBuscador.
    ''' </summary>
    Private Sub CmdBuscar_Click(sender As Object, e As EventArgs) Handles CmdBuscar.Click, pctBusquedaDocumentos.Click, tsmnBusqueda.Click
        Try
            If Me.Visible Then MostrarIcono()
            Dim hilo As New System.Threading.Thread(AddressOf Me.AbrirBuscador)
            hilo.SetApartmentState(System.Threading.ApartmentState.STA)
            hilo.IsBackground = True
            hilo.Start()
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the search form on the worker thread; the same disable, run, re-enable and reshow
    ''' sequence as AbrirControlFacturas.
    ''' </summary>
    Public Sub AbrirBuscador()
        Try
            If EstadoLicencia.DeboBloquearLaIUDelBuscador Then
                MessageBox.Show("Su licencia no permite abrir el buscador", "Control de licencia", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Try
            End If

            ' Started before the form's message loop begins; Finally always calls
            ' terminarEsperaPlain, including after the license early exit.
            M_Global.ComenzarEsperaPlain("Cargando contenido...")

            HabilitarControl(CmdBuscar, False)
            HabilitarControl(pctBusquedaDocumentos, False)
            HabilitarItem(tsmnBusqueda, False)

            Dim FrmBus As New FrmBusquedaAvanzada
            Application.Run(FrmBus)

        Catch ex As Exception
            M_Global.Log(ex)
        Finally
            M_Global.terminarEsperaPlain()

            HabilitarControl(CmdBuscar, True)
            HabilitarControl(pctBusquedaDocumentos, True)
            HabilitarItem(tsmnBusqueda, True)

            Try
                If Application.OpenForms.Count <= 1 Then
                    volverAMostrarPanel()
                End If
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Same launch pattern for the tax-periods window.
    ''' </summary>
    Private Sub btnPeriodosTributarios_Click(sender As Object, e As EventArgs) Handles btnPeriodosTributarios.Click, pctCerrarPeriodos.Click, tsmnPeriodos.Click
        Try
            If Me.Visible Then MostrarIcono()
            Dim hilo As New System.Threading.Thread(AddressOf Me.AbrirPeriodosTributarios)
            hilo.SetApartmentState(System.Threading.ApartmentState.STA)
            hilo.IsBackground = True
            hilo.Start()
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the period window on the worker thread and restores the three entries when it closes.
    ''' </summary>
    Public Sub AbrirPeriodosTributarios()
        Try
            If EstadoLicencia.DeboBloquearLaIUDePeriodosDeLiquidacion Then
                MessageBox.Show("Su licencia no permite abrir el formulario de períodos de liquidación tributaria", "Control de licencia", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Try
            End If

            M_Global.ComenzarEsperaPlain("Cargando contenido...")

            HabilitarControl(btnPeriodosTributarios, False)
            HabilitarControl(pctCerrarPeriodos, False)
            HabilitarItem(tsmnPeriodos, False)

            ' A value of 0 opens FrmPeriodosLiquidacion; any other value opens
            ' FrmGestionPeriodosCerrados.
            If DLLCOM.CUserFact.m_Configuracion.GestionPeriodosCerrados = 0 Then
                Dim FrmPeriodos As New FrmPeriodosLiquidacion
                Application.Run(FrmPeriodos)
            Else
                Dim FrmPeriodosCerrados As New FrmGestionPeriodosCerrados
                Application.Run(FrmPeriodosCerrados)
            End If

        Catch ex As Exception
            M_Global.Log(ex)
        Finally
            M_Global.terminarEsperaPlain()

            HabilitarControl(btnPeriodosTributarios, True)
            HabilitarControl(pctCerrarPeriodos, True)
            HabilitarItem(tsmnPeriodos, True)

            ' Reshows the panel only when it is the last open form.
            If Application.OpenForms.Count <= 1 Then
                volverAMostrarPanel()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same launch pattern for the options window.
    ''' </summary>
    Private Sub CmdAbrirConfigurador_Click(sender As Object, e As EventArgs) Handles CmdAbrirConfigurador.Click, tsmnConfiguracion.Click, pctOpciones.Click
        Try
            If Me.Visible Then MostrarIcono()
            Dim hilo As New System.Threading.Thread(AddressOf Me.AbrirConfigurador)
            hilo.SetApartmentState(System.Threading.ApartmentState.STA)
            hilo.IsBackground = True
            hilo.Start()
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The license check sits outside the Try, so no Finally runs on that path. It therefore calls
    ''' volverAMostrarPanel itself to bring back the panel the click handler may have hidden.
    ''' </summary>
    Public Sub AbrirConfigurador()
        If EstadoLicencia.DeboBloquearLaIUDeOpciones Then
            MessageBox.Show("Su licencia no permite abrir el configurador", "Control de licencia", MessageBoxButtons.OK, MessageBoxIcon.Error)
            volverAMostrarPanel()
            Exit Sub
        End If

        Try
            M_Global.ComenzarEsperaPlain("Cargando contenido...")

            HabilitarControl(CmdAbrirConfigurador, False)
            HabilitarControl(pctOpciones, False)
            HabilitarItem(tsmnConfiguracion, False)

            Dim FrmConfig As New FrmOpciones
            Application.Run(FrmConfig)

            ' Runs after the options form closes, because the configuration may have changed
            ' there. If it is 1, processing is disabled. Otherwise processing is re-enabled only
            ' above NIVEL_PROBAR, the same rule the constructor applies. tsmnProcesar is not
            ' changed here.
            If DLLCOM.CUserFact.m_Configuracion.GestionPeriodosCerrados = 1 Then
                HabilitarControl(CmdProcesarFact, False)
                HabilitarControl(pctProcesarFact, False)
            Else
                If M_Global.NivelLicencia > M_Global.NivelesLicencia.NIVEL_PROBAR Then
                    HabilitarControl(CmdProcesarFact, True)
                    HabilitarControl(pctProcesarFact, True)
                End If
            End If
        Catch ex As Exception
            ' Errors are sent through LogServidor and also logged locally.
            LogServidor(ex.ToString)
            M_Global.Log(ex)
        Finally
            M_Global.terminarEsperaPlain()

            HabilitarControl(CmdAbrirConfigurador, True)
            HabilitarControl(pctOpciones, True)
            HabilitarItem(tsmnConfiguracion, True)

            If Application.OpenForms.Count <= 1 Then
                volverAMostrarPanel()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' TopMost is cleared so the modal About dialog is not covered by the panel. It is set to True
    ''' afterwards whatever it was before, and Load had set it to False.
    ''' </summary>
    Private Sub llbAcercaDe_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llbAcercaDe.LinkClicked

        Dim FrmAcerca As New FrmAbout()
        Me.TopMost = False
        FrmAcerca.ShowDialog()
        Me.TopMost = True
    End Sub

    ''' <summary>
    ''' Hovering either the button or its picture highlights the picture with a gray background and
    ''' a border, and gives focus to the button; MouseLeave undoes the highlight.
    ''' </summary>
    Private Sub CmdProcesarFact_MouseEnter(sender As Object, e As EventArgs) Handles CmdProcesarFact.MouseEnter, pctProcesarFact.MouseEnter
        pctProcesarFact.BackColor = Color.FromArgb(255, 229, 229, 229)
        pctProcesarFact.BorderStyle = BorderStyle.FixedSingle
        CmdProcesarFact.Select()
    End Sub

    Private Sub CmdProcesarFact_MouseLeave(sender As Object, e As EventArgs) Handles CmdProcesarFact.MouseLeave, pctProcesarFact.MouseLeave
        pctProcesarFact.BackColor = Color.Transparent
        pctProcesarFact.BorderStyle = BorderStyle.None

    End Sub

    Private Sub CmdBuscar_MouseEnter(sender As Object, e As EventArgs) Handles CmdBuscar.MouseEnter, pctBusquedaDocumentos.MouseEnter
        pctBusquedaDocumentos.BackColor = Color.FromArgb(255, 229, 229, 229)
        pctBusquedaDocumentos.BorderStyle = BorderStyle.FixedSingle
        CmdBuscar.Select()
    End Sub

    Private Sub CmdBuscar_MouseLeave(sender As Object, e As EventArgs) Handles CmdBuscar.MouseLeave, pctBusquedaDocumentos.MouseLeave
        pctBusquedaDocumentos.BackColor = Color.Transparent
        pctBusquedaDocumentos.BorderStyle = BorderStyle.None
    End Sub

    Private Sub btnPeriodosTributarios_MouseEnter(sender As Object, e As EventArgs) Handles btnPeriodosTributarios.MouseEnter, pctCerrarPeriodos.MouseEnter
        pctCerrarPeriodos.BackColor = Color.FromArgb(255, 229, 229, 229)
        pctCerrarPeriodos.BorderStyle = BorderStyle.FixedSingle
        btnPeriodosTributarios.Select()
    End Sub

    Private Sub btnPeriodosTributarios_MouseLeave(sender As Object, e As EventArgs) Handles btnPeriodosTributarios.MouseLeave, pctCerrarPeriodos.MouseLeave
        pctCerrarPeriodos.BackColor = Color.Transparent
        pctCerrarPeriodos.BorderStyle = BorderStyle.None
    End Sub

    ''' <summary>
    ''' Only the options button raises these, and they change just the picture's background, with no
    ''' border.
    ''' </summary>
    Private Sub CmdAbrirConfigurador_MouseEnter(sender As Object, e As EventArgs) Handles CmdAbrirConfigurador.MouseEnter
        pctOpciones.BackColor = Color.FromArgb(255, 229, 229, 229)
        CmdAbrirConfigurador.Select()
    End Sub

    Private Sub CmdAbrirConfigurador_MouseLeave(sender As Object, e As EventArgs) Handles CmdAbrirConfigurador.MouseLeave
        pctOpciones.BackColor = Color.Transparent
    End Sub

    ''' <summary>
    ''' Escape opens the exit confirmation and reports the key as handled. A opens About and F1
    ''' opens help; those two branches return no value, so the function yields False after acting.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            pctSalir_Click(pctSalir, New EventArgs())
            Return True
        ElseIf keyData = Keys.A Then
            Call llbAcercaDe_LinkClicked(llbAcercaDe, New LinkLabelLinkClickedEventArgs(Nothing))
        ElseIf keyData = Keys.F1 Then
            pctAyuda_Click(pctAyuda, New EventArgs())
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function

    ''' <summary>
    ''' Entering the form background clears the hover look of the three tool pictures and restores
    ''' the minimize picture's normal color.
    ''' </summary>
    Private Sub FrmPanel_MouseEnter(sender As Object, e As EventArgs) Handles MyBase.MouseEnter
        pctProcesarFact.BackColor = Color.Transparent
        pctProcesarFact.BorderStyle = BorderStyle.None
        pctBusquedaDocumentos.BackColor = Color.Transparent
        pctBusquedaDocumentos.BorderStyle = BorderStyle.None
        pctCerrarPeriodos.BackColor = Color.Transparent
        pctCerrarPeriodos.BorderStyle = BorderStyle.None
        pctMinimizar.BackColor = Color.FromArgb(192, 57, 43)
        pctMinimizar.BorderStyle = BorderStyle.None
    End Sub

    ''' <summary>
    ''' The tray icon is hidden first so it does not linger. ExitThread ends the message loop of the
    ''' calling thread, and Close is used if that throws.
    ''' </summary>
    Private Sub pctSalir_Click(sender As Object, e As EventArgs) Handles pctSalir.Click, tsmnSalir.Click
        If MessageBox.Show("¿Desea Realmente salir de DigiFactIn?", "DigiFactIn ", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
            Me.ntfIco.Visible = False
            Try
                Me.Visible = False
                Application.ExitThread()
            Catch
                Me.Close()
            End Try
        End If
    End Sub

    Private Sub pctSalir_MouseEnter(sender As Object, e As EventArgs)
        pctSalir.BackColor = Color.FromArgb(255, 229, 229, 229)
        pctSalir.Select()
    End Sub

    Private Sub pctSalir_MouseLeave(sender As Object, e As EventArgs)
        pctSalir.BackColor = Color.FromArgb(192, 57, 43)
    End Sub

    ''' <summary>
    ''' Opens the help PDF by relative path and resets the picture's color, which hovering may have
    ''' changed.
    ''' </summary>
    Private Sub pctAyuda_Click(sender As Object, e As EventArgs) Handles pctAyuda.Click
        M_Global.MostrarAyuda("Manuales\1.- Centro Control.pdf")
        pctAyuda.BackColor = Color.FromArgb(192, 57, 43)
    End Sub

    Private Sub pctAyuda_MouseEnter(sender As Object, e As EventArgs)
        pctAyuda.BackColor = Color.FromArgb(255, 229, 229, 229)
        pctAyuda.Select()
    End Sub

    Private Sub pctAyuda_MouseLeave(sender As Object, e As EventArgs)
        pctAyuda.BackColor = Color.FromArgb(192, 57, 43)
    End Sub

    ''' <summary>
    ''' Sends the panel to the tray without opening any tool.
    ''' </summary>
    Private Sub pctMinimizar_Click(sender As Object, e As EventArgs) Handles pctMinimizar.Click
        Me.MostrarIcono()
    End Sub

    Private Sub pctMinimizar_MouseEnter(sender As Object, e As EventArgs) Handles pctMinimizar.MouseEnter
        pctMinimizar.BackColor = Color.FromArgb(255, 192, 57, 43)
        pctMinimizar.BorderStyle = BorderStyle.FixedSingle
        pctMinimizar.Select()
    End Sub

    Private Sub pctMinimizar_MouseLeave(sender As Object, e As EventArgs) Handles pctMinimizar.MouseLeave
        pctMinimizar.BackColor = Color.FromArgb(192, 57, 43)
        pctMinimizar.BorderStyle = BorderStyle.None
    End Sub

#Region "Mover form"
    ' Este bloque de codigo contiene lo necesario para mover el form desde donde se requiera con el mouse.
    <System.Runtime.InteropServices.DllImport("user32.DLL", EntryPoint:="ReleaseCapture")>
    Private Shared Sub ReleaseCapture()
    End Sub

    ''' <summary>
    ''' Declared as a Sub, so SendMessage's return value is discarded.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.DLL", EntryPoint:="SendMessage")>
    Private Shared Sub SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer)
    End Sub

    ''' <summary>
    ''' The ANSI entry point pairs with the structure's fixed-length ByValTStr strings.
    ''' </summary>
    <Runtime.InteropServices.DllImport("shell32.dll", EntryPoint:="SHGetFileInfoA")> _
Private Shared Function SHGetFileInfo(ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbSizeFileInfo As Integer, ByVal uFlags As Integer) As IntPtr
    End Function

    ''' <summary>
    ''' Field order and the fixed sizes (260 and 80 characters) must match the native SHFILEINFO
    ''' layout for marshaling to work.
    ''' </summary>
    Private Structure SHFILEINFO
        Public hIcon As IntPtr '// icon
        Public iIcon As Integer '// icoIndex
        Public dwAttributes As Integer '// SFGAO_ flags
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=260)>
        Public szDisplayName As String
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=80)>
        Public szTypeName As String
    End Structure
    ''' <summary>
    ''' moverForm sends WM_SYSCOMMAND together with MOUSE_MOVE.
    ''' </summary>
    Private Const WM_SYSCOMMAND As Integer = &H112
    Private Const MOUSE_MOVE As Integer = &HF012
    Private Const SC_SIZE As Integer = &HF000
    Private Const SHGFI_ICON As Integer = &H100
    Private Const SHGFI_LARGEICON As Integer = &H0
    Private Const SHGFI_SMALLICON As Integer = &H1
    Private Const ILD_TRANSPARENT As Integer = &H1

    ' Fin_BlocNecesarioParaMoverForm


    Private Sub bordeMenu_MouseDown(sender As Object, e As MouseEventArgs) Handles bordeMenu.MouseDown
        ' Pressing on the menu border starts a drag of the whole borderless form.
        moverForm()
    End Sub

    ''' <summary>
    ''' ReleaseCapture first frees the mouse from the control that got the mouse-down. The system
    ''' command then lets Windows drag the form while the button is held.
    ''' </summary>
    Public Sub moverForm()
        ReleaseCapture()
        SendMessage(Me.Handle, WM_SYSCOMMAND, MOUSE_MOVE, 0)
    End Sub


#End Region

    ''' <summary>
    ''' Hides the panel into the tray, showing the balloon with a 500 ms timeout. The click handlers
    ''' call this before starting a worker thread.
    ''' </summary>
    Private Sub MostrarIcono()
        ntfIco.Visible = True
        ntfIco.BalloonTipText = "Digifactin sigue ejecutándose aquí"
        ntfIco.ShowBalloonTip(500)
        Me.Visible = False
    End Sub

    ''' <summary>
    ''' Reverses MostrarIcono; reached from a double-click on the tray icon or the Mostrar menu
    ''' item.
    ''' </summary>
    Private Sub MostrarPanel()
        ntfIco.Visible = False
        Me.Visible = True
    End Sub
    Private Sub ntfIco_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ntfIco.MouseDoubleClick
        MostrarPanel()
    End Sub

    Private Sub tsmnMostrar_Click(sender As Object, e As EventArgs) Handles tsmnMostrar.Click
        MostrarPanel()
    End Sub

    ''' <summary>
    ''' At exactly NIVEL_PROBAR, search and options are enabled but processing and periods are not,
    ''' because those two use &gt; and the others use &gt;=. Below that level all four are disabled.
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Application.EnableVisualStyles()

        pctProcesarFact.Enabled = M_Global.NivelLicencia > M_Global.NivelesLicencia.NIVEL_PROBAR
        CmdProcesarFact.Enabled = M_Global.NivelLicencia > M_Global.NivelesLicencia.NIVEL_PROBAR
        tsmnProcesar.Enabled = M_Global.NivelLicencia > M_Global.NivelesLicencia.NIVEL_PROBAR

        pctBusquedaDocumentos.Enabled = M_Global.NivelLicencia >= M_Global.NivelesLicencia.NIVEL_PROBAR
        CmdBuscar.Enabled = M_Global.NivelLicencia >= M_Global.NivelesLicencia.NIVEL_PROBAR
        tsmnBusqueda.Enabled = M_Global.NivelLicencia >= M_Global.NivelesLicencia.NIVEL_PROBAR

        pctCerrarPeriodos.Enabled = M_Global.NivelLicencia > M_Global.NivelesLicencia.NIVEL_PROBAR
        btnPeriodosTributarios.Enabled = M_Global.NivelLicencia > M_Global.NivelesLicencia.NIVEL_PROBAR
        tsmnPeriodos.Enabled = M_Global.NivelLicencia > M_Global.NivelesLicencia.NIVEL_PROBAR

        pctOpciones.Enabled = M_Global.NivelLicencia >= M_Global.NivelesLicencia.NIVEL_PROBAR
        CmdAbrirConfigurador.Enabled = M_Global.NivelLicencia >= M_Global.NivelesLicencia.NIVEL_PROBAR
        tsmnConfiguracion.Enabled = M_Global.NivelLicencia >= M_Global.NivelesLicencia.NIVEL_PROBAR

        ' A value of 1 overrides the license check above and disables processing. No window handle
        ' exists yet, so HabilitarControl sets Enabled directly.
        If DLLCOM.CUserFact.m_Configuracion.GestionPeriodosCerrados = 1 Then
            HabilitarControl(CmdProcesarFact, False)
            HabilitarControl(pctProcesarFact, False)
        End If

        ' The dispatch-notes edition hides search and periods. It moves processing down 25 px,
        ' options up 80 (70 + 10), and the about link and Label1 up 72 (70 + 2). The shape
        ' container, the line and the form each shrink by 70.
        If EstadoLicencia.VersionNotasDeDespacho Then
            pctBusquedaDocumentos.Visible = False
            CmdBuscar.Visible = False
            pctCerrarPeriodos.Visible = False
            btnPeriodosTributarios.Visible = False

            pctProcesarFact.Location = New System.Drawing.Point(pctProcesarFact.Location.X, (pctProcesarFact.Location.Y + 25))
            CmdProcesarFact.Location = New System.Drawing.Point(CmdProcesarFact.Location.X, (CmdProcesarFact.Location.Y + 25))

            Dim desplazarY = 70

            pctOpciones.Location = New System.Drawing.Point(pctOpciones.Location.X, (pctOpciones.Location.Y - desplazarY - 10))
            CmdAbrirConfigurador.Location = New System.Drawing.Point(CmdAbrirConfigurador.Location.X, (CmdAbrirConfigurador.Location.Y - desplazarY - 10))

            llbAcercaDe.Location = New System.Drawing.Point(llbAcercaDe.Location.X, llbAcercaDe.Location.Y - desplazarY - 2)
            Label1.Location = New System.Drawing.Point(Label1.Location.X, Label1.Location.Y - desplazarY - 2)

            ShapeContainer1.Size = New Size(ShapeContainer1.Width, ShapeContainer1.Height - desplazarY)
            LineShape4.StartPoint = New Point(LineShape4.StartPoint.X, LineShape4.StartPoint.Y - desplazarY)
            LineShape4.EndPoint = New Point(LineShape4.EndPoint.X, LineShape4.EndPoint.Y - desplazarY)

            Size = New Size(Size.Width, Size.Height - desplazarY)


            ' Removes the two hidden tools from the tray context menu, so it matches the visible
            ' buttons.
            cmsMenu.Items.Remove(tsmnBusqueda)
            cmsMenu.Items.Remove(tsmnPeriodos)
        End If

        ' Logo and application name come from resources.
        pLogoApp.Image = My.Resources.digifactin1
        APPname.Text = My.Resources.C_APPLICATION_NAME

    End Sub
    ''' <summary>
    ''' Dragging the title label moves the form, like the menu border.
    ''' </summary>
    Private Sub APPname_MouseDown(sender As Object, e As MouseEventArgs) Handles APPname.MouseDown
        moverForm()
    End Sub

    ''' <summary>
    ''' TopMost is cleared on load; only the About handler sets it back to True.
    ''' </summary>
    Private Sub FrmPanel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.TopMost = False
    End Sub


End Class
