Imports Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts
Imports System.ComponentModel.DataAnnotations

Namespace Global.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main
''' <summary>
''' representa la validacion para verificar que una propiedad de tipo DATETIME solo tiene fecha, pero no hora
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=False)> _
Public NotInheritable Class DateOnlyAttribute
    Inherits ValidationAttribute

    Public Sub New()
        MyBase.New("{0} Debe ser una fecha simple")
    End Sub

    ''' <summary>
    ''' indica que es una fecha valida
    ''' </summary>
    Public Overrides Function IsValid(value As Object) As Boolean
        ' A Nothing value falls through to the final True, so an empty property passes.
        If Not IsNothing(value) Then

            ' A boxed Nullable(Of Date) with a value arrives here as a plain Date. A time of 09:30
            ' fails and exactly midnight passes.
            If TypeOf value Is Date Then
                Dim tmp As Date = CType(value, Date)
                'no time  
                Return tmp.TimeOfDay() = TimeSpan.Zero
            End If

        ElseIf TypeOf value Is Date? Then
            Dim tmp2 As Date? = CType(value, Date?)
            'no time 
            Return Not tmp2.HasValue Or tmp2.Value.TimeOfDay() = TimeSpan.Zero
        End If

        'no value or date that wasn't validated above  
        Return True
    End Function

    ''' <summary>
    ''' formatea el mensaje de error
    ''' </summary>
    Public Overrides Function FormatErrorMessage(name As String) As String
        Return String.Format(System.Globalization.CultureInfo.CurrentCulture, ErrorMessageString, name)
    End Function
End Class
End Namespace
