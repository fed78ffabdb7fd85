' A Windows Forms dialog that lists documents from a remote digitization service, keeps one local
' SQLite row per document, and writes invoice XML for reviewed documents beside their downloaded
' originals. Loading first resolves locally stored tasks that still lack a document id, then
' fetches reviewed documents created since _dateSince and inserts or fills their local rows.
' Saving a document downloads its first original if the stored path is missing, then serializes
' the converted invoice model next to it and marks the row downloaded. ObtenerDocumentosAsync runs
' the same sequence without rebinding the grid and returns invoices built from the XML files
' found.
Imports System.IO
Imports System.Text.Json
Imports DalleNo

Public Class FrmDocDigitizer
    ' LISTAS PARA EL BINDINGSOURCE
    Private _documents As List(Of Document) = New List(Of Document)
    ''' <summary>
    ''' Lower bound for the reviewed-documents query; set from the pickers, from the "see all"
    ''' checkbox, or by ObtenerDocumentosAsync.
    ''' </summary>
    Private _dateSince As DateTime
    Private _apikey As String
    Private _url As String
    Private _documentSelected As Document
    Private _pdfPathDocSelected As String
    Private _docDigitizer As Communications
    Private _localSqliteDB As LocalDatabase = New LocalDatabase
    Dim source As BindingSource = New BindingSource
    ''' <summary>
    ''' Filled by LoadDocumentos with the local row of each processed document, in processing order;
    ''' cleared at the start of each call.
    ''' </summary>
    Public DocumentosSQLite As List(Of DocumentSQLite) = New List(Of DocumentSQLite)

    Public Sub New()

        InitializeComponent()
        _apikey = DLLCOM.CUserFact.m_Configuracion.DocDigitizerPass
        _url = DLLCOM.CUserFact.m_Configuracion.DocDigitizerUrl
        ' Only this constructor calls ConfigDatabase; the (apikey, url) overload leaves the local
        ' database as constructed.
        _localSqliteDB.ConfigDatabase(DLLCOM.CUserFact.m_Configuracion.BBDDConfig)
        SetVariables()
    End Sub

    Public Sub New(apikey As String, url As String)

        InitializeComponent()
        _apikey = apikey
        _url = url
        SetVariables()
    End Sub

    ''' <summary>
    ''' The pickers must be set before GetDateSince reads them, and _docDigitizer must exist before
    ''' LoadDocuments uses it. LoadDocuments is Async Sub, so the constructor returns before the
    ''' fetch completes.
    ''' </summary>
    Private Sub SetVariables()
        source.DataSource = _documents
        DataGridView1.DataSource = source
        source.ResetBindings(False)
        FechaDesde.MaxDate = DateTime.Now
        ' The default range starts at midnight of the current day.
        FechaDesde.Value = New DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day)
        HoraDesde.Value = New DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 0, 0, 0)
        _dateSince = GetDateSince()
        _docDigitizer = New Communications(_apikey, _url)
        LoadDocuments()

    End Sub

    ''' <summary>
    ''' Combines the picker date with the hour and minute of HoraDesde; for example, a date at
    ''' midnight with HoraDesde at 14:30 gives that date at 14:30, and seconds are dropped.
    ''' </summary>
    Private Function GetDateSince() As DateTime
        Dim dateSince As DateTime = FechaDesde.Value
        dateSince = dateSince.AddHours(HoraDesde.Value.Hour)
        Return dateSince.AddMinutes(HoraDesde.Value.Minute)
    End Function

    ''' <summary>
    ''' Uses the creation date of the last downloaded document, or Now when none is recorded. The
    ''' returned value keeps its time of day, while FechaDesde_ValueChanged cuts the displayed value
    ''' back to midnight.
    ''' </summary>
    Private Function GetDateUltimoDescargado() As DateTime
        Dim ultimoDescargado = _localSqliteDB.GetLastDocumentDownloaded()
        Dim fecha As DateTime = Now
        If Not IsNothing(ultimoDescargado.DateCreated) Then
            fecha = ultimoDescargado.DateCreated
        End If
        FechaDesde.Value = fecha
        Return fecha
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim fila As DataGridViewRow
        For Each fila In DataGridView1.SelectedRows
            ' Grid row indices map to _documents positions because the grid is bound directly to
            ' that list.
            SaveXmlfactura(_documents(fila.Index))
        Next
    End Sub

    Private Sub SaveXmlfactura(doc As Document)
        Dim docDigitizer = New Communications(_apikey, _url)
        Try
            Dim docSql As DocumentSQLite = _localSqliteDB.FindDocument(doc.Id)
            Dim documentFound As Document = JsonSerializer.Deserialize(Of Document)(docSql.Data)
            If Not File.Exists(docSql.PdfPath) Then
                ' The extension is the subtype of the content type, so "application/pdf" gives
                ' "<id>.pdf" under NoProcesadas\Factura Certificada.
                Dim filePath = Path.Combine(DLLCOM.CUserFact.m_Configuracion.NoProcesadas, "Factura Certificada", $"{documentFound.Id}.{Split(documentFound.Assets.originals(0).content_type, "/")(1)}")

                Using myClient = New Net.WebClient
                    myClient.DownloadFile(documentFound.Assets.originals(0).content_href, filePath)
                End Using
                _localSqliteDB.SetDocumentOriginalPath(doc.Id, filePath)
                ' Re-read so docSql.PdfPath holds the path just stored.
                docSql = _localSqliteDB.FindDocument(doc.Id)
            End If
            ' XML goes only to reviewed documents, using the original's path with an .xml
            ' extension; an existing XML is never rewritten.
            If doc.Reviewed AndAlso Not File.Exists(Path.ChangeExtension(docSql.PdfPath, "xml")) Then
                Dim modelDigifactinXMLFACTURA = docDigitizer.ParseToDigifactinXmlModel(doc)
                modelDigifactinXMLFACTURA.FACTURA.PDF_FIRMADO = docSql.PdfPath
                Dim pathxml = Path.ChangeExtension(docSql.PdfPath, "xml")
                Dim writer As System.Xml.Serialization.XmlSerializer
                writer = New System.Xml.Serialization.XmlSerializer(GetType(CalteNix.DigifactinModels.XMLFACTURA))
                Using file As System.IO.TextWriter = New System.IO.StreamWriter(pathxml)
                    writer.Serialize(file, modelDigifactinXMLFACTURA)
                End Using
                ' The row is marked downloaded only after the XML has been written.
                _localSqliteDB.SetDownloadedDocument(doc.Id)
            End If
        Catch ex As Exception
            ' A failure is shown and swallowed, so loops calling this method continue with the
            ' next document.
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub cbVerTodo_CheckedChanged(sender As Object, e As EventArgs) Handles cbVerTodo.CheckedChanged
        gbDateTimeSince.Enabled = Not cbVerTodo.Checked
        If cbVerTodo.Checked Then
            ' Unchecking does not restore the range; LoadDocuments re-reads the pickers whenever
            ' the box is unchecked.
            _dateSince = DateTime.Now.AddDays(-9999)
        End If
    End Sub

    Private Sub bBuscarDocs_Click(sender As Object, e As EventArgs) Handles bBuscarDocs.Click

        LoadDocuments()
    End Sub

    Private Sub DataGridView1_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentDoubleClick
        ' Header cells report row index -1.
        If e.RowIndex < 0 Then Return
        _documentSelected = _documents(e.RowIndex)
        _pdfPathDocSelected = _localSqliteDB.FindDocument(_documentSelected.Id).PdfPath
        Using frmInvoice As New FrmInvoiceDocDigitizer(_documentSelected, _pdfPathDocSelected)
            frmInvoice.ShowDialog()
        End Using
    End Sub

    Private Sub FechaDesde_ValueChanged(sender As Object, e As EventArgs) Handles FechaDesde.ValueChanged
        ' Strips the time of day; the event raised by this assignment sets the same midnight value
        ' again.
        FechaDesde.Value = New DateTime(FechaDesde.Value.Year, FechaDesde.Value.Month, FechaDesde.Value.Day)
    End Sub

    Private Sub btnCargarSeleccionados_Click(sender As Object, e As EventArgs) Handles btnCargarSeleccionados.Click
        ' Processes the selected rows, then closes; results remain in DocumentosSQLite.
        LoadDocumentos(DataGridView1.SelectedRows.Cast(Of DataGridViewRow).Select(Function(fila) _documents(fila.Index)))
        Me.Close()
    End Sub

    Private Sub LoadDocumentos(documentos As IEnumerable(Of Document))
        DocumentosSQLite.Clear()
        For Each document In documentos
            SaveXmlfactura(document)
            Dim documentoSql = _localSqliteDB.FindDocument(document.Id)
            DocumentosSQLite.Add(documentoSql)
        Next
    End Sub

    Private Sub DataGridView1_RowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs) Handles DataGridView1.RowPostPaint
        Dim doc = _documents(e.RowIndex)
        ' Reviewed rows are green, but the downloaded check runs afterwards, so downloaded rows
        ' end up gray. Each repaint queries the local database.
        If doc.Reviewed Then
            DataGridView1.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightGreen
            DataGridView1.Rows(e.RowIndex).DefaultCellStyle.ForeColor = Color.Black
        End If
        Dim docLocal = _localSqliteDB.FindDocument(doc.Id)
        If docLocal.Descargado Then
            DataGridView1.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.Gainsboro
            DataGridView1.Rows(e.RowIndex).DefaultCellStyle.ForeColor = Color.Black
        End If
    End Sub
    Public Async Function ObtenerDocumentosAsync(Optional FechaSince As Date = Nothing) As Task(Of DLLCOM.ColFacturas)
        ' With no date given, the search starts from the last downloaded document's creation date.
        If FechaSince <> Nothing Then
            _dateSince = FechaSince
        Else

            _dateSince = GetDateUltimoDescargado()
        End If
        Await FindPendingDocuments()
        Await FindReviewedDocuments()
        LoadDocumentos(_documents)
        Dim Facturas As New DLLCOM.ColFacturas
        For Each documentSQLITE As DocumentSQLite In DocumentosSQLite
            ' Only documents with an XML file become invoices, so unreviewed documents are left
            ' out.
            If File.Exists(Path.ChangeExtension(documentSQLITE.PdfPath, "xml")) Then
                Dim fac As New DLLCOM.CFactura(Path.ChangeExtension(documentSQLITE.PdfPath, "xml"))
                Facturas.Add(fac)
            End If
        Next
        Return Facturas
    End Function
    Private Async Sub LoadDocuments()
        If Not cbVerTodo.Checked Then
            _dateSince = GetDateSince()
        End If

        M_Global.ComenzarEsperaPlain("Buscando documentos revisados")
        Await FindPendingDocuments()
        M_Global.terminarEsperaPlain()
        M_Global.ComenzarEsperaPlain("Buscando documentos pendientes")
        Await FindReviewedDocuments()
        M_Global.terminarEsperaPlain()
        ' Clearing both sources before reassigning makes the grid bind to the new list object.
        Me.DataGridView1.DataSource = Nothing
        source.DataSource = Nothing
        source.DataSource = _documents
        DataGridView1.DataSource = source
    End Sub

    Private Async Function FindReviewedDocuments() As Task
        ' Each returned document gets a local row if none exists (Id Nothing or 0) and its JSON
        ' stored if Data is empty; existing data is kept.
        _documents = Await _docDigitizer.GetReviewedDocuments(_dateSince)
        For Each document In _documents
            Dim searchedDoc As DocumentSQLite = _localSqliteDB.FindDocument(document.Id)
            If searchedDoc.Id Is Nothing Or searchedDoc.Id = 0 Then
                _localSqliteDB.SaveDocumentDocDigitizer("", "", document.Id)
            End If
            If String.IsNullOrEmpty(searchedDoc.Data) Then
                _localSqliteDB.SetDocumentData(document.Id, JsonSerializer.Serialize(document))
            End If
            searchedDoc = _localSqliteDB.FindDocument(document.Id)
        Next
        lTotalDocumentosEncontrados.Text = $"{_documents.Count} documentos"
    End Function



    Private Async Function FindPendingDocuments() As Task
        ' Local rows without a document id hold only a task id; each task is looked up, its result
        ' link followed, and the resulting document id saved against the task.
        Dim localDBDocuments As List(Of DocumentSQLite) = _localSqliteDB.FindDocumentsWithoutDocumentId()
        If localDBDocuments.Count > 0 Then
            Dim obtenerDocid
            Dim obtenerpdf

            For Each doc As DocumentSQLite In localDBDocuments
                obtenerDocid = Await ComDocDigitizer.ObtenerDocDigitizerDocumentID(doc.TaskId, _url, _apikey)
                obtenerpdf = Await _docDigitizer.GetDocument(obtenerDocid.task.links.Result)
                _localSqliteDB.SaveDocumentDocDigitizer(_apikey, doc.TaskId, obtenerpdf.Document.Id)
            Next
        End If
    End Function

End Class
