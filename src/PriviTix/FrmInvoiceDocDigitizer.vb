' Shows the invoice fields read from a classified document in text boxes and its line items in a
' grid, and lets the user open the matching PDF. The constructor stores the document and path
' before binding, because BindControls reads the stored document.
Imports DocDigitizer.Kernel.DocumentDigitizer.Data.Classification

Public Class FrmInvoiceDocDigitizer

    Private _document As Document
    Private _pdfpath As String
    Private ds As DataSet
    Public Sub New(document As Document, pdfPath As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _document = document
        _pdfpath = pdfPath
        BindControls()
        ' The PDF path is checked once, at construction; the red button only warns it was missing
        ' then.
        If Not IO.File.Exists(pdfPath) Then
            Me.bVerFactura.ForeColor = Color.Red
        End If
    End Sub

    Private Sub BindControls()
        Me.txtNumInvoice.Text = _document.Annotations.Data.DocumentFinancialDocumentDocumentIdentifier
        Me.txtDateInvoice.Text = _document.Annotations.Data.DocumentFinancialDocumentIssueDate.ToString
        Me.txtSupplier.Text = _document.Annotations.Data.DocumentFinancialDocumentSupplierName
        Me.txtBaseImp.Text = _document.Annotations.Data.DocumentFinancialDocumentAmountBaseTotal
        Me.txtTax.Text = _document.Annotations.Data.DocumentFinancialDocumentAmountTaxTotal
        Me.txtTotal.Text = _document.Annotations.Data.DocumentFinancialDocumentAmountTotal

        ' Without line items the grid gets no data source and stays empty.
        If _document.Annotations.Data.DocumentFinancialDocumentLineItems IsNot Nothing Then
            DataGridView1.DataSource = _document.Annotations.Data.DocumentFinancialDocumentLineItems
        End If


    End Sub

    Private Sub bVerFactura_Click(sender As Object, e As EventArgs) Handles bVerFactura.Click
        ' Checked again because the file may have appeared or vanished since the form opened.
        If IO.File.Exists(_pdfpath) Then
            Process.Start(_pdfpath)
        End If
    End Sub
End Class
