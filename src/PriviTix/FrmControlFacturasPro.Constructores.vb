' Builds the invoice control form and fills its provider, account and document-type lists from a
' background thread. Each constructor runs InitializeComponent, loads the supplier configuration
' and starts the OCR engine. It then creates the window handle and starts a background STA thread.
' That thread's entry point hands the work to BackgroundStart, which marshals itself onto the UI
' thread and reads shared state on CUserFact. The CuentaExplotacion property keeps the form and
' its OCR template pointing at the same account.
Imports PriviTix.dllCom
Imports Microsoft.VisualBasic.PowerPacks
Imports System.IO
Imports System.Threading
Imports System.Linq.Expressions
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Services.Discovery
Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports System.Xml.Serialization
Imports System.Collections.ObjectModel
Imports PriviTix.dllCom.M_Utilidades
Imports PriviTix.dllCom.M_Licencias

Partial Friend Class FrmControlFacturasPro
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnMasRegistrar As System.Windows.Forms.Button
    Friend WithEvents cnMenuRegistrar As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmnEnviarAlRegistrar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnEnviarAlRegistrarUltimaFactura As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnNoEnviar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnMostrarPorNIF As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmbProveedorNIF As System.Windows.Forms.ComboBox
    Public WithEvents cmbCuentasExplotacionNIF As System.Windows.Forms.ComboBox
    Friend WithEvents tsmnImportarPDF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnImportarPDFsCarpeta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmnUtilizarPaginaSeparadora As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents bordeInfo As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Private WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents rctPnZonas As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents tsmnUtilizarCodigoBarras As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents numFacturaTotal As System.Windows.Forms.TextBox
    Friend WithEvents numFacturaActual As System.Windows.Forms.TextBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnAdquirir As System.Windows.Forms.Button
    Friend WithEvents btnConfAdq As System.Windows.Forms.Button
    Friend WithEvents btnProcesarDoc As System.Windows.Forms.Button
    Friend WithEvents btnProcesarDir As System.Windows.Forms.Button
    Friend WithEvents btnDocDigitizer As System.Windows.Forms.Button

    Dim C_PORTAPAPELES As Boolean = True

    ''' <summary>
    ''' OCR template whose CuentaExplotacion is kept in step by the property below; while it is
    ''' Nothing, only the form's field changes.
    ''' </summary>
    Private WithEvents Plantilla As dllCom.CPlantillaOCR

    ' m_CuentaExplotacion se usa para desacoplar, cuando se cargue Facturas
    ' del DataViewBox tener una referencia a la Cuenta de Explotación actual.
    Private m_CuentaExplotacion As dllCom.CCuentaExplotacion

    Private RecargarPlantillaCambioProvedor As Boolean = True


    Friend Property CuentaExplotacion() As CCuentaExplotacion
        Get
            Return m_CuentaExplotacion
        End Get
        Set(ByVal value As CCuentaExplotacion)
            ' Ante la imposibilidad o desconocimiento de bindear
            ' la Cuenta de Explotación desde aqui, recurrimos a pasarla desde codigo.
            m_CuentaExplotacion = value
            ' The account is pushed to the template only if one exists when the property is set; a
            ' template assigned afterwards does not receive it from this setter.
            If Me.Plantilla IsNot Nothing Then
                Me.Plantilla.CuentaExplotacion = value
            End If
        End Set
    End Property

    ' Initializes the control menu invoice Pro.
    Public Sub New()
        Me.InitializeComponent()

#If DEBUG Then
#Else
        Try
#End If
        Try
            ' The wait message is closed in the Finally below as soon as the thread has started,
            ' not when the background loading finishes.
            M_Global.ComenzarEsperaPlain("Un momento, estamos cargando el contenido...")
            M_Utilidades.cambiarDicNifXDicXML(PriviTix.dllCom.CUserFact.m_Configuracion.DirConfigAutoProveedores)
            Me.cntrlEdImg.Tipo = CntrlEditImaging.TipoEntrada.ZonasOCR
            Me.cntrlEdImg.AutomaticoCopiaTexto = True

            Application.EnableVisualStyles()
            PriviTix.dllCom.CUserFact.InstanciarMotorOcr("")

            ' Background thread so it never keeps the process alive. BackgroundStart immediately
            ' re-invokes itself on the UI thread, so the combo boxes are only touched from the
            ' thread that owns them.
            ' The window handle is created here, on the UI thread, so that InvokeRequired and
            ' Invoke work from the loading thread.
            Dim hForm As IntPtr = Me.Handle
            Dim oThread As System.Threading.Thread = New System.Threading.Thread(AddressOf HBackStart)
            oThread.IsBackground = True
            ' Apartment state can only be set before Start, so this line must stay ahead of
            ' oThread.Start().
            oThread.SetApartmentState(System.Threading.ApartmentState.STA)
            oThread.Start()
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
#If Not DEBUG Then

        End Try
#End If
        Finally
            M_Global.terminarEsperaPlain()
        End Try
    End Sub

    ''' <summary>
    ''' Thread entry point; it has no body of its own beyond calling BackgroundStart, which switches
    ''' to the UI thread.
    ''' </summary>
    Public Sub HBackStart()
        BackgroundStart()
    End Sub

    Public Sub BackgroundStart()
        If Me.InvokeRequired Then
            ' Control.Invoke blocks the loading thread until the UI thread has run the whole Else
            ' branch, so the thread ends only after the combos are filled.
            Me.Invoke(New _generico(AddressOf BackgroundStart))
        Else
            Try
                ' Session-level caches are cleared on every form load. The global lists below are
                ' fetched only while they are Nothing, so they are loaded once and then shared by
                ' later forms.
                PriviTix.dllCom.CUserFact.ProveedoresSesion = Nothing
                PriviTix.dllCom.CUserFact.bNoMasProveedores = False
                PriviTix.dllCom.CUserFact.TiposDocumentosSesion = Nothing
                If PriviTix.dllCom.CUserFact.m_Proveedores Is Nothing Then PriviTix.dllCom.CUserFact.m_Proveedores = M_Utilidades.ObtenerProveedores()
                If PriviTix.dllCom.CUserFact.m_CuentasExplotacion Is Nothing Then PriviTix.dllCom.CUserFact.m_CuentasExplotacion = M_Utilidades.ObtenerCuentasExplotacion()
                If PriviTix.dllCom.CUserFact.m_TiposDocumentos Is Nothing Then PriviTix.dllCom.CUserFact.m_TiposDocumentos = M_Utilidades.ObtenerTiposDocumentos(True)
                ' The combos are filled before any selection is made, because the lookups below
                ' search their Items.
                cargarProveedores()
                cargarCuentasExplotacion()
                reColocarFacturaCertificada()
                ' FindStringExact returns -1 when no type matches the configured name, which leaves no
                ' document type selected.
                cmbTipoDocumento.SelectedIndex = cmbTipoDocumento.FindStringExact(PriviTix.dllCom.CUserFact.m_Configuracion.TipoDocumento)
                ' With a session account, the matching item is selected and the combo is locked.
                ' If no item matches, nothing is selected, yet the combo is still disabled.
                If PriviTix.dllCom.CUserFact.CuentaSesion IsNot Nothing Then
                    For Each oItem As ItemEmpresa In cmbCuentasExplotacion.Items
                        If CType(oItem.Empresa, PriviTix.dllCom.CCuentaExplotacion) = PriviTix.dllCom.CUserFact.CuentaSesion Then
                            cmbCuentasExplotacion.SelectedItem = oItem
                            ' Clears the text highlight that selecting an item leaves in the
                            ' editable part of the combo.
                            cmbCuentasExplotacion.SelectionLength = 0
                            Exit For
                        End If
                    Next
                    cmbCuentasExplotacion.Enabled = False
                Else
                    Dim bEncontrada As Boolean = False
                    ' The configured default account is stored as a NIF and compared with each
                    ' item's NIF. For example, if it equals the NIF of the third item, that item
                    ' is selected and the loop stops.
                    If PriviTix.dllCom.CUserFact.m_Configuracion.CuentaPorDefecto IsNot Nothing Then
                        For Each oItemDefecto As ItemEmpresa In cmbCuentasExplotacion.Items
                            If oItemDefecto.Empresa.NIF = PriviTix.dllCom.CUserFact.m_Configuracion.CuentaPorDefecto Then
                                cmbCuentasExplotacion.SelectedItem = oItemDefecto
                                bEncontrada = True
                                Exit For
                            End If
                        Next
                    End If
                    ' Falls back to the first item when no default is configured or none matched.
                    ' On an empty combo, index 0 throws, and the Catch below logs the error and
                    ' shows it.
                    If Not bEncontrada Then cmbCuentasExplotacion.SelectedIndex = 0
                    ' When TipoGestion is 0, the user cannot change the account chosen above.
                    If PriviTix.dllCom.CUserFact.m_Configuracion.TipoGestion = 0 Then cmbCuentasExplotacion.Enabled = False
                End If
                HabilitarControlesSinImagen(False)
                ' Runs only after the combos and their selections are set, so it sees the final
                ' account and document type.
                InicioComun()
            Catch ex As Exception
                M_Global.Log(ex)
                MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End If
    End Sub

    ' Provides the control menu with invoicing Pro.
    '
    ' param CarpetaProcesar: String with the path to the working folder.
    ' param TiposFacturas: collection with the available document types.
    ' param Proveedores: collection with the providers.
    Public Sub New(ByVal CarpetaProcesar As String, ByVal TiposFacturas As ColTiposDocumentos, ByVal Proveedores As ColProveedores)
        ' The form name is sent to the server log before InitializeComponent, so an entry exists
        ' even if initialization fails.
        QuararelLog.LogServidor("FrmControlFacturasPro")

        ' Failures in InitializeComponent are logged with any inner exception and then swallowed,
        ' so construction carries on.
        Try
            Me.InitializeComponent()
        Catch ex As Exception
            QuararelLog.LogServidor(ex.ToString + "---" + If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, ""))
        End Try

        ' Unlike New(), this path neither shows the wait message nor sets AutomaticoCopiaTexto.
        Try
            M_Utilidades.cambiarDicNifXDicXML(PriviTix.dllCom.CUserFact.m_Configuracion.DirConfigAutoProveedores)
            Me.cntrlEdImg.Tipo = CntrlEditImaging.TipoEntrada.ZonasOCR

            Application.EnableVisualStyles()
            PriviTix.dllCom.CUserFact.InstanciarMotorOcr("")

            ' As in New(): the handle first, so that the loading thread invokes on the UI thread.
            Dim hForm As IntPtr = Me.Handle
            Dim oThread As System.Threading.Thread = New System.Threading.Thread(AddressOf HBckStart)
            oThread.IsBackground = True
            oThread.SetApartmentState(System.Threading.ApartmentState.STA)
            ' A thread start method takes a single Object, so the three arguments travel as an
            ' array whose order must match the indexes HBckStart reads.
            oThread.Start(New Object() {CarpetaProcesar, TiposFacturas, Proveedores})
        Catch ex As Exception
            M_Global.Log(ex)
            MessageBox.Show("Error: " & ex.Message, "Panel de Control DigiFactIn", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Unpacks the array by position: 0 is the folder path, 1 the document types and 2 the
    ''' providers, converted with CStr and CType.
    ''' </summary>
    Public Sub HBckStart(ByVal obj As Object)
        BackgroundStart(CStr(obj(0)), CType(obj(1), PriviTix.dllCom.ColTiposDocumentos), CType(obj(2), PriviTix.dllCom.ColProveedores))
    End Sub
End Class
