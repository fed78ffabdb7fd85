Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Public Module M_Encriptar

    Public Function Encriptar(ByVal clearData() As Byte, ByVal Key() As Byte, ByVal IV() As Byte) As Byte()

        ' Creando el stream de salida
        Dim ms As MemoryStream = New MemoryStream

        ' Creando el objeto de encriptación
        Dim alg As Rijndael = Rijndael.Create
        alg.Key = Key
        alg.IV = IV

        ' Creando el stream de encriptación Crypto Stream
        Dim cs As CryptoStream = New CryptoStream(ms, alg.CreateEncryptor, CryptoStreamMode.Write)

        'Encriptando los datos
        cs.Write(clearData, 0, clearData.Length)
        cs.Close()

        Dim encriptedData() As Byte = ms.ToArray
        Return encriptedData

    End Function

    ' Encriptando un string con password
    Public Function Encriptar(ByVal clearText As String, ByVal Password As String) As String

        ' Convirtiendo un string en Unicode en un array de bytes
        Dim clearData() As Byte = Encoding.Unicode.GetBytes(clearText)
        Dim pdb As PasswordDeriveBytes = New PasswordDeriveBytes(Password, Encoding.ASCII.GetBytes("SALT_PLACEHOLDER"))

        Dim encriptedData() As Byte = Encriptar(clearData, pdb.GetBytes(32), pdb.GetBytes(16))
        Return Convert.ToBase64String(encriptedData)

    End Function

    ' Encriptando un array con password
    Public Function Encriptar(ByVal clearData() As Byte, ByVal Password As String) As Byte()
        Dim pdb As PasswordDeriveBytes = New PasswordDeriveBytes(Password, Encoding.ASCII.GetBytes("SALT_PLACEHOLDER"))
        Return Encriptar(clearData, pdb.GetBytes(32), pdb.GetBytes(16))
    End Function

    ' Encriptando un fichero con password
    Public Sub Encriptar(ByVal fileIn As String, ByVal fileOut As String, ByVal Password As String)

        ' Creando los streams de entrada y salida
        Dim fsin As FileStream = New FileStream(fileIn, FileMode.Open, FileAccess.Read)
        Dim fsout As FileStream = New FileStream(fileOut, FileMode.Create, FileAccess.Write)

        ' Password de encriptación
        ' Creando el objeto de encriptación
        Dim pdb As PasswordDeriveBytes = New PasswordDeriveBytes(Password, Encoding.ASCII.GetBytes("SALT_PLACEHOLDER"))
        Dim alg As Rijndael = Rijndael.Create

        alg.Key = pdb.GetBytes(32)
        alg.IV = pdb.GetBytes(16)

        ' Creando el stream de encriptación Crypto Stream
        Dim cs As CryptoStream = New CryptoStream(fsout, alg.CreateEncryptor, CryptoStreamMode.Write)

        'buffer para realizar la lectura
        Dim bufferLen As Integer = 4096
        Dim buffer(bufferLen - 1) As Byte
        Dim bytesRead As Integer


        ' Leyendo los datos claros de datos de entrada, encriptando y escribiendo al stream de salida
        Do
            bytesRead = fsin.Read(buffer, 0, bufferLen)
            cs.Write(buffer, 0, bytesRead)
        Loop While Not bytesRead = 0

        ' Cerrando tanto el input como el output file streams
        cs.Close()
        fsin.Close()

    End Sub

    Public Function Decriptar(ByVal cipherData() As Byte, ByVal Key() As Byte, ByVal IV() As Byte) As Byte()

        ' Creando el stream de salida
        Dim ms As MemoryStream = New MemoryStream

        ' Creando el objeto de encriptación 
        Dim alg As Rijndael = Rijndael.Create
        alg.Key = Key
        alg.IV = IV

        ' Creando el stream de encriptación Crypto Stream
        Dim cs As CryptoStream = New CryptoStream(ms, alg.CreateDecryptor, CryptoStreamMode.Write)

        ' Escribiendo los datos encriptados en el MemoryStream 
        cs.Write(cipherData, 0, cipherData.Length)
        cs.Close()

        ' Obteniendo los datos del array 
        Dim decryptedData() As Byte = ms.ToArray
        Return decryptedData

    End Function
    'Decriptamos un string con una contraseña
    Public Function Decriptar(ByVal cipherText As String, ByVal Password As String) As String

        Dim cipherData() As Byte = Convert.FromBase64String(cipherText)
        Dim pdb As PasswordDeriveBytes = New PasswordDeriveBytes(Password, Encoding.ASCII.GetBytes("SALT_PLACEHOLDER"))

        'Decriptamos el string
        Dim decryptedData() As Byte = Decriptar(cipherData, pdb.GetBytes(32), pdb.GetBytes(16))
        Return Encoding.Unicode.GetString(decryptedData)

    End Function
    ' Decriptando un array con password
    Public Function Decriptar(ByVal cipherData() As Byte, ByVal Password As String) As Byte()
        Dim pdb As PasswordDeriveBytes = New PasswordDeriveBytes(Password, Encoding.ASCII.GetBytes("SALT_PLACEHOLDER"))
        Return Decriptar(cipherData, pdb.GetBytes(32), pdb.GetBytes(16))
    End Function

    ' Decriptando un fichero con una contraseña

    Public Sub Decriptar(ByVal fileIn As String, ByVal fileOut As String, ByVal Password As String)

        ' Creando el stream de entrada y salida
        Dim fsin As FileStream = New FileStream(fileIn, FileMode.Open, FileAccess.Read)
        Dim fsout As FileStream = New FileStream(fileOut, FileMode.Create, FileAccess.Write)

        'Desencriptando
        Dim pdb As PasswordDeriveBytes = New PasswordDeriveBytes(Password, Encoding.ASCII.GetBytes("SALT_PLACEHOLDER"))

        Dim alg As Rijndael = Rijndael.Create()
        alg.Key = pdb.GetBytes(32)
        alg.IV = pdb.GetBytes(16)

        'Inicializamos el crypto stream
        Dim cs As CryptoStream = New CryptoStream(fsout, alg.CreateDecryptor, CryptoStreamMode.Write)

        'Inicializamos al tamaño del buffer a leer
        Dim bufferLen As Integer = 4096
        Dim buffer(bufferLen - 1) As Byte
        Dim bytesRead As Integer

        Try
            Do
                ' Leamos los datos del input file y desencriptamos y escribimos al output file
                bytesRead = fsin.Read(buffer, 0, bufferLen)
                cs.Write(buffer, 0, bytesRead)
            Loop While Not bytesRead = 0

            ' Cerramos el input y el output files
            cs.Close()
        Finally
            fsin.Close()
            fsout.Close()
        End Try

    End Sub

    'Codificar y decodificar devolviendo un string, usando la clave y el vector de inicialización  
    Public Function Encriptar(ByVal clearText As String, ByVal Key() As Byte, ByVal IV() As Byte) As String

        ' Convirtiendo un string en Unicode en un array de bytes
        Dim clearData() As Byte = Encoding.Unicode.GetBytes(clearText)

        Dim encriptedData() As Byte = Encriptar(clearData, Key, IV)
        Return Convert.ToBase64String(encriptedData)

    End Function
    Public Function Decriptar(ByVal cipherText As String, ByVal Key() As Byte, ByVal IV() As Byte) As String

        Dim cipherData() As Byte = Convert.FromBase64String(cipherText)
        Dim decryptedData() As Byte = Decriptar(cipherData, Key, IV)
        Return Encoding.Unicode.GetString(decryptedData)

    End Function
End Module
