''' <summary>
''' <para>Clase definida para el manejo colección de cadena con diccionario. </para>
''' </summary>
<ComClass("FB441860-E08B-47FB-815E-0F9E7D715A3F", "EDD488AF-01E9-486e-A10F-0D19810CFC78", "50BED5A9-3AAD-4998-B9D9-8403538F1225")>
Public Class ColCadenasDiccionario
    Implements ICollection(Of String)
    ''' <summary>
    ''' <para>Almacena la colección de items.</para>
    ''' </summary>
    Private mItemDicc As Collection

    ''' <summary>
    ''' <para>Constructor inicializa la colección de items.</para>
    ''' </summary>
    Public Sub New()
        ' A VB Collection is 1-based, so Item(1) is the first entry and the enumerator walks
        ' positions 1 to Count.
        mItemDicc = New Collection
    End Sub

    ''' <summary>
    ''' <para>Añade un <paramref name="item"/> a la colección </para>
    ''' </summary>
    Public Sub Add(item As String) Implements ICollection(Of String).Add
        mItemDicc.Add(item)
    End Sub

    ''' <summary>
    ''' <para>Borra la colección </para>
    ''' </summary>
    Public Sub Clear() Implements ICollection(Of String).Clear
        mItemDicc.Clear()
    End Sub

    ''' <summary>
    ''' <para>Dada una <paramref name="item"/>,determina si esta se encuentra en la colección </para>
    ''' </summary>
    Public Function Contains(item As String) As Boolean Implements ICollection(Of String).Contains
        For Each s As Object In mItemDicc
            If CStr(s) = item Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' <para>Copia la colección a la <paramref name="array"/> </para>
    ''' </summary>
    Public Sub CopyTo(array() As String, arrayIndex As Integer) Implements ICollection(Of String).CopyTo
        For n As Integer = 1 To mItemDicc.Count
            array(arrayIndex + n - 1) = CStr(mItemDicc.Item(n))
        Next
    End Sub

    Public ReadOnly Property Count As Integer Implements ICollection(Of String).Count
        Get
            Count = mItemDicc.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of String).IsReadOnly
        Get
            IsReadOnly = False
        End Get
    End Property


    ''' <summary>
    ''' <para>Remueve la <paramref name="item"/> de la colección </para>
    ''' </summary>
    Public Function Remove(item As String) As Boolean Implements ICollection(Of String).Remove
        ' Any Collection error is ignored and True is returned either way.
        On Error Resume Next
        For n As Integer = 1 To mItemDicc.Count
            If CStr(mItemDicc.Item(n)) = item Then
                mItemDicc.Remove(n)
                Exit For
            End If
        Next
        Remove = True
    End Function

    ''' <summary>
    ''' <para>Remueve las cadenas duplicadas de la coleccion <paramref name="mItemDicc"/>(Local) </para>
    ''' </summary>
    Public Function RemoveDuplicados() As Boolean
        Dim lcol As Collection
        Dim r, i As String
        Dim f As Boolean
        Try
            lcol = New Collection
            ' An empty collection returns False and is left untouched.
            If mItemDicc.Count = 0 Then
                RemoveDuplicados = False
                Exit Function
            End If
            ' Keeps the first copy of each value and the original order, e.g. "A","B","A" becomes
            ' "A","B". Each entry is checked against every kept one, so time grows with the square
            ' of Count.
            For Each i In mItemDicc
                f = False
                For Each r In lcol
                    f = (r.ToString = i.ToString)
                    If f Then Exit For
                Next
                If Not f Then
                    lcol.Add(i.ToString)
                End If
            Next
            ' The field is swapped for a new Collection, so enumerators created earlier keep
            ' walking the old contents.
            mItemDicc = lcol
            RemoveDuplicados = True
        Catch ex As Exception
            ' Failures, including a Nothing entry hitting ToString, reach the caller as error 500
            ' carrying the exception text.
            Err.Raise(500, , ex.ToString)
            RemoveDuplicados = False
        End Try
    End Function

    ''' <summary>
    ''' <para>Devuelve un enumerador ColCadenasDiccionario.</para>
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of String) Implements IEnumerable(Of String).GetEnumerator

        Return New CEnumerador_ColCadenasDiccionario(mItemDicc)
    End Function

    ''' <summary>
    ''' <para>Devuelve un enumerador ColCadenasDiccionario.</para>
    ''' </summary>
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator

        Return New CEnumerador_ColCadenasDiccionario(mItemDicc)
    End Function

    ''' <summary>
    ''' <para>Retorna el <paramref name="i"/>-ésimo item. </para>
    ''' </summary>
    Public Function Item(i As Integer) As String
        ' Positions run from 1 to Count.
        Item = mItemDicc.Item(i)

    End Function

    ''' <summary>
    ''' <para>Retorna la coleccion del iterador ajustada a la matriz. </para>
    ''' </summary>
    Public Function IteradorObmeza() As String()
        ' With Count 0 this declares lret(-1), a zero-length array, so an empty collection returns
        ' an empty array.
        Dim lret(mItemDicc.Count - 1) As String
        Dim i, item As String
        Dim index As Integer
        index = 0
        For Each i In mItemDicc
            item = i
            lret(index) = item
            index += 1
        Next
        Return lret
    End Function

    ''' <summary>
    ''' <para>Remueve de la colección todas las cadenas iguales a <paramref name="item"/> </para>
    ''' </summary>
    Public Function RemoveOBMEZA(item As String) As Boolean
        Dim lcol As Collection
        Dim i As String
        Try
            lcol = New Collection
            ' An empty collection returns False without searching.
            If mItemDicc.Count = 0 Then
                RemoveOBMEZA = False
                Exit Function
            End If
            ' Removes every copy, e.g. removing "A" from "A","B","A" leaves "B". Order is kept.
            For Each i In mItemDicc
                If item <> i.ToString Then
                    lcol.Add(i.ToString)
                End If
            Next
            mItemDicc = lcol
            RemoveOBMEZA = True
        Catch ex As Exception
            Err.Raise(500, , ex.ToString)
            RemoveOBMEZA = False
        End Try
    End Function

    ''' <summary>
    ''' <para>Define un enumerador de la clases ColCadenasDiccionario </para>
    ''' </summary>
    <ComClass("8F9A7C56-CCA3-457D-9A86-5CA1B371DA43", "FB833357-A4C3-4196-9E54-6C0B62CD105A", "3EF5D45E-0843-4FD4-BC2C-7E20FA98F06B")>
    Public Class CEnumerador_ColCadenasDiccionario
        Implements IEnumerator(Of String)

        Private m_TodosDatosFactura As Collection

        Private m_nActual As Integer

        Public ReadOnly Property Current As String Implements IEnumerator(Of String).Current
            Get
                ' A Collection of Nothing returns Nothing here and makes MoveNext return False.
                If m_TodosDatosFactura Is Nothing Then Return Nothing

                ' Valid positions are 1 to Count, so anything past the last item is rejected.
                If m_nActual >= m_TodosDatosFactura.Count + 1 Then Throw New Exception("Indice fuera de los límites de la matriz")

                Return m_TodosDatosFactura(m_nActual)
            End Get
        End Property

        Public ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                If m_TodosDatosFactura Is Nothing Then Return Nothing

                If m_nActual >= m_TodosDatosFactura.Count + 1 Then Throw New Exception("Indice fuera de los límites de la matriz")

                Return m_TodosDatosFactura(m_nActual)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' Incrementing before the check makes the first call land on position 1, matching the
            ' 1-based Collection; Reset returns to 0, before the first item.
            m_nActual += 1
            If m_TodosDatosFactura Is Nothing Then Return False

            If m_nActual >= m_TodosDatosFactura.Count + 1 Then Return False

            Return True
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            m_nActual = 0
        End Sub

        Private disposedValue As Boolean

        ' To detect redundant calls
        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' No resources are held, so disposing only sets the flag.
            If Not Me.disposedValue Then
                If disposing Then
                End If

            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Friend Sub New(datos As Collection)
            MyBase.New
            ' The enumerator keeps the caller's Collection rather than a copy, so Add or Clear
            ' during iteration changes what it sees.
            m_TodosDatosFactura = datos
        End Sub

    End Class

End Class
