Imports Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts
Imports System.ComponentModel.DataAnnotations

Namespace Global.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main
''' <summary>
''' Atributo de validación que valida que una cadena tiene la longitud especificada
''' </summary>
Public Class ExactLengthAttribute
    Inherits RegularExpressionAttribute

    ''' <summary>
    ''' inicializa el objeto atributo de validación
    ''' </summary>
    ''' <param name="length">longitud de la cadena</param>
    Public Sub New(ByVal length As Integer)
        ' A length of 5 gives ".{5,5}", and the whole string must match. "." skips line breaks, so
        ' text containing them fails.
        MyBase.New(".{" + length.ToString() + "," + length.ToString() + "}")
    End Sub
End Class
End Namespace
