' Describes three kinds of records held as XML: data-field types (TIPODATO elements), document
' types and IVA tax types (TIPOIVA elements). Each XML-reading constructor walks the node's
' attributes and fills private fields, and each crearNodo writes the same attribute names back, so
' a saved node can be read again. Loading data-field and IVA types raises the maxima kept in
' M_Global (maxIdTipoDato, maxIdTipoIVA), while types created in code take their ids from
' M_Global.SiguienteTipoDato and SiguienteIdTipoIVA. CTipoIva resolves its rate for a given day
' from a collection of dated values, and CTipoDocumento compares type names ignoring case and
' surrounding spaces.
Imports System.Xml

Namespace DLLCOM
    Public Class CTipoDato
        ''' <summary>
        ''' Equality is by id alone, so two instances with different texts but the same id compare
        ''' equal; if either side is Nothing the exception is caught and False is returned.
        ''' </summary>
        Public Shared Operator =(ByVal tIz As CTipoDato, ByVal tDer As CTipoDato) As Boolean
            Try
                Return tIz.idTipoDato = tDer.idTipoDato
            Catch
                Return False
            End Try
        End Operator

        ''' <summary>
        ''' A Nothing operand is caught here too and also yields False, so with Nothing on either
        ''' side both = and &lt;&gt; return False.
        ''' </summary>
        Public Shared Operator <>(ByVal tIz As CTipoDato, ByVal tDer As CTipoDato) As Boolean
            Try
                Return Not tIz.idTipoDato = tDer.idTipoDato
            Catch
                Return False
            End Try
        End Operator
        ''' <summary>
        ''' These constants are the attribute names that the XML constructor matches and crearNodo
        ''' writes, so renaming one changes the saved format on both sides.
        ''' </summary>
        Friend Const C_ID_TIPO_DATO As String = "idtipodato"
        Private m_idTipoDato As Integer
        Public ReadOnly Property idTipoDato() As Integer
            Get
                Return m_idTipoDato
            End Get
        End Property
        Friend Const C_TEXTO As String = "texto"
        Private m_Texto As String
        Public ReadOnly Property Texto() As String
            Get
                Return m_Texto
            End Get
        End Property
        Friend Const C_TEXTO_EXTENDIDO As String = "textoex"
        Private m_TextoExtendido As String
        Public ReadOnly Property TextoExtendido() As String
            Get
                Return m_TextoExtendido
            End Get
        End Property
        Friend Const C_EN_XML As String = "enxml"
        Private m_enXML As String
        Public ReadOnly Property enXML() As String
            Get
                Return m_enXML
            End Get
        End Property
        Friend Const C_TIPO_VALOR As String = "tipovalor"
        Private m_tipoValor As ETipoValor
        Public ReadOnly Property tipoValor() As ETipoValor
            Get
                Return m_tipoValor
            End Get
        End Property
        Friend Const C_TIPO_COMPROBACION As String = "tipocomprobacion"
        Private m_tipoComprobacion As ETipoComprobacion
        Public ReadOnly Property tipoComprobacion() As ETipoComprobacion
            Get
                Return m_tipoComprobacion
            End Get
        End Property
        Friend Const C_TIPO_DATO_REF As String = "tipodatoref"
        ''' <summary>
        ''' Starts at -1, which is what gets written when no reference was given; being Friend,
        ''' other code in the assembly can set it without going through Modificar.
        ''' </summary>
        Friend m_TipoDatoRef As Integer = -1
        Public ReadOnly Property TipoDatoRef() As Integer
            Get
                Return m_TipoDatoRef
            End Get
        End Property
        Friend Const C_PORCENTAJE As String = "porcentaje"
        ''' <summary>
        ''' Holds either "-1" (none), "id" followed by another type's id (for example "id42"), or
        ''' whatever text the caller passed.
        ''' </summary>
        Private m_Porcentaje As String = "-1"
        Public ReadOnly Property Porcentaje() As String
            Get
                Return m_Porcentaje
            End Get
        End Property
        Friend Const C_USADO As String = "usado"
        Private m_Usado As Boolean = False
        Public Property Usado() As Boolean
            Get
                Return m_Usado
            End Get
            Set(ByVal value As Boolean)
                m_Usado = value
            End Set
        End Property
        ''' <summary>
        ''' Ids above 36 count as created; this is the same threshold the XML constructor uses
        ''' before raising M_Global.maxIdTipoDato.
        ''' </summary>
        Friend ReadOnly Property DatoCreado() As Boolean
            Get
                Return idTipoDato > 36
            End Get
        End Property

        ''' <summary>
        ''' Attributes may come in any order and unknown names are ignored; missing ones leave the
        ''' field defaults (-1 reference, "-1" percentage, Usado False).
        ''' </summary>
        Friend Sub New(ByVal nod As XmlNode)
            Try
                Dim atr As XmlAttribute
                For Each atr In nod.Attributes
                    Select Case atr.Name
                        Case C_ID_TIPO_DATO
                            Dim res As Integer = -1
                            ' TryParse sets res to 0 on failure, so a non-numeric id such as "abc"
                            ' becomes 0, not -1.
                            Integer.TryParse(atr.Value, res)
                            m_idTipoDato = res
                            ' Only ids above 36 move the maximum: reading 40 while the maximum is
                            ' 38 sets it to 40, while reading 12 changes nothing.
                            If m_idTipoDato > 36 AndAlso m_idTipoDato > M_Global.maxIdTipoDato Then M_Global.maxIdTipoDato = idTipoDato
                        Case C_TEXTO
                            m_Texto = atr.Value
                        Case C_TEXTO_EXTENDIDO
                            m_TextoExtendido = atr.Value
                        Case C_EN_XML
                            m_enXML = atr.Value
                        Case C_TIPO_COMPROBACION
                            Try
                                ' CInt throws on non-numeric text; the error is logged and the
                                ' field keeps its default 0 (NoInterfiere), and the loop continues
                                ' with the next attribute.
                                m_tipoComprobacion = CType(CInt(atr.Value), ETipoComprobacion)
                            Catch ex As Exception
                                Log(ex)
                            End Try
                        Case C_TIPO_VALOR
                            Try
                                m_tipoValor = CType(CInt(atr.Value), ETipoValor)
                            Catch ex As Exception
                                Log(ex)
                            End Try
                        Case C_TIPO_DATO_REF
                            Try
                                m_TipoDatoRef = CInt(atr.Value)
                            Catch ex As Exception
                                Log(ex)
                            End Try
                        Case C_PORCENTAJE
                            Try
                                m_Porcentaje = atr.Value
                            Catch ex As Exception
                                Log(ex)
                            End Try
                        Case C_USADO
                            Try
                                ' CBool accepts "True"/"False", which is exactly what crearNodo
                                ' writes with CStr(Usado), so the flag survives a save and reload.
                                m_Usado = CBool(atr.Value)
                            Catch ex As Exception
                                Log(ex)
                            End Try
                    End Select
                Next
                ' Runs after the loop, so for ids 35 and 36 Moneda always wins over any tipovalor
                ' attribute, whatever order the attributes came in.
                If idTipoDato = 35 OrElse idTipoDato = 36 Then m_tipoValor = CTipoDato.ETipoValor.Moneda
            Catch ex As Exception
                Log(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Builds one of the fixed ETipoDato types in code; ids outside the five cases get no
        ''' texts, and every result is a Cadena that does not take part in totals.
        ''' </summary>
        Friend Sub New(ByVal idDato As CDatoFactura.ETipoDato)
            m_idTipoDato = idDato
            Select Case idDato
                Case CDatoFactura.ETipoDato.Numero_Pedido
                    m_Texto = "Nº Pedido"
                    m_TextoExtendido = "Número Pedido"
                    m_enXML = "NUMEROPEDIDO"
                Case CDatoFactura.ETipoDato.Numero_Albaran
                    m_Texto = "Nº Albaran"
                    m_TextoExtendido = "Número Albaran"
                    m_enXML = "NUMEROALBARAN"
                Case CDatoFactura.ETipoDato.Numero_Presupuesto
                    m_Texto = "Nº Presup."
                    m_TextoExtendido = "Numero Presupuesto"
                    m_enXML = "NUMEROPRESUPUESTO"
                Case CDatoFactura.ETipoDato.Numero_Albaran_2
                    m_Texto = "Nº Albaran 2"
                    m_TextoExtendido = "Numero Albaran 2"
                    m_enXML = "NUMEROALBARAN2"
                Case CDatoFactura.ETipoDato.Numero_Albaran_3
                    m_Texto = "Nº Albaran 3"
                    m_TextoExtendido = "Numero Albaran 3"
                    m_enXML = "NUMEROALBARAN3"
            End Select
            m_tipoComprobacion = ETipoComprobacion.NoInterfiere
            m_tipoValor = ETipoValor.Cadena
        End Sub

        Public Enum ETipoValor
            Numero = 0
            Fecha = 1
            Cadena = 2
            Porcentaje = 3
            Moneda = 4
            NumeroEntero = 5
            DataGrid = 6
        End Enum
        Public Enum ETipoComprobacion
            NoInterfiere = 0
            Suma = 1
            Resta = 2
            ''' <summary>
            ''' A field outside the accounting totals; the zone panel lists these zones first.
            ''' </summary>
            ZonaNoContable = 3
        End Enum

        ''' <summary>
        ''' Ids of the data types the zone panel places apart. The first five are the ETipoDato ids of
        ''' the same data; FechaClave, Bastidor and Nombre have no built-in type, so their negative ids
        ''' are carried by no zone.
        ''' </summary>
        Public Enum Tipos
            NFactura = CDatoFactura.ETipoDato.Numero
            Fecha = CDatoFactura.ETipoDato.Fecha
            Vencimiento = CDatoFactura.ETipoDato.Vencimiento
            CCC = CDatoFactura.ETipoDato.CCC
            LineaDetalle = CDatoFactura.ETipoDato.LineasDetalle
            FechaClave = -2
            Bastidor = -3
            Nombre = -4
        End Enum

        ''' <summary>
        ''' Texto receives the abbreviation and TextoExtendido the full name; enXML is then derived
        ''' from the abbreviation by cambiarXml, so Texto must be set first. Reference and
        ''' percentage keep their defaults.
        ''' </summary>
        Public Sub New(ByVal Nombre As String, ByVal Abreviatura As String, ByVal tipoValor As ETipoValor, ByVal tipoComprobacion As ETipoComprobacion)
            m_Texto = Abreviatura
            m_TextoExtendido = Nombre
            m_idTipoDato = M_Global.SiguienteTipoDato()
            m_enXML = cambiarXml(Me, m_Texto)
            m_tipoValor = tipoValor
            m_tipoComprobacion = tipoComprobacion
        End Sub

        ''' <summary>
        ''' Reference accepts a CTipoDato (its id is stored) or any value whose text is an integer;
        ''' anything else makes CInt throw, uncaught here. A CTipoDato percentage with id 7 is
        ''' stored as "id7", other values as their ToString text.
        ''' </summary>
        Friend Sub New(ByVal Nombre As String, ByVal Abreviatura As String, ByVal tipoValor As ETipoValor, ByVal tipoComprobacion As ETipoComprobacion, ByVal tipoDatoRef As Object, ByVal tipoDatoPorcentaje As Object)
            Me.New(Nombre, Abreviatura, tipoValor, tipoComprobacion)
            If Not tipoDatoRef Is Nothing Then
                If TypeOf (tipoDatoRef) Is CTipoDato Then
                    m_TipoDatoRef = CType(tipoDatoRef, CTipoDato).idTipoDato
                Else
                    m_TipoDatoRef = CInt(tipoDatoRef.ToString)
                End If
            End If
            If Not tipoDatoPorcentaje Is Nothing Then
                If TypeOf (tipoDatoPorcentaje) Is CTipoDato Then
                    m_Porcentaje = "id" & CType(tipoDatoPorcentaje, CTipoDato).idTipoDato
                Else
                    m_Porcentaje = tipoDatoPorcentaje.ToString
                End If
            End If
        End Sub

        ''' <summary>
        ''' The id is kept. Fields are assigned one after another, so if the reference conversion
        ''' fails the texts, enXML and value kinds are already changed when False is returned.
        ''' Passing Nothing leaves reference and percentage as they were.
        ''' </summary>
        Public Function Modificar(ByVal Nombre As String, ByVal Abreviatura As String, ByVal tipoValor As ETipoValor, ByVal tipoComprobacion As ETipoComprobacion, Optional ByVal tipoDatoRef As Object = Nothing, Optional ByVal tipoDatoPorcentaje As Object = Nothing) As Boolean
            Try
                m_Texto = Abreviatura
                m_TextoExtendido = Nombre
                m_enXML = cambiarXml(Me, m_Texto)
                m_tipoValor = tipoValor
                m_tipoComprobacion = tipoComprobacion
                If Not tipoDatoRef Is Nothing Then
                    If TypeOf (tipoDatoRef) Is CTipoDato Then
                        m_TipoDatoRef = CType(tipoDatoRef, CTipoDato).idTipoDato
                    Else
                        m_TipoDatoRef = CInt(tipoDatoRef.ToString)
                    End If
                End If
                If Not tipoDatoPorcentaje Is Nothing Then
                    If TypeOf (tipoDatoPorcentaje) Is CTipoDato Then
                        m_Porcentaje = "id" & CType(tipoDatoPorcentaje, CTipoDato).idTipoDato
                    Else
                        m_Porcentaje = tipoDatoPorcentaje.ToString
                    End If
                End If
                Return True
            Catch ex As Exception
                Log(ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' The element is only created, not attached; the caller appends it. Enums are written as
        ''' their numbers (Moneda as "4"), which the XML constructor reads back with CInt.
        ''' </summary>
        Friend Function crearNodo(ByVal xmldocu As XmlDocument) As XmlNode
            Dim Nod As XmlNode
            Nod = xmldocu.CreateElement("TIPODATO")
            Nod.Attributes.Append(xmldocu.CreateAttribute(C_ID_TIPO_DATO))
            Nod.Attributes(C_ID_TIPO_DATO).Value = CStr(idTipoDato)

            Nod.Attributes.Append(xmldocu.CreateAttribute(C_TEXTO))
            Nod.Attributes(C_TEXTO).Value = Texto

            Nod.Attributes.Append(xmldocu.CreateAttribute(C_TEXTO_EXTENDIDO))
            Nod.Attributes(C_TEXTO_EXTENDIDO).Value = TextoExtendido
            Nod.Attributes.Append(xmldocu.CreateAttribute(C_EN_XML))
            Nod.Attributes(C_EN_XML).Value = enXML

            Nod.Attributes.Append(xmldocu.CreateAttribute(C_TIPO_VALOR))
            Nod.Attributes(C_TIPO_VALOR).Value = CStr(tipoValor)

            Nod.Attributes.Append(xmldocu.CreateAttribute(C_TIPO_COMPROBACION))
            Nod.Attributes(C_TIPO_COMPROBACION).Value = CStr(tipoComprobacion)
            Nod.Attributes.Append(xmldocu.CreateAttribute(C_TIPO_DATO_REF))
            Nod.Attributes(C_TIPO_DATO_REF).Value = CStr(TipoDatoRef)
            Nod.Attributes.Append(xmldocu.CreateAttribute(C_PORCENTAJE))
            Nod.Attributes(C_PORCENTAJE).Value = Porcentaje
            Nod.Attributes.Append(xmldocu.CreateAttribute(C_USADO))
            Nod.Attributes(C_USADO).Value = CStr(Usado)

            Return Nod
        End Function

        ''' <summary>
        ''' Falls back to the abbreviation when the full name is Nothing or empty.
        ''' </summary>
        Public Overrides Function ToString() As String
            If String.IsNullOrEmpty(TextoExtendido) Then Return Texto
            Return TextoExtendido
        End Function

    End Class

    <ComClass(CTipoDocumento.ClassId, CTipoDocumento.InterfaceId, CTipoDocumento.EventsId)> _
    Public Class CTipoDocumento
        'These  GUIDs provide the COM identity for this class 
        'and its COM interfaces. If you change them, existing 
        'clients will no longer be able to access the class.
        Friend Const ClassId As String = "f1780037-258b-4999-96ee-e02602698197"
        Friend Const InterfaceId As String = "eeefc52f-de63-448f-95eb-993733ee9a2e"
        Friend Const EventsId As String = "a43c5d9b-92b7-4d5e-80a6-641f4a9b248c"

        Private m_Tipo As String
        Private m_DigitalizacionCertificada As Boolean

        Sub New()
        End Sub

        ''' <summary>
        ''' An empty or Nothing name leaves Tipo as Nothing; only the three exact names listed
        ''' switch DigitalizacionCertificada on, and any other name leaves it False.
        ''' </summary>
        Sub New(ByVal strTipo As String)
            If Not String.IsNullOrEmpty(strTipo) Then m_Tipo = strTipo
            Select Case strTipo
                Case "Factura Certificada", "Nota de Gasto Certificada", "Factura Electrónica"
                    DigitalizacionCertificada = True
            End Select
        End Sub

        Friend Sub New(ByVal nod As XmlNode)
            ' The node must carry an "id" attribute; its value becomes the type name and goes
            ' through the same certified-name check.
            MyClass.New(nod.Attributes.GetNamedItem("id").Value)
        End Sub

        Public Property Tipo() As String
            Get
                Return m_Tipo
            End Get
            Set(ByVal Value As String)
                m_Tipo = Value
            End Set
        End Property

        Public Property DigitalizacionCertificada() As Boolean
            Get
                Return m_DigitalizacionCertificada
            End Get
            Set(ByVal Value As Boolean)
                m_DigitalizacionCertificada = Value
            End Set
        End Property
        Public Overloads Overrides Function ToString() As String
            Return m_Tipo
        End Function

        Public Shared Operator =(ByVal tipo As CTipoDocumento, ByVal tipo2 As CTipoDocumento) As Boolean
            ' Compares upper-cased, trimmed names, so " factura " equals "FACTURA"; both operands
            ' and their Tipo must be non-Nothing.
            Return tipo.Tipo.ToUpper.Trim = tipo2.Tipo.ToUpper.Trim
        End Operator
        Public Shared Operator <>(ByVal tipo As CTipoDocumento, ByVal tipo2 As CTipoDocumento) As Boolean
            Return Not tipo = tipo2
        End Operator
        ''' <summary>
        ''' Same case- and space-insensitive rule against a plain string, which must not be Nothing.
        ''' </summary>
        Public Shared Operator =(ByVal tipo As CTipoDocumento, ByVal str As String) As Boolean
            Return tipo.Tipo.ToUpper.Trim = str.ToUpper.Trim
        End Operator
        Public Shared Operator <>(ByVal tipo As CTipoDocumento, ByVal str As String) As Boolean
            Return Not tipo = str
        End Operator
    End Class

    <ComClass(CTipoIva.ClassId, CTipoIva.InterfaceId, CTipoIva.EventsId)> _
    Public Class CTipoIva
        'These  GUIDs provide the COM identity for this class 
        'and its COM interfaces. If you change them, existing 
        'clients will no longer be able to access the class.
        Friend Const ClassId As String = "FFC491E3-BF4F-4ead-8A0F-90766FE5EF52"
        Friend Const InterfaceId As String = "8FAAF062-D526-4a89-8029-53B488193B3A"
        Friend Const EventsId As String = "9AD5AE4D-BFFD-4270-A3EE-472556D17166"

        Private Const C_ID_TIPO_IVA As String = "idtipoiva"
        Private m_idTipoIva As Integer
        Public ReadOnly Property idTipoIva() As Integer
            Get
                Return m_idTipoIva
            End Get
        End Property

        Private Const C_TIPO As String = "tipo"
        Friend m_Tipo As String
        Public ReadOnly Property Tipo() As String
            Get
                Return m_Tipo
            End Get
        End Property
        Private m_TipoImpuesto As ColTiposIVA
        Public ReadOnly Property TipoImpuesto() As ColTiposIVA
            Get
                TipoImpuesto = m_TipoImpuesto
            End Get
        End Property

        Private Const C_COL_AGR_FECHAS_IVA As String = "AGRFECHASIVA"
        Private m_ColAgrFechasIVA As ColAgrFechaIVA
        Public ReadOnly Property ColAgrFechasIVA() As ColAgrFechaIVA
            Get
                ColAgrFechasIVA = m_ColAgrFechasIVA
            End Get
        End Property
        ''' <summary>
        ''' The collection is stored but, unlike the other constructor, this instance is not added
        ''' to it, so the loading code is responsible for that.
        ''' </summary>
        Friend Sub New(ByVal nod As XmlNode, ByVal tipoImpuesto As ColTiposIVA)
            Try
                Dim atr As XmlAttribute
                For Each atr In nod.Attributes
                    Select Case atr.Name
                        Case C_ID_TIPO_IVA
                            Dim res As Boolean = True
                            ' TryParse only tests the trimmed text; a non-numeric id leaves
                            ' m_idTipoIva at 0 and does not touch the maximum.
                            res = Integer.TryParse(Trim(atr.Value), New Integer)
                            If res Then
                                m_idTipoIva = Integer.Parse(atr.Value)
                                ' Raises M_Global.maxIdTipoIVA when the loaded id exceeds it, for
                                ' example loading id 9 with a maximum of 6 sets it to 9.
                                If m_idTipoIva > M_Global.maxIdTipoIVA Then M_Global.maxIdTipoIVA = m_idTipoIva
                            End If
                        Case C_TIPO
                            m_Tipo = atr.Value
                    End Select
                Next
                ' The dated-values child is optional; without it ColAgrFechasIVA stays Nothing and
                ' Valor returns 0 for every date.
                If nod.SelectSingleNode(C_COL_AGR_FECHAS_IVA) IsNot Nothing Then
                    m_ColAgrFechasIVA = New ColAgrFechaIVA(nod.SelectSingleNode(C_COL_AGR_FECHAS_IVA))
                End If
                Me.m_TipoImpuesto = tipoImpuesto
            Catch ex As Exception
                Log(ex)
            End Try

        End Sub
        ''' <summary>
        ''' Creates a new tax type with a single dated value built from valor, and adds itself to
        ''' tipoImpuesto, so callers receive it already in the collection.
        ''' </summary>
        Friend Sub New(ByVal nombre As String, ByVal valor As Double, ByVal tipoImpuesto As ColTiposIVA)
            m_idTipoIva = M_Global.SiguienteIdTipoIVA()
            m_Tipo = nombre
            m_ColAgrFechasIVA = New ColAgrFechaIVA()
            m_ColAgrFechasIVA.Add(New CAgrFechaIVA(valor))
            m_TipoImpuesto = tipoImpuesto
            m_TipoImpuesto.Add(Me)
        End Sub

        Public Function Valor(ByVal Fecha As Date) As Double
            ' An unset date (Nothing) is replaced by today, which is how ValorActual asks for the
            ' current rate.
            If Fecha = Nothing Then Fecha = Today
            If ColAgrFechasIVA Is Nothing Then Return 0

            ' Periods are checked in collection order and both bounds are inclusive, so the first
            ' period containing the date wins, and a date equal to FechaFin still matches; no
            ' match gives 0.
            For Each afIva As CAgrFechaIVA In ColAgrFechasIVA
                If Fecha >= afIva.FechaInicio AndAlso Fecha <= afIva.FechaFin Then
                    Return afIva.valor
                End If
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Same lookup as Valor with today's date.
        ''' </summary>
        Public Function ValorActual() As Double
            Return Valor(Nothing)
        End Function

        Public Function crearNodo(ByVal xmldocu As XmlDocument) As XmlNode
            Dim Nod As XmlNode
            Nod = xmldocu.CreateElement("TIPOIVA")
            Nod.Attributes.Append(xmldocu.CreateAttribute(C_ID_TIPO_IVA))
            Nod.Attributes(C_ID_TIPO_IVA).Value = CStr(idTipoIva)
            Nod.Attributes.Append(xmldocu.CreateAttribute(C_TIPO))
            Nod.Attributes(C_TIPO).Value = Tipo
            ' The dated values are written only when there is at least one; an empty collection is
            ' saved without the child, reloads as Nothing, and Valor gives 0 in both cases.
            If ColAgrFechasIVA IsNot Nothing AndAlso ColAgrFechasIVA.Count > 0 Then Nod.AppendChild(ColAgrFechasIVA.crearNodo(xmldocu))
            Return Nod
        End Function

        ''' <summary>
        ''' Shows the tax type's name.
        ''' </summary>
        Public Overloads Overrides Function ToString() As String
            Return Tipo
        End Function
    End Class

End Namespace
