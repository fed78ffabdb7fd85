' Decides whether a page image is blank by counting raw bitmap bytes that differ from the
' background value, which PaginaInvertida decides.
Imports System.Runtime.InteropServices
Imports FreeImageAPI
Public Class PaginaEnBlanco
    Friend Shared Function EsPaginaEnBlanco(fImg As FIBITMAP, PorcentajeConfianza As Integer) As Boolean
        Try
            EsPaginaEnBlanco = True
            Dim EstáInvertida As Boolean = PaginaInvertida.EstaInvertida(fImg)
            ' Height times pitch covers every stored byte, row padding included, so counting is
            ' per byte, not per pixel.
            Dim Bytes As Long = FreeImage.GetHeight(fImg) * FreeImage.GetPitch(fImg)
            Dim Blancos As Long = 0
            Dim ptrData As IntPtr = FreeImage.GetBits(fImg)
            Dim data As Byte() = New Byte(CInt(Bytes) - 1) {}
            Marshal.Copy(ptrData, data, 0, CInt(Bytes))
            For Each Bt As Byte In data
                If EstáInvertida Then
                    If Bt > 0 Then Blancos += 1
                Else
                    If Bt < 255 Then Blancos += 1
                End If
                ' Stops at the first byte past the percentage: with 1000 bytes and 2, the 21st
                ' such byte returns False.
                If Blancos > Bytes * PorcentajeConfianza / 100 Then
                    EsPaginaEnBlanco = False
                    Exit For
                End If
            Next
        Catch ex As Exception
            Return False
        End Try

    End Function

End Class
