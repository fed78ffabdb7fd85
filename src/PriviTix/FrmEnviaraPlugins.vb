' Sends a collection of invoices, or of settlement periods, through the plugin manager on a
' background thread, and shows each send result as a UCGrupoEnviado control in a scrolling panel.
' A constructor starts EnviarDocs or EnviarPeriodosLiq, and the worker routes every UI change
' through Acciones, which moves it to the form's thread and dispatches on an Opciones code. When
' not sending everything, items that already have records in DocEnviados are not sent again as a
' whole; only connectors that failed for them, and succeeded in none of their records, are retried
' one at a time. The shared flag continuar drives two animation threads and decides whether the
' button minimises to the tray or closes the form. A control's EvIntentoEnvio event empties the
' panel and rebuilds it from DocEnviados.
Imports System.Xml
Imports PririLia

Public Class FrmEnviaraPlugins
    ''' <summary>
    ''' Only one of Facturas and PeriodosLiq is set, depending on which constructor ran; the other
    ''' stays Nothing.
    ''' </summary>
    Private Facturas As DLLCOM.ColFacturas
    Private PeriodosLiq As DLLCOM.ColPeriodosLiquidacion
    ''' <summary>
    ''' When False, the worker first looks up earlier send records and retries only failed
    ''' connectors instead of resending the item.
    ''' </summary>
    Private bEnviarTodos As Boolean
    ''' <summary>
    ''' Set only by the auto-close constructors; the worker reads it after the last item to decide
    ''' whether to close the form.
    ''' </summary>
    Private bAutoCerrar As Boolean
    ''' <summary>
    ''' Eighteen frames (indexes 0 to 17) for the PictureBox animation in PonerImagen.
    ''' </summary>
    Dim Imagenes(17) As Image
    ''' <summary>
    ''' Thirteen frames (indexes 0 to 12) for the tray icon animation in ManejarIconos.
    ''' </summary>
    Dim iconos(12) As Icon
    ''' <summary>
    ''' Shared between the UI thread and the two animation threads: True while a send run is in
    ''' progress, set by iniciarImagenes and cleared by ParaImagenes; btnAceptar_Click also reads
    ''' it.
    ''' </summary>
    Dim continuar
    ''' <summary>
    ''' One progress step is added per invoice, whether it is resent, skipped or sent in full, so
    ''' the bar reaches Maximum when the loop ends.
    ''' </summary>
    Public Sub New(enviarTodos As Boolean, facts As DLLCOM.ColFacturas)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        bpgrEnvio.Maximum = facts.Count
        Facturas = facts
        bEnviarTodos = enviarTodos
        Imagenes(0) = My.Resources.enviarplug0001
        Imagenes(1) = My.Resources.enviarplug0002
        Imagenes(2) = My.Resources.enviarplug0003
        Imagenes(3) = My.Resources.enviarplug0004
        Imagenes(4) = My.Resources.enviarplug0005
        Imagenes(5) = My.Resources.enviarplug0006
        Imagenes(6) = My.Resources.enviarplug0007
        Imagenes(7) = My.Resources.enviarplug0008
        Imagenes(8) = My.Resources.enviarplug0009
        Imagenes(9) = My.Resources.enviarplug0010
        Imagenes(10) = My.Resources.enviarplug0011
        Imagenes(11) = My.Resources.enviarplug0012
        Imagenes(12) = My.Resources.enviarplug0013
        Imagenes(13) = My.Resources.enviarplug0014
        Imagenes(14) = My.Resources.enviarplug0015
        Imagenes(15) = My.Resources.enviarplug0016
        Imagenes(16) = My.Resources.enviarplug0017
        Imagenes(17) = My.Resources.enviarplug0018

        iconos(0) = My.Resources.icono0001
        iconos(1) = My.Resources.icono0002
        iconos(2) = My.Resources.icono0003
        iconos(3) = My.Resources.icono0004
        iconos(4) = My.Resources.icono0005
        iconos(5) = My.Resources.icono0006
        iconos(6) = My.Resources.icono0007
        iconos(7) = My.Resources.icono0008
        iconos(8) = My.Resources.icono0009
        iconos(9) = My.Resources.icono0010
        iconos(10) = My.Resources.icono0011
        iconos(11) = My.Resources.icono0012
        iconos(12) = My.Resources.icono0013


        ' The window handle is created before the sending thread starts, so that Acciones hands
        ' every step to the form's thread (InvokeRequired is False while there is no handle).
        Dim hForm As IntPtr = Me.Handle
        ' The worker is started last, after every field it reads has been set.
        Dim th As New System.Threading.Thread(AddressOf EnviarDocs)
        ' The apartment state can only be set before Start, so it is set here.
        th.SetApartmentState(Threading.ApartmentState.STA)
        ' A background thread does not keep the process alive if the application exits while
        ' sending.
        th.IsBackground = True
        th.Start()
    End Sub

    Public Sub New(enviarTodos As Boolean, periodos As DLLCOM.ColPeriodosLiquidacion)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        bpgrEnvio.Maximum = periodos.Count
        PeriodosLiq = periodos
        bEnviarTodos = enviarTodos
        Imagenes(0) = My.Resources.enviarplug0001
        Imagenes(1) = My.Resources.enviarplug0002
        Imagenes(2) = My.Resources.enviarplug0003
        Imagenes(3) = My.Resources.enviarplug0004
        Imagenes(4) = My.Resources.enviarplug0005
        Imagenes(5) = My.Resources.enviarplug0006
        Imagenes(6) = My.Resources.enviarplug0007
        Imagenes(7) = My.Resources.enviarplug0008
        Imagenes(8) = My.Resources.enviarplug0009
        Imagenes(9) = My.Resources.enviarplug0010
        Imagenes(10) = My.Resources.enviarplug0011
        Imagenes(11) = My.Resources.enviarplug0012
        Imagenes(12) = My.Resources.enviarplug0013
        Imagenes(13) = My.Resources.enviarplug0014
        Imagenes(14) = My.Resources.enviarplug0015
        Imagenes(15) = My.Resources.enviarplug0016
        Imagenes(16) = My.Resources.enviarplug0017
        Imagenes(17) = My.Resources.enviarplug0018

        iconos(0) = My.Resources.icono0001
        iconos(1) = My.Resources.icono0002
        iconos(2) = My.Resources.icono0003
        iconos(3) = My.Resources.icono0004
        iconos(4) = My.Resources.icono0005
        iconos(5) = My.Resources.icono0006
        iconos(6) = My.Resources.icono0007
        iconos(7) = My.Resources.icono0008
        iconos(8) = My.Resources.icono0009
        iconos(9) = My.Resources.icono0010
        iconos(10) = My.Resources.icono0011
        iconos(11) = My.Resources.icono0012
        iconos(12) = My.Resources.icono0013


        ' As in New(enviarTodos, facts): the handle first, so that Acciones runs on the form's thread.
        Dim hForm As IntPtr = Me.Handle
        Dim th As New System.Threading.Thread(AddressOf EnviarPeriodosLiq)
        th.SetApartmentState(Threading.ApartmentState.STA)
        th.IsBackground = True
        th.Start()
    End Sub

    ''' <summary>
    ''' Chains to the plain constructor, which has already started the worker; hiding the button
    ''' leaves no way to minimise or close by hand.
    ''' </summary>
    Public Sub New(bAutoClose As Boolean, bTodos As Boolean, Facturas As DLLCOM.ColFacturas)
        Me.New(bTodos, Facturas)
        btnAceptar.Visible = False
        bAutoCerrar = bAutoClose
    End Sub

    Public Sub New(bAutoClose As Boolean, bTodos As Boolean, periodos As DLLCOM.ColPeriodosLiquidacion)
        Me.New(bTodos, periodos)
        btnAceptar.Visible = False
        bAutoCerrar = bAutoClose
    End Sub

    ''' <summary>
    ''' Runs on the worker thread; every UI change goes through Acciones, which blocks until the
    ''' form's thread has applied it.
    ''' </summary>
    Public Sub EnviarDocs()
        Dim Enviados As Xml.XmlNode
        ' DocEnviados is read only in this mode; when sending everything, Enviados stays Nothing
        ' and is never used.
        If Me.bEnviarTodos = False Then
            Enviados = DLLCOM.CUserFact.oGestorPlugins.DocEnviados
        End If
        Dim posicion As Integer
        posicion = 0
        ' Starts both animations and switches the button to minimise mode before the first item is
        ' processed.
        Acciones(New Object() {Opciones.iniciarImagenes})
        For Each Fact In Facturas
            ' Connector names already retried for this invoice, so that a connector failing in
            ' several records is retried once.
            Dim conectoresFallidos() As String = Nothing

            If bEnviarTodos = False Then
                ' GetFileName keeps the extension, so the lookup matches the full file name at the
                ' end of DirFichero.
                Dim FicheroSinExt As String = IO.Path.GetFileName(Fact.RutaDocumento)

                ' XPath 1.0 has no ends-with, so the suffix is tested with substring. Example:
                ' DirFichero "C:\d\fac.pdf" (12 characters) and file name "fac.pdf" (7) give
                ' substring from 12-7+1 = 6, which is "fac.pdf". LiteralXPath builds the quoted
                ' literal for the name.
                Dim NodosDoc As Xml.XmlNodeList = Enviados?.SelectNodes("//DOCUMENTO[@IdDocumento='" & Fact.NumOrden & "' and substring(@DirFichero, string-length(@DirFichero)- string-length(" & DLLCOM.CUserFact.LiteralXPath(FicheroSinExt) & ") +1)=" & DLLCOM.CUserFact.LiteralXPath(FicheroSinExt) & "]")
                ' The null-conditional above leaves NodosDoc as Nothing when Enviados is Nothing;
                ' the short-circuit check keeps Count from being read in that case.
                If Not Enviados Is Nothing AndAlso NodosDoc.Count > 0 Then
                    For Each nodoDoc As XmlNode In NodosDoc
                        ' Connectors marked exito='0' in this record are candidates for a retry.
                        Dim conectoresF As XmlNodeList = nodoDoc.SelectNodes("CONECTORES/CONECTOR[@exito='0']")
                        If conectoresF.Count > 0 Then
                            For Each conectorF As XmlNode In conectoresF
                                If Not conectorF.Attributes("nombre") Is Nothing Then
                                    Dim nombreconector As String = conectorF.Attributes("nombre").Value
                                    ' Skips a name already in conectoresFallidos; when the array
                                    ' is still Nothing, no name is skipped.
                                    If If(Not conectoresFallidos Is Nothing, Array.IndexOf(conectoresFallidos, nombreconector) > -1, False) Then Continue For
                                    ' Grows the array by one slot: Nothing becomes length 1, and
                                    ' length 1 becomes length 2.
                                    ReDim Preserve conectoresFallidos(If(conectoresFallidos Is Nothing, 0, conectoresFallidos.Length))
                                    ' After the ReDim the array is never Nothing, so the index is
                                    ' always Length-1: 0 for the first name, 1 for the second.
                                    conectoresFallidos(If(conectoresFallidos Is Nothing, 0, conectoresFallidos.Length - 1)) = nombreconector

                                    Dim BEnviadoconOtroDoc As Boolean = False
                                    ' Scans every record of this invoice, not only the current
                                    ' one, for a success of the same connector.
                                    For Each nodoDoc1 As XmlNode In NodosDoc
                                        Dim conectoresEx As XmlNodeList = nodoDoc1.SelectNodes("CONECTORES/CONECTOR[@exito='1']")
                                        For Each connectorEx As XmlNode In conectoresEx
                                            If connectorEx.Attributes("nombre").Value = nombreconector Then
                                                BEnviadoconOtroDoc = True
                                                Exit For
                                            End If
                                        Next
                                        If BEnviadoconOtroDoc Then Exit For
                                    Next
                                    ' A connector that succeeded in any record of the invoice is
                                    ' not retried.
                                    If BEnviadoconOtroDoc Then Continue For
                                    ' The retry list holds a single CItem: texto is the connector
                                    ' name without extension, valor the full name, so only that
                                    ' connector is used.
                                    Dim ColParams = New ColItem
                                    Dim item As Object = New CItem
                                    item.texto = IO.Path.GetFileNameWithoutExtension(conectorF.Attributes("nombre").Value)
                                    item.valor = conectorF.Attributes("nombre").Value
                                    ColParams.Add(item)
                                    ' When it returns True, the outcome of that send is read from
                                    ' ResultadoUltimoDocEnviado and shown as its own control.
                                    If EnviarDocumentoPorPlugins(Fact, ColParams) Then
                                        Dim resultado As Xml.XmlNode = DLLCOM.CUserFact.oGestorPlugins.ResultadoUltimoDocEnviado
                                        Dim vEnviadoPlug As New UCGrupoEnviado(resultado, Fact.Proveedor.Nombre & "-" & Fact.NumeroFactura, Fact)
                                        ' posicion is the logical offset in the panel; subtracting
                                        ' the current scroll value converts it to the coordinates
                                        ' the scrolled panel uses for Top.
                                        vEnviadoPlug.Top = posicion - pnDocEnviados.VerticalScroll.Value + 3
                                        vEnviadoPlug.Left = 3
                                        ' Each control is stacked under the previous one,
                                        ' separated only by the 3-pixel margin.
                                        posicion += vEnviadoPlug.Height
                                        ' Subscribing lets the control trigger EnviadoDocumento,
                                        ' which rebuilds the whole panel.
                                        AddHandler vEnviadoPlug.EvIntentoEnvio, AddressOf EnviadoDocumento
                                        Acciones(New Object() {Opciones.AñadirControl, vEnviadoPlug})
                                    End If
                                End If
                            Next
                        End If
                        ' The stored record itself is shown after any retry results, whether or
                        ' not it had failed connectors.
                        Dim VEnviado As New UCGrupoEnviado(nodoDoc, Fact.Proveedor.Nombre & "-" & Fact.NumeroFactura, Fact)
                        VEnviado.Top = posicion - pnDocEnviados.VerticalScroll.Value + 3
                        VEnviado.Left = 3
                        posicion += VEnviado.Height
                        AddHandler VEnviado.EvIntentoEnvio, AddressOf EnviadoDocumento
                        Acciones(New Object() {Opciones.AñadirControl, VEnviado})
                    Next
                    ' One progress step for the invoice, then Continue For skips the full send
                    ' below.
                    Acciones(New Object() {Opciones.SubirBarra})
                    Continue For
                End If
            End If

            ' Reached for new invoices or when sending everything; the label names the invoice
            ' before the full send starts.
            Acciones(New Object() {Opciones.EnviandoImagen, Fact.Proveedor.Nombre & "-" & Fact.NumeroFactura})
            ' Passing Nothing instead of a one-connector list sends the invoice without limiting
            ' it to a single connector.
            If EnviarDocumentoPorPlugins(Fact, Nothing) Then
                Dim resultado As Xml.XmlNode = DLLCOM.CUserFact.oGestorPlugins.ResultadoUltimoDocEnviado
                Dim vEnviado As New UCGrupoEnviado(resultado, Fact.Proveedor.Nombre & "-" & Fact.NumeroFactura, Fact)
                vEnviado.Top = posicion - pnDocEnviados.VerticalScroll.Value + 3
                vEnviado.Left = 3
                posicion += vEnviado.Height
                AddHandler vEnviado.EvIntentoEnvio, AddressOf EnviadoDocumento
                Acciones(New Object() {Opciones.AñadirControl, vEnviado})
            End If
            ' Counted even when the send returns False, so the bar still advances.
            Acciones(New Object() {Opciones.SubirBarra})
        Next

        ' Stops both animations; Acciones sleeps on the UI thread so the loops can end before the
        ' first frame is restored.
        Acciones(New Object() {Opciones.ParaImagenes})
        Acciones(New Object() {Opciones.LimpiarLbInfo})
        ' Runs after LimpiarLbInfo, which makes a tray-hidden form visible again, so the decision
        ' rests on bAutoCerrar.
        If Me.Visible = True AndAlso bAutoCerrar = True Then Acciones(New Object() {Opciones.CerrarFormulario})
    End Sub

    ''' <summary>
    ''' Same flow as EnviarDocs, but for settlement periods, which match by directory prefix instead
    ''' of file-name suffix.
    ''' </summary>
    Public Sub EnviarPeriodosLiq()
        Dim Enviados As Xml.XmlNode
        If Me.bEnviarTodos = False Then
            Enviados = DLLCOM.CUserFact.oGestorPlugins.DocEnviados
        End If
        Dim posicion As Integer
        posicion = 0
        Acciones(New Object() {Opciones.iniciarImagenes})
        For Each Periodo In PeriodosLiq
            ' Computed once per period and used in every label for that period.
            Dim nCierres As Integer = NumeroCierres(Periodo)

            Dim conectoresFallidos() As String = Nothing

            If bEnviarTodos = False Then
                ' Periods match by directory prefix with starts-with; Periodo.Directorio is placed
                ' inside single quotes as it stands.
                Dim NodosDoc As Xml.XmlNodeList = Enviados?.SelectNodes("//DOCUMENTO[@IdDocumento='" & "PeriodoCerrado" & "' and starts-with(@DirFichero,'" & Periodo.Directorio & "')]")
                If Not Enviados Is Nothing AndAlso NodosDoc.Count > 0 Then
                    For Each nodoDoc As XmlNode In NodosDoc
                        Dim conectoresF As XmlNodeList = nodoDoc.SelectNodes("CONECTORES/CONECTOR[@exito='0']")
                        If conectoresF.Count > 0 Then
                            For Each conectorF As XmlNode In conectoresF
                                If Not conectorF.Attributes("nombre") Is Nothing Then
                                    Dim nombreconector As String = conectorF.Attributes("nombre").Value
                                    ' Same one-retry-per-connector rule as in EnviarDocs.
                                    If If(Not conectoresFallidos Is Nothing, Array.IndexOf(conectoresFallidos, nombreconector) > -1, False) Then Continue For
                                    ReDim Preserve conectoresFallidos(If(conectoresFallidos Is Nothing, 0, conectoresFallidos.Length))
                                    conectoresFallidos(If(conectoresFallidos Is Nothing, 0, conectoresFallidos.Length - 1)) = nombreconector

                                    Dim BEnviadoconOtroDoc As Boolean = False
                                    For Each nodoDoc1 As XmlNode In NodosDoc
                                        Dim conectoresEx As XmlNodeList = nodoDoc1.SelectNodes("CONECTORES/CONECTOR[@exito='1']")
                                        For Each connectorEx As XmlNode In conectoresEx
                                            If connectorEx.Attributes("nombre").Value = nombreconector Then
                                                BEnviadoconOtroDoc = True
                                                Exit For
                                            End If
                                        Next
                                        If BEnviadoconOtroDoc Then Exit For
                                    Next
                                    If BEnviadoconOtroDoc Then Continue For
                                    Dim ColParams = New ColItem
                                    Dim item As Object = New CItem
                                    item.texto = IO.Path.GetFileNameWithoutExtension(conectorF.Attributes("nombre").Value)
                                    item.valor = conectorF.Attributes("nombre").Value
                                    ColParams.Add(item)
                                    If EnviarDocumentoPorPlugins(Periodo, ColParams) Then
                                        Dim resultado As Xml.XmlNode = DLLCOM.CUserFact.oGestorPlugins.ResultadoUltimoDocEnviado
                                        ' Periods are labelled "PeriodoCerrado-" followed by the
                                        ' date and the nCierres count.
                                        Dim vEnviadoPlug As New UCGrupoEnviado(resultado, "PeriodoCerrado" & "-" & Periodo.Fecha & "-" & nCierres, Periodo)
                                        vEnviadoPlug.Top = posicion - pnDocEnviados.VerticalScroll.Value + 3
                                        vEnviadoPlug.Left = 3
                                        posicion += vEnviadoPlug.Height
                                        ' Period controls are wired to EnviadoPeriodo, which
                                        ' rebuilds the panel from the period list.
                                        AddHandler vEnviadoPlug.EvIntentoEnvio, AddressOf EnviadoPeriodo
                                        Acciones(New Object() {Opciones.AñadirControl, vEnviadoPlug})
                                    End If
                                End If
                            Next
                        End If
                        Dim VEnviado As New UCGrupoEnviado(nodoDoc, "PeriodoCerrado" & "-" & Periodo.Fecha & "-" & nCierres, Periodo)
                        VEnviado.Top = posicion - pnDocEnviados.VerticalScroll.Value + 3
                        VEnviado.Left = 3
                        posicion += VEnviado.Height
                        AddHandler VEnviado.EvIntentoEnvio, AddressOf EnviadoPeriodo
                        Acciones(New Object() {Opciones.AñadirControl, VEnviado})
                    Next
                    Acciones(New Object() {Opciones.SubirBarra})
                    Continue For
                End If
            End If
            Acciones(New Object() {Opciones.EnviandoImagen, "PeriodoCerrado" & "-" & Periodo.Fecha & "-" & nCierres})
            ' Full send of a period that has no earlier record, or of every period when sending
            ' everything.
            If EnviarDocumentoPorPlugins(Periodo, Nothing) Then
                Dim resultado As Xml.XmlNode = DLLCOM.CUserFact.oGestorPlugins.ResultadoUltimoDocEnviado
                Dim vEnviado As New UCGrupoEnviado(resultado, "PeriodoCerrado" & "-" & Periodo.Fecha & "-" & nCierres, Periodo)
                vEnviado.Top = posicion - pnDocEnviados.VerticalScroll.Value + 3
                vEnviado.Left = 3
                posicion += vEnviado.Height
                AddHandler vEnviado.EvIntentoEnvio, AddressOf EnviadoPeriodo
                Acciones(New Object() {Opciones.AñadirControl, vEnviado})
            End If
            Acciones(New Object() {Opciones.SubirBarra})
        Next

        Acciones(New Object() {Opciones.ParaImagenes})
        Acciones(New Object() {Opciones.LimpiarLbInfo})
        If Me.Visible = True AndAlso bAutoCerrar = True Then Acciones(New Object() {Opciones.CerrarFormulario})
    End Sub

    ''' <summary>
    ''' Matches the signature of Acciones so that it can be passed to Invoke.
    ''' </summary>
    Delegate Sub _generico(Obj As Object)

    ''' <summary>
    ''' Codes read from element 0 of the array passed to Acciones; only AñadirControl and
    ''' EnviandoImagen use element 1.
    ''' </summary>
    Private Enum Opciones
        SubirBarra
        AñadirControl
        iniciarImagenes
        ParaImagenes
        EnviandoImagen
        LimpiarLbInfo
        CerrarFormulario
    End Enum
    Public Sub Acciones(Obj As Object)
        ' On a worker thread, Acciones calls itself again through Invoke, which is synchronous, so
        ' the steps keep the order in which the worker issued them.
        If Me.InvokeRequired Then
            Dim mc As New _generico(AddressOf Acciones)
            Me.Invoke(mc, New Object() {Obj})
        Else
            Try
                ' Obj is late-bound: element 0 is cast to Opciones, and element 1, when present,
                ' carries the control or label text.
                Select Case CType(Obj(0), Opciones)
                    Case Opciones.SubirBarra
                        bpgrEnvio.Increment(1)
                    Case Opciones.AñadirControl
                        ' The control was built on the worker thread but is added to the panel on
                        ' the form's thread.
                        pnDocEnviados.Controls.Add(Obj(1))
                    Case Opciones.iniciarImagenes
                        ' Must be True before the threads start, or their While loops would exit
                        ' at once.
                        continuar = True
                        Dim th As New System.Threading.Thread(AddressOf PonerImagen)
                        th.IsBackground = True
                        th.Start()

                        Dim thIconos As New System.Threading.Thread(AddressOf ManejarIconos)
                        thIconos.IsBackground = True
                        thIconos.Start()
                        ' With continuar True, the button now hides the form to the tray instead
                        ' of closing it.
                        btnAceptar.Text = "Minimizar"
                    Case Opciones.ParaImagenes
                        continuar = False
                        ' 500 ms is the longest sleep in either animation loop, so both have seen
                        ' continuar = False before frame 0 is set and cannot overwrite it.
                        System.Threading.Thread.Sleep(500)
                        PictureBox1.Image = Imagenes(0)
                    Case Opciones.EnviandoImagen
                        lbInfo.Text = "Enviando Documento " & Obj(1)
                    Case Opciones.LimpiarLbInfo
                        ' A form minimised to the tray is shown again when the run ends.
                        If Not Me.Visible Then
                            ntfIcon.Visible = False
                            Me.Visible = True
                        End If
                        lbInfo.Text = "Proceso de envío completado"
                        ' With continuar now False, the next button click closes the form with
                        ' DialogResult OK.
                        btnAceptar.Text = "Cerrar"
                    Case Opciones.CerrarFormulario
                        Me.Close()
                End Select
            Catch ex As Exception
                ' Exceptions are logged and not passed on, so a failing step does not stop the
                ' worker loop.
                Log(ex)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Cycles the 18 frames every 83 ms, about 1.5 s per round (18 × 83 = 1494 ms), until continuar
    ''' turns False.
    ''' </summary>
    Public Sub PonerImagen()
        Dim ContImage As Integer = 0
        While continuar
            ' Wraps back to the first frame after index 17.
            If ContImage = Imagenes.Length Then ContImage = 0
            PictureBox1.Image = Imagenes(ContImage)
            ContImage += 1
            System.Threading.Thread.Sleep(83)
        End While
    End Sub

    ''' <summary>
    ''' Cycles the 13 tray icons at 83 ms per frame, with a longer pause at the end of each round.
    ''' </summary>
    Public Sub ManejarIconos()
        Dim contIcon As Integer = 0


        While continuar
            If contIcon = iconos.Length Then
                contIcon = 0
            End If
            ntfIcon.Icon = iconos(contIcon)
            contIcon += 1
            ' contIcon reaches 13 right after the last icon (index 12) is shown, so that frame is
            ' held 500 ms before the wrap to 0.
            If contIcon = iconos.Length Then
                System.Threading.Thread.Sleep(500)
            Else
                System.Threading.Thread.Sleep(83)
            End If
        End While

    End Sub

    Private Sub btnAceptar_Click(sender As System.Object, e As System.EventArgs) Handles btnAceptar.Click
        ' continuar True means sending is still running: the form hides to the tray and shows the
        ' notification balloon for 1000 ms.
        If continuar Then
            Me.Visible = False
            ntfIcon.Visible = True
            ntfIcon.ShowBalloonTip(1000)
        Else
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Double-clicking the tray icon brings the hidden form back and hides the icon.
    ''' </summary>
    Private Sub ntfIcon_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ntfIcon.MouseDoubleClick
        Try
            ntfIcon.Visible = False
            Me.Visible = True
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds the invoice panel from the stored records only, with no sending; each record
    ''' becomes one control, in invoice order.
    ''' </summary>
    Private Sub cargar()
        Dim posicion As Integer
        posicion = 0
        ' Read here without a null check, so DocEnviados must be present when this runs.
        Dim Enviados As Xml.XmlNode = DLLCOM.CUserFact.oGestorPlugins.DocEnviados
        For Each Fact In Facturas
            Dim FicheroSinExt As String = IO.Path.GetFileName(Fact.RutaDocumento)

            ' Same suffix match on DirFichero as in EnviarDocs.
            Dim NodosDoc As Xml.XmlNodeList = Enviados.SelectNodes("//DOCUMENTO[@IdDocumento='" & Fact.NumOrden & "' and substring(@DirFichero, string-length(@DirFichero)- string-length(" & DLLCOM.CUserFact.LiteralXPath(FicheroSinExt) & ") +1)=" & DLLCOM.CUserFact.LiteralXPath(FicheroSinExt) & "]")
            If NodosDoc.Count > 0 Then
                For Each nodoDoc As XmlNode In NodosDoc
                    Dim vEnviado As New UCGrupoEnviado(nodoDoc, Fact.Proveedor.Nombre & "-" & Fact.NumeroFactura, Fact)
                    AddHandler vEnviado.EvIntentoEnvio, AddressOf EnviadoDocumento
                    ' No scroll offset is subtracted; the panel has just been emptied by
                    ' EnviadoDocumento before this runs.
                    vEnviado.Top = posicion + 3
                    vEnviado.Left = 3
                    posicion += vEnviado.Height
                    pnDocEnviados.Controls.Add(vEnviado)

                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Period counterpart of cargar, using the same prefix match as EnviarPeriodosLiq.
    ''' </summary>
    Private Sub cargarListaPeriodos()
        Dim posicion As Integer
        posicion = 0
        Dim Enviados As Xml.XmlNode = DLLCOM.CUserFact.oGestorPlugins.DocEnviados
        For Each Periodo In PeriodosLiq
            Dim nCierres As Integer = NumeroCierres(Periodo)
            Dim NodosDoc As Xml.XmlNodeList = Enviados.SelectNodes("//DOCUMENTO[@IdDocumento='" & "PeriodoCerrado" & "' and starts-with(@DirFichero,'" & Periodo.Directorio & "')]")
            If NodosDoc.Count > 0 Then
                For Each nodoDoc As XmlNode In NodosDoc
                    Dim vEnviado As New UCGrupoEnviado(nodoDoc, "PeriodoCerrado" & "-" & Periodo.Fecha & "-" & nCierres, Periodo)
                    AddHandler vEnviado.EvIntentoEnvio, AddressOf EnviadoPeriodo
                    vEnviado.Top = posicion + 3
                    vEnviado.Left = 3
                    posicion += vEnviado.Height
                    pnDocEnviados.Controls.Add(vEnviado)

                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Handler for EvIntentoEnvio on invoice controls: empties the panel, then redraws it from
    ''' DocEnviados.
    ''' </summary>
    Private Sub EnviadoDocumento()
        FrmDocEnviado.VaciarPanel(pnDocEnviados)
        cargar()
    End Sub
    ''' <summary>
    ''' Handler for EvIntentoEnvio on period controls: empties the panel, then redraws it from the
    ''' period records.
    ''' </summary>
    Private Sub EnviadoPeriodo()
        FrmDocEnviado.VaciarPanel(pnDocEnviados)
        cargarListaPeriodos()
    End Sub

End Class
