' Holds one VAT register entry, made visible to COM: a rate, a taxable base and a VAT amount, set
' only by Friend constructors that chain rate, then base, then amount. Double.MaxValue marks a
' value as unset; the BaseImponible and IVA getters report it as 0, but Tipo returns it unchanged.
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Namespace DLLCOM
<ComClass(CRegistroIva.ClassId, CRegistroIva.InterfaceId, CRegistroIva.EventsId)> _
Public Class CRegistroIva
    '
    ' Los GUID, a continuación, se utilizan para identificar objetos. No los modifique ni quite.
    '
    Friend Const ClassId As String = "DF980F72-5972-4f9a-9B76-5E0725A4AF20"
    Friend Const InterfaceId As String = "69CDA518-0B79-4870-B836-E51DA01B3220"
    Friend Const EventsId As String = "A40D08F9-7CE7-4a07-9E77-CD4B03CA1C20"
    ''' <summary>
    ''' Keeps Double.MaxValue when the constructor rejects the rate.
    ''' </summary>
    Friend m_Tipo As Double = vbDefTipo
    Private Const vbDefTipo As Double = Double.MaxValue

    Friend m_BaseImponible As Double = vbDefBaseImponible
    Private Const vbDefBaseImponible As Double = Double.MaxValue
    Friend TipoIntroduccionBase As CDatoFactura.ETipoIntroduccion = CDatoFactura.ETipoIntroduccion.NoAsignado

    Friend m_IVA As Double = vbDefIVA
    Private Const vbDefIVA As Double = Double.MaxValue
    Friend TipoIntroduccionIVA As CDatoFactura.ETipoIntroduccion = CDatoFactura.ETipoIntroduccion.NoAsignado

    ''' Propiedades
    Public ReadOnly Property Tipo As Double
        Get
            ' Unlike the other getters, this one does not turn the unset marker into 0.
            Tipo = m_Tipo
        End Get
    End Property
    Public ReadOnly Property BaseImponible As Double
        Get
            If m_BaseImponible = vbDefBaseImponible Then BaseImponible = 0 Else BaseImponible = m_BaseImponible
        End Get
    End Property
    Public ReadOnly Property IVA As Double
        Get
            If m_IVA = vbDefIVA Then IVA = 0 Else IVA = m_IVA
        End Get
    End Property

    ' Constructores
    Friend Sub New(ByVal tipo As Double)
        MyBase.New()
        ' Only rates above -1 and below 101 are stored, and values below 1 are scaled to percent,
        ' so 0.21 becomes 21 while 21 stays 21.
        If tipo > -1 AndAlso tipo < 101 Then
            If tipo > -1 AndAlso tipo < 1 Then tipo *= 100
            m_Tipo = tipo
        End If
    End Sub
    Friend Sub New(ByVal tipo As Double, ByVal baseImponible As Double)
        ' Runs the rate check first, then stores the base without checking it.
        Me.New(tipo)
        m_BaseImponible = baseImponible
    End Sub
    Friend Sub New(ByVal tipo As Double, ByVal baseImponible As Double, ByVal importe As Double)
        Me.New(tipo, baseImponible)
        m_IVA = importe
    End Sub

End Class
End Namespace
