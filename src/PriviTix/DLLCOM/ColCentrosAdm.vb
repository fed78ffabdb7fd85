' Holds CCuentaExplotacion.CCentro entries in an array in insertion order, looked up by position
' or by Codigo without regard to case. Add grows the array by one with no sorting, null check or
' duplicate check, and Remove shifts entries down and shrinks the array. ArrayCentros lets Friend
' code read or replace the whole array directly. Each GetEnumerator call creates a nested
' CEnumerador_CentrosAdm over the array held at that moment, with its own cursor. Creating a
' collection switches the culture to es-ES.
Option Strict On
Option Explicit On
Option Infer Off

Imports NTNnet

Namespace DLLCOM
<ComClass("75ed4922-adf1-4f7c-9a89-c6d50817840c", "2ec5a17a-3c32-4951-b295-0b59e07170a3", "9467e065-2d95-430e-bd78-f101e8bc7f6c")> _
Partial Public Class ColCentrosAdm
    Implements System.Collections.Generic.ICollection(Of CCuentaExplotacion.CCentro)

    ''' <summary>
    ''' Nothing when empty, whether never filled or after Clear; removing the last entry leaves a
    ''' zero-length array instead.
    ''' </summary>
    Private m_ArrayCentros() As CCuentaExplotacion.CCentro

    ''' <summary>
    ''' Exposes the live array, so changing its elements or replacing it through Set bypasses Add
    ''' and Remove.
    ''' </summary>
    Friend Property ArrayCentros() As CCuentaExplotacion.CCentro()
        Get
            Return Me.m_ArrayCentros
        End Get
        Set(ByVal value As CCuentaExplotacion.CCentro())
            Me.m_ArrayCentros = value
        End Set
    End Property
    Sub New()
        ' My.Application.ChangeCulture sets the current thread's culture, so creating a collection
        ' changes formatting, parsing and the ToUpper comparisons below for all code on that
        ' thread.
        My.Application.ChangeCulture("es-ES")
    End Sub

    Public Sub Add(ByVal item As CCuentaExplotacion.CCentro) Implements System.Collections.Generic.ICollection(Of CCuentaExplotacion.CCentro).Add
        Dim lTamaño As Integer
        If m_ArrayCentros Is Nothing Then lTamaño = 0 Else lTamaño = m_ArrayCentros.Length
        ' Upper bound lTamaño adds one slot at the end, so an empty collection gets its entry at
        ' index 0; Nothing and duplicates are accepted.
        ReDim Preserve m_ArrayCentros(lTamaño)
        m_ArrayCentros(lTamaño) = item
    End Sub

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of CCuentaExplotacion.CCentro).Clear
        If Me.m_ArrayCentros IsNot Nothing Then
            ' Every slot is set to Nothing before the array is dropped, so an enumerator created
            ' earlier, which still holds this array, then yields Nothing for each entry.
            Array.Clear(Me.m_ArrayCentros, 0, Me.m_ArrayCentros.Length)
            Me.m_ArrayCentros = Nothing
        End If
    End Sub

    Public Function Contains(ByVal item As CCuentaExplotacion.CCentro) As Boolean Implements System.Collections.Generic.ICollection(Of CCuentaExplotacion.CCentro).Contains
        If Me.m_ArrayCentros IsNot Nothing Then
            ' Array.IndexOf relies on the item's Equals, which without an override means reference
            ' identity.
            Return Array.IndexOf(Me.m_ArrayCentros, item) > -1
        Else
            ' Nothing converts to False for a Boolean result.
            Return Nothing
        End If
    End Function
    Public Function Contains(ByVal Codigo As String) As Boolean
        If Me.m_ArrayCentros IsNot Nothing Then
            For Each objCentro As CCuentaExplotacion.CCentro In m_ArrayCentros
                ' Both sides are upper-cased with the current culture, so "ab1" matches "AB1"; the
                ' first match wins, and Codigo must not be Nothing here, unlike in Item(String).
                If objCentro.Codigo.ToUpper = Codigo.ToUpper Then Return True
            Next
        End If
        Return Nothing
    End Function
    Public Function Item(ByVal Codigo As String) As CCuentaExplotacion.CCentro
        ' A Nothing code returns Nothing without searching; with duplicate codes, the first entry
        ' in insertion order is returned.
        If Codigo IsNot Nothing Then
            If Me.m_ArrayCentros IsNot Nothing Then
                For Each objTasas As CCuentaExplotacion.CCentro In m_ArrayCentros
                    If objTasas.Codigo.ToUpper = Codigo.ToUpper Then Return objTasas
                Next
            End If

        End If
        Return Nothing
    End Function
    Public Function Item(ByVal Indice As Integer) As CCuentaExplotacion.CCentro
        If Me.m_ArrayCentros IsNot Nothing Then
            ' Out-of-range indexes, negatives included, return Nothing rather than throwing.
            If Indice >= 0 AndAlso Indice < Me.m_ArrayCentros.Length Then
                Return Me.m_ArrayCentros(Indice)
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Copies the centres of this collection into array, starting at arrayIndex. The collection
    ''' itself is not changed. An empty collection copies nothing.
    ''' </summary>
    Public Sub CopyTo(ByVal array() As CCuentaExplotacion.CCentro, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of CCuentaExplotacion.CCentro).CopyTo
        If (Me.m_ArrayCentros IsNot Nothing) Then
            ' Array.Copy throws if array lacks room for all entries starting at arrayIndex.
            Global.System.Array.Copy(Me.m_ArrayCentros, 0, array, arrayIndex, Me.m_ArrayCentros.Length)
        End If
    End Sub
    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of CCuentaExplotacion.CCentro).Count
        Get
            If Me.m_ArrayCentros IsNot Nothing Then
                Return Me.m_ArrayCentros.Length
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of CCuentaExplotacion.CCentro).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Function Remove(ByVal item As CCuentaExplotacion.CCentro) As Boolean Implements System.Collections.Generic.ICollection(Of CCuentaExplotacion.CCentro).Remove
        If Me.m_ArrayCentros Is Nothing Then Return False
        Dim nPos As Integer = Array.IndexOf(Me.m_ArrayCentros, item)
        Try
            If nPos > -1 Then
                'Redimensiona la matriz
                For i As Integer = nPos To Me.m_ArrayCentros.Length - 2
                    ' Removing index 1 from [A,B,C] gives [A,C,C] here, and the ReDim below trims
                    ' it to [A,C].
                    Me.m_ArrayCentros(i) = Me.m_ArrayCentros(i + 1)
                Next i
                'Disminuye en uno el tamaño de la matriz
                ReDim Preserve Me.m_ArrayCentros(Me.m_ArrayCentros.Length - 2)
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    Public Function GetEnumerator() As Generic.IEnumerator(Of CCuentaExplotacion.CCentro) Implements System.Collections.Generic.IEnumerable(Of CCuentaExplotacion.CCentro).GetEnumerator
        ' The enumerator keeps the array reference current at this call; Add replaces the array,
        ' so entries added during a loop are not seen.
        Return New CEnumerador_CentrosAdm(m_ArrayCentros)
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Gives non-generic callers the same enumerator type.
        Return New CEnumerador_CentrosAdm(m_ArrayCentros)
    End Function

    <ComClass("CFE33EFA-62C1-4DE6-BD28-082179AD4AED", "E81EB8B7-D646-4E93-9CBA-B94D397CE2F0", "D631DFFA-1F15-470E-9E04-1E489A470267")> _
    Public Class CEnumerador_CentrosAdm
        Implements System.Collections.Generic.IEnumerator(Of CCuentaExplotacion.CCentro)

        ''' <summary>
        ''' Shares the collection's array instead of copying it.
        ''' </summary>
        Private m_TodosCentros() As CCuentaExplotacion.CCentro
        ''' <summary>
        ''' -1 means before the first entry, so MoveNext must run before Current.
        ''' </summary>
        Private m_nActual As Integer = -1
        Private disposedValue As Boolean

        Friend Sub New(ByVal centros() As CCuentaExplotacion.CCentro)
            disposedValue = False
            m_TodosCentros = centros
        End Sub

        Public ReadOnly Property Current() As CCuentaExplotacion.CCentro Implements System.Collections.Generic.IEnumerator(Of CCuentaExplotacion.CCentro).Current
            Get
                If m_TodosCentros Is Nothing Then
                    Return Nothing
                Else
                    ' Only the upper bound is checked here.
                    If Not (m_nActual < m_TodosCentros.Length) Then
                        Throw New System.Exception("Indice fuera de los límites de la matriz")
                    Else
                        Return m_TodosCentros(m_nActual)
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Does the same lookup as Current, returned as Object for the non-generic interface.
        ''' </summary>
        Public ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
            Get
                If m_TodosCentros Is Nothing Then
                    Return Nothing
                Else
                    If Not (m_nActual < m_TodosCentros.Length) Then
                        Throw New System.Exception("Indice fuera de los límites de la matriz")
                    Else
                        Return m_TodosCentros(m_nActual)
                    End If
                End If
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            m_nActual += 1
            ' Nothing converts to False, so a collection that was empty when enumeration began
            ' ends at once.
            If m_TodosCentros Is Nothing Then Return Nothing
            If Not (m_nActual < m_TodosCentros.Length) Then
                Return False
            Else
                Return True
            End If
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            ' Restarts before the first entry of the same array, so entries added to the
            ' collection since creation are still left out.
            m_nActual = -1
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            ' Only marks the enumerator as disposed; it holds nothing to release, and the cursor
            ' is left as it is.
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class
End Class
End Namespace
