' Lists the connectors recorded under a sent-document XML node for one liquidation period,
' creating one UCEnviadosPlugin per CONECTORES/CONECTOR child and stacking them vertically inside
' pnDocEnviados.
Imports System.Xml

Public Class FrmPeriodoEnviado

    Public Sub New(ByVal periodo As DLLCOM.CPeriodoLiquidacion, ByVal NodoDocEnviado As XmlNode)
        Me.InitializeComponent()
        'buscamos las facturas enviadas en ese lote
        Dim k As Int32
        ' A Nothing node leaves the panel empty.
        If NodoDocEnviado IsNot Nothing Then
            k = 0
            Dim NodeCon As XmlNode
            Dim item As UCEnviadosPlugin
            For Each NodeCon In NodoDocEnviado.SelectNodes("CONECTORES/CONECTOR")
                item = New UCEnviadosPlugin(NodeCon, periodo, True)
                ' k holds the summed heights of earlier items, so items of height 40 land at tops
                ' 3, 43 and 83.
                item.Top = k + 3
                item.Left = 3
                k += item.Height
                Me.pnDocEnviados.Controls.Add(item)
            Next
        End If
    End Sub
End Class
