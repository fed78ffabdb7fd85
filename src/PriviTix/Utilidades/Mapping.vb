' Copies property values between objects by reflection, matching names without regard to case, for
' single objects and for whole lists. Every entry point ends in CopyProperties, which copies only
' primitive, enum and listed property types and skips excluded names. The list helpers create one
' target for each source item and keep the source order.
Imports System.Linq.Expressions  
Imports System.Reflection

Namespace Utilidades
Public Module Mapping


    ''' <summary>
    ''' Along with primitives and enums, these are the only property types copied; others, such as
    ''' Decimal or nested objects, are skipped.
    ''' </summary>
    Private MapeableTypes As New List(Of Type) From {
        GetType(String),
        GetType(Date),
        GetType(Integer?),
        GetType(Date?)}


    Public Function GenericMapping(fromObject As Object, ToObject As Object) As Object
        CopyProperties(fromObject, ToObject, New List(Of String))
        Return ToObject
    End Function

    Public Function GenericMapping(Of T)(fromObject As Object) As T

        Dim ToObject As T
        ' T needs a public parameterless constructor, or CreateInstance throws.
        ToObject = Activator.CreateInstance(Of T)()

        CopyProperties(fromObject, ToObject, New List(Of String))

        Return ToObject

    End Function

    Public Function GenericMappingWhithoutID(fromObject As Object, ToObject As Object) As Object
        ' Exclusion compares names exactly, so only a property spelled Id is skipped.
        CopyProperties(fromObject, ToObject, New List(Of String) From {"Id"})
        Return ToObject
    End Function


    Public Function GenericMappingList(Of T, Y As New)(lstFrom As IEnumerable(Of T)) As List(Of Y)

        Dim lst As New List(Of Y)
        ' For Each over a ParallelQuery runs the body on this thread. AsOrdered keeps the
        ' result in the same order as lstFrom.
        For Each objFrom As T In lstFrom.AsParallel().AsOrdered()
            Dim item As New Y
            item = GenericMapping(objFrom, item)
            lst.Add(item)
        Next
        Return lst

    End Function

    Public Function GenericMappingList2(Of T, Y)(lstFrom As IEnumerable(Of T)) As List(Of Y)

        Dim lst As New List(Of Y)
        For Each objFrom As T In lstFrom.AsParallel().AsOrdered()
            ' Y has no New constraint here, so a missing parameterless constructor shows up only
            ' at run time.
            Dim item As Y = Activator.CreateInstance(Of Y)()
            item = GenericMapping(objFrom, item)
            lst.Add(item)
        Next
        Return lst

    End Function

    Private Sub CopyProperties(fromObject As Object, ToObject As Object, excludedProperties As IEnumerable(Of String))
        ' A String source also counts as IEnumerable, so it is rejected here.
        If TypeOf fromObject Is System.Collections.IEnumerable OrElse
                TypeOf fromObject Is System.Collections.ICollection Then
            Throw New ArgumentException("CopyProperties no admite colecciones")
        End If
        Dim fromFields As PropertyInfo() = fromObject.[GetType]().GetProperties()
        Dim toFields As PropertyInfo() = ToObject.[GetType]().GetProperties()

        If fromFields Is Nothing Then
            Throw New Exception("Generic Mapping: FromFields is null")
        End If

        If toFields Is Nothing Then
            Throw New Exception("Generic Mapping: toFields is null")
        End If

        Dim fromField As PropertyInfo, toField As PropertyInfo

        ' Each eligible source property gives its value to the first eligible target property with
        ' the same name, ignoring case; for example, nombre copies into Nombre. SetValue throws if
        ' the target type cannot take the value or the property has no setter.
        For Each item In fromFields.Where(Function(p) p.PropertyType.IsPrimitive OrElse MapeableTypes.Contains(p.PropertyType) OrElse p.PropertyType.IsEnum)
            If excludedProperties.Contains(item.Name) Then Continue For
            fromField = item
            For Each item2 In toFields.Where(Function(p) p.PropertyType.IsPrimitive OrElse MapeableTypes.Contains(p.PropertyType) OrElse p.PropertyType.IsEnum)
                If excludedProperties.Contains(item2.Name) Then Continue For
                toField = item2

                If fromField.Name.ToUpperInvariant() = toField.Name.ToUpperInvariant() Then
                    toField.SetValue(ToObject, fromField.GetValue(fromObject, Nothing), Nothing)
                    Exit For
                End If
            Next
        Next

    End Sub

End Module
End Namespace
