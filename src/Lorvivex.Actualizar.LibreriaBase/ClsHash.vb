Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' SHA1 of a file as uppercase hex, the form the update lists carry in their hash elements.
''' </summary>
Public Class ClsHash

    Public Function ComputeSha1(ByVal filePath As String) As String
        Using fs As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read)
            Using sha As SHA1 = SHA1.Create()
                Return BitConverter.ToString(sha.ComputeHash(fs)).Replace("-", String.Empty)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Case is ignored; a missing or unreadable file is False.
    ''' </summary>
    Public Function VerififyFileSha1(ByVal filePath As String, ByVal sha1 As String) As Boolean
        Try
            Return String.Compare(ComputeSha1(filePath), sha1, True) = 0
        Catch ex As Exception
            SimpleLog.Log(ex.Message)
            Return False
        End Try
    End Function

End Class
