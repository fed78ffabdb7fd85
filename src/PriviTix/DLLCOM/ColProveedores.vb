' Keeps a list of CProveedor objects in a plain one-dimensional array, so COM and script clients
' can reach it by index, by NIF or with For Each. The array is built either from the child nodes
' of an XML node or by successive Add calls, and every change resizes it to its exact length.
' Count, Item, Contains and Replace read that same field. Each enumerator is handed the array
' reference current at its creation.
Imports System.Xml

Namespace DLLCOM
''' <summary>
''' Esta clase está pensada para el enlazado con herramientas COM y automatización en entornos como Visual Basic Script y Visual Basic Application.
''' Se resuelven los problemas derivados de solo poder tener una dimensión en los arrays que se tratan mediante interoperabilidad, ofreciendo una 
''' colección optimizada para dicho entorno
''' </summary>
<System.Runtime.InteropServices.Guid("5BA4318F-A9D0-4a10-9F0C-2B45017B33F4"), System.Runtime.InteropServices.ComVisible(True)> _
Public Class ColProveedores
    Implements System.Collections.Generic.ICollection(Of CProveedor)

    ''' <summary>
    ''' Nothing stands for an empty collection. Otherwise the length always equals Count, with no
    ''' spare capacity.
    ''' </summary>
    Private m_ArrayProveedores() As CProveedor

    ''' <summary>
    ''' Lets code in the same assembly read or swap the whole array at once. Assigning here replaces
    ''' the contents without any resizing logic.
    ''' </summary>
    Friend Property ArrayProveedores() As CProveedor()
        Get
            Return m_ArrayProveedores
        End Get
        Set(ByVal value As CProveedor())
            m_ArrayProveedores = value
        End Set
    End Property

#Region "ColProveedores"
    Public Sub New()
        ' Only this constructor sets the current thread's culture. The XML constructor leaves the
        ' culture as it is.
        My.Application.ChangeCulture("es-ES")
    End Sub
    Public Sub New(ByVal xmlProveedores As System.Xml.XmlNode)
        QuararelLog.LogServidor("ColProveedores")
        Dim nCont As Integer
        If Not xmlProveedores Is Nothing Then
            If xmlProveedores.HasChildNodes Then
                nCont = 0
                ' Every child node, whatever its node type, becomes one CProveedor in document
                ' order. A node with no children leaves the array Nothing, so Count is 0.
                For Each _childNode As Xml.XmlNode In xmlProveedores.ChildNodes
                    ReDim Preserve m_ArrayProveedores(nCont)
                    m_ArrayProveedores(nCont) = New CProveedor(_childNode)
                    nCont += 1
                Next
            End If
        End If

    End Sub
#End Region

#Region "Miembros de _ColProveedores"

    Public Sub Add(ByVal item As CProveedor) Implements System.Collections.Generic.ICollection(Of CProveedor).Add
        Dim nLen As Integer
        If m_ArrayProveedores Is Nothing Then
            nLen = 0
        Else
            nLen = m_ArrayProveedores.Length
        End If
        ' ReDim Preserve allocates a new array one slot longer. Starting from Nothing, nLen is 0
        ' and the array becomes length 1. Duplicate items or NIFs are not rejected.
        ReDim Preserve m_ArrayProveedores(nLen)
        m_ArrayProveedores(nLen) = item
    End Sub

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of CProveedor).Clear
        If Not m_ArrayProveedores Is Nothing Then
            ' Blanks the slots in place before dropping the reference. An enumerator already
            ' holding this array then sees Nothing in every slot.
            Array.Clear(m_ArrayProveedores, 0, m_ArrayProveedores.Length)
            m_ArrayProveedores = Nothing
        End If
    End Sub
    <System.Runtime.InteropServices.DispId(1)> _
    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of CProveedor).Count
        Get
            If m_ArrayProveedores Is Nothing Then
                Return 0
            Else
                Return m_ArrayProveedores.Length
            End If
        End Get
    End Property
    Public Function Remove(ByVal item As CProveedor) As Boolean Implements System.Collections.Generic.ICollection(Of CProveedor).Remove

        If m_ArrayProveedores Is Nothing Then Return False

        ' Array.IndexOf uses the item's Equals, so only the first matching occurrence is removed.
        Dim nIndex As Integer = Array.IndexOf(m_ArrayProveedores, item)

        Try
            If nIndex > -1 Then
                ' Shifts later items down one slot. For example, removing index 1 of 4 copies 2 to
                ' 1 and 3 to 2, then the ReDim keeps indexes 0 to 2. Removing the last remaining
                ' item redims to upper bound -1, which gives a zero-length array, so Count is 0.
                For nCont As Integer = nIndex To m_ArrayProveedores.Length - 2
                    m_ArrayProveedores(nCont) = m_ArrayProveedores(nCont + 1)
                Next
                ReDim Preserve m_ArrayProveedores(m_ArrayProveedores.Length - 2)
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try

    End Function

    Public Function Contains(ByVal item As CProveedor) As Boolean Implements System.Collections.Generic.ICollection(Of CProveedor).Contains
        If m_ArrayProveedores Is Nothing Then
            Return False
        Else
            Return Array.IndexOf(m_ArrayProveedores, item) > -1
        End If

    End Function
    ''' <summary>
    ''' The NIF match ignores case through ToUpper on both sides. If nothing matches, the function
    ''' result keeps its default of False.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(5)> _
    Public Function Contains(ByVal nif As String) As Boolean
        If Not m_ArrayProveedores Is Nothing Then
            For Each entidad As CProveedor In m_ArrayProveedores
                If entidad.NIF.ToUpper = nif.ToUpper Then
                    Contains = True
                    Exit Function
                End If
            Next
        End If
    End Function
    <System.Runtime.InteropServices.DispId(2)> _
    Public Function Item(ByVal Nif As String) As CProveedor
        If Not m_ArrayProveedores Is Nothing Then
            For Each Prov As CProveedor In m_ArrayProveedores
                If Prov.NIF.ToUpper = Nif.ToUpper Then
                    Return Prov
                End If
            Next
        End If
        Return Nothing
    End Function
    <System.Runtime.InteropServices.DispId(3)> _
    Public Function Item(ByVal Indice As Integer) As CProveedor
        If Not m_ArrayProveedores Is Nothing Then
            If Indice >= 0 AndAlso Indice < m_ArrayProveedores.Length Then
                Return m_ArrayProveedores(Indice)
            End If
        End If
        Return Nothing
    End Function
    <System.Runtime.InteropServices.DispId(4)> _
    Public Function Replace(ByVal indice As Integer, ByVal proveedor As CProveedor) As Boolean
        Try
            If Not m_ArrayProveedores Is Nothing Then
                If indice >= 0 AndAlso indice < m_ArrayProveedores.Length Then
                    m_ArrayProveedores(indice) = proveedor
                    Replace = True
                    Exit Function
                End If

            End If
        Catch ex As Exception
            Log(ex)
        End Try
    End Function
    Public Sub CopyTo(ByVal array() As CProveedor, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of CProveedor).CopyTo
        If Not m_ArrayProveedores Is Nothing Then
            ' Copies all items starting at arrayIndex. Array.Copy throws if the destination is
            ' Nothing or too short.
            System.Array.Copy(m_ArrayProveedores, 0, array, arrayIndex, m_ArrayProveedores.Length)
        End If
    End Sub
    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of CProveedor).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of CProveedor) Implements System.Collections.Generic.IEnumerable(Of CProveedor).GetEnumerator
        Return New CEnumerador_Proveedores(m_ArrayProveedores)

    End Function
    ''' <summary>
    ''' DISPID -4 is the COM new-enumerator id, which lets VBScript and VBA run For Each over the
    ''' collection.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(-4)> _
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return New CEnumerador_Proveedores(m_ArrayProveedores)
    End Function



#End Region


#Region "Clase enumeradora"
    <ComClass("BB325ACA-0193-422f-A6E0-35D7179013A8", "824E1360-2335-433b-8061-041984FCB809", "0019349E-ED36-43f9-B27A-97E2F6EE9F9C")> _
    Public Class CEnumerador_Proveedores
        Implements System.Collections.Generic.IEnumerator(Of CProveedor)

        ''' <summary>
        ''' Starts before the first element, so the first MoveNext lands on index 0.
        ''' </summary>
        Private m_nActual As Integer = -1 '-1 index
        ''' <summary>
        ''' Shares the collection's array reference rather than a copy. Because Add and Clear
        ''' replace the collection's field, an enumerator created earlier keeps its old array.
        ''' </summary>
        Private m_TodosProveedores() As CProveedor

        Friend Sub New(ByVal provs() As CProveedor)
            m_TodosProveedores = provs
        End Sub

        Public ReadOnly Property Current() As CProveedor Implements System.Collections.Generic.IEnumerator(Of CProveedor).Current
            Get
                If m_TodosProveedores Is Nothing Then
                    Return Nothing
                Else
                    ' Once the index equals the length, which happens after MoveNext has returned
                    ' False, reading Current throws.
                    If m_nActual < m_TodosProveedores.Length Then
                        Return m_TodosProveedores(m_nActual)
                    Else
                        Throw New System.Exception("Indice fuera de los límites de la matriz")
                    End If
                End If

            End Get
        End Property
        ''' <summary>
        ''' Non-generic Current used by COM and late-bound callers. It behaves the same as Current.
        ''' </summary>
        Public ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
            Get
                If m_TodosProveedores Is Nothing Then
                    Return Nothing
                Else
                    If m_nActual < m_TodosProveedores.Length Then
                        Return m_TodosProveedores(m_nActual)
                    Else
                        Throw New System.Exception("Indice fuera de los límites de la matriz")
                    End If
                End If

            End Get
        End Property
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' Advances before checking, and keeps advancing on every call, even past the end.
            m_nActual += 1
            If m_TodosProveedores Is Nothing Then
                Return False
            Else
                If m_nActual < m_TodosProveedores.Length Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns to the state before the first element, so enumeration can start again.
        ''' </summary>
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            m_nActual = -1
        End Sub


#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' Para detectar llamadas redundantes

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            ' Only records that disposal happened. No resources are released.
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' No cambie este código.  Coloque el código de limpieza en Dispose(ByVal disposing As Boolean).
            Dispose(True)
            ' Prevents a finalizer run for this object.
            GC.SuppressFinalize(Me)
        End Sub
#End Region


    End Class
#End Region
End Class
End Namespace
