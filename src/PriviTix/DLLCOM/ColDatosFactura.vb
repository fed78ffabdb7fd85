Imports ObneRel

Namespace DLLCOM

    ''' <summary>
    ''' Colección de objetos CDatosFactura ( Implementación de la Interfaz ICollection dentro del espacio de nombres DigiFactIn.DLLCOM de la DLLCOM )
    ''' </summary>
    <ComClass("6ba0608a-4264-483f-998d-a4a2ecf365cd", "df3a4a3b-dcb4-408c-971a-8942dcd8215c", "95fa047a-8d75-4c44-93af-201cea75a4d8")>
    Public Class ColDatosFactura 'Esta clase representa la inteligencia de negocio colección de Datos introducidos en una Factura.
        Implements ICollection(Of CDatoFactura)

#Region "Atributos"
        Private m_ArrayDatosFactura() As CDatoFactura
        Private m_PanelDatos As CPanelDatos
        ''' <summary>
        ''' Each message's index is the code returned by ComprobarFactura, from 0 for success to 6
        ''' for incoherent data, so the entries must keep their order.
        ''' </summary>
        Public Excepciones() As String = New String() {"Éxito", "No hay datos disponibles", _
            "Dato Total Valor erróneo en base a la comprobación con los demás datos", _
            "Dato ""Número de Documento"" no captado o introducido", "Dato ""Fecha"" no captado o introducido", "Datos Corregidos Automáticamente", "Datos contables no congruentes"}
        Private m_UltimaExcepcion As String
        Friend bActivaAutoCorreccion As Boolean = False
        Private bComprobandoFactura As Boolean
        Friend Factura As CFactura
        Friend bForzarCambios As Boolean
        Friend bCambiarSiOCRo As Boolean

#End Region

#Region "Constructores"
        ''' <summary>
        ''' Procedimiento constructor inicializador de los objetos que conformarán la colección.
        ''' </summary>
        Sub New()
            ' Without an invoice, auto-correction stays off.
            bActivaAutoCorreccion = False
        End Sub

        ''' <summary>
        ''' Procedimiento constructor inicializador de los objetos que conformarán la colección.
        ''' </summary>
        Friend Sub New(ByVal bAutoCorrect As Boolean)
            bActivaAutoCorreccion = bAutoCorrect
        End Sub


        ''' <summary>
        ''' Poporciona accesó a las funciones de inicialización de calculo inicial con respecto a la factura
        ''' </summary>
        ''' <param name="factu"></param>
        ''' <remarks></remarks>
        Friend Sub New(ByRef factu As CFactura)
            ' Closed invoices get no auto-correction, so checks and redistribution are off for
            ' them.
            bActivaAutoCorreccion = Not factu.EsFacturaCerrada
            Factura = factu
        End Sub

#End Region

        ''' <summary>
        ''' Obtiene o establece el arrray de CDatosFact
        ''' </summary>
        Friend Property ArrayDatosFactura() As CDatoFactura()
            Get
                Return m_ArrayDatosFactura
            End Get
            Set(ByVal value As CDatoFactura())
                m_ArrayDatosFactura = value
            End Set
        End Property

        Friend ReadOnly Property PanelDatos As CPanelDatos
            Get
                If m_PanelDatos Is Nothing Then
                    ' The panel is created on first use and kept for the life of the collection.
                    m_PanelDatos = New CPanelDatos(Me)
                End If
                Return m_PanelDatos
            End Get
        End Property


#Region "Interface ICollection"
#Region "Protected Methods"
        ''' <summary>
        ''' Esta función devuelve una enumeración construída dentro de la propia colección.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of CDatoFactura) Implements System.Collections.Generic.IEnumerable(Of CDatoFactura).GetEnumerator
            ' The enumerator keeps the array as it is now. Add replaces the array through ReDim
            ' Preserve, so fields added during a For Each are not visited.
            Return New CEnumerador_DatosFactura(m_ArrayDatosFactura)
        End Function

        Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return New CEnumerador_DatosFactura(m_ArrayDatosFactura)
        End Function
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Añade un nuevo objeto nDatosFact a la colección.
        ''' </summary>
        ''' <param name="item">Objeto nDatosFact que se desea incluir en la colección.</param>
        Friend Sub Add(ByVal item As CDatoFactura) Implements System.Collections.Generic.ICollection(Of CDatoFactura).Add
            If Not Me.Contains(item) Then
                Dim RedimN As Integer = 0
                If Not m_ArrayDatosFactura Is Nothing Then RedimN = m_ArrayDatosFactura.Length
                ReDim Preserve m_ArrayDatosFactura(RedimN)
                ' The collection stores a new CDatoFactura bound to this collection, not item
                ' itself. Remove matches by reference, so item cannot later be used to remove it.
                m_ArrayDatosFactura(RedimN) = New CDatoFactura(Me, item.Tipo, item.TipoIntroduccion, item.TipoIva, Nothing, item.Valor)
                ' Each field gets at most one change handler. Checked amounts go to
                ' HaCambiadoValor, otherwise type 4 goes to CambiarFecha, otherwise type 15 goes
                ' to HaCambiadoTotal. A total with a non-zero check type therefore only triggers
                ' HaCambiadoValor.
                If Not m_ArrayDatosFactura(RedimN).Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.NoInterfiere Then
                    AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf HaCambiadoValor
                ElseIf m_ArrayDatosFactura(RedimN).Tipo.idTipoDato = 4 Then
                    AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf CambiarFecha
                ElseIf m_ArrayDatosFactura(RedimN).Tipo.idTipoDato = 15 Then
                    AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf HaCambiadoTotal
                End If
            Else
                'registrar el campo bas en el existente en la colección
                Dim oDatosFact As CDatoFactura = DatoClon(item)
                ' An existing field of the same type is updated in place instead of being added
                ' twice; for bases and taxes it must also have the same rate.
                oDatosFact.Cambiar(item.Tipo, item.TipoIntroduccion, item.TipoIva, Nothing, item.Valor)
            End If
        End Sub

        ''' <summary>
        ''' Elimina todos los miembros de la colección.
        ''' </summary>
        Public Sub Clear() Implements System.Collections.Generic.ICollection(Of CDatoFactura).Clear
            If Not m_ArrayDatosFactura Is Nothing Then
                Array.Clear(m_ArrayDatosFactura, 0, m_ArrayDatosFactura.Length)
                ' With the array set to Nothing, Count is 0 and new enumerators end at once.
                m_ArrayDatosFactura = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Obtiene un valor Integer que especifica el número de objetos nDatosFacrt de contiene la colección.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of CDatoFactura).Count
            Get
                If Not m_ArrayDatosFactura Is Nothing Then Return m_ArrayDatosFactura.Length Else Return 0
            End Get
        End Property

        ''' <summary>
        ''' Quita el miembro especificado de la colección.
        ''' </summary>
        ''' <param name="item">Objeto CDatosFact que se desea Quitar.</param>
        ''' <returns>Devuelve True si se encuentra y se quita el objeto especificado en la colección.
        ''' Devuelve False en caso contrario.
        ''' </returns>
        Public Function Remove(ByVal item As CDatoFactura) As Boolean Implements System.Collections.Generic.ICollection(Of CDatoFactura).Remove
            If m_ArrayDatosFactura Is Nothing Then Return False
            Dim RemovingIndex As Integer = Array.IndexOf(m_ArrayDatosFactura, item)
            Try
                If RemovingIndex > -1 Then
                    'nDatosFact que iba a ser Quitado en el Index pasado por parámetro.
                    For i As Integer = RemovingIndex To m_ArrayDatosFactura.Length - 2
                        m_ArrayDatosFactura(i) = m_ArrayDatosFactura(i + 1)
                    Next
                    ' Removing the only element leaves an empty array rather than Nothing; Count
                    ' is 0 either way.
                    ReDim Preserve m_ArrayDatosFactura(m_ArrayDatosFactura.Length - 2)

                    ' The control is disposed and the panel refilled only when the field has a
                    ' control.
                    If Not item.CntrlDato Is Nothing Then
                        item.CntrlDato.Dispose()
                        If Not m_PanelDatos Is Nothing Then m_PanelDatos.RellenarCampos()
                    End If
                    Return True
                Else : Return False
                End If
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Comprueba si la colección contiene un dato del mismo tipo (y del mismo tipo de IVA si es una base o una cuota)
        ''' </summary>
        ''' <param name="item">Objeto cuya existencia en la colección se desea comprobar.</param>
        ''' <returns>Devuelve True si se encuentra el objeto especificado en la colección.
        ''' Y devuelve False si no se encuentra el objeto [item] especificado en la colección.
        ''' </returns>
        ''' <remarks></remarks>
        Public Function Contains(ByVal item As CDatoFactura) As Boolean Implements System.Collections.Generic.ICollection(Of CDatoFactura).Contains
            If Not m_ArrayDatosFactura Is Nothing Then
                For Each oDatosFact As CDatoFactura In m_ArrayDatosFactura
                    If oDatosFact.Tipo.idTipoDato = item.Tipo.idTipoDato Then
                        ' Bases (35) and taxes (36) may appear once per rate, with rates compared
                        ' by reference. Every other type appears at most once through Add(item).
                        If oDatosFact.Tipo.idTipoDato = 35 _
                        OrElse oDatosFact.Tipo.idTipoDato = 36 Then
                            If oDatosFact.TipoIva Is item.TipoIva Then
                                Return True
                            End If
                        Else
                            Return True
                        End If
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' Devuelve el objeto CDatosFact que contiene los datos codificados como
        ''' el pasado por parámetros
        ''' </summary>
        ''' <param name="item">Objeto de búsqueda dentro de la colección</param>
        ''' <returns>Objeto DatosFactura que contiene los datos codificados como el argumento pasado.
        ''' Si no se encuentra el objeto, se devuelve el valor null.</returns>
        ''' <remarks>Apoya la consulta como si fuera una colección con Índice y clave</remarks>
        Public Overloads Function DatoClon(ByVal item As CDatoFactura) As CDatoFactura
            If Not m_ArrayDatosFactura Is Nothing Then
                For Each oDatosFact As CDatoFactura In m_ArrayDatosFactura
                    If oDatosFact.Tipo.idTipoDato = item.Tipo.idTipoDato Then
                        If oDatosFact.Tipo.idTipoDato = 35 _
                        OrElse oDatosFact.Tipo.idTipoDato = 36 Then
                            If oDatosFact.TipoIva Is item.TipoIva Then
                                Return oDatosFact
                            End If
                        Else
                            Return oDatosFact
                        End If
                    End If
                Next
            End If
            Return Nothing

        End Function

        ''' <summary>Obtiene el primer objeto nDatosFact del tipo indicado.
        ''' <para>En caso de que el Tipo fuera impuesto devolvería la primera base imponible o iva del primer tipo de iva
        ''' con soporte.</para>
        ''' <para>Solo se devolverá usando esta llamada el tipo de impuesto general, reducido o superiror por pantalla correspondiente.(el valor por parámetro nTipoImpuesto apoyará a _nTipoImpuesto del tipo impuesto con soporte que se necesiten)</para>
        ''' </summary>
        ''' <param name="tipoDato">Tipo de Dato que se desea buscar dentro de la colección de datos.</param>
        ''' <returns>Objeto nDatosFact.  Si no se encuentra el objeto nDatosFact, se devuelve el valor Nothing
        ''' (Visual Basic) o una referencia null (Visual C#).</returns>
        Friend Overloads Function Item(ByVal tipoDato As CDatoFactura.ETipoDato) As CDatoFactura
            Dim strTipoIva As CTipoIva
            If Not m_ArrayDatosFactura Is Nothing Then
                Dim _nTipoImpuesto As CTipoDato = CUserFact.m_TiposDatos.Item(tipoDato)
                ' General, reduced and super-reduced bases and taxes map to rates 0, 1 and 2 of
                ' the first rate list and are then looked up by rate. Other types return the first
                ' field of that type.
                If tipoDato = CDatoFactura.ETipoDato.Base_Imponible_General _
                OrElse tipoDato = CDatoFactura.ETipoDato.IVA_General Then
                    strTipoIva = CUserFact.ColTiposIVA(0).Item(0)
                ElseIf tipoDato = CDatoFactura.ETipoDato.Base_Imponible_Reducido _
                OrElse tipoDato = CDatoFactura.ETipoDato.IVA_Reducido Then
                    strTipoIva = CUserFact.ColTiposIVA(0).Item(1)
                ElseIf tipoDato = CDatoFactura.ETipoDato.Base_Imponible_SuperReducido _
                OrElse tipoDato = CDatoFactura.ETipoDato.IVA_SuperReducido Then
                    strTipoIva = CUserFact.ColTiposIVA(0).Item(2)
                End If
                If Not strTipoIva Is Nothing Then
                    Return Me.Item(_nTipoImpuesto, strTipoIva)
                Else
                    For Each oDatosFact As CDatoFactura In m_ArrayDatosFactura
                        If oDatosFact.Tipo.idTipoDato = tipoDato Then
                            Return oDatosFact
                        End If
                    Next
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>Devuelve un objeto nDatosFact cuyo tipo de dato coincida con el pasado por parámetro.
        ''' </summary>
        ''' <param name="tipoDato">Tipo de dato de Factura</param>
        ''' <returns>Un objeto nDatosFact con el campo que coincide con el pasado por parámetros, en caso de no existir en la Colección
        ''' se devolverá un objeto nothing;</returns>
        Public Overloads Function Item(ByVal tipoDato As CTipoDato) As CDatoFactura
            Return Me.Item(tipoDato, Nothing)
        End Function

        ''' <summary>Obtiene el primer objeto nDatosFact del tipo indicado.
        ''' <para>En caso de que el Tipo fuera impuesto devolvería la primera base imponible o iva del primer tipo de iva
        ''' con soporte.</para>
        ''' <para>Solo se devolverá usando esta llamada el tipo de impuesto general, reducido o superiror por pantalla correspondiente.(el valor por parámetro nTipoImpuesto apoyará a _nTipoImpuesto del tipo impuesto con soporte que se necesiten)</para>
        ''' </summary>
        ''' <param name="tipoDato">Tipo de dato de Factura</param>
        ''' <returns>Un objeto nDatosFact con el campo que coincide con el pasado por parámetros, en caso de no existir en la Colección
        ''' el objeto nDatosFact pasado por parámetro se devolverá un objeto nothing;</returns>
        Public Overloads Function Item(ByVal tipoDato As CTipoDato, ByVal tipoIva As CTipoIva) As CDatoFactura
            If Not m_ArrayDatosFactura Is Nothing Then
                For Each oDatosFact As CDatoFactura In m_ArrayDatosFactura
                    If oDatosFact.Tipo.idTipoDato = tipoDato.idTipoDato Then
                        If tipoIva Is Nothing Then
                            Return oDatosFact
                        Else
                            If Not oDatosFact.TipoIva Is Nothing Then
                                ' Here rates are matched by their Tipo value, not by reference as
                                ' in Contains.
                                If oDatosFact.TipoIva.Tipo = tipoIva.Tipo Then
                                    Return oDatosFact
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>Obtiene el objeto nDatosFact cuyo identificador coincide con el pasado por argumentos; en caso de no existir el registro
        ''' se devolverá un objeto nothing.
        ''' </summary>
        ''' <param name="Indice">Indice nDatosFactand.idDato a buscar dentro de la colección de datos.</param>
        Public Overloads Function Item(ByVal Indice As Integer) As CDatoFactura
            If Not m_ArrayDatosFactura Is Nothing Then
                For Each oDatosFact As CDatoFactura In m_ArrayDatosFactura
                    If oDatosFact.IdDato = Indice Then
                        Return oDatosFact
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Copia los elementos de ColDatosFactura en la matriz indicada a partir de la posición indicada
        ''' </summary>
        ''' <param name="array">Array unidimensional de tipo DatosFacts al que se copian los elementos de la colección.</param>
        ''' <param name="arrayIndex">Índice basado en cero de la matriz en el que se inicia la copia</param>
        Public Overloads Sub CopyTo(ByVal array() As DLLCOM.CDatoFactura, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of CDatoFactura).CopyTo
            If Not m_ArrayDatosFactura Is Nothing Then
                Global.System.Array.Copy(m_ArrayDatosFactura, 0, array, arrayIndex, m_ArrayDatosFactura.Length)
            End If
        End Sub

        ''' <summary>
        ''' Obtiene un valor que indica si la colección es de sólo lectura
        ''' </summary>
        ''' <value></value>
        ''' <returns>Siempre False</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of CDatoFactura).IsReadOnly
            Get
                Return False
            End Get
        End Property

#End Region
#End Region

        Public Function CasoExcepcion(ByVal strExcepcion As String) As Integer
            ' Empty text maps to 0, and text found in Excepciones maps to its index. Any other
            ' text is kept and mapped to 500.
            If String.IsNullOrEmpty(strExcepcion) Then Return 0
            Dim indiceExcepcion As Integer = Array.IndexOf(Excepciones, strExcepcion)
            If indiceExcepcion > -1 Then Return indiceExcepcion
            m_UltimaExcepcion = strExcepcion
            Return 500
        End Function

        ''' <summary>
        ''' Obtiene el último mensaje de excepción producido al realizar una operación con los datos a interpretar.
        ''' </summary>
        '''<remarks>Leer esta propiedad implica su inicialización en cadena vacía "".
        ''' Ver más detalles en: <see cref="CUserFact.UltimaExcepcion">CUserFact.UltimaExcepcion</see></remarks>
        Public ReadOnly Property UltimaExcepcion() As String
            Get
                Try
                    ' The Finally runs after the return value is taken, so the message is returned
                    ' once and then cleared.
                    Return m_UltimaExcepcion
                Finally
                    m_UltimaExcepcion = ""
                End Try
            End Get
        End Property

        ''' <summary>Obtiene el texto de una excepción cuyo código se pasa por parámetro
        ''' <para>Los mensajes de error están locatizados por valores numéricos que se pasan por parámetros; las cadenas
        ''' asociadas se pueden traducir en los ficheros Resources del Proyecto</para>
        ''' </summary>
        ''' <param name="Codigo">Código de la excepción de la que se desea conocer su texto correspondiente</param>
        ''' <returns>Devuelve una dadena con la descripcion de la excepción cuyo código se ha pasado como parámetro</returns>
        Public Function CasoExcepcion(ByVal Codigo As Integer) As String
            ' 500 returns the kept text. Any other code indexes Excepciones directly, so it must
            ' lie between 0 and 6.
            If Codigo = 500 Then Return m_UltimaExcepcion
            Return Excepciones(Codigo)
        End Function

        Public Function Add(ByVal eTipoDato As CDatoFactura.ETipoDatoFactura, ByVal oValor As String) As CDatoFactura
            Return Add(CType(eTipoDato, CDatoFactura.ETipoDato), CDatoFactura.ETipoIntroduccion.Manual, CObj(oValor))
        End Function

        ''' <summary>
        ''' Añade el dato de factura indicado a la colección
        ''' </summary>
        ''' <param name="eTipoDato">Tipo de datos a introducir en la colección</param>
        ''' <remarks></remarks>
        Friend Function Add(ByVal eTipoDato As CDatoFactura.ETipoDato, ByVal eTipoIntroduccion As CDatoFactura.ETipoIntroduccion)
            Return Add(eTipoDato, eTipoIntroduccion, Nothing)
        End Function

        ''' <summary>
        ''' Añade el dato de factura indicado a la colección
        ''' </summary>
        ''' <param name="eTipoDato">Tipo de datos a introducir en la colección</param>
        ''' <param name="oValor">valor a introducir para ese tipo de datos</param>
        ''' <remarks></remarks>
        Friend Function Add(ByVal eTipoDato As CDatoFactura.ETipoDato, ByVal eTipoIntroduccion As CDatoFactura.ETipoIntroduccion, ByVal oValor As Object) As CDatoFactura
            If CUserFact.m_TiposDatos Is Nothing Then CUserFact.m_TiposDatos = New ColTiposDatos()
            Dim oTipoDato As CTipoDato
            Dim oTipoIVA As CTipoIva
            'Se comprueba si el tipo de Dato no se ha utilizado en el ejecutable aún, en este caso se
            'crea un tipo nuevo en la colección de tiposDatos, sino
            If Not CUserFact.m_TiposDatos.Contains(eTipoDato) Then
                Dim oNTipo As New CTipoDato(eTipoDato)
                CUserFact.m_TiposDatos.Add(oNTipo)
                If oNTipo.DatoCreado Then
                    Dim xmlTiposDatos As New ColTiposDatos
                    For Each oTipoDato In xmlTiposDatos
                        If oTipoDato.DatoCreado Then
                            If CUserFact.m_TiposDatos.Item(oTipoDato.enXML) Is Nothing Then
                                CUserFact.m_TiposDatos.Add(oTipoDato)
                            End If
                        End If
                    Next
                    CUserFact.m_TiposDatos.GuardarTiposDatos()
                End If
                oTipoDato = oNTipo
            Else
                oTipoDato = CUserFact.m_TiposDatos.Item(eTipoDato)
                'Buscando el impuesto con soporte de este tipo de dato que tiene esta compañia
                If oTipoDato.idTipoDato = 35 _
                Or oTipoDato.idTipoDato = 36 Then
                    ' Only base and tax types of the three known rates get a rate; any other
                    ' ETipoDato leaves oTipoIVA as Nothing.
                    Select Case eTipoDato
                        Case CDatoFactura.ETipoDato.Base_Imponible_General, CDatoFactura.ETipoDato.IVA_General
                            oTipoIVA = CUserFact.ColTiposIVA(0).Item(0)
                        Case CDatoFactura.ETipoDato.Base_Imponible_Reducido, CDatoFactura.ETipoDato.IVA_Reducido
                            oTipoIVA = CUserFact.ColTiposIVA(0).Item(1)
                        Case CDatoFactura.ETipoDato.Base_Imponible_SuperReducido, CDatoFactura.ETipoDato.IVA_SuperReducido
                            oTipoIVA = CUserFact.ColTiposIVA(0).Item(2)
                    End Select
                End If
            End If
            Dim RedimN As Integer = 0
            If Not m_ArrayDatosFactura Is Nothing Then RedimN = m_ArrayDatosFactura.Length
            ReDim Preserve m_ArrayDatosFactura(RedimN)
            m_ArrayDatosFactura(RedimN) = New CDatoFactura(Me, oTipoDato, eTipoIntroduccion, oTipoIVA)
            If Not m_ArrayDatosFactura(RedimN).Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.NoInterfiere Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf HaCambiadoValor
            ElseIf m_ArrayDatosFactura(RedimN).Tipo.idTipoDato = 4 Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf CambiarFecha
            ElseIf m_ArrayDatosFactura(RedimN).Tipo.idTipoDato = 15 Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf HaCambiadoTotal
            End If

            ' The new field and the first field of its TipoDatoRef type are linked both ways. For
            ' bases and taxes, only a field holding the same rate object qualifies.
            If m_ArrayDatosFactura(RedimN).Tipo.TipoDatoRef > -1 Then
                For Each oDF As CDatoFactura In m_ArrayDatosFactura
                    If oDF.Tipo.idTipoDato = m_ArrayDatosFactura(RedimN).Tipo.TipoDatoRef Then
                        If oDF.Tipo.idTipoDato = 35 _
                        OrElse oDF.Tipo.idTipoDato = 36 Then
                            If oDF.TipoIva Is m_ArrayDatosFactura(RedimN).TipoIva Then
                                m_ArrayDatosFactura(RedimN).AsignarDatoRef(oDF)
                                oDF.AsignarDatoRef(m_ArrayDatosFactura(RedimN))
                                Exit For
                            End If
                        Else
                            m_ArrayDatosFactura(RedimN).AsignarDatoRef(oDF)
                            oDF.AsignarDatoRef(m_ArrayDatosFactura(RedimN))
                            Exit For
                        End If
                    End If
                Next
            End If
            ' The value is set only after handlers and links exist, so the first value already
            ' goes through them.
            If Not oValor Is Nothing Then
                m_ArrayDatosFactura(RedimN).ponerValor(oValor, eTipoIntroduccion)
            End If
            Add = m_ArrayDatosFactura(RedimN)
        End Function

        ''' <summary>
        ''' Añade el dato de factura indicado a la colección 
        ''' </summary>
        ''' <param name="oTipoDato">Tipo de datos a introducir en la colección</param>
        ''' <param name="eTipoIntroduccion">Tipo de Introducción para el Tipo de datos</param>
        ''' <param name="oTipoIVA">Si el dato a indicar es una Base o una Cuota , se indicará cual es la tasa o tipo de iva que le corresponderia</param>
        ''' <remarks></remarks>
        Friend Function Add(ByVal oTipoDato As CTipoDato, ByVal eTipoIntroduccion As CDatoFactura.ETipoIntroduccion, ByVal oTipoIVA As CTipoIva) As CDatoFactura
            Dim RedimN As Integer = 0
            If Not m_ArrayDatosFactura Is Nothing Then RedimN = m_ArrayDatosFactura.Length
            ReDim Preserve m_ArrayDatosFactura(RedimN)
            m_ArrayDatosFactura(RedimN) = New DLLCOM.CDatoFactura(Me, oTipoDato, eTipoIntroduccion, oTipoIVA)
            If Not m_ArrayDatosFactura(RedimN).Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.NoInterfiere Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf HaCambiadoValor
            ElseIf m_ArrayDatosFactura(RedimN).Tipo.idTipoDato = 4 Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf CambiarFecha
            ElseIf m_ArrayDatosFactura(RedimN).Tipo.idTipoDato = 15 Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf HaCambiadoTotal
            End If
            Return m_ArrayDatosFactura(RedimN)
        End Function


        ''' <summary>
        ''' Añade el campo de factura indicado como tipo de Dato a la colección de la factura.
        ''' </summary>
        ''' <param name="oTipoDato">Tipo de datos a introducir en la colección</param>
        ''' <param name="eTipoIntroduccion">Tipo de Introducción para el Tipo de datos</param>
        ''' <param name="oValor">valor del objeto a introducir en la colección</param>
        ''' <remarks></remarks>
        Friend Function Add(ByVal oTipoDato As CTipoDato, ByVal eTipoIntroduccion As CDatoFactura.ETipoIntroduccion, ByVal oValor As Object) As CDatoFactura
            Dim RedimN As Integer = 0
            If Not m_ArrayDatosFactura Is Nothing Then RedimN = m_ArrayDatosFactura.Length
            ReDim Preserve m_ArrayDatosFactura(RedimN)
            m_ArrayDatosFactura(RedimN) = New DLLCOM.CDatoFactura(Me, oTipoDato, eTipoIntroduccion, Nothing, Nothing, oValor)
            If Not m_ArrayDatosFactura(RedimN).Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.NoInterfiere Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf HaCambiadoValor
            ElseIf m_ArrayDatosFactura(RedimN).Tipo.idTipoDato = 4 Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf CambiarFecha
            ElseIf m_ArrayDatosFactura(RedimN).Tipo.idTipoDato = 15 Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf HaCambiadoTotal
            End If
            Return m_ArrayDatosFactura(RedimN)
        End Function

        ''' <summary>
        ''' Añade el campo de factura indicado como xml recibido a la colección
        ''' </summary>
        ''' <param name="xml">Campo de Factura a agregar a la colección</param>
        ''' <remarks></remarks>
        Friend Function Add(ByVal xml As System.Xml.XmlNode) As CDatoFactura
            Dim RedimN As Integer = 0
            If Not m_ArrayDatosFactura Is Nothing Then RedimN = m_ArrayDatosFactura.Length
            ReDim Preserve m_ArrayDatosFactura(RedimN)
            m_ArrayDatosFactura(RedimN) = New DLLCOM.CDatoFactura(Me, xml)
            If Not m_ArrayDatosFactura(RedimN).Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.NoInterfiere Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf HaCambiadoValor
            ElseIf m_ArrayDatosFactura(RedimN).Tipo.idTipoDato = 4 Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf CambiarFecha
            ElseIf m_ArrayDatosFactura(RedimN).Tipo.idTipoDato = 15 Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf HaCambiadoTotal
            End If
            Return m_ArrayDatosFactura(RedimN)
        End Function

        Friend Sub Add(ByVal oTipoDato As CTipoDato, ByVal eTipoIntroduccion As CDatoFactura.ETipoIntroduccion, ByVal oTipoIva As CTipoIva, ByVal oRefDato As CDatoFactura, ByVal oValor As Object)
            Dim RedimN As Integer = 0
            If Not m_ArrayDatosFactura Is Nothing Then RedimN = m_ArrayDatosFactura.Length
            ReDim Preserve m_ArrayDatosFactura(RedimN)
            m_ArrayDatosFactura(RedimN) = New DLLCOM.CDatoFactura(Me, oTipoDato, eTipoIntroduccion, oTipoIva, oRefDato, oValor)
            If Not m_ArrayDatosFactura(RedimN).Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.NoInterfiere Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf HaCambiadoValor
            ElseIf m_ArrayDatosFactura(RedimN).Tipo.idTipoDato = 4 Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf CambiarFecha
            ElseIf m_ArrayDatosFactura(RedimN).Tipo.idTipoDato = 15 Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf HaCambiadoTotal
            End If
        End Sub

        Friend Sub Add(ByVal oTipoDato As CTipoDato, ByVal oTipoIva As CTipoIva, ByVal oRefDato As Object, ByVal oValor As Object)
            Dim RedimN As Integer = 0
            If Not m_ArrayDatosFactura Is Nothing Then RedimN = m_ArrayDatosFactura.Length
            ReDim Preserve m_ArrayDatosFactura(RedimN)
            m_ArrayDatosFactura(RedimN) = New DLLCOM.CDatoFactura(Me, oTipoDato, CDatoFactura.ETipoIntroduccion.Manual, oTipoIva, CType(oRefDato, CDatoFactura), oValor)
            If Not m_ArrayDatosFactura(RedimN).Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.NoInterfiere Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf HaCambiadoValor
            ElseIf m_ArrayDatosFactura(RedimN).Tipo.idTipoDato = 4 Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf CambiarFecha
            ElseIf m_ArrayDatosFactura(RedimN).Tipo.idTipoDato = 15 Then
                AddHandler m_ArrayDatosFactura(RedimN).HaCambiadoValor, AddressOf HaCambiadoTotal
            End If
        End Sub


        ''' <summary>
        ''' Añade el dato a una nueva posición de la colección,
        ''' para poder asignar a cualquier campo El Valor indicado como parámetro para el tipo de dato
        ''' </summary>
        ''' <param name="oTipoDato">Nuevo Tipo de Dato a introducir</param>
        ''' <param name="oValor">Valor del Tipo de Dato a incluir en la colección</param>
        ''' <remarks></remarks>
        Sub Add(ByVal oTipoDato As CTipoDato, ByVal oValor As String)
            Dim RedimN As Integer = 0
            Dim _oValor As Object = oValor
            If Not m_ArrayDatosFactura Is Nothing Then RedimN = m_ArrayDatosFactura.Length
            ReDim Preserve m_ArrayDatosFactura(RedimN)
            ' No change handler is attached to a field added through this overload, so its changes
            ' trigger no check.
            m_ArrayDatosFactura(RedimN) = New CDatoFactura(Me, oTipoDato, CDatoFactura.ETipoIntroduccion.Manual, _oValor)
        End Sub

        ''' <summary>
        ''' Evento que registra las principales actividades a realizar cuando el valor del campo Fecha ha cambiado
        ''' 1- Actualiza el periodo de la factura si no se ha introducido manualmente
        ''' 2- Actualiza las etiquetas de los datos con tipo de IVA y elimina los registros de IVA de la factura
        ''' 3- Si procede, comprueba la factura y muestra los errores producidos
        ''' </summary>
        ''' <param name="datoFecha"></param>
        Friend Sub CambiarFecha(ByVal datoFecha As CDatoFactura)
            If Not bActivaAutoCorreccion Then Return
            Dim bValorCambia As Boolean, FechaRota As Date
            ' Nothing happens unless the new value parses as a date.
            bValorCambia = Not (datoFecha Is Nothing OrElse datoFecha.Valor Is Nothing) AndAlso DateTime.TryParse(datoFecha.Valor, FechaRota)
            Dim bComprobar As Boolean

            If bValorCambia Then
                If DateTime.TryParse(datoFecha.Valor, FechaRota) Then
                    For Each oDF As CDatoFactura In m_ArrayDatosFactura
                        ' The period field (type 24) becomes "month,year" when it has a zone or a
                        ' value and is either empty or not typed by hand. For example, month 3
                        ' gives "3," followed by the year.
                        If oDF.Tipo.idTipoDato = 24 Then
                            If Not oDF.ZonaRef Is Nothing OrElse Not oDF.Valor Is Nothing Then
                                If oDF.Valor Is Nothing OrElse oDF.TipoIntroduccion <> CDatoFactura.ETipoIntroduccion.Manual Then
                                    oDF.cambiarValor(DateTime.Parse(datoFecha.Valor).Month & "," & DateTime.Parse(datoFecha.Valor).Year, CDatoFactura.ETipoIntroduccion.Automatico)
                                End If
                            End If
                        End If
                        Try
                            ' Every field with a rate gets its label refreshed for the new date.
                            ' The invoice's tax records are deleted once for each such field.
                            If Not oDF.TipoIva Is Nothing Then
                                oDF.CambiarLebel(datoFecha.Valor)
                                If Not Factura Is Nothing Then
                                    Factura.EliminarRegistrosIVA()
                                End If
                            End If
                        Finally
                        End Try
                        Dim Bifechas As Boolean
                        ' With LeerImporte 0, any checked field asks for a check. With 1, it asks
                        ' only when the date's year differs from AnyoCurso. Any other value never
                        ' asks.
                        If oDF.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.NoInterfiere Then
                            Bifechas = False
                        ElseIf CUserFact.m_Configuracion.LeerImporte = 0 Then
                            Bifechas = True
                        ElseIf CUserFact.m_Configuracion.LeerImporte = 1 Then
                            Bifechas = DateTime.Parse(datoFecha.Valor).Year <> CUserFact.m_Configuracion.AnyoCurso
                        Else
                            Bifechas = False
                        End If
                        If Bifechas Then bComprobar = True
                    Next
                End If

                If bComprobar Then
                    If M_Global.bMostrarFechaError Then
                        Try
                            If Not bRealizandoOCR Then
                                Dim NC As Integer = ComprobarFactura()
                                ' Only codes 1 to 4 and 6 are added to the messages; 0, 5 and 500
                                ' are not.
                                If (NC > 0 AndAlso NC < 5) OrElse NC = 6 Then
                                    CUserFact.MensajesError = "Salida Comprobar Factura: " & vbCrLf & CasoExcepcion(NC) & vbCrLf & CUserFact.MensajesError
                                    CambiarPosibilidadMostrar()
                                End If

                            End If
                        Finally
                            ' Runs even when the check was skipped during OCR. With
                            ' AdvertenciasOCR set to 1, errors are shown after every date change
                            ' that asked for a check.
                            If CUserFact.m_Configuracion.AdvertenciasOCR = 1 Then
                                MostrarErrores()
                            End If
                        End Try
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Evento que realiza las acciones típicas a realizar cuando ha canmbiado el valor de un campo:
        ''' comprobar los datos contables de la factura
        ''' </summary>
        ''' <param name="nuevoValor">Nuevo Valor del campo</param>
        ''' <remarks></remarks>
        Friend Sub HaCambiadoValor(ByVal nuevoValor As CDatoFactura)
            ' Changes typed by hand always reach the check. Other changes are ignored when
            ' auto-correction is off, or when LeerImporte is 1 with a course year set. No check
            ' runs during OCR.
            If (Not bActivaAutoCorreccion OrElse (CUserFact.m_Configuracion.LeerImporte = 1 AndAlso CUserFact.m_Configuracion.AnyoCurso > 0)) AndAlso Not nuevoValor.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Manual Then Exit Sub
            If Not bRealizandoOCR Then
                ComprobarFactura(False)
            End If
        End Sub

        ''' <summary>
        ''' Evento que resume las acciones típicas a realizar cuando el tipo de dato indicado ha cambiado su valor por otro
        ''' distinto
        ''' 1- Se han realizado los calculos de este dato y sus derivados.
        ''' </summary>
        ''' <param name="nuevoValor">Nuevo Valor asignado al dato</param>
        ''' <remarks>Al realizar una modificación manual o por OCR en el total ( tipo = 15)
        ''' Se realiza un reprorateo de las bases imponibles para recalcular sus valores '''</remarks>
        Friend Sub HaCambiadoTotal(ByVal nuevoValor As CDatoFactura)
            ' Skipped under the same settings as HaCambiadoValor, but here it makes no difference
            ' how the total was entered.
            If Not bActivaAutoCorreccion OrElse (CUserFact.m_Configuracion.LeerImporte = 1 AndAlso CUserFact.m_Configuracion.AnyoCurso > 0) Then Exit Sub
            Dim dBasesTotales As Double = 0
            Dim oDTotal As CDatoFactura
            Dim bBasesManuales As Boolean
            Dim bHayBase As Boolean
            Dim dFechaFactura As Date = FechaFactura()
            Dim bOCRYaEnCurso As Boolean = bRealizandoOCR
            For Each oDF As CDatoFactura In m_ArrayDatosFactura
                If oDF.Tipo.idTipoDato = 15 Then
                    oDTotal = oDF
                End If
                If oDF.Tipo.idTipoDato = 35 Then
                    ' A base typed by hand, or a second base (bHayBase already set), counts as
                    ' manual. The total is therefore spread only when there is at most one base
                    ' and it was not typed by hand.
                    If oDF.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Manual OrElse bHayBase Then
                        bBasesManuales = True
                        Exit For
                    End If
                    dBasesTotales += (oDF.TipoIva.Valor(dFechaFactura) + 100)
                    bHayBase = True
                ElseIf (oDF.Tipo.idTipoDato = 36 AndAlso oDF.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Manual) _
                OrElse (oDF.Tipo.tipoComprobacion <> CTipoDato.ETipoComprobacion.NoInterfiere AndAlso oDF.TipoIva Is Nothing) Then
                    ' A tax typed by hand, or any checked amount without a rate, leaves every base
                    ' as it is.
                    bBasesManuales = True
                    Exit For
                End If
            Next
            If Not bBasesManuales Then
                ' The total is spread only when it has a value and was typed by hand, or was read
                ' by OCR after the OCR pass has ended.
                If (oDTotal.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Manual OrElse (oDTotal.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.OCR AndAlso Not bRealizandoOCR)) AndAlso Not oDTotal.Valor Is Nothing Then
                    For Each oDF As CDatoFactura In m_ArrayDatosFactura
                        If oDF.Tipo.idTipoDato = 35 Then
                            If Not oDF.Valor Is Nothing Then
                                Dim dNBase As Double = 0
                                Try
                                    ' The rate factor cancels, so each base becomes Total × 100 /
                                    ' dBasesTotales. A second base stops the loop above, so
                                    ' dBasesTotales is a single (rate + 100). For example, a
                                    ' total of 121 at rate 21 gives 121 × 100 / 121 = 100.
                                    dNBase = ((((oDF.TipoIva.Valor(dFechaFactura) + 100) * oDTotal.Valor) / dBasesTotales) * 100) / (oDF.TipoIva.Valor(dFechaFactura) + 100)
                                    Dim dValorActual As Double
                                    ' A base is rewritten only if it is empty, is not numeric, or
                                    ' lies more than 0.05 from the new figure. Rounding
                                    ' differences therefore fire no change events.
                                    If oDF.Valor Is Nothing OrElse Not Double.TryParse(oDF.Valor, dValorActual) OrElse System.Math.Abs(dNBase - Double.Parse(oDF.Valor)) > 0.05 Then
                                        Try
                                            If Not bOCRYaEnCurso Then
                                                ' Raising bRealizandoOCR while the base changes
                                                ' keeps HaCambiadoValor from running a full check
                                                ' for it. bOCRYaEnCurso restores the earlier state, so an
                                                ' OCR pass already running keeps its flag. A single
                                                ' check follows after the loop.
                                                bRealizandoOCR = True
                                            End If
                                            oDF.cambiarValor(dNBase, CDatoFactura.ETipoIntroduccion.Calculo)
                                        Catch
                                        Finally
                                            If Not bOCRYaEnCurso Then
                                                bRealizandoOCR = False
                                            End If
                                        End Try
                                    End If
                                Catch
                                End Try
                            End If
                        End If
                    Next

                    ComprobarFactura(False)
                End If
            End If
        End Sub

        Friend Function ComprobarFactura() As Integer
            Return ComprobarFactura(False)
        End Function
        ''' <summary>
        ''' Funcion que compueba si el Importe TOtal de la Factura concuerda con el sumatorio de las Bases Imponiblesy cuotas
        ''' Devuelve 0 si no hay Problema.
        ''' Devuelve 1 si No han introducido ningun dato
        ''' Devuelve 2 si El Sumatoria y el Importe Total no concuerda
        ''' Devuelve 3 Si No ha introducido el número de documento
        ''' Devuelve 4 Si No ha introducido la fecha de Factura
        ''' </summary>
        ''' <remarks></remarks>
        Friend Function ComprobarFactura(ByVal bRecalcular As Boolean) As Integer
            Return ComprobarFactura(False, False)
        End Function


        ''' <summary>
        ''' Comprueba los datos e importes de la Factura vigente realizando un balance entre suma de Bases Imponibles +  cuota de Iva 
        ''' así como contrasta el Total de la Factura
        ''' </summary>
        ''' <param name="bRecalcular">Indica que no se cuestiona el cambio de formulas el motivo de la llamada a la función.</param>
        ''' <param name="AdvAutoCorregido">Indíca que se avisará del problema y se corregirá automáticamente si es posible.</param>
        ''' <returns>0 Si no hay problema
        ''' 1 Si No hay Datos
        ''' 2 Si el sumatorio de bases imponbles + imp de iva no concuerda con el total 
        ''' 3 Si no hay número de documento
        ''' 4 Si no hay fecha de Factura
        ''' 5 Si concuerdan datos pero se han ajustado parámetros
        ''' 6 DAtos no confirmados
        ''' 500 Si se ha producido una excepción</returns>
        ''' <remarks></remarks>
        Friend Function ComprobarFactura(ByVal bRecalcular As Boolean, ByVal AdvAutoCorregido As Boolean) As Integer
            ' With auto-correction off, every check reports 0.
            If Not bActivaAutoCorreccion Then Return 0
            ' Re-entry guard: a check started while another is running returns 0 instead of
            ' recursing through change events.
            If bComprobandoFactura Then Return 0
            Dim _Estado As Integer = 0
            ' Messages from the previous check are discarded. This run appends one line per field:
            ' extended text, a tab, then the field's exception.
            If CUserFact.MensajesError.Length > 0 Then CUserFact.MensajesError = ""
            Dim oDatoTotal As CDatoFactura
            Dim bhayFecha As Boolean
            Dim bHayNumDocumento As Boolean
            Dim bSumatorio As Boolean
            Dim oDFCambiar As CDatoFactura
            Dim bComprobaciones As Boolean
            Try
                bComprobandoFactura = True
                If m_ArrayDatosFactura Is Nothing Then
                    _Estado = 1
                Else
                    Dim dSumatorio As Double = 0
                    Dim dTotal As Double = 0
                    Dim nVecesBIVariante As Integer = 0
                    Dim nIvasBaseIndefinidas As Integer = 0
                    For Each oDF As CDatoFactura In m_ArrayDatosFactura
                        'Aumentar el sumatorio en caso de que sea un Contador de importe Normal
                        If oDF.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda AndAlso oDF.refDato = -1 AndAlso Not oDF.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.NoInterfiere Then
                            ' An empty or zero amount in a manual zone counts as undefined. The
                            ' last one found is kept in oDFCambiar.
                            If oDF.Valor Is Nothing OrElse oDF.Valor = 0 Then
                                If Not oDF.ZonaRef Is Nothing AndAlso oDF.ZonaRef.Tipo = CZona.ETipoZona.ZonaManual Then
                                    nIvasBaseIndefinidas += 1
                                    oDFCambiar = oDF
                                End If
                            Else
                                If oDF.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Suma Then
                                    bComprobaciones = True
                                    Dim dIv As Double
                                    If Double.TryParse(oDF.Valor, dIv) Then
                                        dSumatorio += dIv
                                    End If
                                End If
                                If oDF.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Resta Then
                                    bComprobaciones = True
                                    Dim dIv As Double
                                    If Double.TryParse(oDF.Valor, dIv) Then
                                        dSumatorio -= dIv
                                    End If
                                End If
                            End If
                        End If
                        If oDF.Tipo.idTipoDato = 15 Then
                            oDatoTotal = oDF
                        End If
                        If oDF.Tipo.idTipoDato = 0 Then
                            bHayNumDocumento = True
                        End If
                        If oDF.Tipo.idTipoDato = 4 Then
                            If Not oDF.Valor Is Nothing Then
                                bhayFecha = True
                            End If
                        End If
                        If oDF.Tipo.idTipoDato = 35 Then
                            nVecesBIVariante += 1
                        End If
                    Next
                    ' With more than one base, the typed total is never passed to the tax and base
                    ' calculations.
                    If nVecesBIVariante > 1 Then
                        bSumatorio = True
                    End If
                    If (Not oDatoTotal Is Nothing) Then
                        For Each oDF As CDatoFactura In m_ArrayDatosFactura
                            If oDF.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda AndAlso _
                                Not oDF.DatoReferencia Is Nothing AndAlso _
                                oDF.DatoReferencia Is oDatoTotal Then
                                Dim resCalculo As Integer
                                Try
                                    resCalculo = oDF.Calcular()
                                    ' Result codes 2 and 3 are reported only when AdvAutoCorregido
                                    ' is set, and then give 5. Any other positive result gives 6.
                                    ' A later field overwrites the code left by an earlier one.
                                    If resCalculo > 0 AndAlso resCalculo <> 2 AndAlso resCalculo <> 3 _
                                    OrElse ((resCalculo = 2 OrElse resCalculo = 3) AndAlso AdvAutoCorregido) Then
                                        CUserFact.MensajesError = CUserFact.MensajesError & oDF.Tipo.TextoExtendido & vbTab & oDF.UltimaExcepcion & vbCrLf
                                        If (resCalculo = 2 OrElse resCalculo = 3) AndAlso AdvAutoCorregido Then
                                            _Estado = 5

                                        Else

                                            _Estado = 6
                                        End If
                                    End If
                                Catch
                                End Try
                                If oDF.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Suma Then
                                    bComprobaciones = True
                                    Dim dIv As Double
                                    If Double.TryParse(oDF.Valor, dIv) Then
                                        dSumatorio += dIv
                                    End If
                                End If
                                If oDF.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Resta Then
                                    bComprobaciones = True
                                    Dim dIv As Double
                                    If Double.TryParse(oDF.Valor, dIv) Then
                                        dSumatorio -= dIv
                                    End If
                                End If
                            End If
                        Next
                    End If


                    ' dTotal is taken before taxes and bases are added. Their Calcular calls
                    ' therefore see only unlinked amounts and amounts linked to the total.
                    dTotal = dSumatorio
                    ' Taxes are recalculated before bases. Both add their result to dSumatorio
                    ' only when their check type is Suma.
                    For Each oDF As CDatoFactura In m_ArrayDatosFactura
                        If oDF.Tipo.idTipoDato = 36 Then
                            If Not oDF.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Manual Then
                                Try
                                    ' The total is handed to Calcular only when it is neither
                                    ' Calculo nor Automatico and there is at most one base.
                                    ' Otherwise Calcular works from dTotal alone.
                                    Dim _oDT As Object = Nothing
                                    If Not oDatoTotal Is Nothing Then
                                        If oDatoTotal.TipoIntroduccion <> CDatoFactura.ETipoIntroduccion.Calculo _
                                        AndAlso oDatoTotal.TipoIntroduccion <> CDatoFactura.ETipoIntroduccion.Automatico AndAlso Not bSumatorio Then _oDT = oDatoTotal.Valor
                                    End If
                                    Dim resCalculo As Integer = oDF.Calcular(_oDT, dTotal)
                                    If resCalculo > 0 AndAlso resCalculo <> 2 AndAlso resCalculo <> 3 _
                                    OrElse ((resCalculo = 2 OrElse resCalculo = 3) AndAlso AdvAutoCorregido) Then
                                        CUserFact.MensajesError = CUserFact.MensajesError & oDF.Tipo.TextoExtendido & vbTab & oDF.UltimaExcepcion & vbCrLf
                                        If (resCalculo = 2 OrElse resCalculo = 3) AndAlso AdvAutoCorregido Then
                                            _Estado = 5
                                        Else
                                            _Estado = 6
                                        End If
                                    End If
                                Catch
                                End Try
                            End If
                            If oDF.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Suma Then
                                bComprobaciones = True
                                Dim dIv As Double
                                If Double.TryParse(oDF.Valor, dIv) Then
                                    dSumatorio += dIv
                                End If
                            End If
                        End If
                    Next
                    For Each oDF As CDatoFactura In m_ArrayDatosFactura
                        If oDF.Tipo.idTipoDato = 35 Then
                            If Not oDF.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Manual Then
                                'Controlando que no calcula mas de lo que se le indican los parámetros del programa
                                Try
                                    Dim _oDT As Object = Nothing
                                    If Not oDatoTotal Is Nothing Then
                                        If oDatoTotal.TipoIntroduccion <> CDatoFactura.ETipoIntroduccion.Calculo _
                                        AndAlso oDatoTotal.TipoIntroduccion <> CDatoFactura.ETipoIntroduccion.Automatico AndAlso Not bSumatorio Then _oDT = oDatoTotal.Valor
                                    End If
                                    Dim resCalculo As Integer = oDF.Calcular(_oDT, dTotal)
                                    If resCalculo > 0 AndAlso resCalculo <> 2 AndAlso resCalculo <> 3 _
                                    OrElse ((resCalculo = 2 OrElse resCalculo = 3) AndAlso AdvAutoCorregido) Then
                                        CUserFact.MensajesError = CUserFact.MensajesError & oDF.Tipo.TextoExtendido & vbTab & oDF.UltimaExcepcion & vbCrLf
                                        If (resCalculo = 2 OrElse resCalculo = 3) AndAlso AdvAutoCorregido Then
                                            _Estado = 5
                                        Else
                                            _Estado = 6
                                        End If
                                    End If
                                Catch ex As Exception
                                    M_Global.Log(ex.ToString)
                                End Try
                            End If
                            If oDF.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Suma Then
                                bComprobaciones = True
                                Dim dIv As Double
                                If Double.TryParse(oDF.Valor, dIv) Then
                                    dSumatorio += dIv
                                End If
                            End If
                        End If
                    Next
                    ' Handles the remaining linked amounts that have a percentage. Bases, taxes
                    ' and amounts linked to the total were handled above.
                    For Each oDF As CDatoFactura In m_ArrayDatosFactura
                        If oDF.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda AndAlso Not oDF.refDato = -1 Then
                            If Not oDatoTotal Is Nothing AndAlso oDatoTotal.IdDato = oDF.refDato Then
                                Continue For
                            End If
                            If oDF.Tipo.Porcentaje <> "-1" AndAlso oDF.Tipo.idTipoDato <> 35 AndAlso Not oDF.Tipo.idTipoDato = 36 Then
                                Try
                                    Dim _oDT As Object = Nothing
                                    If Not oDatoTotal Is Nothing Then _oDT = oDatoTotal.Valor
                                    Dim resCalculo As Integer = oDF.Calcular(_oDT)
                                    If resCalculo > 0 AndAlso resCalculo <> 2 AndAlso resCalculo <> 3 _
                                    OrElse ((resCalculo = 2 OrElse resCalculo = 3) AndAlso AdvAutoCorregido) Then
                                        CUserFact.MensajesError = CUserFact.MensajesError & oDF.Tipo.TextoExtendido & vbTab & oDF.UltimaExcepcion & vbCrLf
                                        If (resCalculo = 2 OrElse resCalculo = 3) AndAlso AdvAutoCorregido Then
                                            _Estado = 5
                                        Else
                                            _Estado = 6
                                        End If
                                    End If
                                Catch
                                End Try
                                If oDF.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Suma Then
                                    bComprobaciones = True
                                    Dim dIv As Double
                                    If Double.TryParse(oDF.Valor, dIv) Then
                                        dSumatorio += dIv
                                    End If
                                End If
                                If oDF.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Resta Then
                                    bComprobaciones = True
                                    Dim dIv As Double
                                    If Double.TryParse(oDF.Valor, dIv) Then
                                        dSumatorio -= dIv
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' Without a total, 0 is returned here, so a missing document number or date is
                    ' not reported either.
                    If oDatoTotal Is Nothing Then
                        Return 0
                    Else
                        Dim dOT As Double = 0
                        Dim dTolerancia As Double = 0
                        If Not oDatoTotal.TipoIntroduccion = CDatoFactura.ETipoIntroduccion.Calculo Then
                            ' Tolerance is 0.02 when the total was read or typed, and zero when it
                            ' was calculated. For example, a total of 121.00 against a sum of
                            ' 120.99 passes unless the total is Calculo.
                            dTolerancia = 0.02
                        End If
                        Double.TryParse(oDatoTotal.Valor, dOT)
                        ' Only when exactly one amount in a manual zone is empty is it
                        ' recalculated from the total and the running sum. With two or more, none
                        ' is filled and the difference stays.
                        If nIvasBaseIndefinidas = 1 Then
                            Dim resCalculo As Integer = oDFCambiar.Calcular(dOT, dSumatorio)
                            If resCalculo > 0 AndAlso resCalculo <> 2 AndAlso resCalculo <> 3 _
                            OrElse ((resCalculo = 2 OrElse resCalculo = 3) AndAlso AdvAutoCorregido) Then
                                CUserFact.MensajesError = CUserFact.MensajesError & oDFCambiar.Tipo.TextoExtendido & vbTab & oDFCambiar.UltimaExcepcion & vbCrLf
                                If (resCalculo = 2 OrElse resCalculo = 3) AndAlso AdvAutoCorregido Then
                                    _Estado = 5
                                Else
                                    _Estado = 6
                                End If
                            End If
                            If oDFCambiar.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Suma Then
                                Dim dBI As Double
                                If Double.TryParse(oDFCambiar.Valor, dBI) Then
                                    ' A type 11 amount whose result is 0, or whose result would
                                    ' bring the sum to exactly 0, is set to 0 and left out of the
                                    ' sum.
                                    If (dSumatorio + dBI = 0 Or dBI = 0) AndAlso oDFCambiar.Tipo.idTipoDato = 11 Then
                                        dBI = 0
                                        oDFCambiar.cambiarValor(dBI, CDatoFactura.ETipoIntroduccion.Calculo)
                                    Else
                                        dSumatorio += dBI
                                    End If
                                End If
                            End If
                            If oDFCambiar.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Resta Then
                                Dim dBI As Double
                                If Double.TryParse(oDFCambiar.Valor, dBI) Then
                                    dSumatorio -= dBI
                                End If
                            End If


                        End If
                        If bComprobaciones Then
                            If Math.Abs(dOT - dSumatorio) > dTolerancia Then

                                ' This reduces to: bForzarCambios is set, or the total is already
                                ' Calculo, or the total came neither by hand nor through the ERP
                                ' and either AutoCorregir is 1 or bCambiarSiOCRo is set. Otherwise
                                ' the mismatch is reported as code 2.
                                If Not (Not bForzarCambios AndAlso oDatoTotal.TipoIntroduccion <> CDatoFactura.ETipoIntroduccion.Calculo) OrElse _
                                    (oDatoTotal.TipoIntroduccion <> CDatoFactura.ETipoIntroduccion.Manual AndAlso oDatoTotal.TipoIntroduccion <> CDatoFactura.ETipoIntroduccion.ATravesERP _
                                AndAlso (CUserFact.m_Configuracion.AutoCorregir = 1 OrElse bCambiarSiOCRo)) Then
                                    ' Any check reached from this change returns 0 at once,
                                    ' because bComprobandoFactura is still set.
                                    oDatoTotal.cambiarValor(dSumatorio, CDatoFactura.ETipoIntroduccion.Calculo)
                                    ' Setting 0 here replaces any 5 or 6 recorded by the
                                    ' recalculations above.
                                    _Estado = 0
                                Else
                                    _Estado = 2
                                End If
                            End If
                        Else
                            _Estado = 0
                        End If
                    End If

                    ' The document number is checked before the date, so 3 wins over 4, and both
                    ' override any earlier code. bHayNumDocumento needs only a field of type 0 to
                    ' be present, with or without a value.
                    If Not bHayNumDocumento Then
                        _Estado = 3
                        ' GoTo leaves the Try block, and the Finally still clears
                        ' bComprobandoFactura.
                        GoTo RetornoSalida
                    End If
                    If Not bhayFecha Then
                        _Estado = 4
                        GoTo RetornoSalida
                    End If
                End If

                m_UltimaExcepcion = Excepciones(_Estado)
                Return _Estado
            Catch ex As Exception
                m_UltimaExcepcion = ex.Message
                Return 500
            Finally
                bComprobandoFactura = False
            End Try
RetornoSalida:
            m_UltimaExcepcion = Excepciones(_Estado)
            Return _Estado
        End Function


        Friend Function DatoSumatorio() As Double
            Return DatoSumatorio(Nothing)
        End Function

        ''' <summary>
        ''' DEvuelve el sumatorio de todos los datos introducidos en la factura
        ''' Devuelvde el importe total de bases y cuotas introducidas
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function DatoSumatorio(ByVal TipoIVA As CTipoIva) As Double
            Dim oDTotal As CDatoFactura
            Dim dSumatorio As Double = 0
            Try
                For Each oDF As CDatoFactura In m_ArrayDatosFactura
                    If oDF.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda AndAlso oDF.refDato = -1 Then
                        If oDF.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Suma Then
                            Dim dIv As Double
                            If Double.TryParse(oDF.Valor, dIv) Then
                                dSumatorio += dIv
                            End If
                        End If
                        If oDF.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Resta Then
                            Dim dIv As Double
                            If Double.TryParse(oDF.Valor, dIv) Then
                                dSumatorio -= dIv
                            End If
                        End If
                    End If
                    ' Bases and taxes are added unless their rate is the one passed. With Nothing
                    ' passed, only those that have a rate are added.
                    If oDF.Tipo.idTipoDato = 35 OrElse oDF.Tipo.idTipoDato = 36 Then
                        If Not oDF.TipoIva Is TipoIVA Then
                            Dim dIv As Double
                            If Double.TryParse(oDF.Valor, dIv) Then
                                dSumatorio += dIv
                            End If
                        End If
                    End If
                    If oDF.Tipo.idTipoDato = 15 Then
                        oDTotal = oDF
                    End If
                Next
                ' Amounts linked to the total are recalculated first and then added or subtracted
                ' by their check type.
                If Not oDTotal Is Nothing Then
                    For Each oDF As CDatoFactura In m_ArrayDatosFactura
                        If oDF.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda AndAlso _
                            oDF.refDato <> -1 Then
                            If oDF.refDato = oDTotal.IdDato Then
                                Try
                                    Dim resCalculo As Integer = oDF.Calcular()
                                Catch
                                End Try
                                If oDF.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Suma Then
                                    Dim dIv As Double
                                    If Double.TryParse(oDF.Valor, dIv) Then
                                        dSumatorio += dIv
                                    End If
                                End If
                                If oDF.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.Resta Then
                                    Dim dIv As Double
                                    If Double.TryParse(oDF.Valor, dIv) Then
                                        dSumatorio -= dIv
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                ' Errors are logged, and the sum gathered so far is returned.
                M_Global.Log(ex.ToString)
            End Try
            Return dSumatorio
        End Function


        Friend Function FechaFactura() As Date
            Try
                For Each oDato As CDatoFactura In m_ArrayDatosFactura
                    If oDato.Tipo.idTipoDato = 4 Then
                        ' Only a Date value counts, and the first date field decides. Without one,
                        ' Nothing (Date.MinValue) is returned. Today is returned only when the
                        ' loop throws, as with a collection whose array is Nothing.
                        If Not oDato.Valor Is Nothing AndAlso TypeOf oDato.Valor Is Date Then
                            Return oDato.Valor
                        Else : Exit For
                        End If
                    End If
                Next
            Catch
                Return Today
            End Try
            Return Nothing
        End Function

        Friend Function CantidadBases() As Integer
            Dim n As Integer = 0
            For Each oDTFact As CDatoFactura In m_ArrayDatosFactura
                ' AndAlso binds before OrElse: this counts bases plus every checked amount field,
                ' each field once.
                If oDTFact.Tipo.idTipoDato = 35 _
OrElse oDTFact.Tipo.tipoValor = CTipoDato.ETipoValor.Moneda AndAlso Not oDTFact.Tipo.tipoComprobacion = CTipoDato.ETipoComprobacion.NoInterfiere Then
                    n += 1
                End If

            Next
            Return n
        End Function

#Region "Enumerations"
        ''' <summary>
        ''' Centraliza la gestión de acceso a los datos de un colección de datos factura
        ''' </summary>
        <ComClass("C1AC3FE2-88C4-482e-B268-D4EE46CD5CE0", "FE3F5429-0588-4806-BF8C-26E27CC352DB", "D7F5C828-6EDB-4290-830B-BB9823DDFA51")>
        Public Class CEnumerador_DatosFactura
            Implements System.Collections.Generic.IEnumerator(Of CDatoFactura)

            'Almacena una lista con todos los objetos CDatoFactura
            Private m_TodosDatosFactura() As CDatoFactura
            Private m_nActual As Integer = -1
#Region "PROPIEDADES"
            ReadOnly Property Current() As DLLCOM.CDatoFactura Implements System.Collections.Generic.IEnumerator(Of CDatoFactura).Current
                Get
                    'Comprueba que exista información en la colección 
                    If m_TodosDatosFactura Is Nothing Then
                        Return Nothing
                    Else
                        If m_nActual < m_TodosDatosFactura.Length Then Return m_TodosDatosFactura(m_nActual) _
                   Else Throw New System.Exception("Indice fuera de los límites de la matriz")
                    End If
                End Get
            End Property
            ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
                Get
                    'Comprueba que exista información en la colección 
                    If m_TodosDatosFactura Is Nothing Then
                        Return Nothing
                    Else
                        If m_nActual < m_TodosDatosFactura.Length Then Return m_TodosDatosFactura(m_nActual) _
                   Else Throw New System.Exception("Indice fuera de los límites de la matriz")
                    End If
                End Get
            End Property
#End Region

#Region "METODOS"
            Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                ' The index advances before the bounds check, so after the end it stays past the
                ' last element until Reset.
                m_nActual += 1
                If m_TodosDatosFactura Is Nothing Then Return False
                If m_nActual < m_TodosDatosFactura.Length Then Return True Else Return False
            End Function


            Sub Reset() Implements System.Collections.IEnumerator.Reset
                m_nActual = -1
            End Sub
#End Region

#Region "SUBCLASSES"
            Private disposedValue As Boolean = False        ' Para detectar llamadas redundantes
            ' IDisposable
            Protected Overridable Sub Dispose(ByVal disposing As Boolean)
                If Not Me.disposedValue Then
                    If disposing Then
                    End If
                End If
                Me.disposedValue = True
            End Sub

#Region " IDisposable Support "
            ' Visual Basic agrega este código para implementar correctamente el modelo Disposable.
            Public Sub Dispose() Implements IDisposable.Dispose
                ' No cambie este código. Ponga el código de limpieza anterior
                ' en el método Dispose(ByVal disposing As Boolean).
                Dispose(True)
                GC.SuppressFinalize(Me)
            End Sub
#End Region
#End Region

#Region "Constructores"
            Friend Sub New(ByVal datos() As CDatoFactura)
                m_TodosDatosFactura = datos
            End Sub
#End Region
        End Class
#End Region

    End Class

End Namespace
