' Keeps a growable list of CFactura objects in a plain array that is reallocated one slot larger
' on every Add and one slot smaller on every Remove. The array stays Nothing until the first Add
' and goes back to Nothing after Clear, so every member checks for Nothing first and treats it as
' an empty collection. Enumeration goes through the nested CEnumerador_Facturas, which receives
' the array reference current at the moment GetEnumerator is called and walks it by index. The
' Friend members ArrayFacturas and Item give code in the same assembly direct access to the store
' and to positions.
Imports System.Runtime.InteropServices

Namespace DLLCOM

''' <summary>
''' Registers the class for COM with fixed class, interface and event identifiers; only Public
''' members appear on the COM interface, so the Friend members below are reachable from .NET code in
''' this assembly only.
''' </summary>
<ComClass("DF1FB26B-52CB-4109-9D6A-3E2BC81A30F2", "F7EAE906-9642-4087-83FF-AC5D13ED7B49", "E774221B-F6C5-4c6f-8AC3-2394FC32E6B3")> _
Public Class ColFacturas
    Implements ICollection(Of CFactura)

    ''' <summary>
    ''' Backing store whose Length is the item count, because Add and Remove resize it by exactly
    ''' one; Nothing stands for an empty collection.
    ''' </summary>
    Private m_ArrayFacturas() As CFactura

    ''' <summary>
    ''' Array de facturas
    ''' </summary>
    Friend Property ArrayFacturas() As CFactura()
        Get
            Return m_ArrayFacturas
        End Get
        Set(ByVal value As CFactura())
            ' Takes the caller's array reference without copying it, so both sides share the same
            ' array until the next Add or Remove reallocates it.
            m_ArrayFacturas = value
        End Set
    End Property

    ''' <summary>
    ''' Añadir un elemento
    ''' </summary>
    Public Sub Add(ByVal item As CFactura) Implements System.Collections.Generic.ICollection(Of CFactura).Add
        Dim nNumElementos As Integer

        If m_ArrayFacturas Is Nothing Then
            nNumElementos = 0
        Else
            nNumElementos = m_ArrayFacturas.Length
        End If

        ' ReDim Preserve allocates a new array with upper bound nNumElementos and copies the old
        ' items, so with three items the new array has indices 0 to 3 and the item goes into slot
        ' 3; an enumerator obtained earlier keeps the old array and does not see the new item.
        ReDim Preserve m_ArrayFacturas(nNumElementos)
        m_ArrayFacturas(nNumElementos) = item

    End Sub
    ''' <summary>
    ''' Vaciar el contenido
    ''' </summary>
    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of CFactura).Clear
        If Not m_ArrayFacturas Is Nothing Then
            ' Erase sets the field back to Nothing rather than leaving an empty array, which is
            ' the state Count, Contains and the enumerator treat as empty.
            Erase m_ArrayFacturas
        End If
    End Sub
    ''' <summary>
    ''' Conoce si está o no
    ''' </summary>
    Public Function Contains(ByVal item As CFactura) As Boolean Implements System.Collections.Generic.ICollection(Of CFactura).Contains
        If Not m_ArrayFacturas Is Nothing Then
            ' Array.IndexOf compares with the element's Equals and returns -1 when nothing
            ' matches, so any non-negative index means the item is present.
            Contains = (System.Array.IndexOf(m_ArrayFacturas, item) > -1)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Copiar con un determinado indice
    ''' </summary>
    Public Sub CopyTo(ByVal array() As CFactura, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of CFactura).CopyTo
        ' Copies the items of this collection into the given array, starting at arrayIndex. The
        ' collection itself is not changed.
        If Not m_ArrayFacturas Is Nothing Then
            ' Array.Copy throws if the destination is Nothing or has fewer than arrayIndex plus
            ' Count slots; when the collection is empty nothing is copied and the destination is
            ' not checked.
            System.Array.Copy(m_ArrayFacturas, 0, array, arrayIndex, m_ArrayFacturas.Length)
        End If

    End Sub
    ''' <summary>
    ''' Cuantos elementos
    ''' </summary>
    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of CFactura).Count
        Get
            If Not m_ArrayFacturas Is Nothing Then
                Return m_ArrayFacturas.Length
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Solo lectura
    ''' </summary>
    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of CFactura).IsReadOnly
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Devolver el elemento Nº
    ''' </summary>
    Friend Function Item(ByVal nOrden As Integer) As CFactura
        ' Negative or too large positions return Nothing instead of throwing, so a caller cannot
        ' tell an invalid position from a stored Nothing.
        If m_ArrayFacturas IsNot Nothing AndAlso nOrden >= 0 AndAlso nOrden < m_ArrayFacturas.Length Then
            Return m_ArrayFacturas(nOrden)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Eliminar una factura del array
    ''' </summary>
    Public Function Remove(ByVal item As CFactura) As Boolean Implements System.Collections.Generic.ICollection(Of CFactura).Remove
        If m_ArrayFacturas Is Nothing Then Return False
        ' Only the first match is removed when the same invoice was added more than once.
        Dim nPos As Integer = System.Array.IndexOf(m_ArrayFacturas, item)

        Try
            If nPos > -1 Then
                ' Shifts every later item one slot left over the removed one; with four items and
                ' a match at index 1, slots 2 and 3 move into 1 and 2.
                For nX As Integer = nPos To m_ArrayFacturas.Length - 2
                    m_ArrayFacturas(nX) = m_ArrayFacturas(nX + 1)
                Next
                ' Drops the now duplicated last slot; with a single item the loop does nothing and
                ' the upper bound becomes -1, leaving a zero-length array rather than Nothing, so
                ' Count still reports 0.
                ReDim Preserve m_ArrayFacturas(m_ArrayFacturas.Length - 2)
                Return True
            Else
                Return False
            End If
        Catch
            ' Any exception during the shift or the resize is reported to the caller as a failed
            ' removal.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Devolver un enumerador
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of CFactura) Implements System.Collections.Generic.IEnumerable(Of CFactura).GetEnumerator
        ' The enumerator gets the current array reference, not a copy, so it reflects the
        ' collection as it was when this was called.
        Return New CEnumerador_Facturas(m_ArrayFacturas)
    End Function
    ''' <summary>
    ''' Devolver un enumerador
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return New CEnumerador_Facturas(m_ArrayFacturas)
    End Function

    <ComClass("BAA95B40-33C9-405b-B2FA-6CD569A6EF2C", "07D5D657-8FFD-45d9-8A58-6BA328A12F24", "53C8CEEC-E00B-4076-A7C6-022F3FEC605C")> _
    Public Class CEnumerador_Facturas : Implements IEnumerator(Of CFactura)
        Private m_TodasFacturas() As CFactura
        ''' <summary>
        ''' -1 places the cursor before the first item, so the first MoveNext moves it to index 0.
        ''' </summary>
        Private m_nActual As Integer = -1

        Friend Sub New(ByVal factura() As CFactura)
            m_TodasFacturas = factura
        End Sub
        ''' <summary>
        ''' Devuelve el elemento actual
        ''' </summary>
        Public ReadOnly Property Current() As CFactura Implements System.Collections.Generic.IEnumerator(Of CFactura).Current
            Get
                If m_TodasFacturas Is Nothing Then Return Nothing
                ' Only the upper bound is checked here; once MoveNext has returned False the
                ' cursor equals Length and reading Current throws.
                If m_nActual < m_TodasFacturas.Length Then
                    Return m_TodasFacturas(m_nActual)
                Else
                    Throw New Exception("Indice fuera de los límites de la matriz")
                End If
            End Get
        End Property
        ''' <summary>
        ''' Devuelve el elemento actual
        ''' </summary>
        Public ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
            Get
                If m_TodasFacturas Is Nothing Then Return Nothing
                If m_nActual < m_TodasFacturas.Length Then
                    Return m_TodasFacturas(m_nActual)
                Else
                    Throw New Exception("Indice fuera de los límites de la matriz")
                End If
            End Get
        End Property
        ''' <summary>
        ''' Mover al siguiente elemento
        ''' </summary>
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' The cursor advances even when there is no array, so with Nothing every call keeps
            ' returning False.
            m_nActual += 1
            If m_TodasFacturas Is Nothing Then Return False
            ' For a three-item array, successive calls return True at indices 0, 1 and 2 and False
            ' once the cursor reaches 3.
            If m_nActual < m_TodasFacturas.Length Then
                Return True
            Else
                Return False
            End If

        End Function
        ''' <summary>
        ''' Devolver al elemento inicial
        ''' </summary>
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            ' Puts the cursor back before the first item; the array reference taken at
            ' construction is kept.
            m_nActual = -1
        End Sub

#Region " IDisposable Support "
        Private disposedValue As Boolean = False        ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            ' The enumerator holds no resources, so disposing only records that it ran, and
            ' repeated calls change nothing further.
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
End Class
End Namespace
