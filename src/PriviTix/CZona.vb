' Models one zone of an OCR template: a template location bound to one invoice data item
' (CDatoFactura), with a lazily built control box (CCajaControlesDato) that displays it. The zone
' and its data item point at each other through AsignarDato, and the data item's change events
' flow back to refresh the control box. cambiarDatoZona rebinds a zone to another data type,
' swapping items between zones or creating new ones. It also adds calculated reference and Total
' zones to the template when needed, and then asks the template panel to refresh. crearNodo writes
' the zone and its data item to XML under the attribute names kept as constants here.
Imports PriviTix.DLLCOM

Friend Class CZona

#Region "   Constantes para la reconstruccion"
    ''' <summary> Propiedad: Pagina
    ''' </summary>
    Friend Const C_PAGINA As String = "pagina"
    ''' <summary>
    ''' Page of the zone; stays -1 when no page is given.
    ''' </summary>
    Friend m_Pagina As Integer = -1
    Friend Const C_ID_ZONA As String = "idzona"
    Friend m_IdZona As Integer
    Friend Const C_ORD_OCR As String = "ordocr"
    ''' <summary>
    ''' OCR order of the zone; stays -1 when no order is given, as in the four-argument constructor.
    ''' </summary>
    Friend m_ordOcr As Integer = -1
    Friend Const C_TIPO As String = "tipo"
    Public Enum ETipoZona
        ZonaOCR = 0
        ZonaManual = 1
        ZonaCalculada = 2
        ZonaAutomatica = 3
    End Enum
    ''' <summary>
    ''' Set by the constructors and changed afterwards only through CambiarTipo.
    ''' </summary>
    Private m_Tipo As ETipoZona
#End Region
    ''' <summary>
    ''' Created lazily by CntrlZona and used directly by the data event handlers and by CambiarTipo,
    ''' so it can still be Nothing when they run.
    ''' </summary>
    Private cajaControles As CCajaControlesDato
    ''' <summary>Propiedad Locale : m_Dato
    ''' </summary>
    Private WithEvents m_Dato As CDatoFactura
#Region "   Propiedades"
    Public ReadOnly Property Dato() As CDatoFactura
        Get
            Return m_Dato
        End Get
    End Property
    Public ReadOnly Property Pagina() As Integer
        Get
            Return m_Pagina
        End Get
    End Property
    Public ReadOnly Property IdZona() As Integer
        Get
            Return m_IdZona
        End Get
    End Property
    Public ReadOnly Property OrdOCR() As Integer
        Get
            Return m_ordOcr
        End Get
    End Property
    Public ReadOnly Property Tipo() As ETipoZona
        Get
            Return m_Tipo
        End Get
    End Property
#End Region
#Region "  Propiedad : CntrlZona : Representacion grafica de la zona "
    ''' <summary>
    ''' Returns the control box and creates it on first use or after it has been disposed. A pending
    ''' rebuild request disposes the box and creates a fresh one, even one created a moment earlier
    ''' on this same call. Otherwise a pending clear request reinitialises the existing box through
    ''' Iniciar. Each flag is reset once it is consumed. Any exception is logged and Nothing is
    ''' returned.
    ''' </summary>
    Friend ReadOnly Property CntrlZona() As CCajaControlesDato
        Get
            Try
                If (cajaControles Is Nothing OrElse cajaControles.IsDisposed) Then
                    cajaControles = New CCajaControlesDato(Me)
                End If
                If Me.bReconstruirZona Then
                    cajaControles.Dispose()
                    cajaControles = New CCajaControlesDato(Me)
                    bReconstruirZona = False
                ElseIf Me.bLimpiarZona Then
                    cajaControles.Iniciar()
                    bLimpiarZona = False
                End If
                Return cajaControles
            Catch ex As Exception
                M_Global.Log(ex)
            End Try
            Return Nothing
        End Get
    End Property
#End Region

#Region "Variables Y Propiedades Añadidas"
    Friend Property CPlantillaOCR As CPlantillaOCR
        Get
            Return Nothing
        End Get
        Set(ByVal value As CPlantillaOCR)
        End Set
    End Property
    ''' <summary>
    ''' Clear request, consumed by the next read of CntrlZona.
    ''' </summary>
    Friend bLimpiarZona As Boolean
    ''' <summary>
    ''' Rebuild request, consumed by the next read of CntrlZona; it takes priority over the clear
    ''' request.
    ''' </summary>
    Friend bReconstruirZona As Boolean
    ''' <summary>
    ''' While True, data change events do not update the control box; CambiarValor sets it during
    ''' manual edits.
    ''' </summary>
    Private NoCambiar As Boolean
    Friend Const C_ZonaV3 As String = "ZonaV3"
    Private _ZonasRectanguloV3 As Rectangle
    Public Property ZonasRectanguloV3() As Rectangle
        Get
            Return _ZonasRectanguloV3
        End Get
        Set(ByVal value As Rectangle)
            _ZonasRectanguloV3 = value
        End Set
    End Property
#End Region

#Region "   Constructores"
    ''' <summary>Constructor : Crear una zona de una plantilla
    ''' </summary>
    ''' <param name="oPlantilla">Plantilla a la que pertenece</param>
    ''' <param name="idzona">Identificador de la zona en la plantilla</param>
    ''' <param name="tipo">Tipo</param>
    ''' <param name="dato">Dato asociado</param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal oPlantilla As CPlantillaOCR, ByVal idzona As Integer, ByVal tipo As ETipoZona, ByVal dato As CDatoFactura)
        Me.New(oPlantilla, idzona, -1, tipo, -1, dato)
    End Sub
    Friend ReadOnly Plantilla As CPlantillaOCR
    Friend ReadOnly PlantillaV3 As CPlantillaOCRSinInterfaz

    Friend Sub New(ByVal oPlantilla As CPlantillaOCR, ByVal idzona As Integer, ByVal ordocr As Integer, ByVal tipo As ETipoZona, ByVal pagina As Integer, ByVal dato As CDatoFactura)
        Plantilla = oPlantilla
        m_IdZona = idzona
        m_ordOcr = ordocr
        m_Tipo = tipo
        m_Pagina = pagina
        AsignarDato(dato)
    End Sub
#End Region
    ''' <summary>
    ''' This constructor assigns OrdOCR and Pagina to their own fields, so both keep their initial
    ''' value of -1, and Plantilla stays Nothing.
    ''' </summary>
    Friend Sub New(ByVal oPlantilla As CPlantillaOCRSinInterfaz, ByVal idzona As Integer, ByVal tipo As ETipoZona, ByVal dato As CDatoFactura, ByVal V3Version As Boolean)
        PlantillaV3 = oPlantilla
        m_IdZona = idzona
        m_ordOcr = Me.OrdOCR
        m_Tipo = tipo
        m_Pagina = Me.Pagina
        AsignarDato(dato)
    End Sub

    ''' <summary>
    ''' Writes the id, OCR order, page and type as attributes of a ZONA element, using implicit
    ''' string conversion, so Tipo is written as its underlying number. The data item's own node is
    ''' appended as a child, so Dato must not be Nothing.
    ''' </summary>
    Public Function crearNodo(ByVal xmldocu As System.Xml.XmlDocument) As System.Xml.XmlNode
        Dim xmlNode As System.Xml.XmlNode = xmldocu.CreateElement("ZONA")

        xmlNode.Attributes.Append(xmldocu.CreateAttribute(C_ID_ZONA))
        xmlNode.Attributes(C_ID_ZONA).Value = Me.IdZona
        xmlNode.Attributes.Append(xmldocu.CreateAttribute(C_ORD_OCR))
        xmlNode.Attributes(C_ORD_OCR).Value = Me.OrdOCR
        xmlNode.Attributes.Append(xmldocu.CreateAttribute(C_PAGINA))
        xmlNode.Attributes(C_PAGINA).Value = Me.Pagina
        xmlNode.Attributes.Append(xmldocu.CreateAttribute(C_TIPO))
        xmlNode.Attributes(C_TIPO).Value = Me.Tipo

        xmlNode.AppendChild(Me.Dato.crearNodo(xmldocu))

        Return xmlNode
    End Function

#Region "  Interaccion con el Dato"
    ''' <summary>
    ''' A date change updates the VAT label of the control box unless suppressed; if the box is not
    ''' created yet, the resulting exception is only logged.
    ''' </summary>
    Private Sub m_Dato_HaCambiadoFecha(ByVal Fecha As Date) Handles m_Dato.HaCambiadoFecha
        If Not NoCambiar Then
            Try
                cajaControles.CambiarLabelIVA(Fecha)
            Catch ex As Exception
                M_Global.Log(ex)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' A value change redraws the control box text unless suppressed; as above, a missing box only
    ''' produces a logged exception.
    ''' </summary>
    Private Sub m_Dato_HaCambiadoValor(ByVal nuevoValor As CDatoFactura) Handles m_Dato.HaCambiadoValor
        If Not NoCambiar Then
            Try
                cajaControles.cambiarTexto()
            Catch ex As Exception
                M_Global.Log(ex)
            End Try
        End If
    End Sub
    ''' <summary>Cambiar el valor del dato
    ''' </summary>
    ''' <param name="valor">Valor (Igual metodo <see cref="PriviTix.DLLCOM.CDatoFactura.cambiarValor">CDatoFactura.cambiarValor(valor,CDatoFactura.ETipoIntroduccion.Manual)</see></param>
    ''' <remarks></remarks>
    Friend Sub CambiarValor(ByVal valor As Object)
        Try
            NoCambiar = True
            If Me.Dato.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.TipoFactura Then
                NoCambiar = False
            End If
            If Me.Dato.cambiarValor(valor, DLLCOM.CDatoFactura.ETipoIntroduccion.Manual) > 0 Then
                CUserFact.MensajesError = Me.Dato.Tipo.TextoExtendido & vbTab & Me.Dato.UltimaExcepcion
                Call M_Global.MostrarErrores()
            End If

        Catch ex As Exception
            M_Global.Log(ex)
        Finally
            NoCambiar = False
        End Try
    End Sub
    ''' <summary> Metodo que se ejecutara al cambiar el tipodato asociado al Verificador
    ''' </summary>
    ''' <param name="objSeleccionZonas">Tipo de dato Seleccionado</param>
    Friend Sub cambiarDatoZona(ByVal objSeleccionZonas As Object)
        Dim TipoIva As CTipoIva
        Dim tipoDato As CTipoDato
        If TypeOf objSeleccionZonas Is Item Then
            TipoIva = CType(CType(objSeleccionZonas, Item).Valor(1), CTipoIva)
            tipoDato = CType(CType(objSeleccionZonas, Item).Valor(0), CTipoDato)
        Else
            tipoDato = CType(objSeleccionZonas, CTipoDato)
        End If

        ' Looks for a data item of the same type and VAT type that is already in the template,
        ' which means another zone already holds it.
        Dim datoPlantilla As CDatoFactura = Plantilla.ColDatos.Item(tipoDato, TipoIva)

        ' Cambiamos el destino
        Dim ETipo As CDatoFactura.ETipoIntroduccion
        ' ZonaAutomatica matches no case, so ETipo keeps its default value for it.
        Select Case Me.Tipo
            Case ETipoZona.ZonaCalculada
                ETipo = CDatoFactura.ETipoIntroduccion.Calculo
            Case ETipoZona.ZonaManual
                ETipo = CDatoFactura.ETipoIntroduccion.Manual
            Case ETipoZona.ZonaOCR
                ETipo = CDatoFactura.ETipoIntroduccion.OCR
        End Select

        Dim bABase As Boolean
        If datoPlantilla IsNot Nothing Then

            ' Swap: the zone that owned the found item takes this zone's current item, and this
            ' zone takes the found item. Both zones are flagged to rebuild their control boxes.
            With datoPlantilla.ZonaRef

                .bReconstruirZona = True

                .AsignarDato(Me.m_Dato)
                'Tipo de Cliente 
                If datoPlantilla.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.TipoCliente AndAlso ETipo = CDatoFactura.ETipoIntroduccion.OCR OrElse Me.Dato.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.TipoCliente AndAlso datoPlantilla.ZonaRef.Tipo = CZona.ETipoZona.ZonaOCR Then
                    Plantilla.Terminada = True
                Else
                    Plantilla.Terminada = False
                End If

                bReconstruirZona = True

                Me.AsignarDato(datoPlantilla)
            End With
        Else

            'Tipo de Cliente 
            If (Me.Dato.Tipo.idTipoDato = DLLCOM.CDatoFactura.ETipoDato.TipoCliente AndAlso Me.Tipo = ETipoZona.ZonaOCR) Then
                Plantilla.Terminada = False
            End If

            Plantilla.ColDatos.Remove(m_Dato)
            bReconstruirZona = True
            AsignarDato(Plantilla.ColDatos.Add(tipoDato, ETipo, TipoIva))
        End If

        ' When the new type has a reference type, a calculated reference item is added unless some
        ' zone already holds that reference type (with a matching VAT type when one was chosen).
        If Not (Me.Dato.Tipo.TipoDatoRef = -1) Then
            If Not CUserFact.m_TiposDatos.Item(Me.Dato.Tipo.TipoDatoRef) Is Nothing Then
                Dim TipoAbase As CTipoDato = CUserFact.m_TiposDatos.Item(Me.Dato.Tipo.TipoDatoRef)
                bABase = True
                For Each Zona As CZona In Plantilla.Zonas
                    If Zona.Dato.Tipo Is TipoAbase Then
                        If TipoIva Is Nothing OrElse Zona.Dato.TipoIva.Tipo = TipoIva.Tipo Then
                            bABase = False
                            Exit For
                        End If
                    End If
                Next
                If bABase Then
                    'Añadimos el datoReferencia
                    Dim DatoReferencia As CDatoFactura = Plantilla.ColDatos.Add(TipoAbase, CDatoFactura.ETipoIntroduccion.Calculo, TipoIva)
                    ' The two items reference each other.
                    Me.Dato.AsignarDatoRef(DatoReferencia)
                    DatoReferencia.AsignarDatoRef(Me.Dato)
                    Dim idZona As Integer = 0
                    If Not Plantilla.Zonas Is Nothing Then
                        idZona = Plantilla.Zonas.Length
                    End If
                    ' The zone array grows by one slot; for example, with 3 zones the new zone
                    ' goes to index 3 with id 4.
                    ReDim Preserve Plantilla.m_Zonas(idZona)
                    Plantilla.m_Zonas(idZona) = New CZona(Plantilla, idZona + 1, CZona.ETipoZona.ZonaCalculada, DatoReferencia)
                End If
            End If
        End If

        bABase = False
        ' A Total item is only needed when at least one data type takes part in the checks, that
        ' is, its tipoComprobacion differs from NoInterfiere.
        For Each Dato As CDatoFactura In Plantilla.ColDatos
            If Not Dato.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.NoInterfiere Then
                bABase = True
                Exit For
            End If
        Next

        If bABase Then
            If Not Plantilla.ColDatos.Contains(New DLLCOM.CDatoFactura(Nothing, CUserFact.m_TiposDatos.Item(DLLCOM.CDatoFactura.ETipoDato.Total))) Then
                Dim datoTotal As DLLCOM.CDatoFactura = Plantilla.ColDatos.Add(DLLCOM.CDatoFactura.ETipoDato.Total, CDatoFactura.ETipoIntroduccion.Calculo)
                ' Appends after the last zone; for example, with zones at indices 0 to 3, the
                ' Total zone goes to index 4.
                Dim idzona As Integer = 0
                idzona = Plantilla.Zonas.Length
                ReDim Preserve Plantilla.m_Zonas(idzona)
                ' This zone's id is one above the last zone's id, so it differs from the
                ' reference zone's id above, which is one above its index.
                Plantilla.m_Zonas(idzona) = New CZona(Plantilla, Plantilla.m_Zonas(idzona - 1).IdZona + 1, CZona.ETipoZona.ZonaCalculada, datoTotal)
            End If
        End If

        Try
            ' Refreshes the template panel's fields after every rebinding; a failure here is only
            ' logged.
            Plantilla.PanelPlantilla.RellenarCampos()
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Binds the data item and also makes the item point back to this zone.
    ''' </summary>
    Friend Sub AsignarDato(ByVal dato As CDatoFactura)
        AsignarDato(dato, True)
    End Sub
    ''' <summary>
    ''' Propiedad que asigna el dato con el cual se corresponde
    ''' </summary>
    ''' <param name="dato"></param>
    ''' <remarks></remarks>
    Friend Sub AsignarDato(ByVal dato As CDatoFactura, ByVal AsignarZona As Boolean)
        ' Passing False leaves the item's ZonaRef as it was. cambiarDatoZona relies on ZonaRef to
        ' find the zone that owns an item.
        m_Dato = dato
        If AsignarZona Then
            dato.AsignarZonaRef(Me)
        End If
    End Sub
    ''' <summary>
    ''' Changes the type and recolours only a control box that already exists: translucent green for
    ''' OCR, opaque light blue for calculated, a faint red for automatic, and transparent for
    ''' manual. A box created later is not recoloured here.
    ''' </summary>
    Public Sub CambiarTipo(ByVal tipo As ETipoZona)
        m_Tipo = tipo
        If Not cajaControles Is Nothing Then
            If tipo = ETipoZona.ZonaOCR Then
                cajaControles.BackColor = Color.FromArgb(50, 0, 100, 0)
            ElseIf tipo = ETipoZona.ZonaCalculada Then
                cajaControles.BackColor = Color.FromArgb(255, 178, 187, 251)
            ElseIf tipo = ETipoZona.ZonaAutomatica Then
                cajaControles.BackColor = Color.FromArgb(10, 255, 0, 0)
            Else
                cajaControles.BackColor = Color.Transparent
            End If
        End If
    End Sub
#End Region

End Class
