' Entry points of the class's _CUserFact interface that open search, tax-period, option and editor
' forms, and that run OCR-based detection of supplier invoice data. Each form entry point applies
' its gates in the same order: the global exit flag, a product-name check where present, the
' licence check, then a check or setup of the operating account. Failures are recorded in
' m_UltimaExcepcion as an entry of Excepciones. Forms needing their own message loop run on a
' dedicated STA thread that the caller joins, so the call returns only when the form closes;
' editors run as modal dialogs on the caller's thread. Detection goes from an image path through
' OCR and a NIF match against stored suppliers to the shared DetectarDatosProveedorCompleto, which
' fills shared Numero, Fecha and Total fields and returns them as a three-element array.
Imports System.IO
Imports TorneTra.OCRMultiple
Imports BelraFen
Imports DalteRix
Imports OpcionesFirma.COpcionesFirma
Imports melleTia.ObmezaJsonOCR
Imports System.Runtime.InteropServices
Imports System.Threading.Thread
Imports System.Threading
Imports System.Drawing.Imaging

Namespace DLLCOM
Partial Public Class CUserFact

    ''' <summary>
    ''' Permite abrir el buscador de facturas
    ''' </summary>
    Function MostrarFormBuscadorFacturas() As Boolean Implements _CUserFact.MostrarFormBuscadorFacturas
        ' The global exit flag is checked before anything else. In that case this method records
        ' the message but reports True, while the licence and account failures below report False.
        If PriviTix.M_Global.SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            MostrarFormBuscadorFacturas = True
            Exit Function
        End If
        ' m_UltimaExcepcion is cleared first, so a caller reading it after a True result sees no
        ' message left by an earlier call.
        Try
            m_UltimaExcepcion = ""

            If LicenciaCorrecta() = False Then
                m_UltimaExcepcion = Excepciones(8)
                Return False
            End If

            'Si no tiene cuenta de explotación, se le pide y se configura
            If M_Utilidades.ChequearSiTieneCuentaExplotacion() = False Then
                m_UltimaExcepcion = Excepciones(1)
                Return False
            End If

            ' The form runs on its own STA thread, which Windows Forms needs, and Application.Run
            ' gives that thread its own message loop. Join blocks the caller until the form
            ' closes, so the True below means the form was shown and then closed. IsBackground
            ' keeps this thread from holding the process alive.
            Dim m_thread As Thread = New Thread(AddressOf HiloBuscadorFacturas)
            m_thread.IsBackground = True
            m_thread.SetApartmentState(System.Threading.ApartmentState.STA)
            m_thread.Start()
            m_thread.Join()

            Return True
        Catch ex As Exception
            Log(ex)
            m_UltimaExcepcion = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Diálogo para abrir el buscador de facturas.
    ''' </summary>
    Private Sub HiloBuscadorFacturas()

        'Nueva licencia
        If EstadoLicencia.DeboBloquearLaIUDelBuscador Then
            ' This licence check runs on the form thread after the caller's checks have passed, so
            ' when it blocks the form, the calling method still returns True once the thread ends.
            MessageBox.Show("Su licencia no permite abrir el buscador", "Control de licencia", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ComenzarEsperaPlain("Cargando contenido...")
        Dim m_buscador As New FrmBusquedaAvanzada
        ' Application.Run returns only when m_buscador closes, which ends the thread and releases
        ' the Join in MostrarFormBuscadorFacturas.
        Application.Run(m_buscador)
    End Sub


    ''' <summary>
    ''' Firmar Periodos de liquidación tributaria
    ''' </summary>
    Function MostrarFormFirmarPeriodos() Implements _CUserFact.MostrarFormFirmarPeriodos
        ' Delegates with Nothing, which makes the overload below check the stored accounts instead
        ' of using a given one.
        Return MostrarFormFirmarPeriodos(Nothing)
    End Function

    ''' <summary>
    ''' Firmar Periodos de liquidación tributaria
    ''' </summary>
    Function MostrarFormFirmarPeriodos(CuentaExplotacion As CCuentaExplotacion) As Boolean Implements _CUserFact.MostrarFormFirmarPeriodos

        ' Only the expected product name may open this form; otherwise Exit Function leaves the
        ' default Boolean result, False.
        If nombreProducto <> "DigiFactIn" Then
            m_UltimaExcepcion = Excepciones(14)
            Exit Function
        End If

        If PriviTix.M_Global.SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            MostrarFormFirmarPeriodos = False
            Exit Function
        End If

        Try
            m_UltimaExcepcion = ""


            If LicenciaCorrecta() = False Then
                m_UltimaExcepcion = Excepciones(8)
                Return False
            End If
            ' Licence levels of 8 or lower do not open the form, yet the method returns True with
            ' the message set. For example, NivelLicencia = 8 records Excepciones(14) and returns
            ' True without starting the thread.
            If NivelLicencia <= 8 Then
                m_UltimaExcepcion = Excepciones(14)
                MostrarFormFirmarPeriodos = True
                Exit Function
            End If
            'Si no tiene cuenta de explotación, se le pide y se configura
            If CuentaExplotacion Is Nothing Then
                If M_Utilidades.ChequearSiTieneCuentaExplotacion() = False Then
                    m_UltimaExcepcion = Excepciones(1)
                    Return False
                End If
            Else
                ' A given account is assigned to the session directly. If that assignment throws,
                ' the code falls back to the same stored-account check used when no account is
                ' passed.
                Try
                    CuentaSesion = CuentaExplotacion
                Catch
                    If M_Utilidades.ChequearSiTieneCuentaExplotacion() = False Then
                        m_UltimaExcepcion = Excepciones(1)
                        Return False
                    End If
                End Try

            End If

            ' Same STA thread and Join pattern as the invoice search: the call blocks until the
            ' periods form closes.
            Dim m_thread As Thread = New Thread(AddressOf HiloPeriodosLiquidacion)
            m_thread.IsBackground = True
            m_thread.SetApartmentState(System.Threading.ApartmentState.STA)
            m_thread.Start()
            m_thread.Join()

            Return True
        Catch ex As Exception
            Log(ex)
            ' The exception is logged but its message is not copied into m_UltimaExcepcion, which
            ' stays empty after the clear above.
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Diálogo para firmar  liquidaciones tributarias periódicas
    ''' </summary>
    Private Sub HiloPeriodosLiquidacion()

        'Nueva licencia
        If EstadoLicencia.DeboBloquearLaIUDePeriodosDeLiquidacion Then
            MessageBox.Show("Su licencia no permite abrir el formulario de períodos de liquidación tributaria", "Control de licencia", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ComenzarEsperaPlain("Cargando contenido...")
        Dim m_firma As New FrmPeriodosLiquidacion
        Application.Run(m_firma)
    End Sub

    ''' <summary>
    ''' Verificar Periodos de liquidación tributaria
    ''' </summary>
    Function MostrarFormVerificarPeriodos() As Boolean Implements _CUserFact.MostrarFormVerificarPeriodos


        ' Same product gate as the signing form: any other product name returns False through the
        ' default result.
        If nombreProducto <> "DigiFactIn" Then
            m_UltimaExcepcion = Excepciones(14)
            Exit Function
        End If

        If PriviTix.M_Global.SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            MostrarFormVerificarPeriodos = False
            Exit Function
        End If

        Try

            m_UltimaExcepcion = ""
            If LicenciaCorrecta() = False Then
                m_UltimaExcepcion = Excepciones(8)
                Return False
            End If
            ' Same level gate as the signing form: NivelLicencia up to 8 returns True without
            ' showing anything.
            If NivelLicencia <= 8 Then
                m_UltimaExcepcion = Excepciones(14)
                MostrarFormVerificarPeriodos = True
                Exit Function
            End If
            'Si no tiene cuenta de explotación, se le pide y se configura
            If M_Utilidades.ChequearSiTieneCuentaExplotacion() = False Then
                m_UltimaExcepcion = Excepciones(1)
                Return False
            End If

            ' Blocks until the verifier form closes on its own STA thread.
            Dim m_thread As Thread = New Thread(AddressOf HiloVerificadorPeriodos)
            m_thread.IsBackground = True
            m_thread.SetApartmentState(System.Threading.ApartmentState.STA)
            m_thread.Start()
            m_thread.Join()
            Return True

        Catch ex As Exception
            Log(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Diálogo para verificar  liquidaciones tributarias periódicas
    ''' </summary>
    Private Sub HiloVerificadorPeriodos()

        ComenzarEsperaPlain("Cargando contenido...")
        Dim m_verificador As New FrmVerificacionPeriodos
        ' Button1 is hidden before the message loop starts, so the verifier is shown without it.
        m_verificador.Button1.Visible = False
        Application.Run(m_verificador)
    End Sub

    ''' <summary>
    ''' Permite Editar las Cuentas de Explotación
    ''' </summary>
    Sub MostrarFormEditarCuentasExplotacion() Implements _CUserFact.MostrarFormEditarCuentasExplotacion

        ' The editor entry points have no Try block and return nothing, so exceptions from a form
        ' reach the caller. A blocked call can only be told apart from a completed one by reading
        ' m_UltimaExcepcion afterwards.
        If PriviTix.M_Global.SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            Exit Sub
        End If

        m_UltimaExcepcion = ""

        If LicenciaCorrecta() = False Then
            m_UltimaExcepcion = Excepciones(8)
            Exit Sub
        End If

        ' ShowDialog runs the editor modally on the calling thread and uses that thread's message
        ' loop; no separate STA thread is created here.
        Dim frmEdicion As New FrmEdCuentasExplotacion
        With frmEdicion
            .StartPosition = FormStartPosition.CenterParent
            .ShowDialog()
        End With

    End Sub

    ''' <summary>
    ''' Permite Editar las Proveedores
    ''' </summary>
    Sub MostrarFormEditarProveedores() Implements _CUserFact.MostrarFormEditarProveedores

        If PriviTix.M_Global.SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            Exit Sub
        End If

        m_UltimaExcepcion = ""

        If LicenciaCorrecta() = False Then
            m_UltimaExcepcion = Excepciones(8)
            Exit Sub
        End If

        Dim frmEdicion As New FrmEdProveedores
        With frmEdicion
            .StartPosition = FormStartPosition.CenterParent
            .ShowDialog()
        End With

    End Sub

    ''' <summary>
    ''' This overload is not part of the interface. It passes the given collection to the editor's
    ''' constructor and otherwise behaves like the one above.
    ''' </summary>
    Sub MostrarFormEditarProveedores(Proveedores As ColProveedores)

        If PriviTix.M_Global.SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            Exit Sub
        End If

        m_UltimaExcepcion = ""

        If LicenciaCorrecta() = False Then
            m_UltimaExcepcion = Excepciones(8)
            Exit Sub
        End If

        Dim frmEdicion As New FrmEdProveedores(Proveedores)
        With frmEdicion
            .StartPosition = FormStartPosition.CenterParent
            .ShowDialog()
        End With

    End Sub

    ''' <summary>
    ''' Permite Editar los tipos de documentos
    ''' </summary>
    Sub MostrarFormEditarTiposDocumentos() Implements _CUserFact.MostrarFormEditarTiposDocumentos

        If PriviTix.M_Global.SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            Exit Sub
        End If

        m_UltimaExcepcion = ""

        If LicenciaCorrecta() = False Then
            m_UltimaExcepcion = Excepciones(8)
            Exit Sub
        End If

        ' Modal, centred on the parent, like the other editors.
        Dim frmEdicion As New FrmEdTiposDocumentos
        With frmEdicion
            .StartPosition = FormStartPosition.CenterParent
            .ShowDialog()
        End With
    End Sub

    ''' <summary>
    ''' Permite editar los directorios plantillas
    ''' </summary>
    Sub MostrarFormEditarDirectoriosPlantillas() Implements _CUserFact.MostrarFormEditarDirectoriosPlantillas

        If PriviTix.M_Global.SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            Exit Sub
        End If

        m_UltimaExcepcion = ""

        If LicenciaCorrecta() = False Then
            m_UltimaExcepcion = Excepciones(8)
            Exit Sub
        End If

        Dim frmEdicion As New FrmDirPlantillas
        With frmEdicion
            .StartPosition = FormStartPosition.CenterParent
            .ShowDialog()
        End With
    End Sub

    ''' <summary>
    ''' Permite Editar Opciones
    ''' </summary>
    Function MostrarFormOpciones() As Boolean Implements _CUserFact.MostrarFormOpciones

        ' Returns False on the exit flag, while MostrarFormBuscadorFacturas returns True in the
        ' same case.
        If PriviTix.M_Global.SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            MostrarFormOpciones = False
            Exit Function
        End If

        Try

            m_UltimaExcepcion = ""
            If LicenciaCorrecta() = False Then
                m_UltimaExcepcion = Excepciones(8)
                Return False
            End If

            ' Blocks until the options form closes on its own STA thread.
            Dim m_thread As Thread = New Thread(AddressOf HiloOpciones)
            m_thread.IsBackground = True
            m_thread.SetApartmentState(System.Threading.ApartmentState.STA)
            m_thread.Start()
            m_thread.Join()

            Return True
        Catch ex As Exception
            Log(ex)
            m_UltimaExcepcion = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Diálogo para las opciones de DigiFactIn.
    ''' </summary>
    Private Sub HiloOpciones()

        'Nueva licencia
        If EstadoLicencia.DeboBloquearLaIUDeOpciones Then
            ' Blocking here still lets MostrarFormOpciones return True, because the thread simply
            ' ends.
            MessageBox.Show("Su licencia no permite abrir el configurador", "Control de licencia", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ComenzarEsperaPlain("Cargando contenido...")
        Dim m_opciones As New FrmOpciones
        Application.Run(m_opciones)
    End Sub

    Sub MostrarFormAcercade() Implements _CUserFact.MostrarFormAcercade

        If PriviTix.M_Global.SalirDeDigiFactIn Then
            m_UltimaExcepcion = Excepciones(9)
            Exit Sub
        End If

        ' Errors while showing the about box are only logged. m_UltimaExcepcion is neither cleared
        ' nor set, and no licence check is made.
        Try
            Dim m_Acercade As New FrmAbout
            m_Acercade.ShowDialog()
        Catch ex As Exception
            Log(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Makes sure the session has an operating account. Without an argument it defers to the
    ''' stored-account check. With one, it makes the user complete Nombre and NIF if either is
    ''' empty, merges the stored accounts into CuentasExplotacion, adds and saves the given account
    ''' when the collection lacks that same object, and assigns it to CuentaSesion. It returns False
    ''' when the user cancels or any step throws.
    ''' </summary>
    Private Function ComprobacionCuentaExplotacion(cuentaExplotacion As CCuentaExplotacion) As Boolean
        Try

            ' The trace records the parameter as the text Nothing unless an account is given, in
            ' which case its ToString replaces it.
            Dim arrParams(0) As CParametro
            arrParams(0) = New CParametro("cuentaExplotacion", "CCuentaExplotacion", "Nothing")
            If Not cuentaExplotacion Is Nothing Then arrParams(0).Valor = cuentaExplotacion.ToString

            Dim oReg As CRegFuncion = Registrar("CUserFact", "ComprobacionCuentaExplotacion", Parametros(arrParams), "", TipoTraza.Informacion, "Inicia la comprobación de si existe cuenta de explotación con la que trabajar DigiFactIn", 2)

            If cuentaExplotacion Is Nothing Then
                oReg.Escribir(TipoTraza.Informacion, "No nos ha pasado por parámetro ninguna cuenta de explotación, comprobamos si tiene alguna con la que podamos empezar a utilizar DigiFactIn")

                'Si no tiene cuenta de explotación, se le pide y se configura
                If M_Utilidades.ChequearSiTieneCuentaExplotacion() = False Then
                    oReg.Escribir(TipoTraza.Informacion, "No poseé ninguna cuenta de Explotación además ha presionado sobre cancelar en el primer inicio")
                    m_UltimaExcepcion = Excepciones(1)
                    Return False
                End If

            Else
                oReg.Escribir(TipoTraza.Informacion, "Nos pasa la cuenta de Explotación por parámetro")

                Dim NuevaCuenta As Boolean = True

                oReg.Escribir(TipoTraza.Informacion, "Comprobamos que la cuenta de explotación tiene nombre y nif")
                ' If either field is empty, for example a name with an empty NIF, the editor opens
                ' preloaded with this account. Only an OK result continues, and the account used
                ' afterwards is the editor's CuentaSeleccionada, which may be a different object
                ' from the argument.
                If String.IsNullOrEmpty(cuentaExplotacion.Nombre) OrElse String.IsNullOrEmpty(cuentaExplotacion.NIF) Then
                    oReg.Escribir(TipoTraza.Informacion, "La cuenta de explotación proporcionada no es correcta, se lo indicamos")
                    Dim frmEdicion As New FrmEdCuentasExplotacion(cuentaExplotacion)
                    frmEdicion.lbTitulo.Text = "Introduzca, al menos, Nombre y NIF de la cuenta de Explotacion"
                    frmEdicion.lbTitulo.AutoSize = False
                    frmEdicion.lbTitulo.Height = 40
                    frmEdicion.StartPosition = FormStartPosition.CenterParent
                    If frmEdicion.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
                        oReg.Escribir(TipoTraza.Informacion, "Cancela la operación de registrar una cuenta de Explotación")
                        m_UltimaExcepcion = Excepciones(1)
                        Return False
                    End If
                    oReg.Escribir(TipoTraza.Informacion, "Introduce correctamente la cuenta de Explotación")
                    cuentaExplotacion = frmEdicion.CuentaSeleccionada
                End If

                oReg.Escribir(TipoTraza.Informacion, "Insertamos la cuenta de Explotación en la base de datos de cuentas de Explotación")
                ' Stored accounts are merged into the current collection, skipping any whose NIF
                ' the collection reports as contained or whose name already appears, so an account
                ' is not listed twice under either field.
                Dim cuentas = CuentasExplotacion
                For Each cx As CCuentaExplotacion In M_Utilidades.ObtenerCuentasExplotacion()
                    If Not cuentas.Contains(cx.NIF) AndAlso Not M_Utilidades.ColeccionContieneCuentaExplotacionConNombre(cuentas, cx.Nombre) Then
                        cuentas.Add(cx)
                    End If
                Next
                If Not cuentas Is Nothing Then
                    'Primero vemos si la cuenta pasada por parámetro ya existe
                    For Each cx As CCuentaExplotacion In cuentas
                        ' Is compares references, so the account counts as existing only when it
                        ' is the very same object. An equal account built elsewhere is treated as
                        ' new, added and saved.
                        If cx Is cuentaExplotacion Then
                            NuevaCuenta = False
                            Exit For
                        End If
                    Next
                Else
                    cuentas = New ColCuentasExplotacion
                End If
                ' Storage is written only when the account was added. An account already present
                ' is assigned to the session without saving.
                If NuevaCuenta Then
                    cuentas.Add(cuentaExplotacion)
                    M_Utilidades.GuardarCuentasExplotacion(cuentas)
                End If

                oReg.Escribir(TipoTraza.Informacion, "Asignamos la cuenta a la sesión que abrimos de DigiFactIn")
                CuentaSesion = cuentaExplotacion

            End If

            Return True
        Catch ex As Exception
            ' No Log call is made here; the error reaches the caller only through
            ' m_UltimaExcepcion and the False result.
            m_UltimaExcepcion = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Forwards only the certified invoices among the given results to the plugins; results of any
    ''' other document type are dropped, and bTodos is passed through unchanged. A collection with
    ''' no certified invoices still calls EnviarDocPorPlugins, with an empty ColFacturas.
    ''' </summary>
    Function EnviarDocumentosAPlugin(bTodos As Boolean, ColDocumentos As ColResultados) As Boolean
        If nombreProducto <> "DigiFactIn" Then
            m_UltimaExcepcion = Excepciones(14)
            Exit Function
        End If

        Try
            Dim coldocs As New ColFacturas
            For Each d As CResultado In ColDocumentos
                If d.TipoDocumento = C_FacturaCertificada Then coldocs.Add(d.Factura_Certificada)
            Next

            EnviarDocPorPlugins(bTodos, coldocs)
            Return True
        Catch ex As Exception
            m_UltimaExcepcion = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Full detection for one image file: it loads the file into the editing control, runs
    ''' unfiltered OCR on page 1, reads tax identifiers from the text and picks the stored supplier
    ''' whose NIF matches. ProveedorEncontrado is set for the caller. The complete OCR text goes to
    ''' the shared detector, which reuses it on page 1 instead of running OCR again when
    ''' m_Configuracion.LeerImporte permits reading.
    ''' </summary>
    Public Function DeteccionCompletaDocumento(ruta As String, Optional ByRef ProveedorEncontrado As CProveedor = Nothing) As CDatoFactura() Implements _CUserFact.DeteccionCompletaDocumento
        If nombreProducto <> "DigiFactIn" Then
            m_UltimaExcepcion = Excepciones(14)
            Exit Function
        End If

        InstanciarMotorOcr("")

        QuararelLog.LogServidor("Entro a la función DeteccionCompletaDocumento")

        Dim m_control As New CntrlEditImaging

        With m_control
            ' The image is loaded into the WPF editor only when the control created one; the OCR
            ' call below receives its own Bitmap in either case.
            If Not .EditImageWpf Is Nothing Then
                .EditImageWpf.LoadImagenFile(ruta)
            End If

        End With
        Dim resocr As Boolean

        Dim resultadosOCRParciales As New List(Of TorneTra.ResultadoOcr)

        ' The bitmap is disposed right after OCR, so the file at ruta is not kept open by it.
        Dim Img As New Bitmap(ruta)
        resocr = m_control.StartTorneTraArchivo(1, RelacionConjuntoFiltrosEstandar.SINFILTROS, resultadosOCRParciales, False, Img)
        Img.Dispose()

        Dim DatosFac As New clsDatosFacturas

        ' The complete OCR text is parsed into DatosFac, whose colCIF holds the identifiers read
        ' from the document.
        DatosFac.ProcesarResultadoDatosOCR(m_control.ResultadoOCRCompleto)
        Dim proveedorDetectado As CProveedor = Nothing
        Try
            Dim indiceIF As Integer = 0
            m_Proveedores = M_Utilidades.ObtenerProveedores()
            Dim maxcifs As Integer = DatosFac.colCIF.Count
            ' colCIF is indexed from 1. Each identifier is compared with every stored supplier's
            ' NIF after lowercasing and trimming both, and the first match ends both loops.
            ' Example: a read value " b12345678" and a stored NIF "B12345678" both become
            ' "b12345678" and match.
            For indiceIF = 1 To maxcifs Step 1
                If DatosFac.colCIF.Count < indiceIF Then
                    Exit For
                End If
                If Not m_Proveedores Is Nothing Then
                    For Each prov As CProveedor In m_Proveedores
                        If prov.NIF.ToLower.Trim = DatosFac.colCIF.Item(indiceIF).ToLower.Trim Then
                            If proveedorDetectado Is Nothing OrElse Not proveedorDetectado Is prov Then
                                proveedorDetectado = prov
                            End If
                            If Not proveedorDetectado Is Nothing Then Exit For
                        End If
                    Next
                End If
                If Not proveedorDetectado Is Nothing Then Exit For
            Next
            ' The session account is taken as the first stored one. If m_CuentasExplotacion is
            ' empty, First throws, the Catch only logs it, and LocalizarProveedor is skipped.
            CuentaExplotacion = m_CuentasExplotacion.First()

            LocalizarProveedor(DatosFac)
        Catch ex As Exception
            Log(ex)
        End Try

        ' The result starts as the Proveedor member and is replaced by the NIF match when one was
        ' found, so a direct identifier match takes precedence.
        ProveedorEncontrado = Proveedor

        If Not proveedorDetectado Is Nothing Then
            ProveedorEncontrado = proveedorDetectado
        End If

        Using ImgDetectar As New Bitmap(ruta)
            ' Nothing is passed as the image. The OCR text is passed as ResOCR, so the page-1
            ' branch of the shared detector uses that text instead of running OCR.
            Return DetectarDatosProveedorCompleto(Nothing, ProveedorEncontrado, 1, m_control.ResultadoOCRCompleto)
        End Using
    End Function

    ''' <summary>
    ''' Función que detecta los datos de un proveedor desde una factura físicamente.
    ''' </summary>
    ''' <param name="factura">Ruta en la que se encuentra la factura.</param>
    Public Function DetectarDatosProveedorCompleto(factura As String, cif As String, pagina As Integer) As CDatoFactura() Implements _CUserFact.DetectarDatosProveedorCompleto

        ' Exit Function here returns Nothing, the default for an array result.
        If nombreProducto <> "DigiFactIn" Then
            m_UltimaExcepcion = Excepciones(14)
            Exit Function
        End If

        ' The file is opened as a Bitmap and the supplier is taken from Proveedores by cif before
        ' the shared overload runs. Any exception is logged by its message only, and the function
        ' then returns Nothing.
        Try

            Dim m_imagen As New Bitmap(factura)
            Dim nuevoProveedor As New CProveedor
            Dim listaProveedores = Me.Proveedores

            Return DetectarDatosProveedorCompleto(m_imagen, Proveedores.Item(cif), pagina)

        Catch ex As Exception
            Log(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shared detector that fills the shared Numero, Fecha and Total fields and returns them as
    ''' CDatoFactura values. Because the method is Shared, the fields it uses without an instance
    ''' belong to the type, so calls that overlap share the same results, filter and PaginaTotal.
    ''' </summary>
    Public Shared Function DetectarDatosProveedorCompleto(imagen As Drawing.Bitmap, proveedor As CProveedor, pagina As Integer, Optional ResOCR As String = "", Optional OtrosResultados As List(Of TorneTra.ResultadoOcr) = Nothing, Optional AplicarFiltrosSoloSiIneterminado As Boolean = False, Optional CIFCuentaExplotacion As String = "", Optional CodPostalCuentaExplotacion As String = "") As CDatoFactura()

        If nombreProducto <> "DigiFactIn" Then
            Log("Licencia no adecuada para ejecutar esta función")
            Exit Function
        End If

        ' When the caller asks for filters only on undetermined results, the OCR engine is not
        ' re-created and the existing one is reused.
        If AplicarFiltrosSoloSiIneterminado = False Then
            InstanciarMotorOcr("")
        End If
        ' The three results are cleared first, so values from a previous call never carry into
        ' this one. If every step fails, they come back as empty strings.
        Numero = String.Empty
        Fecha = String.Empty
        Total = String.Empty

        QuararelLog.LogServidor("Entro a la función DetectarDatosProveedorCompleto")

        Dim resOCR_DetectarDatosProveedor As TorneTra.ResultadoOcr
        Try

            Dim resultadoOCR As String = ""

            ' The supplier is reloaded by NIF, so the filter and formats used are the stored ones;
            ' the argument supplies only its NIF.
            proveedor = M_Utilidades.ProveedorPorNif(proveedor.NIF)

            ' The supplier's filter is saved here and written back after the search below, so
            ' whatever the search leaves in proveedor.FiltroOCR is replaced by the value read at
            ' the start.
            Filtro = proveedor.FiltroOCR

            ' On page 1, a non-empty ResOCR is reused; otherwise OCR runs with the supplier's
            ' filter. On a later page, OCR runs only if the page equals PaginaTotal as left by the
            ' previous call. Both branches need LeerImporte to permit reading. Example: page 3
            ' with PaginaTotal 2 runs no OCR, and resultadoOCR stays empty.
            If (m_Configuracion.LeerImporte = EImportesAutomaticosOCR.Permite_la_lectura) And (pagina = 1) Then
                If ResOCR <> String.Empty Then
                    resultadoOCR = ResOCR
                    resOCR_DetectarDatosProveedor = New TorneTra.ResultadoOcr : resOCR_DetectarDatosProveedor.Texto = ResOCR
                Else
                    resOCR_DetectarDatosProveedor = FactoriaOcr.ProcesarOcrConjuntoDeFiltrosEspecifico(imagen, Nothing, CType(proveedor.FiltroOCR, RelacionConjuntoFiltrosEstandar), pagina)
                    resultadoOCR = resOCR_DetectarDatosProveedor.Texto
                End If
            ElseIf (m_Configuracion.LeerImporte = EImportesAutomaticosOCR.Permite_la_lectura) And (pagina <> 1) And (pagina = PaginaTotal) Then
                'En la última página
                resOCR_DetectarDatosProveedor = FactoriaOcr.ProcesarOcrConjuntoDeFiltrosEspecifico(imagen, Nothing, CType(proveedor.FiltroOCR, RelacionConjuntoFiltrosEstandar), pagina)
                resultadoOCR = resOCR_DetectarDatosProveedor.Texto


            End If

            QuararelLog.LogServidor(proveedor.NIF)

            Dim obtDatOK As Boolean = False
            ' PaginaTotal is overwritten with the current page after the check above, so each call
            ' sets the value that the next call compares against.
            PaginaTotal = pagina

            Try
                obtDatOK = ObtenerDatosCompleto(resultadoOCR, pagina, proveedor.FactFormatoNumero, proveedor.FactFormatoFecha, PaginaTotal, proveedor.NIF, CIFCuentaExplotacion, CodPostalCuentaExplotacion, "")
            Catch ex As Exception
                ' If extraction throws, an empty OtrosResultados is treated as none. More than one
                ' result clears the filter restriction, even if the caller asked for it.
                QuararelLog.LogServidor("VERFICACIONDATOS " + ex.Message)
                ''NO CONSIDERAMOS ESTA EXCEPCION A MENOS QUE SI ESTAMOS EN ENTREGA DE PAGES PERO DE MOMENTO LO DEJAMOS ASÍ ES PARA AGILIZAR
                If OtrosResultados IsNot Nothing AndAlso OtrosResultados.Count = 0 Then OtrosResultados = Nothing
                If OtrosResultados IsNot Nothing AndAlso OtrosResultados.Count > 1 Then
                    AplicarFiltrosSoloSiIneterminado = False
                End If
            End Try

            ' The best-result search is considered when there are no other results, or when
            ' several exist and extraction failed; exactly one other result skips it.
            If OtrosResultados Is Nothing OrElse (OtrosResultados.Count > 1 AndAlso obtDatOK = False) Then

                ' buscarMejorResultado starts True and can only be lowered by the inner checks.
                ' Example: OCR text present, extraction failed and filters unrestricted keeps it
                ' True, and the search runs; a successful extraction sets it False. With OCR text
                ' present, extraction failed, filter 0 or -1 and filters restricted, the inner
                ' condition is false, so it stays True.
                Dim buscarMejorResultado As Boolean = True
                If IsNothing(resOCR_DetectarDatosProveedor) OrElse Not String.IsNullOrEmpty(resOCR_DetectarDatosProveedor.Texto) Then
                    If String.IsNullOrEmpty(resultadoOCR) OrElse obtDatOK = True OrElse
                                ((Not proveedor.FiltroOCR = 0 AndAlso Not proveedor.FiltroOCR = -1) OrElse proveedor.FiltroOCR = 9 OrElse AplicarFiltrosSoloSiIneterminado = False) Then
                        ''Solo haremos filtros si el el OCR normal (SinFiltros)
                        '' ha fallado o no ha encontrado una desición vĺida para ese campo,
                        '' evaluar retornos de datosAprender, en el momento qeu formatnumero no funciona tampoco,
                        '' y en cierta manera por necedad, hay qeu cruzar información aprendida con OCR (fecha/numero/total)
                        buscarMejorResultado = (Not String.IsNullOrEmpty(resultadoOCR)) AndAlso obtDatOK = False AndAlso AplicarFiltrosSoloSiIneterminado = False
                    End If
                End If
                If buscarMejorResultado Then
                    ObtenerMejorResultadoCompleto(imagen, PaginaTotal, proveedor.FactFormatoNumero, proveedor.FactFormatoFecha, OtrosResultados, proveedor.NIF, CIFCuentaExplotacion, proveedor.codPostal, "")
                End If

            End If

            ' Restores the filter saved at the start. An exception that jumps to the Catch skips
            ' this restore.
            proveedor.FiltroOCR = Filtro

        Catch ex As Exception
            Log(ex)

        End Try

        ' The collection holds the three values tagged ATravesERP. Each returned CDatoFactura
        ' refers to that collection, is tagged Manual and takes its type from m_TiposDatos.
        Dim coldatos As New ColDatosFactura
        coldatos.Add(CDatoFactura.ETipoDato.Numero, CDatoFactura.ETipoIntroduccion.ATravesERP, Numero)
        coldatos.Add(CDatoFactura.ETipoDato.Fecha, CDatoFactura.ETipoIntroduccion.ATravesERP, Fecha)
        coldatos.Add(CDatoFactura.ETipoDato.Total, CDatoFactura.ETipoIntroduccion.ATravesERP, Total)

        Dim datoNumero As New CDatoFactura(coldatos, m_TiposDatos.Item(CDatoFactura.ETipoDato.Numero), CDatoFactura.ETipoIntroduccion.Manual, Nothing, Nothing, Numero)
        Dim datoFecha As New CDatoFactura(coldatos, m_TiposDatos.Item(CDatoFactura.ETipoDato.Fecha), CDatoFactura.ETipoIntroduccion.Manual, Nothing, Nothing, Fecha)
        Dim datoTotal As New CDatoFactura(coldatos, m_TiposDatos.Item(CDatoFactura.ETipoDato.Total), CDatoFactura.ETipoIntroduccion.Manual, Nothing, Nothing, Total)

        Dim datos() As CDatoFactura

        ' The array grows one slot at a time, ending with three elements in fixed order: index 0
        ' number, 1 date, 2 total.
        ReDim Preserve datos(0)
        datos(0) = datoNumero
        ReDim Preserve datos(1)
        datos(1) = datoFecha
        ReDim Preserve datos(2)
        datos(2) = datoTotal

        Return datos

    End Function

    ''' <summary>
    ''' Reads invoice data with a template: first with rutaPlantilla, then, if that fails, with each
    ''' other .pla4 file in the same folder until one succeeds. The supplier is a new CProveedor
    ''' with only its NIF set. The invoice path is also written to m_Configuracion.EscanerAsociado
    ''' and stays there after the call.
    ''' </summary>
    Function DetectarDatosProveedorDesdePlantilla(rutaFactura As String, rutaPlantilla As String, proveedor As String, tipo As String, periodo As String) As CDatoFactura() Implements _CUserFact.DetectarDatosProveedorDesdePlantilla

        If nombreProducto <> "DigiFactIn" Then
            m_UltimaExcepcion = Excepciones(14)
            Exit Function
        End If

        InstanciarMotorOcr("")

        QuararelLog.LogServidor("Entro a la función DetectarDatosProveedorDesdePlantilla")

        m_Configuracion.EscanerAsociado = rutaFactura

        Dim col As New ColTiposDocumentos
        Dim prov As New CProveedor
        Dim colProv As New ColProveedores
        colProv.Add(prov)
        Dim plantilla As CPlantillaOCRSinInterfaz
        Try
            Dim td As New CTipoDocumento(C_FacturaCertificada)
            prov.NIF = proveedor
            Dim miTipo As CEmpresa.Persona
            ' Any tipo other than exactly "Fisica" gives Juridica.
            If tipo = "Fisica" Then miTipo = CEmpresa.Persona.Fisica Else miTipo = CEmpresa.Persona.Juridica
            Dim resultadosOCRParciales As List(Of TorneTra.ResultadoOcr) = Nothing
            If Not ComprobarDatosOCR(resultadosOCRParciales, plantilla, rutaPlantilla, rutaFactura, td, prov, periodo) Then
                ' Directory.GetFiles lists the whole folder. Files with other extensions and the
                ' first template itself are skipped but still advance index.
                Dim mifichero As String() = Directory.GetFiles(Path.GetDirectoryName(rutaPlantilla))
                Dim index As Integer = 0
                ' The template left after the first attempt is kept so that it can be restored.
                Dim miPlantilla As CPlantillaOCRSinInterfaz = plantilla
                For Each archivo As String In mifichero
                    If Path.GetExtension(archivo) = ".pla4" And archivo <> rutaPlantilla Then
                        If ComprobarDatosOCR(resultadosOCRParciales, plantilla, archivo, rutaFactura, td, prov, periodo) Then Exit For
                    End If
                    ' When the loop reaches the last file without a match, plantilla is reset to
                    ' the first attempt's template, so a failed search returns data read with the
                    ' template first asked for. A match on the last file exits before this line
                    ' and keeps the matching template.
                    If index = mifichero.Length - 1 Then plantilla = miPlantilla
                    index += 1
                Next
            End If
        Catch ex As Exception
            Log(ex)
        End Try
        ' Returns the data of whichever template remains selected; this line is also reached after
        ' an exception is caught and logged above.
        Return plantilla.ColDatos.ArrayDatosFactura
    End Function

End Class
End Namespace
