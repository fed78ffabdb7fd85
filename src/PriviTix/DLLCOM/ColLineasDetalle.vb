' Holds the detail lines of an invoice as a COM-visible collection backed by one array, which is
' Nothing until the first Add and again after Clear. Lines come in from XML, where the constructor
' turns the attributes of each LINEADETALLE node into a CLineaDetalleFactura, or through the two
' Add methods, which grow the array by one slot with ReDim Preserve. Remove shifts the later items
' down and then shrinks the array. Count, Contains, Item and CopyTo treat a Nothing array as
' empty. Enumeration uses the nested enumerator over the array reference that GetEnumerator hands
' it, and LineasDetalleToString builds its text through that enumerator.
Namespace DLLCOM
<Microsoft.VisualBasic.ComClass("7087fd63-dd33-4b9f-b132-a667ac5bf420", "88ba99cf-5093-4a3a-96c3-3dae9b477120", "6a992b7d-769c-49bb-937b-2195fb45ec20")>
Public Class ColLineasDetalle
    Implements ICollection(Of CLineaDetalleFactura)


#Region "Definicion de Variables"
    ''' <summary>
    ''' The backing store is Nothing when the collection is empty and otherwise exactly as long as
    ''' Count. Removing the last remaining item leaves an empty array rather than Nothing.
    ''' </summary>
    Private m_ArrayLineasDetalle() As CLineaDetalleFactura
#End Region
#Region "Clases Cenumerador"
    <Microsoft.VisualBasic.ComClass("62B3146B-CD89-4b4c-8C42-5B3521CD9B20", "94EB4EC3-3896-4cfb-897F-5C6EFC925520", "07A79D58-DDBC-43fa-8854-E8E847418120")>
    Public Class CEnumerador_LineaDetalleFactura
        Implements IEnumerator(Of CLineaDetalleFactura)

#Region "Definicion de Variables Miembro"
        ''' <summary>
        ''' The array the collection handed over in GetEnumerator, read directly. The enumerator
        ''' sees in-place changes such as the shift done by Remove, but not the new arrays that a
        ''' later Add or Remove allocates.
        ''' </summary>
        Private m_TodasLineasDetalle() As CLineaDetalleFactura = Nothing
        ''' <summary>
        ''' Starts before the first item, so MoveNext must run once before Current returns the first
        ''' line.
        ''' </summary>
        Private m_nActual As Integer = -1
        Private disposedValue As Boolean = False
#End Region

        Public ReadOnly Property Current As CLineaDetalleFactura Implements IEnumerator(Of CLineaDetalleFactura).Current
            Get
                ' An empty collection passes a Nothing array, so Current yields Nothing instead of
                ' indexing.
                If m_TodasLineasDetalle Is Nothing Then
                    Return Nothing
                Else
                    ' Once MoveNext has gone past the last line, reading Current throws a plain
                    ' Exception rather than returning Nothing.
                    If m_nActual < m_TodasLineasDetalle.Length Then
                        Return m_TodasLineasDetalle(m_nActual)
                    Else
                        Throw New Exception("Indice fuera de los límites de la matriz")
                    End If
                End If
            End Get
        End Property

#Region "Implementacion del Cenumerador"
        ''' <summary>
        ''' The non-generic Current used by untyped For Each loops follows the same rules as the
        ''' generic one.
        ''' </summary>
        Public ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                If m_TodasLineasDetalle Is Nothing Then
                    Return Nothing
                Else
                    If m_nActual < m_TodasLineasDetalle.Length Then
                        Return m_TodasLineasDetalle(m_nActual)
                    Else
                        Throw New Exception("Indice fuera de los límites de la matriz")
                    End If
                End If

            End Get
        End Property

        ''' <summary>
        ''' Advances first and then tests. On a length-3 array the calls return True for indices 0,
        ''' 1 and 2 and False from the fourth call on. With a Nothing array the index still moves,
        ''' but the result is always False.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            m_nActual += 1
            If m_TodasLineasDetalle Is Nothing Then
                Return False
            Else
                If m_nActual < m_TodasLineasDetalle.Length Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Rewinds to before the first item so the same array can be walked again.
        ''' </summary>
        Public Sub Reset() Implements IEnumerator.Reset
            m_nActual = -1
        End Sub

        ''' <summary>
        ''' The enumerator holds no resources of its own; this only records that disposal happened.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                End If
            End If
            disposedValue = True
        End Sub

        ' Visual Basic agregó este código para implementar correctamente el patrón descartable.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' No cambie este código. Ponga el código de limpieza en Dispose(ByVal disposing As Boolean) anterior.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
        ''' <summary>
        ''' Keeps the array reference it receives without copying it.
        ''' </summary>
        Friend Sub New(ByVal datos() As CLineaDetalleFactura)
            m_TodasLineasDetalle = datos
        End Sub
    End Class
#End Region
#Region "Metodos internos"
    ''' <summary>
    ''' Gives code in the assembly the live backing array. Setting it replaces the collection's
    ''' contents wholesale, and Count then follows the new array's length.
    ''' </summary>
    Friend Property ArrayDatosFactura() As CLineaDetalleFactura()
        Get
            Return m_ArrayLineasDetalle
        End Get
        Set(ByVal value As CLineaDetalleFactura())
            m_ArrayLineasDetalle = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the collection from each LINEADETALLE child of nodXml. All eight attributes must be
    ''' present, because a missing one makes .Value fail. Each value passes through
    ''' M_Utilidades.EsFecha or EsNumero, and a result that Parse cannot read throws out of the
    ''' constructor.
    ''' </summary>
    Friend Sub New(ByVal nodXml As Xml.XmlNode)
        Me.New()
        Dim nodLineDetXml As Xml.XmlNode
        For Each nodLineDetXml In nodXml.SelectNodes("LINEADETALLE")
            ' Arguments go in this order: code, date, description, units as Single, then
            ' ImporteUnitario, Importe, ImporteIva and Total as Double.
            Me.Add(New CLineaDetalleFactura(nodLineDetXml.Attributes("CodigoProducto").Value,
                                            DateTime.Parse(M_Utilidades.EsFecha(nodLineDetXml.Attributes("Fecha").Value)),
                                            nodLineDetXml.Attributes("Descripcion").Value,
                                            Single.Parse(M_Utilidades.EsNumero(nodLineDetXml.Attributes("Unidades").Value)),
                                            Double.Parse(M_Utilidades.EsNumero(nodLineDetXml.Attributes("ImporteUnitario").Value)),
                                            Double.Parse(M_Utilidades.EsNumero(nodLineDetXml.Attributes("Importe").Value)),
                                            Double.Parse(M_Utilidades.EsNumero(nodLineDetXml.Attributes("ImporteIva").Value)),
                                            Double.Parse(M_Utilidades.EsNumero(nodLineDetXml.Attributes("Total").Value))))
        Next
    End Sub
#End Region


#Region "Implementacion Icollection(Of CLineaDwtalleFactura)"
    ''' <summary>
    ''' Grows the array by one and stores item at the new last index; duplicates and Nothing are
    ''' accepted. With three items, nTam is 3, ReDim Preserve sets the upper bound to 3 (length 4),
    ''' and item lands at index 3. Being Friend, it can be reached outside the assembly only through
    ''' ICollection.
    ''' </summary>
    Friend Sub Add(ByVal item As CLineaDetalleFactura) Implements ICollection(Of CLineaDetalleFactura).Add
        Dim nTam As Integer

        If m_ArrayLineasDetalle Is Nothing Then
            nTam = 0
        Else
            nTam = m_ArrayLineasDetalle.Length
        End If
        ReDim Preserve m_ArrayLineasDetalle(nTam)
        m_ArrayLineasDetalle(nTam) = item
    End Sub

    ''' <summary>
    ''' Wipes the old array's slots before dropping it. Anyone still holding that array, such as an
    ''' enumerator or a caller of ArrayDatosFactura, then sees Nothing entries as well.
    ''' </summary>
    Public Sub Clear() Implements ICollection(Of CLineaDetalleFactura).Clear
        If Not m_ArrayLineasDetalle Is Nothing Then
            Array.Clear(m_ArrayLineasDetalle, 0, m_ArrayLineasDetalle.Length)
            m_ArrayLineasDetalle = Nothing
        End If
    End Sub

    Public ReadOnly Property Count() As Integer Implements ICollection(Of CLineaDetalleFactura).Count
        Get
            If m_ArrayLineasDetalle Is Nothing Then
                Return 0
            Else
                Return m_ArrayLineasDetalle.Length
            End If
        End Get
    End Property

    ''' <summary>
    ''' Removes only the first item that Array.IndexOf finds equal to the argument.
    ''' </summary>
    Public Function Remove(ByVal item As CLineaDetalleFactura) As Boolean Implements ICollection(Of CLineaDetalleFactura).Remove
        Dim IndiceArray As Integer = -1
        If Not m_ArrayLineasDetalle Is Nothing Then IndiceArray = Array.IndexOf(m_ArrayLineasDetalle, item)

        If IndiceArray > -1 Then
            'Copiimos por encima del elemento a eliminar
            Try
                ' Shifts the later items one slot down over the removed one. For length 3 and
                ' index 0, items 1 and 2 move to slots 0 and 1.
                For i As Integer = IndiceArray To m_ArrayLineasDetalle.Length - 2
                    m_ArrayLineasDetalle(i) = m_ArrayLineasDetalle(i + 1)
                Next
                ' Drops the now-duplicated last slot. An upper bound of Length-2 turns length 3
                ' into length 2, and removing a lone item gives upper bound -1, which is an empty
                ' array.
                ReDim Preserve m_ArrayLineasDetalle(m_ArrayLineasDetalle.Length - 2)

                Remove = True
            Catch ex As Exception
                Remove = False
            End Try
        Else
            Remove = False
        End If
    End Function

    ''' <summary>
    ''' Matching uses Array.IndexOf, so it depends on how CLineaDetalleFactura's Equals compares
    ''' items.
    ''' </summary>
    Public Function Contains(ByVal item As CLineaDetalleFactura) As Boolean Implements ICollection(Of CLineaDetalleFactura).Contains
        If Not m_ArrayLineasDetalle Is Nothing Then
            Contains = Array.IndexOf(m_ArrayLineasDetalle, item) > -1
        Else
            Contains = False
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing for an empty collection or for an index outside 0 to Count-1, instead of
    ''' throwing.
    ''' </summary>
    Public Function Item(Indice As Integer) As CLineaDetalleFactura
        If Not IsNothing(m_ArrayLineasDetalle) Then
            If Indice >= 0 AndAlso Indice < m_ArrayLineasDetalle.Length Then
                Return m_ArrayLineasDetalle(Indice)
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Copies the lines of this collection into array, starting at arrayIndex. The collection
    ''' itself is not changed. An empty collection copies nothing.
    ''' </summary>
    Public Sub CopyTo(ByVal array() As CLineaDetalleFactura, ByVal arrayIndex As Integer) Implements ICollection(Of CLineaDetalleFactura).CopyTo
        If Not m_ArrayLineasDetalle Is Nothing Then
            Global.System.Array.Copy(m_ArrayLineasDetalle, 0, array, arrayIndex, m_ArrayLineasDetalle.Length)
        End If
    End Sub

    Public ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of CLineaDetalleFactura).IsReadOnly
        Get
            Return False
        End Get
    End Property

    ' Returns an enumerator that iterates through the inner list. 
    Public Function GetEnumerator() As IEnumerator(Of CLineaDetalleFactura) Implements IEnumerable(Of CLineaDetalleFactura).GetEnumerator
        ' Passes the current array reference, which is Nothing when the collection is empty; the
        ' enumerator then treats it as having no lines.
        Return New CEnumerador_LineaDetalleFactura(m_ArrayLineasDetalle)
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return New CEnumerador_LineaDetalleFactura(m_ArrayLineasDetalle)
    End Function

#End Region
    ''' <summary>
    ''' ComClass needs a public parameterless constructor so that COM clients can create the
    ''' collection; it starts empty.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Public way to add a line from its parts, growing the array the same way as the other Add.
    ''' The arguments reach the CLineaDetalleFactura constructor by position, so the sixth to eighth
    ''' fill the slots where the XML constructor puts Importe, ImporteIva and Total. It always
    ''' returns True.
    ''' </summary>
    Function Add(ProductCode As String, DateConcept As Date, Description As String, Unit As Single, UnitPrice As Double, Quantity As Double, Tax As Double, Amount As Double) As Boolean
        'Ampliamos el array en una posición
        Dim nTam As Integer = 0

        If Not m_ArrayLineasDetalle Is Nothing Then
            nTam = m_ArrayLineasDetalle.Length
        End If
        ReDim Preserve m_ArrayLineasDetalle(nTam)
        m_ArrayLineasDetalle(nTam) = New CLineaDetalleFactura(ProductCode, DateConcept, Description, Unit, UnitPrice, Quantity, Tax, Amount)
        Return True
    End Function

    ''' <summary>
    ''' Devuelve las lineasDetalle en formato Texto
    ''' </summary>
    ''' <returns>String. visualizar las lineas detlles en formato texto</returns>
    Public Function LineasDetalleToString() As String
        ' An empty collection yields an empty string.
        Dim CRetVal As String = ""
        Dim obj As CLineaDetalleFactura

        ' Each line becomes its eight fields joined by ';' and ended by vbCrLf. The & operator
        ' turns dates and numbers into text, so their format follows the current culture.
        For Each obj In Me
            CRetVal &= obj.CodigoProducto & ";"
            CRetVal &= obj.Fecha & ";"
            CRetVal &= obj.Descripcion & ";"
            CRetVal &= obj.Unidades & ";"
            CRetVal &= obj.ImporteUnitario & ";"
            CRetVal &= obj.Cantidad & ";"
            CRetVal &= obj.ImporteIva & ";"
            CRetVal &= obj.Total & vbCrLf
        Next
        Return CRetVal
    End Function


End Class
End Namespace
