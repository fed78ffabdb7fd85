''' <summary>
''' Plain data holder with no logic: it groups identifier strings (current, new and old), PDF and
''' TIF period arrays, a folder path, and XML index documents for periods and invoices, plus nested
''' types describing the periods involved.
''' </summary>
Friend Class CDatosTransaccionales
    Public Property sNIFCExplt As String
    Public Property sNewNIF As String
    Public Property sOldNif As String
    Public Property arrPeriodosPDF As String()
    Public Property arrPeriodosTIF As String()

    Public Property sFolderCExplt As String
    Public Property sXMLFilePeriodos As String
    Public Property xIndPeriodos As Xml.XmlDocument
    ''' <summary>
    ''' Each entry pairs a loaded invoice index document with the file path it belongs to.
    ''' </summary>
    Public Property oIndFacturas As CIndFactura()
    Public Property oPeriodosTransaccionales As CPeriodoTransaccional()

    Friend Class CIndFactura
        Public Property xIndFactra As Xml.XmlDocument
        Public Property sXMLFileFacturas As String
    End Class

    Friend Class CPeriodoTransaccional
        ''Path PeriodoTransaccional (ejemplo: 2018/2018-01)
        Public Property PeriodosAnteriores() As String()


        ''Periodos PRESENTES (NO Transaccionales). Pueden ser varios porque se ha elegido que tome facturas de varios períodos
        Public Property PeriodosACrear() As CPeriodoACrearTransaccional()

        Friend Class CPeriodoACrearTransaccional
            Public Property Fecha As String
            ''' <summary>
            ''' Integer status per period; no values are defined here.
            ''' </summary>
            Public Property Estado As Integer
            Public Property TotalFacturas As Integer
        End Class
    End Class
End Class
