' Declares the signatures of the COM class interface that PdfNet implements; each member returns
' an Integer except SignMsg, which returns a byte array, and GetCopyrightMessage, which returns a
' string.
Imports System.IO
Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' COM class interface of PdfNet (the _Class interface its ComClass names), with the members PdfNet implements.
''' </summary>
Public Interface _PdfNet
    ''' <summary>
    ''' Differs from the next overload only by FirmaVisible, so a call that passes the Boolean binds
    ''' here.
    ''' </summary>
    Function firmarYEncriptarPDF(ByVal rutaPDF As String, ByVal rutaCertificado As String, ByVal Password As String, ByVal FirmaVisible As Boolean, ByVal passwordEncriptacionPropietario As String, ByVal passwordEncriptacionUsuario As String, Optional ByVal PDFstream As Stream = Nothing) As Integer
    Function firmarYEncriptarPDF(ByVal rutaPDF As String, ByVal rutaCertificado As String, ByVal Password As String, ByVal passwordEncriptacionPropietario As String, ByVal passwordEncriptacionUsuario As String, Optional ByVal PDFstream As Stream = Nothing) As Integer
    Function SignMsg(ByVal msg As Byte(), ByVal signerCert As X509Certificate2, ByVal detached As Boolean) As Byte()
    ''' <summary>
    ''' The certificate comes back through the ByRef argument.
    ''' </summary>
    Function SeleccionarCertificado(ByRef cert As X509Certificate2) As Integer
    Function LeerMetadatos(ByVal pdf As String, ByRef metadatos As Hashtable) As Integer
    ''' <summary>
    ''' Overload resolution picks Hashtable or CMetaDatos from the type of the ByRef variable.
    ''' </summary>
    Function LeerMetadatos(ByVal pdf As String, ByRef metadatos As PdfNet.CMetaDatos) As Integer
    Function AgnadirPalabrasClave(ByVal rutaPdf As String, ByVal strPalabrasClave As String) As Integer
    ''' <summary>
    ''' ArchivoTiff is ByRef, so the implementation can replace the path.
    ''' </summary>
    Function ExtraerImagnes(ByVal fuentePdf As String, ByRef ArchivoTiff As String) As Integer
    Function GetCopyrightMessage() As String
End Interface
