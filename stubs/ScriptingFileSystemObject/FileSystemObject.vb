' Stand-in for the file system object of the Windows Script runtime, ProgId Scripting.FileSystemObject
' (type library Scripting), part of Windows. There is no COM here: CreateObject("Scripting.FileSystemObject")
' finds this class by its ProgId. Only the members that 044 calls are present, over the real file system.
Namespace Scripting

    <Runtime.InteropServices.ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject

        ''' <summary>
        ''' The folder at the path; a folder that does not exist raises an error, as "Path not found" does.
        ''' </summary>
        Public Function GetFolder(ByVal FolderPath As String) As Folder
            Dim dir As New IO.DirectoryInfo(FolderPath)
            If Not dir.Exists Then Throw New IO.DirectoryNotFoundException("Path not found: " & FolderPath)
            Return New Folder(dir)
        End Function

        ''' <summary>
        ''' The extension of the last part of the path, without the dot ("" when it has none). A File passed in
        ''' stands for its path, its default property.
        ''' </summary>
        Public Function GetExtensionName(ByVal Path As Object) As String
            Dim ruta As String = If(TypeOf Path Is File, DirectCast(Path, File).Path, CStr(Path))
            Return IO.Path.GetExtension(ruta).TrimStart("."c)
        End Function
    End Class

    Public Class Folder
        Private ReadOnly _dir As IO.DirectoryInfo

        Friend Sub New(dir As IO.DirectoryInfo)
            _dir = dir
        End Sub

        Public ReadOnly Property Path As String
            Get
                Return _dir.FullName
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return _dir.Name
            End Get
        End Property

        Public ReadOnly Property Files As IEnumerable(Of File)
            Get
                Return _dir.GetFiles().Select(Function(f) New File(f.FullName)).ToList()
            End Get
        End Property

        Public ReadOnly Property SubFolders As IEnumerable(Of Folder)
            Get
                Return _dir.GetDirectories().Select(Function(d) New Folder(d)).ToList()
            End Get
        End Property
    End Class

    Public Class File
        Friend Sub New(path As String)
            Me.Path = path
        End Sub

        Public ReadOnly Property Path As String
    End Class
End Namespace
