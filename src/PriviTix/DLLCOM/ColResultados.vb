' Stores CResultado items in one array that grows or shrinks by exactly one slot per Add or
' Remove, and exposes that array through ICollection(Of CResultado) and a COM class interface. The
' collection and its nested enumerator share the array reference. GetEnumerator hands the current
' array to a new CEnumerador_Resultados, so later Add or Remove calls, which allocate a new array
' through ReDim Preserve, are not seen by an enumerator already created, while in-place changes
' such as the zeroing done by Clear are. An empty collection is kept as a Nothing array. Most
' members test for that before reading Length, while item catches the resulting exception instead.
Namespace DLLCOM

<Global.Microsoft.VisualBasic.ComClass(ColResultados.ClassId, ColResultados.InterfaceId, ColResultados.EventsId)>
Public Class ColResultados
    Implements ICollection(Of CResultado)

    ''' <summary>
    ''' Nothing means empty, and Clear returns to that state; removing the last item instead leaves
    ''' a zero-length array, and Count reports 0 for both.
    ''' </summary>
    Private m_ArrayResultados As CResultado()

    ''' <summary>
    ''' Other code in the assembly can replace the backing array by reference here; Count, item and
    ''' enumerators created afterwards all use the new array.
    ''' </summary>
    Friend Property ArrayResultados As CResultado()
        Get
            Return m_ArrayResultados
        End Get
        Set(value As CResultado())
            m_ArrayResultados = value
        End Set
    End Property

    ''' <summary>
    ''' These fixed GUIDs are passed to ComClass, so COM clients see stable class, interface and
    ''' events identities; changing them gives the class a new COM identity.
    ''' </summary>
    Public Const ClassId As String = "198C359B-3AC0-4cf4-8C81-6778AE19855E"
    Public Const InterfaceId As String = "F940F1FA-FE20-43a5-9EB2-32BBFDFF9259"
    Public Const EventsId As String = "2A74D854-6020-45a2-9D2C-AF5CEF6221B2"
#Region "Gestion de Colección"

    <ComClass(CEnumerador_Resultados.ClassId, CEnumerador_Resultados.InterfaceId, CEnumerador_Resultados.EventsId)>
    Public Class CEnumerador_Resultados
        Implements IEnumerator(Of CResultado)

        Public Const ClassId As String = "F385CFA8-9728-4784-B71D-46BEA74A4BCA"
        Public Const InterfaceId As String = "FE549B8A-4195-436c-8BC6-A9BE5764B2C4"
        Public Const EventsId As String = "C5E55A42-94D1-4549-B556-0214493382DC"
        ''' <summary>
        ''' -1 puts the cursor before the first item, so the first MoveNext lands on index 0.
        ''' </summary>
        Dim m_nActual As Integer = -1
        ''' <summary>
        ''' Holds the array reference passed at construction, so it is the same array the collection
        ''' held at that moment.
        ''' </summary>
        Dim m_TodosResultados As CResultado()
        Public ReadOnly Property Current As CResultado Implements IEnumerator(Of CResultado).Current
            Get
                If m_TodosResultados Is Nothing Then Return Nothing
                If m_nActual >= m_TodosResultados.Length Then Throw New Exception("Indice fuera de los límites de la matriz")
                Return m_TodosResultados(m_nActual)
            End Get
        End Property

        Public ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                If m_TodosResultados Is Nothing Then Return Nothing
                If m_nActual >= m_TodosResultados.Length Then Throw New Exception("Indice fuera de los límites de la matriz")
                Return m_TodosResultados(m_nActual)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' The cursor advances even when the array is Nothing, so for an empty collection every
            ' call returns False and Current keeps returning Nothing.
            m_nActual += 1
            If m_TodosResultados Is Nothing Then Return False
            ' Example: with 2 items the calls return True at index 0, True at index 1, then False
            ' at index 2.
            If (m_nActual >= m_TodosResultados.Length) Then
                Return False
            Else
                Return True
            End If
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            m_nActual = -1
        End Sub

        ''' <summary>
        ''' Only the collection creates enumerators, handing over its current backing array.
        ''' </summary>
        Friend Sub New(results As CResultado())
            m_TodosResultados = results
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

    Public Sub Add(item As CResultado) Implements ICollection(Of CResultado).Add
        Dim n As Integer
        If m_ArrayResultados Is Nothing Then
            n = 0
        Else
            n = m_ArrayResultados.Length
        End If
        ' ReDim Preserve allocates an array one slot longer and copies the old items, so every Add
        ' copies the whole array; with 2 items n is 2 and the new item lands at index 2 of a
        ' length-3 array.
        ReDim Preserve m_ArrayResultados(n)
        m_ArrayResultados(n) = item
    End Sub

    Public Sub Clear() Implements ICollection(Of CResultado).Clear
        If Not m_ArrayResultados Is Nothing Then
            ' The old array is zeroed before being dropped, so an enumerator created earlier over
            ' it now yields Nothing for each slot.
            Array.Clear(m_ArrayResultados, 0, m_ArrayResultados.Length)
            m_ArrayResultados = Nothing
        End If
    End Sub

    Public Function Contains(item As CResultado) As Boolean Implements ICollection(Of CResultado).Contains
        If Not m_ArrayResultados Is Nothing Then
            Return Array.IndexOf(m_ArrayResultados, item) > -1
        Else
            ' Nothing converts to False for the Boolean return, so an empty collection reports
            ' that it does not contain the item.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Copies the items of this collection into array, starting at arrayIndex. The collection
    ''' itself is not changed. An empty collection copies nothing.
    ''' </summary>
    Public Sub CopyTo(array() As CResultado, arrayIndex As Integer) Implements ICollection(Of CResultado).CopyTo
        If Not m_ArrayResultados Is Nothing Then
            ' Array.Copy checks that the destination has room for all Length items from arrayIndex
            ' before writing anything, and throws otherwise.
            Global.System.Array.Copy(m_ArrayResultados, 0, array, arrayIndex, m_ArrayResultados.Length)
        End If


    End Sub

    Public ReadOnly Property Count As Integer Implements ICollection(Of CResultado).Count
        Get
            If Not m_ArrayResultados Is Nothing Then
                Return m_ArrayResultados.Length
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of CResultado).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Function Remove(item As CResultado) As Boolean Implements ICollection(Of CResultado).Remove
        Dim nIndice As Integer
        Dim nIterator As Integer
        If m_ArrayResultados Is Nothing Then Return False
        ' Array.IndexOf finds only the first equal item, so duplicates are removed one per call.
        nIndice = Array.IndexOf(m_ArrayResultados, item)
        Try
            If nIndice > -1 Then
                'mueve los elementos hacia atrás
                For nIterator = nIndice To m_ArrayResultados.Length - 2
                    m_ArrayResultados(nIterator) = m_ArrayResultados(nIterator + 1)
                Next
                ReDim Preserve m_ArrayResultados(m_ArrayResultados.Length - 2)
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    Public Function item(index As Integer) As CResultado
        Try
            ' With a Nothing array, reading Length throws; the exception text goes to Log and the
            ' method falls through to return Nothing, just as it does for an index out of range.
            If index > -1 AndAlso index < m_ArrayResultados.Length Then
                Return m_ArrayResultados(index)
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Each call returns a new enumerator positioned before the first item.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of CResultado) Implements IEnumerable(Of CResultado).GetEnumerator
        Return New CEnumerador_Resultados(m_ArrayResultados)
    End Function


    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return New CEnumerador_Resultados(m_ArrayResultados)
    End Function

#End Region

End Class

End Namespace
