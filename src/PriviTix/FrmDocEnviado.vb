' Shows the send status of one invoice across the connector plugins. cargar finds the matching
' DOCUMENTO nodes in the plugin manager's sent-documents XML and adds one group control for each.
' When there are none, it shows a label and a send button instead. Sending and each group's
' send-attempt event both empty the panel and rebuild it through cargar. VaciarPanel removes the
' old controls at once but disposes them later.
Imports System.Xml
Public Class FrmDocEnviado
    Dim Factura As DLLCOM.CFactura
    Sub New(ByVal Fact As DLLCOM.CFactura)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        Factura = Fact

        cargar()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Sub cargar()
        Dim strDocsEnviados As String
        Dim docEnviado As XmlNode
        Dim lbInfo As Label
        Dim btnenviar As Button
        Dim Top As Integer

        docEnviado = DLLCOM.CUserFact.oGestorPlugins.DocEnviados()
        strDocsEnviados = System.IO.Path.GetFileName(Factura.RutaDocumento)

        ' A node matches on the invoice order number and on DirFichero ending with the file name,
        ' done through substring because XPath 1.0 has no ends-with. For "C:\x\F1.pdf" (11 chars)
        ' and "F1.pdf" (6), substring from 11-6+1=6 gives "F1.pdf".
        Dim xn As XmlNodeList = docEnviado.SelectNodes("//DOCUMENTO[@IdDocumento='" & Factura.NumOrden & "' and substring(@DirFichero, string-length(@DirFichero)- string-length(" & DLLCOM.CUserFact.LiteralXPath(strDocsEnviados) & ") +1)=" & DLLCOM.CUserFact.LiteralXPath(strDocsEnviados) & "]")
        If xn.Count = 0 Then
            lbInfo = New Label
            lbInfo.Top = 6
            lbInfo.Left = 3
            lbInfo.AutoSize = True
            lbInfo.Text = "Documento NO ENVIADO"
            Me.pnDocEnviados.Controls.Add(lbInfo)

            btnenviar = New Button
            btnenviar.Top = 3
            btnenviar.AutoSize = True
            ' The button goes 10 pixels to the right of the label, using the label's width.
            btnenviar.Left = lbInfo.Left + lbInfo.Width + 10
            btnenviar.Text = "Enviar Documento"

            AddHandler btnenviar.Click, AddressOf EnviarDoc

            Me.pnDocEnviados.Controls.Add(btnenviar)
            ' Leaves without building groups, since there are none to show.
            Exit Sub
        End If

        Top = 0
        For Each Docu As XmlNode In xn
            Dim gpnenviado As New UCGrupoEnviado(Docu, False, Factura)
            ' When a group reports a send attempt, the whole list is rebuilt.
            AddHandler gpnenviado.EvIntentoEnvio, AddressOf EnviadoDocumento

            gpnenviado.Top = Top + 3
            gpnenviado.Left = 3
            Top = Top + gpnenviado.Height
            Me.pnDocEnviados.Controls.Add(gpnenviado)
        Next


    End Sub

    Sub EnviadoDocumento()
        ' The panel is emptied first, or cargar would add a second set of controls next to the old
        ' ones.
        VaciarPanel(pnDocEnviados)
        cargar()
    End Sub

    Sub EnviarDoc()
        Dim OPlugins As New PririLia.ColItem
        Dim oIt As New PririLia.CItem
        Dim Valor As Object
        Dim Ruta As String
        Dim bEnviarEurobits As Boolean

        ' Only a connector assembly named ObmezaConectEurobits requires the FacturaE file;
        ' GetAssemblyName throws if a path is not an assembly.
        DLLCOM.CUserFact.oGestorPlugins.ConectoresAsociados(OPlugins)
        bEnviarEurobits = False
        For Each oIt In OPlugins
            Valor = oIt.Valor
            Ruta = Valor.Ruta.ToString
            Dim assemblyName As System.Reflection.AssemblyName = System.Reflection.AssemblyName.GetAssemblyName(Ruta)
            If assemblyName.Name = "ObmezaConectEurobits" Then
                bEnviarEurobits = True
                Exit For
            End If
        Next

        If bEnviarEurobits Then
            ' The FacturaE file is exported only when it is missing from the export folder. Its
            ' name is built from the two NIFs and the invoice number, then adapted to a valid file
            ' name.
            If Not System.IO.File.Exists(System.IO.Path.Combine(GartaRia.M_Arrays.CreaRuta(DLLCOM.CUserFact.m_Configuracion.RutaExportacionFacturaE), GartaRia.M_Arrays.adaptStrANombreFichero(Factura.CuentaExplotacion.NIF & "-" & Factura.Proveedor.NIF & "-" & Factura.NumeroFactura & ".xml"))) Then
                Factura.ExportarXMLFacturaE()
            End If
        End If
        EnviarDocumentoPorPlugins(Factura, Nothing)

        ' The list is rebuilt so that it shows the new send status.
        VaciarPanel(pnDocEnviados)
        cargar()
    End Sub

    Friend Shared Sub VaciarPanel(ByVal pn As Control)
        ' With no controls the upper bound is -1, which gives an empty array.
        Dim viejos(pn.Controls.Count - 1) As Control
        pn.Controls.CopyTo(viejos, 0)
        pn.Controls.Clear()
        ' Disposal is queued through BeginInvoke, so controls still handling an event, such as the
        ' clicked send button, are disposed only after that handler returns.
        pn.BeginInvoke(New Action(Of Control())(AddressOf DisponerControles), New Object() {viejos})
    End Sub

    Private Shared Sub DisponerControles(ByVal viejos As Control())
        For Each c As Control In viejos
            c.Dispose()
        Next
    End Sub
End Class
