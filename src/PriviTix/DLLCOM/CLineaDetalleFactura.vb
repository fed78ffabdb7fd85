' Holds one invoice detail line for COM clients: product code, accounting date, description,
' units, quantity, unit price, VAT amount and total. Cantidad, Unidades, ImporteUnitario,
' ImporteIva and Total treat their type's MaxValue as an "unset" marker and report it as 0, so
' readers never see the marker. Every value is stored exactly as given, and nothing here derives
' Total from quantity, price and VAT.
Namespace DLLCOM
''' <summary>
''' The three GUIDs here are the COM class, interface and events identifiers; keep them identical to
''' ClassId, InterfaceId and EventsId below, because changing either set alters the COM identity
''' that clients bind to.
''' </summary>
<Microsoft.VisualBasic.ComClass("DF980F72-5972-4f9a-9B76-5E0725A4AF1B", "69CDA518-0B79-4870-B836-E51DA01B322B", "A40D08F9-7CE7-4a07-9E77-CD4B03CA1CDB")> _
Public Class CLineaDetalleFactura

    Friend Const ClassId As String = "DF980F72-5972-4f9a-9B76-5E0725A4AF1B"
    Friend Const InterfaceId As String = "69CDA518-0B79-4870-B836-E51DA01B322B"
    Friend Const EventsId As String = "A40D08F9-7CE7-4a07-9E77-CD4B03CA1CDB"

    ''' <summary>
    ''' Starts at Double.MaxValue, so a line built with the parameterless constructor reads Cantidad
    ''' as 0 rather than the marker; the other numeric fields simply start at 0.
    ''' </summary>
    Private m_cantidad As Double = Double.MaxValue
    Private m_Unidades As Single
    Private m_Descripcion As String

    Private m_CodigoProducto As String
    Private m_Fecha As Date
    Private m_ImporteUnitario As Double
    Private m_ImporteIVA As Double
    Private m_Total As Double

    ''' <summary>
    ''' Indica de la Unidades o en su caso el importe del servicio
    ''' </summary>
    Public Property Cantidad() As Double
        Get
            ' Example: a new CLineaDetalleFactura still holds Double.MaxValue here, so Cantidad
            ' returns 0; after setting Cantidad = 3.5 it returns 3.5.
            If (m_cantidad = Double.MaxValue) Then
                Return 0
            Else
                Return m_cantidad
            End If

        End Get
        Set(ByVal Value As Double)
            m_cantidad = Value
        End Set
    End Property

    ''' <summary>
    ''' Indica el número de unidades de producto a facturar
    ''' </summary>
    Public Property Unidades() As Single
        Get
            ' Only an explicit Single.MaxValue reaches this branch, since the field's default is
            ' already 0.
            If (m_Unidades = Single.MaxValue) Then Return 0
            Return m_Unidades
        End Get
        Set(ByVal Value As Single)
            m_Unidades = Value
        End Set
    End Property

    ''' <summary>
    ''' Descripción del concepto facturado
    ''' </summary>
    Public Property Descripcion() As String
        Get
            Return m_Descripcion
        End Get
        Set(ByVal Value As String)
            m_Descripcion = Value
        End Set
    End Property

    ''' <summary>
    ''' indica el código de producto facturado
    ''' </summary>
    Public Property CodigoProducto() As String
        Get
            Return m_CodigoProducto
        End Get
        Set(ByVal Value As String)
            m_CodigoProducto = Value
        End Set
    End Property

    ''' <summary>
    ''' indica la fecha de asiento contable
    ''' </summary>
    Public Property Fecha() As Date
        Get
            Return m_Fecha
        End Get
        Set(ByVal Value As Date)
            m_Fecha = Value
        End Set
    End Property

    ''' <summary>
    ''' importe unitario
    ''' </summary>
    Public Property ImporteUnitario() As Double
        Get
            If (m_ImporteUnitario = Double.MaxValue) Then
                Return 0
            Else
                Return m_ImporteUnitario
            End If
        End Get
        Set(ByVal Value As Double)
            m_ImporteUnitario = Value
        End Set
    End Property

    ''' <summary>
    ''' Indica el importe de iva
    ''' </summary>
    Public Property ImporteIva() As Double
        Get
            If (m_ImporteIVA = Double.MaxValue) Then Return 0
            Return m_ImporteIVA
        End Get
        Set(ByVal Value As Double)
            m_ImporteIVA = Value
        End Set
    End Property

    ''' <summary>
    ''' Valor total de la línea de factura
    ''' </summary>
    Public Property Total() As Double
        Get
            ' Total is stored, not computed, so changing Cantidad, ImporteUnitario or ImporteIva
            ' leaves it as it was.
            If (m_Total = Double.MaxValue) Then
                Return 0
            Else
                Return m_Total
            End If
        End Get
        Set(ByVal Value As Double)
            m_Total = Value
        End Set
    End Property


    Friend Sub New()
        '// Nada
    End Sub

    ''' <summary>
    ''' Copies each argument straight into its field without checks, so passing Double.MaxValue for
    ''' Quantity, UnitPrice, Tax or Amount makes that property read 0. The parameter order (Unit,
    ''' UnitPrice, Quantity) differs from the field order, so positional callers must match it
    ''' exactly.
    ''' </summary>
    Friend Sub New(ByVal ProductCode As String, ByVal DateConcept As Date, ByVal Description As String, _
                   ByVal Unit As Single, ByVal UnitPrice As Double, ByVal Quantity As Double, ByVal Tax As Double, ByVal Amount As Double)


        m_CodigoProducto = ProductCode
        m_Fecha = DateConcept
        m_Descripcion = Description
        m_cantidad = Quantity
        m_Unidades = Unit
        m_ImporteIVA = Tax
        m_ImporteUnitario = UnitPrice
        m_Total = Amount

    End Sub

End Class
End Namespace
