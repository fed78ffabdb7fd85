' Holds the outcome of a license check as plain properties plus a growable list of key/value pairs
' kept in two parallel arrays. AddDataValue appends to both arrays at the same index, GetDataValue
' reads one pair back, and DataValuesCount reports how many pairs exist. ToString prints the fixed
' fields and then walks those pairs to build a multi-line Spanish text summary.
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports System.Runtime.InteropServices

Namespace Main

    <Guid("4868490A-1280-4881-AEC0-8D3CCF94FFCA")>
    Public Class Response
        Implements IResponse

        Property Response As Boolean Implements IResponse.Response
        Property Code As EnumResponseCode Implements IResponse.Code
        Property Reason As String Implements IResponse.Reason
        Property Message As String Implements IResponse.Message
        Property AdditionalData As String Implements IResponse.AdditionalData
        Property ExpireDate As String Implements IResponse.ExpireDate
        Property LicenseType As EnumlicenseType Implements IResponse.LicenseType
        Property ProductMode As EnumProductMode Implements IResponse.ProductMode
        ''' <summary>
        ''' Key and Value are parallel, so entry i of one belongs with entry i of the other; both
        ''' stay Nothing until the first AddDataValue call.
        ''' </summary>
        Private Property Key As String() Implements IResponse.Data
        Private Property Value As String() Implements IResponse.Value

        <ComVisible(False)>
        Public Sub AddDataValue(ByVal NewKey As String, NewValue As String) Implements IResponse.AddDataValue
            Dim l As Integer

            ' The count before adding is the new slot's index; with 2 pairs, l is 2 and ReDim
            ' Preserve grows each array to indices 0 through 2.
            l = Me.DataValuesCount

            ReDim Preserve Key(l)
            ReDim Preserve Value(l)

            Key(l) = NewKey
            Value(l) = NewValue
        End Sub

        Public Function GetDataValue(ByVal index As Integer) As String() Implements IResponse.GetDataValue
            If index > UBound(Key) Then Throw New IndexOutOfRangeException
            ' The pair comes back as a two-element array, the key at 0 and the value at 1.
            Dim Result(1) As String
            Result(0) = Key(index)
            Result(1) = Value(index)
            Return Result
        End Function

        Public Overrides Function ToString() As String
            Dim s As String

            s = "Respuesta:"
            If Response Then
                s = s & "SI" & System.Environment.NewLine
            Else
                s = s & "NO" & System.Environment.NewLine
            End If
            s = s & "Codigo:" & Code.ToString & System.Environment.NewLine
            s = s & "Razón:" & Reason & System.Environment.NewLine
            s = s & "Mensaje:" & Message & System.Environment.NewLine
            s = s & "Caducidad:" & ExpireDate & System.Environment.NewLine
            s = s & "Tipo de Licencia:" & LicenseType.ToString & System.Environment.NewLine
            s = s & "Modalidad del producto:" & ProductMode.ToString & System.Environment.NewLine
            s = s & "Otros Datos:" & AdditionalData & System.Environment.NewLine
            ' Bounding the loop with DataValuesCount means a response with no pairs, whose arrays
            ' are still Nothing, runs zero iterations.
            For a As Integer = 0 To Me.DataValuesCount - 1
                Dim tmp() As String
                tmp = GetDataValue(a)
                s = s & tmp(0) & "->" & tmp(1) & System.Environment.NewLine
            Next
            Return s
        End Function

        <ComVisible(False)>
        Public ReadOnly Property DataValuesCount() As Integer Implements IResponse.DataValuesCount
            Get
                ' Before any pair is added Key is Nothing, so reading Length throws and the catch
                ' reports a count of 0.
                Try
                    Return Key.Length
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        Sub New()

        End Sub

    End Class
End Namespace
