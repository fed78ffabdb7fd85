' Shows, for one chosen operating account, the verified periods returned by
' ObtenerPeriodosCerrados and whether each one's signature checks out. The constructors load the
' shared provider and account lists if needed, fill the combo, and may lock it to the session
' account or to a configured default. Each selection change starts a background STA thread running
' Cargarperiodos. That method holds a lock on the form and reaches every control through
' Invoke-based helpers. The Shown handler picks the first account when none is selected, which
' starts the first load.
Imports System.Threading

Partial Friend Class FrmVerificacionPeriodos
    ''' <summary>
    ''' Written by LPeriodos on the UI thread and then read by the load thread; the lock in
    ''' Cargarperiodos keeps one load using it at a time.
    ''' </summary>
    Private Periodos As DLLCOM.ColPeriodosLiquidacion

    ''' <summary>
    ''' Constructor del formulario.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        InitializeComponent()
        ' Inicializa los estilos visuales
        Application.EnableVisualStyles()

        ' Both shared lists are filled only when still Nothing, so later forms reuse them;
        ' cargarCuentasExplotacion below needs m_CuentasExplotacion already set.
        If DLLCOM.CUserFact.m_Proveedores Is Nothing Then
            DLLCOM.CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
        End If

        If DLLCOM.CUserFact.m_CuentasExplotacion Is Nothing Then
            DLLCOM.CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
        End If

        cargarCuentasExplotacion()

        ' The session account wins and is matched by reference with Is; the combo is disabled even
        ' when no item matched.
        If (DLLCOM.CUserFact.CuentaSesion) IsNot Nothing Then

            For Each item As ItemEmpresa In cmbCuentasExplotacion.Items
                If CType(item.Empresa, DLLCOM.CCuentaExplotacion) Is DLLCOM.CUserFact.CuentaSesion Then
                    cmbCuentasExplotacion.SelectedItem = item
                    Exit For
                End If
            Next
            cmbCuentasExplotacion.Enabled = False
        ElseIf DLLCOM.CUserFact.m_Configuracion.TipoGestion = DLLCOM.Enumerados.ETipoGestion.UsuarioFirmante Then
            Dim cuentahaencontrado As Boolean = False
            If DLLCOM.CUserFact.m_Configuracion.CuentaPorDefecto IsNot Nothing Then
                For Each item As ItemEmpresa In cmbCuentasExplotacion.Items
                    If item.Empresa.NIF = DLLCOM.CUserFact.m_Configuracion.CuentaPorDefecto Then
                        cmbCuentasExplotacion.SelectedItem = item
                        cuentahaencontrado = True
                        Exit For
                    End If
                Next
            End If
            If Not cuentahaencontrado Then cmbCuentasExplotacion.SelectedIndex = 0
            cmbCuentasExplotacion.Enabled = False
        End If

    End Sub

    Public Sub New(CuentaPreseleccionada As DLLCOM.CCuentaExplotacion)
        ' The base constructor runs first, so its selection stays when no item is the same object
        ' as CuentaPreseleccionada.
        Me.New()
        For Each item As ItemEmpresa In cmbCuentasExplotacion.Items
            If CType(item.Empresa, DLLCOM.CCuentaExplotacion) Is CuentaPreseleccionada Then
                cmbCuentasExplotacion.SelectedItem = item
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Método que carga las empresas en el formulario.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub cargarCuentasExplotacion()
        ' Vacía el combo y agrega las empresas que tiene el usuario.
        If cmbCuentasExplotacion.Items.Count > 0 Then
            cmbCuentasExplotacion.Items.Clear()
        End If
        For Each empresa As DLLCOM.CCuentaExplotacion In DLLCOM.CUserFact.m_CuentasExplotacion
            cmbCuentasExplotacion.Items.Add(New ItemEmpresa(empresa))
        Next
        ' Si sólo tiene una empresa, lo selecciona.
        If cmbCuentasExplotacion.Items.Count = 1 Then
            cmbCuentasExplotacion.SelectedIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' Evento que se lanza cuando cambia la empresa seleccionada. Actualiza la rejilla 
    ''' donde se muestran los periodos.
    ''' </summary>
    ''' <param name="sender">Control que lanza el evento.</param>
    ''' <param name="e">Parámetros relacionados con el evento</param>
    ''' <remarks></remarks>
    Private Sub cmbCuentasExplotacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCuentasExplotacion.SelectedIndexChanged

        If cmbCuentasExplotacion.SelectedItem IsNot Nothing Then

            ' A new thread per selection change; IsBackground lets the process exit while a load
            ' is still running.
            Dim hilo As New Thread(AddressOf Me.Cargarperiodos)
            hilo.IsBackground = True
            hilo.SetApartmentState(ApartmentState.STA)
            hilo.Start()
        End If
    End Sub

    Private Sub Cargarperiodos()
        ' One load at a time: a later selection's thread waits here, then reads the selection
        ' then current, so loads never share Periodos or add to the grid together.
        SyncLock Me
            CambiarEstiloBarraProgreso(True)
            Try
                ' Each pause is 250 ms, so n verified periods take at least 750 + 250·n ms; with 4
                ' periods that is 1.75 s.
                Thread.Sleep(250)
                LPeriodos()

                Thread.Sleep(250)
                LimpiarDgv()
                Thread.Sleep(250)
                For Each Periodo In Periodos
                    ' Periods in any other state are skipped.
                    If Periodo.Estado = EstadoPeriodo.Verificado Then
                        AddPeriodo(Periodo)
                        Threading.Thread.Sleep(250)
                    End If
                Next
            Finally
                ' Runs even when a step throws, so the bar never stays in marquee mode.
                CambiarEstiloBarraProgreso(False)

            End Try
        End SyncLock
    End Sub

    Private Sub LPeriodos()
        ' SelectedItem must be read on the UI thread; Invoke waits, so Periodos is set before the
        ' loop in Cargarperiodos reads it.
        If Me.InvokeRequired Then
            Dim delegado As New _generico(AddressOf LPeriodos)
            Me.Invoke(delegado)
        Else

            Periodos = DLLCOM.CUserFact.ObtenerPeriodosCerrados(CType(CType(cmbCuentasExplotacion.SelectedItem, ItemEmpresa).Empresa, DLLCOM.CCuentaExplotacion))

        End If
    End Sub



    Private Delegate Sub _addperiodo(periodo As DLLCOM.CPeriodoLiquidacion)
    Private Sub AddPeriodo(Periodo As DLLCOM.CPeriodoLiquidacion)
        ' Rows can only be added on the UI thread, so VerificarFirma also runs there.
        If dgvPeriodosVerificados.InvokeRequired Then
            Dim delegado As New _addperiodo(AddressOf AddPeriodo)
            Me.dgvPeriodosVerificados.Invoke(delegado, {
            Periodo
        })
        Else
            Dim validacion As String
            If Periodo.VerificarFirma() Then
                validacion = "Firma correcta"
            Else
                validacion = "Firma errónea"

            End If
            Try
                dgvPeriodosVerificados.Rows.Add(Periodo.Fecha, validacion)
                ' Rows.Count - 1 is the row just added, the only one restyled.
                If validacion = "Firma errónea" Then

                    dgvPeriodosVerificados.Rows(dgvPeriodosVerificados.Rows.Count - 1).DefaultCellStyle.BackColor = Color.Red
                    dgvPeriodosVerificados.Rows(dgvPeriodosVerificados.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.White
                    dgvPeriodosVerificados.Rows(dgvPeriodosVerificados.Rows.Count - 1).DefaultCellStyle.Font = New Drawing.Font("Verdana", 9, FontStyle.Bold)


                End If
            Catch ex As Exception
                ' The failing period gets no row; the message goes to MensajesError and the log,
                ' and the next period is still processed.
                DLLCOM.CUserFact.MensajesError = ex.Message : Log(ex)
            End Try

        End If
    End Sub

    Private Delegate Sub _generico()
    Private Sub LimpiarDgv()
        If Me.InvokeRequired Then
            Dim delegado As New _generico(AddressOf LimpiarDgv)
            ' Unlike LPeriodos, a failing Invoke here is swallowed, so the load thread carries on.
            Try
                Me.Invoke(delegado)
            Catch
            End Try
        Else
            Try
                dgvPeriodosVerificados.Rows.Clear()
            Catch ex As Exception
                Log(ex)
            End Try
        End If

    End Sub

    Private Delegate Sub _CambiarEstiloBarraProgreso(bMarquesina As Boolean)
    Private Sub CambiarEstiloBarraProgreso(bMarquesina As Boolean)
        ' Also used from the Finally block, so swallowing a failing Invoke keeps that block from
        ' throwing.
        If bpgrBusqueda.InvokeRequired Then
            Dim delegado As New _CambiarEstiloBarraProgreso(AddressOf CambiarEstiloBarraProgreso)
            Try
                bpgrBusqueda.Invoke(delegado, {bMarquesina})
            Catch
            End Try

        Else
            If bMarquesina Then
                bpgrBusqueda.Style = ProgressBarStyle.Marquee
            Else
                bpgrBusqueda.Style = ProgressBarStyle.Blocks
            End If
        End If
    End Sub

    Private Sub FrmVerificacionPeriodos_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        terminarEsperaPlain()
        ' Choosing index 0 raises SelectedIndexChanged and starts the first load when the
        ' constructors left nothing selected.
        If Me.cmbCuentasExplotacion.SelectedIndex = -1 Then Me.cmbCuentasExplotacion.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Método que se sobrecarga para que al pulsar escape se cierre la ventana.
    ''' </summary>
    ''' <param name="keyData">Teclas pulsadas</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Escape closes the form; every other key keeps its default handling.
        If keyData = Keys.Escape Then
            'Cerramos el formulario.
            Me.Close()
            Return True
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    Private Sub FrmVerificacionPeriodos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The icon path joins this folder with the configured file name; the background colour
        ' string goes through ColorConverter. Both share one Try, so a bad icon also skips the
        ' colour and the form keeps its designer defaults.
        Dim sRuta As String = M_Utilidades.PathDigiFactIn
        Try


            Dim sRutaIcono As String
            sRutaIcono = IO.Path.Combine(sRuta, DLLCOM.CUserFact.m_Configuracion.Icono)
            Dim Icono As New Icon(sRutaIcono)
            Me.Icon = Icono
            Dim oColorConverter As New System.Drawing.ColorConverter
            Me.BackColor = oColorConverter.ConvertFromString(DLLCOM.CUserFact.m_Configuracion.ColorDeFondo)
        Catch ex As Exception
            Log(ex)

        End Try
    End Sub
End Class
