' Prints a single image on one page, taken either from a Bitmap set directly or, when none is set,
' loaded from a file path. imprimir lets the user pick a printer and prints only after
' confirmation, while the PrintPage handler draws the stored bitmap at the page origin.
Imports System.Drawing.Printing

Friend Class CImprimir
    ''' <summary>
    ''' Declared WithEvents so that imprimirDoc_PrintPage is hooked to its PrintPage event.
    ''' </summary>
    Private WithEvents imprimirDoc As PrintDocument

    Private m_ImagenAImprimir As Bitmap
    Public Property ImagenAImprimir() As Bitmap
        Get
            Return m_ImagenAImprimir
        End Get
        Set(ByVal value As Bitmap)
            m_ImagenAImprimir = value
        End Set
    End Property

    Private m_DirImagenAImprimir As String
    Public Property DirImagenAImprimir() As String
        Get
            Return m_DirImagenAImprimir
        End Get
        Set(ByVal value As String)
            m_DirImagenAImprimir = value
        End Set
    End Property

    Public Sub New()
        imprimirDoc = New System.Drawing.Printing.PrintDocument
    End Sub
    Public Sub imprimir()
        ' A loaded bitmap is kept, so later calls print it again even if DirImagenAImprimir
        ' changes.
        If ImagenAImprimir Is Nothing Then
            ' In VB, comparing a String with Nothing is also True for an empty string, so an empty
            ' path throws here too.
            If DirImagenAImprimir = Nothing Then
                Throw New Exception("No hay nada para imprimir")
            ElseIf Not IO.File.Exists(DirImagenAImprimir) Then
                Throw New Exception("No se encontrado el archivo a imprimir")
            Else
                ' The image is copied into a new Bitmap and the file image disposed, which
                ' releases the file; copying the resolution keeps the file's physical print size.
                Using imagenArchivo As Image = Image.FromFile(DirImagenAImprimir)
                    m_ImagenAImprimir = New Bitmap(imagenArchivo)
                    m_ImagenAImprimir.SetResolution(imagenArchivo.HorizontalResolution, imagenArchivo.VerticalResolution)
                End Using
            End If

        End If

        Dim PrintDialog1 As New System.Windows.Forms.PrintDialog
        PrintDialog1.Document = imprimirDoc
        Dim result As DialogResult = PrintDialog1.ShowDialog()
        If result = DialogResult.OK Then
            imprimirDoc.Print()
        End If

    End Sub

    Private Sub imprimirDoc_PrintPage(ByVal sender As Object, _
                                      ByVal e As System.Drawing.Printing.PrintPageEventArgs) _
                                      Handles imprimirDoc.PrintPage

        If Not m_ImagenAImprimir Is Nothing Then
            ' Draws at the image's own resolution from the top-left corner; HasMorePages stays
            ' False, so exactly one page prints.
            e.Graphics.DrawImage(ImagenAImprimir, New PointF(0, 0))
        End If

    End Sub
End Class
