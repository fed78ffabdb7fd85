' Computes SHA-1, SHA-256 or SHA-512 digests of UTF-8 strings, byte arrays or files. Each digest
' is returned either as raw bytes or as upper-case hex. Every public method creates and disposes
' its own algorithm instance, so calls share no state.
Imports System.Security.Cryptography

''' <summary>
''' Hashes of strings (UTF-8), byte arrays and files, as bytes or as an upper-case hex string.
''' </summary>
Public Class CalcularValoresHash

    Public Enum Algorithm
        SHA1
        SHA256
        SHA512
    End Enum

    Private Shared Function CrearAlgoritmo(alg As Algorithm) As HashAlgorithm
        Select Case alg
            Case Algorithm.SHA256 : Return SHA256.Create()
            Case Algorithm.SHA512 : Return SHA512.Create()
            ' Any value outside the enum, such as CType(7, Algorithm), falls back to SHA-1.
            Case Else : Return SHA1.Create()
        End Select
    End Function

    Private Shared Function AHex(bytes As Byte()) As String
        ' BitConverter gives "0A-FF", and removing the dashes leaves "0AFF". That is two
        ' characters per byte, so SHA-256 yields 64 characters.
        Return BitConverter.ToString(bytes).Replace("-", "")
    End Function

    Private Shared Function Calcular(datos As Byte(), alg As Algorithm) As Byte()
        Using h As HashAlgorithm = CrearAlgoritmo(alg)
            Return h.ComputeHash(datos)
        End Using
    End Function

    Public Shared Function HashByteArray_Str(datos As Byte(), alg As Algorithm) As String
        Return AHex(Calcular(datos, alg))
    End Function

    Public Shared Function HashString_B(cadena As String, alg As Algorithm) As Byte()
        Return Calcular(System.Text.Encoding.UTF8.GetBytes(cadena), alg)
    End Function

    Public Shared Function HashString_Str(cadena As String, alg As Algorithm) As String
        Return AHex(HashString_B(cadena, alg))
    End Function

    Public Shared Function HashArchivo_Str(rutaArchivo As String, alg As Algorithm) As String
        ' The file is streamed rather than loaded whole, and other readers may keep it open. A
        ' missing file throws to the caller.
        Using h As HashAlgorithm = CrearAlgoritmo(alg), fs As New IO.FileStream(rutaArchivo, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Return AHex(h.ComputeHash(fs))
        End Using
    End Function

End Class
