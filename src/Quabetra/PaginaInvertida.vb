' Guesses whether a 1-bpp image is inverted by comparing, in its middle row, pixels with index 0
' against the rest. Any deeper image, or an exception, gives False.
Imports FreeImageAPI
Public Class PaginaInvertida
    Friend Shared Function EstaInvertida(fImg As FIBITMAP) As Boolean
        Try
            If FreeImage.GetBPP(fImg) > 1 Then Return False
            Dim dib = fImg
            Dim cntBlancos As Long = 0
            Dim cntNegros As Long = 0
            Dim Pixel As Byte = 0
            ' Middle row, truncated: a height of 7 gives row 3.
            Dim Y As Integer = Math.Truncate(FreeImage.GetHeight(dib) / 2)
            For X As Integer = 0 To FreeImage.GetWidth(dib) - 1
                If FreeImage.GetPixelIndex(dib, X, Y, Pixel) Then
                    If Pixel = 0 Then
                        cntBlancos += 1
                    Else
                        cntNegros += 1
                    End If
                End If
            Next
            ' Equal counts give False.
            EstaInvertida = cntNegros < cntBlancos
            If dib <> fImg Then FreeImage.Unload(dib)
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
