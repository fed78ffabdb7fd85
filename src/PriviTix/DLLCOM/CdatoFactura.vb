' Holds one typed value of an invoice, read from or written to an XML DATO node, exposed to COM,
' and kept consistent with the other data in its ColDatosFactura. Input enters through
' cambiarValor, or through colocarVarlor directly in the constructors and ponerValor, which parses
' it according to Tipo.tipoValor, records it in a slot for its introduction mode and raises
' HaCambiadoValor. Data that hold this one as DatoReferencia or DatoPorcentaje receive that event
' and run Calcular. Calcular recomputes their own value from IVA rates, percentages or sums, and
' then either overwrites it or only stores the proposal, depending on collection flags,
' configuration and how the value was entered. The flags bNoCambiar and bCambiandoDatoPorcentaje,
' together with the shared M_Global.bRealizandoOCR, stop this event chain from re-entering itself.
' Result codes index the Excepciones messages, with 500 meaning the free text kept in
' m_UltimaExcepcion.
Imports System.Xml

Namespace DLLCOM
<ComClass(CDatoFactura.ClassId, CDatoFactura.InterfaceId, CDatoFactura.EventsId)> _
Partial Public Class CDatoFactura

#Region "GUID de COM"
    ''' <summary>
    ''' Fixed identifiers that the ComClass attribute registers for the class, its interface and its
    ''' events; COM clients bind to these values, so changing them breaks existing registrations.
    ''' </summary>
    Friend Const ClassId As String = "53F981C8-FC78-4221-9E6B-C84036FE64B3"
    Friend Const InterfaceId As String = "CCC61148-B733-4eb2-98D9-BD486184FF25"
    Friend Const EventsId As String = "4734F437-BE11-44bc-B797-A4AC4BD1A297"
#End Region

    ''' <summary>
    ''' The collection that holds this datum, and through it the invoice.
    ''' </summary>
    Friend ColDatos As ColDatosFactura

    ''' <summary>
    ''' Internal type ids; the number is what the tipo attribute of a DATO node stores and what
    ''' Tipo.idTipoDato is compared with. Calcular also tests some ids by literal number: 15 for
    ''' Total, 35 for Base_Imponible and 36 for Impuesto, and the XML constructor skips the
    ''' catalogue lookup for custom types whose idtipodato is 35 or 36.
    ''' </summary>
    Friend Enum ETipoDato
        Numero = 0
        Numero_Pedido = 1
        Numero_Albaran = 2
        Numero_Presupuesto = 3
        Fecha = 4
        Base_Imponible_General = 5
        IVA_General = 6
        Base_Imponible_Reducido = 7
        IVA_Reducido = 8
        Base_Imponible_SuperReducido = 9
        IVA_SuperReducido = 10
        Base_Exenta = 11
        Suplidos = 12
        PrcRetencion = 13
        Retencion = 14
        Total = 15
        Vencimiento = 16
        CCC = 17
        Forma_Pago = 18
        Conceptos = 19
        Numero_Albaran_2 = 20
        Numero_Albaran_3 = 21
        Centro_Administrativo = 22
        NumeroRegistroIVA = 23
        PeriodoLiquidacion = 24
        Base_Imponible_Otros = 25
        PrcIVA_Otros = 26
        IVA_Otros = 27
        Otros = 28
        Base_Imponible = 35
        Impuesto = 36
        LineasDetalle = 43
        ' Types of the dispatch-notes version; no built-in type has them, so no datum carries these
        ' negative ids.
        TipoFactura = -5
        TipoCliente = -6
        Entidad_Emisora = -7
    End Enum

    ''' <summary>
    ''' Public counterpart for COM callers. Numero_Pedido, Numero_Albaran, Numero_Presupuesto and
    ''' Fecha have different numbers here (39 to 42) than in ETipoDato (1 to 4), and the per-rate
    ''' base and IVA members are absent, so converting between the two enums by value only holds for
    ''' members whose numbers coincide.
    ''' </summary>
    Public Enum ETipoDatoFactura
        Numero = 0
        Numero_Pedido = 39
        Numero_Albaran = 40
        Numero_Presupuesto = 41
        Fecha = 42
        Base_Exenta = 11
        Suplidos = 12
        PrcRetencion = 13
        Retencion = 14
        Total = 15
        Vencimiento = 16
        CCC = 17
        Forma_Pago = 18
        Conceptos = 19
        Numero_Albaran_2 = 20
        Numero_Albaran_3 = 21
        Centro_Administrativo = 22
        NumeroRegistroIVA = 23
        PeriodoLiquidacion = 24
        Base_Imponible = 35
        Impuesto = 36
        LineasDetalle = 43
    End Enum

    ''' <summary>
    ''' Message behind result code 500, or the message of the last code returned by cambiarValor or
    ''' Calcular, which both overwrite it on their normal exit.
    ''' </summary>
    Private m_UltimaExcepcion As String

    ''' <summary>
    ''' Returns the stored message and then empties it: the Finally runs after the return value has
    ''' been taken, so a second read right after gives an empty string.
    ''' </summary>
    Public ReadOnly Property UltimaExcepcion() As String
        Get
            Try
                Return m_UltimaExcepcion
            Finally
                m_UltimaExcepcion = ""
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Result messages indexed by the codes that cambiarValor, colocarVarlor and Calcular produce:
    ''' 0 success, 1 invalid account code, 2 and 3 calculated or corrected values, 4 a value that
    ''' disagrees with the others, 5 a date that was not read. Code 500 lies outside this range and
    ''' stands for the free text in m_UltimaExcepcion.
    ''' </summary>
    Private Excepciones() As String = _
                    {"Éxito", _
                     "Número de Codigo de Cuenta de Cliente NO válido", _
                     "Valor calculado en base a los demás datos", _
                     "Valor autocorregido en base a los demás datos", _
                     "Valor erróneo en base a la comprobación con los demás datos", _
                     "Fecha no captada"}
    ''' <summary>
    ''' Maps a code to its message; 500 returns the stored free-text message without clearing it,
    ''' unlike UltimaExcepcion, and any other value outside 0 to 5 raises an index error.
    ''' </summary>
    Public Function CasoExcepcion(ByVal Codigo As Integer) As String
        If Codigo = 500 Then
            Return m_UltimaExcepcion
        Else
            Return Excepciones(Codigo)
        End If
    End Function

    ''' <summary>
    ''' Inverse of the other overload: null or empty text gives 0, a known message gives its index,
    ''' and any other text is kept as the last exception and reported as 500, so passing it back
    ''' through CasoExcepcion(500) returns the same text.
    ''' </summary>
    Public Function CasoExcepcion(ByVal strExcepcion As String) As Integer
        If String.IsNullOrEmpty(strExcepcion) Then Return 0
        Dim i As Integer = Array.IndexOf(Excepciones, strExcepcion)
        If i > -1 Then
            Return i
        Else
            m_UltimaExcepcion = strExcepcion
            Return 500
        End If
    End Function

    ''' <summary>
    ''' How a value was entered. cambiarValor keeps a copy per mode for Calculo, Manual, OCR and
    ''' Automatico; NoAsignado and ATravesERP have no slot. In the cascades of Calcular, a value
    ''' entered as Manual or ATravesERP is overwritten only when the collection forces changes;
    ''' rebuilding the Total and filling an empty value are not subject to this.
    ''' </summary>
    Friend Enum ETipoIntroduccion
        NoAsignado = 0
        OCR = 1
        Calculo = 2
        Manual = 3
        Automatico = 4
        ATravesERP = 5
    End Enum

    Private Inicializado As Boolean
    ''' <summary>
    ''' Raised by cambiarValor after a successful change; the handler near the end of the class
    ''' listens through DatoReferencia and DatoPorcentaje, so each change ripples into Calcular of
    ''' the data that depend on this one.
    ''' </summary>
    Friend Event HaCambiadoValor(ByVal dato As CDatoFactura)
    Friend Event HaCambiadoFecha(ByVal Fecha As Date)

    ''' <summary>
    ''' Attribute names of the DATO node, read by the constructor and Modificar and written by
    ''' crearNodo; crearNodo never writes C_VALOR, which only Modificar applies.
    ''' </summary>
    Friend Const C_ID_DATO As String = "iddato"
    Private m_IdDato As Integer

    Friend Const C_TIPO As String = "tipo"
    Private m_Tipo As CTipoDato
    Private Const C_VALOR As String = "valor"
    ''' <summary>
    ''' Current value. Its runtime type follows Tipo.tipoValor: a string or account-code object for
    ''' Cadena, a Double for Numero, Porcentaje and Moneda, and a Long for NumeroEntero. For dates
    ''' it is a Date when set through colocarVarlor or the day-recovery path, otherwise the parsable
    ''' input as given.
    ''' </summary>
    Private m_Valor As Object
    ''' <summary>
    ''' Last value accepted per introduction mode, filled by cambiarValor; m_Valor_Calculado also
    ''' receives proposals from Calcular that were not applied (result code 4).
    ''' </summary>
    Private m_Valor_OCR As Object
    Private m_Valor_Calculado As Object
    Private m_Valor_Manual As Object
    Private m_Valor_Automatico As Object
    ''' <summary>
    ''' True while this dato raises HaCambiadoValor. Calcular returns 0 at once while it is set, so
    ''' a dependent that changes during the event cannot trigger a recalculation of this dato
    ''' through its handler.
    ''' </summary>
    Private bNoCambiar As Boolean
    ''' <summary>
    ''' True while Calcular pushes a derived percentage into DatoPorcentaje. That change raises the
    ''' event back into this dato, and the flag makes the resulting Calcular return at once instead
    ''' of recomputing the amount from the percentage it has just produced.
    ''' </summary>
    Private bCambiandoDatoPorcentaje As Boolean
    Friend Const C_TIPO_IVA As String = "tipoiva"
    Dim m_TipoIva As CTipoIva
    Friend Const C_REF_DATO As String = "refdato"
    ''' <summary>
    ''' IdDato of the reference dato inside the same collection, or -1 for none; Calcular resolves
    ''' DatoReferencia from it with ColDatos.Item whenever the cached object is missing or has a
    ''' different id.
    ''' </summary>
    Dim m_refDato As Integer = -1
    Friend Const C_TIPO_INTRODUCCION As String = "tipointroduccion"
    Dim m_TipoIntroduccion As ETipoIntroduccion = ETipoIntroduccion.NoAsignado
    Friend Const C_FORMATO As String = "formato"
    ''' <summary>
    ''' Friend so that Clone can copy it directly; written out as the formato attribute.
    ''' </summary>
    Friend m_Formato As String = ""


    Friend ReadOnly Property IdDato() As Integer
        Get
            Return m_IdDato
        End Get
    End Property
    Public ReadOnly Property Tipo() As CTipoDato
        Get
            Return m_Tipo
        End Get
    End Property
    Public ReadOnly Property Valor() As Object
        Get
            Return m_Valor
        End Get
    End Property
    Public ReadOnly Property TipoIva() As CTipoIva
        Get
            Return m_TipoIva
        End Get
    End Property
    Friend ReadOnly Property refDato() As Integer
        Get
            Return m_refDato
        End Get
    End Property
    Friend Property TipoIntroduccion() As ETipoIntroduccion
        Get
            Return m_TipoIntroduccion
        End Get
        Set(ByVal value As ETipoIntroduccion)
            m_TipoIntroduccion = value
        End Set
    End Property
    Public ReadOnly Property Formato() As String
        Get
            Return m_Formato
        End Get
    End Property

    ''' <summary>
    ''' WithEvents: assigning either field subscribes this dato to that dato's HaCambiadoValor
    ''' through DatoReferencia_HaCambiadoValor, and reassigning moves the subscription to the new
    ''' dato.
    ''' </summary>
    Friend WithEvents DatoReferencia As CDatoFactura
    Friend WithEvents DatoPorcentaje As CDatoFactura
    ''' <summary>
    ''' Zone set by AsignarZonaRef. When present, account-code lookups use the zone's template
    ''' provider instead of the invoice's, and cambiarValor recolors the zone's control after a date
    ''' entry.
    ''' </summary>
    Private m_ZonaRef As CZona
    Private cajaControles As CCajaControlesDato

    Friend ReadOnly Property ZonaRef() As CZona
        Get
            Return m_ZonaRef
        End Get
    End Property

    ''' <summary>
    ''' True only inside cambiarValor while a manual change of a checked type is being broadcast; it
    ''' marks that ColDatos.bCambiarSiOCRo was switched on here and must be switched off again.
    ''' </summary>
    Dim bForzandoCambios As Boolean

    ''' <summary>
    ''' Creates the control box on first use and again after it has been disposed, so callers get a
    ''' live instance; if construction throws, the error is logged and Nothing is returned.
    ''' </summary>
    Friend ReadOnly Property CntrlDato() As CCajaControlesDato
        Get
            Try
                If cajaControles Is Nothing OrElse cajaControles.IsDisposed Then
                    cajaControles = New CCajaControlesDato(Me)
                End If
                Return cajaControles
            Catch ex As Exception
                M_Global.Log(ex)
            End Try
            Return Nothing
        End Get
    End Property


#Region "Constructores"
    ''' <summary>
    ''' Builds a dato from a DATO node, applying attributes in document order. The value of the
    ''' iddato attribute is not read: the id is the collection count minus one at this moment, so
    ''' with a count of 3 the id is 2. Types, IVA types and the type catalogue are shared through
    ''' CUserFact and loaded here on demand.
    ''' </summary>
    Friend Sub New(ByVal collectDatos As ColDatosFactura, ByVal xml As XmlNode)
        ColDatos = collectDatos
        ' A node without attributes leaves every field at its default, including m_Tipo.
        If xml.Attributes.Count > 0 Then
            For Each atrib As XmlAttribute In xml.Attributes
                Select Case atrib.Name
                    Case C_ID_DATO
                        If Not collectDatos Is Nothing Then
                            m_IdDato = collectDatos.Count - 1
                        End If
                    Case C_TIPO
                        If CUserFact.m_TiposDatos Is Nothing Then CUserFact.m_TiposDatos = New ColTiposDatos
                        ' Built-in ids come from the shared catalogue and are created and added on
                        ' first use, so later data with the same id share one CTipoDato.
                        If M_Utilidades.EsEnTipoDato(Integer.Parse(atrib.Value)) Then
                            m_Tipo = CUserFact.m_TiposDatos.Item(CType(CInt(atrib.Value), ETipoDato))
                            If Tipo Is Nothing Then ' de momento no hay de este tipo creado
                                m_Tipo = New CTipoDato(CType(CInt(atrib.Value), ETipoDato))
                                CUserFact.m_TiposDatos.Add(Tipo)
                            End If
                        Else
                            ' Custom types carry their definition in a TIPODATO first child.
                            ' Unless its idtipodato is 35 or 36, the catalogue is searched by the
                            ' textoex and enxml attributes; a missing attribute or a failed lookup
                            ' is swallowed and leaves m_Tipo empty for the next step.
                            If xml.HasChildNodes AndAlso xml.FirstChild.Name = "TIPODATO" Then
                                Try
                                    If Integer.Parse(xml.FirstChild.Attributes("idtipodato").Value) <> 35 AndAlso _
                                        Not Integer.Parse(xml.FirstChild.Attributes("idtipodato").Value) = 36 Then
                                        m_Tipo = CUserFact.m_TiposDatos.Item(xml.FirstChild.Attributes("textoex").Value, _
                                                                                           xml.FirstChild.Attributes("enxml").Value)
                                    End If
                                Catch
                                End Try

                                Try
                                    If Tipo Is Nothing Then ' de momento no hay de este tipo creado
                                        ' With no catalogue match, the type is built from the
                                        ' child node and added. When it is a created type, a
                                        ' freshly loaded ColTiposDatos is merged in, adding each
                                        ' created type whose enXML is not yet in the shared
                                        ' catalogue, and the catalogue is then saved.
                                        m_Tipo = New CTipoDato(xml.FirstChild)
                                        CUserFact.m_TiposDatos.Add(m_Tipo)
                                        If m_Tipo.DatoCreado Then
                                            Dim cols As ColTiposDatos = New ColTiposDatos()
                                            For Each tipoDatoaux As CTipoDato In cols
                                                If tipoDatoaux.DatoCreado AndAlso CUserFact.m_TiposDatos.Item(tipoDatoaux.enXML) Is Nothing Then
                                                    CUserFact.m_TiposDatos.Add(tipoDatoaux)
                                                End If
                                            Next
                                            CUserFact.m_TiposDatos.GuardarTiposDatos()
                                        End If
                                    End If

                                Catch ex As Exception
                                    M_Global.Log(ex.ToString)
                                End Try
                            End If
                        End If
                    Case C_TIPO_IVA
                        ' -1 marks no IVA type. Every IVA collection is scanned and each id
                        ' compared with the attribute text; if several entries share the id, the
                        ' last one found wins.
                        If Not atrib.Value = "-1" Then
                            If CUserFact.ColTiposIVA Is Nothing Then
                                CUserFact.ColTiposIVA = M_Utilidades.ObtenerColTiposIVA()
                            End If
                            For Each cols As ColTiposIVA In CUserFact.ColTiposIVA
                                For Each ctIva As CTipoIva In cols
                                    If ctIva.idTipoIva = atrib.Value Then
                                        m_TipoIva = ctIva
                                    End If
                                Next
                            Next
                        End If
                    Case C_REF_DATO
                        m_refDato = Integer.Parse(atrib.Value)
                    Case C_VALOR
                        ' The valor attribute is not applied while constructing; Modificar is the
                        ' path that reads it.
                        Dim bIva As Boolean = False
                    Case C_FORMATO
                        Try
                            m_Formato = atrib.Value
                        Catch ex As Exception
                            M_Global.Log(ex)
                        End Try
                End Select
            Next
            ' Bases and taxes need an IVA type for Calcular, so when none was given they take the
            ' first entry of the first IVA collection. This reads m_Tipo, so the node must have
            ' carried a tipo attribute.
            If (m_Tipo.idTipoDato = CDatoFactura.ETipoDato.Base_Imponible OrElse _
                    m_Tipo.idTipoDato = CDatoFactura.ETipoDato.Impuesto) AndAlso m_TipoIva Is Nothing Then
                If CUserFact.ColTiposIVA Is Nothing Then
                    CUserFact.ColTiposIVA = M_Utilidades.ObtenerColTiposIVA()
                End If
                m_TipoIva = CUserFact.ColTiposIVA(0).Item(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The shorter constructors all delegate to the last one, passing Nothing or NoAsignado for
    ''' what they omit.
    ''' </summary>
    Friend Sub New(ByVal collectDatos As ColDatosFactura, ByVal oTipoDato As CTipoDato)
        Me.New(collectDatos, oTipoDato, ETipoIntroduccion.NoAsignado, Nothing, Nothing, Nothing)
    End Sub

    Friend Sub New(ByVal collectDatos As ColDatosFactura, ByVal oTipoDato As CTipoDato, ByVal oTipoIntroduccion As ETipoIntroduccion)
        Me.New(collectDatos, oTipoDato, oTipoIntroduccion, Nothing, Nothing, Nothing)
    End Sub

    Friend Sub New(ByVal collectDatos As ColDatosFactura, ByVal oTipoDato As CTipoDato, ByVal oTipoIntroduccion As ETipoIntroduccion, ByVal oValor As Object)
        Me.New(collectDatos, oTipoDato, oTipoIntroduccion, Nothing, Nothing, oValor)
    End Sub

    Friend Sub New(ByVal collectDatos As ColDatosFactura, ByVal oTipoDato As CTipoDato, ByVal oTipoIntroduccion As ETipoIntroduccion, ByVal oTipoIva As CTipoIva)
        Me.New(collectDatos, oTipoDato, oTipoIntroduccion, oTipoIva, Nothing, Nothing)
    End Sub

    Friend Sub New(ByVal collectDatos As ColDatosFactura, ByVal oTipoDato As CTipoDato, ByVal oTipoIntroduccion As ETipoIntroduccion, _
                    ByVal oTipoIva As CTipoIva, ByVal oRefDato As CDatoFactura)
        Me.New(collectDatos, oTipoDato, oTipoIntroduccion, oTipoIva, oRefDato, Nothing)
    End Sub

    ''' <summary>
    ''' Same id rule as the XML constructor: count minus one at construction. Nothing and NoAsignado
    ''' arguments keep the defaults, so m_refDato stays -1 without a reference dato. The value goes
    ''' through colocarVarlor rather than cambiarValor, so no event is raised, no per-mode slot is
    ''' filled and the invoice is not marked modified.
    ''' </summary>
    Friend Sub New(ByVal collectDatos As ColDatosFactura, ByVal oTipoDato As CTipoDato, ByVal oTipoIntroduccion As ETipoIntroduccion, _
                    ByVal oTipoIva As CTipoIva, ByVal oRefDato As CDatoFactura, ByVal oValor As Object)
        ColDatos = collectDatos
        If Not collectDatos Is Nothing Then
            m_IdDato = collectDatos.Count - 1
        End If
        If Not oTipoDato Is Nothing Then m_Tipo = oTipoDato
        If oTipoIntroduccion <> ETipoIntroduccion.NoAsignado Then m_TipoIntroduccion = oTipoIntroduccion
        If Not oTipoIva Is Nothing Then m_TipoIva = oTipoIva
        If Not oRefDato Is Nothing Then
            m_refDato = oRefDato.IdDato
        End If
        If Not oValor Is Nothing Then
            colocarVarlor(oValor, 0)
        End If
    End Sub

#End Region

#Region "Métodos"

#Region "Métodos Libería (Friend)"

    ''' <summary>
    ''' Updates this dato from a DATO node in place. iddato and refdato are ignored, so identity and
    ''' reference survive. A valor attribute is applied through cambiarValor as Automatico, raising
    ''' the usual events, and is parsed with whatever type is current when that attribute is reached
    ''' in document order.
    ''' </summary>
    Friend Sub Modificar(ByVal xml As XmlNode)
        If xml.Attributes.Count > 0 Then
            For Each atrib As XmlAttribute In xml.Attributes
                Select Case atrib.Name
                    Case C_ID_DATO
                    Case C_TIPO
                        If CUserFact.m_TiposDatos Is Nothing Then CUserFact.m_TiposDatos = New ColTiposDatos
                        If M_Utilidades.EsEnTipoDato(Integer.Parse(atrib.Value)) Then
                            m_Tipo = CUserFact.m_TiposDatos.Item(CType(CInt(atrib.Value), ETipoDato))
                            If Tipo Is Nothing Then 'de momento no hay de este tipo
                                m_Tipo = New CTipoDato(CType(CInt(atrib.Value), ETipoDato))
                                CUserFact.m_TiposDatos.Add(Tipo)
                            End If
                        Else
                            ' Unlike the constructor, a custom type is always rebuilt from the
                            ' TIPODATO child instead of being looked up by textoex and enxml. It
                            ' joins the shared catalogue only as a created type whose enXML is not
                            ' there yet, and the catalogue is saved only when this step or the
                            ' merge below added something.
                            If xml.HasChildNodes AndAlso xml.FirstChild.Name = "TIPODATO" Then
                                m_Tipo = New CTipoDato(xml.FirstChild)
                                Dim bGuardarTipos As Boolean = False
                                If m_Tipo.DatoCreado AndAlso CUserFact.m_TiposDatos.Item(m_Tipo.enXML) Is Nothing Then
                                    CUserFact.m_TiposDatos.Add(m_Tipo)
                                    bGuardarTipos = True
                                End If
                                If m_Tipo.DatoCreado Then
                                    Dim cols As ColTiposDatos = New ColTiposDatos()
                                    For Each colsaux As CTipoDato In cols
                                        If colsaux.DatoCreado AndAlso CUserFact.m_TiposDatos.Item(colsaux.enXML) Is Nothing Then
                                            CUserFact.m_TiposDatos.Add(colsaux)
                                            bGuardarTipos = True
                                        End If
                                    Next
                                    If bGuardarTipos Then CUserFact.m_TiposDatos.GuardarTiposDatos()
                                End If
                            End If
                        End If
                    Case C_TIPO_IVA
                        If Not atrib.Value = "-1" Then
                            If CUserFact.ColTiposIVA Is Nothing Then
                                CUserFact.ColTiposIVA = M_Utilidades.ObtenerColTiposIVA()
                            End If
                            For Each cols As ColTiposIVA In CUserFact.ColTiposIVA
                                For Each ctIva As CTipoIva In cols
                                    If ctIva.idTipoIva = atrib.Value Then
                                        m_TipoIva = ctIva
                                    End If
                                Next
                            Next
                        End If
                    Case C_REF_DATO
                    Case C_VALOR
                        cambiarValor(atrib.Value, ETipoIntroduccion.Automatico)
                End Select
            Next
            If (m_Tipo.idTipoDato = CDatoFactura.ETipoDato.Base_Imponible OrElse _
                m_Tipo.idTipoDato = CDatoFactura.ETipoDato.Impuesto) AndAlso m_TipoIva Is Nothing Then
                If CUserFact.ColTiposIVA Is Nothing Then
                    CUserFact.ColTiposIVA = M_Utilidades.ObtenerColTiposIVA()
                End If
                m_TipoIva = CUserFact.ColTiposIVA(0).Item(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Partial update: Nothing or NoAsignado arguments keep the current field. Fields are set
    ''' before the value, so a new type and introduction mode already govern how oValor is parsed
    ''' and which per-mode slot receives it.
    ''' </summary>
    Friend Sub Cambiar(ByVal oTipoDato As CTipoDato, ByVal oTipoIntroduccion As ETipoIntroduccion, ByVal oTipoIva As CTipoIva, _
              ByVal oRefDato As CDatoFactura, ByVal oValor As Object)

        If Not oTipoDato Is Nothing Then m_Tipo = oTipoDato

        If oTipoIntroduccion <> ETipoIntroduccion.NoAsignado Then m_TipoIntroduccion = oTipoIntroduccion

        If Not oTipoIva Is Nothing Then m_TipoIva = oTipoIva

        If Not oRefDato Is Nothing Then
            m_refDato = oRefDato.IdDato
        End If

        If Not oValor Is Nothing Then
            cambiarValor(oValor, m_TipoIntroduccion)
        End If

    End Sub


    ''' <summary>
    ''' Parses nuevoValor according to Tipo.tipoValor and stores it in m_Valor without raising
    ''' events. Returns True when a value was stored; numeric kinds count only when the value
    ''' differs from the current one. Sets retExcepcion to 1 for an invalid account code or 5 for an
    ''' unreadable date. Exceptions are logged and give False.
    ''' </summary>
    Friend Function colocarVarlor(ByVal nuevoValor As Object, ByRef retExcepcion As UShort) As Boolean
        Dim letras() As String
        Dim ccc As String
        Dim codigo As CProveedor.CCodigoCuentaCliente
        Dim strEntidad As String
        Dim strOficina As String
        Dim strControl As String
        Dim strCuenta As String
        Dim strControlCalculado As String
        Dim bEncontradoSeparador As Boolean
        Dim fecha As Date
        Dim bsacarvalor As Boolean
        Try
            Select Case Tipo.tipoValor
                Case CTipoDato.ETipoValor.Cadena
                    ' The CCC type is assembled from four digit groups (entity 4, office 4,
                    ' control 2, account 10), then checked against its control digits and
                    ' registered on the provider.
                    If Tipo.idTipoDato = ETipoDato.CCC Then
                        Try
                            If Not nuevoValor Is Nothing AndAlso TypeOf nuevoValor Is String AndAlso Not String.IsNullOrEmpty(CStr(nuevoValor)) Then
                                Dim nValor As Integer = 0
                                If DirectCast(nuevoValor, String).Contains("-") Then nuevoValor = DirectCast(nuevoValor, String).Replace(" ", "")

                                Dim strSinEspacios As String = DirectCast(nuevoValor, String).Replace(" ", "")
                                ' A 24-character value that begins with two letters and two digits
                                ' loses those four characters, leaving the 20 digits the rest of
                                ' the parsing expects.
                                If strSinEspacios.Length = 24 AndAlso _
                                    Char.IsLetter(strSinEspacios(0)) AndAlso _
                                    Char.IsLetter(strSinEspacios(1)) AndAlso _
                                    Char.IsNumber(strSinEspacios(2)) AndAlso _
                                    Char.IsNumber(strSinEspacios(3)) Then
                                    nuevoValor = strSinEspacios.Substring(4)
                                End If

                                ' Splits the text into runs of digits, where any run of non-digit
                                ' characters counts as a single separator, so "12 - 34" gives the
                                ' groups 12 and 34. A leading separator leaves the first group
                                ' empty.
                                For Each c As Char In nuevoValor
                                    If Char.IsNumber(c) Then
                                        If letras Is Nothing OrElse letras.Length = nValor Then ReDim Preserve letras(nValor)
                                        letras(nValor) &= c
                                        bEncontradoSeparador = False
                                    Else
                                        If bEncontradoSeparador = False Then
                                            nValor += 1
                                            bEncontradoSeparador = True
                                        End If
                                    End If
                                Next

                                ' Four groups are padded on the left with zeros to 4, 4, 2 and 10
                                ' digits, so "12 34 5 6789" becomes 0012, 0034, 05 and 0000006789.
                                If Not letras Is Nothing AndAlso letras.Length = 4 Then
                                    strEntidad = letras(0)
                                    If strEntidad.Length < 4 Then strEntidad = New String("0"c, 4 - strEntidad.Length) & strEntidad

                                    strOficina = letras(1)
                                    If strOficina.Length < 4 Then strOficina = New String("0"c, 4 - strOficina.Length) & strOficina

                                    strControl = letras(2)
                                    If strControl.Length < 2 Then strControl = New String("0"c, 2 - strControl.Length) & strControl

                                    strCuenta = letras(3)
                                    If strCuenta.Length < 10 Then strCuenta = New String("0"c, 10 - strCuenta.Length) & strCuenta

                                    ccc = strEntidad & strOficina & strControl & strCuenta
                                ElseIf Not letras Is Nothing AndAlso letras.Length = 3 Then
                                    strEntidad = letras(0)
                                    If strEntidad.Length < 4 Then strEntidad = New String("0"c, 4 - strEntidad.Length) & strEntidad

                                    strOficina = letras(1).Substring(0, 4)
                                    If strOficina.Length < 4 Then strOficina = New String("0"c, 4 - strOficina.Length) & strOficina

                                    strControl = letras(1).Substring(4)
                                    If strControl.Length < 2 Then strControl = New String("0"c, 2 - strControl.Length) & strControl

                                    strCuenta = letras(2)
                                    If strCuenta.Length < 10 Then strCuenta = New String("0"c, 10 - strCuenta.Length) & strCuenta

                                    ccc = strEntidad & strOficina & strControl & strCuenta
                                Else
                                    bsacarvalor = True
                                End If

                                ' Any other grouping falls back to the digits alone. Exactly 20
                                ' digits are cut 4/4/2/10. With fewer or more, the provider is
                                ' asked for a known account starting with the first 4 digits or
                                ' ending with the last 7, and code 1 results when neither lookup
                                ' succeeds or the string is too short for it.
                                If bsacarvalor Then
                                    ccc = M_Utilidades.EsNumero(CStr(nuevoValor), True)
                                    If Not Len(ccc) = 20 Then
                                        If ZonaRef Is Nothing Then
                                            If (ccc.Length < 4 OrElse Not ColDatos.Factura.Proveedor.ObtenCuentaEmpezandoPor(ccc.Substring(0, 4), codigo)) _
                                                AndAlso (ccc.Length < 7 OrElse Not ColDatos.Factura.Proveedor.ObtenCuentaAcabandoPor(ccc.Substring(ccc.Length - 7), codigo)) Then
                                                retExcepcion = 1
                                            End If
                                        Else
                                            If (ccc.Length < 4 OrElse Not ZonaRef.Plantilla.Proveedor.ObtenCuentaEmpezandoPor(ccc.Substring(0, 4), codigo)) _
                                               AndAlso (ccc.Length < 7 OrElse Not ZonaRef.Plantilla.Proveedor.ObtenCuentaAcabandoPor(ccc.Substring(ccc.Length - 7), codigo)) Then
                                                retExcepcion = 1
                                            End If
                                        End If
                                    Else
                                        strEntidad = Mid(ccc, 1, 4)
                                        strOficina = Mid(ccc, 5, 4)
                                        strControl = Mid(ccc, 9, 2)
                                        strCuenta = Mid(ccc, 11, 10)
                                    End If
                                End If

                                ' Control digits are recomputed from entity, office and account,
                                ' and a mismatch gives code 1. A match reuses the provider's
                                ' existing account object or adds a new one, so the provider's
                                ' list grows with each new valid code.
                                If retExcepcion = 0 Then
                                    strControlCalculado = M_Global.CalcularDigitosControl(strEntidad, strOficina, strCuenta)
                                    If Not strControl = strControlCalculado Then
                                        retExcepcion = 1
                                    Else
                                        Dim Proveedor As CProveedor
                                        If Not ZonaRef Is Nothing Then
                                            Proveedor = ZonaRef.Plantilla.Proveedor
                                        Else
                                            Proveedor = ColDatos.Factura.Proveedor
                                        End If

                                        If Not Proveedor.ContieneCuenta(ccc) Then
                                            codigo = New CProveedor.CCodigoCuentaCliente(ccc, False)
                                            Proveedor.AddCuenta(codigo)
                                        Else
                                            codigo = Proveedor.ObtenCuenta(ccc)
                                        End If
                                    End If
                                End If

                                ' Reports True only when the stored value changes: an account
                                ' object replaces a missing value, a string value or a different
                                ' object; without one, the raw digit string is stored when it
                                ' differs.
                                If Not codigo Is Nothing Then
                                    If Valor Is Nothing OrElse TypeOf Valor Is String OrElse codigo <> CType(m_Valor, CProveedor.CCodigoCuentaCliente) Then
                                        m_Valor = codigo
                                        Return True
                                    End If
                                Else
                                    If Valor Is Nothing OrElse ccc <> m_Valor Then
                                        m_Valor = ccc
                                        Return True
                                    End If
                                End If
                                Return False

                            ElseIf Not nuevoValor Is Nothing AndAlso TypeOf nuevoValor Is CProveedor.CCodigoCuentaCliente Then
                                m_Valor = nuevoValor
                            End If
                        Catch ex As Exception
                            M_Global.Log(ex)
                        End Try

                    ElseIf Tipo.idTipoDato = ETipoDato.Numero Then
                        ' Numero keeps only letters (including ñ), digits and the characters - / \
                        ' _ | . space and @, compared in lower case, so "F-12#3" becomes "F-123";
                        ' the result is stored even when empty, and the call reports a change.
                        Dim strResultado As String = ""
                        Dim strComprobaciones As String = "abcdefghijklmnñopqrstuvwxyz-/\0123456789_|. @"
                        If Not IsNothing(nuevoValor) Then
                            For Each c As Char In nuevoValor
                                If strComprobaciones.Contains(Char.ToLower(c)) Then
                                    strResultado += c
                                End If
                            Next
                        End If
                        m_Valor = strResultado
                        Return True
                    ElseIf Tipo.idTipoDato = ETipoDato.PeriodoLiquidacion Then
                        ' PeriodoLiquidacion takes the first separator found in the order of
                        ' strSeparadores, requires exactly two integer parts and stores them
                        ' comma-joined with the shorter part first, so "12-3" and "3-12" both
                        ' become "3,12". A missing separator, a third part or a non-number leaves
                        ' the value unchanged and returns False.
                        Dim strPeriodo As String = DirectCast(nuevoValor, String).Trim
                        Dim strSeparadores As String = "-\/?*_:!""#|~&%()=, " & vbTab
                        ' "A" means no separator was found; it is not in the list, so it remains
                        ' only when nothing matched.
                        Dim cSeparador As Char = "A"c
                        For Each cs As Char In strSeparadores
                            If strPeriodo.Contains(cs) Then
                                cSeparador = cs
                                Exit For
                            End If
                        Next
                        If cSeparador = "A" Then Return False
                        Dim partes() As String = strPeriodo.Split(cSeparador)
                        If Not partes.Length = 2 Then Return False
                        For Each s As String In partes
                            Dim n As Integer
                            If Not Integer.TryParse(s, n) Then Return False
                        Next
                        If partes(0).Length > partes(1).Length Then
                            m_Valor = partes(1) & "," & partes(0)
                        Else
                            m_Valor = partes(0) & "," & partes(1)
                        End If
                        Return True
                    Else
                        ' Other text types are stored trimmed; a Nothing input throws and is
                        ' logged, giving False.
                        m_Valor = nuevoValor.ToString.Trim
                        Return True
                    End If

                Case CTipoDato.ETipoValor.Fecha
                    ' Dates arrive here only from the constructor and ponerValor, because
                    ' cambiarValor handles them itself. For the Fecha datum entered other than
                    ' manually, a year more than 50 years before the current one is replaced by
                    ' the current year, keeping month and day.
                    If Date.TryParse(M_Utilidades.EsFecha(CStr(nuevoValor)), fecha) Then
                        If Tipo.idTipoDato = ETipoDato.Fecha AndAlso Not TipoIntroduccion = ETipoIntroduccion.Manual Then
                            If fecha.Year < Now.Year - 50 Then
                                fecha = New Date(Now.Year, fecha.Month, fecha.Day)
                            End If
                            m_Valor = fecha
                        Else
                            m_Valor = fecha
                        End If
                        Return True
                    Else
                        retExcepcion = 5
                        Return False
                    End If


                ' Numeric kinds clean the text with the matching M_Utilidades helper and parse it,
                ' as a Double for Numero and Porcentaje. They return True only when the parsed
                ' value differs from the current one, so entering the same amount again raises no
                ' event in cambiarValor.
                Case CTipoDato.ETipoValor.Numero, CTipoDato.ETipoValor.Porcentaje
                    Dim strNumero As String = M_Utilidades.EsNumero(CStr(nuevoValor))
                    Dim nValor As Object
                    If Double.TryParse(strNumero, nValor) Then
                        If m_Valor Is Nothing OrElse nValor <> m_Valor Then
                            m_Valor = nValor
                            Return True
                        End If
                    End If


                ' NumeroEntero follows the same rule but keeps signed whole numbers and stores a
                ' Long.
                Case CTipoDato.ETipoValor.NumeroEntero
                    Dim strNumero As String = M_Utilidades.EsNumeroEnteroConSigno(CStr(nuevoValor))
                    Dim nValor As Object
                    If Long.TryParse(strNumero, nValor) Then
                        If m_Valor Is Nothing OrElse nValor <> m_Valor Then
                            m_Valor = nValor
                            Return True
                        End If
                    End If
                ' Moneda cleans with EsMoneda and otherwise follows the Numero rule.
                Case CTipoDato.ETipoValor.Moneda
                    Dim strNumero As String = M_Utilidades.EsMoneda(CStr(nuevoValor))
                    Dim nValor As Object
                    If Double.TryParse(strNumero, nValor) Then
                        If m_Valor Is Nothing OrElse nValor <> m_Valor Then
                            m_Valor = nValor
                            Return True
                        End If
                    End If
            End Select
        Catch ex As Exception
            M_Global.Log(ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Sets the introduction mode and stores the value through colocarVarlor alone: no event, no
    ''' per-mode slot and no modified flag on the invoice, unlike cambiarValor.
    ''' </summary>
    Friend Function ponerValor(ByVal oValor As Object, ByVal oTipoIntroduccion As ETipoIntroduccion) As Integer
        Dim retExcepcion As Integer
        TipoIntroduccion = oTipoIntroduccion
        colocarVarlor(oValor, 0)
        Return retExcepcion
    End Function

    ''' <summary>
    ''' Public entry for COM callers. Values set here count as Manual, which keeps them from the
    ''' AutoCorregir and bCambiarSiOCRo paths of Calcular; for checked types it also switches on
    ''' bCambiarSiOCRo while dependents recalculate.
    ''' </summary>
    Public Function cambiarValor(ByVal nuevoValor As Object) As Integer
        Try
            Return cambiarValor(nuevoValor, ETipoIntroduccion.Manual)
        Catch ex As Exception
            M_Global.Log(ex)
        End Try
    End Function

    ''' <summary>Cambiar el valor del datoFactura </summary>
    ''' <param name="nuevoValor">nuevoValor a poner en el dato.</param>
    ''' <param name="oTipoIntroduccion">Indica la forma en la que se ha introducido el valor.</param>
    Friend Function cambiarValor(ByVal nuevoValor As Object, ByVal oTipoIntroduccion As ETipoIntroduccion) As Integer
        Dim fechaini As Date
        Dim bbien As Boolean
        Dim fech As DateTime
        Dim sFecha As String
        Dim sDia As String
        Dim retExcepcion As Integer = 0

        Try
            m_TipoIntroduccion = oTipoIntroduccion
            ' Dates are handled here rather than in colocarVarlor. The working year and month come
            ' from the configuration, where -1 means the current ones.
            If Tipo.tipoValor = CTipoDato.ETipoValor.Fecha Then
                Dim año As Integer
                Dim mes As Integer
                If CUserFact.m_Configuracion.AnyoCurso = -1 Then
                    año = Now.Year
                Else
                    año = CUserFact.m_Configuracion.AnyoCurso
                End If
                If CUserFact.m_Configuracion.MesCurso = -1 Then
                    mes = Now.Month
                Else
                    mes = CUserFact.m_Configuracion.MesCurso
                End If
                ' A text that parses as a date is stored as received, not as the parsed Date.
                If Not String.IsNullOrEmpty(nuevoValor) AndAlso Date.TryParse(M_Utilidades.EsFecha(CStr(nuevoValor)), fech) Then

                    m_Valor = nuevoValor
                    bbien = True
                Else
                    ' Fallback for the Fecha datum with a configured year and month. Each
                    ' character passes through remplazarLetrasXNumeros, and up to two leading
                    ' digits form the day of that month and year, so "15abc" gives day 15. A
                    ' missing day, or one beyond the month's length such as 31 in a 30-day month,
                    ' becomes day 1.
                    If Not String.IsNullOrEmpty(nuevoValor) AndAlso Tipo.idTipoDato = ETipoDato.Fecha AndAlso CUserFact.m_Configuracion.AnyoCurso <> 0 AndAlso CUserFact.m_Configuracion.MesCurso <> 0 Then

                        sFecha = CStr(nuevoValor)
                        sDia = ""
                        sFecha = sFecha.Trim()
                        Dim item As Integer = 0
                        Dim c As Char = M_Utilidades.remplazarLetrasXNumeros(sFecha.Chars(item))
                        item = 1
                        'Dia
                        Do While sDia.Length <> 2 AndAlso Char.IsNumber(c)
                            sDia &= c
                            If item >= sFecha.Length Then Exit Do
                            c = M_Utilidades.remplazarLetrasXNumeros(sFecha.Chars(item))
                            item += 1
                        Loop

                        If String.IsNullOrEmpty(sDia) OrElse Not UShort.TryParse(sDia, New UShort) OrElse _
                            UShort.Parse(sDia) > DateTime.DaysInMonth(año, mes) Then
                            sDia = "1"
                        End If
                        fechaini = New DateTime(año, mes, CInt(sDia))
                        m_Valor = fechaini
                        bbien = True
                    Else
                        ' Anything else is an unread date: code 5, and the value stays as it was.
                        retExcepcion = 5
                        bbien = False
                    End If
                End If

            End If
            ' Non-date values go through colocarVarlor; a False from it, including an unchanged
            ' number, skips the events below.
            If Not Tipo.tipoValor = CTipoDato.ETipoValor.Fecha Then bbien = colocarVarlor(nuevoValor, retExcepcion)
            If bbien Then
                ' TipoIntroduccion was set to oTipoIntroduccion at the top, so the slot matches
                ' this call's mode.
                Select Case TipoIntroduccion
                    Case ETipoIntroduccion.Calculo
                        m_Valor_Calculado = m_Valor
                    Case ETipoIntroduccion.Manual
                        m_Valor_Manual = m_Valor
                    Case ETipoIntroduccion.OCR
                        m_Valor_OCR = m_Valor
                    Case ETipoIntroduccion.Automatico
                        m_Valor_Automatico = m_Valor
                End Select

                ' A collection not attached to an invoice throws here; the error is ignored so the
                ' change still goes ahead.
                Try
                    If Not ColDatos.Factura Is Nothing Then
                        ColDatos.Factura.bModificada = True
                    End If
                Catch
                    ' LA COLECCION DE DATOS NO ESTA EN NINGUNA FACTURA
                End Try
                ' bNoCambiar blocks Calcular on this dato during its own broadcast. For a manual
                ' change of a type that takes part in the sum check, or of type 15, the
                ' collection's bCambiarSiOCRo stays on for the duration, so dependents not entered
                ' manually or through ERP apply their recalculated values instead of only
                ' proposing them. The Finally switches both off again even if a handler throws.
                bNoCambiar = True
                If (Tipo.tipoComprobacion <> CTipoDato.ETipoComprobacion.NoInterfiere OrElse Tipo.idTipoDato = 15) AndAlso _
                    oTipoIntroduccion = ETipoIntroduccion.Manual Then
                    bForzandoCambios = True
                    ColDatos.bCambiarSiOCRo = True
                End If
                Try
                    RaiseEvent HaCambiadoValor(Me)
                Finally
                    bNoCambiar = False
                    If bForzandoCambios Then
                        ColDatos.bCambiarSiOCRo = False
                        bForzandoCambios = False
                    End If
                End Try
            End If
            ' When the zone points at a datum whose type text is "Fecha", its control turns white
            ' on crimson for code 5 and back to black on transparent otherwise.
            If Not ZonaRef Is Nothing AndAlso ZonaRef.Dato.Tipo.Texto = "Fecha" Then
                If retExcepcion = 5 Then
                    ZonaRef.CntrlZona.ForeColor = Color.White
                    ZonaRef.CntrlZona.BackColor = Color.Crimson
                Else
                    ZonaRef.CntrlZona.ForeColor = Color.Black
                    ZonaRef.CntrlZona.BackColor = Color.Transparent
                End If
            End If
        Catch ex As Exception
            ' Any exception gives 500, with its message kept for CasoExcepcion(500) and
            ' UltimaExcepcion.
            M_Global.Log(ex)
            m_UltimaExcepcion = ex.Message
            Return 500
        End Try
        ' On the normal path the matching message is stored, so UltimaExcepcion reports the
        ' outcome of the last change.
        m_UltimaExcepcion = Excepciones(retExcepcion)
        Return retExcepcion
    End Function

    Friend Function AsignarDatoRef(ByVal dato As CDatoFactura) As Boolean
        Return AsignarDatoRef(dato, False)
    End Function

    ''' <summary>
    ''' Links a reference only when the given dato's type id equals this type's TipoDatoRef, or when
    ''' forced. Both the id and the WithEvents field are set, so this dato recalculates whenever the
    ''' reference changes.
    ''' </summary>
    Friend Function AsignarDatoRef(ByVal dato As CDatoFactura, ByVal bForzar As Boolean) As Boolean
        If dato.Tipo.idTipoDato = Me.Tipo.TipoDatoRef OrElse bForzar Then
            m_refDato = dato.IdDato
            Me.DatoReferencia = dato
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Applies only when Tipo.Porcentaje is not a plain number but has the form "id&lt;n&gt;": a
    ''' Porcentaje of "id13" accepts a dato whose type id is 13. A numeric Porcentaje is a fixed
    ''' rate and needs no percentage dato.
    ''' </summary>
    Friend Function AsignarDatoPorcentaje(ByVal dato As CDatoFactura) As Boolean
        Dim numero As Double

        If Double.TryParse(Tipo.Porcentaje, numero) = False Then
            If dato.Tipo.idTipoDato = CDbl(Tipo.Porcentaje.Replace("id", "")) Then
                Me.DatoPorcentaje = dato
                Return True
            End If
        End If
        Return False
    End Function
#End Region

#Region "Calculos "
    ''' <summary>
    ''' Necesita que el dato de referencia este completo
    ''' </summary>
    Friend Function Calcular() As Integer
        Return Calcular(Nothing)
    End Function
    ''' <summary>
    ''' No necesita que el dato de referencia este completo, se le pasa el valor del total.
    ''' </summary>
    Friend Function Calcular(ByVal Total As Object) As Integer
        Return Calcular(Total, Nothing)
    End Function

    ''' <summary>
    ''' No necesita que el dato de referencia este completo, se le pasa el valor del total.
    ''' </summary>
    Friend Function Calcular(ByVal Total As Object, ByVal Sumatorio As Object) As Integer
        ' Recomputes this dato from related data and returns a code: 0 when nothing was done or
        ' the change was applied normally, 2 when applied through AutoCorregir, 4 when the result
        ' was only kept in m_Valor_Calculado, and 500 on an exception. The collection's
        ' autocorrection switch and the two re-entry flags make it return 0 without doing any
        ' work.
        If Not ColDatos Is Nothing AndAlso Not ColDatos.bActivaAutoCorreccion Then Return 0
        Dim bCambiar As Byte
        Dim ValorCalculado As Double

        If bNoCambiar Then Return 0
        If bCambiandoDatoPorcentaje Then Return 0

        Dim nRetExcepcion As Integer
        nRetExcepcion = 0

        Try
            ' Data with an IVA type are either bases (type 35) or tax amounts (any other id). Both
            ' derive one candidate from the gross Total, minus Sumatorio when it is given, and
            ' another from the reference dato.
            If Not TipoIva Is Nothing Then
                Dim dif As Double
                dif = 0
                If Tipo.idTipoDato = 35 Then
                    ' Si es un dato calculado debe calcularse con un error mayor (para hacer bien las cuentas)
                    If Not TipoIntroduccion = ETipoIntroduccion.Calculo Then
                        ' A value that was not itself calculated gets a tolerance of 1 divided by
                        ' the rate, about 0.048 at 21; a calculated value has zero tolerance, so
                        ' any drift is corrected.
                        dif = 1
                    End If
                    If DatoReferencia Is Nothing OrElse Not DatoReferencia.IdDato = m_refDato Then
                        DatoReferencia = ColDatos.Item(m_refDato)
                    End If
                    If Not Total Is Nothing AndAlso Total <> 0D Then
                        If Not Sumatorio Is Nothing Then
                            Total = Total - Sumatorio
                        End If
                        ' Base from the gross amount: Total 121 at rate 21 gives 100*121/121 =
                        ' 100. A candidate beyond the tolerance marks a change (bCambiar 1),
                        ' unless Total and the current value differ by more than 100000, which
                        ' marks it as doubtful (2). A missing or zero Total is doubtful too.
                        ValorCalculado = 100 * Total / (TipoIva.Valor(ColDatos.FechaFactura) + 100)
                        If Math.Abs(ValorCalculado - Valor) > (dif) / TipoIva.Valor(ColDatos.FechaFactura) Then
                            If Math.Abs(Total - Valor) > 100000D Then
                                bCambiar = 2
                            Else
                                bCambiar = 1
                            End If
                        End If
                    Else
                        bCambiar = 2
                    End If
                    ' Cross-check with the reference dato when it holds a Double: the base implied
                    ' by a tax amount is 100*tax/rate, so 21 at 21 gives 100. Agreement within the
                    ' tolerance cancels the change, and a doubtful case takes this candidate
                    ' instead unless it also exceeds 100000.
                    If bCambiar > 0 AndAlso Not DatoReferencia Is Nothing AndAlso Not DatoReferencia.Valor Is Nothing AndAlso TypeOf DatoReferencia.Valor Is Double Then
                        Dim ValorCalculadoRef As Double = 100 * CDbl(DatoReferencia.Valor) / (TipoIva.Valor(ColDatos.FechaFactura))
                        If Math.Abs(ValorCalculadoRef - Valor) <= (dif / TipoIva.Valor(ColDatos.FechaFactura)) Then
                            bCambiar = 0
                        Else
                            If bCambiar = 2 Then
                                If Math.Abs(ValorCalculadoRef) > 100000 Then
                                    bCambiar = 2
                                Else
                                    ValorCalculado = ValorCalculadoRef
                                    bCambiar = 1
                                End If
                            End If
                        End If
                    End If
                    ' si esta capturado
                    If bCambiar = 1 Then
                        ' Cascade used by every branch. Forced changes on the collection, and
                        ' values that were themselves calculated, are overwritten with code 0.
                        ' Otherwise AutoCorregir = 1 overwrites values not entered manually or
                        ' through ERP (code 2), and then bCambiarSiOCRo does the same (code 0).
                        ' Failing all of these, the candidate is only kept in m_Valor_Calculado,
                        ' and code 4 reports the disagreement.
                        If ColDatos.bForzarCambios Then
                            cambiarValor(ValorCalculado, ETipoIntroduccion.Calculo)
                            nRetExcepcion = 0 ' sale con exito
                            Exit Try
                        End If

                        If TipoIntroduccion = ETipoIntroduccion.Calculo Then
                            cambiarValor(ValorCalculado, ETipoIntroduccion.Calculo)
                            nRetExcepcion = 0 ' sale con exito
                            Exit Try
                        End If
                        If CUserFact.m_Configuracion.AutoCorregir = 1 AndAlso Not TipoIntroduccion = ETipoIntroduccion.ATravesERP AndAlso Not TipoIntroduccion = ETipoIntroduccion.Manual Then
                            cambiarValor(ValorCalculado, ETipoIntroduccion.Calculo)
                            nRetExcepcion = 2 ' sale con exito
                            Exit Try
                        End If
                        If ColDatos.bCambiarSiOCRo AndAlso Not TipoIntroduccion = ETipoIntroduccion.ATravesERP AndAlso Not TipoIntroduccion = ETipoIntroduccion.Manual Then
                            cambiarValor(ValorCalculado, ETipoIntroduccion.Calculo)
                            nRetExcepcion = 0 ' sale con exito
                            Exit Try
                        End If

                        m_Valor_Calculado = ValorCalculado
                        nRetExcepcion = 4
                        Exit Try
                    End If
                Else
                    ' Si es un dato calculado debe calcularse con un error mayor (para hacer bien las cuentas)
                    If Not TipoIntroduccion = ETipoIntroduccion.Calculo Then
                        ' Tax amounts use a flat tolerance of 0.01 unless they were calculated.
                        dif = 0.01
                    End If
                    If DatoReferencia Is Nothing OrElse Not DatoReferencia.IdDato = m_refDato Then
                        DatoReferencia = ColDatos.Item(m_refDato)
                    End If
                    If Not Total Is Nothing AndAlso Total <> 0D Then
                        If Not Sumatorio Is Nothing Then
                            Total = Total - Sumatorio
                        End If
                        ' Tax from the gross amount: Total 121 at rate 21 gives 21*121/121 = 21.
                        ' The cross-check below computes rate*base/100, so a base of 100 also
                        ' gives 21.
                        ValorCalculado = TipoIva.Valor(ColDatos.FechaFactura) * Total / (TipoIva.Valor(ColDatos.FechaFactura) + 100)
                        If Math.Abs(ValorCalculado - Valor) > (dif) Then
                            If Math.Abs(Total - Valor) > 100000D Then
                                bCambiar = 2
                            Else
                                bCambiar = 1
                            End If
                        End If
                    Else
                        bCambiar = 2
                    End If
                    If bCambiar > 0 AndAlso Not DatoReferencia Is Nothing AndAlso Not DatoReferencia.Valor Is Nothing AndAlso TypeOf DatoReferencia.Valor Is Double Then
                        Dim ValorCalculadoRef As Double = 0
                        ValorCalculadoRef = TipoIva.Valor(ColDatos.FechaFactura) * CDbl(DatoReferencia.Valor) / 100
                        If Math.Abs(ValorCalculadoRef - Valor) <= (dif) Then
                            bCambiar = 0
                        Else
                            If bCambiar = 2 Then
                                If Math.Abs(ValorCalculadoRef) > 100000 Then
                                    bCambiar = 2
                                Else
                                    ValorCalculado = ValorCalculadoRef
                                    bCambiar = 1
                                End If
                            End If
                        End If
                    End If
                    ' si esta capturado
                    If bCambiar = 1 Then
                        If ColDatos.bForzarCambios Then
                            cambiarValor(ValorCalculado, ETipoIntroduccion.Calculo)
                            nRetExcepcion = 0 ' sale con exito
                            Exit Try
                        End If

                        If TipoIntroduccion = ETipoIntroduccion.Calculo Then
                            cambiarValor(ValorCalculado, ETipoIntroduccion.Calculo)
                            nRetExcepcion = 0 ' sale con exito
                            Exit Try
                        End If
                        If CUserFact.m_Configuracion.AutoCorregir = 1 AndAlso Not TipoIntroduccion = ETipoIntroduccion.ATravesERP AndAlso Not TipoIntroduccion = ETipoIntroduccion.Manual Then
                            cambiarValor(ValorCalculado, ETipoIntroduccion.Calculo)
                            nRetExcepcion = 2 ' sale con exito
                            Exit Try
                        End If
                        If ColDatos.bCambiarSiOCRo AndAlso Not TipoIntroduccion = ETipoIntroduccion.ATravesERP AndAlso Not TipoIntroduccion = ETipoIntroduccion.Manual Then
                            cambiarValor(ValorCalculado, ETipoIntroduccion.Calculo)
                            nRetExcepcion = 0 ' sale fuera de la auto correcion 
                            Exit Try
                        End If
                        m_Valor_Calculado = ValorCalculado
                        nRetExcepcion = 4
                        Exit Try
                    End If
                    ' A tax with nothing to change returns 0 here without refreshing
                    ' m_UltimaExcepcion, whereas the base branch falls through to the common exit.
                    Return 0
                End If
                'LAS DEMÁS 

            Else
                ' Percentage-based amounts; a Porcentaje of "-1" means none. The base is the
                ' reference dato's value, or the Total argument when there is no reference at all.
                If Not Tipo.Porcentaje = "-1" Then
                    If DatoReferencia Is Nothing Then
                        If Not refDato = -1 Then
                            DatoReferencia = ColDatos.Item(m_refDato)
                        Else
                            ValorCalculado = Total ' porcentaje calculado hacia atras.
                        End If
                    End If
                    If Not DatoReferencia Is Nothing Then
                        If Not DatoReferencia.IdDato = m_refDato Then
                            DatoReferencia = ColDatos.Item(m_refDato)
                        End If
                        ValorCalculado = DatoReferencia.Valor
                    End If

                    ' A Porcentaje of the form "id<n>" takes the rate from another dato whose type
                    ' id is n, found in the catalogue and then in the collection.
                    If Tipo.Porcentaje.Contains("id") Then
                        Dim idDatoPorcentaje As Integer
                        If Integer.TryParse(Tipo.Porcentaje.Replace("id", ""), idDatoPorcentaje) Then
                            If DatoPorcentaje Is Nothing OrElse Not DatoPorcentaje.m_refDato = IdDato Then
                                DatoPorcentaje = ColDatos.Item(CUserFact.m_TiposDatos.Item(idDatoPorcentaje))
                            End If
                            If Not DatoPorcentaje Is Nothing Then
                                ' If that rate was read or typed (OCR, Manual or ATravesERP), the
                                ' amount is recomputed: rate 15 on 1000 gives 150. A difference
                                ' over 0.02 goes through the cascade, and a difference above 0 but
                                ' below 0.01 is added to the value as its absolute size.
                                If Not DatoPorcentaje.Valor Is Nothing AndAlso DatoPorcentaje.TipoIntroduccion <> ETipoIntroduccion.Automatico AndAlso _
                                DatoPorcentaje.TipoIntroduccion <> ETipoIntroduccion.Calculo AndAlso DatoPorcentaje.TipoIntroduccion <> ETipoIntroduccion.NoAsignado Then
                                    Dim ValorCalculadoRef As Double = DatoPorcentaje.Valor * ValorCalculado / 100
                                    If Math.Abs(ValorCalculadoRef - Valor) > 0.02 Then
                                        If ColDatos.bForzarCambios Then
                                            cambiarValor(ValorCalculadoRef, ETipoIntroduccion.Calculo)
                                            nRetExcepcion = 0 ' sale con exito
                                            Exit Try
                                        End If
                                        If TipoIntroduccion = ETipoIntroduccion.Calculo Then
                                            cambiarValor(ValorCalculadoRef, ETipoIntroduccion.Calculo)
                                            nRetExcepcion = 0 ' sale con exito
                                            Exit Try
                                        End If
                                        If CUserFact.m_Configuracion.AutoCorregir = 1 AndAlso Not TipoIntroduccion = ETipoIntroduccion.ATravesERP AndAlso Not TipoIntroduccion = ETipoIntroduccion.Manual Then
                                            cambiarValor(ValorCalculadoRef, ETipoIntroduccion.Calculo)
                                            nRetExcepcion = 2 ' sale con exito
                                            Exit Try
                                        End If
                                        If ColDatos.bCambiarSiOCRo AndAlso Not TipoIntroduccion = ETipoIntroduccion.ATravesERP AndAlso Not TipoIntroduccion = ETipoIntroduccion.Manual Then
                                            cambiarValor(ValorCalculadoRef, ETipoIntroduccion.Calculo)
                                            nRetExcepcion = 0 ' sale con exito
                                            Exit Try
                                        End If

                                        m_Valor_Calculado = ValorCalculadoRef
                                        nRetExcepcion = 4
                                        Exit Try
                                    ElseIf Math.Abs(ValorCalculadoRef - Valor) > 0 AndAlso Math.Abs(ValorCalculadoRef - Valor) < 0.01 Then
                                        m_Valor += Math.Abs(ValorCalculadoRef - Valor)
                                    End If
                                Else
                                    ' If the rate is missing, or is itself automatic, calculated
                                    ' or unassigned, it is derived backwards from this amount
                                    ' instead: 150 over 1000 gives 15. bCambiandoDatoPorcentaje
                                    ' makes the resulting event, which reaches this dato's
                                    ' handler, return from Calcular at once.
                                    Try
                                        bCambiandoDatoPorcentaje = True
                                        Dim ValorCalculadoPorcentaje As Double = Valor * 100 / ValorCalculado
                                        DatoPorcentaje.cambiarValor(ValorCalculadoPorcentaje, ETipoIntroduccion.Calculo)
                                    Catch ex As Exception
                                        M_Global.Log(ex)
                                    Finally
                                        bCambiandoDatoPorcentaje = False
                                    End Try
                                End If
                            End If
                        End If
                    Else
                        Dim dPorcentaje As Double
                        ' Fixed percentage: amount = value * percentage / 100, so 1000 at 15 gives
                        ' 150. The value is the reference dato's, or the Total argument without one.
                        If Double.TryParse(Tipo.Porcentaje, dPorcentaje) Then
                            Dim ValorCalculadoRef As Double = ValorCalculado * dPorcentaje * 0.01
                            ' Same 0.02 tolerance, cascade and sub-cent adjustment as in the
                            ' percentage-dato case above.
                            If Math.Abs(ValorCalculadoRef - Valor) > 0.02 Then
                                If ColDatos.bForzarCambios Then
                                    cambiarValor(ValorCalculadoRef, ETipoIntroduccion.Calculo)
                                    nRetExcepcion = 0 ' sale con exito
                                    Exit Try
                                End If
                                If TipoIntroduccion = ETipoIntroduccion.Calculo Then
                                    cambiarValor(ValorCalculadoRef, ETipoIntroduccion.Calculo)
                                    nRetExcepcion = 0 ' sale con exito
                                    Exit Try
                                End If
                                If CUserFact.m_Configuracion.AutoCorregir = 1 AndAlso Not TipoIntroduccion = ETipoIntroduccion.ATravesERP AndAlso Not TipoIntroduccion = ETipoIntroduccion.Manual Then
                                    cambiarValor(ValorCalculadoRef, ETipoIntroduccion.Calculo)
                                    nRetExcepcion = 2 ' sale con exito
                                    Exit Try
                                End If
                                If ColDatos.bCambiarSiOCRo AndAlso Not TipoIntroduccion = ETipoIntroduccion.ATravesERP AndAlso Not TipoIntroduccion = ETipoIntroduccion.Manual Then
                                    cambiarValor(ValorCalculadoRef, ETipoIntroduccion.Calculo)
                                    nRetExcepcion = 0 ' sale con exito
                                    Exit Try
                                End If

                                m_Valor_Calculado = ValorCalculadoRef
                                nRetExcepcion = 4
                                Exit Try

                            ElseIf Math.Abs(ValorCalculadoRef - Valor) > 0 AndAlso Math.Abs(ValorCalculadoRef - Valor) < 0.01 Then
                                m_Valor += Math.Abs(ValorCalculadoRef - Valor)
                            End If
                        End If
                    End If
                ElseIf Tipo.tipoValor = CTipoDato.ETipoValor.Porcentaje Then
                    ' Percentage values are derived two levels up: the reference dato is the part
                    ' and its own reference is the whole, so a tax of 21 on a base of 100 gives
                    ' 21*100/100 = 21. Missing links or values return 0 without any check.
                    If DatoReferencia Is Nothing Then
                        If Not refDato = -1 Then
                            DatoReferencia = ColDatos.Item(m_refDato)
                        End If
                    End If

                    If DatoReferencia Is Nothing Then
                        Return 0 ' no hay dato de referencia - No la puede calcular
                    End If
                    If Not DatoReferencia.IdDato = m_refDato Then
                        DatoReferencia = ColDatos.Item(m_refDato)
                    End If
                    If DatoReferencia.Valor Is Nothing Then
                        Return 0 ' el dato de referencia no tiene valor
                    Else
                        Dim dBaseInterior As Double
                        Dim dBaseSuperior As Double
                        dBaseInterior = DatoReferencia.Valor
                        If DatoReferencia.DatoReferencia Is Nothing Then
                            If Not DatoReferencia.refDato = -1 Then
                                DatoReferencia.DatoReferencia = ColDatos.Item(DatoReferencia.m_refDato)
                            End If
                        End If
                        If DatoReferencia.DatoReferencia Is Nothing Then
                            Return 0 ' No hay dato de referencia - No La puede calcular
                        End If
                        If DatoReferencia.DatoReferencia.Valor Is Nothing Then
                            Return 0 ' no hay dato superior 
                        Else
                            dBaseSuperior = DatoReferencia.DatoReferencia.Valor
                            Dim dIva As Double
                            dIva = dBaseInterior * 100 / dBaseSuperior
                            If Math.Abs(dIva - Valor) > 0.02 Then
                                If ColDatos.bForzarCambios Then
                                    cambiarValor(dIva, ETipoIntroduccion.Calculo)
                                    nRetExcepcion = 0 ' sale con exito
                                    Exit Try
                                End If
                                If TipoIntroduccion = ETipoIntroduccion.Calculo Then
                                    cambiarValor(dIva, ETipoIntroduccion.Calculo)
                                    nRetExcepcion = 0 ' sale con exito
                                    Exit Try
                                End If
                                If CUserFact.m_Configuracion.AutoCorregir = 1 AndAlso Not TipoIntroduccion = ETipoIntroduccion.ATravesERP AndAlso Not TipoIntroduccion = ETipoIntroduccion.Manual Then
                                    cambiarValor(dIva, ETipoIntroduccion.Calculo)
                                    nRetExcepcion = 2 ' sale con exito
                                    Exit Try
                                End If
                                If ColDatos.bCambiarSiOCRo AndAlso Not TipoIntroduccion = ETipoIntroduccion.ATravesERP AndAlso Not TipoIntroduccion = ETipoIntroduccion.Manual Then
                                    cambiarValor(dIva, ETipoIntroduccion.Calculo)
                                    nRetExcepcion = 0 ' sale con exito
                                    Exit Try
                                End If

                                m_Valor_Calculado = dIva
                                nRetExcepcion = 4
                                Exit Try
                            End If
                        End If

                    End If
                ElseIf Tipo.idTipoDato = 15 Then
                    ' The Total (type 15) is rebuilt from every dato in the collection: values of
                    ' Suma types are added and values of Resta types subtracted, and values that
                    ' do not parse are skipped. So 100 and 21 as Suma with 15 as Resta give 106,
                    ' which is applied as calculated without further checks.
                    Dim suma As Double
                    ' COMPROBAR SUMAS Y RESTAS
                    For Each dato As CDatoFactura In ColDatos
                        If Not dato.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.NoInterfiere Then
                            If dato.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Suma Then
                                Dim valorsuma As Double
                                If Double.TryParse(dato.Valor, valorsuma) Then
                                    suma += valorsuma
                                End If
                            End If
                            If dato.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Resta Then
                                Dim valorresta As Double
                                If Double.TryParse(dato.Valor, valorresta) Then
                                    suma -= valorresta
                                End If
                            End If
                        End If
                    Next
                    ' bRealizandoOCR is raised around the update, so the handlers of data that
                    ' depend on the Total skip their recalculation while it is applied.
                    M_Global.bRealizandoOCR = True
                    Try
                        cambiarValor(suma, ETipoIntroduccion.Calculo)
                    Finally
                        M_Global.bRealizandoOCR = False
                    End Try

                ElseIf Tipo.tipoValor = CTipoDato.ETipoValor.Moneda Then
                    ' Other amounts that take part in the sum check solve for themselves from the
                    ' arguments: a Suma dato is Total minus Sumatorio and a Resta dato is
                    ' Sumatorio minus Total. For example, Total 121 with Sumatorio 100 gives 21
                    ' for a Suma dato.
                    If Not Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.NoInterfiere Then
                        Dim ValorCalculadoComprobacion As Double
                        If Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Suma Then
                            ValorCalculadoComprobacion = Total - Sumatorio
                        Else
                            ValorCalculadoComprobacion = Sumatorio - Total
                        End If

                        ' With no value yet, the result is applied directly. For Base_Exenta
                        ' entered manually or unassigned, a result that exactly cancels Sumatorio
                        ' is stored as 0; for example, Total 0 with Sumatorio 121 would give -121.
                        If Valor Is Nothing Then
                            ' Caso de un dato marcado como suma/de resta pero calculable.. Metemos el valor 0 cuando el sumatorio no se haya hecho
                            If Tipo.idTipoDato = ETipoDato.Base_Exenta And _
                             (TipoIntroduccion = ETipoIntroduccion.Manual Or TipoIntroduccion = ETipoIntroduccion.NoAsignado) Then
                                If Sumatorio + ValorCalculadoComprobacion = 0 Then ValorCalculadoComprobacion = 0
                                cambiarValor(ValorCalculadoComprobacion, ETipoIntroduccion.Calculo)
                            Else
                                cambiarValor(ValorCalculadoComprobacion, ETipoIntroduccion.Calculo)
                            End If
                        Else
                            ' An existing value that differs by more than 0.01 follows the
                            ' cascade, here without the bForzarCambios step.
                            If Math.Abs(Valor - ValorCalculadoComprobacion) > 0.01 Then
                                If TipoIntroduccion = ETipoIntroduccion.Calculo Then
                                    cambiarValor(ValorCalculadoComprobacion, ETipoIntroduccion.Calculo)
                                    nRetExcepcion = 0 ' sale con exito
                                    Exit Try
                                End If
                                If CUserFact.m_Configuracion.AutoCorregir = 1 AndAlso Not TipoIntroduccion = ETipoIntroduccion.ATravesERP AndAlso Not TipoIntroduccion = ETipoIntroduccion.Manual Then
                                    cambiarValor(ValorCalculadoComprobacion, ETipoIntroduccion.Calculo)
                                    nRetExcepcion = 2 ' sale con exito
                                    Exit Try
                                End If

                                If ColDatos.bCambiarSiOCRo AndAlso Not TipoIntroduccion = ETipoIntroduccion.ATravesERP AndAlso Not TipoIntroduccion = ETipoIntroduccion.Manual Then
                                    cambiarValor(ValorCalculadoComprobacion, ETipoIntroduccion.Calculo)
                                    nRetExcepcion = 0 ' sale con exito
                                    Exit Try
                                End If

                                m_Valor_Calculado = ValorCalculadoComprobacion
                                nRetExcepcion = 4
                                Exit Try
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception returns 500 and leaves its message as the last exception.
            m_UltimaExcepcion = ex.Message
            M_Global.Log(ex)
            Return 500
        End Try
        m_UltimaExcepcion = Excepciones(nRetExcepcion)
        Return nRetExcepcion
    End Function
#End Region

    ''' <summary>
    ''' Once a zone is set, account lookups and date coloring follow it as described at m_ZonaRef.
    ''' </summary>
    Friend Sub AsignarZonaRef(ByVal zona As CZona)
        m_ZonaRef = zona
    End Sub

#End Region

    ''' <summary>
    ''' Serializes to a DATO element with iddato, tipo, tipoiva (-1 when none), refdato and formato;
    ''' the value is not written. Custom types, those that EsEnTipoDato rejects, also embed their
    ''' TIPODATO child, which the XML constructor and Modificar read back.
    ''' </summary>
    Friend Function crearNodo(ByVal xmldocu As XmlDocument) As XmlNode
        Dim nodo As XmlNode
        nodo = xmldocu.CreateElement("DATO")
        nodo.Attributes.Append(xmldocu.CreateAttribute(C_ID_DATO))
        nodo.Attributes(C_ID_DATO).Value = IdDato

        nodo.Attributes.Append(xmldocu.CreateAttribute(C_TIPO))
        nodo.Attributes(C_TIPO).Value = Tipo.idTipoDato
        Dim bIva As Boolean = False

        nodo.Attributes.Append(xmldocu.CreateAttribute(C_TIPO_IVA))
        If TipoIva Is Nothing Then
            nodo.Attributes(C_TIPO_IVA).Value = -1
        Else
            nodo.Attributes(C_TIPO_IVA).Value = TipoIva.idTipoIva
        End If

        nodo.Attributes.Append(xmldocu.CreateAttribute(C_REF_DATO))
        nodo.Attributes(C_REF_DATO).Value = refDato

        nodo.Attributes.Append(xmldocu.CreateAttribute(C_FORMATO))
        nodo.Attributes(C_FORMATO).Value = Formato
        If Not M_Utilidades.EsEnTipoDato(Me.Tipo.idTipoDato) Then
            nodo.AppendChild(Tipo.crearNodo(xmldocu))
        End If
        crearNodo = nodo
    End Function

    ''' <summary>
    ''' Shows the extended text of the type when it has one, otherwise the plain text.
    ''' </summary>
    Public Overrides Function ToString() As String
        If String.IsNullOrEmpty(Tipo.TextoExtendido) Then Return Tipo.Texto
        Return Tipo.TextoExtendido
    End Function

    ''' <summary>
    ''' Runs when DatoReferencia or DatoPorcentaje changes. Recalculation is skipped during
    ''' bRealizandoOCR, and for a value that is already present and manual unless the collection
    ''' forces changes. It is also skipped when LeerImporte is 1 and a working year greater than 0
    ''' is configured.
    ''' </summary>
    Private Sub DatoReferencia_HaCambiadoValor(ByVal nuevovalor As CDatoFactura) Handles DatoReferencia.HaCambiadoValor, DatoPorcentaje.HaCambiadoValor
        If Not M_Global.bRealizandoOCR AndAlso (ColDatos.bForzarCambios OrElse Valor Is Nothing OrElse Not TipoIntroduccion = ETipoIntroduccion.Manual) Then
            If CUserFact.m_Configuracion.LeerImporte <> 1 OrElse Not CUserFact.m_Configuracion.AnyoCurso > 0 Then
                Calcular()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only raises HaCambiadoFecha with the given date for outside listeners; nothing in this class
    ''' handles that event.
    ''' </summary>
    Friend Sub CambiarLebel(ByVal Fecha As Date)
        Try
            RaiseEvent HaCambiadoFecha(Fecha)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Copies the type, IVA type, format and reference id, but not the value or the linked
    ''' DatoReferencia object. Into a collection, the copy goes through its Add with the current
    ''' introduction mode; without a collection it stands alone with NoAsignado mode and id 0.
    ''' </summary>
    Friend Function Clone(ByVal collectDatos As ColDatosFactura) As CDatoFactura
        Dim newDato As CDatoFactura
        If Not collectDatos Is Nothing Then
            newDato = collectDatos.Add(Tipo, TipoIntroduccion, TipoIva)
        Else
            newDato = New CDatoFactura(Nothing, Tipo, ETipoIntroduccion.NoAsignado, TipoIva, Nothing, Nothing)
        End If

        newDato.m_Formato = Me.m_Formato
        newDato.m_refDato = Me.m_refDato

        Return newDato

    End Function
End Class
End Namespace
