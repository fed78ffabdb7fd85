''' <summary>
''' Shows the result of sending an invoice or a settlement period through one plugin connector, as
''' described by a CONECTOR-style XML node. ComprobarNodo reads the node's nombre, exito and
''' excepcion attributes to set a red or green indicator and a label. A failed send makes the label
''' clickable to show the exception and keeps the resend button. A successful resend either reloads
''' the latest result into this control, when built with auto-modify, or raises EvIntentoEnvio so
''' the owner can react.
''' </summary>
Public Class UCEnviadosPlugin
    Private NodoConector As Xml.XmlNode
    Private oConector As Object
    Private Factura As DLLCOM.CFactura
    Private Periodo As DLLCOM.CPeriodoLiquidacion
    Private bAutoModificar As Boolean

    Public Event EvIntentoEnvio()

    ''' <summary>
    ''' Exactly one of Factura or Periodo is set, depending on the constructor; the resend button
    ''' relies on that to choose what to send.
    ''' </summary>
    Sub New(ByVal ResultadoNodoConector As Xml.XmlNode, ByVal fact As DLLCOM.CFactura, ByVal bAutoMod As Boolean)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        NodoConector = ResultadoNodoConector
        Factura = fact
        bAutoModificar = bAutoMod
        ComprobarNodo()
    End Sub
    Sub New(ByVal ResultadoNodoConector As Xml.XmlNode, ByVal per As DLLCOM.CPeriodoLiquidacion, ByVal bAutoMod As Boolean)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        NodoConector = ResultadoNodoConector
        Periodo = per
        bAutoModificar = bAutoMod
        ComprobarNodo()
    End Sub
    ''' <summary>
    ''' Removes the label handlers before possibly adding them again, so repeated calls after a
    ''' resend do not stack duplicate handlers. A node with no exito attribute leaves the indicator
    ''' and label unchanged.
    ''' </summary>
    Sub ComprobarNodo()
        If NodoConector Is Nothing Then
            Exit Sub
        End If
        Try
            RemoveHandler lbPlugin.MouseMove, AddressOf AlPasarPorEncima
            RemoveHandler lbPlugin.MouseLeave, AddressOf AlMarcharse
            RemoveHandler lbPlugin.Click, AddressOf AlClic
        Catch ex As Exception
            M_Global.Log(ex.ToString)
        End Try

        If Not NodoConector.Attributes("nombre") Is Nothing Then
            ' The connector item shows the plugin name without path or extension and keeps the
            ' full nombre value as its value.
            oConector = New PririLia.CItem
            oConector.texto = System.IO.Path.GetFileNameWithoutExtension(NodoConector.Attributes("nombre").Value)
            oConector.valor = NodoConector.Attributes("nombre").Value
        End If

        If Not NodoConector.Attributes("exito") Is Nothing Then
            ' The attribute text is converted implicitly for the comparison with 0; any other
            ' numeric value counts as success.
            If NodoConector.Attributes("exito").Value = 0 Then
                pctExito.BackgroundImage = My.Resources.semafororojo
                lbPlugin.Text = "No Enviado - " & If(oConector Is Nothing, "", oConector.Texto)
                AddHandler lbPlugin.MouseMove, AddressOf AlPasarPorEncima
                AddHandler lbPlugin.MouseLeave, AddressOf AlMarcharse
                AddHandler lbPlugin.Click, AddressOf AlClic
            Else
                pctExito.BackgroundImage = My.Resources.semaforoverde
                lbPlugin.Text = "Enviado con éxito - " & If(oConector Is Nothing, "", oConector.Texto)
                ' The resend button is hidden only on success; after a failure it keeps whatever
                ' visibility it already had.
                btnVolverEnviar.Visible = False
            End If
        End If

    End Sub
    Private Sub AlPasarPorEncima(ByVal o As Object, ByVal e As System.EventArgs)
        If TypeOf o Is Label Then
            CType(o, Label).ForeColor = Drawing.Color.Blue
        End If
    End Sub
    Private Sub AlMarcharse(ByVal o As Object, ByVal e As System.EventArgs)
        If TypeOf o Is Label Then
            CType(o, Label).ForeColor = Drawing.Color.Black
        End If
    End Sub
    ''' <summary>
    ''' Shows the excepcion attribute, or empty quotes when the node has none.
    ''' </summary>
    Private Sub AlClic(ByVal o As Object, ByVal e As System.EventArgs)
        If TypeOf o Is Label Then
            Dim Excepcion As String = ""
            If Not NodoConector.Attributes("excepcion") Is Nothing Then
                Excepcion = NodoConector.Attributes("excepcion").Value
            End If
            MessageBox.Show("Salida de Excepción: " & vbCrLf & vbCrLf & """" & Excepcion & """" & vbCrLf, "Excepción al Enviar Documento", MessageBoxButtons.OK)
        End If
    End Sub

    ''' <summary>
    ''' Resends through the single connector of this control only. Without an invoice or a period,
    ''' the click does nothing.
    ''' </summary>
    Private Sub btnVolverEnviar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVolverEnviar.Click
        Dim ColConectoresAEnviar As New PririLia.ColItem
        ColConectoresAEnviar.Add(oConector)
        Dim OK As Boolean
        If Not Factura Is Nothing Then
            OK = M_Global.EnviarDocumentoPorPlugins(Factura, ColConectoresAEnviar)
        ElseIf Not Periodo Is Nothing Then
            OK = M_Global.EnviarDocumentoPorPlugins(Periodo, ColConectoresAEnviar)
        Else
            Exit Sub
        End If
        If OK Then
            If bAutoModificar Then
                ' Reloads the first CONECTOR node from the plugin manager's last sent result and
                ' redraws the control from it.
                NodoConector = PriviTix.DLLCOM.CUserFact.oGestorPlugins.ResultadoUltimoDocEnviado().SelectSingleNode("CONECTORES/CONECTOR")
                ComprobarNodo()
            Else
                RaiseEvent EvIntentoEnvio()
            End If
        Else
            M_Global.Advertencia("No se ha poddido enviar el documento a través de los plugins")
        End If
    End Sub

End Class
