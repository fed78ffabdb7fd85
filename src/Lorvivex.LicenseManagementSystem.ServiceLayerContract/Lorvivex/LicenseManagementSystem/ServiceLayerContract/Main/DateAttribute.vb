Imports System.ComponentModel.DataAnnotations

Namespace Global.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main
''' <summary>
''' Passes an empty value, a Date, or a text that reads as a date.
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=False)>
Public NotInheritable Class DateAttribute
    Inherits ValidationAttribute

    Public Overrides Function IsValid(value As Object) As Boolean
        If IsNothing(value) OrElse TypeOf value Is Date Then Return True
        Return IsDate(value.ToString)
    End Function
End Class
End Namespace

Namespace Global.Lorvivex.Misc.Validation
''' <summary>
''' Passes an empty value or a well-formed e-mail address.
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=False)>
Public NotInheritable Class MailAttribute
    Inherits ValidationAttribute

    Public Overrides Function IsValid(value As Object) As Boolean
        If IsNothing(value) OrElse value.ToString = String.Empty Then Return True
        Return Text.RegularExpressions.Regex.IsMatch(value.ToString, "^[\w\.\-+]+@[\w\-]+(\.[\w\-]+)+$")
    End Function
End Class
End Namespace
