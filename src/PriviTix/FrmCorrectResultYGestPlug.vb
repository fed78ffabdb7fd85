' Shows the outcome of a successfully registered document and lets the user open it or save a copy
' of its file. The constructor looks up the stored result with the given keys and keeps the first
' match. It keeps the invoice and adds one plugin panel for each CONECTOR node of the
' sent-document XML. In the dispatch-notes licence mode it also hides the options group and moves
' several controls. The button handlers work only on the state the constructor stored, and they do
' nothing when no result was found.
Imports System.Xml
Imports Microsoft.VisualBasic.PowerPacks
Friend Class FrmCorrectResultYGestPlug
    ''' <summary>
    ''' Stays Nothing when the search returns no match, so every handler that uses it checks it
    ''' first.
    ''' </summary>
    Dim resultado As DLLCOM.CResultado
    Dim factura As DLLCOM.CFactura    

    Sub New(ByVal nifCex As String, ByVal NDoc As String, ByVal nifProv As String, ByVal tipodoc As String, ByVal periodo As String, ByVal fact As DLLCOM.CFactura, ByVal NodoDocEnviado As XmlNode)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        Dim resultadoB As New DLLCOM.CBuscador
        Dim lstRes As New DLLCOM.ColResultados
        Dim pnlDocuEnviado As UCEnviadosPlugin
        Dim Top As Integer

        ' Buscar fills lstRes, and only its first item is kept, even when several results match
        ' the keys.
        resultadoB.Buscar(nifCex, NDoc, nifProv, tipodoc, periodo, lstRes)
        If lstRes IsNot Nothing Then
            If lstRes.Count > 0 Then resultado = lstRes.item(0)
        End If
        factura = fact

        If Not NodoDocEnviado Is Nothing Then
            ' Panels are stacked by adding up their heights. With heights 50 and 40, the first
            ' panel sits at 3 and the second at 53, so only the first panel gets the 3-pixel gap.
            Top = 0

            For Each conector As XmlNode In NodoDocEnviado.SelectNodes("CONECTORES/CONECTOR")
                pnlDocuEnviado = New UCEnviadosPlugin(conector, fact, True)
                pnlDocuEnviado.Top = Top + 3
                pnlDocuEnviado.Left = 3
                Top = Top + pnlDocuEnviado.Height
                Me.pnDocEnviados.Controls.Add(pnlDocuEnviado)
            Next
        End If

        ' In this mode the accept button moves up 30, the border gets 80 shorter and moves down
        ' 15, the label moves down 15 and the results group moves down 25, to fill the space left
        ' by the hidden options.
        If EstadoLicencia.VersionNotasDeDespacho Then
            gpOpciones.Visible = False
            btnAceptar.Location = New Point(btnAceptar.Location.X, btnAceptar.Location.Y - 30)
            Dim sizeshp As New Size(bordeInfo.Size.Width, bordeInfo.Size.Height - 80)
            bordeInfo.Size = sizeshp
            Dim PtoBorder As New Point(bordeInfo.Location.X, bordeInfo.Location.Y + 15)
            bordeInfo.Location = PtoBorder
            Dim ptoinfo As New Point(lbInfo.Location.X, lbInfo.Location.Y + 15)
            lbInfo.Location = ptoinfo
            grpResultadoPlugins.Location = New Point(grpResultadoPlugins.Location.X, grpResultadoPlugins.Location.Y + 25)
        End If

    End Sub

    Private Sub btnAbrirDoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbrirDoc.Click
        If Not resultado Is Nothing Then
            resultado.VisorDocumento()
        End If
    End Sub

    Private Sub btnExportarCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not factura Is Nothing Then
            Dim foFich As New SaveFileDialog
            foFich.Filter = "Archivos CSV (*.csv)|*.csv|Todos los archivos (*.*)|*.*"
            foFich.Title = "Guardar exportación a CSV"
            foFich.AddExtension = True
            If foFich.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                factura.ExportarCSV(foFich.FileName)
            End If
        End If

    End Sub

    Private Sub btnExportarFacturae_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not factura Is Nothing Then
            Dim foFich As New SaveFileDialog
            foFich.Filter = "Archivos XML (*.xml)|*.xml|Todos los archivos (*.*)|*.*"
            foFich.Title = "Guardar exportacion a FactuaE"
            foFich.AddExtension = True
            If foFich.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                factura.ExportarXMLFacturaE(foFich.FileName)
            End If
        End If
    End Sub

    Private Sub btnGuardaCopia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardaCopia.Click
        Dim foFich As SaveFileDialog = New SaveFileDialog
        If Not resultado Is Nothing Then
            ' Certified and electronic types are offered a PDF filter and all others TIFF. The
            ' filter only affects the dialog; File.Copy writes the stored file byte for byte under
            ' the chosen name.
            If resultado.TipoDocumento = "Factura Certificada" _
                Or resultado.TipoDocumento = "Nota de Gasto Certificada" _
                Or resultado.TipoDocumento = "Factura Electrónica" _
            Then
                foFich.Filter = "Archivos PDF (*.pdf)|*.pdf|Todos los archivos (*.*)|*.*"
            Else
                foFich.Filter = "Archivos TIFF (*.tiff)|*.tiff|Todos los archivos (*.*)|*.*"
            End If

            foFich.Title = "Guardar copia de documento"
            foFich.AddExtension = True
            If foFich.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                ' The overwrite flag avoids an exception when the user picks an existing file,
                ' which the dialog has already confirmed.
                System.IO.File.Copy(resultado.RutaArchivo, foFich.FileName, True)
            End If

        End If
    End Sub

    Private Sub FrmCorrectResultYGestPlug_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The title starts with the configured program name.
        Me.Text = DLLCOM.CUserFact.m_Configuracion.NombrePrograma & " " & "Registro Efectuado Correctamente"
    End Sub    
End Class
