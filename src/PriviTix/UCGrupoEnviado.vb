Imports PriviTix.DLLCOM

''' <summary>
''' Group box for one sent document or settlement period, holding one UCEnviadosPlugin per CONECTOR
''' node.
''' </summary>
Public Class UCGrupoEnviado


    Private NodoDocEnviado As System.Xml.XmlNode
    Private bNombreDocumento As Boolean
    Private NombreDocumento As String = ""
    Private Factura As CFactura
    Private PeriodoLiq As CPeriodoLiquidacion

#Region "Constructores"

    Public Sub New(ByVal NodoDocumento As System.Xml.XmlNode, ByVal bNombreDoc As Boolean, ByVal fact As CFactura)

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        NodoDocEnviado = NodoDocumento
        bNombreDocumento = bNombreDoc
        Factura = fact
        IniciarGrupo()
    End Sub

    ''' <summary>
    ''' Passing a name always turns the file title on; an empty name falls back to the DirFichero
    ''' attribute.
    ''' </summary>
    Public Sub New(ByVal NodoDocumento As System.Xml.XmlNode, ByVal NombreDoc As String, ByVal fact As CFactura)

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        NodoDocEnviado = NodoDocumento
        bNombreDocumento = True
        NombreDocumento = NombreDoc
        Factura = fact
        IniciarGrupo()
    End Sub

    ''' <summary>
    ''' Period constructors build through IniciarGrupoPeriodos, so Factura stays Nothing.
    ''' </summary>
    Public Sub New(ByVal NodoDocumento As System.Xml.XmlNode, ByVal bNombreDoc As Boolean, ByVal periodo As CPeriodoLiquidacion)

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        NodoDocEnviado = NodoDocumento
        bNombreDocumento = bNombreDoc
        PeriodoLiq = periodo
        IniciarGrupoPeriodos()
    End Sub

    Public Sub New(ByVal NodoDocumento As System.Xml.XmlNode, ByVal NombreDoc As String, ByVal periodo As CPeriodoLiquidacion)

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        NodoDocEnviado = NodoDocumento
        bNombreDocumento = True
        NombreDocumento = NombreDoc
        PeriodoLiq = periodo
        IniciarGrupoPeriodos()
    End Sub

#End Region

    Public Sub IniciarGrupo()
        Dim iXTop As Integer = 0
        Dim sTitulo As String = ""
        Dim UCEnviado As UCEnviadosPlugin

        ' The name part appears only when DirFichero exists, even if an explicit name was given.
        If bNombreDocumento AndAlso NodoDocEnviado.Attributes("DirFichero") IsNot Nothing Then
            If String.IsNullOrEmpty(NombreDocumento) Then
                sTitulo = sTitulo & NodoDocEnviado.Attributes("DirFichero").Value & " - "
            Else
                sTitulo = sTitulo & NombreDocumento & " - "
            End If
        End If

        If NodoDocEnviado.Attributes("Fecha") IsNot Nothing Then
            ' Fecha must be text that CDate can parse as a date.
            sTitulo = sTitulo & CDate(NodoDocEnviado.Attributes("Fecha").Value).ToShortDateString()
        End If

        'título del grupo
        grpResultadoPlugins.Text = sTitulo

        'tratamiento de los cconectores
        'leemos los conectores del documento, y por cada uno creamos un usercontrol
        For Each NodoConector As Xml.XmlNode In NodoDocEnviado.SelectNodes("CONECTORES/CONECTOR")
            UCEnviado = New UCEnviadosPlugin(NodoConector, Factura, False)
            AddHandler UCEnviado.EvIntentoEnvio, AddressOf EvAlEnviar
            ' Entries stack with no gap, all shifted 3 down: heights of 40 give tops 3, 43, 83.
            ' The panel scrolls once they outgrow it.
            UCEnviado.Top = iXTop + 3
            UCEnviado.Left = 3
            iXTop += UCEnviado.Height
            pnDocEnviados.Controls.Add(UCEnviado)
        Next
    End Sub
    Public Sub IniciarGrupoPeriodos()
        Dim iXTop As Integer = 0
        Dim sTitulo As String = ""
        Dim UCEnviado As UCEnviadosPlugin
        If bNombreDocumento AndAlso NodoDocEnviado.Attributes("DirFichero") IsNot Nothing Then
            If String.IsNullOrEmpty(NombreDocumento) Then
                sTitulo &= NodoDocEnviado.Attributes("DirFichero").Value & " - "
            Else
                sTitulo &= NombreDocumento & " - "
            End If
        End If

        If NodoDocEnviado.Attributes("Fecha") IsNot Nothing Then
            sTitulo &= CDate(NodoDocEnviado.Attributes("Fecha").Value).ToShortDateString()
        End If

        'título del grupo
        grpResultadoPlugins.Text = sTitulo

        'tratamiento de los cconectores
        'leemos los conectores del documento, y por cada uno creamos un usercontrol
        For Each NodoConector As Xml.XmlNode In NodoDocEnviado.SelectNodes("CONECTORES/CONECTOR")
            UCEnviado = New UCEnviadosPlugin(NodoConector, PeriodoLiq, False)
            AddHandler UCEnviado.EvIntentoEnvio, AddressOf EvAlEnviar
            UCEnviado.Top = iXTop + 3
            UCEnviado.Left = 3
            iXTop += UCEnviado.Height
            pnDocEnviados.Controls.Add(UCEnviado)
        Next
    End Sub

    ''' <summary>
    ''' Relays each connector's send attempt to whoever holds this group.
    ''' </summary>
    Public Sub EvAlEnviar()
        RaiseEvent EvIntentoEnvio()
    End Sub
    Public Event EvIntentoEnvio()

End Class
