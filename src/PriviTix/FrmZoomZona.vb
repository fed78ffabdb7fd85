' Sizes a zoom window around a bitmap, growing the form and picture box to fit the image in each
' dimension that exceeds the form.
Imports System.Drawing

Public Class FrmZoomZona

    Public Sub New(ByVal m_ImgZoom As Bitmap)
        MyBase.New()
        InitializeComponent()
        Try
            ' If the image is larger in both dimensions, e.g. 800x600 in a 400x300 form, the form
            ' becomes 850x650 with a 50-pixel margin.
            If m_ImgZoom.Width > Me.Width AndAlso m_ImgZoom.Height > Me.Height Then
                Me.Width = m_ImgZoom.Width + 50
                Me.PictureBox1.Width = m_ImgZoom.Width
                Me.Height = m_ImgZoom.Height + 50
                Me.PictureBox1.Height = m_ImgZoom.Height

            ElseIf m_ImgZoom.Width > Me.Width Then
                Me.Width = m_ImgZoom.Width + 50
                Me.PictureBox1.Width = m_ImgZoom.Width

                ' Grows the form and picture box height by half, e.g. 300 to 450, rounded when
                ' stored in the Integer property.
                Me.Height = Me.Height * 1.5
                Me.PictureBox1.Height = Me.PictureBox1.Height * 1.5
            ElseIf m_ImgZoom.Height > Me.Height Then
                Me.Height = m_ImgZoom.Height + 50
                Me.PictureBox1.Height = m_ImgZoom.Height

                Me.Width = Me.Width * 1.5
                Me.PictureBox1.Width = Me.PictureBox1.Width * 1.5
            End If

        Catch ex As Exception
            Log(ex)
        End Try

        ' Assigned outside the Try so the image is shown even if resizing fails.
        Me.PictureBox1.Image = m_ImgZoom
    End Sub


    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint

    End Sub
End Class
