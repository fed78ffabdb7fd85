Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Confirms a registered document and offers to open it or save a copy of its file.
''' </summary>
Friend Class FrmCorrectResult
    Dim resultado As DLLCOM.CResultado
    Dim factura As DLLCOM.CFactura

    Sub New(ByVal nifCex As String, ByVal NDoc As String, ByVal nifProv As String, ByVal tipodoc As String, ByVal periodo As String, ByVal fact As DLLCOM.CFactura)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        Dim lstRes As New DLLCOM.CBuscador
        Dim cola As New DLLCOM.ColResultados
        lstRes.Buscar(nifCex, NDoc, nifProv, tipodoc, periodo, cola)
        ' Only the first match of the search is kept. If there is none, resultado stays Nothing
        ' and both option buttons do nothing.
        If Not cola Is Nothing AndAlso cola.Count > 0 Then
            resultado = cola.item(0)
        End If
        factura = fact

        ' Delivery-note licences hide the options group and pull the layout in. The button moves
        ' up 30 (165 to 135), the border shrinks 80 in height (156 to 76) and drops 15 (y 4 to
        ' 19), and the label drops 15 to stay inside the border.
        If EstadoLicencia.VersionNotasDeDespacho = True Then

            Me.gpOpciones.Visible = False
            Me.btnAceptar.Location = New Point(Me.btnAceptar.Location.X, Me.btnAceptar.Location.Y - 30)
            Me.bordeInfo.Size = New Size(Me.bordeInfo.Size.Width, Me.bordeInfo.Size.Height - 80)
            Me.bordeInfo.Location = New Point(Me.bordeInfo.Location.X, Me.bordeInfo.Location.Y + 15)
            Me.lbInfo.Location = New Point(Me.lbInfo.Location.X, Me.lbInfo.Location.Y + 15)
        End If
    End Sub


    Private Sub btnAbrirDoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbrirDoc.Click
        If Not _
       resultado Is Nothing Then resultado.VisorDocumento()
    End Sub

    Private Sub btnExportarCSV_Click(sender As System.Object, e As System.EventArgs)

        If Not _
        factura Is Nothing Then

            Dim saveExp As New SaveFileDialog()
            'definimos nuestro filtro con los tipos definidos en el diseñador
            saveExp.Filter = "Archivos CSV (*.csv)|*.csv|Todos los archivos (*.*)|*.*"
            'Definimos un título para la guardar exportacion
            saveExp.Title = "Guardar exportación a CSV"
            'la APP sugiere la extension y ruta que debe utilizar
            saveExp.AddExtension = True
            'Si presiona el botón guardar
            If saveExp.ShowDialog() = DialogResult.OK Then
                'Exportamos
                factura.ExportarCSV(saveExp.FileName)
            End If
        End If
    End Sub

    Private Sub btnExportarFacturae_Click(sender As System.Object, e As System.EventArgs)

        If Not _
        factura Is Nothing Then
            Dim saveExp As New SaveFileDialog()
            'definimos nuestro filtro con los tipos definidos en el diseñador
            saveExp.Filter = "Archivos XML (*.xml)|*.xml|Todos los archivos (*.*)|*.*"
            'Definimos un título para la guardar exportacion
            saveExp.Title = "Guardar exportacion a FactuaE"
            'la APP sugiere la extension y ruta que debe utilizar
            saveExp.AddExtension = True
            'Si presiona el botón guardar
            If saveExp.ShowDialog() = DialogResult.OK Then
                'Exportamos
                factura.ExportarXMLFacturaE(saveExp.FileName)
            End If
        End If
    End Sub

    Private Sub btnGuardaCopia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnGuardaCopia.Click
        Try
            Dim saveCopy As New SaveFileDialog()
            If _
            Not resultado _
            Is Nothing Then
                ' PDF is offered only for these three exact type texts, and every other type gets
                ' TIFF. The filter only suggests an extension, because the stored file is copied
                ' unchanged.
                If _
                resultado.TipoDocumento = "Factura Certificada" Or resultado.TipoDocumento = "Nota de Gasto Certificada" _
                Or resultado.TipoDocumento = "Factura Electrónica" Then
                    saveCopy.Filter = "Archivos PDF (*.pdf)|*.pdf|Todos los archivos (*.*)|*.*"
                    'definimos nuestro filtro con los tipos definidos en el diseñador
                Else
                    saveCopy.Filter = "Archivos TIFF (*.tiff)|*.tiff|Todos los archivos (*.*)|*.*"
                    'definimos nuestro filtro con los tipos definidos en el diseñador
                End If
                saveCopy.Title = "Guardar copia de documento"
                'Definimos un título para la guardar exportacion

                saveCopy.AddExtension = True
                'la APP sugiere la extension y ruta que debe utilizar
                If saveCopy.ShowDialog() = DialogResult.OK Then
                    'Exportamos
                    ' The three-argument File.Copy overwrites an existing target only when the
                    ' copy succeeds.
                    File.Copy(resultado.RutaArchivo, saveCopy.FileName, True)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("No se pudo guardar la copia del documento." & vbCrLf & ex.Message, _
                            "Guardar copia de documento", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub FrmCorrectResult_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' This replaces the designer title with the configured program name.
        Me.Text = DLLCOM.CUserFact.m_Configuracion.NombrePrograma & " Registro Efectuado Correctamente"

    End Sub
End Class
