' Holds CTipoDocumento items in one array that grows or shrinks by one slot per Add or Remove. The
' array is exposed through ICollection(Of CTipoDocumento) and a COM class interface, and it can be
' filled from the child nodes of an XmlNode. Besides the ICollection members, it offers lookups by
' String (Contains, Remove, item) that compare each item with the String through the = operator,
' plus lookup and replacement by position. GetEnumerator passes the current array reference to a
' nested enumerator, so Replace and the zeroing done by Clear show through an existing enumerator,
' while Add and Remove, which allocate a new array, do not. An empty collection is held as a
' Nothing array.
Imports System.Xml
Namespace DLLCOM

<Global.Microsoft.VisualBasic.ComClass(ColTiposDocumentos.ClassId, ColTiposDocumentos.InterfaceId, ColTiposDocumentos.EventsId)>
Public Class ColTiposDocumentos
    Implements ICollection(Of CTipoDocumento)


    Public Const ClassId As String = "88098303-f0db-4986-bda9-0f8c0f5cce05"
    Public Const InterfaceId As String = "8cf6fd72-b323-4651-82c3-1ace740afad8"
    Public Const EventsId As String = "1b128016-b67e-44de-8ae2-c68c6c6058bb"

    ''' <summary>
    ''' Nothing means empty, and Clear restores that state; a Remove of the last item leaves a
    ''' zero-length array instead, and Count gives 0 for both.
    ''' </summary>
    Private m_ArrayTiposDocumentos As CTipoDocumento()

    ''' <summary>
    ''' Replaces the backing array by reference; Count, item and enumerators created afterwards use
    ''' the new array.
    ''' </summary>
    Friend Property ArrayTiposDocumentos As CTipoDocumento()
        Get
            Return m_ArrayTiposDocumentos
        End Get
        Set(value As CTipoDocumento())
            m_ArrayTiposDocumentos = value
        End Set
    End Property

    ''' <summary>
    ''' Switches the application's culture to es-ES, which affects culture-sensitive formatting and
    ''' parsing on the calling thread beyond this object; the XmlNode constructor does not make this
    ''' change.
    ''' </summary>
    Public Sub New()
        My.Application.ChangeCulture("es-ES")

    End Sub

    Public Sub New(xmlTiposDocumento As XmlNode)
        Dim nIndex As Integer
        If Not xmlTiposDocumento Is Nothing Then
            If xmlTiposDocumento.HasChildNodes Then
                nIndex = 0
                ' Every child node, whatever its node type, is handed to the CTipoDocumento
                ' constructor, one array slot per child in document order; a Nothing node or one
                ' without children leaves the collection empty.
                For Each xmlNodo As XmlNode In xmlTiposDocumento.ChildNodes
                    ' ReDim Preserve copies the array for every child, so n children cost n
                    ' allocations.
                    ReDim Preserve m_ArrayTiposDocumentos(nIndex)
                    m_ArrayTiposDocumentos(nIndex) = New CTipoDocumento(xmlNodo)
                    nIndex += 1
                Next
            End If
        End If
    End Sub

#Region "Funciones de Colección"

    <ComClass(CEnumerador_TiposDocumentos.ClassId, CEnumerador_TiposDocumentos.InterfaceId, CEnumerador_TiposDocumentos.EventsId)>
    Public Class CEnumerador_TiposDocumentos
        Implements IEnumerator(Of CTipoDocumento)

        Public Const ClassId As String = "0364F6AA-4E94-4c44-9214-4E9928BD37EB"
        Public Const InterfaceId As String = "44287312-922E-44aa-BAEA-841CCA84BC1E"
        Public Const EventsId As String = "E7D1A83E-2F6E-4639-9CFC-C7557CA6D9E0"
        ''' <summary>
        ''' -1 puts the cursor before the first item, so the first MoveNext lands on index 0.
        ''' </summary>
        Dim m_nActual As Integer = -1
        Dim m_TodosTiposDocumentos As CTipoDocumento()
        Public ReadOnly Property Current As CTipoDocumento Implements IEnumerator(Of CTipoDocumento).Current
            Get
                If m_TodosTiposDocumentos Is Nothing Then Return Nothing
                If m_nActual >= m_TodosTiposDocumentos.Length Then Throw New Exception("Indice fuera de los límites de la matriz")
                Return m_TodosTiposDocumentos(m_nActual)
            End Get
        End Property


        Public ReadOnly Property Current1 As Object Implements IEnumerator.Current

            Get
                If m_TodosTiposDocumentos Is Nothing Then Return Nothing
                If m_nActual >= m_TodosTiposDocumentos.Length Then Throw New Exception("Indice fuera de los límites de la matriz")
                Return m_TodosTiposDocumentos(m_nActual)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' The cursor advances even when the array is Nothing, so an empty collection always
            ' yields False here and Nothing from Current.
            m_nActual += 1
            If m_TodosTiposDocumentos Is Nothing Then Return False
            If (m_nActual >= m_TodosTiposDocumentos.Length) Then
                Return False
            Else
                Return True
            End If
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            m_nActual = -1
        End Sub

        ''' <summary>
        ''' Only the collection creates enumerators, passing its current backing array.
        ''' </summary>
        Friend Sub New(TiposDocumentos As CTipoDocumento())
            m_TodosTiposDocumentos = TiposDocumentos
        End Sub

#Region "MANEJO DE DISPOSE"

        Private disposedValue As Boolean = False        ' Para detectar llamadas redundantes

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' No resources are released; only the flag is recorded.
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' Visual Basic agregó este código para implementar correctamente el patrón descartable.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' No cambie este código. Coloque el código de limpieza en el método Dispose(disposing As Boolean) anterior.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
    End Class

    Public Sub Add(item As CTipoDocumento) Implements ICollection(Of CTipoDocumento).Add
        Dim n As Integer
        If m_ArrayTiposDocumentos Is Nothing Then
            n = 0
        Else
            n = m_ArrayTiposDocumentos.Length
        End If
        ' Example: with 3 items n is 3, ReDim Preserve produces a length-4 array holding the old
        ' items, and the new item goes to index 3.
        ReDim Preserve m_ArrayTiposDocumentos(n)
        m_ArrayTiposDocumentos(n) = item
    End Sub

    Public Sub Clear() Implements ICollection(Of CTipoDocumento).Clear
        If Not m_ArrayTiposDocumentos Is Nothing Then
            ' Zeroing before dropping the array means an enumerator created earlier over it now
            ' yields Nothing for every slot.
            Array.Clear(m_ArrayTiposDocumentos, 0, m_ArrayTiposDocumentos.Length)
            m_ArrayTiposDocumentos = Nothing
        End If
    End Sub

    Public Function Contains(item As CTipoDocumento) As Boolean Implements ICollection(Of CTipoDocumento).Contains
        If Not m_ArrayTiposDocumentos Is Nothing Then
            Return Array.IndexOf(m_ArrayTiposDocumentos, item) > -1
        Else
            ' Nothing converts to False for the Boolean return, so an empty collection never
            ' contains the item.
            Return Nothing
        End If
    End Function

    Public Function Contains(item As String) As Boolean
        If Not m_ArrayTiposDocumentos Is Nothing Then
            For Each oItem As CTipoDocumento In m_ArrayTiposDocumentos
                ' Uses the = operator between CTipoDocumento and String and returns True on the
                ' first match; an empty collection returns False.
                If oItem = item Then Return True
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Dado un indice reemplaza en la coleccion el elemento que hubiera en dicha disposición por el tipo de documento suministrado
    ''' </summary>
    Public Function Replace(indice As Integer, tipodoc As CTipoDocumento) As Boolean
        Try
            If Not m_ArrayTiposDocumentos Is Nothing Then
                ' Only an existing position can be replaced: indices outside 0 to Count-1, and an
                ' empty collection, return False without growing the array. The array is changed
                ' in place, so an enumerator already walking it sees the new item.
                If indice >= 0 AndAlso indice < m_ArrayTiposDocumentos.Length Then
                    m_ArrayTiposDocumentos(indice) = tipodoc
                    Return True
                End If
            End If
        Catch ex As Exception
            Log(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Copies the items of this collection into the argument, starting at position arrayIndex of
    ''' array. The collection itself is not changed.
    ''' </summary>
    Public Sub CopyTo(array() As CTipoDocumento, arrayIndex As Integer) Implements ICollection(Of CTipoDocumento).CopyTo
        Dim nIterator As Integer
        ' Items are written one at a time, so a destination that is too short raises an index
        ' error after the items that fit have already been written.
        nIterator = arrayIndex

        'copia los elementos de la colección en el array
        If Not m_ArrayTiposDocumentos Is Nothing Then
            For Each oTipoDocumento As CTipoDocumento In m_ArrayTiposDocumentos
                array(nIterator) = oTipoDocumento
                nIterator += 1
            Next
        End If
    End Sub

    Public ReadOnly Property Count As Integer Implements ICollection(Of CTipoDocumento).Count
        Get
            If Not m_ArrayTiposDocumentos Is Nothing Then
                Return m_ArrayTiposDocumentos.Length
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of CTipoDocumento).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Function Remove(item As CTipoDocumento) As Boolean Implements ICollection(Of CTipoDocumento).Remove
        Dim nIndice As Integer
        Dim nIterator As Integer
        ' This runs outside the Try; an empty collection returns False before Array.IndexOf.
        If m_ArrayTiposDocumentos Is Nothing Then Return False
        nIndice = Array.IndexOf(m_ArrayTiposDocumentos, item)
        Try
            If nIndice > -1 Then
                'mueve los elementos hacia atrás
                For nIterator = nIndice To m_ArrayTiposDocumentos.Length - 2
                    m_ArrayTiposDocumentos(nIterator) = m_ArrayTiposDocumentos(nIterator + 1)
                Next
                ' Drops the now-duplicated last slot, so [A, C, C] becomes [A, C]; removing the
                ' only item redims to upper bound -1, which leaves a zero-length array rather than
                ' Nothing.
                ReDim Preserve m_ArrayTiposDocumentos(m_ArrayTiposDocumentos.Length - 2)
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    Public Function Remove(item As String) As Boolean
        If m_ArrayTiposDocumentos Is Nothing Then Return False
        For Each tem As CTipoDocumento In m_ArrayTiposDocumentos
            ' Only the first item equal to the String is removed. Remove(tem) deletes the first
            ' slot that Array.IndexOf matches to tem, and Exit For stops the scan right after. If
            ' nothing matches, the return value is never assigned and comes back False.
            If tem = item Then
                Remove = Remove(tem)
                Exit For
            End If
        Next
    End Function

    Public Function item(index As String) As CTipoDocumento
        ' Contains scans once to confirm a match, then the loop scans again to return the first
        ' matching item; the result is Nothing when no item matches or the collection is empty.
        If Contains(index) Then
            For Each obj As CTipoDocumento In m_ArrayTiposDocumentos
                If obj = index Then Return obj
            Next
        End If
        Return Nothing
    End Function
    Public Function item(index As Integer) As CTipoDocumento
        ' Like the String overload, this returns Nothing when the collection is empty.
        If Not m_ArrayTiposDocumentos Is Nothing AndAlso index > -1 AndAlso index < m_ArrayTiposDocumentos.Length Then
            Return m_ArrayTiposDocumentos(index)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Each call returns a new enumerator positioned before the first item, over the array held at
    ''' this moment.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of CTipoDocumento) Implements IEnumerable(Of CTipoDocumento).GetEnumerator
        Return New CEnumerador_TiposDocumentos(m_ArrayTiposDocumentos)
    End Function


    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return New CEnumerador_TiposDocumentos(m_ArrayTiposDocumentos)
    End Function

#End Region
End Class

End Namespace
