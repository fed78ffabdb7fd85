''' <summary>
''' Builds the notification record for one processed or failed document. The main constructor copies
''' the source path and hot-folder name from a DocumentoPDF, stamps the time and takes the result
''' message. When a certified PDF is involved, it finds that PDF's path either from the argument or
''' from the message itself, then composes MensajeMostrar. Informacion is a longer multi-line text
''' assembled only when it is first read. The name and folder properties derive from the stored
''' paths and give empty strings when no path is set.
''' </summary>
Public Class GestionMensajesProcesamiento
    Public PdfOrigen As String = String.Empty
    Public ReadOnly Property NomPdfOrigen As String
        Get
            ' For PdfOrigen "C:\in\fact.pdf" this returns "fact", and CarpetaPdfOrigen returns
            ' "C:\in".
            If Not String.IsNullOrEmpty(PdfOrigen) Then
                Return IO.Path.GetFileNameWithoutExtension(PdfOrigen)
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property CarpetaPdfOrigen As String
        Get
            If Not String.IsNullOrEmpty(PdfOrigen) Then
                Return IO.Path.GetDirectoryName(PdfOrigen)
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public PdfCertificado As String = String.Empty
    Public ReadOnly Property NomPdfCertificado As String
        Get
            If Not String.IsNullOrEmpty(PdfCertificado) Then
                Return IO.Path.GetFileNameWithoutExtension(PdfCertificado)
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property CarpetaPdfCertificado As String
        Get
            If Not String.IsNullOrEmpty(PdfCertificado) Then
                Return IO.Path.GetDirectoryName(PdfCertificado)
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public NombreHotFolder As String = String.Empty
    Public MensajeResultadoProceso As String = String.Empty
    Public MensajeMostrar As String = String.Empty
    Public FechaCreacion As Date
    Private Property _Informacion As String = ""
    Public TipoMensaje As TipoMensajeEnum = TipoMensajeEnum.NoAsignado
    ''' <summary>
    ''' Built on the first read and then cached, because the text always contains its header.
    ''' Changes made to the fields after that first read are not reflected.
    ''' </summary>
    Public ReadOnly Property Informacion As String
        Get
            If String.IsNullOrEmpty(_Informacion) Then
                ConstruirInformacion()
                Return _Informacion
            Else
                Return _Informacion
            End If
        End Get
    End Property

    ''' <summary>
    ''' Leaves every field at its initial value; FechaCreacion stays at the default date.
    ''' </summary>
    Sub New()
        'Constructor vacio
    End Sub

    ''' <summary>
    ''' With ConPdfCert and no pdfCert, the message is expected as "path;text":
    ''' "C:\out\fact.pdf;Firma rechazada" gives PdfCertificado "C:\out\fact.pdf" and the message
    ''' "Firma rechazada". Without a ";" after the first character, the message stays whole and no
    ''' certified path is set.
    ''' </summary>
    Sub New(PdfDoc As DocumentoPDF, mensaje As String, ConPdfCert As Boolean, Optional pdfCert As String = "")
        ObtenerDatosPdfDocument(PdfDoc)
        FechaCreacion = Date.Now
        MensajeResultadoProceso = mensaje
        If ConPdfCert Then

            If pdfCert = "" Then
                ObtenerDatosMensajeResultadoProceso()
            Else
                PdfCertificado = pdfCert
            End If
            ConstruirMensajeSalidaConCert()
        Else
            ConstruirMensajeSalidaSinCert()
        End If

    End Sub

    Private Sub ConstruirInformacion()
        Dim textoInformacion As String = "Información Documento" & vbCrLf
        textoInformacion += "Mensaje: " & MensajeResultadoProceso & vbCrLf & vbCrLf
        textoInformacion += "Fecha Creación: " & FechaCreacion.ToString & vbCrLf
        ' The certified section appears only when a certified path was found in the message or
        ' passed in.
        If Not String.IsNullOrEmpty(NomPdfCertificado) Then
            textoInformacion += "Documento Certificado: " & NomPdfCertificado & vbCrLf
            textoInformacion += "Carpeta: " & CarpetaPdfCertificado & vbCrLf & vbCrLf
        End If
        textoInformacion += "Documento Origen: " & NomPdfOrigen & vbCrLf
        textoInformacion += "Carpeta: " & CarpetaPdfOrigen & vbCrLf & vbCrLf

        textoInformacion += "Nombre HotFolder: " & NombreHotFolder & vbCrLf

        _Informacion = textoInformacion
    End Sub

    Private Sub ConstruirMensajeSalidaSinCert()
        ' Lines here are separated with vbCr only, unlike Informacion, which uses vbCrLf.
        MensajeMostrar = MensajeResultadoProceso & vbCr & PdfOrigen & vbCr & "HotFolder: " & NombreHotFolder
    End Sub

    Private Sub ConstruirMensajeSalidaConCert()
        MensajeMostrar = MensajeResultadoProceso & vbCr & PdfCertificado & vbCr & PdfOrigen & vbCr & "HotFolder: " & NombreHotFolder
    End Sub

    Private Sub ObtenerDatosPdfDocument(PdfDoc As DocumentoPDF)
        PdfOrigen = PdfDoc.RutaFile
        NombreHotFolder = PdfDoc.NomHotFolder
    End Sub

    Private Sub ObtenerDatosMensajeResultadoProceso()
        ' The check indice > 0 also rejects a leading ";", so a message that starts with one is
        ' kept unchanged.
        Dim indice As Integer = MensajeResultadoProceso.IndexOf(";")
        If indice > 0 Then
            PdfCertificado = MensajeResultadoProceso.Substring(0, indice)
            MensajeResultadoProceso = MensajeResultadoProceso.Substring(indice + 1, MensajeResultadoProceso.Length - indice - 1)
        End If
    End Sub

    Private Function ObtenerRutaPDFProcesado(ByRef menserror As String) As String
        Dim RutaPDF As String = menserror
        Dim Variables As String = ""
        'Obtenemos la RutaPDF 

        Dim indice As Integer = menserror.IndexOf(";")
        If indice > 0 Then
            RutaPDF = menserror.Substring(0, indice - 1)
            Variables = menserror.Substring(indice + 1, menserror.Length - indice - 1)
            menserror = Variables
        End If
        Return RutaPDF
    End Function

    Public Enum TipoMensajeEnum
        NoAsignado = 0
        DocNoProcesado = 1
        DocProcesado = 2
        DocNoSubido = 3
        DocSubido = 4
    End Enum
End Class
