Imports System.IO
Imports PriviTix.DLLCOM

''' <summary>
''' Clase que gestiona carpetas donde guarda los ficheros procesados y renombra los ficheros pdf
''' Helper Digifact
''' </summary>
''' <remarks></remarks>
Public Class ProcesarArchivoHotFolderHelper

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' An empty carpetaDestino picks a folder by document type under NoProcesadas. Any failure
    ''' throws with the text left in CUserFact.MensajesError.
    ''' </summary>
    Public Function GetRutaPdfCertificado(ByVal tipoDocumento As String, Optional ByVal carpetaDestino As String = "", Optional ByVal NomPdfDestino As String = "") As String
        Dim Procesar As New ProcesarArchivoHotFolderHelper
        Dim strCarpetaDestino As String = carpetaDestino
        If strCarpetaDestino = "" Then
            strCarpetaDestino = Procesar.CalcularCarpetaDestino(tipoDocumento)
            If (strCarpetaDestino = "") Then
                Throw New Exception(CUserFact.MensajesError)
            End If
        End If

        Dim strRutaPdfDestino As String = Procesar.CalcularRutaPDF(strCarpetaDestino, NomPdfDestino)
        If strRutaPdfDestino = "" Then
            Throw New Exception(CUserFact.MensajesError)
        End If

        Return strRutaPdfDestino
    End Function

    ''' <summary>
    ''' Calcula la carpeta donde se guardan los pdf renombrados y con certificado de Lorvivex
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CalcularCarpetaDestino(ByVal TipoDoc As String) As String
        Try
            ' Carpeta ficheros procesados
            Dim strCarpetaDestino As String = CUserFact.m_Configuracion.NoProcesadas
            If Not Directory.Exists(strCarpetaDestino) Then
                Directory.CreateDirectory(strCarpetaDestino)
            End If
            ' Carpeta dependiendo del tipo de documento
            If TipoDoc <> "" Then
                ' Known codes such as "FC" map to a descriptive type; any other code is passed
                ' through unchanged.
                Dim TipoD As CTipoDocumento = ConvertirTipoDocumento(TipoDoc)
                strCarpetaDestino = Path.Combine(strCarpetaDestino, TipoD.Tipo)
                If Not Directory.Exists(strCarpetaDestino) Then
                    Directory.CreateDirectory(strCarpetaDestino)
                End If
            End If
            Return strCarpetaDestino
        Catch ex As Exception
            CUserFact.MensajesError = ex.Message
            Return ""
        End Try
    End Function

    Private Function CalcularRutaPDF(ByVal RutaCarpeta As String, Optional ByVal NomPdfDestino As String = "") As String
        Try
            Dim nombre As String = ""
            If NomPdfDestino = "" Then
                ' hh is a 12-hour clock and m has no padding, so 14:05:09.123 gives
                ' "...T02_5_09_123.pdf".
                nombre = Format$(Now, "yyyy-MM-ddThh_m_ss_fff") + ".pdf"
            Else
                nombre = NomPdfDestino
            End If
            nombre = Path.Combine(RutaCarpeta, nombre)
            If File.Exists(nombre) Then
                ' Inserts the timestamp before the extension of the file name, so "a.pdf" becomes
                ' "a<timestamp>.pdf". The new name is not checked again.
                nombre = Path.Combine(Path.GetDirectoryName(nombre), Path.GetFileNameWithoutExtension(nombre) + Format$(Now, "yyyy-MM-ddThh_m_ss_fff") + Path.GetExtension(nombre))
            End If

            Return nombre
        Catch ex As Exception
            CUserFact.MensajesError = ex.Message
            Return ""
        End Try
    End Function

    Public Function ConvertirTipoDocumento(ByVal tipodoc As String) As CTipoDocumento
        ' The match is case-sensitive, so "fc" falls to Case Else.
        Select Case tipodoc
            Case "FC"
                Return New CTipoDocumento("Factura Certificada")

            Case "FSC"
                Return New CTipoDocumento("Nota de Gasto Certificada")

            Case "CA"
                Return New CTipoDocumento("Copia Auténtica (ENI)")

            Case Else
                Return New CTipoDocumento(tipodoc)
        End Select
    End Function
End Class
