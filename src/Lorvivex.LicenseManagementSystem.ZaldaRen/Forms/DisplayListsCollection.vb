' Turns one shared, caller-supplied collection of display-list entries into typed, sorted lists
' for the forms. Each public function passes its type code to ExtractType, which filters
' InternalLists by DisplayListType, then sorts and copies the result with ToList. InternalLists
' must be assigned before any list function is called, or ExtractType throws.
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts

Namespace Forms
    <System.Runtime.InteropServices.ComVisible(False)>
    Module DisplayListsCollection
        ''' <summary>
        ''' Shared by every caller of the module; assigning a new collection changes what all later
        ''' calls return, while lists already returned keep their entries.
        ''' </summary>
        Public Property InternalLists As IEnumerable(Of POCODisplaylistsview)

        Private Const ProductType As String = "PRO"
        Private Const LicenseType As String = "LT"
        Private Const VersionType As String = "VER"
        Private Const ReasonType As String = "REA"
        Private Const ProgramModeType As String = "MOD"
        Private Const VersionExtendedType As String = "VV"

        Public Function Products() As IEnumerable(Of POCODisplaylistsview)
            Dim result As IEnumerable(Of POCODisplaylistsview) = ExtractType(ProductType)
            Return result.OrderBy(Function(o) o.Display).ToList()
        End Function

        Public Function LicenseTypes() As IEnumerable(Of POCODisplaylistsview)
            Dim result As IEnumerable(Of POCODisplaylistsview) = ExtractType(LicenseType)
            Return result.OrderBy(Function(o) o.Display).ToList()
        End Function

        Public Function VersionTypes() As IEnumerable(Of POCODisplaylistsview)
            Dim result As IEnumerable(Of POCODisplaylistsview) = ExtractType(VersionType)
            ' Unlike the other lists, version entries sort by AdditionalData rather than Display.
            Return result.OrderBy(Function(o) o.AdditionalData).ToList()
        End Function

        Public Function ReasonTypes() As IEnumerable(Of POCODisplaylistsview)
            Dim result As IEnumerable(Of POCODisplaylistsview) = ExtractType(ReasonType)
            Return result.OrderBy(Function(o) o.Display).ToList()
        End Function

        Public Function ProgramModeTypes() As IEnumerable(Of POCODisplaylistsview)
            Dim result As IEnumerable(Of POCODisplaylistsview) = ExtractType(ProgramModeType)
            Return result.OrderBy(Function(o) o.Display).ToList()
        End Function

        Public Function VersionExtendedTypes() As IEnumerable(Of POCODisplaylistsview)
            Dim result As IEnumerable(Of POCODisplaylistsview) = ExtractType(VersionExtendedType)
            Return result.OrderBy(Function(o) o.Display).ToList()
        End Function

        ''' <summary>
        ''' The Where is deferred, but each caller's ToList runs it at once, so every returned list
        ''' reflects InternalLists at the moment of the call.
        ''' </summary>
        Private Function ExtractType(typeOfList As String) As IEnumerable(Of POCODisplaylistsview)
            If IsNothing(InternalLists) Then
                Throw New InvalidOperationException("The internal list can't be null. Initialize it first")
            End If

            Return InternalLists.Where(Function(elto) elto.DisplayListType = typeOfList)
        End Function

    End Module
End Namespace
