' Shared holders for the library wrappers used across the certification flow, plus a wrapper that
' extracts image data from PDF bytes. UseLibrerias.UsePdfSing and UsepriviTix.UseUserfact start as
' Nothing and must be assigned before a hot-folder file is processed. ConfigHotFolder and
' UsePdfToTif are created when their holder classes are first used.
Imports System.Threading.Thread
Imports ObdeMex
Imports NtnDigiFact.PDFSigner
Imports Lorvivex.DigiFactIn.HotFolder.Config

Friend Class UseLibrerias

    Public Shared UsePdfSing As ntnUsePdfSing
End Class

Friend Class ConfHot
    Public Shared ConfigHotFolder As New CanalHotFolderConfig
End Class

Friend Class PDFToTif
    Public Shared UsePdfToTif As New ntnUseObdeMex
End Class

Friend Class UsepriviTix
    Public Shared UseUserfact As ntnUsepriviTix
End Class

''' <summary>
''' A constructor failure is only shown in a message box. GetImageData reads through the lazy
''' property.
''' </summary>
Class ntnUseObdeMex
    Private _ntnPdfToTif As Helpers

    Public ReadOnly Property ntnPdfToTif As Helpers
        Get
            If _ntnPdfToTif Is Nothing Then
                _ntnPdfToTif = New Helpers()
            End If
            Return _ntnPdfToTif
        End Get
    End Property

    Sub New()
        Try
            If _ntnPdfToTif Is Nothing Then
                _ntnPdfToTif = New Helpers()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Public Function GetImageData(ByVal PdfByte As Byte(), ByVal Pwd As String) As Helpers.PdfData
        Return ntnPdfToTif.GetDataFromPDF(PdfByte, Pwd)
    End Function
End Class
