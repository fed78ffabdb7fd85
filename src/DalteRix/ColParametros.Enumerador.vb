' Walks a CParametro array that is handed in at construction, using an index that starts before
' the first element. MoveNext advances the index and reports whether it is still inside the array,
' and Current then reads the element at that index. A null array acts as an empty sequence.
Imports System.Runtime.InteropServices

Partial Public Class ColParametros
    Implements ICollection(Of CParametro)

    ' Implementar el Enumerador
    <ComClass("5B345D94-0C6E-4467-9760-4AD54D4A9D8A",
   "04536EB0-5A7B-4a89-B130-2C0E36F1701E",
   "9BD13D05-AEDE-4be8-BAC4-C8A650112DD8")>
    Public Class CEnumerador_Parametros
        Implements IEnumerator(Of CParametro)

        ''' <summary>
        ''' The value -1 marks the position before the first element, and Reset puts the index back
        ''' to it.
        ''' </summary>
        Private m_nActual As Integer = -1
        Private m_TodosParametros() As CParametro
        Private disposedValue As Boolean = False        ' To detect redundant calls

        Public ReadOnly Property Current() As CParametro Implements IEnumerator(Of CParametro).Current
            Get
                If m_TodosParametros Is Nothing Then Return Nothing
                If m_nActual >= m_TodosParametros.Length Then Throw New Exception("Indice fuera de los límites de la matriz")
                Return m_TodosParametros(m_nActual)
            End Get
        End Property

        Public ReadOnly Property Current1() As Object Implements IEnumerator.Current
            Get
                If m_TodosParametros Is Nothing Then Return Nothing
                If m_nActual >= m_TodosParametros.Length Then Throw New Exception("Indice fuera de los límites de la matriz")
                Return m_TodosParametros(m_nActual)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' The index rises even when the array is null or already exhausted, so later calls
            ' keep returning False; with two elements the calls give True, True, False, False.
            m_nActual += 1
            If m_TodosParametros Is Nothing Then Return False
            If m_nActual >= m_TodosParametros.Length Then Return False

            Return True

        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            m_nActual = -1
        End Sub

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            ' The disposing branch releases nothing, so this flag only records that Dispose has
            ' run.
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Visual Basic added this code to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region


        ''' <summary>
        ''' The array reference is stored rather than copied, so changes made to its slots during
        ''' enumeration show up through Current.
        ''' </summary>
        Friend Sub New(ByVal parametros() As CParametro)

            m_TodosParametros = parametros

        End Sub


    End Class


End Class
