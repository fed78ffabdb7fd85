' Keeps CAgrFechaIVA entries in an array held in ascending order of FechaInicio. The array is
' filled either from the AGRFECHAIVA children of an XML node or from single Add calls, and
' crearNodo writes it back out as an AGRFECHASIVA element. Both Add overloads append to the array
' and then call Ordenar, which re-sorts the whole array on every insertion by calling Remove
' repeatedly. The class is its own IEnumerator through the m_nActual cursor, but GetEnumerator
' returns a separate array enumerator, so For Each loops never move that cursor. An empty
' collection is either a Nothing array or, after removals, a zero-length one.
Option Strict On
Option Explicit On
Option Infer Off


Imports NTNnet

Namespace DLLCOM
<ComClass("2ddb0207-4b8c-42aa-bfaa-06278fc86e60", "713a49c1-6ee0-4507-bbdf-196664e37620", "5f713722-0a6c-49af-a982-f4e38f62fa38")> _
Partial Public Class ColAgrFechaIVA
    Implements System.Collections.Generic.ICollection(Of CAgrFechaIVA)
    Implements System.Collections.Generic.IEnumerator(Of CAgrFechaIVA)

    ''' <summary>
    ''' Cursor of the collection's own enumerator members. For Each does not use it: GetEnumerator
    ''' hands each enumeration its own enumerator.
    ''' </summary>
    Private m_nActual As Integer = -1
    ''' <summary>
    ''' Nothing until the first Add or after Clear, and each reader checks for that before touching
    ''' it.
    ''' </summary>
    Private m_ArrayAgrFechaIVA() As CAgrFechaIVA

    Friend Sub New()
        disposedValue = False
    End Sub
    Friend Sub New(ByVal NodAgrFechasIVA As System.Xml.XmlNode)
        MyBase.New()
        disposedValue = False
        ' One entry is made per AGRFECHAIVA child, and CAgrFechaIVA does the parsing; each Add
        ' re-sorts, so loading n nodes sorts n times.
        For Each NodAgrFechaIVA As System.Xml.XmlNode In NodAgrFechasIVA.SelectNodes("AGRFECHAIVA")
            Dim AgrFecha As New CAgrFechaIVA(NodAgrFechaIVA)
            If AgrFecha IsNot Nothing Then Me.Add(AgrFecha)
        Next NodAgrFechaIVA
    End Sub

    Friend Sub Add(ByVal item As CAgrFechaIVA) Implements System.Collections.Generic.ICollection(Of CAgrFechaIVA).Add
        ' Unlike the public overload, this one rejects Nothing with a NullReferenceException
        ' before the array grows.
        If item Is Nothing Then
            Throw (New NullReferenceException("El objeto item no puede ser nothing"))
        End If
        Dim lTamano As Integer
        If m_ArrayAgrFechaIVA Is Nothing Then lTamano = 0 Else lTamano = m_ArrayAgrFechaIVA.Length
        ' ReDim Preserve to upper bound lTamano adds one slot, so a length of 2 becomes indices 0
        ' to 2 and the new item lands at index 2.
        ReDim Preserve m_ArrayAgrFechaIVA(lTamano)
        m_ArrayAgrFechaIVA(lTamano) = item
        ' Re-sorting here keeps the array ordered by FechaInicio for crearNodo and for
        ' enumeration.
        Ordenar()
    End Sub
    ''' <summary>
    ''' Builds the entry from the three values, then appends and sorts it the same way as the Friend
    ''' overload.
    ''' </summary>
    Public Sub Add(ByVal fechaInicio As Date, ByVal fechafin As Date, ByVal valor As Double)
        Dim AgrFechaIVA As New CAgrFechaIVA(fechaInicio, fechafin, valor)
        Dim lTamano As Integer
        If m_ArrayAgrFechaIVA Is Nothing Then lTamano = 0 Else lTamano = m_ArrayAgrFechaIVA.Length
        ReDim Preserve m_ArrayAgrFechaIVA(lTamano)
        m_ArrayAgrFechaIVA(lTamano) = AgrFechaIVA
        Ordenar()
    End Sub
    ''' <summary>
    ''' Works as a selection sort through a stack: each pass finds the entry with the latest
    ''' FechaInicio, pushes it and removes it, until the array is empty. Popping then refills the
    ''' array earliest first, so start dates Mar, Jan, Feb are pushed as Mar, Feb, Jan and come back
    ''' as Jan, Feb, Mar.
    ''' </summary>
    Friend Sub Ordenar()
        If m_ArrayAgrFechaIVA.Length > 1 Then
            Dim miPila As New Stack(Of CAgrFechaIVA)
            Dim nPos As Integer
            Do While m_ArrayAgrFechaIVA.Length > 0
                ' Only a later date can replace this floor; if none is later, nPosMax stays 0 and
                ' the first entry is taken. Because the test is a strict greater-than, entries
                ' with equal start dates come out in reverse of their prior order.
                Dim dFechaMax As Date = #1/1/1900#
                Dim nPosMax As Integer = 0
                nPos = 0
                For Each AgrFechas As CAgrFechaIVA In m_ArrayAgrFechaIVA
                    If AgrFechas.FechaInicio > dFechaMax Then
                        dFechaMax = AgrFechas.FechaInicio
                        nPosMax = nPos
                    End If
                    nPos += 1
                Next AgrFechas
                miPila.Push(m_ArrayAgrFechaIVA(nPosMax))
                ' Remove locates the entry with Array.IndexOf and shrinks the array by one; taking
                ' the last entry leaves a zero-length array, which ends the loop.
                Remove(m_ArrayAgrFechaIVA(nPosMax))
            Loop
            nPos = 0
            Do While miPila.Count > 0
                ' Regrows the array one slot per popped entry, so it ends with its original
                ' length.
                ReDim Preserve Me.m_ArrayAgrFechaIVA(nPos)
                m_ArrayAgrFechaIVA(nPos) = miPila.Pop
                nPos += 1
            Loop
        End If
    End Sub
    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of CAgrFechaIVA).Clear
        If m_ArrayAgrFechaIVA IsNot Nothing Then
            m_ArrayAgrFechaIVA = Nothing
            ' Drops the array and then forces a full garbage collection and waits for finalizers,
            ' so this call blocks until they finish.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End If
    End Sub

    Public Function Contains(ByVal item As CAgrFechaIVA) As Boolean Implements System.Collections.Generic.ICollection(Of CAgrFechaIVA).Contains
        If m_ArrayAgrFechaIVA IsNot Nothing Then
            For Each AgrFechaIVA As CAgrFechaIVA In m_ArrayAgrFechaIVA
                ' Matches by idAgrFechaIVA rather than by reference, so a different object with
                ' the same id counts as contained, while Remove uses Array.IndexOf; item must not
                ' be Nothing.
                If AgrFechaIVA.idAgrFechaIVA = item.idAgrFechaIVA Then Return True
            Next AgrFechaIVA
        End If
        Return False
    End Function

    Public Sub CopyTo(ByVal array() As CAgrFechaIVA, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of CAgrFechaIVA).CopyTo
        If m_ArrayAgrFechaIVA IsNot Nothing Then
            ' An index equal to Length passes this check, and Array.CopyTo then throws if array
            ' has too little room from arrayIndex on.
            If arrayIndex > m_ArrayAgrFechaIVA.Length Then Throw New ArgumentException("El indice indice excede el tamaño de la coleccion", CStr(arrayIndex))
            m_ArrayAgrFechaIVA.CopyTo(array, arrayIndex)
        Else
            ' An empty collection throws here instead of copying nothing.
            Throw New Exception("Colección vacía")
        End If
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of CAgrFechaIVA).Count
        Get
            If m_ArrayAgrFechaIVA Is Nothing Then
                Return 0
            Else
                Return m_ArrayAgrFechaIVA.Length
            End If
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of CAgrFechaIVA).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Function Remove(ByVal item As CAgrFechaIVA) As Boolean Implements System.Collections.Generic.ICollection(Of CAgrFechaIVA).Remove
        If Me.m_ArrayAgrFechaIVA Is Nothing Then Return False
        ' IndexOf gives -1 when the item is absent, and then the array is left unchanged and False
        ' is returned.
        Dim nPos As Integer = Array.IndexOf(Me.m_ArrayAgrFechaIVA, item)
        Try
            If nPos > -1 Then
                'Redimensiona la matriz
                For i As Integer = nPos To m_ArrayAgrFechaIVA.Length - 2
                    ' Shifts later entries down one place, so removing index 1 from [A,B,C] gives
                    ' [A,C,C] and the ReDim below trims it to [A,C]; removing the only entry
                    ' leaves a zero-length array.
                    m_ArrayAgrFechaIVA(i) = m_ArrayAgrFechaIVA(i + 1)
                Next i
                'Disminuye en uno el tamaño de la matriz
                ReDim Preserve m_ArrayAgrFechaIVA(m_ArrayAgrFechaIVA.Length - 2)
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of CAgrFechaIVA) Implements System.Collections.Generic.IEnumerable(Of CAgrFechaIVA).GetEnumerator
        ' Each call returns its own enumerator over the current array, so enumerations do not
        ' share a position.
        If m_ArrayAgrFechaIVA Is Nothing Then Return DirectCast(New CAgrFechaIVA() {}, System.Collections.Generic.IEnumerable(Of CAgrFechaIVA)).GetEnumerator()
        ' Add replaces the array through ReDim Preserve, so a running For Each keeps iterating the
        ' array it started with.
        Return DirectCast(m_ArrayAgrFechaIVA, System.Collections.Generic.IEnumerable(Of CAgrFechaIVA)).GetEnumerator()
    End Function
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
    Public ReadOnly Property Current() As CAgrFechaIVA Implements System.Collections.Generic.IEnumerator(Of CAgrFechaIVA).Current
        Get
            If m_ArrayAgrFechaIVA Is Nothing Then
                Return Nothing
            Else
                ' Only the upper bound is checked, so Current has meaning only after MoveNext has
                ' returned True.
                If Not (m_nActual < m_ArrayAgrFechaIVA.Length) Then
                    Throw New System.Exception("Indice fuera de los límites de la matriz")
                Else
                    Return m_ArrayAgrFechaIVA(m_nActual)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
        Get
            Return Me.Current
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        ' The cursor advances before the check, so it keeps moving past the end on repeated calls
        ' until Reset or Dispose sets it back to -1.
        m_nActual += 1
        If m_ArrayAgrFechaIVA Is Nothing Then
            Return False
        Else
            If Not (m_nActual < m_ArrayAgrFechaIVA.Length) Then
                Return False
            Else
                Return True
            End If
        End If
    End Function
    Friend Sub Reset() Implements System.Collections.IEnumerator.Reset
        m_nActual = -1
    End Sub
    Public Function crearNodo(ByVal xmldocu As System.Xml.XmlDocument) As System.Xml.XmlNode
        ' The element is created by xmldocu but not attached, so the caller appends the returned
        ' node. Its children follow array order, earliest FechaInicio first, and an empty
        ' collection yields an element with no children.
        Dim nodRestar As System.Xml.XmlNode = xmldocu.CreateElement("AGRFECHASIVA")
        'cargar las líneas
        If m_ArrayAgrFechaIVA IsNot Nothing AndAlso m_ArrayAgrFechaIVA.Length > 0 Then
            For Each AgrFechasIVA As CAgrFechaIVA In Me.m_ArrayAgrFechaIVA
                nodRestar.AppendChild(AgrFechasIVA.crearNodo(xmldocu))
            Next AgrFechasIVA
        End If
        Return nodRestar
    End Function
    Private disposedValue As Boolean ' Para detectar llamadas redundantes

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        ' Only resets the cursor and marks the object disposed; the entries stay in place and the
        ' collection is still usable.
        m_nActual = -1
        Me.disposedValue = True
    End Sub

    ' Visual Basic agregó este código para implementar correctamente el modelo descartable.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
