' Exposes assembly metadata for the running WPF application through the Visual Basic AssemblyInfo
' wrapper.
Imports System.Reflection
Imports System.Windows

''' <summary>
''' Interaction logic for Application.xaml
''' </summary>
Partial Public Class Application
    Inherits System.Windows.Application


    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden>
        Get
            ' A new wrapper is built on every read; nothing is cached.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo([Assembly].GetExecutingAssembly)
        End Get
    End Property
End Class
