' Keeps the record of one batch scanned with separator pages: the counter range, the document
' count and the PDF names. GuardarLog serializes the record to XML at the path from RutaArchivo.
' RutaArchivo combines the counter range with the folder from RutaCarpeta, which creates a log
' subfolder under the configured NoProcesadas folder the first time it is needed. MostrarLog only
' displays the totals in a modal dialog.
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Clase para guardar el log de los lotes procesados por la pàgina separadora
''' </summary>
<Serializable>
Public Class LogDigitalizacionPaginaSeparadora
    Implements ICloneable
    Public FechaHora As String
    Public ContadorIncial As Integer
    Public ContadorFinal As Integer
    Public TotalDocumentos As Integer
    Public DocumentosPDF As String()

    Private Const C_CarpetaLogDigitalizacion As String = "LogContadorDigitalizacion"

    ''' <summary>
    ''' MemberwiseClone gives a shallow copy, so the clone and the original share the same
    ''' DocumentosPDF array.
    ''' </summary>
    Friend Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

    Public Sub GuardarLog()
        Dim clsserial As ISerializer = New Utilidades.Serializer
        clsserial.XMLSerialize(RutaArchivo(), Me)
    End Sub

    Public Function RutaCarpeta() As String
        Dim Ruta = Path.Combine(DLLCOM.CUserFact.m_Configuracion.NoProcesadas, C_CarpetaLogDigitalizacion)
        If Not Directory.Exists(Ruta) Then
            ' A failure to create the folder is passed on to the caller.
            Try
                Directory.CreateDirectory(Ruta)
            Catch ex As Exception
                Throw
            End Try
        End If
        Return Ruta
    End Function

    Public Function RutaArchivo() As String
        ' The file name comes from the counter range alone: counters 15 and 42 give "15_42.xml",
        ' so two logs with the same range map to the same path.
        Dim nomArchivo As String = Me.ContadorIncial.ToString.Trim + "_" + Me.ContadorFinal.ToString.Trim + ".xml"
        Return Path.Combine(RutaCarpeta, nomArchivo)
    End Function

    Public Sub MostrarLog()
        Dim frm As New FrmResultadoContadorSeparador
        frm.LbTotalDocumentos.Text = Me.TotalDocumentos.ToString
        frm.LbTramo.Text = "Del " + Me.ContadorIncial.ToString + " al " + Me.ContadorFinal.ToString
        ' ShowDialog blocks until the user closes the dialog. A form shown modally is not disposed
        ' on close, which is why Dispose is called afterwards.
        frm.ShowDialog()
        frm.Dispose()
    End Sub
End Class
