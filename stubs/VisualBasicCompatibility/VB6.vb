' Stand-in for Microsoft.VisualBasic.Compatibility (the VB6 compatibility library, not to be had):
' FixedLengthString, Format and the file, folder and drive list boxes that BelraFen and PriviTix use.
Imports System.IO

Namespace Microsoft.VisualBasic.Compatibility.VB6

    ''' <summary>A string of fixed length: shorter values are padded with spaces, longer ones cut.</summary>
    Public Class FixedLengthString
        Private ReadOnly m_longitud As Integer
        Private m_valor As String

        Public Sub New(ByVal MaxChars As Integer)
            Me.New(MaxChars, "")
        End Sub

        Public Sub New(ByVal MaxChars As Integer, ByVal InitialValue As String)
            m_longitud = MaxChars
            Value = InitialValue
        End Sub

        Public Property Value As String
            Get
                Return m_valor
            End Get
            Set(ByVal value As String)
                m_valor = Left(If(value, "") & Space(m_longitud), m_longitud)
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return m_valor
        End Function
    End Class

    Public Module Support
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Return Strings.Format(Expression, Style)
        End Function
    End Module

    ''' <summary>Lists the files of Path that match Pattern (patterns separated by ";").</summary>
    Public Class FileListBox
        Inherits System.Windows.Forms.ListBox
        Private m_path As String = Directory.GetCurrentDirectory()
        Private m_pattern As String = "*.*"
        Public Event PathChange As EventHandler

        Public Property Path As String
            Get
                Return m_path
            End Get
            Set(ByVal value As String)
                m_path = value
                Refresh()
                RaiseEvent PathChange(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Pattern As String
            Get
                Return m_pattern
            End Get
            Set(ByVal value As String)
                m_pattern = value
                Refresh()
            End Set
        End Property

        Public ReadOnly Property FileName As String
            Get
                Return If(SelectedIndex < 0, "", Items(SelectedIndex).ToString())
            End Get
        End Property

        Public Overrides Sub Refresh()
            Items.Clear()
            If Directory.Exists(m_path) Then
                Dim nombres As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each patron As String In m_pattern.Split(";"c)
                    For Each archivo As String In Directory.GetFiles(m_path)
                        If LCase(IO.Path.GetFileName(archivo)) Like LCase(patron.Trim()) Then nombres.Add(IO.Path.GetFileName(archivo))
                    Next
                Next
                For Each nombre As String In nombres
                    Items.Add(nombre)
                Next
            End If
            MyBase.Refresh()
        End Sub
    End Class

    ''' <summary>Lists the folders of Path; Change is raised when Path is set.</summary>
    Public Class DirListBox
        Inherits System.Windows.Forms.ListBox
        Private m_path As String = Directory.GetCurrentDirectory()
        Public Event Change As EventHandler

        Public Property Path As String
            Get
                Return m_path
            End Get
            Set(ByVal value As String)
                m_path = value
                Items.Clear()
                If Directory.Exists(value) Then
                    ' Only the names of the subfolders are listed here, whereas the VB6 DirListBox
                    ' also shows the path itself and each folder above it, over the subfolders.
                    For Each carpeta As String In Directory.GetDirectories(value)
                        Items.Add(IO.Path.GetFileName(carpeta))
                    Next
                End If
                RaiseEvent Change(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    ''' <summary>Lists the machine's drives; Drive is the one selected.</summary>
    Public Class DriveListBox
        Inherits System.Windows.Forms.ComboBox

        Public Sub New()
            For Each unidad As String In Directory.GetLogicalDrives()
                Items.Add(unidad)
            Next
        End Sub

        Public Property Drive As String
            Get
                Return If(SelectedItem Is Nothing, "", SelectedItem.ToString())
            End Get
            Set(ByVal value As String)
                ' A drive that is not in the list is added and selected here, whereas the VB6
                ' DriveListBox raises a "Device unavailable" error for a drive it cannot find.
                If Not Items.Contains(value) Then Items.Add(value)
                SelectedItem = value
            End Set
        End Property
    End Class
End Namespace
