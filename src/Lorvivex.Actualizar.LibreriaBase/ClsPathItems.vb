''' <summary>
''' Holds the four path parts that ClsPath.DescomponerRuta fills and ClsPath.ComponerRuta reads
''' back: the root, the directory below the root, the file name without its extension, and the
''' extension without its dot. Drive, Directory and FileName start as empty strings. Extension
''' starts as Nothing, which ComponerRuta treats as empty.
''' </summary>
Public Class ClsPathItems

    Private _Drive As String = ""
    Private _Directory As String = ""
    Private _FileName As String = ""
    Private _Extension As String

    Public Property Drive() As String
        Get
            Return _Drive
        End Get
        Set(ByVal value As String)
            _Drive = value
        End Set
    End Property

    Public Property Directory() As String
        Get
            Return _Directory
        End Get
        Set(ByVal value As String)
            _Directory = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property

    Public Property Extension() As String
        Get
            Return _Extension
        End Get
        Set(ByVal value As String)
            _Extension = value
        End Set
    End Property

End Class
