''' <summary>
''' Keeps annotations in a plain array that grows or shrinks by exactly one slot on each Add or
''' Remove. A Nothing array means empty, so every member checks for Nothing first. Enumeration goes
''' through the nested enumerator, which walks the array instance that existed when GetEnumerator
''' was called. Contains and Remove rely on Array.IndexOf, so they compare items with Equals and act
''' on the first match.
''' </summary>
Friend Class ColAnotaciones
    Implements Generic.ICollection(Of CAnotacion)

    ''' <summary>
    ''' This is Nothing until the first Add and again after Clear; removing the last item leaves a
    ''' zero-length array instead, and Count reports 0 in both cases.
    ''' </summary>
    Private m_ArrayAnotaciones() As CAnotacion

    Public Sub Add(ByVal item As CAnotacion) Implements System.Collections.Generic.ICollection(Of CAnotacion).Add
        Dim nCount As Integer
        If m_ArrayAnotaciones Is Nothing Then
            nCount = 0
        Else
            nCount = m_ArrayAnotaciones.Length
        End If
        ' ReDim Preserve copies the whole array on every Add; for example, with 2 items nCount is
        ' 2, and the new array has indexes 0 to 2 with the item stored at 2.
        ReDim Preserve m_ArrayAnotaciones(nCount)
        m_ArrayAnotaciones(nCount) = item

    End Sub

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of CAnotacion).Clear
        If Not m_ArrayAnotaciones Is Nothing Then
            Array.Clear(m_ArrayAnotaciones, 0, m_ArrayAnotaciones.Length)
            m_ArrayAnotaciones = Nothing
        End If
    End Sub

    Public Function Contains(ByVal item As CAnotacion) As Boolean Implements System.Collections.Generic.ICollection(Of CAnotacion).Contains
        If m_ArrayAnotaciones Is Nothing Then Return False
        Return Array.IndexOf(m_ArrayAnotaciones, item) > -1
    End Function

    Public Sub CopyTo(ByVal array() As CAnotacion, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of CAnotacion).CopyTo
        ' When the collection is empty nothing is copied and array is not checked; otherwise
        ' Array.CopyTo throws if array has too little room from arrayIndex.
        If Not m_ArrayAnotaciones Is Nothing Then m_ArrayAnotaciones.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of CAnotacion).Count
        Get
            If Not m_ArrayAnotaciones Is Nothing Then
                Return m_ArrayAnotaciones.Length
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of CAnotacion).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Overloads Function Remove(ByVal item As CAnotacion) As Boolean Implements System.Collections.Generic.ICollection(Of CAnotacion).Remove
        If m_ArrayAnotaciones Is Nothing Then Return False
        Dim Indice As Integer = Array.IndexOf(m_ArrayAnotaciones, item)
        Try
            If Indice > -1 Then
                ' Later items shift one place left over the removed item, and then the last slot
                ' is dropped. For example, removing b from [a, b, c] finds index 1, moves c into
                ' slot 1 and shrinks the array to [a, c]. When there are duplicates, only the
                ' first match is removed.
                For n As Integer = Indice To m_ArrayAnotaciones.Length - 2
                    m_ArrayAnotaciones(n) = m_ArrayAnotaciones(n + 1)
                Next
                ' For a one-item array the new upper bound is -1, which leaves an empty array
                ' rather than Nothing.
                ReDim Preserve m_ArrayAnotaciones(m_ArrayAnotaciones.Length - 2)
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Any index outside 0 to Count - 1 returns Nothing instead of throwing, so a caller cannot
    ''' tell a bad index from a stored Nothing.
    ''' </summary>
    Public Function item(ByVal index As Integer) As CAnotacion
        If m_ArrayAnotaciones IsNot Nothing AndAlso index > -1 AndAlso index < m_ArrayAnotaciones.Length Then
            Return m_ArrayAnotaciones(index)
        Else
            Return Nothing
        End If

    End Function

    Public Class CEnumerador_CAnotacion
        Implements IEnumerator(Of CAnotacion)

        ''' <summary>
        ''' This holds the array passed in at creation; because Add assigns a new array to the
        ''' collection's field, items added afterwards are not seen by this enumerator.
        ''' </summary>
        Private m_TodasAnotaciones() As CAnotacion
        Private m_nActual As Integer = -1
        Public ReadOnly Property Current() As CAnotacion Implements System.Collections.Generic.IEnumerator(Of CAnotacion).Current
            Get
                If m_TodasAnotaciones Is Nothing Then Return Nothing
                ' Past the end, Current throws a general Exception rather than returning a value.
                If m_nActual >= m_TodasAnotaciones.Length Then Throw New System.Exception("Indice fuera de los límites de la matriz")
                Return (m_TodasAnotaciones(m_nActual))
            End Get
        End Property

        Private ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
            Get
                If m_TodasAnotaciones Is Nothing Then Return Nothing
                If m_nActual >= m_TodasAnotaciones.Length Then Throw New System.Exception("Indice fuera de los límites de la matriz")
                Return (m_TodasAnotaciones(m_nActual))
            End Get
        End Property
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' The position advances even when False is returned, so after the end Current keeps
            ' throwing until Reset is called.
            m_nActual += 1
            If m_TodasAnotaciones Is Nothing Then Return False
            If m_nActual >= m_TodasAnotaciones.Length Then Return False

            Return True
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            m_nActual = -1
        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' Para detectar llamadas redundantes

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' There are no resources to release; the flag only records that Dispose has run.
            If Not Me.disposedValue Then
                If disposing Then
                End If

            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' No cambie este código.  Coloque el código de limpieza en Dispose(ByVal disposing As Boolean).
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub


#End Region
        Friend Sub New(ByVal Anotaciones() As CAnotacion)
            m_TodasAnotaciones = Anotaciones
        End Sub
    End Class
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of CAnotacion) Implements System.Collections.Generic.IEnumerable(Of CAnotacion).GetEnumerator
        Return New CEnumerador_CAnotacion(m_ArrayAnotaciones)
    End Function
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return New CEnumerador_CAnotacion(m_ArrayAnotaciones)

    End Function


End Class
