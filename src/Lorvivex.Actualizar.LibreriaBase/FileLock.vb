' Works as a cross-process lock held through a marker file. TryGetLock creates or truncates the
' file and locks its first 100 bytes, and LockAdquired reports whether that worked. RealeaseLock
' undoes both steps and deletes the file. Dispose calls the release once, so a Using block frees
' the lock.
Imports System.IO

Public Class FileLock
    Implements IDisposable

    Private ReadOnly _filePath As String = String.Empty
    Private _fileStream As FileStream = Nothing
    Private _lockAdquired As Boolean = False

    Public Sub New(filePath As String)
        _filePath = filePath
    End Sub

    Public Sub TryGetLock()
        _lockAdquired = False
        Try
            ' FileShare.Write lets other processes open the file too, so exclusivity comes only
            ' from the byte-range lock below.
            _fileStream = New FileStream(_filePath, FileMode.Create, FileAccess.Write, FileShare.Write)
        Catch ex As Exception
            Exit Sub
        End Try

        Try
            ' If another holder already locks this range, this call throws and the stream is
            ' closed with the flag left False.
            _fileStream.Lock(0, 100)
            _lockAdquired = True
        Catch ex As Exception
            _fileStream.Close()
            _fileStream = Nothing
        End Try
    End Sub

    Public Sub RealeaseLock()
        ' Only a holder that acquired the lock releases it, so a failed attempt never deletes a
        ' file another process is using.
        If _lockAdquired = False Then
            Exit Sub
        End If

        Try
            If _fileStream IsNot Nothing Then
                _fileStream.Unlock(0, 100)
                _fileStream.Close()
            End If
        Catch ex As Exception
        End Try
        ' Deletion is attempted even if unlocking or closing failed, and all errors are swallowed.
        Try
            If File.Exists(_filePath) Then
                File.Delete(_filePath)
            End If
        Catch ex As Exception
        End Try

        _lockAdquired = False
    End Sub

    Public ReadOnly Property LockAdquired() As Boolean
        Get
            Return _lockAdquired
        End Get
    End Property

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' disposedValue makes repeated Dispose calls release the lock only once.
        If Not Me.disposedValue Then
            If disposing Then
                RealeaseLock()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
