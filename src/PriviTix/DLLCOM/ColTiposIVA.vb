Option Strict Off
Option Explicit On
Imports System.Xml

Namespace DLLCOM


    ''' <summary>
    ''' Clase para manejar los datos relacionados con los diferentes impuestos que se aplican normalmente.
    ''' La colección puede ser compartida entre varias empresas.
    ''' </summary>
    ''' <remarks>
    ''' Los elementos de la colección los constituye la clase CTipoIva, a través de esta clase se pueden establecer los posibles
    ''' impuestos y tipos establecidos para su uso en las diferentes empresas. La diferenciación de cada uno de los impuestos aplicables
    ''' se puede hacer mediante el campo <see cref="CTipoIva.Tipo">Tipo</see>
    ''' </remarks>
    <ComClass(ColTiposIVA.ClassId, ColTiposIVA.InterfaceId, ColTiposIVA.EventsId)> _
    Public Class ColTiposIVA
        Implements System.Collections.Generic.ICollection(Of CTipoIva)
        Implements System.Collections.Generic.IEnumerator(Of CTipoIva)
#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "6F00E3A0-82CB-4974-BE41-0A6F990D9144"
        Public Const InterfaceId As String = "9CD861C4-5150-460b-9461-69AA207887A4"
        Public Const EventsId As String = "4DF96D9B-CBA2-45b8-B377-D8F07499D1B5"
#End Region

        ''' <summary>
        ''' Starts as empty text so Seleccion is never Nothing when it is concatenated into the
        ''' XPath in GuardarTiposIVA or written as an attribute.
        ''' </summary>
        Private m_Seleccion As String = ""
        Private m_Descripcion As String = ""
        Private Const C_SELECCION As String = "seleccion"
        Private Const C_DESCRIPCION As String = "descripcion"
        Private m_ArrayTiposIVA() As CTipoIva

        ''' <summary>
        ''' Contruye una coleccion de tipos de IVA
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub New()
            ' Only this constructor switches the thread culture. The public and XML constructors
            ' do not chain to it.
            My.Application.ChangeCulture("es-ES")
        End Sub
        ''' <summary>
        ''' Construye una coleccion de tipos de IVA indicando las variables indicativas
        ''' </summary>
        ''' <param name="siglas">Siglas que indican la clase de IVA</param>
        ''' <param name="descripcion">Descripción de los tipos de IVA</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal siglas As String, ByVal descripcion As String)
            MyClass.m_Seleccion = siglas
            MyClass.m_Descripcion = descripcion
        End Sub
        ''' <summary>
        ''' Construye una colección de tipos de IVA directamente desde una configuración XML
        ''' </summary>
        ''' <param name="xmlTiposIVA">Configuración XML con los tipos de IVA que se usan en los documentos de facturación</param>
        ''' <remarks></remarks>
        Friend Sub New(ByVal xmlTiposIVA As XmlDocument)
            MyBase.New()
            ' The root's selection and description attributes set Seleccion and Descripcion. Any
            ' other attribute is ignored.
            For Each objAttX As System.Xml.XmlAttribute In xmlTiposIVA.DocumentElement.Attributes
                Select Case objAttX.Name
                    Case C_SELECCION
                        m_Seleccion = objAttX.Value
                    Case C_DESCRIPCION
                        m_Descripcion = objAttX.Value
                End Select
            Next

            If xmlTiposIVA IsNot Nothing AndAlso xmlTiposIVA.HasChildNodes Then
                Dim nIndice As Integer = 0
                ' Only direct TIPOIVA children of the root become rates, and they keep document
                ' order, so positional Item(Integer) follows file order. With no TIPOIVA children
                ' the array stays Nothing and Count is 0.
                For Each objNodeX As System.Xml.XmlNode In xmlTiposIVA.DocumentElement.SelectNodes("TIPOIVA")
                    ReDim Preserve m_ArrayTiposIVA(nIndice)
                    ' Each rate receives this collection as its owner when it is built.
                    m_ArrayTiposIVA(nIndice) = New CTipoIva(objNodeX, Me)
                    nIndice = nIndice + 1
                Next
            End If

        End Sub

        Public ReadOnly Property Seleccion() As String
            Get
                Return m_Seleccion
            End Get
        End Property

        Public ReadOnly Property Descripcion() As String
            Get
                Return m_Descripcion
            End Get
        End Property

        ''' <summary>
        ''' Devuelve o establece el conjunto de tipos de IVA de la colección
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property ArrayDatosFactura() As CTipoIva()
            Get
                Return m_ArrayTiposIVA
            End Get
            Set(ByVal Value As CTipoIva())
                m_ArrayTiposIVA = Value
            End Set
        End Property

        ''' <summary>
        ''' Agrega un impuesto a la colección de impuestos
        ''' </summary>
        ''' <param name="item">Impuesto</param>
        ''' <remarks></remarks>
        Friend Sub Add(ByVal item As CTipoIva) Implements System.Collections.Generic.ICollection(Of CTipoIva).Add
            Dim nDim As Integer
            If m_ArrayTiposIVA Is Nothing Then
                nDim = 0
            Else
                nDim = m_ArrayTiposIVA.Length
            End If

            ' Same growth rule as the other collections: one slot per call, Nothing becomes length
            ' 1, and duplicates are kept.
            ReDim Preserve m_ArrayTiposIVA(nDim)
            m_ArrayTiposIVA(nDim) = item

        End Sub
        ''' <summary>
        ''' Agrega un impuesto con la denominación e importe indicados
        ''' </summary>
        ''' <param name="nombre">Tipo de impuesto</param>
        ''' <param name="valor">Valor del impuesto</param>
        ''' <remarks></remarks>
        Public Sub Add(ByVal nombre As String, ByVal valor As Double)
            Dim objItem As New CTipoIva(nombre, valor, Me)
        End Sub

        ''' <summary>
        ''' Elimina la referencia a todos los elementos de la colección
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Clear() Implements System.Collections.Generic.ICollection(Of CTipoIva).Clear
            If Not m_ArrayTiposIVA Is Nothing Then
                ' Rates still referenced elsewhere are not affected. Only this collection's slots
                ' are emptied.
                Array.Clear(m_ArrayTiposIVA, 0, m_ArrayTiposIVA.Length)
                m_ArrayTiposIVA = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Cantidad de artículos que hay en la colección
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of CTipoIva).Count

            Get
                If Not m_ArrayTiposIVA Is Nothing Then
                    Return m_ArrayTiposIVA.Length
                End If
                Return 0
            End Get
        End Property


        ''' <summary>
        ''' Elimina una referencia de un elementos
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Remove(ByVal item As CTipoIva) As Boolean Implements System.Collections.Generic.ICollection(Of CTipoIva).Remove
            Dim nIndice As Integer
            Try
                nIndice = Array.IndexOf(m_ArrayTiposIVA, item)
                If nIndice > -1 Then
                    Dim nVeces As Integer
                    ' Shifts later rates one place left. Only the first reference found is
                    ' removed, and any exception inside is reported as False.
                    For nVeces = nIndice To m_ArrayTiposIVA.Length - 2
                        m_ArrayTiposIVA(nVeces) = m_ArrayTiposIVA(nVeces + 1)
                    Next
                    ReDim Preserve m_ArrayTiposIVA(m_ArrayTiposIVA.Length - 2)
                    Return True
                Else
                    Return False
                End If
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Indica si el elemento existe en la colección
        ''' </summary>
        ''' <param name="item">Elemento con la referencia a buscar</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Contains(ByVal item As CTipoIva) As Boolean Implements System.Collections.Generic.ICollection(Of CTipoIva).Contains
            If Not m_ArrayTiposIVA Is Nothing Then
                Return Array.IndexOf(m_ArrayTiposIVA, item) > -1
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Devuelve el elemento cuyo tipo coindice con el tipo proporcionado
        ''' </summary>
        ''' <param name="Texto">Valor identificativo de IVA</param>
        ''' <returns>Objeto con las propiedades del IVA indicado</returns>
        ''' <remarks></remarks>
        Public Function Item(ByVal Texto As String) As CTipoIva
            If Not m_ArrayTiposIVA Is Nothing Then
                If String.IsNullOrEmpty(Texto) = False Then
                    Dim variAux As CTipoIva
                    For Each variAux In m_ArrayTiposIVA
                        ' Matching ignores case and trims only the argument, not the stored Tipo.
                        ' For example, " General " matches a Tipo of "general". The first match
                        ' wins, and empty or Nothing input returns Nothing.
                        If variAux.Tipo.ToLower = Texto.Trim.ToLower Then
                            Return variAux
                        End If
                    Next
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Devuelve un elemento que ocupa el indice proporcionado
        ''' </summary>
        ''' <param name="Indice">Posición del elemento en la colección</param>
        ''' <returns>Objeto CTipoIva</returns>
        ''' <remarks></remarks>
        Public Function Item(ByVal Indice As Integer) As CTipoIva
            If Not m_ArrayTiposIVA Is Nothing Then
                If Indice >= 0 AndAlso Indice < m_ArrayTiposIVA.Length Then
                    Return m_ArrayTiposIVA(Indice)
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Devuelve un tipo de iva con el valor porcentual proporcionado
        ''' </summary>
        ''' <param name="valorActual">Valor actual del IVA (por ejemplo, 21, 4, 10...)</param>
        ''' <returns>Referencia a un objeto CTipoIVá</returns>
        ''' <remarks></remarks>
        Public Function Item(ByVal valorActual As Double) As CTipoIva
            If Not m_ArrayTiposIVA Is Nothing Then
                Dim variAux As CTipoIva
                For Each variAux In m_ArrayTiposIVA
                    ' Exact Double equality, and the first match wins. A computed value such as
                    ' 20.999999 does not match a stored 21.
                    If variAux.ValorActual = valorActual Then
                        Return variAux
                    End If
                Next
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Devuelve un tipo de iva con el valor porcentual proporcionado y la fecha de activo de dicho IVA
        ''' </summary>
        ''' <param name="valor">Valor actual del IVA (por ejemplo, 21, 4, 10...) </param>
        ''' <param name="Fecha">Fecha de acuerdo con la que se establece la fecha de vigencia</param>
        ''' <returns>Objeto CTipoIva</returns>
        ''' <remarks></remarks>
        Public Function Item(ByVal valor As Double, ByVal Fecha As Date) As CTipoIva
            If Not m_ArrayTiposIVA Is Nothing Then
                Dim variAux As CTipoIva
                For Each variAux In m_ArrayTiposIVA
                    ' Compares the value each rate gives for the date passed in. The first rate
                    ' whose value for that date equals valor exactly is returned.
                    If variAux.Valor(Fecha) = valor Then
                        Return variAux
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Copia la coleccion en el array proporcionado
        ''' </summary>
        ''' <param name="array"></param>
        ''' <param name="arrayIndex"></param>
        ''' <remarks></remarks>
        Public Sub CopyTo(ByVal array() As CTipoIva, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of CTipoIva).CopyTo
            ' An empty collection throws instead of copying nothing. A start index equal to Count
            ' passes this check.
            If Not m_ArrayTiposIVA Is Nothing AndAlso arrayIndex > m_ArrayTiposIVA.Length Then Throw New ArgumentException("El indice indice excede el tamaño de la coleccion", arrayIndex)
            If m_ArrayTiposIVA Is Nothing Then
                Throw New Exception("Colección vacía")
            Else
                m_ArrayTiposIVA.CopyTo(array, arrayIndex)
            End If
        End Sub

        ''' <summary>
        ''' Indica con la salida Verdadero que la coleccion es de solo lectura
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of CTipoIva).IsReadOnly
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Devuelve un enumerador para acceder a la coleccion de objetos
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of CTipoIva) Implements System.Collections.Generic.IEnumerable(Of CTipoIva).GetEnumerator
            ' Each call returns its own enumerator over the current rates, so nested loops keep
            ' separate positions.
            If m_ArrayTiposIVA Is Nothing Then Return New System.Collections.Generic.List(Of CTipoIva)().GetEnumerator()
            Return CType(m_ArrayTiposIVA, System.Collections.Generic.IEnumerable(Of CTipoIva)).GetEnumerator()
        End Function
        ''' <summary>
        ''' Funcion para modificar el registro al que apunta el enumerador,
        ''' no usar directamente para no incumplir el interface ICollection
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me
        End Function

        ''' <summary>
        ''' Shared position for every enumeration of this collection, starting before the first
        ''' element.
        ''' </summary>
        Dim m_nActual As Integer = -1
        ''' <summary>
        ''' El objeto en la posicion actual del enumerador
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Current() As CTipoIva Implements System.Collections.Generic.IEnumerator(Of CTipoIva).Current
            Get
                If m_ArrayTiposIVA Is Nothing Then
                    Return Nothing
                Else
                    ' Only the upper bound is checked. Past the end this raises a general
                    ' Exception.
                    If m_nActual < m_ArrayTiposIVA.Length Then
                        Return m_ArrayTiposIVA(m_nActual)
                    Else
                        Throw New Exception("Indice fuera de los límites de la matriz")
                    End If
                End If
            End Get
        End Property


        ''' <summary>
        ''' El objeto en la posicion actual del enumerador
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        ''' <summary>
        ''' Permite leer los elementos de la colección
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' Advances the shared position, so two nested loops over the same collection step each
            ' other forward.
            m_nActual += 1
            If m_ArrayTiposIVA Is Nothing Then
                Return False
            Else
                If m_nActual < m_ArrayTiposIVA.Length Then
                Else
                    Return False
                End If
            End If
            Return True
        End Function
        ''' <summary>
        ''' Resetea el puntero de lectura
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            m_nActual = -1
        End Sub

        ''' <summary>
        ''' Guarda los tipos de IVA en el archivo de configuración
        ''' </summary>
        ''' <returns>Verdadero si se ha almacenado la información en el archivo de configuración, false si no ha ido bien</returns>
        ''' <remarks></remarks>
        Public Function GuardarTiposIVA() As Boolean
            ' Without a loaded configuration there is no file path, so this returns False without
            ' any message.
            If CUserFact.m_Configuracion Is Nothing Then Return False
            Dim objDocXML As New System.Xml.XmlDocument
            ' The file is reloaded from disk so that other TIPOSIVA groups already in it are kept
            ' and only this selection's group is rewritten.
            If M_Global.CargarXML(objDocXML, CUserFact.m_Configuracion.XMLConfigImpuestos, "archivo de configuración de tipos de IVA") = False Then
                MsgBox("No se pueden guardar los tipos de IVA porque anteriormente no se han podido cargar desde el archivo de configuración", MsgBoxStyle.Critical, "DigiFactIn")
                Return False
            End If
            ' Seleccion is inserted into the XPath between apostrophes, so it must not contain an
            ' apostrophe. Only the first group with that selection is replaced.
            Dim objNodeTipos As System.Xml.XmlNode = objDocXML.DocumentElement.SelectSingleNode("TIPOSIVA[@seleccion='" & Seleccion & "']")
            If objNodeTipos Is Nothing Then
                ' A selection not yet present in the file is added as a new group at the end of
                ' the root.
                objNodeTipos = objDocXML.DocumentElement.AppendChild(objDocXML.CreateElement("TIPOSIVA"))
            Else
                ' RemoveAll clears the group's attributes as well as its child rates, which is why
                ' both attributes are created again below.
                objNodeTipos.RemoveAll()
            End If
            Try
                objNodeTipos.Attributes.Append(objDocXML.CreateAttribute(C_SELECCION))
                objNodeTipos.Attributes.Append(objDocXML.CreateAttribute(C_DESCRIPCION))
                objNodeTipos.Attributes(C_SELECCION).Value = Seleccion
                objNodeTipos.Attributes(C_DESCRIPCION).Value = Descripcion
                ' An empty collection still saves the group with its two attributes and no rate
                ' elements.
                If m_ArrayTiposIVA IsNot Nothing AndAlso m_ArrayTiposIVA.Length > 0 Then
                    For Each objValX As CTipoIva In m_ArrayTiposIVA
                        objNodeTipos.AppendChild(objValX.crearNodo(objDocXML))
                    Next
                End If
                ' A failed write returns False, and any exception while building or saving also
                ' returns False. Either way the file on disk keeps its previous contents only if
                ' GuardarXML did not write.
                If M_Global.GuardarXML(objDocXML, CUserFact.m_Configuracion.XMLConfigImpuestos, "archivo de configuración de tipos de IVA") = False Then Return False

            Catch
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Crea un nodo XML a partir del contenido de la clase
        ''' </summary>
        ''' <param name="xmldocu">Documento XML que será al que se añaden los nuevos elementos</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function crearNodo(ByVal xmldocu As XmlDocument) As XmlNode
            ' Builds the same group shape that GuardarTiposIVA writes, but the element is not
            ' attached. The caller must append it to the document.
            Dim objNodo As XmlNode = xmldocu.CreateElement("TIPOSIVA")
            objNodo.Attributes.Append(xmldocu.CreateAttribute(C_SELECCION))
            objNodo.Attributes(C_SELECCION).Value = Seleccion
            objNodo.Attributes.Append(xmldocu.CreateAttribute(C_DESCRIPCION))
            objNodo.Attributes(C_DESCRIPCION).Value = Descripcion
            If m_ArrayTiposIVA IsNot Nothing AndAlso m_ArrayTiposIVA.Length > 0 Then
                For Each objValX As CTipoIva In m_ArrayTiposIVA
                    objNodo.AppendChild(objValX.crearNodo(xmldocu))
                Next
            End If
            Return objNodo
        End Function


#Region "IDisposable Support"
        ' Detectar llamadas redundantes
        Private disposedValue As Boolean = False

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If

            End If
            ' For Each disposes its enumerator when the loop ends, including after Exit For.
            ' Because the enumerator is this collection, the reset lets the next loop start from
            ' the first rate again.
            m_nActual = -1
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose
            ' No cambie este código. Coloque el código de limpieza en Dispose(ByVal disposing As Boolean).
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        Public Overrides Function ToString() As String
            ' Selection and description separated by one space. With both empty this is a single
            ' space.
            Return m_Seleccion & " " & m_Descripcion
        End Function

    End Class

End Namespace
