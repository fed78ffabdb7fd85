' Stand-in for the PDF reader ActiveX control AcroPDF.PDF.1 (type library AcroPDFLib). There is
' no COM here: CreateObject("AcroPDF.PDF.1") finds this class by its ProgId. Only the members that
' 044 calls are present.
Namespace AcroPDFLib

    <Runtime.InteropServices.ProgId("AcroPDF.PDF.1")>
    Public Class AcroPDF

        ''' <summary>
        ''' Versions of the PDF viewer components, as "name=version" pairs separated by commas.
        ''' </summary>
        Public Function GetVersions() As Object
            Return "AcroPDFLib=" & GetType(AcroPDF).Assembly.GetName().Version.ToString()
        End Function
    End Class
End Namespace
