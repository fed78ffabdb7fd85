''' <summary>
''' Compares dotted version strings part by part: numeric parts as numbers, others as text
''' ignoring case; a missing part counts as 0, so "2016.09.01" equals "2016.09.01.00.00".
''' </summary>
Public Class ClsVersionString

    Public Function Comparar(ByVal version1 As String, ByVal version2 As String) As CompararEnum
        Dim partes1 = If(version1, String.Empty).Trim.Split("."c)
        Dim partes2 = If(version2, String.Empty).Trim.Split("."c)
        For i As Integer = 0 To Math.Max(partes1.Length, partes2.Length) - 1
            Dim p1 As String = If(i < partes1.Length AndAlso partes1(i) <> "", partes1(i), "0")
            Dim p2 As String = If(i < partes2.Length AndAlso partes2(i) <> "", partes2(i), "0")
            Dim n1, n2 As Long
            Dim resultado As Integer
            If Long.TryParse(p1, n1) AndAlso Long.TryParse(p2, n2) Then
                resultado = n1.CompareTo(n2)
            Else
                resultado = String.Compare(p1, p2, True)
            End If
            If resultado <> 0 Then Return If(resultado < 0, CompararEnum.Menor, CompararEnum.Mayor)
        Next
        Return CompararEnum.Igual
    End Function

    Public Function MayorIgualQue(ByVal version1 As String, ByVal version2 As String) As Boolean
        Return Comparar(version1, version2) <> CompararEnum.Menor
    End Function

    Public Function MenorIgualQue(ByVal version1 As String, ByVal version2 As String) As Boolean
        Return Comparar(version1, version2) <> CompararEnum.Mayor
    End Function

    Public Function MenorQue(ByVal version1 As String, ByVal version2 As String) As Boolean
        Return Comparar(version1, version2) = CompararEnum.Menor
    End Function

End Class

''' <summary>
''' A dotted version split into its numeric parts; a part that is not a number reads as 0.
''' </summary>
Public Class ClsVersion

    Public ReadOnly Property Major As Integer

    Public Sub New(ByVal version As String)
        Integer.TryParse(If(version, String.Empty).Split("."c)(0), Major)
    End Sub

End Class
