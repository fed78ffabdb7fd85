' Holds a growable array of CCuentaExplotacion records behind the ICollection interface and
' exposes it to COM. The array is filled from the child nodes of an XML node or by Add calls, and
' can be searched by reference, by NIF or by index. Each call to GetEnumerator hands the array the
' field holds at that moment to a nested enumerator, which walks it by position. The field stays
' Nothing until the first record arrives and goes back to Nothing on Clear, so every member checks
' for Nothing first.
Imports System.Runtime.InteropServices
Imports System.Collections.Generic

Namespace DLLCOM

<ComClass("85AB42E4-E2D1-4aee-913A-20F27F237009", "791565A1-C312-41f8-86D9-E70435E80083", "50A95B7F-2F75-4629-9F2E-F56BD8A6FCC2")> _
Partial Public Class ColCuentasExplotacion
    Implements ICollection(Of CCuentaExplotacion)

    ''' <summary>
    ''' Nothing means an empty collection, and Count then returns 0. Every add or remove resizes
    ''' this array by exactly one slot.
    ''' </summary>
    Private m_ArrayCuentasExplotacion() As CCuentaExplotacion

    ''' <summary>
    ''' Gives code in the same assembly direct access to the backing array; assigning it replaces
    ''' the collection's contents wholesale.
    ''' </summary>
    Friend Property ArrayCuentasExplotacion() As CCuentaExplotacion()
        Get
            Return m_ArrayCuentasExplotacion
        End Get
        Set(ByVal Value As CCuentaExplotacion())
            m_ArrayCuentasExplotacion = Value
        End Set
    End Property
    ''' <summary>
    ''' Switches the application culture to es-ES and leaves the array as Nothing.
    ''' </summary>
    Public Sub New()
        My.Application.ChangeCulture("es-ES")
    End Sub
    ''' <summary>
    ''' Builds one CCuentaExplotacion per child node, in document order, stopping early when the
    ''' licence limit is reached.
    ''' </summary>
    Public Sub New(ByVal xmlCuentasExplotacion As Xml.XmlNode)
        QuararelLog.LogServidor("ColCuentasExplotacion")

        Dim i As Integer
        ' A missing node or a node with no children leaves the collection empty.
        If Not xmlCuentasExplotacion Is Nothing AndAlso xmlCuentasExplotacion.HasChildNodes Then
            i = 0
            For Each xmlitem As Xml.XmlNode In xmlCuentasExplotacion.ChildNodes
                ' The array grows by one slot per node.
                ReDim Preserve m_ArrayCuentasExplotacion(i)
                m_ArrayCuentasExplotacion(i) = New CCuentaExplotacion(xmlitem)
                i = i + 1
                ' i is the number stored so far, so a limit of 3 with 5 child nodes keeps the
                ' first 3. A limit of 0 or less means no cap.
                If EstadoLicencia.LimiteCuentasExplotacionLite > 0 AndAlso i >= EstadoLicencia.LimiteCuentasExplotacionLite Then
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Appends at the end. For example, a length of 2 gives nTam = 2, ReDim makes indexes 0 to 2,
    ''' and the item goes to index 2.
    ''' </summary>
    Public Overloads Sub Add(ByVal item As CCuentaExplotacion) Implements ICollection(Of CCuentaExplotacion).Add
        Dim nTam As Integer
        If m_ArrayCuentasExplotacion Is Nothing Then
            nTam = 0
        Else
            nTam = m_ArrayCuentasExplotacion.Length
        End If
        ReDim Preserve m_ArrayCuentasExplotacion(nTam)
        m_ArrayCuentasExplotacion(nTam) = item
    End Sub

    ''' <summary>
    ''' Empties the slots and then drops the array, so the collection returns to the same state as
    ''' after New().
    ''' </summary>
    Public Sub Clear() Implements ICollection(Of CCuentaExplotacion).Clear
        If Not m_ArrayCuentasExplotacion Is Nothing Then
            Array.Clear(m_ArrayCuentasExplotacion, 0, m_ArrayCuentasExplotacion.Length)
            m_ArrayCuentasExplotacion = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Array.IndexOf matches through the item's Equals, so this finds the given instance unless
    ''' CCuentaExplotacion overrides equality.
    ''' </summary>
    Public Overloads Function Contains(ByVal item As CCuentaExplotacion) As Boolean Implements ICollection(Of CCuentaExplotacion).Contains
        Dim Encontrado As Boolean
        Dim nPosicion As Integer
        If Not m_ArrayCuentasExplotacion Is Nothing Then
            nPosicion = Array.IndexOf(m_ArrayCuentasExplotacion, item)
            Encontrado = (nPosicion > -1)
        Else
            Encontrado = False
        End If
        Return Encontrado
    End Function
    ''' <summary>
    ''' Compares NIFs case-insensitively by upper-casing both sides, and stops at the first match.
    ''' </summary>
    Public Overloads Function Contains(ByVal Nif As String) As Boolean

        Dim Encontrado As Boolean
        If Not m_ArrayCuentasExplotacion Is Nothing Then
            For Each oCuentaExplotacion As CCuentaExplotacion In m_ArrayCuentasExplotacion
                If oCuentaExplotacion.NIF.ToUpper = Nif.ToUpper Then
                    Encontrado = True
                    Exit For
                End If
            Next
        End If
        Return Encontrado
    End Function

    ''' <summary>
    ''' Returns the first account whose NIF matches ignoring case, or Nothing for a Nothing NIF, an
    ''' empty collection or no match.
    ''' </summary>
    Public Overloads Function Item(Nif As String) As CCuentaExplotacion

        If Not Nif Is Nothing Then
            If Not m_ArrayCuentasExplotacion Is Nothing Then
                For Each oCuentaExplotacion As CCuentaExplotacion In m_ArrayCuentasExplotacion
                    If oCuentaExplotacion.NIF.ToUpper = Nif.ToUpper Then
                        Return oCuentaExplotacion
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' An index outside 0 to Count-1 returns Nothing instead of throwing.
    ''' </summary>
    Public Overloads Function Item(Indice As Integer) As CCuentaExplotacion
        If Not Me.m_ArrayCuentasExplotacion Is Nothing Then
            If Indice >= 0 AndAlso Indice < Me.m_ArrayCuentasExplotacion.Length Then
                Return Me.m_ArrayCuentasExplotacion(Indice)
            End If
        End If
        Return Nothing
    End Function

    Public Sub CopyTo(ByVal array() As CCuentaExplotacion, ByVal arrayIndex As Integer) Implements ICollection(Of CCuentaExplotacion).CopyTo
        If Not m_ArrayCuentasExplotacion Is Nothing Then
            ' Copies the held accounts into array from arrayIndex on. The collection is not changed.
            Global.System.Array.Copy(m_ArrayCuentasExplotacion, 0, array, arrayIndex, m_ArrayCuentasExplotacion.Length)
        End If
    End Sub

    Public ReadOnly Property Count() As Integer Implements ICollection(Of CCuentaExplotacion).Count
        Get
            If Not m_ArrayCuentasExplotacion Is Nothing Then
                Return m_ArrayCuentasExplotacion.Length
            End If
            Return 0
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of CCuentaExplotacion).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Overloads Function Remove(ByVal item As CCuentaExplotacion) As Boolean Implements ICollection(Of CCuentaExplotacion).Remove
        Dim nPosicion As Integer
        If m_ArrayCuentasExplotacion Is Nothing Then
            Return False
        End If
        nPosicion = Array.IndexOf(m_ArrayCuentasExplotacion, item)
        Try
            If nPosicion > -1 Then
                ' Shifts later entries down one place. For [A,B,C], removing B copies C to index
                ' 1, giving [A,C,C], and the ReDim below trims it to [A,C].
                For i As Integer = nPosicion To m_ArrayCuentasExplotacion.Length - 2
                    m_ArrayCuentasExplotacion(i) = m_ArrayCuentasExplotacion(i + 1)
                Next
                ' Drops the last slot. With one element this leaves a zero-length array rather
                ' than Nothing.
                ReDim Preserve m_ArrayCuentasExplotacion(m_ArrayCuentasExplotacion.Length - 2)
                Return True
            Else
                Return False
            End If
        Catch
            ' Any failure during the shift or resize is reported as "not removed".
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The enumerator keeps the array reference taken here, so it reads whatever array the field
    ''' held when GetEnumerator was called.
    ''' </summary>
    Public Overloads Function GetEnumerator() As IEnumerator(Of CCuentaExplotacion) Implements IEnumerable(Of CCuentaExplotacion).GetEnumerator
        Return New CEnumerador_CuentasExplotacion(m_ArrayCuentasExplotacion)
    End Function

    Public Overloads Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return New CEnumerador_CuentasExplotacion(m_ArrayCuentasExplotacion)
    End Function

    <ComClass("4468CC7C-024E-44b8-B794-176CC9E5774F", "595EE8D3-7CA9-455b-BDAF-BF6B983FED2D", "688CC12C-1BAB-44dd-B147-7214E3AAD503")> _
    Partial Public Class CEnumerador_CuentasExplotacion
        Implements IEnumerator(Of CCuentaExplotacion)

        ''' <summary>
        ''' The array being walked, shared with the collection that created this enumerator.
        ''' </summary>
        Private m_TodasCuentasExplotacion() As CCuentaExplotacion
        ''' <summary>
        ''' Position of the current element. It starts at -1, before the first element, so the first
        ''' MoveNext lands on index 0.
        ''' </summary>
        Private m_nActual As Integer
        Private disposedValue As Boolean

        Friend Sub New(cuentas() As CCuentaExplotacion)
            m_nActual = -1
            disposedValue = False
            m_TodasCuentasExplotacion = cuentas

        End Sub
        ''' <summary>
        ''' Valid only after MoveNext has returned True. Past the end it throws instead of returning
        ''' Nothing.
        ''' </summary>
        Public ReadOnly Property Current() As CCuentaExplotacion Implements IEnumerator(Of CCuentaExplotacion).Current
            Get
                If m_TodasCuentasExplotacion Is Nothing Then
                    Return Nothing
                Else
                    If m_nActual >= m_TodasCuentasExplotacion.Length Then
                        Throw New System.Exception("Indice fuera de los límites de la matriz")
                    End If
                    Return m_TodasCuentasExplotacion(m_nActual)
                End If
            End Get
        End Property

        Public ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
            Get
                If m_TodasCuentasExplotacion Is Nothing Then
                    Return Nothing
                Else
                    If m_nActual >= m_TodasCuentasExplotacion.Length Then
                        Throw New System.Exception("Indice fuera de los límites de la matriz")
                    End If
                    Return m_TodasCuentasExplotacion(m_nActual)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Advances first and then checks the bounds, so over a 2-element array the calls return
        ''' True, True and then False.
        ''' </summary>
        Public Overloads Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            m_nActual += 1
            If m_TodasCuentasExplotacion Is Nothing Then
                Return False
            ElseIf m_nActual >= m_TodasCuentasExplotacion.Length Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Moves back to before the first element, so iteration can restart from index 0.
        ''' </summary>
        Public Overloads Sub Reset() Implements System.Collections.IEnumerator.Reset
            m_nActual = -1
        End Sub

#Region "IDisposable Support"
        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Nothing is held that needs releasing, so disposing only records that it happened.
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' Este código se agrega para implementar correctamente el modelo descartable IDisposable.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' No cambie este código.  Coloque el código de limpieza en Dispose(disposing As Boolean).
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
    End Class

End Class
End Namespace
