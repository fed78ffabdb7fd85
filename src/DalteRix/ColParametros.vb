''' <summary>
''' Colección que guarda los parámetros que se le pasan a las funciones
''' </summary>
Partial Public Class ColParametros
    Implements System.Collections.Generic.ICollection(Of CParametro)

    Friend Const ClassId As String = "9B6A6647-CBCC-48bf-83AF-B07996F4EFED"

    Friend Const InterfaceId As String = "D7A26D90-B4B9-401c-A006-481FE3E7B7D5"

    Friend Const EventsId As String = "557CBA76-6737-4c22-8EE5-D73780719AD5"

    ''' <summary>
    ''' Holds exactly the items with no spare slots, so Length is the Count; Nothing stands for an
    ''' empty collection.
    ''' </summary>
    Private m_ArrayParametros As CParametro()

    ''' <summary>
    ''' Hands out the internal array itself, so code in the assembly reads and changes the same
    ''' storage. Setting it replaces the contents without any checks.
    ''' </summary>
    Friend Property ArrayParametros As CParametro()
        Get
            Return m_ArrayParametros
        End Get
        Set(value As CParametro())
            m_ArrayParametros = value
        End Set
    End Property

    ''' <summary>
    ''' Agrega un parámetro a la colección
    ''' </summary>
    ''' <param name="item"></param>
    Public Sub Add(item As CParametro) Implements System.Collections.Generic.ICollection(Of CParametro).Add
        ' Each Add grows the array by one slot through ReDim Preserve, which copies every item, so
        ' adding n items copies on the order of n² elements. Nothing becomes a one-item array, and
        ' duplicates and Nothing items are accepted.
        Dim ubicacion As Integer
        If (Me.m_ArrayParametros Is Nothing) Then
            ubicacion = 0
        Else
            ubicacion = Me.m_ArrayParametros.Length
        End If
        ReDim Preserve m_ArrayParametros(ubicacion)
        Me.m_ArrayParametros(ubicacion) = item
    End Sub
    ''' <summary>
    ''' Limpia la colección de parámetros
    ''' </summary>
    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of CParametro).Clear
        If (m_ArrayParametros IsNot Nothing) Then
            ' Clearing the slots first also empties any array obtained earlier through
            ' ArrayParametros; afterwards Count is 0.
            Array.Clear(m_ArrayParametros, 0, m_ArrayParametros.Length)
            m_ArrayParametros = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Si la colección contiene el parámetro especificado devuelve True, en caso contrario devuelve False
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns></returns>
    Public Function Contains(item As CParametro) As Boolean Implements System.Collections.Generic.ICollection(Of CParametro).Contains
        If m_ArrayParametros Is Nothing Then Return False
        ' Array.IndexOf compares with CParametro's Equals, which is reference identity unless that
        ' class overrides it.
        Return (Array.IndexOf(Of CParametro)(m_ArrayParametros, item) > -1)
    End Function
    ''' <summary>
    ''' Copia la colección a un array de CParametro
    ''' </summary>
    ''' <param name="array"></param>
    ''' <param name="arrayIndex"></param>
    Public Sub CopyTo(array As CParametro(), arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of CParametro).CopyTo
        ' There is no bounds check: the target needs Count free slots from arrayIndex, otherwise
        ' indexing throws IndexOutOfRangeException partway through the copy.
        Dim i As Integer

        If (Me.m_ArrayParametros IsNot Nothing) Then
            For i = 0 To Me.m_ArrayParametros.Length - 1
                array(arrayIndex + i) = Me.m_ArrayParametros(i)
            Next
        End If
    End Sub

    Public ReadOnly Property Count As Integer Implements System.Collections.Generic.ICollection(Of CParametro).Count
        Get
            If (Me.m_ArrayParametros IsNot Nothing) Then
                Return Me.m_ArrayParametros.Length
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements System.Collections.Generic.ICollection(Of CParametro).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Function Remove(item As CParametro) As Boolean Implements System.Collections.Generic.ICollection(Of CParametro).Remove
        Dim iEncontrado As Integer
        If m_ArrayParametros Is Nothing Then Return False
        ' Only the first match is removed.
        iEncontrado = Array.IndexOf(Of CParametro)(m_ArrayParametros, item)
        Try
            If (iEncontrado > -1) Then
                ' Items after the match shift left one place and the last slot is cut off.
                ' Removing the only item leaves a zero-length array rather than Nothing, which
                ' still gives a Count of 0.
                For i As Integer = iEncontrado To Me.m_ArrayParametros.Length - 2
                    m_ArrayParametros(i) = m_ArrayParametros(i + 1)
                Next
                ReDim Preserve m_ArrayParametros(m_ArrayParametros.Length - 2)
                Return True
            Else
                Return False
            End If

        Catch : Return False
        End Try
    End Function

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of CParametro) Implements System.Collections.Generic.IEnumerable(Of CParametro).GetEnumerator
        ' The enumerator receives the live internal array, which is Nothing when the collection is
        ' empty.
        Return New CEnumerador_Parametros(Me.m_ArrayParametros)
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return New CEnumerador_Parametros(Me.m_ArrayParametros)
    End Function

End Class
