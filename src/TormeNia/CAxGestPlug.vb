''' <summary>
''' Opens the plug-in manager dialogs for the program that hosts the manager (044 creates it
''' directly and by CreateObject("TormeNia.CAxGestPlug")).
''' </summary>
Public Class CAxGestPlug

    Public Sub MostrarFormOpcionesGestPlug(ByVal Gestor As FenbeNia.CGestPlug)
        Using frm As New FrmOpcionesGestPlug(Gestor)
            frm.ShowDialog()
        End Using
    End Sub

    Public Sub MostrarFormGestUsuario(ByVal Gestor As FenbeNia.CGestPlug, ByVal CodUsuario As String)
        Using frm As New FrmGestUsuario(Gestor, CodUsuario)
            frm.ShowDialog()
        End Using
    End Sub

End Class
