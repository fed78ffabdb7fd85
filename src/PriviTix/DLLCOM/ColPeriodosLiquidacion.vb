Option Strict Off
Option Explicit On

Namespace DLLCOM

    <ComClass(ColPeriodosLiquidacion.ClassId, ColPeriodosLiquidacion.InterfaceId, ColPeriodosLiquidacion.EventsId)> _
    Public Class ColPeriodosLiquidacion
        Implements ICollection(Of CPeriodoLiquidacion)

#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "E463ED07-51CE-497f-96E2-16EEFA1EA619"
        Public Const InterfaceId As String = "035D8DFF-8B51-4fc7-816E-7DCBD29B7DE5"
        Public Const EventsId As String = "CD9281BC-C37F-4fe2-9CE3-24896AFC7667"
#End Region

        Private m_ArrayPeriodosLiquidacion() As CPeriodoLiquidacion
        ''' <summary>
        ''' Devuelve o establece el conjunto de ficheros de la colección
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property ArrayTiposDocumentos() As CPeriodoLiquidacion()
            Get
                ArrayTiposDocumentos = m_ArrayPeriodosLiquidacion
            End Get
            Set(ByVal Value As CPeriodoLiquidacion())
                m_ArrayPeriodosLiquidacion = Value
            End Set
        End Property

        Friend Sub New()
            ' Switches the calling thread's culture to Spanish, so later number and date parsing
            ' and formatting on that thread use Spanish conventions, such as the comma decimal
            ' separator.
            My.Application.ChangeCulture("es-ES")
        End Sub

        ''' <summary>
        ''' Agrega un tipo de documento
        ''' </summary>
        ''' <param name="item"></param>
        ''' <remarks></remarks>
        Public Sub Add(ByVal item As CPeriodoLiquidacion) Implements System.Collections.Generic.ICollection(Of CPeriodoLiquidacion).Add
            Dim nDimension As Integer
            If m_ArrayPeriodosLiquidacion Is Nothing Then
                nDimension = 0
            Else
                nDimension = m_ArrayPeriodosLiquidacion.Length
            End If
            ' Grows the array by exactly one slot on every call, so adding n items copies the
            ' array n times. From empty, the array becomes length 1. With length 3, ReDim (3)
            ' gives length 4 and the item goes to index 3. Duplicates and Nothing are stored as
            ' given.
            ReDim Preserve m_ArrayPeriodosLiquidacion(nDimension)
            m_ArrayPeriodosLiquidacion(nDimension) = item
        End Sub

        ''' <summary>
        ''' Elimina las referencias de los elementos de la matriz
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Clear() Implements System.Collections.Generic.ICollection(Of CPeriodoLiquidacion).Clear
            If m_ArrayPeriodosLiquidacion IsNot Nothing Then
                ' Enumerators already handed out hold a reference to this same array, so they see
                ' Nothing in every slot after this point.
                Array.Clear(m_ArrayPeriodosLiquidacion, 0, m_ArrayPeriodosLiquidacion.Length)
                ' Dropping the reference makes Count return 0 and Contains return False, the same
                ' as a collection that was never filled.
                m_ArrayPeriodosLiquidacion = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Indica si el objeto Documento existe en la coleccion
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Contains(ByVal item As CPeriodoLiquidacion) As Boolean Implements System.Collections.Generic.ICollection(Of CPeriodoLiquidacion).Contains
            If m_ArrayPeriodosLiquidacion Is Nothing Then
            Else
                ' Array.IndexOf compares with the element type's Equals, so this matches by
                ' reference unless CPeriodoLiquidacion overrides Equals.
                Return Array.IndexOf(m_ArrayPeriodosLiquidacion, item) > -1
            End If
            Return False
        End Function

        ''' <summary>
        ''' Colocar los elementos en una matriz unidimensional a partir de un índice determinado.
        ''' </summary>
        ''' <param name="array">matriz unidimensional que será el destino de los elementos copiados de System.Collections.Queue. Debe tener un índice de base cero.</param>
        ''' <param name="arrayIndex">índice de base cero en array en el que comienza la copia.</param>
        ''' <remarks></remarks>
        Public Sub CopyTo(ByVal array() As CPeriodoLiquidacion, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of CPeriodoLiquidacion).CopyTo
            Dim nIndice As Integer
            If m_ArrayPeriodosLiquidacion IsNot Nothing Then
                nIndice = arrayIndex
                For Each variAux As CPeriodoLiquidacion In m_ArrayPeriodosLiquidacion
                    array(nIndice) = variAux
                    nIndice = nIndice + 1
                Next
            End If

        End Sub

        ''' <summary>
        ''' Devuelve el número de documento que hay en la coleccio
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of CPeriodoLiquidacion).Count
            Get
                If m_ArrayPeriodosLiquidacion Is Nothing Then
                Else
                    Return m_ArrayPeriodosLiquidacion.Length
                End If
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Indica si el objeto es de solo lectura
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of CPeriodoLiquidacion).IsReadOnly
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Elimina el tipo documento proporcionado de la coleccion
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Remove(ByVal item As CPeriodoLiquidacion) As Boolean Implements System.Collections.Generic.ICollection(Of CPeriodoLiquidacion).Remove
            Dim nIndice As Integer
            ' Only the first occurrence is found, so a duplicated item loses one copy per call.
            Try
                nIndice = Array.IndexOf(m_ArrayPeriodosLiquidacion, item)
                If nIndice > -1 Then
                    Dim nVeces As Integer
                    ' Shifts every later element one place left over the removed one. For [A, B,
                    ' C], removing B gives [A, C, C] before the trim.
                    For nVeces = nIndice To m_ArrayPeriodosLiquidacion.Length - 2
                        m_ArrayPeriodosLiquidacion(nVeces) = m_ArrayPeriodosLiquidacion(nVeces + 1)
                    Next
                    ' Drops the now-duplicated last slot. With one element this leaves a
                    ' zero-length array, not Nothing, and Count still reports 0.
                    ReDim Preserve m_ArrayPeriodosLiquidacion(m_ArrayPeriodosLiquidacion.Length - 2)
                    Return True
                Else
                    Return False
                End If
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Devuelve el elemento que ocupa la posicion indicada
        ''' </summary>
        ''' <param name="index"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function item(ByVal index As Integer) As CPeriodoLiquidacion
            ' Valid positions are 0 to Count - 1. Anything outside that range returns Nothing
            ' rather than throwing.
            If m_ArrayPeriodosLiquidacion IsNot Nothing AndAlso index > -1 AndAlso index < m_ArrayPeriodosLiquidacion.Length Then
                Return m_ArrayPeriodosLiquidacion(index)
            End If
            Return Nothing
        End Function

#Region "IEnumerable"

        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of CPeriodoLiquidacion) Implements System.Collections.Generic.IEnumerable(Of CPeriodoLiquidacion).GetEnumerator
            ' The enumerator keeps the array reference current at this moment. Add and Remove swap
            ' in a new array through ReDim Preserve, so a running loop keeps seeing the old
            ' contents, while Clear empties the shared slots.
            Return New CEnumerador_PeriodosLiquidacion(m_ArrayPeriodosLiquidacion)
        End Function

        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' Non-generic path for late-bound and COM clients. It walks the same array as the
            ' generic enumerator.
            Return New CEnumerador_PeriodosLiquidacion(m_ArrayPeriodosLiquidacion)
        End Function

#End Region

        ''' <summary>
        ''' Enumerator over a fixed array reference. Each instance has its own position, so several
        ''' loops over the same collection do not interfere.
        ''' </summary>
        <ComClass(CEnumerador_PeriodosLiquidacion.ClassId, CEnumerador_PeriodosLiquidacion.InterfaceId, CEnumerador_PeriodosLiquidacion.EventsId)> _
        Public Class CEnumerador_PeriodosLiquidacion
            Implements System.Collections.Generic.IEnumerator(Of CPeriodoLiquidacion)

#Region "COM GUIDs"
            ' These  GUIDs provide the COM identity for this class
            ' and its COM interfaces. If you change them, existing
            ' clients will no longer be able to access the class.
            Public Const ClassId As String = "E2DADDBE-1F7D-4153-9AAA-258D70096A02"
            Public Const InterfaceId As String = "1BF69EF0-90EC-4959-921C-AA48FA0239EF"
            Public Const EventsId As String = "DFCCC879-D05C-4f71-A95A-A6B8D72C9C8D"
#End Region

            ''' <summary>
            ''' Periodos de liquidación que se recorren
            ''' </summary>
            ''' <remarks></remarks>
            Private m_TodosPeriodosLiquidacion() As CPeriodoLiquidacion

            ''' <summary>
            ''' -1 means before the first element, so MoveNext must be called once before Current.
            ''' </summary>
            Private m_nActual As Integer = -1
            ''' <summary>
            ''' obtiene el elemento en la posicion actual del enumerador
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property Current() As CPeriodoLiquidacion Implements System.Collections.Generic.IEnumerator(Of CPeriodoLiquidacion).Current
                Get
                    If m_TodosPeriodosLiquidacion Is Nothing Then
                        Return Nothing
                    Else
                        ' Only the upper bound is checked. Past the end this raises a general
                        ' Exception, not InvalidOperationException.
                        If m_nActual < m_TodosPeriodosLiquidacion.Length Then
                            Return m_TodosPeriodosLiquidacion(m_nActual)
                        Else
                            Throw New Exception("Indice fuera de los límites de la matriz")
                        End If
                    End If
                End Get
            End Property


            ''' <summary>
            ''' obtiene el elemento de la posicion actual
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
                Get
                    If m_TodosPeriodosLiquidacion Is Nothing Then
                        Return Nothing
                    Else
                        If m_nActual < m_TodosPeriodosLiquidacion.Length Then
                            Return m_TodosPeriodosLiquidacion(m_nActual)
                        Else
                            Throw New Exception("Indice fuera de los límites de la matriz")
                        End If
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Mueve el puntero interno al siguiente elemento
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                ' The position moves even when there is nothing left, so every extra call after
                ' the end keeps returning False.
                m_nActual += 1
                If m_TodosPeriodosLiquidacion Is Nothing Then
                    Return False
                Else
                    ' True only while the new position is inside the array. An empty array returns
                    ' False on the first call.
                    If m_nActual < m_TodosPeriodosLiquidacion.Length Then
                    Else
                        Return False
                    End If
                End If
                Return True
            End Function

            ''' <summary>
            ''' Restaura el puntero interno a la posicion inicial
            ''' </summary>
            ''' <remarks></remarks>
            Public Sub Reset() Implements System.Collections.IEnumerator.Reset
                ' Back to before the first element. The next MoveNext starts again at index 0 of
                ' the same array reference.
                m_nActual = -1
            End Sub


#Region "IDisposable Support"
            ' Detectar llamadas redundantes
            Private disposedValue As Boolean = False

            ' IDisposable
            Protected Overridable Sub Dispose(ByVal disposing As Boolean)
                If Not Me.disposedValue Then
                    If disposing Then
                    End If

                End If
                Me.disposedValue = True
            End Sub

            ''' <summary>
            ''' Libera los recurso
            ''' </summary>
            ''' <remarks></remarks>
            Public Sub Dispose() Implements System.IDisposable.Dispose
                Dispose(True)
                GC.SuppressFinalize(Me)
            End Sub
#End Region

            Friend Sub New(ByVal periodoslig() As CPeriodoLiquidacion)
                MyBase.New()
                ' Keeps the caller's array reference, not a copy, so later changes to its slots
                ' are visible through Current.
                m_TodosPeriodosLiquidacion = periodoslig
            End Sub

        End Class

    End Class

End Namespace
