' Holds records built from a percentage, a taxable base and a tax value, each a CRegistroIva, in a
' plain array that grows by one slot per Add and shrinks by one per Remove. The array stays
' Nothing until the first record is added and returns to Nothing after Clear, so every member
' treats Nothing as an empty collection. Records come either from COM callers through the
' three-value Add, or from XML through the Friend constructor, which reads each REGISTROIVA child
' node. They are read back by position, by percentage, or through the nested
' CEnumerador_RegistroIva, which walks the array reference taken when GetEnumerator is called.
Imports System.Runtime.InteropServices
Imports System.Xml

Namespace DLLCOM
<ComClass("7087fd63-dd33-4b9f-b132-a667ac5bf4e6", "88ba99cf-5093-4a3a-96c3-3dae9b47714f", "6a992b7d-769c-49bb-937b-2195fb45ec59")> _
Public Class ColRegistrosIVA
    Implements ICollection(Of CRegistroIva)

#Region " variables "

    Private m_ArrayRegistrosIva() As CRegistroIva

    ''' <summary>
    ''' COM clients can only create the class through a public parameterless constructor; it leaves
    ''' the store as Nothing.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Builds the collection from the direct REGISTROIVA children of nodXml, in document order;
    ''' with no such children the store stays Nothing.
    ''' </summary>
    Friend Sub New(ByVal nodXml As XmlNode)
        Me.New()
        Dim nodIva As XmlNode

        For Each nodIva In nodXml.SelectNodes("REGISTROIVA")
            ' Each of the tipo, baseimponible and iva attributes passes through EsNumero and then
            ' Double.Parse, which follows the current culture; a node missing any of them yields
            ' Nothing from Attributes, so reading Value throws and construction fails.
            Add(New CRegistroIva(Double.Parse(EsNumero(nodIva.Attributes("tipo").Value)), Double.Parse(EsNumero(nodIva.Attributes("baseimponible").Value)), Double.Parse(EsNumero(nodIva.Attributes("iva").Value))))
        Next

    End Sub
    ''' <summary>
    ''' Array de registros
    ''' </summary>
    Friend Property ArrayDatosFactura() As CRegistroIva()
        Get
            Return m_ArrayRegistrosIva
        End Get
        Set(ByVal value As CRegistroIva())
            ' Takes the given array reference as the store without copying it, so both sides share
            ' it until the next Add or Remove reallocates.
            m_ArrayRegistrosIva = value
        End Set
    End Property
#End Region

#Region " Add "
    ''' <summary>
    ''' Añadir registros
    ''' </summary>
    Friend Sub Add(ByVal item As CRegistroIva) Implements System.Collections.Generic.ICollection(Of CRegistroIva).Add
        Dim nNumElementos As Integer

        If m_ArrayRegistrosIva Is Nothing Then
            nNumElementos = 0
        Else
            nNumElementos = m_ArrayRegistrosIva.Length
        End If

        ' Grows the array by one slot keeping existing records: with two records the new upper
        ' bound is 2 and the item lands at index 2. Being Friend, this overload is not on the COM
        ' interface, so COM callers go through the three-value overload below.
        ReDim Preserve m_ArrayRegistrosIva(nNumElementos)
        m_ArrayRegistrosIva(nNumElementos) = item

    End Sub

    ''' <summary>
    ''' Añadir un registro a partir de sus valores
    ''' </summary>
    Public Function Add(ByVal Porcentaje As Double, ByVal BaseImponible As Double, ByVal ValorImpuesto As Double) As Boolean
        Dim nNumElementos As Integer = 0

        If Not m_ArrayRegistrosIva Is Nothing Then nNumElementos = m_ArrayRegistrosIva.Length

        ReDim Preserve m_ArrayRegistrosIva(nNumElementos)
        ' Creates the record from the three values and appends it the same way as the Friend Add;
        ' the method returns True whenever it completes.
        m_ArrayRegistrosIva(nNumElementos) = New CRegistroIva(Porcentaje, BaseImponible, ValorImpuesto)
        Return True
    End Function
#End Region

#Region " Clear "
    ''' <summary>
    ''' Vaciar el array
    ''' </summary>
    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of CRegistroIva).Clear
        If Not m_ArrayRegistrosIva Is Nothing Then
            ' Erase sets the field to Nothing, the empty state every other member checks for.
            Erase m_ArrayRegistrosIva
        End If

    End Sub
#End Region

#Region " Count "
    ''' <summary>
    ''' Número de elementos
    ''' </summary>
    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of CRegistroIva).Count
        Get
            ' The array Length is the record count because each Add and Remove changes it by
            ' exactly one.
            If Not m_ArrayRegistrosIva Is Nothing Then
                Return m_ArrayRegistrosIva.Length
            Else
                Return 0
            End If
        End Get
    End Property
#End Region

#Region " Remove "
    ''' <summary>
    ''' Eliminar un registro
    ''' </summary>
    Public Function Remove(ByVal item As CRegistroIva) As Boolean Implements System.Collections.Generic.ICollection(Of CRegistroIva).Remove
        Dim nPos As Integer

        If m_ArrayRegistrosIva Is Nothing Then Return False
        ' Array.IndexOf matches with the element's Equals and finds only the first occurrence, so
        ' a record added twice needs two removals.
        nPos = System.Array.IndexOf(m_ArrayRegistrosIva, item)

        Try
            If nPos > -1 Then
                ' Moves every later record one slot left; removing the last of five records runs
                ' no iterations because the loop goes from 4 to 3.
                For nX As Integer = nPos To m_ArrayRegistrosIva.Length - 2
                    m_ArrayRegistrosIva(nX) = m_ArrayRegistrosIva(nX + 1)
                Next
                ' Cuts off the last slot; removing the only record gives upper bound -1, a
                ' zero-length array rather than Nothing, and Count reports 0.
                ReDim Preserve m_ArrayRegistrosIva(m_ArrayRegistrosIva.Length - 2)

                Return True
            Else
                Return False
            End If
        Catch
            ' Any exception during the shift or resize is turned into a False result instead of
            ' reaching the caller.
            Return False
        End Try
    End Function

#End Region

#Region " Contains "
    ''' <summary>
    ''' Conocer si está o no
    ''' </summary>
    Public Function Contains(ByVal item As CRegistroIva) As Boolean Implements System.Collections.Generic.ICollection(Of CRegistroIva).Contains
        If Not m_ArrayRegistrosIva Is Nothing Then
            ' IndexOf returns -1 when there is no match, so any other value means the record is
            ' present.
            Contains = (System.Array.IndexOf(m_ArrayRegistrosIva, item) > -1)
        Else
            Return False
        End If
    End Function
#End Region

#Region " Item "
    ''' <summary>
    ''' Devuelve un elemento
    ''' </summary>
    Public Function Item(ByVal Indice As Integer) As CRegistroIva
        If Not m_ArrayRegistrosIva Is Nothing Then
            ' Out-of-range positions return Nothing rather than throwing.
            If Indice >= 0 AndAlso Indice < m_ArrayRegistrosIva.Length Then
                Return m_ArrayRegistrosIva(Indice)
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Devuelve el elemento del tipo de IVA indicado
    ''' </summary>
    Public Function Item(ByVal Porcentaje As Double) As CRegistroIva
        ' Overload resolution picks by argument type: Item(21) with an Integer literal reads
        ' position 21, while Item(21.0) searches for a record with percentage 21.
        If Not m_ArrayRegistrosIva Is Nothing Then
            For Each registros As CRegistroIva In m_ArrayRegistrosIva
                ' Compares Double values for exact equality and returns the first record that
                ' matches, so the percentage must be passed as exactly the stored value.
                If registros.m_Tipo = Porcentaje Then
                    Return registros
                End If
            Next
        End If
        Return Nothing
    End Function
#End Region

#Region " CopyTo "
    ''' <summary>
    ''' Copiar un array
    ''' </summary>
    Public Sub CopyTo(ByVal array() As CRegistroIva, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of CRegistroIva).CopyTo
        ' Copies the lines of this collection into the given array, starting at arrayIndex.
        If Not m_ArrayRegistrosIva Is Nothing Then
            ' Array.CopyTo throws if the destination is Nothing or has no room for Count records
            ' starting at arrayIndex.
            m_ArrayRegistrosIva.CopyTo(array, arrayIndex)
        End If
    End Sub
#End Region

#Region " IsReadOnly "
    ''' <summary>
    ''' solo de lectura
    ''' </summary>
    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of CRegistroIva).IsReadOnly
        Get
            Return False
        End Get
    End Property
#End Region

#Region " GetEnumerators "
    ''' <summary>
    ''' Obtener un enumerador
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of CRegistroIva) Implements System.Collections.Generic.IEnumerable(Of CRegistroIva).GetEnumerator
        ' The enumerator receives the current array reference, so records added later through Add,
        ' which reallocates, are not seen by it.
        Return New CEnumerador_RegistroIva(m_ArrayRegistrosIva)
    End Function

    ''' <summary>
    ''' Obtener un enumerador
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return New CEnumerador_RegistroIva(m_ArrayRegistrosIva)
    End Function
#End Region

    <ComClass("62B3146B-CD89-4b4c-8C42-5B3521CD9B5D", "94EB4EC3-3896-4cfb-897F-5C6EFC9255A6", "07A79D58-DDBC-43fa-8854-E8E84741810A")> _
    Public Class CEnumerador_RegistroIva : Implements IEnumerator(Of CRegistroIva)
#Region " Enumerados "
        Private m_TodosRegistrosIva() As CRegistroIva = Nothing
        ''' <summary>
        ''' -1 puts the cursor before the first record, so the first MoveNext lands on index 0.
        ''' </summary>
        Private m_nActual As Integer = -1
        ''' <summary>
        ''' Constructor
        ''' </summary>
        Friend Sub New(ByVal datos() As CRegistroIva)
            m_TodosRegistrosIva = datos
        End Sub

        ''' <summary>
        ''' Elemento actual
        ''' </summary>
        Public ReadOnly Property Current() As CRegistroIva Implements System.Collections.Generic.IEnumerator(Of CRegistroIva).Current
            Get
                If m_TodosRegistrosIva Is Nothing Then Return Nothing
                ' Only the upper bound is checked; after MoveNext has returned False the cursor
                ' equals Length and reading Current throws.
                If m_nActual < m_TodosRegistrosIva.Length Then
                    Return m_TodosRegistrosIva(m_nActual)
                Else
                    Throw New Exception("Indice fuera de los límites de la matriz")
                End If
            End Get
        End Property

        ''' <summary>
        ''' elemento actual
        ''' </summary>
        Public ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
            Get
                If m_TodosRegistrosIva Is Nothing Then Return Nothing
                If m_nActual < m_TodosRegistrosIva.Length Then
                    Return m_TodosRegistrosIva(m_nActual)
                Else
                    Throw New Exception("Indice fuera de los límites de la matriz")
                End If
            End Get
        End Property
        ''' <summary>
        ''' Elemento siguiente
        ''' </summary>
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' The cursor is advanced before the Nothing check, so an enumerator over no array
            ' keeps returning False.
            m_nActual += 1
            If m_TodosRegistrosIva Is Nothing Then Return False
            If m_nActual < m_TodosRegistrosIva.Length Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Inicio
        ''' </summary>
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            ' Puts the cursor back before the first record without changing the array it walks.
            m_nActual = -1
        End Sub

#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' Para detectar llamadas redundantes

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            ' There is nothing to release; the flag only records that Dispose has already run.
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' No cambiar este código.  Coloque el código de limpieza en Dispose(ByVal disposing As Boolean).
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
End Class
End Namespace
