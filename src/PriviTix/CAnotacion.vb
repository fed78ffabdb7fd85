''' <summary>
''' Holds per-page annotation state: the page number fixed in the constructor, an OCR flag, two path
''' strings, and an output path in the temp folder named pagina_ plus the page number (e.g.
''' pagina_3), built on first read and cached.
''' </summary>
Friend Class CAnotacion
    Public ReadOnly Pagina As Integer
    Friend OCRRealizado As Boolean
    Private m_TxtOCROutput As String
    Friend Overloads ReadOnly Property TxtOCROutput As String
        Get
            If String.IsNullOrEmpty(m_TxtOCROutput) Then
                m_TxtOCROutput = IO.Path.Combine(IO.Path.GetTempPath(), "pagina_" & Pagina)
            End If
            Return m_TxtOCROutput
        End Get
    End Property
    Public RutaAnotacioneV4 As String
    Public RutaAnotacioneV4Coord As String


    Public Sub New(pagina As Integer)
        Me.Pagina = pagina

    End Sub

End Class
